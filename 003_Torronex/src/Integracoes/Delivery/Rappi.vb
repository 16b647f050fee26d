' Wraps another delivery platform's REST API for one store. ConfigurarApi selects the sandbox or
' production hosts and the client-credential settings, AutenticarApi obtains an access token, and
' later calls send that token in an x-authorization header through the shared objApi. Results go
' into public fields (objStore, objOrders) while methods return only a success flag, logging the
' response on failure. ConverteStatus maps in the opposite direction from the other integration's,
' turning the program's status names into this platform's order states.
Imports Torronex.FrameworkVB
Imports Torronex.Models.Delivery.Rappi
Imports Newtonsoft.Json

Namespace Integracoes.Delivery
Public Class Rappi

    Public objApi As New clsApi
    ''' <summary>
    ''' Serialized whole as the token request body, so storeId is sent too; storeId also scopes the
    ''' order queries and store availability.
    ''' </summary>
    Public ObjAutentica As New Torronex.Models.Delivery.Rappi.Autenticacao
    Public objStore As New Torronex.Models.Delivery.Rappi.Store
    Public objOrders As New List(Of Torronex.Models.Delivery.Rappi.Order_Root)
    Public objOrder As New Torronex.Models.Delivery.Rappi.Order_Root

    ''' <summary>
    ''' In sandbox mode the storeid argument is ignored and a fixed sandbox store is used.
    ''' objApi.SandBox must be set before this call.
    ''' </summary>
    Public Sub ConfigurarApi(storeid As String)
        If objApi.SandBox Then
            ObjAutentica.storeId = "YOUR_SANDBOX_STORE_ID"
            objApi.BaseURL = "https://microservices.dev.rappi.com/api"
            objApi.AuthURL = "https://rests-integrations-dev.auth0.com"
            ObjAutentica.client_id = "YOUR_SANDBOX_CLIENT_ID"
            ObjAutentica.client_secret = "YOUR_SANDBOX_CLIENT_SECRET"
            ObjAutentica.audience = "https://int-public-api-v2/api"
            ObjAutentica.grant_type = "client_credentials"
            MsgBox("Rappi em SANDBOX!", vbExclamation)
        Else
            ObjAutentica.storeId = storeid
            objApi.BaseURL = "https://services.rappi.com.br/api"
            objApi.AuthURL = "https://rests-integrations.auth0.com"
            ObjAutentica.client_id = "YOUR_CLIENT_ID"
            ObjAutentica.client_secret = "YOUR_CLIENT_SECRET"
            ObjAutentica.audience = "https://services.rappi.com.br/api/v2/restaurants-integrations-public-api"
            ObjAutentica.grant_type = "client_credentials"
        End If
    End Sub

    Public Function AutenticarApi() As Boolean
        ' Uses client credentials, not a user login: the token request is sent only when both the
        ' client id and the secret are non-empty.
        If ObjAutentica.client_id <> "" And ObjAutentica.client_secret <> "" Then
            Dim objBody As String = JsonConvert.SerializeObject(ObjAutentica)
            objApi.Execute("POST", objApi.AuthURL + "/oauth/token", objBody, "json")
            If objApi.Success Then
                Dim jsonResponse As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(objApi.Conteudo)
                If jsonResponse.HasValues Then
                    ' No refresh token is kept for this grant, so a new token needs another
                    ' AutenticarApi call.
                    objApi.Access_Token = jsonResponse("access_token").ToString
                    objFuncoes.GravarLog("logAPI-Rappi", "AutenticarApi", objApi.Resposta)
                    objFuncoes.GravarLog("logAPI-Rappi", "AutenticarApi", "storeId=" + ObjAutentica.storeId)
                    Return True
                End If
            End If
        End If
        objFuncoes.GravarLog("logAPI-Rappi", "AutenticarApi", objApi.Resposta, True)
        Return False
    End Function

    Public Function Get_Company() As Boolean
        If objApi.Access_Token <> "" Then
            ' The token goes in an x-authorization header rather than going through Configure as
            ' in the other integration, and it is added again before each request.
            objApi.AddHeader("x-authorization", "Bearer " + objApi.Access_Token)
            objApi.Execute("GET", "/v2/restaurants-integrations-public-api/stores-pa", "", "json")
            If objApi.Success Then
                ' The endpoint returns a list of stores, and only the first one is kept in
                ' objStore.
                objStore = JsonConvert.DeserializeObject(Of List(Of Store))(objApi.Conteudo)(0)
                Return True
            End If
        End If
        ' Unlike the other failure paths, this one logs the response body (Conteudo) instead of
        ' Resposta.
        objFuncoes.GravarLog("logAPI-Rappi", "Get_Company", objApi.Conteudo)
        Return False
    End Function

    ''' <summary>
    ''' Returns True only when the body is neither empty nor "[]", so an empty order list counts as
    ''' failure and is logged. No token refresh follows a failure here.
    ''' </summary>
    Public Function Get_Orders() As String
        If objApi.Access_Token <> "" Then
            objApi.AddHeader("x-authorization", "Bearer " + objApi.Access_Token)
            objApi.Execute("GET", "/v2/restaurants-integrations-public-api/orders?storeid=" + ObjAutentica.storeId, "", "json")
            objApi.Execute("GET", "/v2/restaurants-integrations-public-api/orders/status/sent?storeid=" + ObjAutentica.storeId, "", "json")
            If objApi.Success Then
                If objApi.Conteudo <> "" And objApi.Conteudo <> "[]" Then

                    objOrders = JsonConvert.DeserializeObject(Of List(Of Order_Root))(objApi.Conteudo).ToList
                    Return True
                End If
            End If
        End If
        objFuncoes.GravarLog("logAPI-Rappi", "Get_Orders", objApi.Resposta)
        Return False
    End Function

    ''' <summary>
    ''' "ON" wraps the single store id in Online, and any other value, not only "OFF", wraps it in
    ''' Offline; both are sent with PUT to the same availability endpoint.
    ''' </summary>
    Public Function Post_Store_Status(Status As String) As Boolean
        If objApi.Access_Token <> "" Then
            objApi.AddHeader("x-authorization", "Bearer " + objApi.Access_Token)
            Dim lista As New List(Of String)
            lista.Add(ObjAutentica.storeId)
            Dim objBody As String = ""
            If Status = "ON" Then
                objBody = JsonConvert.SerializeObject(New Online(Of List(Of String))(lista))
            Else
                objBody = JsonConvert.SerializeObject(New Offline(Of List(Of String))(lista))
            End If

            objApi.Execute("PUT", "/v2/restaurants-integrations-public-api/availability/stores", objBody, "json")
            If objApi.Success Then
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI-Rappi", "Post_Store_Status", objApi.Resposta, True)
        Return False
    End Function

    Public Function Put_Order_Status(orderid As String, status As String) As Boolean
        If objApi.Access_Token <> "" Then
            objApi.AddHeader("x-authorization", "Bearer " + objApi.Access_Token)
            ' A rejection carries a body giving a reason, and the reason is always
            ' "ORDER_MISSING_INFORMATION"; every other status is sent with PUT and an empty body
            ' to /orders/{id}/{status}.
            If status = "reject" Then
                Dim objBody As String = JsonConvert.SerializeObject(New Rejeitar(Of String)("ORDER_MISSING_INFORMATION"))
                objApi.Execute("PUT", "/v2/restaurants-integrations-public-api/orders/" + orderid + "/" + status, objBody, "json")
            Else
                objApi.Execute("PUT", "/v2/restaurants-integrations-public-api/orders/" + orderid + "/" + status, "", "json")
            End If
            If objApi.Success Then
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI-Rappi", "Put_Order_Status", status + " -> " + objApi.Resposta, True)
        Return False

    End Function

    ''' <summary>
    ''' Serializes the whole menu model and posts it in one request; only a success flag comes back.
    ''' </summary>
    Public Function Post_Menu(Menu As Menu_Root) As Boolean
        If objApi.Access_Token <> "" Then
            objApi.AddHeader("x-authorization", "Bearer " + objApi.Access_Token)
            Dim objBody As String = JsonConvert.SerializeObject(Menu)
            objApi.Execute("POST", "/v2/restaurants-integrations-public-api/menu", objBody, "json")
            If objApi.Success Then
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI-Rappi", "Post_Menu", objApi.Resposta)
        Return False
    End Function

    ''' <summary>
    ''' Maps the program's statuses to platform states, ignoring case: "aceito" becomes "ACEITO" and
    ''' then "taken". ENTREGANDO and ENTREGUE both give "ready_for_pickup", and anything
    ''' unrecognized gives "error".
    ''' </summary>
    Public Function ConverteStatus(Status As String) As String
        Select Case UCase(Status)
            Case "PENDENTE"
                Return "sent"
            Case "ACEITO"
                Return "taken"
            Case "ENTREGANDO"
                Return "ready_for_pickup"
            Case "ENTREGUE"
                Return "ready_for_pickup"
            Case "CANCELADO"
                Return "rejected"
            Case Else : Return "error"
        End Select
    End Function

End Class
End Namespace
