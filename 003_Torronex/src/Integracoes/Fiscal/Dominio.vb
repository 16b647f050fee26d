' Sends batches of XML files to an accounting API over OAuth. Configurar stores an authorization
' code. Autenticar trades that code, or a refresh token, for an access token and hands it to
' objApi as the Bearer header. Only after that can EnviarArquivo upload files or ConsultarArquivo
' query a batch by id.
Imports Newtonsoft.Json
Imports Torronex.FrameworkVB

Namespace Integracoes.Fiscal
Public Class Dominio

    Public objApi As New clsApi
    ''' <summary>Servidor de autenticação (token).</summary>
    Public Property UrlAutenticacao As String = "https://auth.thomsonreuters.com/oauth/token"
    ''' <summary>Endereço dos lotes da API.</summary>
    Public Property UrlLotes As String = "https://api.onvio.com.br/dominio/invoice/v2/batches"
    Private Property Code As String

    Public Sub Configurar(code As String)
        Me.Code = code
    End Sub

    Public Function Autenticar(Optional RefreshToken As String = "")

        objApi.ConfigureAuthBasic("YOUR_CLIENT_ID", "YOUR_CLIENT_SECRET", "", True)
        Dim body As String
        ' A non-empty RefreshToken selects the refresh grant; an empty one selects the
        ' authorization-code grant, using Code from Configurar.
        If RefreshToken <> "" Then
            body = "{""grant_type"":""refresh_token"", ""refresh_token"":""" & RefreshToken & """}"
        Else
            body = "{""grant_type"": ""authorization_code"", ""redirect_uri"":""https://www.vendor.example"", ""code"":""" & Code & """}"
        End If

        objApi.Execute("POST", UrlAutenticacao, body, "json")
        If objApi.Success Then
            ' The bearer value set here is what the later batch upload and query calls depend on.
            objApi.ConfigureAuth("Bearer " & objApi.Access_Token)
            Return True
        Else
            objFuncoes.GravarLog("logAPI", "Dominio-AutenticarApi", objApi.Resposta, True)
            Return False
        End If

    End Function

    Public Function EnviarArquivo(XML As List(Of String)) As Boolean

        objApi.AddParameter("query", "{""boxe/File"": true}", "json", "body")
        ' Each string becomes one file part named "file[]"; an empty list posts only the query
        ' part.
        For Each arquivo In XML
            objApi.AddFile("file[]", arquivo, "xml")
        Next

        objApi.Execute("POST", UrlLotes, "", "form-data")
        If objApi.Success Then
            Return True
        Else
            objFuncoes.GravarLog("logAPI", "Dominio-EnviarArquivo", objApi.Resposta, True)
            Return False
        End If

    End Function

    Public Function ConsultarArquivo(ByVal id As String) As Boolean

        ' Returns only a Boolean; the reply itself is not parsed here.
        objApi.Execute("GET", UrlLotes & "/" & id, "", "json")
        If objApi.Success Then
            Return True
        Else
            objFuncoes.GravarLog("logAPI", "Dominio-ConsultarArquivo", objApi.Resposta, True)
            Return False
        End If

    End Function

End Class
End Namespace
