' Wraps the delivery platform's merchant REST API for a single merchant. One of the Configurar
' methods fills in the credentials and base URL, and AutenticarApiCent requests a token through
' the shared objApi instance. Every later call needs objApi.Access_Token to be non-empty and sends
' it as a Bearer header. Each request method follows the same steps: Configure, Execute, then
' Json.NET deserializes objApi.Conteudo into a public field or a return value. Because objApi
' keeps only the last response, read each call's outcome before issuing the next one.
Imports Newtonsoft.Json
Imports Torronex.FrameworkVB
Imports Torronex.Models.Delivery.iFoodv3
Imports Torronex.Models.Delivery.iFoodv3.Order

Namespace Integracoes.Delivery
Public Class iFoodv3

#Region "Propriedades"
    ''' <summary>
    ''' Single HTTP client shared by every method, so its headers, Success flag and response body
    ''' reflect whichever call ran last.
    ''' </summary>
    Public objApi As New clsApi
    Public ObjAutentica As New Autenticacao
    ''' <summary>
    ''' Result holders overwritten by Get_Company, Get_Company_Status, Get_Events and Get_Order
    ''' respectively; they keep their previous content when a call fails.
    ''' </summary>
    Public objMerchant As New merchant_root
    Public objMerchantStatus As New List(Of merchant_status)
    Public objEvents As New List(Of event_root)
    Public objUserCode As New UserCode
    Public objOrder As New order_root

    ''' <summary>
    ''' Raw JSON of the last order loaded by Get_Order, from either the file or the API, kept
    ''' alongside the deserialized objOrder.
    ''' </summary>
    Public objJson As String

