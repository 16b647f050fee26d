' Wraps the REST API of a delivery platform for one merchant or a list of merchants. ConfigurarAPI
' sets the base address and credentials and records the merchant ids; AutenticarApi then obtains a
' bearer token, and every other call checks for that token before it sends anything. Polling,
' merchant status, catalog, order, tab and store-linking calls all share the single objApi client,
' so each method reads objApi.Success, Conteudo, Resposta and StatusCode right after its own
' Execute. Results stay in public fields for callers to read after a True return. Calls must
' follow the order configure, authenticate, then use, and a 401 while polling triggers a new
' authentication.
Imports System.Linq
Imports JsonApiSerializer
Imports Newtonsoft.Json
Imports Torronex.FrameworkVB
Imports Torronex.Models.Delivery
Imports Torronex.Models.Delivery.VIPv3

Namespace Integracoes.Delivery
Public Class Vipv3

    ''' <summary>
    ''' Shared HTTP client whose token, success flag, body and status code are overwritten by every
    ''' Execute, so a result must be read before the next call.
    ''' </summary>
    Public objApi As clsApi = New clsApi
    Public objAutentica As New VIPv3.Autenticacao
    ''' <summary>
    ''' Replaced by the deserialized list on each successful Get_Events poll.
    ''' </summary>
    Public objEvents As List(Of VIPv3.Order.Event_Root) = New List(Of VIPv3.Order.Event_Root)
    ''' <summary>
    ''' Filled only when the id given to ConfigurarAPI contains "|". When it is non-empty, polling,
    ''' Get_Merchant and Post_Merchant act on every id in it instead of only
    ''' objAutentica.MerchantId.
    ''' </summary>
    Public listaMerchants As List(Of String) = New List(Of String)
    Public objPesquisaMerchants As New List(Of VIPv3.Merchant.Merchant)
    Public objMerchant As New VIPv3.Order.Merchant
    ''' <summary>
    ''' Replaced by each successful Get_Order.
    ''' </summary>
    Public objOrder As New VIPv3.Order.Order_Root
    ''' <summary>
    ''' Raw JSON of the last order loaded by Get_Order, whether it came from a file or from the API.
    ''' </summary>
    Public objJson As String


    ''' <summary>
    ''' Splits a "|"-separated id string, so "A|B" gives listaMerchants {A, B} and MerchantId A.
    ''' That single id is what Get_Catalog, the catalog posts and the tab methods use. A single id
    ''' leaves listaMerchants unchanged. Must run before AutenticarApi, because it sets BaseURL and
    ''' the credentials according to objApi.SandBox.
    ''' </summary>
    Public Sub ConfigurarAPI(merchantid As String)
        If merchantid <> "" Then

            If InStr(merchantid, "|") Then
                listaMerchants = Split(merchantid, "|").ToList
                objAutentica.MerchantId = Split(merchantid, "|")(0)
            Else
                objAutentica.MerchantId = merchantid
            End If
        Else
            objAutentica.MerchantId = ""
        End If

        ' Sandbox mode also shows a warning box every time the API is configured.
        If objApi.SandBox = True Then
            objApi.BaseURL = "https://api-sandbox.deliveryvip.com.br"
            objAutentica.client_id = "YOUR_SANDBOX_CLIENT_ID"
            objAutentica.client_secret = "YOUR_SANDBOX_CLIENT_SECRET"
            objAutentica.grant_type = "client_credentials"

            MsgBox("DeliveryVip em SANDBOX!", MsgBoxStyle.Exclamation)
        Else
            objApi.BaseURL = "https://api.deliveryvip.com.br"

            objAutentica.client_id = "YOUR_CLIENT_ID"
            objAutentica.client_secret = "YOUR_CLIENT_SECRET"
            objAutentica.grant_type = "client_credentials"
        End If
    End Sub
    ''' <summary>
    ''' Sends the credentials form-encoded to the token endpoint, and on success reconfigures objApi
    ''' to send "Bearer &lt;token&gt;" on later requests. Returns False without any request when
    ''' either credential is empty, and logs the response in both outcomes.
    ''' </summary>
    Public Function AutenticarApi() As Boolean
        If objAutentica.client_id <> "" And objAutentica.client_secret <> "" Then
            Dim datas As String = String.Format("client_id={0}&client_secret={1}&grant_type={2}", objAutentica.client_id, objAutentica.client_secret, objAutentica.grant_type)

            objApi.Execute("POST", objApi.BaseURL & "/authentication/v1/oauth/token", datas, "form")
            If objApi.Success Then
                objApi.Configure(objApi.BaseURL, "Bearer " & objApi.Access_Token)
                objFuncoes.GravarLog("logAPI-DeliveryVip", "AutenticarApi", "MerchantId=" & objAutentica.MerchantId)
                objFuncoes.GravarLog("logAPI-DeliveryVip", "AutenticarApi", objApi.Resposta)
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI-DeliveryVip", "AutenticarApi", objApi.Resposta, True)
        Return False
    End Function
    ''' <summary>
    ''' Sends one x-polling-merchants header per listed merchant, or one for MerchantId alone, then
    ''' replaces objEvents. Returns False without a token or on failure. A 401 re-authenticates so a
    ''' later poll can succeed, but this call still returns False.
    ''' </summary>
    Public Function Get_Events() As Boolean
        If objApi.Access_Token <> "" Then
            If listaMerchants.Count > 0 Then
                For Each merchantid As String In listaMerchants
                    objApi.AddHeader("x-polling-merchants", merchantid)
                Next
            Else
                objApi.AddHeader("x-polling-merchants", objAutentica.MerchantId)
            End If

            objApi.Execute("GET", "/merchant/v3/events:polling", "", "json")
            If objApi.Success Then
                objEvents = JsonConvert.DeserializeObject(Of List(Of Order.Event_Root))(objApi.Conteudo)
                Return True
            End If
        End If

        objFuncoes.GravarLog("logAPI-DeliveryVip", "Get_Events", objApi.Conteudo)
        If objApi.StatusCode = 401 Then
            AutenticarApi()
        End If

        Return False
    End Function
    ''' <summary>
    ''' With a merchant list, the argument is ignored and each listed merchant is fetched. It
    ''' returns True only when every merchant reports AVAILABLE, so two available out of three gives
    ''' False. objMerchant keeps the last merchant read. Without a list, any successful fetch of the
    ''' given id returns True whatever its status.
    ''' </summary>
    Public Function Get_Merchant(merchantid As String) As Boolean
        If objApi.Access_Token <> "" Then
            If listaMerchants.Count > 0 Then
                Dim cont As Integer = 0
                For Each merchant As String In listaMerchants
                    merchantid = merchant
                    objApi.Execute("GET", String.Format("/merchant/v3/{0}", merchantid), "", "json")
                    If objApi.Success Then
                        objMerchant = JsonConvert.DeserializeObject(Of Order.Merchant)(objApi.Conteudo)
                        If objMerchant.status = "AVAILABLE" Then
                            cont = cont + 1
                        End If
                    End If
                    objFuncoes.GravarLog("logAPI-DeliveryVip", "Get_Merchant", objApi.Conteudo)

                Next
                If cont = listaMerchants.Count Then
                    Return True
                End If

            Else
                objApi.Execute("GET", String.Format("/merchant/v3/{0}", merchantid), "", "json")
                If objApi.Success Then
                    objMerchant = JsonConvert.DeserializeObject(Of Order.Merchant)(objApi.Conteudo)
                    Return True
                End If
                objFuncoes.GravarLog("logAPI-DeliveryVip", "Get_Merchant", objApi.Conteudo)

            End If
        End If

        Return False
    End Function
    ''' <summary>
    ''' Reads the same merchant resource as Get_Merchant, but deserializes it as a catalog root for
    ''' MerchantId. Nothing means there was no token or the request failed, and the body is logged
    ''' in that case.
    ''' </summary>
    Public Function Get_Catalog() As VIPv3.Catalog.MerchantRoot
        If objApi.Access_Token <> "" Then
            ' Here the Boolean returned by Execute is checked as well as objApi.Success.
            If objApi.Execute("GET", String.Format("/merchant/v3/{0}", objAutentica.MerchantId), "", "json") Then
                If objApi.Success Then
                    Return JsonConvert.DeserializeObject(Of VIPv3.Catalog.MerchantRoot)(objApi.Conteudo)
                End If
            End If
        End If
        objFuncoes.GravarLog("logAPI-DeliveryVip", "Get_Catalog", objApi.Conteudo)

        Return Nothing
    End Function
    ''' <summary>
    ''' Posts caller-built JSON unchanged; upsert and update differ only in the endpoint path.
    ''' </summary>
    Public Function Post_UpsertCatalog(dados As String) As Boolean
        If objApi.Access_Token <> "" Then

            If objApi.Execute("POST", String.Format("/merchant/v3/{0}/merchantUpsert", objAutentica.MerchantId), dados, "json") Then
                If objApi.Success Then
                    Return True
                End If
            End If
        End If
        objFuncoes.GravarLog("logAPI-DeliveryVip", "Post_UpsertCatalog", objApi.Conteudo)

        Return False
    End Function
    Public Function Post_UpdateCatalog(dados As String) As Boolean
        If objApi.Access_Token <> "" Then

            If objApi.Execute("POST", String.Format("/merchant/v3/{0}/merchantUpdate", objAutentica.MerchantId), dados, "json") Then
                If objApi.Success Then
                    Return True
                End If
            End If
        End If
        objFuncoes.GravarLog("logAPI-DeliveryVip", "Post_UpdateCatalog", objApi.Conteudo)

        Return False
    End Function
    ''' <summary>
    ''' Builds one SERVICE update holding the open or closed status and the delivery and takeout
    ''' times, then posts that same body to each listed merchant or to MerchantId alone. With a
    ''' list, True needs every post to succeed. Each failure is logged inside the loop, and the
    ''' final log line also runs when any post failed.
    ''' </summary>
    Public Function Post_Merchant(opened As Boolean, deliverytime As Integer, takeouttime As Integer) As Boolean
        If objApi.Access_Token <> "" Then
            Dim listaUpdates As New List(Of Order.UpdateTime_Object)
            Dim merchantStatus As String = IIf(opened, "AVAILABLE", "UNAVAILABLE")
            listaUpdates.Add(New Order.UpdateTime_Object With {.serviceType = "DELIVERY", .serviceTime = deliverytime})
            listaUpdates.Add(New Order.UpdateTime_Object With {.serviceType = "TAKEOUT", .serviceTime = takeouttime})

            Dim dados = JsonConvert.SerializeObject(New Order.UpdateTime With {.entityType = "SERVICE", .merchantStatus = merchantStatus, .updatedObjects = listaUpdates})

            If listaMerchants.Count > 0 Then
                Dim cont As Integer = 0
                For Each merchant As String In listaMerchants
                    objApi.Execute("POST", String.Format("/merchant/v3/{0}/merchantUpdate", merchant), dados, "json")
                    If objApi.Success Then
                        cont = cont + 1
                    Else
                        objFuncoes.GravarLog("logAPI-DeliveryVip", "Post_Merchant", objApi.Resposta)
                    End If
                Next
                If cont = listaMerchants.Count Then
                    Return True
                End If
            Else

                objApi.Execute("POST", String.Format("/merchant/v3/{0}/merchantUpdate", objAutentica.MerchantId), dados, "json")
                If objApi.Success Then
                    Return True
                End If
            End If

        End If
        objFuncoes.GravarLog("logAPI-DeliveryVip", "Post_Merchant", objApi.Resposta)

        Return False
    End Function
    ''' <summary>
    ''' Acknowledges one event by id so the platform marks it handled. The id is placed into the
    ''' JSON array text as is.
    ''' </summary>
    Public Function Post_Acknow_Event(idevent As String) As Boolean

        If objApi.Access_Token <> "" Then
            Dim datas As String = "[{""id"":""" & idevent & """}]"
            objApi.Execute("POST", "/merchant/v3/events/acknowledgment", datas, "json")
            If objApi.Success Then
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI-DeliveryVip", "Post_Acknow_Event", objApi.Conteudo)

        Return False
    End Function
    ''' <summary>
    ''' When filejson names an existing file, the order is loaded from it with JsonApiSerializer
    ''' settings and no network call. A named file that does not exist returns False without trying
    ''' the API. Otherwise the order is fetched with its option groups included. Both paths keep the
    ''' raw JSON in objJson.
    ''' </summary>
    Public Function Get_Order(orderid As String, Optional filejson As String = "") As Boolean
        If filejson <> "" Then
            If System.IO.File.Exists(filejson) Then
                Dim sr = New System.IO.StreamReader(filejson)
                Dim json = sr.ReadToEnd()
                sr.Close()
                objOrder = JsonConvert.DeserializeObject(Of Order.Order_Root)(json, New JsonApiSerializerSettings())
                objJson = json
                Return True
            End If
        ElseIf objApi.Access_Token <> "" Then
            objApi.Execute("GET", String.Format("/merchant/v3/orders/{0}?views[]=optionGroups", orderid), "", "json")
            If objApi.Success Then
                objOrder = JsonConvert.DeserializeObject(Of Order.Order_Root)(objApi.Conteudo)
                objJson = objApi.Conteudo
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI-DeliveryVip", "Get_Order", objApi.Conteudo)

        Return False
    End Function
    ''' <summary>
    ''' The status string becomes the final path segment. A 422 reply is accepted as success along
    ''' with objApi.Success, so the caller gets True in both cases.
    ''' </summary>
    Public Function Post_Order_Status(orderid As String, status As String) As Boolean
        If objApi.Access_Token <> "" Then
            objApi.Execute("POST", String.Format("/merchant/v3/orders/{0}/{1}", orderid, status), "", "json")
            If objApi.Success Or objApi.StatusCode = 422 Then
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI-DeliveryVip", "Post_Order_Status", status & " -> " & objApi.Resposta, True)
        Return False
    End Function
    ''' <summary>
    ''' Looks up stores by identifier on the partner endpoint. An empty body returns False even when
    ''' the request succeeded.
    ''' </summary>
    Public Function Get_Store_Consult(identifier As String) As Boolean
        If objApi.Access_Token <> "" Then
            objApi.Execute("GET", String.Format("/partner/v2/merchants?merchantIdentifier={0}", identifier), "", "json")
            If objApi.Success Then
                If objApi.Conteudo <> "" Then
                    objPesquisaMerchants = JsonConvert.DeserializeObject(Of List(Of VIPv3.Merchant.Merchant))(objApi.Conteudo)
                    Return True
                End If
            End If
        End If

        objFuncoes.GravarLog("logAPI-DeliveryVip", "Get_Store_Identifier", objApi.Resposta, True)
        Return False
    End Function
    ''' <summary>
    ''' Links the given merchant to this application with scope od.all. msgerro is passed on to the
    ''' log call when this fails.
    ''' </summary>
    Public Function Post_Store_Connect(merchantid As String, msgerro As Boolean) As Boolean
        If objApi.Access_Token <> "" Then

            Dim datas = JsonConvert.SerializeObject(New With {
                    .application = New With {.applicationId = "YOUR_APPLICATION_ID", .scopes = "od.all"}
            })
            objApi.Execute("POST", String.Format("/partner/v2/merchants/{0}/applications", merchantid), datas, "json")
            If objApi.Success Then
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI-DeliveryVip", "Post_Connect_Store", objApi.Resposta, msgerro)
        Return False
    End Function
    ''' <summary>
    ''' Creates a tab for MerchantId from the name, code and status, serialized as a JSON object.
    ''' </summary>
    Public Function Post_Tab(tabname As String, tabcode As String, tabstatus As String) As Boolean
        If objApi.Access_Token <> "" Then

            Dim datas = New With {.name = tabname, .code = tabcode, .status = tabstatus}
            Dim corpo = JsonConvert.SerializeObject(datas)

            objApi.Execute("POST", String.Format("/merchant/v3/{0}/tabs", objAutentica.MerchantId), corpo, "json")
            If objApi.Success Then
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI-DeliveryVip", "Post_Tab", objApi.Resposta)
        Return False
    End Function
    ''' <summary>
    ''' Opened and Closed differ only in the last path segment, and the tab id travels in the URL.
    ''' </summary>
    Public Function Post_Tab_Opened(id As String) As Boolean
        If objApi.Access_Token <> "" Then
            objApi.Execute("POST", String.Format("/merchant/v3/{0}/tabs/{1}/opened", objAutentica.MerchantId, id), "", "json")
            If objApi.Success Then
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI-DeliveryVip", "Post_Tab_Opened", objApi.Resposta)
        Return False
    End Function
    Public Function Post_Tab_Closed(id As String) As Boolean
        If objApi.Access_Token <> "" Then
            objApi.Execute("POST", String.Format("/merchant/v3/{0}/tabs/{1}/closed", objAutentica.MerchantId, id), "", "json")
            If objApi.Success Then
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI-DeliveryVip", "Post_Tab_Closed", objApi.Resposta)
        Return False
    End Function

    ''' <summary>
    ''' Joins the payment method names through objFuncoes.Concat with "," as separator, and returns
    ''' "" when payments is Nothing. The parameter shadows the objOrder field of the class.
    ''' </summary>
    Public Function BuscaPagamentos(objOrder As VIPv3.Order.Order_Root) As String
        Dim strPayments = ""
        If Not IsNothing(objOrder.payments) Then
            For Each pagamento In objOrder.payments.methods
                strPayments = objFuncoes.Concat(strPayments, pagamento.method, ",")
            Next
        End If
        Return strPayments
    End Function
    ''' <summary>
    ''' Maps API order statuses to local names without regard to case. DISPATCHED and
    ''' READY_FOR_PICKUP both become ENTREGANDO, and any other value gives ERRO.
    ''' </summary>
    Public Function ConverteStatus(Status As String) As String
        Select Case UCase(Status)
            Case "PENDING"
                Return "PENDENTE"
            Case "CONFIRMED"
                Return "ACEITO"
            Case "DISPATCHED", "READY_FOR_PICKUP"
                Return "ENTREGANDO"
            Case "CONCLUDED"
                Return "ENTREGUE"
            Case "CANCELLED"
                Return "CANCELADO"
            Case Else
                Return "ERRO"
        End Select
    End Function

End Class
End Namespace
