Imports System.Diagnostics
Imports System.IO
Imports System.Windows.Forms
Imports Newtonsoft.Json.Linq
Imports Xunit

''' <summary>
''' RenbeRel against the stand-in platform (stubs/plataforma), two products a page so that
''' links.next is followed.
''' </summary>
Public Class PlataformaTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own server process, and
    ''' Dispose kills it.
    ''' </summary>
    Private ReadOnly Servidor As Process

    Public Sub New()
        Dim porta As Integer
        ' porta is read back after the call, so IniciarServidor sets it; the format gets the port
        ' as {0} and a folder as {1}. The server accepts one token and returns two items a page.
        Servidor = Ambiente.IniciarServidor("""{1}/stubs/plataforma/servidor.py"" --porta {0} --token tk-teste --tamanho-maximo 2", porta)
        Ambiente.UrlApi = $"http://127.0.0.1:{porta}/api"
        ' Removing the saved list makes each test start with no platform data until Baixar runs.
        File.Delete(Path.Combine(Ambiente.PastaPrograma, "ListaProdutos.json"))
        Ambiente.EscreverIni("torronex", "renberel_torronex", "3306", "1")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Servidor.Kill()
        Ambiente.UrlApi = "http://127.0.0.1:1/api"
    End Sub

    <Fact>
    Public Sub TitleGainsCompanyNameAndStore()
        Using form = ListaErpTests.AbrirAplicativo()
            ' Loja 1 comes from the ini written in the constructor.
            Assert.EndsWith(" / Mercado Exemplo / Loja 1", form.Text)
        End Using
    End Sub

    <Fact>
    Public Sub BaixarReadsAllPagesAndComparesWithTheErpRows()
        Using form = ListaErpTests.AbrirAplicativo()
            ' Six items at two a page take three requests, each following links.next.
            form.BtnBaixar.PerformClick()
            Dim salvos = JArray.Parse(File.ReadAllText(Path.Combine(Ambiente.PastaPrograma, "ListaProdutos.json")))
            Assert.Equal(6, salvos.Count)
            ' Index 5 is the last of the six, so its name shows the final page was read.
            Assert.Equal("KIT CHURRASCO", salvos(5)("name").ToString())
            ' The label holds only its prefix until a download appends a time.
            Assert.NotEqual("ÚLTIMO DOWNLOAD: ", form.DataDownload.Text)

            Dim arroz = ListaErpTests.Linha(form, "1001")
            ' 1001 matches the platform: price 25,90 in column 7, Ativo S, status A, drawn green.
            Assert.Equal({"25,90", "S", "A"}, {arroz.SubItems(7).Text, arroz.SubItems(9).Text, arroz.SubItems(10).Text})
            Assert.Equal(Color.Green, arroz.ForeColor)
            Dim refrigerante = ListaErpTests.Linha(form, "1003")
            ' The platform holds 10,50 for 1003 while the ERP price differs (it becomes 9,99 after
            ' Enviar), giving status D in blue.
            Assert.Equal({"10,50", "D"}, {refrigerante.SubItems(7).Text, refrigerante.SubItems(10).Text})
            Assert.Equal(Color.RoyalBlue, refrigerante.ForeColor)
            ' 1005 is paused on the platform, so Ativo shows N.
            Assert.Equal("N", ListaErpTests.Linha(form, "1005").SubItems(9).Text)
            Dim pao = ListaErpTests.Linha(form, "1004")
            Assert.Equal({"", "C"}, {pao.SubItems(9).Text, pao.SubItems(10).Text})
            ' 1004 has no platform item: no Ativo, status C, red.
            Assert.Equal(Color.Red, pao.ForeColor)
            Dim rodape = Function(nome As String) form.Rodape.Controls(nome).Text
            ' NACHOULOCAL counts the 2 platform items with no ERP row and NACHOUDELIVERY the 1 ERP
            ' row (1004) missing on the platform; TOTALITENS is the 5 ERP rows.
            Assert.Equal({"2", "1", "1", "4", "5"}, {rodape("NACHOULOCAL"), rodape("NACHOUDELIVERY"), rodape("DESATUALIZADOS"), rodape("ATUALIZADOS"), rodape("TOTALITENS")})

            ' The platform items with no ERP row.
            Using caixa As New CaixaDeMensagem()
                Dim codigos As String() = Nothing
                caixa.QuandoAbrir("FormNELocal", Sub(f)
                                                     Dim local = CType(f, RenbeRel.FormNELocal)
                                                     ' Each entry joins the code to the dialog's column 6
                                                     ' text, so 9001S is item 9001 with S there.
                                                     codigos = local.Lista.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(1).Text & i.SubItems(6).Text).ToArray()
                                                     Assert.Equal("2", local.Rodape.Controls("TOTAL").Text)
                                                     local.BtnCancelar.PerformClick()
                                                 End Sub)
                ListaErpTests.Clicar(form.MenuComandos, "Listar Não Encontrados")
                ' Sorted so that the dialog's row order does not matter.
                Assert.Equal({"9001S", "9002N"}, codigos.OrderBy(Function(c) c).ToArray())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub EnviarChecksTokenThenPostsPromotionPricesAndPausedFlags()
        ' An empty token must stop Enviar with a single message before anything is sent.
        Ambiente.EscreverIni("torronex", "renberel_torronex", "3306", "1", token:="")
        Using form = ListaErpTests.AbrirAplicativo(), caixa As New CaixaDeMensagem()
            form.BtnEnviar.PerformClick()
            Assert.Equal({"Token inválido."}, caixa.Textos)
        End Using

        Ambiente.EscreverIni("torronex", "renberel_torronex", "3306", "1")
        ' The queued results answer the confirmation with Yes and the success box with OK, in that
        ' order.
        Using form = ListaErpTests.AbrirAplicativo(), caixa As New CaixaDeMensagem(DialogResult.Yes, DialogResult.OK)
            form.BtnBaixar.PerformClick()
            ' The paused detergent is switched on before sending.
            form.Lista.SelectedItems.Clear()
            ListaErpTests.Linha(form, "1005").Selected = True
            ' The double click switches 1005's Ativo from N to S, so it goes out with paused
            ' false.
            ListaErpTests.Disparar(form.Lista, "DoubleClick", EventArgs.Empty)
            form.BtnEnviar.PerformClick()
            Assert.Equal("Confirma envio de dados para o LanvoLor?", caixa.Textos(0))
            Assert.StartsWith("Carga de dados efetuada com sucesso.", caixa.Textos(1))

            ' Rows found on the platform only, comma-separated into valid JSON.
            Dim carga = JObject.Parse(File.ReadAllText(Path.Combine(Ambiente.PastaPrograma, "Temp", "UltimaCarga.json")))
            Dim produtos = carga("data")("attributes")("products").ToDictionary(Function(p) p("id").ToString())
            Assert.Equal({"1001", "1002", "1003", "1005"}, produtos.Keys.OrderBy(Function(k) k).ToArray())
            ' 1002 is sent with 7,99 as price and 8,49 as price_original, flagged as a promotion;
            ' 1001 has one price, so its flag is false.
            Assert.Equal({7.99D, 8.49D}, {produtos("1002")("price").Value(Of Decimal)(), produtos("1002")("price_original").Value(Of Decimal)()})
            Assert.True(produtos("1002")("promotion").Value(Of Boolean)())
            Assert.False(produtos("1001")("promotion").Value(Of Boolean)())
            Assert.False(produtos("1005")("paused").Value(Of Boolean)())

            ' A fresh download shows the platform now holds the sent values: 1003 moves from
            ' 10,50/D to 9,99/A, and 1005 is active.
            form.BtnBaixar.PerformClick()
            Assert.Equal("7,99", ListaErpTests.Linha(form, "1002").SubItems(7).Text)
            Assert.Equal({"9,99", "A"}, {ListaErpTests.Linha(form, "1003").SubItems(7).Text, ListaErpTests.Linha(form, "1003").SubItems(10).Text})
            Assert.Equal("S", ListaErpTests.Linha(form, "1005").SubItems(9).Text)
        End Using

        ' With the ERP unreachable at start, sending still ends with the totals.
        Ambiente.EscreverIni("torronex", "renberel_torronex", "1", "1")
        ' Port 1 leaves the database unreachable. Here the caixa is created before the form, so
        ' message boxes raised while the form loads are caught too.
        Using caixa As New CaixaDeMensagem(), form = ListaErpTests.AbrirAplicativo()
            form.BtnEnviar.PerformClick()
            ' The footer is still refreshed after the send.
            Assert.Equal("0", form.Rodape.Controls("NACHOULOCAL").Text)
        End Using
    End Sub

    <Fact>
    Public Sub CadastrarPostsTheCheckedMissingRows()
        ' Three answers: OK for the empty-selection warning, Yes to confirm, OK for success.
        Using form = ListaErpTests.AbrirAplicativo(), caixa As New CaixaDeMensagem(DialogResult.OK, DialogResult.Yes, DialogResult.OK)
            form.BtnBaixar.PerformClick()
            caixa.QuandoAbrir("FormNEDelivery", Sub(f)
                                                    Dim cadastro = CType(f, RenbeRel.FormNEDelivery)
                                                    ' 1004 is the only ERP row missing from the
                                                    ' platform, so it is the first row offered.
                                                    Assert.Equal("1004", cadastro.Lista.Items(0).SubItems(1).Text)
                                                    ' The first click, with nothing checked, yields the
                                                    ' warning; the second, after checking, registers the
                                                    ' row.
                                                    cadastro.BtnCadastrar.PerformClick()
                                                    cadastro.Lista.Items(0).Checked = True
                                                    cadastro.BtnCadastrar.PerformClick()
                                                End Sub)
            ListaErpTests.Clicar(form.MenuComandos, "Cadastrar Produtos")
            Assert.Equal("Nenhum item foi encontrado/selecionado.", caixa.Textos(0))
            Assert.Equal("Confirma cadastramento de produtos no DeliveryVIP?", caixa.Textos(1))
            Assert.StartsWith("Cadastro efetuado com sucesso.", caixa.Textos(2))

            form.BtnBaixar.PerformClick()
            Dim pao = ListaErpTests.Linha(form, "1004")
            ' After a new download 1004 exists on the platform at 14,90 with status A.
            Assert.Equal({"14,90", "A"}, {pao.SubItems(7).Text, pao.SubItems(10).Text})
        End Using
    End Sub

    <Fact>
    Public Sub CadastrarSendsQuotesAndBackslashesInNames()
        RenbeRel.objParametros.InicializarParametros()
        ' The quotes in the name and the backslash in the category must both be escaped for the
        ' saved JSON to parse.
        Dim produtos = New List(Of Models.ProductDTO) From {New Models.ProductDTO With {.external_code = "2001", .name = "Copo ""Max"" 300ml", .category_name = "Utilidades\Copos", .price = 5D}}
        Using form As New RenbeRel.FormNEDelivery With {.listaprodutos = produtos}, caixa As New CaixaDeMensagem(DialogResult.Yes, DialogResult.OK)
            form.Show()
            form.Lista.Items(0).Checked = True
            form.BtnCadastrar.PerformClick()
            Assert.StartsWith("Cadastro efetuado com sucesso.", caixa.Textos(1))
            Dim cadastro = JObject.Parse(File.ReadAllText(Path.Combine(Ambiente.PastaPrograma, "Temp", "UltimoCadastro.json")))
            Dim produto = cadastro("data")("attributes")("products")(0)
            ' The name is compared with the text the grid shows, while the category must arrive
            ' unchanged, backslash included.
            Assert.Equal({form.Lista.Items(0).SubItems(3).Text, "Utilidades\Copos"}, {produto("name").ToString(), produto("category_name").ToString()})
        End Using
    End Sub

    <Fact>
    Public Sub CadastrarRefusesMoreThan100Rows()
        ' 101 products, one more than the limit.
        Dim produtos = Enumerable.Range(1, 101).Select(Function(n) New Models.ProductDTO With {.external_code = CStr(n), .name = "p", .category_name = "c"}).ToList()
        Using form As New RenbeRel.FormNEDelivery With {.listaprodutos = produtos}, caixa As New CaixaDeMensagem()
            form.Show()
            ' The plus key checks every row, as DialogKeypadChecksAllOrNoneWithColourAndTotals
            ' shows.
            ListaErpTests.Disparar(form.Lista, "KeyDown", New KeyEventArgs(Keys.Add))
            form.BtnCadastrar.PerformClick()
            ' Only the limit message appears; no confirmation is asked.
            Assert.Equal({"Selecione no máximo 100 itens."}, caixa.Textos)
        End Using
    End Sub
End Class
