' Wraps a delivery service's JSON:API endpoints for store settings, orders, products, modifiers
' and delivery quotes, and leaves each call's parsed result in public fields that callers read
' after a True result. Every request goes through one shared objApi client. ConfigurarApi stores
' the token. AutenticarApi then picks a sandbox or live host and a store or partner host, sets the
' authorization header and probes a company endpoint; only on success does it copy the token into
' objApi.Access_Token, which the read, order and quote methods require. Get_Settings or
' Get_Partner_Settings must run before the settings PUT methods, because those reads fill
' ObjAutentica.SettingsId. Failures are written through objFuncoes.GravarLog and reported as False
' or as a status code, not as exceptions.
Imports System.Text
Imports Newtonsoft.Json
Imports Torronex.FrameworkVB
Imports Torronex.Models.Delivery.VIPv2

Namespace Integracoes.Delivery
Public Class Vipv2
    ''' <summary>
    ''' Shared HTTP client: each method calls Execute and then reads Success, StatusCode, Conteudo
    ''' or Resposta from it, so those values describe only the most recent request.
    ''' </summary>
    Public objApi As New clsApi
    ''' <summary>
    ''' Carries the token set by ConfigurarApi and the SettingsId captured by Get_Settings or
    ''' Get_Partner_Settings.
    ''' </summary>
    Public ObjAutentica As New Autenticacao
    Dim objFuncoes As New clsFuncoes
    ''' <summary>
    ''' The fields below hold the last parsed response; a failed call leaves the previous value in
    ''' place rather than clearing it.
    ''' </summary>
    Public objSettings As New Settings
    Public objCompany As New Company
    Public objCompanies As New List(Of Company)
    Public objProducts As New List(Of Products)
    Public objOrders As New List(Of Order)
    Public objQuote As New Delivery_Quotes_Retorno
    Public objOrder As New Order
    'autenticação

    Public Sub ConfigurarApi(token As String)
        ' Only stores the token; nothing is sent until AutenticarApi runs.
        ObjAutentica.token = token
    End Sub
    ''' <summary>
    ''' Partner selects the partner host, whose multi-company endpoints the Partner methods below
    ''' use; returns True only when a token is set and the probe request succeeds.
    ''' </summary>
    Public Function AutenticarApi(Optional Partner As Boolean = False) As Boolean

        'ver se o token esta gravado, verificar a api, e caso esteja nos testes, avisar

        If objApi.SandBox Then
            If Partner Then
                objApi.BaseURL = "https://partner.sandbox.deliveryvip.com.br/api"
            Else
                objApi.BaseURL = "https://app.sandbox.deliveryvip.com.br/api"
            End If
            ' Modal message box, so in sandbox mode each authentication blocks the calling thread
            ' until the user dismisses it.
            MsgBox("DeliveryVip em SANDBOX!", MsgBoxStyle.Exclamation)
        Else
            If Partner Then
                objApi.BaseURL = "https://partner.deliveryvip.com.br/api"
            Else
                objApi.BaseURL = "https://app.deliveryvip.com.br/api"
            End If
        End If


        ' An empty token skips the request and returns False without writing a log entry.
        If ObjAutentica.token <> "" Then
            ' The authorization value is the literal prefix "Token token=" followed by the raw
            ' token.
            objApi.Configure(objApi.BaseURL, "Token token=" & ObjAutentica.token, True, False)
            If Partner Then
                ' Probe request: the partner host lists its companies, the store host reads its
                ' own company; the body is only logged, and only Success decides the result.
                objApi.Execute("GET", "/v2/companies", "", "json")
            Else
                objApi.Execute("GET", "/v2/company", "", "json")
            End If

            If objApi.Success Then
                ' Access_Token is the flag the other methods test; it is assigned only here, so a
                ' failed authentication keeps whatever value an earlier success left.
                objApi.Access_Token = ObjAutentica.token
                objFuncoes.GravarLog("logDelivery-Vip", "AutenticarApi", objApi.Resposta)
                ' Only the last four characters of the token reach the log.
                objFuncoes.GravarLog("logDelivery-Vip", "AutenticarApi", "Token=****" & Right(ObjAutentica.token, 4))
                Return True
            Else
                objFuncoes.GravarLog("logDelivery-Vip", "AutenticarApi", objApi.Resposta, True)
            End If

        End If

        Return False
    End Function

    Public Function Get_Company() As Boolean
        'metodo get para buscar as informações da empresa

        If objApi.Access_Token <> "" Then
            objApi.Execute("GET", "/v1/company", "", "json")
            If objApi.Success Then
                ' JsonApiSerializerSettings unwraps the JSON:API document (data, attributes,
                ' relationships) into the flat Company model.
                objCompany = JsonConvert.DeserializeObject(Of Company)(objApi.Conteudo, New JsonApiSerializer.JsonApiSerializerSettings)
                Return True
            Else
                objFuncoes.GravarLog("logDelivery-Vip", "Get_Company", objApi.Resposta, True)
            End If
        End If

        Return False

    End Function

    Public Function Get_Partner_Companies() As Boolean
        'metodo get para buscar as informações da empresa

        If objApi.Access_Token <> "" Then
            objApi.Execute("GET", "/v1/companies", "", "json")
            If objApi.Success Then
                ' Same unwrapping, but the collection document becomes a list that replaces
                ' objCompanies as a whole.
                objCompanies = JsonConvert.DeserializeObject(Of List(Of Company))(objApi.Conteudo, New JsonApiSerializer.JsonApiSerializerSettings)
                Return True
            Else
                objFuncoes.GravarLog("logDelivery-Vip", "Get_Partner_Companies", objApi.Resposta, True)
            End If
        End If

        Return False

    End Function
    Public Function Get_Settings() As Boolean
        'metodo get para buscar a configuração e pegar a setting_id

        If objApi.Access_Token <> "" Then
            objApi.Execute("GET", "/v2/settings", "", "json")
            If objApi.Success Then
                objSettings = JsonConvert.DeserializeObject(Of Settings)(objApi.Conteudo, New JsonApiSerializer.JsonApiSerializerSettings)
                ' This id is the one the four settings PUT methods send back; until it is set they
                ' return False without making a request.
                ObjAutentica.SettingsId = objSettings.id

                Return True
            Else
                objFuncoes.GravarLog("logDelivery-Vip", "Get_Settings", objApi.Resposta, True)
            End If
        End If

        Return False

    End Function

    Public Function Get_Partner_Settings(ByVal CompanyID As String) As Boolean
        'metodo get para buscar a configuração e pegar a setting_id

        If objApi.Access_Token <> "" Then
            objApi.Execute("GET", "/v1/companies/" & CompanyID & "/settings", "", "json")
            If objApi.Success Then
                objSettings = JsonConvert.DeserializeObject(Of Settings)(objApi.Conteudo, New JsonApiSerializer.JsonApiSerializerSettings)
                ' SettingsId is shared with the store-mode methods and overwritten by each read,
                ' so a partner update for a company should follow a Get_Partner_Settings for that
                ' same company.
                ObjAutentica.SettingsId = objSettings.id

                Return True
            Else
                objFuncoes.GravarLog("logDelivery-Vip", "Get_Partner_Settings", objApi.Resposta, True)
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Always sends opened = True together with both times; Put_Status is the variant that can send
    ''' a closed state.
    ''' </summary>
    Public Function Post_Time(delivery_time As Integer, pickup_time As Integer) As Boolean

        If ObjAutentica.SettingsId <> "" Then
            'carrega objeto
            Dim objSetting As New Settings
            objSetting.id = ObjAutentica.SettingsId
            objSetting.delivery_time = delivery_time
            objSetting.pickup_time = pickup_time
            objSetting.opened = True

            ' With NullValueHandling.Ignore, reference-typed properties left as Nothing are
            ' omitted from the body instead of being sent as null.
            Dim jsonSettings As String = JsonConvert.SerializeObject(objSetting, New JsonApiSerializer.JsonApiSerializerSettings With {.NullValueHandling = NullValueHandling.Ignore})

            Dim resp As String = objApi.Execute("PUT", "/v2/settings", jsonSettings, "json")
            If objApi.Success Then
                Return True
            Else
                objFuncoes.GravarLog("logDelivery-Vip", "Post_Time", objApi.Resposta, True)
            End If
        End If

        Return False

    End Function

    Public Function Post_Partner_Time(ByVal CompanyID As String, ByVal delivery_time As Integer, ByVal pickup_time As Integer) As Boolean

        If ObjAutentica.SettingsId <> "" Then
            'carrega objeto
            Dim objSetting As New Settings
            objSetting.id = ObjAutentica.SettingsId
            objSetting.delivery_time = delivery_time
            objSetting.pickup_time = pickup_time
            objSetting.opened = True

            Dim jsonSettings As String = JsonConvert.SerializeObject(objSetting, New JsonApiSerializer.JsonApiSerializerSettings With {.NullValueHandling = NullValueHandling.Ignore})

            ' Same body as Post_Time, addressed to one company's settings under the partner path.
            Dim resp As String = objApi.Execute("PUT", "/v1/companies/" & CompanyID & "/settings", jsonSettings, "json")
            If objApi.Success Then
                Return True
            Else
                objFuncoes.GravarLog("logDelivery-Vip", "Post_Partner_Time", objApi.Resposta, True)
            End If
        End If

        Return False

    End Function


    ''' <summary>
    ''' Example: Put_Status(False, 40, 20) sends the stored settings id with delivery_time 40,
    ''' pickup_time 20 and opened false.
    ''' </summary>
    Public Function Put_Status(ByVal Status As Boolean, ByVal delivery_time As Integer, ByVal pickup_time As Integer) As Boolean

        If ObjAutentica.SettingsId <> "" Then
            'carrega objeto
            Dim objSetting As New Settings
            objSetting.id = ObjAutentica.SettingsId
            objSetting.delivery_time = delivery_time
            objSetting.pickup_time = pickup_time
            objSetting.opened = Status

            Dim jsonSettings As String = JsonConvert.SerializeObject(objSetting, New JsonApiSerializer.JsonApiSerializerSettings With {.NullValueHandling = NullValueHandling.Ignore})

            Dim resp As String = objApi.Execute("PUT", "/v2/settings", jsonSettings, "json")
            If objApi.Success Then
                Return True
            Else
                objFuncoes.GravarLog("logDelivery-Vip", "Put_Status", objApi.Resposta, True)
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Partner form of Put_Status; the body id still comes from ObjAutentica.SettingsId, not from
    ''' CompanyID.
    ''' </summary>
    Public Function Put_Partner_Status(ByVal CompanyID As String, ByVal Status As Boolean, ByVal delivery_time As Integer, ByVal pickup_time As Integer) As Boolean

        If ObjAutentica.SettingsId <> "" Then
            'carrega objeto
            Dim objSetting As New Settings
            objSetting.id = ObjAutentica.SettingsId
            objSetting.delivery_time = delivery_time
            objSetting.pickup_time = pickup_time
            objSetting.opened = Status

            Dim jsonSettings As String = JsonConvert.SerializeObject(objSetting, New JsonApiSerializer.JsonApiSerializerSettings With {.NullValueHandling = NullValueHandling.Ignore})

            Dim resp As String = objApi.Execute("PUT", "/v1/companies/" & CompanyID & "/settings", jsonSettings, "json")
            If objApi.Success Then
                Return True
            Else
                objFuncoes.GravarLog("logDelivery-Vip", "Put_Partner_Status", objApi.Resposta, True)
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Maps local status names to the service's order status strings without regard to case:
    ''' "Entregue" becomes "ENTREGUE" and returns "completed", "cancelado" returns "refused", and
    ''' any other text, including an empty string, returns "error".
    ''' </summary>
    Public Function ConverteStatus(ByVal Status As String) As String
        Select Case UCase(Status)
            Case "PENDENTE"
                Return "pending"
            Case "ACEITO"
                Return "preparing"
            Case "ENTREGANDO"
                Return "delivering"
            Case "ENTREGUE"
                Return "completed"
            Case "CANCELADO"
                Return "refused"
            Case Else
                Return "error"
        End Select
    End Function

#Region "Orders"
    ''' <summary>
    ''' When filejson is given, the order is read only from that local file and the API is never
    ''' called; a missing file returns False with no log entry and no fallback to the API.
    ''' </summary>
    Public Function Get_Order(ByVal id As String, Optional filejson As String = "") As Boolean

        If filejson <> "" Then
            If IO.File.Exists(filejson) Then
                Dim objReader As New IO.StreamReader(filejson)
                Dim json As String = objReader.ReadToEnd()
                objReader.Close()
                ' The file must hold the same JSON:API document the endpoint returns, since it
                ' goes through the same deserializer.
                objOrder = JsonConvert.DeserializeObject(Of Order)(json, New JsonApiSerializer.JsonApiSerializerSettings)
                Return True
            End If
        Else

            If objApi.Access_Token <> "" Then
                ' The include list asks the service to embed the customer, items, item variants
                ' and their variant items, so Order's relationships are filled in by one request.
                objApi.Execute("GET", "/v1/orders/" & id & "?include=customer,items,items.variants,items.variants.variant_items", "", "json")
                If objApi.Success Then
                    objOrder = JsonConvert.DeserializeObject(Of Order)(objApi.Conteudo, New JsonApiSerializer.JsonApiSerializerSettings)
                    Return True
                Else
                    objFuncoes.GravarLog("logDelivery-Vip", "Get_Order",
                    objApi.Resposta, True)
                End If
            End If
        End If
        Return False
    End Function
    Public Function Get_Partner_Order(ByVal id As String) As Boolean

        If objApi.Access_Token <> "" Then
            ' Adds company to the includes so a partner can tell which store the order belongs to;
            ' failures are logged under the name "Get_Order".
            objApi.Execute("GET", "/v1/orders/" & id & "?include=company,customer,items,items.variants,items.variants.variant_items", "", "json")
            If objApi.Success Then
                objOrder = JsonConvert.DeserializeObject(Of Order)(objApi.Conteudo, New JsonApiSerializer.JsonApiSerializerSettings)
                Return True
            Else
                objFuncoes.GravarLog("logDelivery-Vip", "Get_Order", objApi.Resposta, True)
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Builds an optional query suffix: Status "pending" yields "&amp;filter[by_status]=pending",
    ''' and an empty Status adds no status filter at all.
    ''' </summary>
    Public Function Get_Orders(Optional ByVal Status As String = "", Optional ByVal FiltrarData As Boolean = False) As Boolean
        Dim paramStatus As String = ""
        If objApi.Access_Token <> "" Then
            If Status <> "" Then
                paramStatus = "&filter[by_status]=" & Status
            End If
            ' From and to are both the current local date, so the filter covers only today by the
            ' machine clock.
            If FiltrarData = True Then paramStatus = paramStatus & "&filter[by_period][from]=" & Format(Date.Now, "yyyy-MM-dd") & "&filter[by_period][to]=" & Format(Date.Now, "yyyy-MM-dd")
            ' sort=-created_at asks for the newest orders first.
            objApi.Execute("GET", "/v2/orders?include=company,customer,items,items.variants,items.variants.variant_items&sort=-created_at" & paramStatus, "", "json")
            If objApi.Success Then
                objOrders = JsonConvert.DeserializeObject(Of List(Of Order))(objApi.Conteudo, New JsonApiSerializer.JsonApiSerializerSettings)
                Return True
            Else
                ' Logged with False as the last argument, unlike most failures here, which pass
                ' True.
                objFuncoes.GravarLog("logDelivery-Vip", "Get_Orders", objApi.Resposta, False)
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Unlike Get_Orders, the status filter is always sent; the default is "pending", and an empty
    ''' Status produces "&amp;filter[by_status]=" with no value.
    ''' </summary>
    Public Function Get_Partner_Orders(Optional ByVal Status As String = "pending", Optional ByVal FiltrarData As Boolean = False) As Boolean
        Dim paramStatus As String = "&filter[by_status]=" & Status
        If objApi.Access_Token <> "" Then
            If FiltrarData = True Then paramStatus = paramStatus & "&filter[by_period][from]=" & Format(Date.Now, "yyyy-MM-dd") & "&filter[by_period][to]=" & Format(Date.Now, "yyyy-MM-dd")
            objApi.Execute("GET", "/v1/orders?include=company,customer,items,items.variants,items.variants.variant_items&sort=-created_at" & paramStatus, "", "json")
            If objApi.Success Then
                objOrders = JsonConvert.DeserializeObject(Of List(Of Order))(objApi.Conteudo, New JsonApiSerializer.JsonApiSerializerSettings)
                Return True
            Else
                objFuncoes.GravarLog("logDelivery-Vip", "Get_Partner_Orders", objApi.Resposta, False)
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Sends an order transition; status is matched case-insensitively against accept, reject,
    ''' cancel, ready and delivered, each posted to its own sub-path.
    ''' </summary>
    Function Post_Order_Status(ByVal orderid As String, ByVal status As String, Optional ByVal MsgErro As Boolean = True) As Boolean
        ' Clears the client's previous request state before any of the branches below runs.
        objApi.ResetRequest()
        If objApi.Access_Token <> "" Then
            If status.ToLower = "accept" Then
                ' Each body is a minimal JSON:API document whose only content is the resource
                ' type, the plural of the action.
                objApi.Execute("POST", "/v1/orders/" & orderid & "/accept", "{""data"": {""type"": ""accepts""}}", "json")
            ElseIf status.ToLower = "reject" Then
                objApi.Execute("POST", "/v1/orders/" & orderid & "/reject", "{""data"": {""type"": ""rejects""}}", "json")
            ElseIf status.ToLower = "cancel" Then
                objApi.Execute("POST", "/v1/orders/" & orderid & "/cancel", "{""data"": {""type"": ""cancels""}}", "json")
            ElseIf status.ToLower = "ready" Then
                objApi.Execute("POST", "/v1/orders/" & orderid & "/ready", "{""data"": {""type"": ""readies""}}", "json")
            ElseIf status.ToLower = "delivered" Then
                objApi.Execute("POST", "/v1/orders/" & orderid & "/delivered", "{""data"": {""type"": ""delivereds""}}", "json")

            End If

            ' A status outside the five values sends nothing, so the result comes from objApi's
            ' state after ResetRequest; an HTTP 422 answer also counts as success and is not
            ' logged.
            If objApi.Success Or objApi.StatusCode = 422 Then
                Return True
            Else
                ' The attempted action is prefixed to the response in the log, and MsgErro is
                ' passed as GravarLog's last argument.
                objFuncoes.GravarLog("logDelivery-Vip", "Post_Order_Status", status & " -> " & objApi.Resposta, MsgErro)
            End If
        End If

        Return False
    End Function
#End Region

    ''' <summary>
    ''' POSTs the serialized quote request and stores the parsed answer in objQuote; failures are
    ''' logged under "Get_Order".
    ''' </summary>
    Public Function Get_Delivery_Quote(ByVal quote As Delivery_Quotes) As Boolean

        If objApi.Access_Token <> "" Then

            Dim obj As String = JsonConvert.SerializeObject(quote, New JsonApiSerializer.JsonApiSerializerSettings With {.NullValueHandling = NullValueHandling.Ignore})
            objApi.Execute("POST", "/v2/delivery-quote", obj, "json")

            If objApi.Success Then
                objQuote = JsonConvert.DeserializeObject(Of Delivery_Quotes_Retorno)(objApi.Conteudo, New JsonApiSerializer.JsonApiSerializerSettings)
                Return True
            Else
                objFuncoes.GravarLog("logDelivery-Vip", "Get_Order", objApi.Resposta, True)
            End If
        End If

        Return False
    End Function
    ''' <summary>
    ''' Sends no token check: the PUT goes out even before authentication. A status greater than
    ''' zero marks the product paused (1 gives paused True, 0 or negative gives False), and the HTTP
    ''' status code is returned converted to text, such as "200".
    ''' </summary>
    Public Function Patch_Product(ByVal idproduto As String, price As Decimal, status As Integer, Optional stock As Decimal = 0) As String
        'atualiza o preco e estoque do produto

        Dim p = New Products With {
                .id = idproduto,
                .paused = IIf(status > 0, True, False),
                .price = price
            }
        Dim obj As String = JsonConvert.SerializeObject(p, New JsonApiSerializer.JsonApiSerializerSettings With {.NullValueHandling = NullValueHandling.Ignore})

        objApi.Execute("PUT", "/v2/products/" & idproduto, obj, "json")
        ' Any code other than exactly 200 is logged with the response body, including other 2xx
        ' answers.
        If objApi.StatusCode <> 200 Then
            objFuncoes.GravarLog("logDelivery-Vip", "Patch_Product", objApi.Conteudo)
        End If
        Return objApi.StatusCode

    End Function
    ''' <summary>
    ''' Same pattern for one flavorable of a product's modifier; the path nests product, modifier
    ''' and flavorable ids, and idcomponente appears in both the path and the body.
    ''' </summary>
    Public Function Patch_Component(ByVal idproduto As String, ByVal idprodcompl As String, ByVal idcomponente As String, price As Decimal, status As Integer) As String
        'atualiza o preco e estoque do produto complement
        Dim c = New Flavorables With {
                .id = idcomponente,
                .paused = IIf(status > 0, True, False),
                .price = price
            }
        Dim obj As String = JsonConvert.SerializeObject(c, New JsonApiSerializer.JsonApiSerializerSettings With {.NullValueHandling = NullValueHandling.Ignore})
        objApi.Execute("PUT", "/v2/products/" & idproduto & "/modifiers/" & idprodcompl & "/flavorables/" & idcomponente, obj, "json")

        ' The response body is logged on every call, successful or not.
        objFuncoes.GravarLog("logDelivery-Vip", "Patch_Component", objApi.Conteudo)
        Return objApi.StatusCode
    End Function

    ''' <summary>
    ''' Builds the JSON:API body by hand instead of serializing a model; two products with ids "10"
    ''' and "11" produce a products array of two objects, each with an id string and a price. An
    ''' empty list still sends "products": []. The request is a PATCH despite the name.
    ''' </summary>
    Public Function Post_Products_Bulk(ByVal products As List(Of Products)) As Boolean
        Dim cont As Integer

        Dim json As New StringBuilder
        json.Append("{")
        json.Append("""data"": {")
        json.Append("""type"": ""products"",")
        json.Append("""attributes"": {")
        json.Append("""products"": [")

        For Each prod As Products In products
            ' cont places a comma before every element except the first, so the array stays valid
            ' JSON.
            If cont > 0 Then
                json.Append(",")
            End If
            ' The id is quoted as text, while the price comes from sqlDecimalJson and is inserted
            ' unquoted.
            json.Append("{ ""id"": """ & prod.id & """, ""price"": " & objFuncoes.sqlDecimalJson(prod.price) & "}")
            cont += 1
        Next

        ' These four closers match the array and the three objects opened above, in reverse order.
        json.Append("]")
        json.Append("}")
        json.Append("}")
        json.Append("}")

        objApi.Execute("PATCH", "/v2/bulk/products", json.ToString, "json")

        objFuncoes.GravarLog("logDelivery-Vip", "Post_Products_Bulk", objApi.Resposta)
        ' Returns Success, while the component variant returns the numeric status code.
        Return objApi.Success

    End Function

    ''' <summary>
    ''' Same hand-built layout as Post_Products_Bulk, but under type "flavorables" with a "flavors"
    ''' array, POSTed to one modifier of one product; the ids are Integers placed into the path.
    ''' </summary>
    Public Function Post_Components_Bulk(ByVal idproduto As Integer, ByVal idprodcompl As Integer, ByVal componentes As List(Of Flavors)) As Integer

        Dim cont As Integer

        Dim json As New StringBuilder
        json.Append("{")
        json.Append("""data"": {")
        json.Append("""type"": ""flavorables"",")
        json.Append("""attributes"": {")
        json.Append("""flavors"": [")

        For Each prod As Flavors In componentes
            If cont > 0 Then
                json.Append(",")
            End If
            json.Append("{ ""id"": """ & prod.id & """, ""price"": " & objFuncoes.sqlDecimalJson(prod.price) & "}")
            cont += 1
        Next

        json.Append("]")
        json.Append("}")
        json.Append("}")
        json.Append("}")

        objApi.Execute("POST", "/v2/products/" & idproduto & "/modifiers/" & idprodcompl & "/flavorables", json.ToString, "json")

        objFuncoes.GravarLog("logDelivery-Vip", "Post_Components_Bulk", objApi.Conteudo)

        ' Returns the HTTP status code as an Integer, and the response body is logged whatever the
        ' outcome.
        Return (objApi.StatusCode)

    End Function

    ''' <summary>
    ''' Reads the whole product list and replaces objProducts only when the request succeeds;
    ''' failures are logged with False as the last argument.
    ''' </summary>
    Public Function Get_Products() As Boolean

        If objApi.Access_Token <> "" Then
            objApi.Execute("GET", "/v2/products", "", "json")
            If objApi.Success Then
                objProducts = JsonConvert.DeserializeObject(Of List(Of Products))(objApi.Conteudo, New JsonApiSerializer.JsonApiSerializerSettings)
                Return True
            Else
                objFuncoes.GravarLog("logDelivery-Vip", "Get_Products", objApi.Resposta, False)
            End If
        End If

        Return False

    End Function

End Class
End Namespace
