' Sends HTML email either over SMTP with System.Net.Mail or through the Mailgun HTTP API with
' RestSharp, and wraps message text in a fixed HTML header and footer layout. Configurar,
' ConfigurarAws and ConfigurarLogo fill the shared objEnvio settings and AddHeader queues custom
' headers; EnviarEmail_Smtp reads both when it builds the client and message, while
' EnviarEmail_Gun uses neither. MontarHtmlEmail joins MontarHtmlCabecalho, MontarHtmlConteudo and
' MontarHtmlRodape, and the footer closes divs the header left open, so the three only form valid
' HTML together and in that order. EnviarEmail_Logs zips log files, sends the archive by SMTP and
' deletes the logs once the send succeeds.
Imports System.IO
Imports System.Net.Mail
Imports RestSharp
Imports RestSharp.Authenticators
Imports System.Text

Public Class clsEmail
    Implements IDisposable

    Private disposedValue As Boolean

    ''' <summary>
    ''' Name/value pair for one custom header queued by AddHeader.
    ''' </summary>
    Private Class Parametro
        Public name As String
        Public value As String
    End Class
    ''' <summary>
    ''' Nothing here clears this list, so every header added stays on the instance and is copied
    ''' into every later EnviarEmail_Smtp message.
    ''' </summary>
    Private ListHeaders As New List(Of Parametro)

    ''' <summary>
    ''' Configurar and ConfigurarAws replace this whole object, so a logo set earlier by
    ''' ConfigurarLogo is lost when either runs afterwards.
    ''' </summary>
    Public objEnvio As New Configuracao
    ''' <summary>Servidor SMTP de ConfigurarAws.</summary>
    Public Property ServidorAws As String = "email-smtp.sa-east-1.amazonaws.com"
    ''' <summary>Endereço da API de EnviarEmail_Gun.</summary>
    Public Property UrlMailgun As String = "https://api.mailgun.net/v3"
    Private objFuncoes As New clsFuncoes

#Region "Envio Emails"
    ''' <summary>
    ''' The logo is kept only if it contains "http"; with the default "" LogotipoURL stays Nothing,
    ''' which MontarHtmlCabecalho treats like "" and so draws no logo row.
    ''' </summary>
    Public Sub Configurar(HostName As String, Porta As Integer, Usuario As String, Senha As String, Optional UseSSL As Boolean = False, Optional LogotipoUrl As String = "")
        objEnvio = New Configuracao
        objEnvio.HostName = HostName
        objEnvio.Porta = Porta
        objEnvio.Usuario = Usuario
        objEnvio.Senha = Senha
        objEnvio.UseSSL = UseSSL
        If LogotipoUrl.Contains("http") Then
            objEnvio.LogotipoURL = LogotipoUrl
        End If
    End Sub
    ''' <summary>
    ''' The application name is lower-cased before matching, so "TORRONEX" and "torronex" pick the
    ''' same logo; a name matching neither test leaves the logo unset.
    ''' </summary>
    Public Sub ConfigurarAws(Aplicacao As String)
        objEnvio = New Configuracao
        objEnvio.HostName = ServidorAws
        objEnvio.Porta = 587
        objEnvio.Usuario = "YOUR_SMTP_USERNAME"
        objEnvio.Senha = "YOUR_SMTP_PASSWORD"
        If LCase(Aplicacao).Contains("torronex") Then
            objEnvio.LogotipoURL = "https://files.torronex.example/logotipos/04492741000198.png"
        ElseIf LCase(Aplicacao).Contains("rennera") Then
            objEnvio.LogotipoURL = "https://files.torronex.example/logotipos/11426633000182.png"
        End If
        ' Port 587 with EnableSsl set makes SmtpClient upgrade the connection with STARTTLS.
        objEnvio.UseSSL = True
    End Sub
    ''' <summary>
    ''' Repeated names are not merged here; each call adds another entry.
    ''' </summary>
    Public Sub AddHeader(name As String, value As String)
        Dim objNovo As New Parametro
        objNovo.name = name
        objNovo.value = value
        ListHeaders.Add(objNovo)
    End Sub
    ''' <summary>
    ''' Changes only the logo and keeps host, port and credentials, so it belongs after Configurar
    ''' or ConfigurarAws.
    ''' </summary>
    Public Sub ConfigurarLogo(LogotipoUrl As String)
        If LogotipoUrl.Contains("http") Then
            objEnvio.LogotipoURL = LogotipoUrl
        End If
    End Sub
    ''' <summary>
    ''' Returns True only when Send completes; every exception is logged and turned into False, and
    ''' the Finally block still runs after either Return.
    ''' </summary>
    Public Function EnviarEmail_Smtp(MailFrom As String, DisplayNameFrom As String, Subject As String, HtmlBody As String, MailTo As String, Optional Arquivos As String = "", Optional MailCC As String = "", Optional MailCCo As String = "", Optional Notification As Boolean = False) As Boolean
        Dim mm As New MailMessage
        Try
            If DisplayNameFrom <> "" Then
                mm.From = New MailAddress(MailFrom, DisplayNameFrom)
            Else
                mm.From = New MailAddress(MailFrom)
            End If
            If InStr(MailTo, ";") <> 0 Then
                For Each item As String In Split(MailTo, ";")
                    mm.To.Add(New MailAddress(item))
                Next
            Else
                mm.To.Add(New MailAddress(MailTo))
            End If
            If MailCC <> "" Then
                If InStr(MailCC, ";") <> 0 Then
                    For Each item As String In Split(MailCC, ";")
                        mm.CC.Add(New MailAddress(item))
                    Next
                Else
                    mm.CC.Add(New MailAddress(MailCC))
                End If
            End If
            If MailCCo <> "" Then
                If InStr(MailCCo, ";") <> 0 Then
                    For Each item As String In Split(MailCCo, ";")
                        mm.Bcc.Add(New MailAddress(item))
                    Next
                Else
                    mm.Bcc.Add(New MailAddress(MailCCo))
                End If
            End If
            mm.Subject = Subject
            mm.Body = HtmlBody
            mm.IsBodyHtml = True
            mm.Priority = MailPriority.Normal
            ' Asks the server for a delivery status notice only when delivery fails.
            If Notification Then
                mm.DeliveryNotificationOptions = DeliveryNotificationOptions.OnFailure
            End If

            ' Host, port and credentials come from objEnvio, so one of the Configurar methods must
            ' run first.
            Dim objSmtp As New SmtpClient(objEnvio.HostName, objEnvio.Porta)
            objSmtp.Credentials = New System.Net.NetworkCredential(objEnvio.Usuario, objEnvio.Senha)
            If ListHeaders.Count > 0 Then
                For Each objItem As Parametro In ListHeaders
                    mm.Headers.Add(objItem.name, objItem.value)
                Next
            End If
            objSmtp.EnableSsl = objEnvio.UseSSL
            ' A comma-separated list skips paths that do not exist; a single path is attached
            ' without that check, so a missing file throws and the send returns False.
            If Trim(Arquivos) <> "" Then
                If InStr(Arquivos, ",") <> 0 Then
                    Dim aArquivos() As String
                    aArquivos = Split(Arquivos, ",")
                    Dim oAnexo As Attachment
                    For i As Integer = 0 To UBound(aArquivos)
                        If File.Exists(aArquivos(i)) Then
                            oAnexo = New Attachment(aArquivos(i))
                            mm.Attachments.Add(oAnexo)
                        End If
                    Next
                Else
                    Dim oAnexo As New Attachment(Arquivos)
                    mm.Attachments.Add(oAnexo)
                End If
            End If
            objSmtp.Send(mm)
            mm.Dispose()
            Return True
        Catch ex1 As SmtpFailedRecipientException
            objFuncoes.GravarLogEx("logEmails", "EnviarEmail_Smtp", ex1, True)
            Return False
        Catch ex2 As SmtpException
            objFuncoes.GravarLogEx("logEmails", "EnviarEmail_Smtp", ex2, True)
            Return False
        Catch ex3 As Exception
            objFuncoes.GravarLogEx("logEmails", "EnviarEmail_Smtp", ex3, True)
            Return False
        Finally
            ' This runs on success and on failure alike: the message and its attachments are
            ' released, and host, port, sender and SSL are recorded, but not the user or password.
            mm.Dispose()
            objFuncoes.GravarLog("logEmails", "EnviarEmail_Smtp", "Smtp=" & objEnvio.HostName & "/Port=" & objEnvio.Porta & "/From=" & MailFrom & "/SSL=" & objEnvio.UseSSL, False)
        End Try
    End Function

    ''' <summary>
    ''' Posts form fields to UrlMailgun plus "{domain}/messages" with basic authentication as user
    ''' "api"; success means an HTTP 200 reply, and any other status logs the response body and
    ''' returns False.
    ''' </summary>
    Public Function EnviarEmail_Gun(MailFrom As String, Subject As String, HtmlBody As String, MailTo As String, Optional Arquivos As String = "", Optional MailCC As String = "", Optional MailCCo As String = "", Optional Notification As Boolean = False) As Boolean
        Dim oClient As RestClient = New RestClient()
        oClient.BaseUrl = New Uri(UrlMailgun)
        oClient.Authenticator = New HttpBasicAuthenticator("api", "YOUR_MAILGUN_API_KEY")
        Dim oRequest As RestRequest = New RestRequest()
        oRequest.AddParameter("domain", "torronex.example", ParameterType.UrlSegment)
        oRequest.Resource = "{domain}/messages"
        oRequest.AddParameter("subject", Subject)
        oRequest.AddParameter("from", MailFrom)
        oRequest.AddParameter("to", MailTo)
        ' CC and BCC go through as the raw strings, with no splitting on ";" as in the SMTP path.
        If MailCC <> "" Then
            oRequest.AddParameter("cc", MailCC)
        End If
        If MailCCo <> "" Then
            oRequest.AddParameter("bcc", MailCCo)
        End If
        If Notification Then
            ' Here Notification turns on the service's tracking option instead of requesting a
            ' delivery notice.
            oRequest.AddParameter("o:tracking", True)
        End If
        oRequest.AddParameter("html", HtmlBody)
        ' Attachment names are resolved under a relative "files" folder, so "a.pdf" becomes
        ' files\a.pdf beside the working directory.
        If Trim(Arquivos) <> "" Then
            If InStr(Arquivos, ",") <> 0 Then
                Dim aArquivos() As String
                aArquivos = Split(Arquivos, ",")
                For i As Integer = 0 To UBound(aArquivos)
                    If File.Exists(System.IO.Path.Combine("files", aArquivos(i))) Then
                        oRequest.AddFile("attachment", System.IO.Path.Combine("files", aArquivos(i)))
                    End If
                Next
            Else
                oRequest.AddFile("attachment", System.IO.Path.Combine("files", Arquivos))
            End If
        End If
        oRequest.Method = Method.POST

        Dim oResponse As RestResponse = oClient.Execute(oRequest)
        If oResponse.StatusCode = System.Net.HttpStatusCode.OK Then
            Return True
        Else
            objFuncoes.GravarLog("logEmails", "EnviarEmail_Gun", oResponse.Content.ToString, True)
            Return False
        End If
    End Function

#End Region

    ''' <summary>
    ''' Returns False when no log files exist, when the folder cannot be read or when the SMTP send
    ''' fails; the send uses whatever objEnvio holds at the time.
    ''' </summary>
    Public Function EnviarEmail_Logs(PathLogFiles As String, Empresa As String, Email As String, Aplicativo As String) As Boolean
        Dim HtmlEnviar As String = "<p>Empresa: " + Empresa + "</p>"
        HtmlEnviar += "<p>Email: " + Email + "</p>"
        HtmlEnviar += "<p>Aplicativo: " + Aplicativo + "</p>"
        HtmlEnviar += "<p>Estação: " + My.Computer.Name + "</p>"
        HtmlEnviar += "<p>Data: " + Now.ToString + "</p>"

        Dim Resultado As Boolean

        Try
            Dim oDireto As New DirectoryInfo(PathLogFiles)

            ' Only the top level of the folder is searched for files matching log*.txt.
            Dim itens() As FileInfo = oDireto.GetFiles("log*.txt")

            Dim oArquivo As New clsArquivos
            Dim TextoArquivos As String = ""
            For Each item As FileInfo In itens
                ' The list is comma-separated because CompactarArquivo splits Arquivos on commas.
                TextoArquivos = objFuncoes.Concat(TextoArquivos, item.FullName, ",")
            Next

            ' With no matching files nothing is zipped or sent, and Resultado keeps its default
            ' False.
            If TextoArquivos <> "" Then
                oArquivo.CompactarArquivo(Path.Combine(PathLogFiles, "Logs.zip"), TextoArquivos, False)
                ' The 14-digit string passed to MontarHtmlEmail selects the numeric logo branch of
                ' MontarHtmlCabecalho.
                Resultado = EnviarEmail_Smtp("sistemas@torronex.example", "Torronex Software", "Arquivos de Logs - " + Empresa, MontarHtmlEmail(HtmlEnviar, "04492741000198"), "desenvolvimento@torronex.example", Path.Combine(PathLogFiles, "Logs.zip"), "", "", False)
                If Resultado Then
                    ' Logs are deleted only after a successful send, so a failed send keeps them
                    ' for the next run.
                    oArquivo.DeletarArquivosDiretorio(PathLogFiles, "log*.txt")
                End If
            End If
        Catch ex As Exception
            objFuncoes.GravarLogEx("logEmails", "EnviarEmailLogs", ex, True)
        End Try

        Return Resultado
    End Function

#Region "Montar HTML"
    Public Function MontarHtmlEmail(TextoHTML As String, Optional LogotipoURL As String = "")
        Dim Resultado As String = MontarHtmlCabecalho(LogotipoURL)
        Resultado += MontarHtmlConteudo(TextoHTML)
        Resultado += MontarHtmlRodape()
        Return Resultado
    End Function
    ''' <summary>
    ''' Chooses the logo in order: a 14-character numeric value becomes an image path, so
    ''' "12345678901234" yields .../12345678901234.png; any other non-empty value is used as the
    ''' image URL; otherwise objEnvio.LogotipoURL; otherwise no logo row.
    ''' </summary>
    Public Function MontarHtmlCabecalho(Optional LogotipoURL As String = "") As String
        Dim sb As New StringBuilder
        sb.Append("<html>")
        sb.Append("<head>")
        sb.Append("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1252"">")
        sb.Append("<title></title>")
        sb.Append("</head>")
        sb.Append("<body>")
        sb.Append("<div style=""color: rgb(34, 34, 34); font-family: arial, sans-serif; font-size: 12.8px; font-style: normal; font-variant: normal; font-weight: normal; letter-spacing: normal; line-height: normal; orphans: auto; text-align: start; text-indent: 0px; text-transform: none; white-space: normal; widows: 1; word-spacing: 0px; -webkit-text-stroke-width: 0px; width: 500px; min-height: 54px; margin: 0px auto; padding-top: 5px"">")
        sb.Append("<div align=""center"">")
        sb.Append("<table>")
        If Len(LogotipoURL) = 14 And IsNumeric(LogotipoURL) Then
            sb.Append("<tr>")
            sb.Append("<td style=""font-family: Helvetica, arial, sans-serif; border-collapse: collapse; margin: 0px"">")
            sb.Append("<img src=""http://www.torronex.example/images/logos/" + LogotipoURL + ".png"" style=""text-align: center""></td>")
            sb.Append("</tr>")
        ElseIf LogotipoURL <> "" Then
            sb.Append("<tr>")
            sb.Append("<td style=""font-family: Helvetica, arial, sans-serif; border-collapse: collapse; margin: 0px"">")
            sb.Append("<img src=""" + LogotipoURL + """ style=""text-align: center""></td>")
            sb.Append("</tr>")
        ElseIf objEnvio.LogotipoURL <> "" Then
            sb.Append("<tr>")
            sb.Append("<td style=""font-family: Helvetica, arial, sans-serif; border-collapse: collapse; margin: 0px"">")
            sb.Append("<img src=""" + objEnvio.LogotipoURL + """ style=""text-align: center""></td>")
            sb.Append("</tr>")
        End If
        sb.Append("</table>")
        sb.Append("</div>")
        sb.Append("</div>")
        ' These two divs are left open here and are closed by MontarHtmlRodape.
        sb.Append("<div style=""font-style: normal; font-variant: normal; font-weight: normal; letter-spacing: normal; orphans: auto; text-align: start; text-indent: 0px; text-transform: none; white-space: normal; widows: 1; word-spacing: 0px; -webkit-text-stroke-width: 0px; width: 500px; line-height: 18px; font-family: Helvetica, Arial, sans-serif; font-size: 12px; color: rgb(68, 68, 68); border-radius: 5px; border: 1px solid rgb(187, 187, 187); margin-left: auto; margin-right: auto; margin-top: 0px; margin-bottom: 20px; padding: 15px; background: rgb(255, 255, 255)"">")
        sb.Append("<div style=""font-family: Helvetica, Arial, sans-serif"">")
        Return sb.ToString
    End Function
    ''' <summary>
    ''' The text is not encoded, so HTML in TextoHTML is kept as markup inside the paragraph.
    ''' </summary>
    Public Function MontarHtmlConteudo(TextoHTML As String) As String
        Dim sb As New StringBuilder
        sb.Append("<p>" + TextoHTML + "</p>")
        Return sb.ToString
    End Function
    Public Function MontarHtmlRodape() As String
        Dim sb As New StringBuilder
        ' Closes the inner font div opened by the header, then the bordered content div after the
        ' footer line.
        sb.Append("</div>")
        sb.Append("<div style=""color: rgb(170, 170, 170); border-top: 1px solid rgb(153, 153, 153); margin-left: 0px; margin-right: 0px; margin-top: 10px; margin-bottom: 5px; padding-top: 10px"">")
        sb.Append("<center>Este email foi enviado pelo <a target=""_blank"" href=""http://www.torronex.example"">TorronexERP</a></center>")
        sb.Append("</div>")
        sb.Append("</div>")
        sb.Append("</body>")
        sb.Append("</html>")
        Return sb.ToString
    End Function
    ''' <summary>
    ''' Only sets the flag, so a second Dispose call does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
            End If

            disposedValue = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Não altere este código. Coloque o código de limpeza no método 'Dispose(disposing As Boolean)'
        Dispose(disposing:=True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Classes"
    ''' <summary>
    ''' Settings holder read by EnviarEmail_Smtp for the connection and by MontarHtmlCabecalho as
    ''' the fallback logo.
    ''' </summary>
    Public Class Configuracao
        Public Property HostName As String
        Public Property Porta As Integer
        Public Property Usuario As String
        Public Property Senha As String
        Public Property UseSSL As Boolean
        Public Property LogotipoURL As String
    End Class
#End Region

End Class
