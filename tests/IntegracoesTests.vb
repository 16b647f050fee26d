Imports System.Diagnostics
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Newtonsoft.Json.Linq
Imports Torronex.FrameworkVB
Imports Xunit

''' <summary>
''' The framework's REST client, mail, webhook, SMS and computer helpers against the stand-ins of
''' stubs/ (HTTP services, SMTP with STARTTLS on 587, pyftpdlib) started for each test.
''' </summary>
Public Class IntegracoesTests
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own temp folder. The server processes are given this folder, and
    ''' Registros reads their records from it.
    ''' </summary>
    Private ReadOnly Pasta As String = Path.Combine(Path.GetTempPath(), "int" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Both processes are started in the constructor and killed in Dispose, and xUnit builds a new
    ''' instance for each test.
    ''' </summary>
    Private ReadOnly Servicos, Smtp As Process
    Private ReadOnly Url As String
    ''' <summary>ConfigurarAws and EnviarMailGun fix port 587.</summary>
    Private PortaSmtp As Integer = 587

    Public Sub New()
        Directory.CreateDirectory(Pasta)
        Dim porta As Integer
        ' The porta variable is read right after this call to build Url, so IniciarServidor is
        ' expected to fill it. The secret contains +, & and =, which the OAuth part of the REST
        ' test relies on.
        Servicos = Ambiente.IniciarServidor("""{1}/stubs/servicos/servidor.py"" --porta {0} --pasta """ & Pasta & """ --segredo ""segredo+teste&1=""", porta)
        Url = $"http://127.0.0.1:{porta}"
        ' The SMTP server gets a certificate and a key, and it listens on PortaSmtp.
        Smtp = Ambiente.IniciarServidor("""{1}/stubs/smtp/servidor.py"" --pasta """ & Pasta & """ --certificado ""{1}/stubs/smtp/cert/servidor.pem"" --chave ""{1}/stubs/smtp/cert/chave.pem"" --porta {0}", PortaSmtp)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Servicos.Kill()
        Smtp.Kill()
        ' Waiting for the SMTP process to exit after Kill gives it time to release its port before
        ' the next test's constructor starts another one on the same port.
        Smtp.WaitForExit()
    End Sub

    ''' <summary>
    ''' Each line is parsed as one JSON object. A missing file gives an empty list instead of an
    ''' exception.
    ''' </summary>
    Private Function Registros(arquivo As String) As List(Of JObject)
        Dim caminho = Path.Combine(Pasta, arquivo)
        Return If(File.Exists(caminho), File.ReadAllLines(caminho).Select(Function(l) JObject.Parse(l)).ToList(), New List(Of JObject))
    End Function

    ''' <summary>
    ''' Each named file is created in Pasta with known content, and their full paths are returned
    ''' joined by commas, the form the mail methods take for attachments.
    ''' </summary>
    Private Function Anexos(ParamArray nomes() As String) As String
        For Each nome In nomes
            File.WriteAllText(Path.Combine(Pasta, nome), "conteúdo de " & nome)
        Next
        Return String.Join(",", nomes.Select(Function(n) Path.Combine(Pasta, n)))
    End Function

    <Fact>
    Public Sub RestClientMethodsHeadersQueryBodyFormFilesOAuthAndTokens()
        Dim api As New clsApi
        ' The echo below shows that the second argument is sent unchanged as the Authorization
        ' header.
        api.Configure(Url & "/api", "Token abc", False)
        ' A fixed header stays for later calls, while an AddHeader one is sent only once; the PUT
        ' below checks both.
        api.AddHeaderFixed("X-Fixo", "1")
        api.AddHeader("X-Uma-Vez", "2")
        ' The fourth argument, "query", puts the parameter in the query string.
        api.AddParameter("pagina", "3", "json", "query")
        ' /eco answers with the request it received: method, lower-cased header names, query,
        ' body, form fields and files.
        Assert.True(api.Execute("GET", "/eco"))
        Dim eco = JObject.Parse(api.Conteudo)
        Assert.Equal({"GET", "Token abc", "1", "2", "3"}, {eco("method").ToString(), eco("headers")("authorization").ToString(), eco("headers")("x-fixo").ToString(), eco("headers")("x-uma-vez").ToString(), eco("query")("pagina").ToString()})

        ' A body given without a type is sent as application/json.
        Assert.True(api.Execute("PUT", "/eco", "{""a"":1}"))
        eco = JObject.Parse(api.Conteudo)
        Assert.Equal({"PUT", "{""a"":1}", "application/json"}, {eco("method").ToString(), eco("body").ToString(), eco("headers")("content-type").ToString()})
        Assert.Null(eco("headers")("x-uma-vez"))
        Assert.Equal("1", eco("headers")("x-fixo").ToString())

        ' The type "form" sends the body as URL-encoded form fields.
        Assert.True(api.Execute("POST", "/eco", "nome=Ana", "form"))
        Assert.Equal("Ana", JObject.Parse(api.Conteudo)("form")("nome").ToString())

        File.WriteAllText(Path.Combine(Pasta, "nota.xml"), "<nota/>")
        ' AddFile accepts a path, sent with its file name and contents, or, as on the next line,
        ' literal text sent as the part's content.
        api.AddFile("arquivo", Pasta & "\nota.xml", "xml")
        api.AddFile("texto", "conteúdo em memória", "json")
        api.AddParameter("campo", "valor", "form-data")
        ' A full URL as the resource is used as is rather than appended to the configured base.
        Assert.True(api.Execute("PATCH", Url & "/api/eco", "", "form-data"))
        eco = JObject.Parse(api.Conteudo)
        Assert.Equal("valor", eco("form")("campo").ToString())
        ' The uploaded parts are keyed by their form field name.
        Dim arquivos = eco("files").ToDictionary(Function(f) f("name").ToString())
        Assert.Equal({"nota.xml", "<nota/>"}, {arquivos("arquivo")("filename").ToString(), arquivos("arquivo")("content").ToString()})
        Assert.Equal("conteúdo em memória", arquivos("texto")("content").ToString())

        ' Basic credentials, and a certificate file attached to the client.
        api.ConfigureAuthBasic("usuario", "senha")
        Assert.True(api.Execute("DELETE", "/eco"))
        ' The Basic credentials have replaced the earlier Token authorization.
        Assert.Equal("Basic dXN1YXJpbzpzZW5oYQ==", JObject.Parse(api.Conteudo)("headers")("authorization").ToString())
        Dim pfx = Path.Combine(Pasta, "cliente.pfx")
        ' openssl packs the SMTP server's certificate and key into a PKCS#12 file protected by
        ' 'senha'. WaitForExit ensures the file exists before ConfigureCertificado loads it.
        Process.Start(New ProcessStartInfo("openssl", $"pkcs12 -export -in ""{Ambiente.Raiz}/stubs/smtp/cert/servidor.pem"" -inkey ""{Ambiente.Raiz}/stubs/smtp/cert/chave.pem"" -out ""{pfx}"" -passout pass:senha -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1") With {.UseShellExecute = False}).WaitForExit()
        api.ConfigureCertificado(pfx, "senha")
        ' This only checks that a request still succeeds with the certificate attached.
        Assert.True(api.Execute("GET", "/eco"))

        ' OAuth2 client credentials: the bearer token opens the protected route.
        Assert.False(api.ConfigureOAuth2("/oauth/token", "cliente-teste", "errado").Result)
        Assert.False(api.Execute("GET", "/protegido"))
        Assert.Equal(401, api.StatusCode)
        ' The correct secret contains +, & and =, and it is accepted, so ConfigureOAuth2 encodes
        ' it when sending.
        Assert.True(api.ConfigureOAuth2("/oauth/token", "cliente-teste", "segredo+teste&1=").Result)
        Assert.True(api.Execute("GET", "/protegido"))
        ' The task's result goes through CBool, and Conteudo holds the reply just as it does after
        ' Execute.
        Assert.True(CBool(api.ExecuteAsync("POST", "/protegido").Result))
        Assert.Equal("POST", JObject.Parse(api.Conteudo)("method").ToString())

        ' Tokens in a reply are captured, and a bearer authorization follows the new one.
        Dim anterior = api.Access_Token
        ' This is the same token request made by hand, so the secret is percent-encoded here: + as
        ' %2B, & as %26 and = as %3D.
        Assert.True(api.Execute("POST", "/oauth/token", "grant_type=client_credentials&client_id=cliente-teste&client_secret=segredo%2Bteste%261%3D", "form"))
        ' The reply's access token replaces the stored one, and the refresh token and expiry are
        ' read from the same reply.
        Assert.NotEqual(anterior, api.Access_Token)
        Assert.Equal(32, api.Refresh_Token.Length)
        Assert.Equal(3600, api.ExpiresIn)
        Assert.True(api.Execute("GET", "/protegido"))
    End Sub

    <Fact>
    Public Sub EmailEveryWayReachesItsStandIn()
        ' caixa.Textos is checked at the end, where an empty list means no message text was
        ' recorded during the sends.
        Using caixa As New CaixaDeMensagem(), email As New clsEmail
            ' The first SMTP record has tls set to true, matching the True passed here.
            email.Configurar("127.0.0.1", 587, "usuario", "senha", True)
            ' Recipients are separated by semicolons and attachments by commas. The to, cc and bcc
            ' addresses all appear as RCPT entries in that order.
            Assert.True(email.EnviarEmail_Smtp("loja@exemplo.test", "Loja", "Pedido", email.MontarHtmlEmail("<p>Olá</p>"), "a@exemplo.test;b@exemplo.test", Anexos("um.txt", "dois.txt"), "c@exemplo.test", "d@exemplo.test"))
            email.ConfigurarAws("Torronex")
            email.ServidorAws = "127.0.0.1"
            ' ConfigurarAws is called again after ServidorAws points at the local server, and the
            ' send below then reaches that server.
            email.ConfigurarAws("Torronex")
            Assert.True(email.EnviarEmail_Smtp("loja@exemplo.test", "", "Aws", "<b>x</b>", "e@exemplo.test"))
            email.UrlMailgun = Url & "/v3"
            ' A relative name is found under "files".
            Directory.CreateDirectory("files")
            File.WriteAllText(Path.Combine("files", "relativo.txt"), "relativo")
            ' The attachment list mixes a full path and a bare name, and both arrive as files.
            Assert.True(email.EnviarEmail_Gun("loja@exemplo.test", "Gun", "<p>api</p>", "f@exemplo.test", Anexos("tres.txt") & ",relativo.txt", "g@exemplo.test"))
            Assert.Empty(caixa.Textos)
        End Using
        Dim smtp = Registros("smtp.jsonl")
        Assert.Equal({"a@exemplo.test", "b@exemplo.test", "c@exemplo.test", "d@exemplo.test"}, smtp(0)("rcpt").Select(Function(r) r.ToString()).ToArray())
        Assert.Equal({"um.txt", "dois.txt"}, smtp(0)("attachments").Select(Function(a) a("filename").ToString()).ToArray())
        Assert.True(smtp(0)("tls").Value(Of Boolean)())
        Assert.Contains("<p>Olá</p>", smtp(0)("html").ToString())
        ' The second SMTP record is the ConfigurarAws send, and it logs in with the user name that
        ' ConfigurarAws sets.
        Assert.Equal({"Aws", "YOUR_SMTP_USERNAME"}, {smtp(1)("subject").ToString(), smtp(1)("user").ToString()})
        Dim gun = Registros("mail.jsonl").Single()
        ' The domain in the API record differs from the from address's domain.
        Assert.Equal({"torronex.example", "f@exemplo.test", "g@exemplo.test", "tres.txt", "relativo.txt"}, {gun("domain").ToString(), gun("to").ToString(), gun("cc").ToString(), gun("attachments")(0)("filename").ToString(), gun("attachments")(1)("filename").ToString()})

        Dim integra As New clsIntegracoes With {.ServidorMailgun = "127.0.0.1", .UrlMailgun = Url & "/v3"}
        integra.ConfiguraEmail("127.0.0.1", 587, "u", "s", True)
        Using caixa As New CaixaDeMensagem()
            ' The from argument packs the address and the display name, separated by a semicolon.
            Assert.True(integra.EnviarEmail("Integra", integra.MontarHtmlEmail("corpo"), "loja@exemplo.test;Loja", "h@exemplo.test", Anexos("quatro.txt"), "i@exemplo.test"))
            Assert.True(integra.EnviarMailGun("Mailgun smtp", "<p/>", "loja@exemplo.test", "j@exemplo.test"))
        End Using
        ' The API variant returns the HTTP status code instead of a Boolean.
        Assert.Equal(200, integra.EnviarMailGunApi("Mailgun api", "<p/>", "loja@exemplo.test", "k@exemplo.test", Anexos("cinco.txt", "seis.txt")))
        smtp = Registros("smtp.jsonl")
        Assert.Equal({"h@exemplo.test", "i@exemplo.test"}, smtp(2)("rcpt").Select(Function(r) r.ToString()).ToArray())
        ' Record 3 comes from EnviarMailGun, which logs in over SMTP as this user.
        Assert.Equal("postmaster@erp-vendor.example", smtp(3)("user").ToString())
        ' Both files given to EnviarMailGunApi arrive as separate attachments.
        Assert.Equal(2, Registros("mail.jsonl")(1)("attachments").Count())
    End Sub

    <Fact>
    Public Sub LogMailsAttachTheLogsAndDeleteThemAfterSending()
        Dim logs = Path.Combine(Pasta, "logs")
        Directory.CreateDirectory(logs)
        File.WriteAllText(Path.Combine(logs, "logErros.txt"), "erro")
        File.WriteAllText(Path.Combine(logs, "logApi.txt"), "api")
        Using caixa As New CaixaDeMensagem(), email As New clsEmail
            email.Configurar("127.0.0.1", 587, "u", "s", True)
            Assert.True(email.EnviarEmail_Logs(logs, "Loja", "loja@exemplo.test", "RenbeRel"))
        End Using
        Assert.Empty(Directory.GetFiles(logs, "log*.txt"))
        ' The logs arrive as a single Logs.zip attachment.
        Assert.Equal("Logs.zip", Registros("smtp.jsonl").Single()("attachments").Single()("filename").ToString())

        File.WriteAllText(Path.Combine(logs, "logSistema.txt"), "sistema")
        Dim integra As New clsIntegracoes With {.UrlMailgun = Url & "/v3"}
        Assert.True(integra.EnviarEmailLogs(logs, "Loja", "loja@exemplo.test", "RenbeRel"))
        Assert.Empty(Directory.GetFiles(logs, "log*.txt"))
        Assert.Equal("Logs.zip", Registros("mail.jsonl").Single()("attachments").Single()("filename").ToString())

        ' A send that the mail API refuses keeps the logs.
        File.WriteAllText(Path.Combine(logs, "logSistema.txt"), "sistema")
        ' The services server does not answer successfully on this path, so the API send fails.
        integra.UrlMailgun = Url & "/nada"
        Assert.False(integra.EnviarEmailLogs(logs, "Loja", "loja@exemplo.test", "RenbeRel"))
        ' After the refused send, the log file is still in the folder.
        Assert.Single(Directory.GetFiles(logs, "log*.txt"))
    End Sub

    <Fact>
    Public Sub SlackMessageAndSms()
        ' The webhook path after /services/ is recorded as the hook.
        Dim integra As New clsIntegracoes With {.UrlSlack = Url & "/services/T0/B0/X", .UrlSMS = Url & "/send"}
        integra.EnviarMsgSlack("#vendas", "RenbeRel", "Carga enviada")
        Dim slack = Registros("webhook.jsonl").Single()
        Assert.Equal({"#vendas", "RenbeRel", "Carga enviada", "T0/B0/X"}, {slack("channel").ToString(), slack("username").ToString(), slack("text").ToString(), slack("hook").ToString()})

        ' The number reaches the server as digits only, and the message arrives with its & intact.
        Assert.Equal("1", integra.EnviarSMS("(11) 9.9999 8888", "Pedido & pronto"))
        Dim sms = Registros("sms.jsonl").Single()
        Assert.Equal({"11999998888", "Pedido & pronto"}, {sms("number").ToString(), sms("msg").ToString()})
        Using caixa As New CaixaDeMensagem()
            ' An empty number gives an empty result and shows exactly one message containing ERRO.
            Assert.Equal("", integra.EnviarSMS("", "x"))
            Assert.Contains("ERRO", caixa.Textos.Single())
        End Using
    End Sub

    <Fact>
    Public Sub ComputerHelpers()
        Dim computador As New clsComputer
        ' The test process itself is running, so at least one match exists.
        Assert.True(computador.AppRunCount(Process.GetCurrentProcess().ProcessName) >= 1)
        Assert.Equal(Environment.MachineName, computador.GetComputerName())
        Assert.Matches("^\d+\.\d+\.\d+\.\d+$", computador.GetIPv4Address())
        ' An unknown folder name gives an empty string.
        Assert.Equal("", computador.GetSpecialFolder("outro"))
        ' A trailing backslash is added.
        Assert.Equal("C:\a\", computador.PathExt("C:\a"))
        Assert.True(computador.WinUserAdmin())

        computador.UrlInternet = Url & "/"
        ' The check uses UrlInternet. Port 1 on the local machine refuses the connection, which
        ' gives False.
        Assert.True(computador.VerificaConexaoInternet())
        computador.UrlInternet = "http://127.0.0.1:1/"
        Assert.False(computador.VerificaConexaoInternet())

        ' ODBC: the driver is read from the registry, the DSN is created through ODBCCP32's stand-in.
        Registry.LocalMachine.CreateSubKey("Software\ODBC\ODBCINST.INI\MySQL ODBC 8.0 Unicode Driver").SetValue("Driver", "libmyodbc8w.so")
        Assert.True(computador.CheckMySQLDriver("MySQL ODBC 8.0 Unicode Driver"))
        Assert.False(computador.CheckMySQLDriver("Nenhum Driver"))
        ' A random name ensures that the DSN does not exist before CriarDSN.
        Dim dsn = "Teste" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Assert.False(computador.CheckDSN(dsn))
        Assert.True(computador.CriarDSN(dsn, "MySQL ODBC 8.0 Unicode Driver", "127.0.0.1", 3306, "renberel_framework", "renberel", "renberel"))
        Assert.True(computador.CheckDSN(dsn))
        Dim chave = Registry.CurrentUser.OpenSubKey("Software\ODBC\ODBC.INI\" & dsn)
        ' The DSN's values are stored as strings, including the port.
        Assert.Equal({"MySQL ODBC 8.0 Unicode Driver", "renberel_framework", "3306"}, {CStr(chave.GetValue("Driver")), CStr(chave.GetValue("DATABASE")), CStr(chave.GetValue("PORT"))})

        ' Printers: the CUPS queue is listed and can be made the default.
        Dim combo As New ComboBox
        ' Call lets a member of a newly created object be invoked as a statement, and a printer
        ' named Recibo must already exist for the next check.
        Call New clsControles().ComboBox.CarregarPrinters(combo)
        Assert.Contains("Recibo", combo.Items.Cast(Of String)())
        Dim funcoes As New clsFuncoes
        Assert.True(funcoes.SetarImpressoraPadrao("Recibo"))
        ' An unknown printer name gives False.
        Assert.False(funcoes.SetarImpressoraPadrao("NaoExiste"))
    End Sub

    <Fact>
    Public Sub FtpTestAndUpload()
        Dim raiz = Path.Combine(Pasta, "ftp")
        Directory.CreateDirectory(raiz)
        Dim porta As Integer
        ' The FTP server serves raiz with user loja and password senha, and -w allows writing.
        Dim ftp = Ambiente.IniciarServidor("-m pyftpdlib -i 127.0.0.1 -p {0} -u loja -P senha -w -d """ & raiz & """", porta)
        Try
            Dim computador As New clsComputer
            Using caixa As New CaixaDeMensagem()
                Assert.True(computador.TestarFTP($"ftp://127.0.0.1:{porta}/", "loja", "senha"))
                Assert.False(computador.TestarFTP($"ftp://127.0.0.1:{porta}/", "loja", "errada"))
                ' The success is also reported as a message, and it is the first text recorded.
                Assert.Equal("Sucesso ao conectar no FTP.", caixa.Textos(0))
            End Using
            File.WriteAllText(Path.Combine(Pasta, "backup.zip"), "zip")
            ' The local path and the remote name are both given without extension, and .zip is
            ' added to each, as backup.zip is sent and enviado.zip appears.
            Assert.True(computador.UploadFTP($"ftp://127.0.0.1:{porta}/", "loja", "senha", Path.Combine(Pasta, "backup"), "enviado"))
            Assert.Equal("zip", File.ReadAllText(Path.Combine(raiz, "enviado.zip")))
        Finally
            ' Killing the FTP server in Finally stops it even when an assertion fails.
            ftp.Kill()
        End Try
    End Sub
End Class
