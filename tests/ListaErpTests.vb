Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

Public Class ListaErpTests
    Public Shared Function AbrirAplicativo() As RenbeRel.FormAplicativo
        RenbeRel.objParametros.InicializarParametros()
        Dim form As New RenbeRel.FormAplicativo()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' Finds the row whose second column (index 1) holds the code. It returns Nothing when no row
    ''' has it and throws when two rows share it, because SingleOrDefault is used.
    ''' </summary>
    Public Shared Function Linha(form As RenbeRel.FormAplicativo, codigo As String) As ListViewItem
        Return form.Lista.Items.Cast(Of ListViewItem)().SingleOrDefault(Function(i) i.SubItems(1).Text = codigo)
    End Function

    ''' <summary>Clicks the menu's item with that text, as a user does.</summary>
    Public Shared Sub Clicar(menu As ToolStripMenuItem, texto As String)
        ' Single throws when no entry, or more than one, carries the text, so a renamed menu entry
        ' fails here instead of doing nothing.
        menu.DropDownItems.Cast(Of ToolStripItem)().Single(Function(i) i.Text = texto).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Raises a protected On&lt;Event&gt; handler by reflection, picking the overload whose one
    ''' parameter has the runtime type of args, e.g. KeyEventArgs selects OnKeyDown(KeyEventArgs).
    ''' When no such overload exists, GetMethod returns Nothing and Invoke fails.
    ''' </summary>
    Public Shared Sub Disparar(controle As Control, evento As String, args As EventArgs)
        controle.GetType().GetMethod("On" & evento, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {args.GetType()}, Nothing).Invoke(controle, {args})
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Each row sets a different database, port and schema but expects the same sample catalogue;
    ''' only the EAN and category of the chosen code vary.
    ''' </summary>
    <Theory>
    <InlineData("torronex", "renberel_torronex", "3306", "", "1004", "", "Padaria")>
    <InlineData("parse", "renberel_parse", "3306", "", "1004", "", "Padaria")>
    <InlineData("sysmo", "renberel_sysmo", "5432", "sysmo", "1002", "", "Mercearia")>
    <InlineData("superus", "superus", "5432", "renberel_superus", "1002", "", "MERCEARIA")>
    Public Sub RefreshListsTheChosenStoreFromEachErp(aplicativo As String, banco As String, porta As String, schema As String, codigo As String, ean As String, categoria As String)
        ' A platform list that holds 1001 only: every other row is not found there.
        File.WriteAllText(Path.Combine(Ambiente.PastaPrograma, "ListaProdutos.json"), "[{""external_code"":""1001"",""price"":25.90,""paused"":false}]")
        ' Store "1" is written before the form opens, since AbrirAplicativo reloads the parameters
        ' and the form lists that store's rows on start.
        Ambiente.EscreverIni(aplicativo, banco, porta, "1", schema)
        Using form = AbrirAplicativo(), caixa As New CaixaDeMensagem()
            ' The torronex sample's Bazar group is not sent to the web: 5 of its 6 products.
            Assert.Equal(5, form.Lista.Items.Count)
            ' 1002 shows two prices: 8,49 in column 5 and 7,99 in column 6, written with a comma
            ' as decimal separator.
            Dim feijao = Linha(form, "1002")
            Assert.Equal("8,49", feijao.SubItems(5).Text)
            Assert.Equal("7,99", feijao.SubItems(6).Text)
            Assert.Equal(ean, Linha(form, codigo).SubItems(2).Text)
            Assert.Equal(categoria, Linha(form, codigo).SubItems(4).Text)
            ' 1004 is not in the one-item platform list, so its Ativo column (9) stays empty and
            ' column 10 reads C.
            Assert.Equal({"", "C"}, {Linha(form, "1004").SubItems(9).Text, Linha(form, "1004").SubItems(10).Text})
            ' Four of the five shown rows are missing from a platform list that holds only 1001.
            Assert.Equal("4", form.Rodape.Controls("NACHOUDELIVERY").Text)
            Dim oferecidos As String() = Nothing
            ' The handler runs when the registration dialog opens; it records the offered codes
            ' and cancels, which lets Clicar return.
            caixa.QuandoAbrir("FormNEDelivery", Sub(f)
                                                    Dim cadastro = CType(f, RenbeRel.FormNEDelivery)
                                                    oferecidos = cadastro.Lista.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(1).Text).ToArray()
                                                    cadastro.BtnCancelar.PerformClick()
                                                End Sub)
            Clicar(form.MenuComandos, "Cadastrar Produtos")
            Assert.Contains("1004", oferecidos)
            ' No message box was raised anywhere in the flow above.
            Assert.Empty(caixa.Textos)

            ' Store 2 through Parâmetros' file and "Atualizar Lista".
            Ambiente.EscreverIni(aplicativo, banco, porta, "2", schema)
            Clicar(form.MenuComandos, "Atualizar Lista")
            ' Store 2 prices 1001 at 26,50, so this value proves the refresh re-read the ini
            ' instead of keeping store 1's rows.
            Assert.Equal("26,50", Linha(form, "1001").SubItems(5).Text)
        End Using
    End Sub
End Class
