Imports System.Diagnostics
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Windows.Forms
Imports Newtonsoft.Json.Linq
Imports Torronex
Imports Torronex.Integracoes.DocsFiscais
Imports Torronex.Integracoes.Fiscal
Imports Torronex.Integracoes.Impressoras
Imports Torronex.Models.Delivery
Imports Xunit

''' <summary>
''' The Torronex library: receipts on the CUPS queue "Recibo", the printer vendors' DLL stand-ins,
''' Dominio against its stand-in and Invoicy's token.
''' </summary>
Public Class TorronexTests
    ''' <summary>
    ''' A five-line receipt that mixes the types FormImpressao lays out: text lines with one or two
    ''' texts and optional parameters, a LIN separator and an ESP blank line.
    ''' </summary>
    Private Shared Function Cupom() As List(Of Impressao)
        Return New List(Of Impressao) From {
            New Impressao With {.Tipo = "TXT", .Texto1 = "MERCADO EXEMPLO", .Parametros = "TC,FB"},
            New Impressao With {.Tipo = "LIN"},
            New Impressao With {.Tipo = "TXT", .Texto1 = "Arroz", .Texto2 = "25,90"},
            New Impressao With {.Tipo = "ESP"},
            New Impressao With {.Tipo = "TXT", .Texto1 = "TOTAL", .Texto2 = "25,90", .Parametros = "FB"}}
    End Function

    Private Shared Function TrabalhosRecibo() As Integer
        ' -W all lists completed jobs as well as pending ones, one per output line;
        ' RemoveEmptyEntries drops the trailing newline, so empty output counts 0.
        Dim lpstat = Process.Start(New ProcessStartInfo("lpstat", "-W all -o Recibo") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim saida = lpstat.StandardOutput.ReadToEnd()
        lpstat.WaitForExit()
        Return saida.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Length
    End Function

    <Fact>
    Public Sub ReceiptPreviewLaysOutLinesByType()
        Using form As New FormImpressao With {.objImpressao = Cupom(), .Colunas = 40, .LinhasFeed = 2}
            form.Show()
            ' TamanhoTotal may not be set right after Show, so this polls up to 50 times, 50 ms
            ' apart (about 2.5 s).
            For i = 1 To 50
                Application.DoEvents()
                If form.TamanhoTotal > 0 Then Exit For
                Threading.Thread.Sleep(50)
            Next
            ' Text and separator lines take 15, blank ones 10, and each feed line 10, from 10.
            Assert.Equal(10 + 15 + 15 + 15 + 10 + 15 + 2 * 10, form.TamanhoTotal)
            ' The page holds all of it.
            Dim documento = CType(GetType(FormImpressao).GetField("PrintDocument1", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form), Drawing.Printing.PrintDocument)
            Assert.True(documento.DefaultPageSettings.PaperSize.Height >= form.TamanhoTotal)
            Assert.True(form.Visible)
        End Using
    End Sub

    ''' <summary>
    ''' Prints the receipt on the named queue with the given copy count and returns how often
    ''' EndPrint fired. ShowDialog returns only because the form closes itself after printing.
    ''' </summary>
    Private Shared Function Imprimir(vias As Integer) As Integer
        Dim passagens = 0
        Using form As New FormImpressao With {.objImpressao = Cupom(), .Colunas = 40, .NumVias = vias, .NomeImpressora = "Recibo"}
            Dim documento = CType(GetType(FormImpressao).GetField("PrintDocument1", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form), Drawing.Printing.PrintDocument)
            ' EndPrint fires once for each pass over the document.
            AddHandler documento.EndPrint, Sub(s, e) passagens += 1
            Try
                form.ShowDialog()
            Catch ex As ObjectDisposedException
                ' After another test's Application.Exit, Mono disposes a dialog that closes itself while it is shown.
            End Try
            Assert.True(form.IsDisposed OrElse Not form.Visible)
        End Using
        Return passagens
    End Function

    <Fact>
    Public Sub NamedPrinterPrintsAtOnceEachCopyAndCloses()
        ' Jobs already queued are counted first, so only new ones satisfy the check.
        Dim antes = TrabalhosRecibo()
        Dim uma = Imprimir(1)
        ' The job may appear in the queue late; this waits up to 100 × 100 ms = 10 s.
        For i = 1 To 100
            If TrabalhosRecibo() > antes Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.True(TrabalhosRecibo() > antes)
        ' Two copies print the document once more.
        Assert.Equal(uma + 1, Imprimir(2))
    End Sub

    <Fact>
    Public Sub VendorPrintersReceiveTextBarcodeQrCodeCutAndDrawer()
        ' A GUID makes the log file unique per run; the printer classes write their calls there
        ' while IMPRESSORA_ARQUIVO points at it.
        Dim arquivo = Path.Combine(Path.GetTempPath(), "impressora" & Guid.NewGuid().ToString("N") & ".txt")
        Environment.SetEnvironmentVariable("IMPRESSORA_ARQUIVO", arquivo)
        Try
            Dim epson As New EpsonNF
            ' Start-up calls return 1 on success here, but the fourth class's AbrirPorta returns
            ' 0.
            Assert.Equal(1, epson.Epson_IniciaPorta("USB"))
            Assert.Equal(1, epson.Epson_ImprimirTexto("Feijão", True))
            epson.Epson_ImprimeCodBarras("7891000000011")
            epson.Epson_CortarPapel(1)
            Dim bematech As New BematechNF
            Assert.Equal(1, bematech.Bematech_IniciaPorta("MP-4000 TH", "USB"))
            bematech.Bematech_ImprimirQRCode("https://exemplo.test")
            Assert.Equal(1, bematech.Bematech_AcionaGaveta())
            Dim daruma As New DarumaNF
            Assert.Equal(1, daruma.Daruma_IniciaPorta("COM1"))
            daruma.Daruma_ImprimirTexto("AB", True)
            daruma.Daruma_AcionaGaveta()
            Assert.Equal(1, daruma.Daruma_ImprimeCodBarrasFiscal("7891000000028"))
            Dim elgin As New ElginNF
            Assert.Equal(0, elgin.AbrirPorta("Elgin i9", "USB"))
            elgin.Elgin_ImprimirTexto("Total", True)
            elgin.Elgin_CortarPapel(1)
            Dim linhas = File.ReadAllLines(arquivo)
            ' The True bold argument arrives as enfatizado=-1, VB's integer value of True, and the
            ' accented word survives.
            Assert.Contains("InterfaceEpsonNF: FormataTX letra=0 italico=0 sublinhado=0 expandido=0 enfatizado=-1 Feijão", linhas)
            Assert.Contains(linhas, Function(l) l.StartsWith("InterfaceEpsonNF: ") AndAlso l.Contains("7891000000011"))
            Assert.Contains("InterfaceEpsonNF: AcionaGuilhotina 1", linhas)
            Assert.Contains("MP2032: ConfiguraModeloImpressora 5", linhas)
            Assert.Contains(linhas, Function(l) l.StartsWith("MP2032: ImprimeCodigoQRCODE") AndAlso l.EndsWith("https://exemplo.test"))
            ' The drawer call reaches the log as a raw ComandoTX string made of control
            ' characters.
            Assert.Contains("MP2032: ComandoTX 3 " & Chr(27) & "v" & Chr(140), linhas)
            ' For this class the same bold flag becomes <b> tags around the text.
            Assert.Contains("DarumaFrameWork: iImprimirTexto_DUAL 9 <b>AB</b>", linhas)
            Assert.Contains("DarumaFrameWork: iImprimirCodigoBarras_ECF CODE39 2 50 1 7891000000028 H ", linhas)
            ' Either drawer entry point is accepted.
            Assert.Contains(linhas, Function(l) l.StartsWith("DarumaFrameWork: iAcionarGaveta_DUAL") OrElse l.StartsWith("DarumaFrameWork: eAbrirGaveta"))
            Assert.Contains("HprtPrinter: PrtPrinterCreator i9", linhas)
            ' Code page 1252 is chosen, which covers accented Latin text.
            Assert.Contains("HprtPrinter: PrtSetCharacterSet 1252", linhas)
            Assert.Contains(linhas, Function(l) l.StartsWith("HprtPrinter: PrtPrintText alinhamento=0 atributo=3 tamanho=0 Total"))
            Assert.Contains("HprtPrinter: PrtCutPaper 1 255", linhas)
        Finally
            Environment.SetEnvironmentVariable("IMPRESSORA_ARQUIVO", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub DominioAuthenticatesSendsAndQueriesABatch()
        Dim porta As Integer
        Dim servidor = Ambiente.IniciarServidor("""{1}/stubs/dominio/servidor.py"" --porta {0}", porta)
        Try
            Dim dominio As New Dominio With {.UrlAutenticacao = $"http://127.0.0.1:{porta}/oauth/token", .UrlLotes = $"http://127.0.0.1:{porta}/batches"}
            ' Configurar sets the authorization code that Autenticar() with no argument exchanges.
            dominio.Configurar("codigo-1")
            Assert.True(dominio.Autenticar())
            ' The refresh token returned by the first exchange.
            Dim renovacao = dominio.objApi.Refresh_Token
            Assert.True(dominio.Autenticar(renovacao))
            Using caixa As New CaixaDeMensagem()
                ' A refresh token works once, and so does an authorization code.
                Assert.False(dominio.Autenticar(renovacao))
                Assert.False(dominio.Autenticar())
                ' Each failed call shows exactly one message.
                Assert.Equal(2, caixa.Textos.Count)
            End Using
            ' The refresh token now held in objApi has not been used, so renewal succeeds again.
            Assert.True(dominio.Autenticar(dominio.objApi.Refresh_Token))
            Assert.True(dominio.EnviarArquivo(New List(Of String) From {"<NFe>1</NFe>", "<NFe>2</NFe>"}))
            ' EnviarArquivo leaves the response in objApi.Conteudo; its id names the batch for
            ' ConsultarArquivo.
            Dim id = JObject.Parse(dominio.objApi.Conteudo)("id").ToString()
            Assert.True(dominio.ConsultarArquivo(id))
            Dim lote = JObject.Parse(dominio.objApi.Conteudo)
            ' The files come back in the order they were sent.
            Assert.Equal({"<NFe>1</NFe>", "<NFe>2</NFe>"}, lote("files").Select(Function(f) f("content").ToString()).ToArray())
            Assert.True(lote("query")("boxe/File").Value(Of Boolean)())
        Finally
            servidor.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub InvoicyTokenIsHs256WithItsClaims()
        ' The arguments become sub, partnerKey and the HMAC key, in that order, as the checks
        ' below show.
        Dim token = New Invoicy().GenerateToken("12345678000195", "parceiro", "segredo")
        Dim partes = token.Split("."c)
        ' Turns base64url into base64: swaps - and _ back and pads with = to a multiple of 4, e.g.
        ' a 10-character part becomes ((10 + 3) \ 4) * 4 = 12.
        Dim decodificar = Function(p As String) Encoding.UTF8.GetString(Convert.FromBase64String(p.Replace("-"c, "+"c).Replace("_"c, "/"c).PadRight(((p.Length + 3) \ 4) * 4, "="c)))
        Assert.Equal("HS256", JObject.Parse(decodificar(partes(0)))("alg").ToString())
        Dim claims = JObject.Parse(decodificar(partes(1)))
        Assert.Equal({"parceiro", "12345678000195"}, {claims("partnerKey").ToString(), claims("sub").ToString()})
        ' The lifetime must be 120 seconds, compared to 3 decimal places.
        Assert.Equal(120.0, claims("exp").Value(Of Double)() - claims("iat").Value(Of Double)(), 3)
        Using hmac As New HMACSHA256(Encoding.UTF8.GetBytes("segredo"))
            ' Recomputes the signature over header.payload with the secret, then converts it to
            ' base64url without padding, to compare with the third part.
            Dim assinatura = Convert.ToBase64String(hmac.ComputeHash(Encoding.UTF8.GetBytes(partes(0) & "." & partes(1)))).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
            Assert.Equal(assinatura, partes(2))
        End Using
    End Sub
End Class
