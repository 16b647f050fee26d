' Sends outbound notifications by email over SMTP with System.Net.Mail, by email through the
' Mailgun HTTP API with RestSharp, as Slack webhook posts, and as SMS through a GET gateway.
' ConfiguraEmail must run before EnviarEmail, because it stores the server, credentials, SSL flag
' and default logo in private properties that EnviarEmail and MontarHtmlCabecalho read.
' EnviarMailGun does that setup itself. MontarHtmlEmail joins header, content and footer fragments
' into one page, and the footer closes the divs the header leaves open. EnviarEmailLogs zips the
' log files, mails them through the API and deletes them after a 200 reply.
Imports System.Net.Mail
Imports MySql.Data.MySqlClient
Imports System.IO
Imports RestSharp
Imports System.Text
Imports Newtonsoft.Json.Linq

<system.runtime.interopservices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class clsIntegracoes
    ''' <summary>
    ''' Shared by all instances; supplies the text cleanup helpers and the GravarLog/GravarLogEx
    ''' logging that the send methods write to under logIntegracoes.
    ''' </summary>
    Private Shared objFuncoes As New clsFuncoes

    ''' <summary>
    ''' Connection settings written by ConfiguraEmail and read by EnviarEmail; they stay Nothing or
    ''' zero until ConfiguraEmail runs.
    ''' </summary>
    Private Property Smtp As String
    Private Property Porta As Integer
    Private Property Usuario As String
    Private Property Senha As String
    Private Property UseSSL As Boolean
    ''' <summary>
    ''' Default logo URL, read by MontarHtmlCabecalho only when it is given no logo argument.
    ''' </summary>
    Private Property Logotipo As String
    ''' <summary>Endereço da API de EnviarMailGunApi.</summary>
    Public Property UrlMailgun As String = "https://api.mailgun.net/v3"
    ''' <summary>Servidor SMTP de EnviarMailGun.</summary>
    Public Property ServidorMailgun As String = "smtp.mailgun.org"
    ''' <summary>Webhook de EnviarMsgSlack.</summary>
    Public Property UrlSlack As String = "https://hooks.slack.com/services/YOUR/SLACK/WEBHOOK"
    ''' <summary>Gateway de EnviarSMS.</summary>
    Public Property UrlSMS As String = "https://api.smsdev.com.br/send"

    ''' <summary>
    ''' Stores the SMTP settings for later EnviarEmail calls. The logo is chosen in this order: an
    ''' explicit URL, then a logos-path URL built from CPFCGC after RetiraPontos, then a fixed
    ''' default image.
    ''' </summary>
    Public Sub ConfiguraEmail(Smtp As String, Porta As Integer, Usuario As String, Senha As String, Optional UseSSL As Boolean = False, Optional LogotipoURL As String = "", Optional CPFCGC As String = "")
        Me.Smtp = Smtp
        Me.Porta = Porta
        Me.Usuario = Usuario
        Me.Senha = Senha
        Me.UseSSL = UseSSL
        If LogotipoURL <> "" Then
            Me.Logotipo = LogotipoURL
        ElseIf CPFCGC <> "" Then
            Me.Logotipo = "https://www.erp-vendor.example/images/logos/" & objFuncoes.RetiraPontos(CPFCGC, False) & ".png"
        Else
            Me.Logotipo = "https://www.erp-vendor.example/images/logos/12345678000199.png"
        End If
    End Sub

    ''' <summary>
    ''' Builds and sends one HTML message using the settings stored by ConfiguraEmail. Returns True
    ''' after Send completes; any exception is logged and returns False.
    ''' </summary>
    Public Function EnviarEmail(Subject As String, HtmlBody As String, MailFrom As String, MailTo As String, Optional Arquivos As String = "", Optional MailCC As String = "", Optional MailCCo As String = "", Optional Notification As Boolean = False) As Boolean
        Try
            Dim objMailMessage As New MailMessage()
            ' InStr returns 0 when no semicolon is found, which VB treats as False. With a
            ' semicolon, the text before it is the address and the text after it is the display
            ' name, so "address;Sales" is shown as Sales.
            If InStr(MailFrom, ";") Then
                objMailMessage.From = New MailAddress(Split(MailFrom, ";")(0), Split(MailFrom, ";")(1))
            Else
                objMailMessage.From = New MailAddress(MailFrom)
            End If
            ' To, CC and Bcc each receive exactly one MailAddress built from the whole argument;
            ' empty CC or Bcc strings are skipped.
            objMailMessage.To.Add(New MailAddress(MailTo))
            If MailCC <> "" Then objMailMessage.CC.Add(New MailAddress(MailCC))
            If MailCCo <> "" Then objMailMessage.Bcc.Add(New MailAddress(MailCCo))
            objMailMessage.Subject = Subject
            objMailMessage.Body = HtmlBody
            objMailMessage.IsBodyHtml = True
            objMailMessage.Priority = MailPriority.Normal
            If Notification Then
                ' Asks the server for a delivery status notice only when delivery fails.
                objMailMessage.DeliveryNotificationOptions = DeliveryNotificationOptions.OnFailure
            End If
            Dim objSmtpClient As New SmtpClient(Me.Smtp, Me.Porta)
            Dim objAttachment As Attachment
            objSmtpClient.Credentials = New System.Net.NetworkCredential(Me.Usuario, Me.Senha)
            objSmtpClient.EnableSsl = Me.UseSSL
            ' With commas in the list, each path is attached only if the file exists, and missing
            ' ones are silently skipped. A single path gets no existence check, so a missing file
            ' makes the Attachment constructor throw and the method return False.
            If Trim(Arquivos) <> "" Then
                If InStr(Arquivos, ",") Then
                    Dim arrArquivos() As String = Split(Arquivos, ",")
                    For I As Integer = 0 To UBound(arrArquivos)
                        If IO.File.Exists(arrArquivos(I)) Then
                            objAttachment = New Attachment(arrArquivos(I))
                            objMailMessage.Attachments.Add(objAttachment)
                        End If
                    Next
                Else
                    objAttachment = New Attachment(Arquivos)
                    objMailMessage.Attachments.Add(objAttachment)
                End If
            End If
            objSmtpClient.Send(objMailMessage)
            objMailMessage.Dispose()
            Return True
        Catch smtpEx As SmtpFailedRecipientException
            objFuncoes.GravarLogEx("logIntegracoes", "EnviarEmail", smtpEx, True)
            Return False
        Catch smtpex As SmtpException
            objFuncoes.GravarLogEx("logIntegracoes", "EnviarEmail", smtpex, True)
            Return False
        Catch ex As Exception
            objFuncoes.GravarLogEx("logIntegracoes", "EnviarEmail", ex, True)
            Return False
        Finally
            ' Runs on success and failure alike, recording server, port, sender and SSL flag with
            ' the password masked.
            objFuncoes.GravarLog("logIntegracoes", "EnviarEmail", "Smtp=" & Me.Smtp & "/Port=" & Me.Porta & "/From=" & MailFrom & "/SSL=" & Me.UseSSL & "/Pass=***", False)
        End Try
    End Function

    ''' <summary>
    ''' Mails every log*.txt in PathLogFiles as Logs.zip, written to that same folder, with a body
    ''' naming company, email, application, machine and time. Returns False when no file matches. If
    ''' a step after the send throws, the Result already computed is still returned.
    ''' </summary>
    Public Function EnviarEmailLogs(PathLogFiles As String, Empresa As String, Email As String, Aplicativo As String) As Boolean
        Dim strMensagem As String
        strMensagem = "<p>Empresa: " & Empresa & "</p>"
        strMensagem = strMensagem & "<p>Email: " & Email & "</p>"
        strMensagem = strMensagem & "<p>Aplicativo: " & Aplicativo & "</p>"
        strMensagem = strMensagem & "<p>Estação: " & My.Computer.Name & "</p>"
        strMensagem = strMensagem & "<p>Data: " & Now.ToString & "</p>"
        Dim Result As Boolean
        Try
            Dim pasta As New IO.DirectoryInfo(PathLogFiles)
            Dim arquivos() As IO.FileInfo = pasta.GetFiles("log*.txt")
            Dim objArquivo As New clsArquivos
            Dim strArquivos As String = ""
            For Each Arquivo As IO.FileInfo In arquivos
                ' Accumulates the full paths joined with a comma separator through Concat.
                strArquivos = objFuncoes.Concat(strArquivos, Arquivo.FullName, ",")
            Next
            If strArquivos <> "" Then
                objArquivo.CompactarArquivo(IO.Path.Combine(PathLogFiles, "Logs.zip"), strArquivos, False)
                ' Result is True only when EnviarMailGunApi answers HTTP 200. The log files are
                ' deleted only when it is True.
                Result = (EnviarMailGunApi("Arquivos de Logs - " & Empresa, MontarHtmlEmail(strMensagem, "12345678000199"), "sistemas@erp-vendor.example", "desenvolvimento@erp-vendor.example", IO.Path.Combine(PathLogFiles, "Logs.zip"), "", "", False) = 200)
                If Result Then
                    objArquivo.DeletarArquivosDiretorio(PathLogFiles, "log*.txt")
                End If
            End If
            Return Result
        Catch ex As Exception
            objFuncoes.GravarLogEx("logIntegracoes", "EnviarEmailLogs", ex, True)
            Return Result
        End Try
    End Function

    ''' <summary>
    ''' Posts one message to the messages endpoint of a fixed domain, using basic authentication
    ''' with user api. Returns the HTTP status as an integer, and EnviarEmailLogs treats 200 as
    ''' success. Status and description are logged on each call. There is no Try block, so
    ''' exceptions reach the caller.
    ''' </summary>
    Public Function EnviarMailGunApi(Subject As String, HtmlBody As String, MailFrom As String, MailTo As String, Optional ArrayArquivos As String = "", Optional MailCC As String = "", Optional MailCCo As String = "", Optional Notification As Boolean = False) As Integer
        Dim client As New RestClient(UrlMailgun)
        client.Authenticator = New RestSharp.Authenticators.HttpBasicAuthenticator("api", "YOUR_MAILGUN_API_KEY")
        Dim request As New RestRequest
        request.AddParameter("domain", "erp-vendor.example", ParameterType.UrlSegment)
        ' The {domain} placeholder is filled from the UrlSegment parameter added above, giving
        ' domain/messages under UrlMailgun.
        request.Resource = "{domain}/messages"
        request.AddParameter("subject", Subject)
        request.AddParameter("from", MailFrom)
        request.AddParameter("to", MailTo)
        If MailCC <> "" Then request.AddParameter("cc", MailCC)
        If MailCCo <> "" Then request.AddParameter("bcc", MailCCo)
        ' Here Notification turns on Mailgun tracking, unlike EnviarEmail where it requests a
        ' failure notice.
        If Notification Then request.AddParameter("o:tracking", True)
        request.AddParameter("html", HtmlBody)
        Dim response As RestResponse
        If Trim(ArrayArquivos) <> "" Then
            If InStr(ArrayArquivos, ",") Then
                Dim arrArquivos() As String = Split(ArrayArquivos, ",")
                For I As Integer = 0 To UBound(arrArquivos)
                    ' Path.Combine returns its second argument unchanged when that argument is
                    ' rooted. So a full path, such as the Logs.zip path from EnviarEmailLogs,
                    ' bypasses the files folder, while a bare name is looked up inside it.
                    If IO.File.Exists(IO.Path.Combine("files", arrArquivos(I))) Then
                        request.AddFile("attachment", IO.Path.Combine("files", arrArquivos(I)), Nothing)
                    End If
                Next
            Else
                request.AddFile("attachment", IO.Path.Combine("files", ArrayArquivos), Nothing)
            End If
        End If
        request.Method = RestSharp.Method.POST
        response = client.Execute(request)
        objFuncoes.GravarLog("logIntegracoes", "EnviarMailGunApi", response.StatusCode & " -> " & response.StatusDescription, False)
        ' Converts the HttpStatusCode enum to its numeric value, for example OK becomes 200.
        Return Convert.ToInt32(response.StatusCode)
    End Function

    ''' <summary>
    ''' Posts channel, username and text as compact JSON to UrlSlack. It returns nothing, so callers
    ''' cannot detect failure; errors are only logged.
    ''' </summary>
    Public Sub EnviarMsgSlack(Channel As String, UserName As String, Texto As String)
        Try
            Dim uri As String = UrlSlack
            Dim req As System.Net.WebRequest = System.Net.WebRequest.Create(uri)
            req.Method = "POST"
            req.PreAuthenticate = True
            req.ContentType = "application/json"
            ' If(x, "") turns Nothing arguments into empty strings, and JObject escapes quotes and
            ' other special characters in the text.
            Dim jstr As String = New JObject(New JProperty("channel", If(Channel, "")), New JProperty("username", If(UserName, "")), New JProperty("text", If(Texto, ""))).ToString(Newtonsoft.Json.Formatting.None)
            Dim buffer As Byte() = System.Text.Encoding.UTF8.GetBytes(jstr)
            Dim sm As System.IO.Stream = req.GetRequestStream()
            sm.Write(buffer, 0, buffer.Length)
            sm.Close()
            ' GetResponse throws a WebException on an HTTP error status, which lands in the Catch.
            ' The reply body is read and then discarded.
            Dim sm2 As System.IO.Stream = req.GetResponse.GetResponseStream
            Dim rdr As New System.IO.StreamReader(sm2)
            Dim reply As String = rdr.ReadToEnd()
            rdr.Close()
            sm2.Close()
        Catch ex As Exception
            objFuncoes.GravarLogEx("logIntegracoes", "EnviarMsgSlack", ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the assembled page as a String typed Object. LogotipoURL is passed on to the header.
    ''' </summary>
    Public Function MontarHtmlEmail(TextoHTML As String, Optional LogotipoURL As String = "") As Object
        Dim html As String = MontarHtmlCabecalho(LogotipoURL)
        html = html & MontarHtmlConteudo(TextoHTML)
        html = html & MontarHtmlRodape()
        Return html
    End Function

    ''' <summary>
    ''' Opens html and body plus the styled content divs, leaving two divs open for MontarHtmlRodape
    ''' to close after the content. When no logo applies, the table is written empty.
    ''' </summary>
    Public Function MontarHtmlCabecalho(Optional LogotipoURL As String = "") As String
        Dim sb As StringBuilder = New StringBuilder
        sb.Append("<html>")
        sb.Append("<head>")
        sb.Append("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1252"">")
        sb.Append("<title></title>")
        sb.Append("</head>")
        sb.Append("<body>")
        sb.Append("<div style=""color: rgb(34, 34, 34); font-family: arial, sans-serif; font-size: 12.8px; font-style: normal; font-variant: normal; font-weight: normal; letter-spacing: normal; line-height: normal; orphans: auto; text-align: start; text-indent: 0px; text-transform: none; white-space: normal; widows: 1; word-spacing: 0px; -webkit-text-stroke-width: 0px; width: 500px; min-height: 54px; margin: 0px auto; padding-top: 5px"">")
        sb.Append("<div align=""center"">")
        sb.Append("<table>")
        ' A 14-character numeric value, such as 12345678000199 from EnviarEmailLogs, is treated as
        ' a document number and mapped to a logos-path image. Any other non-empty value is used as
        ' the image URL itself.
        If Len(LogotipoURL) = 14 And IsNumeric(LogotipoURL) Then
            sb.Append("<tr>")
            sb.Append("<td style=""font-family: Helvetica, arial, sans-serif; border-collapse: collapse; margin: 0px"">")
            sb.Append("<img src=""https://www.erp-vendor.example/images/logos/" & LogotipoURL & ".png"" style=""text-align: center""></td>")
            sb.Append("</tr>")
        ElseIf LogotipoURL <> "" Then
            sb.Append("<tr>")
            sb.Append("<td style=""font-family: Helvetica, arial, sans-serif; border-collapse: collapse; margin: 0px"">")
            sb.Append("<img src=""" & LogotipoURL & """ style=""text-align: center""></td>")
            sb.Append("</tr>")
        ElseIf Me.Logotipo <> "" Then
            sb.Append("<tr>")
            sb.Append("<td style=""font-family: Helvetica, arial, sans-serif; border-collapse: collapse; margin: 0px"">")
            sb.Append("<img src=""" & Me.Logotipo & """ style=""text-align: center""></td>")
            sb.Append("</tr>")
        End If
        sb.Append("</table>")
        sb.Append("</div>")
        sb.Append("</div>")
        sb.Append("<div style=""font-style: normal; font-variant: normal; font-weight: normal; letter-spacing: normal; orphans: auto; text-align: start; text-indent: 0px; text-transform: none; white-space: normal; widows: 1; word-spacing: 0px; -webkit-text-stroke-width: 0px; width: 500px; line-height: 18px; font-family: Helvetica, Arial, sans-serif; font-size: 12px; color: rgb(68, 68, 68); border-radius: 5px; border: 1px solid rgb(187, 187, 187); margin-left: auto; margin-right: auto; margin-top: 0px; margin-bottom: 20px; padding: 15px; background: rgb(255, 255, 255)"">")
        sb.Append("<div style=""font-family: Helvetica, Arial, sans-serif"">")
        Return sb.ToString
    End Function

    Public Function MontarHtmlConteudo(TextoHTML As String) As String
        Dim sb As StringBuilder = New StringBuilder
        ' TextoHTML is inserted without encoding, so callers must pass ready-made HTML, as
        ' EnviarEmailLogs does.
        sb.Append("<p>" & TextoHTML & "</p>")
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Closes the inner content div, adds the centred footer line, then closes the outer bordered
    ''' div, body and html that MontarHtmlCabecalho opened.
    ''' </summary>
    Public Function MontarHtmlRodape() As String
        Dim sb As StringBuilder = New StringBuilder
        sb.Append("</div>")
        sb.Append("<div style=""color: rgb(170, 170, 170); border-top: 1px solid rgb(153, 153, 153); margin-left: 0px; margin-right: 0px; margin-top: 10px; margin-bottom: 5px; padding-top: 10px"">")
        sb.Append("<center>Este email foi enviado pelo <a target=""_blank"" href=""https://www.erp-vendor.example"">TorronexERP</a></center>")
        sb.Append("</div>")
        sb.Append("</div>")
        sb.Append("</body>")
        sb.Append("</html>")
        Return sb.ToString
    End Function

    Public Function EnviarMailGun(Subject As String, HtmlBody As String, MailFrom As String, MailTo As String, Optional Arquivos As String = "", Optional MailCC As String = "", Optional MailCCo As String = "", Optional Notification As Boolean = False) As Boolean
        ' Overwrites the stored settings with the Mailgun SMTP server on port 587 with SSL. Later
        ' EnviarEmail calls on the same instance keep using them, and the empty logo arguments
        ' reset Logotipo to the fixed default.
        ConfiguraEmail(ServidorMailgun, 587, "postmaster@erp-vendor.example", "YOUR_SMTP_PASSWORD", True, "", "")
        Return EnviarEmail(Subject, HtmlBody, MailFrom, MailTo, Arquivos, MailCC, MailCCo, Notification)
    End Function

    ''' <summary>
    ''' Sends by HTTP GET and parses the JSON reply. Returns its id when situacao equals ok in any
    ''' letter case; otherwise logs situacao and returns an empty string. There is no Try, so
    ''' network errors or a reply lacking id or situacao throw to the caller.
    ''' </summary>
    Public Function EnviarSMS(Numero As String, Mensagem As String) As String
        Dim fssRequest As System.Net.WebClient = New System.Net.WebClient()
        ' The number passes through RetiraPontos and then RetiraEspacos without being URL-encoded;
        ' only the message text is encoded.
        Dim fssJson As String = fssRequest.DownloadString(UrlSMS & "?key=YOUR_SMS_API_KEY&type=9&number=" & objFuncoes.RetiraEspacos(objFuncoes.RetiraPontos(Numero, False)) & "&msg=" & System.Net.WebUtility.UrlEncode(Mensagem))
        Dim fssObjeto As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(fssJson)
        Dim fssId As String = fssObjeto("id").ToString
        Dim fssSituacao As String = fssObjeto("situacao").ToString
        If LCase(fssSituacao) = "ok" Then
            Return fssId
        Else
            objFuncoes.GravarLog("logIntegracoes", "EnviarSMS", fssSituacao, True)
            Return ""
        End If
    End Function


End Class
