' Wraps one delivery platform's REST API for a single company. ConfigurarApi picks the sandbox or
' production hosts and fills the credential object, AutenticarApi trades the username and password
' for access and refresh tokens, and every later call reuses the bearer token held in objApi. Each
' call stores its parsed result in a public field (objCompany, objOrders, objOrder, objJson) and
' returns only a success flag, so callers read that field afterwards. Failures go to the
' integration's log with the raw response, and Get_Orders and Post_Order_Status also try a token
' refresh after failing.
Imports Torronex.FrameworkVB
Imports Torronex.Models.Delivery.Much
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports System.IO

Namespace Integracoes.Delivery
Public Class Much

    ''' <summary>
    ''' Shared HTTP client: it holds the hosts, the tokens and the outcome of the last Execute
    ''' (Success, Conteudo, Resposta, StatusCode), and each method reads that outcome right after
    ''' its own call.
    ''' </summary>
    Public objApi As New clsApi
    ''' <summary>
    ''' The whole object is serialized as the token request body, so every property set on it is
    ''' sent; CompanyId also builds every /companies path.
    ''' </summary>
    Public ObjAutentica As New Torronex.Models.Delivery.Much.Autenticacao
    Public objCompany As New company
    Public objOrders As New List(Of Torronex.Models.Delivery.Much.orderdm)
    Public objOrder As New orderdm
    ''' <summary>
    ''' Raw JSON text of the last order read by Get_Order, kept alongside the deserialized objOrder.
    ''' </summary>
    Public objJson As String


    ''' <summary>
    ''' Must run before AutenticarApi, and objApi.SandBox must already be set because it chooses the
    ''' hosts here; grant_type is reset to "password", undoing the "refresh_token" that RefreshApi
    ''' leaves behind.
    ''' </summary>
    Public Sub ConfigurarApi(companyid As String, username As String, password As String)
        ObjAutentica.CompanyId = companyid
        ObjAutentica.username = username
        ObjAutentica.password = password


        If objApi.SandBox Then
            objApi.BaseURL = "https://api.devmuch.io"
            objApi.AuthURL = "https://devmuch-api.auth0.com"
            ObjAutentica.client_id = "YOUR_SANDBOX_CLIENT_ID"
            ObjAutentica.client_secret = "YOUR_SANDBOX_CLIENT_SECRET"
            ObjAutentica.grant_type = "password"
            ObjAutentica.scope = "offline_access"
            ' The modal box blocks the calling thread until the user closes it, so sandbox setup
            ' is never silent.
            MsgBox("DeliveryMuch em SANDBOX!", vbExclamation)
        Else
            objApi.BaseURL = "https://api.deliverymuch.com.br"
            objApi.AuthURL = "https://auth.deliverymuch.com.br"
            ObjAutentica.client_id = "YOUR_CLIENT_ID"
            ObjAutentica.client_secret = "YOUR_CLIENT_SECRET"
            ObjAutentica.grant_type = "password"
            ObjAutentica.scope = "offline_access"
        End If

    End Sub

    Public Function AutenticarApi() As Boolean

        ' When either username or password is empty, no request is sent, and the failure log below
        ' records whatever Resposta the previous call left.
        If ObjAutentica.username <> "" And ObjAutentica.password <> "" Then
            Dim objBody As String = JsonConvert.SerializeObject(ObjAutentica)
            objApi.Execute("POST", objApi.AuthURL + "/oauth/token", objBody, "json")
            If objApi.Success Then
                Dim jsonResponse As JObject = JObject.Parse(objApi.Conteudo)
                If jsonResponse.HasValues Then
                    ' Both tokens are kept: RefreshApi later sends Refresh_Token back to obtain a
                    ' new access token.
                    objApi.Access_Token = jsonResponse("access_token").ToString
                    objApi.Refresh_Token = jsonResponse("refresh_token").ToString
                    objFuncoes.GravarLog("logAPI-DeliveryMuch", "AutenticarApi", "CompanyId=" + ObjAutentica.CompanyId)
                    objFuncoes.GravarLog("logAPI-DeliveryMuch", "AutenticarApi", objApi.Resposta)
                    Return True
                End If
            End If
        End If

        ' The fourth argument True is the same flag that Post_Order_Status lets callers switch off
        ' through MsgErro; the success logs above leave it out.
        objFuncoes.GravarLog("logAPI-DeliveryMuch", "AutenticarApi", objApi.Resposta, True)
        Return False

    End Function

    ''' <summary>
    ''' Needs an earlier successful AutenticarApi, because an empty access token returns False at
    ''' once. It switches the shared credential object to the refresh_token grant and posts it to
    ''' the same token endpoint; only Access_Token is replaced, and Refresh_Token keeps its old
    ''' value.
    ''' </summary>
    Public Function RefreshApi() As Boolean
        If objApi.Access_Token <> "" Then
            ' This change stays in ObjAutentica, so a later AutenticarApi without a fresh
            ' ConfigurarApi would still send grant_type "refresh_token".
            ObjAutentica.grant_type = "refresh_token"
            ObjAutentica.refresh_token = objApi.Refresh_Token
            Dim objTroca As String = JsonConvert.SerializeObject(ObjAutentica)
            objApi.Execute("POST", objApi.AuthURL + "/oauth/token", objTroca, "json")
            If objApi.Success Then
                Dim jsonResponse As JObject = JObject.Parse(objApi.Conteudo)
                If jsonResponse.HasValues Then
                    objApi.Access_Token = jsonResponse("access_token").ToString
                    objFuncoes.GravarLog("logAPI-DeliveryMuch", "RefreshApi", objApi.Resposta)
                    Return True
                End If
            End If
        End If
        objFuncoes.GravarLog("logAPI-DeliveryMuch", "RefreshApi", objApi.Resposta)
        Return False
    End Function


    Public Function Get_Company() As Boolean
        If objApi.Access_Token <> "" Then
            ' Configure is called before every request with the current token, so a token renewed
            ' by RefreshApi is picked up; it receives BaseURL, and the paths passed to Execute are
            ' relative to it.
            objApi.Configure(objApi.BaseURL, "Bearer " + objApi.Access_Token, True)
            objApi.Execute("GET", "/companies/" + ObjAutentica.CompanyId, "", "json")
            If objApi.Success Then
                objCompany = JsonConvert.DeserializeObject(Of company)(objApi.Conteudo)
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI-DeliveryMuch", "Get_Company", objApi.Resposta)
        Return False
    End Function

    ''' <summary>
    ''' Reads the same company resource as Get_Company but only checks is_online. It returns True
    ''' only when that value's text is "True", so an offline store and a failed request both give
    ''' False and are logged.
    ''' </summary>
    Public Function Get_Store_Status() As Boolean
        If objApi.Access_Token <> "" Then
            objApi.Configure(objApi.BaseURL, "Bearer " + objApi.Access_Token, True)
            objApi.Execute("GET", "/companies/" + ObjAutentica.CompanyId, "", "json")
            If objApi.Success Then
                Dim jsonResponse As JObject = JObject.Parse(objApi.Conteudo)
                If jsonResponse.HasValues Then
                    If jsonResponse("is_online").ToString = "True" Then
                        Return True
                    End If
                End If
            End If
        End If
        objFuncoes.GravarLog("logAPI-DeliveryMuch", "Get_Store_Status", objApi.Resposta)
        Return False
    End Function

    Public Function Post_Store_Status(Status As String) As Boolean
        If objApi.Access_Token <> "" Then
            objApi.Configure(objApi.BaseURL, "Bearer " + objApi.Access_Token, True)
            ' The status travels as the last path segment with an empty body: a Status of X
            ' becomes PATCH /companies/{CompanyId}/X, so it must be a value the API accepts there.
            objApi.Execute("PATCH", "/companies/" + ObjAutentica.CompanyId + "/" + Status, "", "json")
            If objApi.Success Then
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI-DeliveryMuch", "Post_Store_Status", objApi.Resposta, True)
        Return False
    End Function

    Public Function Post_Time(delivery_time As Integer, pickup_time As Integer) As Boolean
        If objApi.Access_Token <> "" Then
            ' The body is built by concatenation: delivery_time 40 and pickup_time 20 give
            ' {"delivery_time":40,"pickup_time":20}.
            Dim json As String = "{""delivery_time"":" & delivery_time & ",""pickup_time"":" & pickup_time & "}"
            objApi.Configure(objApi.BaseURL, "Bearer " + objApi.Access_Token, True)
            objApi.Execute("PATCH", "/companies/" + ObjAutentica.CompanyId, json, "json")
            If objApi.Success Then
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI-DeliveryMuch", "Post_Time", objApi.Resposta, True)
        Return False
    End Function

    ''' <summary>
    ''' With a file path, the order is read from that local JSON file and no token is needed; with
    ''' an empty path, /orders is queried by _id. Either success replaces objOrder and objJson. A
    ''' path to a file that does not exist falls through to the log and returns False without
    ''' calling the API.
    ''' </summary>
    Public Function Get_Order(id As String, Optional filejson As String = "") As String
        Dim settings As JsonSerializerSettings = New JsonSerializerSettings() With {.NullValueHandling = NullValueHandling.Include}
        If filejson <> "" Then
            If File.Exists(filejson) Then
                Dim objreader As StreamReader
                objreader = New StreamReader(filejson)
                Dim fileString As String = objreader.ReadToEnd()
                objreader.Close()
                objOrder = JsonConvert.DeserializeObject(Of orderdm)(fileString, settings)
                objJson = fileString
                Return True
            End If
        Else
            If objApi.Access_Token <> "" Then
                objApi.Configure(objApi.BaseURL, "Bearer " + objApi.Access_Token, True)
                objApi.Execute("GET", "/orders?_id=" + id, "", "json")
                If objApi.Success Then
                    Dim jsonResponse As JObject = JObject.Parse(objApi.Conteudo)
                    ' The null-conditional makes a response with no docs property count as not
                    ' found instead of throwing.
                    If jsonResponse.HasValues AndAlso jsonResponse("docs")?.HasValues Then
                        Dim pStr As String = jsonResponse("docs").ToString
                        ' The query by _id returns a docs array, and only its first element is
                        ' used. An empty docs array (order not found) returns False.
                        objOrder = JsonConvert.DeserializeObject(Of orderdm())(pStr, settings)(0)
                        ' Stores the whole docs array text, not just its first element, whereas
                        ' the file branch stores the file's single-order JSON.
                        objJson = jsonResponse("docs").ToString
                        Return True
                    End If
                End If
            End If

        End If
        objFuncoes.GravarLog("logAPI-DeliveryMuch", "Get_Order", objApi.Resposta)
        Return False
    End Function

    ''' <summary>
    ''' The status filter is optional, and an empty value sends no query string. On success only the
    ''' response's docs array is deserialized into objOrders.
    ''' </summary>
    Public Function Get_Orders(Optional Status As String = "") As String
        Dim stringParameters As String = ""
        If objApi.Access_Token <> "" Then
            If Status <> "" Then
                stringParameters = "?status=" + Status
            End If
            objApi.Configure(objApi.BaseURL, "Bearer " + objApi.Access_Token, True)
            objApi.Execute("GET", "/orders" + stringParameters, "", "json")
            If objApi.Success Then
                Dim jsonResponse As JObject = JObject.Parse(objApi.Conteudo)
                objOrders = JsonConvert.DeserializeObject(Of List(Of Torronex.Models.Delivery.Much.orderdm))(jsonResponse("docs").ToString).ToList
                Return True
            Else
                objFuncoes.GravarLog("logAPI-DeliveryMuch", "Get_Orders", objApi.Resposta)
            End If
        End If
        ' Reached on request failure and also when there is no token. RefreshApi returns False by
        ' itself without a token, so only a failure while a token exists triggers a real refresh.
        RefreshApi()
        Return False
    End Function

    ''' <summary>
    ''' Asks the API to create a test order; nothing in the response is read.
    ''' </summary>
    Public Function Post_Order_Fake() As Boolean
        If objApi.Access_Token <> "" Then
            objApi.Configure(objApi.BaseURL, "Bearer " + objApi.Access_Token, True)
            objApi.Execute("POST", "/orders/create/fake", "", "json")
            If objApi.Success Then
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI-DeliveryMuch", "Post_Order_Fake", objApi.Resposta)
        Return False
    End Function

    ''' <summary>
    ''' A 403 reply is treated as success, so callers also get True for that refusal. Other failures
    ''' try a token refresh, and MsgErro is passed to the error log so callers can turn that flag
    ''' off.
    ''' </summary>
    Public Function Post_Order_Status(orderid As String, status As String, Optional MsgErro As Boolean = True) As Boolean
        If objApi.Access_Token <> "" Then
            objApi.Configure(objApi.BaseURL, "Bearer " + objApi.Access_Token, True)
            objApi.Execute("PATCH", "/orders/" + orderid + "/" + status, "", "json")
            If objApi.Success Or objApi.StatusCode = 403 Then
                Return True
            End If
        End If
        RefreshApi()
        objFuncoes.GravarLog("logAPI-DeliveryMuch", "Post_Order_Status", status + " -> " + objApi.Resposta, MsgErro)
        Return False
    End Function

    ''' <summary>
    ''' Maps platform order states to the program's status names, ignoring case: "delivered" becomes
    ''' "DELIVERED" and then "ENTREGUE", the same as "CLOSED", and any unknown value gives "ERRO".
    ''' </summary>
    Public Function ConverteStatus(Status As String) As String
        Select Case UCase(Status)
            Case "OPENED"
                Return "PENDENTE"
            Case "CONFIRMED"
                Return "ACEITO"
            Case "READY"
                Return "ENTREGANDO"
            Case "DELIVERED", "CLOSED"
                Return "ENTREGUE"
            Case "CANCELED"
                Return "CANCELADO"
            Case Else : Return "ERRO"
        End Select
    End Function

End Class
End Namespace
