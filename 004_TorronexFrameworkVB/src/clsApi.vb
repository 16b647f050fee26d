' Wraps RestSharp to send REST calls built from accumulated headers, parameters and files, and
' records the result on the instance for the caller to read. Callers set the base URL and
' authorization with a Configure method, queue request data with the Add methods, then call
' Execute or ExecuteAsync. ConfigureRequest turns the queued lists into a RestRequest, and
' UpdateResponse copies the status, body and any returned tokens into the public properties.
' Per-request lists are emptied after each call, while fixed headers persist until Configure runs
' again.
Imports System.Net
Imports Newtonsoft.Json.Linq
Imports RestSharp
Imports System.Security.Cryptography.X509Certificates
Imports RestSharp.Serializers
Imports Newtonsoft.Json

Public Class clsApi
    ''' <summary>
    ''' Shared holder for headers, parameters and files; type is read only for parameters, and
    ''' contenttype only for parameters and files.
    ''' </summary>
    Private Class Parametro
        Public name As String
        Public value As String
        Public contenttype As String
        Public type As String
    End Class
    Public objFuncoes As New clsFuncoes
    Public Property BaseURL As String
    Public Property AuthURL As String
    Private Property Authorization As String
    ''' <summary>
    ''' Defaults to True, so TLS 1.2 is forced unless a Configure method passes False.
    ''' </summary>
    Private Property UseSSL As Boolean = True
    Public Property Conteudo As String
    Public Property Resposta As String
    Public Property RespostaApp As String
    Public Property StatusCode As Integer
    Public Property Access_Token As String
    Public Property Refresh_Token As String
    Public Property ExpiresIn As Integer
    Public Property ApiFullURL As String
    Public Property Success As Boolean
    Public Property SandBox As Boolean
    Public Property CertBase64 As String
    Public Property CertPassword As String
    Public Property ClientId As String
    Public Property ClientSecret As String

    ''' <summary>
    ''' Cleared after every Execute or ExecuteAsync, so these headers apply to one request only.
    ''' </summary>
    Dim ListHeaders As New List(Of Parametro)
    ''' <summary>
    ''' Sent on every request and cleared only by Configure.
    ''' </summary>
    Dim ListHeadersFixed As New List(Of Parametro)
    Dim ListParameters As New List(Of Parametro)
    Dim ListFiles As New List(Of Parametro)

    ''' <summary>
    ''' Empty ApiBaseURL or Authorization keep the previous values, but all four lists are always
    ''' emptied, including the fixed headers.
    ''' </summary>
    Public Sub Configure(ApiBaseURL As String, Optional Authorization As String = "", Optional UseSSL As Boolean = True, Optional SandBox As Boolean = False)
        If ApiBaseURL <> "" Then BaseURL = ApiBaseURL
        If Authorization <> "" Then Me.Authorization = Authorization
        Me.UseSSL = UseSSL
        Me.SandBox = SandBox

        ListHeaders.Clear()
        ListHeadersFixed.Clear()
        ListParameters.Clear()
        ListFiles.Clear()
    End Sub
    Public Sub ConfigureAuth(authorization As String)
        Me.Authorization = authorization
    End Sub
    Public Sub ConfigureCertificado(PathFileName As String, Password As String)
        ' Keeps the file as base64 text; Execute turns it back into an X509Certificate2 only when
        ' both this and the password are non-empty.
        Me.CertBase64 = Convert.ToBase64String(IO.File.ReadAllBytes(PathFileName))
        Me.CertPassword = Password
    End Sub
    Public Sub ConfigureAuthBasic(UserName As String, Password As String, Optional ApiBaseURL As String = "", Optional UseSSL As Boolean = True)
        ' Produces "Basic " followed by base64 of "user:password" in ASCII, so non-ASCII
        ' characters are not kept as typed.
        Me.Authorization = "Basic " & Convert.ToBase64String(System.Text.ASCIIEncoding.ASCII.GetBytes(UserName & ":" & Password))
        If ApiBaseURL <> "" Then BaseURL = ApiBaseURL
        Me.UseSSL = UseSSL
    End Sub
    Public Function ConvertUserAuth(UserName As String, Password As String) As String
        ' Same encoding as ConfigureAuthBasic but without the "Basic " prefix, and it changes no
        ' state.
        ConvertUserAuth = Convert.ToBase64String(System.Text.ASCIIEncoding.ASCII.GetBytes(UserName & ":" & Password))
    End Function
    Public Sub AddHeader(name As String, value As String)
        Dim clsItem As New Parametro()
        clsItem.name = name
        clsItem.value = value
        ListHeaders.Add(clsItem)
    End Sub
    Public Sub AddHeaderFixed(name As String, value As String)
        Dim clsItem As New Parametro()
        clsItem.name = name
        clsItem.value = value
        ListHeadersFixed.Add(clsItem)
    End Sub
    ''' <summary>
    ''' The content type is normalized at once, so "form" becomes application/x-www-form-urlencoded
    ''' and any unrecognized value becomes application/json.
    ''' </summary>
    Public Sub AddParameter(name As String, value As String, Optional contenttype As String = "json", Optional type As String = "body")
        Dim vContentType As String = AjustaTipoRequisicao(contenttype)

        Dim clsItem As New Parametro()
        clsItem.name = name
        clsItem.value = value
        clsItem.contenttype = vContentType
        clsItem.type = type
        ListParameters.Add(clsItem)
    End Sub
    Public Sub AddFile(name As String, value As String, Optional contenttype As String = "")
        ' The default empty contenttype maps to application/json through AjustaTipoRequisicao.
        Dim vContentType As String = AjustaTipoRequisicao(contenttype)

        Dim clsItem As New Parametro()
        clsItem.name = name
        clsItem.value = value
        clsItem.contenttype = vContentType
        ListFiles.Add(clsItem)
    End Sub
    ''' <summary>
    ''' Clears only the response fields; tokens and Authorization survive between calls.
    ''' </summary>
    Public Sub ResetRequest()
        Conteudo = ""
        Resposta = ""
        RespostaApp = ""
        StatusCode = 0
        Success = False
    End Sub
    Private Sub ConfigureRequest(Metodo As String, request As RestSharp.RestRequest, Dados As String, TipoRequisicao As String)

        ' An unrecognized Metodo leaves the request's default method in place.
        If Metodo = "POST" Then
            request.Method = Method.POST
        ElseIf Metodo = "GET" Then
            request.Method = Method.GET
        ElseIf Metodo = "DELETE" Then
            request.Method = Method.DELETE
        ElseIf Metodo = "PATCH" Then
            request.Method = Method.PATCH
        ElseIf Metodo = "PUT" Then
            request.Method = Method.PUT
        End If

        If TipoRequisicao <> "" Then
            ' Multipart bodies get no explicit Content-Type header, so RestSharp can set its own
            ' with the boundary; the timeout is also removed for these uploads.
            If TipoRequisicao = "multipart/form-data" Then
                request.AlwaysMultipartFormData = True
                request.Timeout = -1
            Else
                request.AddHeader("Content-Type", TipoRequisicao)
            End If
        End If

        ' Added before the custom headers, then per-request headers, then fixed ones.
        If Authorization <> "" Then request.AddHeader("Authorization", Authorization)

        If ListHeaders.Count > 0 Then
            For Each item In ListHeaders
                request.AddHeader(item.name, item.value)
            Next
        End If
        If ListHeadersFixed.Count > 0 Then
            For Each item In ListHeadersFixed
                request.AddHeader(item.name, item.value)
            Next
        End If
        If ListParameters.Count > 0 Then
            For Each item In ListParameters
                ' Any type other than "header" or "query", including the default "body", becomes a
                ' body parameter.
                If item.type = "header" Then
                    request.AddParameter(item.name, item.value, item.contenttype, ParameterType.HttpHeader)
                ElseIf item.type = "query" Then
                    request.AddParameter(item.name, item.value, item.contenttype, ParameterType.QueryString)
                Else
                    request.AddParameter(item.name, item.value, item.contenttype, ParameterType.RequestBody)
                End If
            Next
        End If
        If ListFiles.Count > 0 Then
            For Each item In ListFiles
                ' A value containing a backslash is read as a file path; otherwise the text itself
                ' is uploaded as UTF-8 bytes with an empty file name.
                If InStr(item.value, "\") Then
                    request.AddFile(item.name, item.value)
                Else
                    Dim ByteArray As Byte() = System.Text.UTF8Encoding.UTF8.GetBytes(item.value)
                    request.AddFileBytes(item.name, ByteArray, "", item.contenttype)
                End If
            Next
        End If
        If Dados <> "" Then
            Dim vDados As String = Format(Dados)
            ' The normalized content type is passed as the parameter name, which RestSharp uses as
            ' the body's content type.
            request.AddParameter(TipoRequisicao, vDados, ParameterType.RequestBody)
        End If

    End Sub

    ''' <summary>
    ''' Order matters: "form-data" is tested before "form", since "form-data" also contains "form".
    ''' For example, "form-data" gives multipart/form-data, "form" gives urlencoded, and "json" or
    ''' "" gives application/json.
    ''' </summary>
    Private Function AjustaTipoRequisicao(TipoRequisicao As String) As String
        If InStr(TipoRequisicao, "form-data") > 0 Then
            AjustaTipoRequisicao = "multipart/form-data"
        ElseIf InStr(TipoRequisicao, "form") > 0 Then
            AjustaTipoRequisicao = "application/x-www-form-urlencoded"
        Else
            AjustaTipoRequisicao = "application/json"
        End If
    End Function

    Public Function Execute(Metodo As String, RotaURL As String, Optional Dados As String = "", Optional TipoRequisicao As String = "json") As Boolean
        ResetRequest()
        ' Returns only when both are empty; with one empty the URL is built from the other alone.
        If BaseURL = "" And RotaURL = "" Then Return False

        If UseSSL = True Then
            ' This sets the process-wide protocol, so it affects every later connection, not just
            ' this client.
            System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        End If


        ' Any route containing "http" in any case is used as a full URL; otherwise the route is
        ' appended to BaseURL as plain text, with no slash added.
        If RotaURL.ToLower.Contains("http") Then
            ApiFullURL = RotaURL
        Else
            ApiFullURL = BaseURL & RotaURL
        End If

        Dim client As New RestSharp.RestClient
        Dim request As New RestSharp.RestRequest(ApiFullURL)
        Dim response As RestSharp.RestResponse
        Dim vTipoRequisicao As String

        'Dados do certificado
        If CertBase64 <> "" And CertPassword <> "" Then
            Dim vCert As X509Certificate2 = New X509Certificate2(Convert.FromBase64String(CertBase64), CertPassword)
            client.ClientCertificates = New X509CertificateCollection From {vCert}
        End If

        vTipoRequisicao = AjustaTipoRequisicao(TipoRequisicao)
        ConfigureRequest(Metodo, request, Dados, vTipoRequisicao)

        response = client.Execute(request)
        UpdateResponse(request, response)
        ' Fixed headers are not cleared here, so they carry over to the next call.
        ListHeaders.Clear()
        ListParameters.Clear()
        ListFiles.Clear()

        Return Success
    End Function

    Private Sub UpdateResponse(request As RestSharp.RestRequest, response As RestSharp.RestResponse)
        ' Resposta joins the status code and description with " # ", and Conteudo holds the raw
        ' body.
        Resposta = response.StatusCode & " # " & response.StatusDescription
        Conteudo = response.Content.ToString
        StatusCode = response.StatusCode
        Success = response.IsSuccessful

        objFuncoes.GravarLog("logApi", "Resposta", String.Format("{0} # {1} # {2}", request.Method.ToString, StatusCode, ApiFullURL), False)
        ' The failing body is serialized as a JSON string, so the log shows it quoted and escaped
        ' on one line.
        If response.IsSuccessful = False Then objFuncoes.GravarLog("logApi", "Resposta", String.Format("{0}", Newtonsoft.Json.JsonConvert.SerializeObject(response.Content, Newtonsoft.Json.Formatting.None)), False)

        If response.IsSuccessful Then
            ' A cheap text check runs before parsing: underscores are removed and the text is
            ' lowercased for the token names, while "jwt" is matched case-sensitively. A match
            ' means the body must parse as a JSON object.
            If InStr(LCase(Replace(Conteudo, "_", "")), "accesstoken") > 0 Or InStr(LCase(Replace(Conteudo, "_", "")), "refreshtoken") > 0 Or InStr(Conteudo, "jwt") > 0 Then

                Dim data As JObject = Newtonsoft.Json.Linq.JObject.Parse(Conteudo)
                For Each item As KeyValuePair(Of String, Newtonsoft.Json.Linq.JToken) In data
                    Select Case LCase(item.Key.ToString)
                        Case "accesstoken", "access_token", "jwt"
                            Access_Token = item.Value.ToString
                            ' The new token replaces Authorization only if the current value
                            ' already starts with "Bearer", so Basic or custom schemes are left
                            ' untouched.
                            If Left(Authorization, 6) = "Bearer" Then
                                Authorization = "Bearer " & Access_Token
                            End If
                        Case "refreshtoken", "refresh_token"
                            Refresh_Token = item.Value.ToString
                        Case "access_token_expires_in"
                            ' Only this exact key sets ExpiresIn; the token is converted to
                            ' Integer implicitly.
                            ExpiresIn = item.Value
                    End Select
                Next
            End If
        End If
    End Sub

    Public Async Function ConfigureOAuth2(urlauth As String, client_id As String, client_secret As String) As Task(Of Boolean)
        ' The auth route is always appended to BaseURL, unlike Execute, which also accepts a full
        ' URL.
        Dim client As New RestClient(Me.BaseURL & urlauth)
        Dim request As New RestRequest
        request.RequestFormat = DataFormat.Json

        request.AddHeader("content-type", "application/x-www-form-urlencoded")
        ' Both credentials are percent-escaped, so characters such as "&" or "=" in the secret
        ' cannot split the form body.
        request.AddParameter("application/x-www-form-urlencoded", String.Format("grant_type=client_credentials&client_id={0}&client_secret={1}", Uri.EscapeDataString(client_id), Uri.EscapeDataString(client_secret)), "application/json", ParameterType.RequestBody)
        request.Method = Method.POST

        Dim response As IRestResponse = Await client.ExecuteAsync(request)
        If response.IsSuccessful Then
            ' Parsing is attempted only if the body mentions "access" in any case; the first
            ' access token key found sets a Bearer Authorization and ends the loop with True.
            If response.Content.ToLower.Contains("access") Then
                Dim data As JObject = Newtonsoft.Json.Linq.JObject.Parse(response.Content)
                For Each item As KeyValuePair(Of String, Newtonsoft.Json.Linq.JToken) In data
                    If item.Key.ToLower = "accesstoken" OrElse item.Key.ToLower = "access_token" Then
                        Me.Access_Token = item.Value.ToString
                        Me.Authorization = "Bearer " & Me.Access_Token
                        Return True
                    End If
                Next
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Follows the same steps as Execute, awaiting the HTTP call instead of blocking.
    ''' </summary>
    Public Async Function ExecuteAsync(Metodo As String, RotaURL As String, Optional Dados As String = "", Optional TipoRequisicao As String = "json") As Task(Of Integer)
        ResetRequest()
        If BaseURL = "" And RotaURL = "" Then Return 0

        If UseSSL = True Then
            System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        End If
        If RotaURL.ToLower.Contains("http") Then
            ApiFullURL = RotaURL
        Else
            ApiFullURL = BaseURL & RotaURL
        End If

        Dim client As New RestSharp.RestClient
        Dim request As New RestSharp.RestRequest(ApiFullURL)
        Dim response As RestSharp.RestResponse
        Dim vTipoRequisicao As String

        vTipoRequisicao = AjustaTipoRequisicao(TipoRequisicao)
        ConfigureRequest(Metodo, request, Dados, vTipoRequisicao)

        response = Await client.ExecuteAsync(request)
        UpdateResponse(request, response)
        ListHeaders.Clear()
        ListParameters.Clear()
        ListFiles.Clear()

        Return Success
    End Function

End Class
