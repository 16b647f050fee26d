' Authenticates against a fiscal document API through one shared clsApi instance. ConfigurarApi
' must run first to place the company id, user name and password on ObjAutentica. AutenticarApi
' then fills the endpoint and client fields on that same object and posts the whole object as
' JSON, so every field it holds becomes part of the request body.
Imports Newtonsoft.Json
Imports Torronex.FrameworkVB

Namespace Integracoes.DocsFiscais.Migrate
Public Class Migrate

    Public objApi As New clsApi
    Public ObjAutentica As New Torronex.Models.Fiscal.Invoicy.NFSe.Autenticacao

    Public Sub ConfigurarApi(companyid As String, username As String, password As String)
        ObjAutentica.CompanyId = companyid
        ObjAutentica.username = username
        ObjAutentica.password = password
    End Sub

    Public Function AutenticarApi() As Boolean

        Dim SandBox As Boolean = False
        If SandBox Then
            ObjAutentica.baseURL = "https://apibrhomolog.invoicy.com.br"
            ObjAutentica.client_id = "YOUR_CLIENT_ID"
            ObjAutentica.client_secret = "YOUR_CLIENT_SECRET"
            ObjAutentica.grant_type = "password"
            ObjAutentica.scope = "offline_access"
        Else
            ObjAutentica.baseURL = "https://apibr.invoicy.com.br"
            ObjAutentica.client_id = "YOUR_CLIENT_ID"
            ObjAutentica.client_secret = "YOUR_CLIENT_SECRET"
            ObjAutentica.grant_type = "password"
            ObjAutentica.scope = "offline_access"
        End If

        ' Returns True only when the auth call succeeds. With an empty user name or password no
        ' request is sent and the result is False. A failed call logs objApi.Resposta.
        If ObjAutentica.username <> "" And ObjAutentica.password <> "" Then

            ' The base URL is read from ObjAutentica, so the assignments above must run before
            ' Configure.
            objApi.Configure(ObjAutentica.baseURL, "", True, False)
            Dim body = JsonConvert.SerializeObject(ObjAutentica)
            objApi.Execute("POST", "/invoicy/auth", body.ToString, "json")
            If objApi.Success Then
                Return True
            Else
                objFuncoes.GravarLog("logDelivery", "DM-AutenticarApi", objApi.Resposta, True)
            End If
        End If

        Return False

    End Function

    Public Function GenerateToken(userId As Integer) As String

        Dim iss As String = "{""alg"":""HS256"", ""typ"":""JWT""}"
        Dim sub1 As String = "{""iat"":" & DateTime.Now & ", ""exp"": " & DateTime.Now.AddMinutes(120) & ", ""sub"": ""YOUR_CLIENT_ID""}"

        Dim token As String = ""

        Return token

    End Function

End Class
End Namespace