#End Region


    ''' <summary>
    ''' Stores the merchant id and refresh token and sets the base URL, but does not call
    ''' objApi.Configure. objApi.SandBox must already be set before this call, because the sandbox
    ''' branch replaces the given merchant id as well as the client credentials and shows a message
    ''' box.
    ''' </summary>
    Sub ConfigurarApi(ByVal merchantid As String, ByVal refreshToken As String)
        ObjAutentica.merchantId = merchantid
        objApi.Refresh_Token = refreshToken
        objApi.BaseURL = "https://merchant-api.ifood.com.br"
        If objApi.SandBox Then
            ObjAutentica.merchantId = "YOUR_SANDBOX_MERCHANT_ID"
            ObjAutentica.clientId = "YOUR_SANDBOX_CLIENT_ID"
            ObjAutentica.clientSecret = "YOUR_SANDBOX_CLIENT_SECRET"
            MsgBox("iFood em SANDBOX!", MsgBoxStyle.Exclamation)
        Else
            ObjAutentica.clientId = "YOUR_CLIENT_ID"
            ObjAutentica.clientSecret = "YOUR_CLIENT_SECRET"
        End If

    End Sub

    ''' <summary>
    ''' Variant without a refresh token. It calls Configure with an empty authorization value, so
    ''' the token request that follows carries no Bearer header. The sandbox check again overrides
    ''' the merchant id passed in.
    ''' </summary>
    Sub ConfigurarApiCent(ByVal merchantid As String)
        ObjAutentica.merchantId = merchantid
        objApi.BaseURL = "https://merchant-api.ifood.com.br"
        objApi.Configure(objApi.BaseURL, "", True, False)

        If objApi.SandBox Then
            ObjAutentica.merchantId = "YOUR_SANDBOX_MERCHANT_ID"
            ObjAutentica.clientId = "YOUR_SANDBOX_CENTRALIZED_CLIENT_ID"
            ObjAutentica.clientSecret = "YOUR_SANDBOX_CENTRALIZED_CLIENT_SECRET"
        Else
            ObjAutentica.clientId = "YOUR_CENTRALIZED_CLIENT_ID"
            ObjAutentica.clientSecret = "YOUR_CENTRALIZED_CLIENT_SECRET"
        End If

    End Sub


#Region "Autenticacao"

    ''' <summary>
    ''' Client-credentials login, using whichever credentials a Configurar method stored earlier.
    ''' The full URL is passed here, while the other methods pass paths relative to BaseURL. On
    ''' success only ExpiresIn is copied into ObjAutentica; the token itself is read by later
    ''' methods from objApi.Access_Token.
    ''' </summary>
    Function AutenticarApiCent() As Boolean

        Dim vParam As String
        ' Form-encoded body built by plain concatenation, e.g.
        ' clientId=a&clientSecret=b&grantType=client_credentials.
        vParam = String.Format("clientId={0}&clientSecret={1}&grantType=client_credentials", ObjAutentica.clientId, ObjAutentica.clientSecret)
        objApi.Execute("POST", objApi.BaseURL & "/authentication/v1.0/oauth/token", vParam, "form")

        If objApi.Success Then
            ObjAutentica.expiresIn = objApi.ExpiresIn
            AppGlobals.objFuncoes.GravarLog("logAPI-iFood", "AutenticarApiCent", "merchantId=" & ObjAutentica.merchantId, False)
            AppGlobals.objFuncoes.GravarLog("logAPI-iFood", "AutenticarApiCent", objApi.Resposta, False)
            Return True
        Else
            ' Unlike the success logs and the other failure logs in this class, this one passes
            ' True as the final GravarLog argument.
            AppGlobals.objFuncoes.GravarLog("logAPI-iFood", "AutenticarApiCent", objApi.Conteudo, True)
            Return False
        End If

    End Function

#End Region

#Region "Loja"

    ''' <summary>
    ''' Loads the merchant's details into objMerchant. Returns False without sending a request when
    ''' no token exists.
    ''' </summary>
    Function Get_Company() As Boolean
        If objApi.Access_Token <> "" Then
            objApi.Configure(objApi.BaseURL, "Bearer " & objApi.Access_Token, True, False)
            objApi.Execute("GET", String.Format("/merchant/v1.0/merchants/{0}", ObjAutentica.merchantId), "", "json")

            If objApi.Success Then
                objMerchant = JsonConvert.DeserializeObject(Of merchant_root)(objApi.Conteudo)
                Return True
            End If
        End If

        ' Reached both when the token is empty and when the request fails, so the logged body may
        ' come from an earlier call.
        AppGlobals.objFuncoes.GravarLog("logAPI-iFood", "Get_Company", objApi.Conteudo, False)
        Return False

    End Function

    ''' <summary>
    ''' Same flow as Get_Company, but the status endpoint answers with a list, which replaces
    ''' objMerchantStatus.
    ''' </summary>
    Function Get_Company_Status() As Boolean
        If objApi.Access_Token <> "" Then
            objApi.Configure(objApi.BaseURL, "Bearer " & objApi.Access_Token, True, False)
            objApi.Execute("GET", String.Format("/merchant/v1.0/merchants/{0}/status", ObjAutentica.merchantId), "", "json")

            If objApi.Success Then
                objMerchantStatus = JsonConvert.DeserializeObject(Of List(Of merchant_status))(objApi.Conteudo)
                Return True
            End If
        End If

        AppGlobals.objFuncoes.GravarLog("logAPI-iFood", "Get_Company_Status", objApi.Conteudo, False)
        Return False

    End Function

#End Region

#Region "Order"

    ''' <summary>
    ''' Polls for new events, scoped to this merchant through the x-polling-merchants header, and
    ''' replaces objEvents with the result. Failures are logged only when a request was actually
    ''' sent.
    ''' </summary>
    Function Get_Events() As Boolean
        If objApi.Access_Token <> "" Then
            objApi.Configure(objApi.BaseURL, "Bearer " & objApi.Access_Token, True, False)
            objApi.AddHeader("x-polling-merchants", ObjAutentica.merchantId)
            objApi.Execute("GET", "/order/v1.0/events:polling", "", "json")

            If objApi.Success Then
                objEvents = JsonConvert.DeserializeObject(Of List(Of event_root))(objApi.Conteudo)
                Return True
            Else
                AppGlobals.objFuncoes.GravarLog("logAPI-iFood", "Get_Events", objApi.Conteudo, False)
            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Acknowledges one event by id. The body is a hand-built one-element array, e.g. idevento
    ''' "abc" gives [{"id":"abc"}].
    ''' </summary>
    Function Post_Acknow_Event(ByVal idevento As String) As Boolean
        If objApi.Access_Token <> "" Then
            objApi.Configure(objApi.BaseURL, "Bearer " & objApi.Access_Token, True, False)
            Dim json As String = "[{""id"":""" & idevento & """}]"
            objApi.Execute("POST", "/order/v1.0/events/acknowledgment", json, "json")
            If objApi.Success Then
                Return True
            End If
        End If

        AppGlobals.objFuncoes.GravarLog("logAPI-iFood", "Post_Acknow_Event", objApi.Conteudo, False)
        Return False
    End Function


    ''' <summary>
    ''' With filejson set, the order is read from that local file and orderid is ignored. If the
    ''' file does not exist, the method returns False without falling back to the online query.
    ''' Without filejson, the order is fetched from the API. In both successful cases objOrder and
    ''' objJson are set together.
    ''' </summary>
    Function Get_Order(ByVal orderid As String, Optional ByVal filejson As String = "") As Boolean

        If filejson <> "" Then
            If System.IO.File.Exists(filejson) Then
                Dim reader As New IO.StreamReader(filejson)
                Dim text As String = reader.ReadToEnd()
                ' The reader is closed before deserializing, so the file is released even if the
                ' JSON later fails to parse.
                reader.Close()
                objOrder = JsonConvert.DeserializeObject(Of order_root)(text)
                objJson = text
                Return True
            End If
        Else 'ConsultarOnline
            If objApi.Access_Token <> "" Then
                objApi.Configure(objApi.BaseURL, "Bearer " & objApi.Access_Token, True, False)
                objApi.Execute("GET", "/order/v1.0/orders/" & orderid, "", "json")
                If objApi.Success Then
                    objOrder = JsonConvert.DeserializeObject(Of order_root)(objApi.Conteudo)
                    objJson = objApi.Conteudo
                    Return True
                End If
            End If
        End If

        AppGlobals.objFuncoes.GravarLog("logAPI-iFood", "Get_Order", objApi.Conteudo, False)
        Return False

    End Function

    ''' <summary>
    ''' status becomes the last path segment of the POST. Only "requestCancellation" sends a body;
    ''' every other status posts an empty one. MsgErro is forwarded as the final GravarLog argument,
    ''' and the log records objApi.Resposta rather than Conteudo.
    ''' </summary>
    Function Post_Order_Status(ByVal orderid As String, ByVal status As String, Optional ByVal Motivo As String = "", Optional ByVal MsgErro As Boolean = True) As Boolean
        If objApi.Access_Token <> "" Then
            If status = "requestCancellation" Then
                ' Motivo is expected as a three-character code, three separator characters, then
                ' the reason text: "123 - Texto" yields cancellationCode "123" and reason "Texto",
                ' because Mid starts at character 7. A shorter Motivo gives an empty reason.
                Dim json As String = "{""reason"": """ & Mid(Motivo, 7) & """, ""cancellationCode"": """ & Left(Motivo, 3) & """}"
                objApi.Configure(objApi.BaseURL, "Bearer " & objApi.Access_Token, True, False)
                objApi.Execute("POST", "/order/v1.0/orders/" & orderid & "/" & status, json, "json")
            Else
                objApi.Configure(objApi.BaseURL, "Bearer " & objApi.Access_Token, True, False)
                objApi.Execute("POST", "/order/v1.0/orders/" & orderid & "/" & status, "", "json")
            End If

            If objApi.Success Then
                Return True
            End If
        End If

        AppGlobals.objFuncoes.GravarLog("logAPI-iFood", "Post_Order_Status", status & " -> " & objApi.Resposta, MsgErro)
        Return False

    End Function

    ''' <summary>
    ''' Maps remote order states onto local status names. UCase makes the match case-insensitive, so
    ''' "confirmed" yields "ACEITO". Several remote codes can collapse into one local value, and any
    ''' unlisted or empty status returns "ERRO".
    ''' </summary>
    Function ConverteStatus(ByVal Status As String) As String
        Select Case UCase(Status)
            Case "PLACED", "REQUEST_DRIVER", "REQUEST_DRIVER_AVAILABILITY"
                Return "PENDENTE"
            Case "CONFIRMED"
                Return "ACEITO"
            Case "DISPATCHED", "READY_TO_PICKUP"
                Return "ENTREGANDO"
            Case "CONCLUDED"
                Return "ENTREGUE"
            Case "CANCELLED"
                Return "CANCELADO"
            Case Else
                Return "ERRO"
        End Select

    End Function

#End Region

#Region "Catálogo"

    ''' <summary>
    ''' Returns Nothing both when the token is missing and when the request fails, so callers must
    ''' check for Nothing before using the list.
    ''' </summary>
    Function Get_Catalogs() As List(Of Torronex.Models.Delivery.iFoodv3.CatalogAPI.Catalog)

        If objApi.Access_Token <> "" Then
            objApi.Configure(objApi.BaseURL, "Bearer " & objApi.Access_Token, True, False)
            objApi.Execute("GET", String.Format("/catalog/v2.0/merchants/{0}/catalogs", ObjAutentica.merchantId), "", "json")

            If objApi.Success Then
                Return JsonConvert.DeserializeObject(Of List(Of Torronex.Models.Delivery.iFoodv3.CatalogAPI.Catalog))(objApi.Conteudo)
            Else
                AppGlobals.objFuncoes.GravarLog("logAPI-iFood", "Get_Catalogs", objApi.Conteudo, False)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' CatalogId is untyped, so any value is formatted into the path through its string form.
    ''' </summary>
    Function Get_Categories(ByVal CatalogId) As List(Of Torronex.Models.Delivery.iFoodv3.CatalogAPI.Category)

        If objApi.Access_Token <> "" Then
            objApi.Configure(objApi.BaseURL, "Bearer " & objApi.Access_Token, True, False)
            objApi.Execute("GET", String.Format("/catalog/v2.0/merchants/{0}/catalogs/{1}/categories", ObjAutentica.merchantId, CatalogId), "", "json")

            If objApi.Success Then
                Return JsonConvert.DeserializeObject(Of List(Of Torronex.Models.Delivery.iFoodv3.CatalogAPI.Category))(objApi.Conteudo)
            Else
                AppGlobals.objFuncoes.GravarLog("logAPI-iFood", "Get_Categories", objApi.Conteudo, False)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' GroupId fills the catalog slot of the sellableItems path, so it must hold a catalog id.
    ''' </summary>
    Function Get_Products(ByVal GroupId As String) As List(Of Torronex.Models.Delivery.iFoodv3.CatalogAPI.Item)

        If objApi.Access_Token <> "" Then
            objApi.Configure(objApi.BaseURL, "Bearer " & objApi.Access_Token, True, False)
            objApi.Execute("GET", String.Format("/catalog/v2.0/merchants/{0}/catalogs/{1}/sellableItems", ObjAutentica.merchantId, GroupId), "", "json")

            If objApi.Success Then
                Return JsonConvert.DeserializeObject(Of List(Of Torronex.Models.Delivery.iFoodv3.CatalogAPI.Item))(objApi.Conteudo)
            Else
                AppGlobals.objFuncoes.GravarLog("logAPI-iFood", "Get_Products", objApi.Conteudo, False)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' dados is sent as-is as the JSON body. Returns the id of the created category parsed from the
    ''' response, or "" on failure or when no token exists.
    ''' </summary>
    Function Post_Category(ByVal CatalogID As String, ByVal dados As String) As String

        If objApi.Access_Token <> "" Then
            objApi.Configure(objApi.BaseURL, "Bearer " & objApi.Access_Token, True, False)
            objApi.Execute("POST", String.Format("/catalog/v2.0/merchants/{0}/catalogs/{1}/categories", ObjAutentica.merchantId, CatalogID), dados, "json")

            If objApi.Success Then
                Dim resp As Torronex.Models.Delivery.iFoodv3.CatalogAPI.Category
                resp = JsonConvert.DeserializeObject(Of Torronex.Models.Delivery.iFoodv3.CatalogAPI.Category)(objApi.Conteudo)
                Return resp.id
            Else
                AppGlobals.objFuncoes.GravarLog("logAPI-iFood", "Post_Category", objApi.Conteudo, False)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Partial update of one category using the caller's JSON. Only the Success flag is reported;
    ''' the response body is not parsed.
    ''' </summary>
    Function Patch_Category(ByVal CatalogID As String, ByVal CategoryID As String, ByVal dados As String) As Boolean

        If objApi.Access_Token <> "" Then
            objApi.Configure(objApi.BaseURL, "Bearer " & objApi.Access_Token, True, False)
            objApi.Execute("PATCH", String.Format("/catalog/v2.0/merchants/{0}/catalogs/{1}/categories/{2}", ObjAutentica.merchantId, CatalogID, CategoryID), dados, "json")

            If objApi.Success Then
                Return True
            Else
                AppGlobals.objFuncoes.GravarLog("logAPI-iFood", "Patch_Category", objApi.Conteudo, False)
            End If
        End If
        Return False
    End Function



    ''' <summary>
    ''' dados is declared as Object and handed straight to Execute. Returns the created product as
    ''' parsed from the response, or Nothing.
    ''' </summary>
    Function Post_Product(ByVal dados As Object) As Torronex.Models.Delivery.iFoodv3.CatalogAPI.Product

        If objApi.Access_Token <> "" Then

            objApi.Configure(objApi.BaseURL, "Bearer " & objApi.Access_Token, True, False)
            objApi.Execute("POST", String.Format("/catalog/v2.0/merchants/{0}/products", ObjAutentica.merchantId), dados, "json")

            If objApi.Success Then
                Return JsonConvert.DeserializeObject(Of Torronex.Models.Delivery.iFoodv3.CatalogAPI.Product)(objApi.Conteudo)
            Else
                AppGlobals.objFuncoes.GravarLog("logAPI-iFood", "Post_Products", objApi.Conteudo, False)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Uses PUT on the merchant's items collection. The parsed Item comes from the response body,
    ''' not from dados.
    ''' </summary>
    Function Put_Item(ByVal dados As String) As Torronex.Models.Delivery.iFoodv3.CatalogAPI.Item

        If objApi.Access_Token <> "" Then

            objApi.Configure(objApi.BaseURL, "Bearer " & objApi.Access_Token, True, False)
            objApi.Execute("PUT", String.Format("/catalog/v2.0/merchants/{0}/items", ObjAutentica.merchantId), dados, "json")

            If objApi.Success Then
                Return JsonConvert.DeserializeObject(Of Torronex.Models.Delivery.iFoodv3.CatalogAPI.Item)(objApi.Conteudo)
            Else
                AppGlobals.objFuncoes.GravarLog("logAPI-iFood", "Put_Item", objApi.Conteudo, False)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Option-group calls use the v1.0 catalog path, while the other catalog calls here use v2.0.
    ''' </summary>
    Function Post_OptionGroups(ByVal dados As String) As Torronex.Models.Delivery.iFoodv3.CatalogAPI.OptionGroups

        If objApi.Access_Token <> "" Then
            objApi.Configure(objApi.BaseURL, String.Format("Bearer {0}", objApi.Access_Token), True, False)
            objApi.Execute("POST", String.Format("/catalog/v1.0/merchants/{0}/optionGroups", ObjAutentica.merchantId), dados, "json")

            If objApi.Success Then
                Return JsonConvert.DeserializeObject(Of Torronex.Models.Delivery.iFoodv3.CatalogAPI.OptionGroups)(objApi.Conteudo)
            Else
                AppGlobals.objFuncoes.GravarLog("logAPI-iFood", "Post_OptionGroups", objApi.Conteudo, False)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The parameters come as productID then optionGroupsID, but the path places the option group
    ''' before the product.
    ''' </summary>
    Function Post_OptionGroups_Option(ByVal productID As String, ByVal optionGroupsID As String, ByVal dados As String) As Torronex.Models.Delivery.iFoodv3.CatalogAPI.Option

        If objApi.Access_Token <> "" Then
            objApi.Configure(objApi.BaseURL, String.Format("Bearer {0}", objApi.Access_Token), True, False)
            objApi.Execute("POST", String.Format("/catalog/v1.0/merchants/{0}/optionGroups/{1}/products/{2}", ObjAutentica.merchantId, optionGroupsID, productID), dados, "json")

            If objApi.Success Then
                Return JsonConvert.DeserializeObject(Of Torronex.Models.Delivery.iFoodv3.CatalogAPI.Option)(objApi.Conteudo)
            Else
                AppGlobals.objFuncoes.GravarLog("logAPI-iFood", "Post_OptionGroups", objApi.Conteudo, False)
            End If
        End If
        Return Nothing
    End Function


#End Region

End Class
End Namespace
