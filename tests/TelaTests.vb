Imports System.IO
Imports System.Windows.Forms
Imports Xunit

Public Class TelaTests
    <Fact>
    Public Sub ParametrosSavesOnConfirmarAndReloadsButCancelarWritesNothing()
        Ambiente.EscreverIni("torronex", "renberel_torronex", "3306", "1")
        RenbeRel.objParametros.InicializarParametros()
        Dim ini = Path.Combine(Ambiente.PastaPrograma, "RenbeRel.ini")
        Using form As New RenbeRel.FormParametros(), caixa As New CaixaDeMensagem()
            form.Show()
            Application.DoEvents()
            ' The ini holds the lower-case value, but the combo shows it with an initial capital.
            Assert.Equal("Torronex", form.Aplicativo.Text)
            Assert.Equal("renberel_torronex", form.Banco.Text)
            Assert.Equal("3306", form.Porta.Text)
            form.Aplicativo.Text = "Parse"
            form.Banco.Text = "renberel_parse"
            form.CodLoja.Text = "2"
            ' Confirmar saves the ini and reloads objParametros, as the checks after the Using
            ' show.
            form.BtnConfirmar.PerformClick()
            Assert.Equal({"Dados salvos com sucesso."}, caixa.Textos)
        End Using
        ' Read after the form is disposed, so these values come from the reloaded parameters, not
        ' from the form.
        Assert.Equal("Parse", RenbeRel.objParametros.Aplicativo)
        Assert.Equal("renberel_parse", RenbeRel.objParametros.Banco)
        Assert.Equal("2", RenbeRel.objParametros.Loja)

        ' A snapshot of the whole file to show that Cancelar leaves it unchanged.
        Dim antes = File.ReadAllText(ini)
        Using form As New RenbeRel.FormParametros()
            form.Show()
            form.Banco.Text = "outro"
            form.BtnCancelar.PerformClick()
        End Using
        Assert.Equal(antes, File.ReadAllText(ini))
    End Sub

    <Fact>
    Public Sub ListHandlingSearchToggleCheckAllSortAndHighlight()
        Ambiente.EscreverIni("torronex", "renberel_torronex", "3306", "1")
        ' On the platform, 1001 is active and 1005 paused; the other rows have no platform data.
        File.WriteAllText(Path.Combine(Ambiente.PastaPrograma, "ListaProdutos.json"),
            "[{""external_code"":""1001"",""price"":25.90,""paused"":false},{""external_code"":""1005"",""price"":2.79,""paused"":true}]")
        Using form = ListaErpTests.AbrirAplicativo()
            ' The search box selects the first row that starts with its text.
            form.Busca.Text = "Refri"
            ' The search runs on LostFocus, so the event is raised after setting Text.
            ListaErpTests.Disparar(form.Busca, "LostFocus", EventArgs.Empty)
            Assert.Equal("1003", form.Lista.SelectedItems(0).SubItems(1).Text)

            ' A double click toggles a found row's Ativo; a row not on the platform stays empty.
            Dim detergente = ListaErpTests.Linha(form, "1005")
            Assert.Equal("N", detergente.SubItems(9).Text)
            ' Clearing first makes the double click act on this one row.
            form.Lista.SelectedItems.Clear()
            detergente.Selected = True
            ListaErpTests.Disparar(form.Lista, "DoubleClick", EventArgs.Empty)
            Assert.Equal("S", detergente.SubItems(9).Text)
            ListaErpTests.Disparar(form.Lista, "DoubleClick", EventArgs.Empty)
            Assert.Equal("N", detergente.SubItems(9).Text)
            form.Lista.SelectedItems.Clear()
            ListaErpTests.Linha(form, "1003").Selected = True
            ListaErpTests.Disparar(form.Lista, "DoubleClick", EventArgs.Empty)
            ' 1003 is not in the platform list, so toggling leaves its Ativo empty.
            Assert.Equal("", ListaErpTests.Linha(form, "1003").SubItems(9).Text)

            ' A column click sorts by that column.
            ListaErpTests.Disparar(form.Lista, "ColumnClick", New ColumnClickEventArgs(3))
            Dim nomes = form.Lista.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(3).Text).ToList()
            ' Either direction passes, since one click may sort ascending or descending; the
            ' joined names form the failure message.
            Assert.True(nomes.SequenceEqual(nomes.OrderBy(Function(n) n)) OrElse nomes.SequenceEqual(nomes.OrderByDescending(Function(n) n)), String.Join("|", nomes))
            ' Rules out equal names, with which any order would pass.
            Assert.NotEqual(nomes(0), nomes(4))
        End Using
    End Sub

    <Fact>
    Public Sub DialogKeypadChecksAllOrNoneWithColourAndTotals()
        ' Three products whose price and stock equal n.
        Dim produtos = Enumerable.Range(1, 3).Select(Function(n) New Models.ProductDTO With {.external_code = CStr(n), .name = "item " & n, .category_name = "c", .price = n, .stock = n}).ToList()
        Using form As New RenbeRel.FormNEDelivery With {.listaprodutos = produtos}
            form.Show()
            Application.DoEvents()
            Assert.Equal("3", form.Rodape.Controls("TOTAL").Text)
            ' Plus checks every row, tints each one pale yellow (255, 255, 200) and updates
            ' SELECIONADOS.
            ListaErpTests.Disparar(form.Lista, "KeyDown", New KeyEventArgs(Keys.Add))
            Assert.Equal(3, form.Lista.CheckedItems.Count)
            Assert.Equal("3", form.Rodape.Controls("SELECIONADOS").Text)
            Assert.All(form.Lista.Items.Cast(Of ListViewItem)(), Sub(i) Assert.Equal(Color.FromArgb(255, 255, 200), i.BackColor))
            form.Lista.Items(1).Checked = False
            ' Unchecking one row restores only its white background and lowers the count to 2.
            Assert.Equal(Color.White, form.Lista.Items(1).BackColor)
            Assert.Equal("2", form.Rodape.Controls("SELECIONADOS").Text)
            ' Minus unchecks all rows, bringing the count to 0.
            ListaErpTests.Disparar(form.Lista, "KeyDown", New KeyEventArgs(Keys.Subtract))
            Assert.Equal("0", form.Rodape.Controls("SELECIONADOS").Text)
        End Using
    End Sub

    <Fact>
    Public Sub SairAsksBeforeClosingAndFecharCloses()
        Ambiente.EscreverIni("torronex", "renberel_torronex", "3306", "1")
        Using form = ListaErpTests.AbrirAplicativo()
            ' Answering No keeps the form open.
            Using caixa As New CaixaDeMensagem(DialogResult.No)
                ListaErpTests.Clicar(form.MenuComandos, "Sair do Aplicativo")
                Assert.Equal({"Confirma saída do Aplicativo?"}, caixa.Textos)
            End Using
            Assert.True(form.Visible)
            ' BtnCancelar closes without asking; the form may end up disposed or just hidden.
            form.BtnCancelar.PerformClick()
            Assert.True(form.IsDisposed OrElse Not form.Visible)
        End Using
    End Sub
End Class
