Imports Torronex
Imports Torronex.Integracoes.DocsFiscais
Imports Torronex.Integracoes.Fiscal
Imports Torronex.Integracoes.Impressoras
Imports Torronex.Models.Delivery

''' <summary>
''' Uses the Torronex library the way a program does: a receipt shown and printed by FormImpressao on
''' the CUPS queue "Recibo", the same lines through each printer vendor's DLL, an Invoicy token and,
''' given the address of the Dominio stand-in, a batch sent and queried.
''' Usage: TorronexExemplo.exe [http://127.0.0.1:PORT]
''' </summary>
Module Exemplo
    ''' <summary>
    ''' Windows Forms dialogs such as FormImpressao need a single-threaded apartment on the main
    ''' thread.
    ''' </summary>
    <STAThread>
    Sub Main(args As String())
        ' The two item amounts, 25,90 and 15,98, add up to the 41,88 printed as TOTAL here and in
        ' the vendor lines below.
        Dim linhas As New List(Of Impressao) From {
            New Impressao With {.Tipo = "TXT", .Texto1 = "MERCADO EXEMPLO", .Parametros = "TC,FB"},
            New Impressao With {.Tipo = "LIN"},
            New Impressao With {.Tipo = "TXT", .Texto1 = "1 Arroz Tipo 1 5kg", .Texto2 = "25,90"},
            New Impressao With {.Tipo = "TXT", .Texto1 = "2 Feijao Carioca 1kg", .Texto2 = "15,98"},
            New Impressao With {.Tipo = "ESP"},
            New Impressao With {.Tipo = "TXT", .Texto1 = "TOTAL", .Texto2 = "41,88", .Parametros = "FB"}}
        Using form As New FormImpressao With {.objImpressao = linhas, .Colunas = 40, .NumVias = 1, .NomeImpressora = "Recibo"}
            ' ShowDialog blocks until the form closes, and TamanhoTotal is read while still inside
            ' the Using, before the form is disposed.
            form.ShowDialog()
            Console.WriteLine("Cupom impresso na fila Recibo: " & form.TamanhoTotal & " de altura")
        End Using

        ' The Epson block opens its port, prints, cuts and then closes the port, and the Bematech,
        ' Daruma and Elgin blocks follow the same order.
        Dim epson As New EpsonNF
        epson.Epson_IniciaPorta("USB")
        epson.Epson_ImprimirTexto("MERCADO EXEMPLO", True)
        epson.Epson_ImprimirQRCode("https://exemplo.test/nfce")
        epson.Epson_CortarPapel(1)
        epson.Epson_FechaPorta()
        Dim bematech As New BematechNF
        bematech.Bematech_IniciaPorta("MP-4200", "USB")
        bematech.Bematech_ImprimirTexto("TOTAL 41,88")
        bematech.Bematech_ImprimeCodBarras("7891000000011")
        bematech.Bematech_AcionaGaveta()
        bematech.Bematech_FechaPorta()
        Dim daruma As New DarumaNF
        daruma.Daruma_IniciaPorta("COM1")
        daruma.Daruma_ImprimirTexto("TOTAL 41,88", True)
        daruma.Daruma_CortarPapel(1)
        daruma.Daruma_FechaPorta()
        Dim elgin As New ElginNF
        elgin.AbrirPorta("i9", "USB")
        elgin.Elgin_ImprimirTexto("TOTAL 41,88")
        elgin.Elgin_ImprimirQrCode("https://exemplo.test/nfce")
        elgin.Elgin_CortarPapel(0)
        elgin.Elgin_FecharPorta()
        ' When IMPRESSORA_ARQUIVO is unset, the If falls back to impressora.txt, which is resolved
        ' against the current directory.
        Console.WriteLine("Impressoras: ver " & IO.Path.GetFullPath(If(Environment.GetEnvironmentVariable("IMPRESSORA_ARQUIVO"), "impressora.txt")))

        Console.WriteLine("Invoicy: " & New Invoicy().GenerateToken("12345678000195", "parceiro", "segredo"))

        ' The Dominio part runs only when a base URL is given; a trailing slash in that URL would
        ' put a double slash before oauth/token and batches.
        If args.Length > 0 Then
            Dim dominio As New Dominio With {.UrlAutenticacao = args(0) & "/oauth/token", .UrlLotes = args(0) & "/batches"}
            dominio.Configurar("codigo-exemplo")
            Console.WriteLine("Dominio autenticado: " & dominio.Autenticar())
            Console.WriteLine("Dominio lote enviado: " & dominio.EnviarArquivo(New List(Of String) From {"<NFe><infNFe Id=""1""/></NFe>", "<NFe><infNFe Id=""2""/></NFe>"}))
            ' The batch id is parsed from objApi.Conteudo as it stands after the send on the line
            ' above.
            Dim id = Newtonsoft.Json.Linq.JObject.Parse(dominio.objApi.Conteudo)("id").ToString()
            ' Concatenation runs left to right, so Conteudo is read only after
            ' ConsultarArquivo(id) has run.
            Console.WriteLine("Dominio lote " & id & " consultado: " & dominio.ConsultarArquivo(id) & " " & dominio.objApi.Conteudo)
        End If
    End Sub
End Module
