Imports System.IO
Imports System.Windows.Forms
Imports Torronex.FrameworkVB
Imports Xunit

''' <summary>
''' The framework's form and control helpers on real forms under Xvfb (MariaDB's renberel_framework
''' for the data-bound ones).
''' </summary>
Public Class ControlesTests
    ''' <summary>
    ''' xUnit builds a new class instance for each test, so each test gets its own clsControles.
    ''' </summary>
    Private ReadOnly Controles As New clsControles

    ''' <summary>
    ''' The table is recreated with Ana (Id 1, Ativo 1, Limite 100.50) and Bruno (Id 2, Ativo 0,
    ''' Limite 20), so the next insert gets Id 3. Vip and Email are there for the tree test.
    ''' </summary>
    Private Shared Function Conectar() As clsConexao
        Dim conexao As New clsConexao
        Assert.True(conexao.AbrirConexao("127.0.0.1", 3306, "renberel_framework", "renberel", "renberel"))
        conexao.ExecutarSQL("DROP TABLE IF EXISTS clientes")
        conexao.ExecutarSQL("CREATE TABLE clientes (Id INT AUTO_INCREMENT PRIMARY KEY, Nome VARCHAR(60) NOT NULL DEFAULT '', Ativo TINYINT NOT NULL DEFAULT 0, Limite DECIMAL(12,2) NOT NULL DEFAULT 0, Vip TINYINT NOT NULL DEFAULT 0, Email TINYINT NOT NULL DEFAULT 0)")
        conexao.ExecutarSQL("INSERT INTO clientes (Nome, Ativo, Limite) VALUES ('Ana', 1, 100.50), ('Bruno', 0, 20)")
        Return conexao
    End Function

    ''' <summary>
    ''' A fixed position makes screen coordinates predictable, as the calendar check needs. Show and
    ''' DoEvents create the handles and lay out the controls before the helpers run.
    ''' </summary>
    Private Shared Function Mostrar(ParamArray controles() As Control) As Form
        Dim form As New Form With {.Width = 500, .Height = 400, .StartPosition = FormStartPosition.Manual, .Location = New Point(100, 100)}
        form.Controls.AddRange(controles)
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    <Fact>
    Public Sub FieldRulesPutButtonsAndTheCalendarFillsTheDate()
        Dim data As New MaskedTextBox With {.Name = "DataInicio", .Mask = "00/00/0000", .Location = New Point(10, 10), .Width = 120}
        Dim cep As New MaskedTextBox With {.Name = "CEP", .Mask = "00000-000", .Location = New Point(10, 40)}
        Dim pasta As New TextBox With {.Name = "Pasta", .Location = New Point(10, 70), .Text = "/tmp"}
        Using form = Mostrar(data, cep, pasta), caixa As New CaixaDeMensagem()
            ' Naming DataInicio gives that field today's date, a pale yellow background and a
            ' button named Data. The CEP field gets a button tagged CEP from its mask alone.
            Controles.AdicionarRegrasFormulario(form, "DataInicio")
            Assert.Equal(Color.FromArgb(255, 255, 200), data.BackColor)
            Assert.Equal(Date.Today.ToString("dd/MM/yyyy"), data.Text)
            Assert.Equal("Data", data.Controls(0).Name)
            Assert.Equal("CEP", cep.Controls(0).Tag)
            ' Running the rules again adds no second button: the field still has one child.
            Controles.AdicionarRegrasFormulario(form)
            Assert.Equal(1, data.Controls.Count)

            ' The calendar opens under the field and its choice fills it as dd/MM/yyyy.
            Dim local As Point
            ' The calendar form is handled once. Raising DateSelected with #2/3/2025#, which is 3
            ' February in a VB literal, makes the field show 03/02/2025.
            caixa.QuandoAbrir("FormCalendario", Sub(f)
                                                    local = f.Location
                                                    Dim calendario = f.Controls.OfType(Of MonthCalendar)().Single()
                                                    ListaErpTests.Disparar(calendario, "DateSelected", New DateRangeEventArgs(#2/3/2025#, #2/3/2025#))
                                                End Sub)
            CType(data.Controls(0), Button).PerformClick()
            Assert.Equal("03/02/2025", data.Text)
            ' The calendar opens at the field's screen origin moved 4 left and 20 down.
            Assert.Equal(data.PointToScreen(Point.Empty) + New Size(-4, 20), local)
            ' The second time the calendar is closed without a choice, so the text stays as
            ' before.
            caixa.QuandoAbrir("FormCalendario", Sub(f) f.Close())
            CType(data.Controls(0), Button).PerformClick()
            Assert.Equal("03/02/2025", data.Text)

            ' The folder button opens clsComputer's folder dialog; cancelling keeps the text.
            Controles.AdicionarRegra(form, pasta, "Diretorio", True)
            Dim titulo As String = Nothing
            caixa.QuandoAbrir("DialogForm", Sub(f)
                                                titulo = f.Text
                                                f.DialogResult = DialogResult.Cancel
                                            End Sub)
            CType(pasta.Controls(0), Button).PerformClick()
            Assert.NotNull(titulo)
            Assert.Equal("/tmp", pasta.Text)

            Controles.DisableVisualStyles(cep)
            ' Today's date, filled in by the rules, passes the date check.
            Assert.True(Controles.TextBox.MaskValidarData(data))
            ' Eight digits fill the 00000-000 mask, so the raw text is the digits alone and the
            ' mask is complete.
            cep.Text = "01310100"
            Assert.Equal("01310100", Controles.TextBox.MaskRawText(cep))
            Assert.True(Controles.TextBox.MaskValidar(cep))
            ' The first date, 10 January, is after the second, 1 January, and that pair fails.
            Assert.False(Controles.TextBox.ValidarDatas("10/01/2025", "01/01/2025"))
        End Using

        ' A function key clicks the menu item that names it, past a separator.
        Dim arquivo As New ToolStripMenuItem("Arquivo")
        ' F5 is found in the text "Salvar F5" of an item that comes after a separator in the
        ' dropdown, and that item is clicked.
        Dim salvo = False
        arquivo.DropDownItems.Add(New ToolStripSeparator())
        arquivo.DropDownItems.Add("Salvar F5", Nothing, Sub(s, e) salvo = True)
        Dim menu As New MenuStrip
        menu.Items.Add(arquivo)
        Using form = Mostrar(menu)
            Assert.True(Controles.Forms.ExecutarAcaoBotoes(form, New KeyEventArgs(Keys.F5)))
            Assert.True(salvo)
        End Using
    End Sub

    <Fact>
    Public Sub FormBindingLinksSavesClearsAndMemorizes()
        Dim conexao = Conectar()
        Dim id As New TextBox With {.Name = "Id"}
        Dim nome As New TextBox With {.Name = "Nome", .Location = New Point(10, 30)}
        Dim ativo As New CheckBox With {.Name = "Ativo", .Location = New Point(10, 60)}
        Dim limite As New TextBox With {.Name = "Limite", .Tag = "$", .Location = New Point(10, 90)}
        Using form = Mostrar(id, nome, ativo, limite), caixa As New CaixaDeMensagem()
            ' The lower-case name nome still marks the Nome box. With it empty, validation fails
            ' and shows the field name in brackets.
            Controles.Forms.MarcarCamposObrigatorios(form, "nome")
            Assert.False(Controles.Forms.ValidarCamposObrigatorios(form, CType(Nothing, TextBox)))
            Assert.Equal("O Campo [Nome] é obrigatório!", caixa.Textos.Last())

            ' The user types the code; the row fills the other fields and locks the code.
            id.Text = "1"
            ' Columns fill the controls of the same name. Limite is tagged $ and shows 100.50 as
            ' "100,50", and the key box is disabled once its row is loaded.
            Assert.True(Controles.Forms.LinkarDados(form, conexao, "SELECT * FROM clientes WHERE Id=1", "Id"))
            Assert.Equal({"Ana", "100,50"}, {nome.Text, limite.Text})
            Assert.True(ativo.Checked)
            Assert.False(id.Enabled)

            ' An existing row (ID field disabled) is updated.
            nome.Text = "Ana Maria"
            ativo.Checked = False
            ' With the key box disabled, the save updates row 1, and the unchecked box writes 0.
            Assert.True(Controles.Forms.GravarDados(conexao, form, "clientes", id))
            Assert.Equal("Ana Maria|0", conexao.ProcurarValorSQL("SELECT concat(Nome,'|',Ativo) FROM clientes WHERE Id=1"))

            ' Nome is kept before the clear and brought back by RecuperarCampos.
            Controles.Forms.MemorizarCampos(form, id, "Nome")
            Controles.Forms.LimparDados(form, "Id")
            Assert.Equal("", nome.Text)
            Controles.Forms.RecuperarCampos(form)
            Assert.Equal("Ana Maria", nome.Text)

            ' A new row: the ID field gets the new id.
            id.Text = ""
            id.Enabled = True
            nome.Text = "Carla"
            limite.Text = "7,25"
            ' An empty, enabled key box makes the save insert and then receive the new id, 3. The
            ' value typed as "7,25" comes back as "7,25".
            Assert.True(Controles.Forms.GravarDados(conexao, form, "clientes", id))
            Assert.Equal("3", id.Text)
            Assert.Equal("7,25", conexao.ProcurarValor("clientes", "Limite", "Id=3"))

            ' Only the controls named are disabled or hidden; Limite stays enabled until it is
            ' named itself.
            Controles.Forms.HabDesObjetos(form, False, "Nome", "Ativo")
            Assert.False(nome.Enabled)
            Assert.True(limite.Enabled)
            Controles.Forms.ExibeOcultaObjetos(form, False, "Limite")
            Assert.False(limite.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub FormBindingColorsAndTheDefaultFlag()
        Dim conexao = Conectar()
        conexao.ExecutarSQL("ALTER TABLE clientes ADD ColorFundo INT, ADD Padrao TINYINT NOT NULL DEFAULT 0, ADD CEP VARCHAR(9) NOT NULL DEFAULT ''")
        ' -16776961 is the ARGB integer of Color.Blue, as the two checks below assert.
        conexao.ExecutarSQL("UPDATE clientes SET ColorFundo=-16776961, Padrao=1 WHERE Id=1")
        Dim id As New TextBox With {.Name = "Id"}
        Dim cor As New TextBox With {.Name = "ColorFundo", .Top = 30}
        Dim padrao As New CheckBox With {.Name = "Padrao", .Top = 60}
        Dim cep As New MaskedTextBox With {.Name = "CEP", .Mask = "00000-000", .Top = 90}
        Using form = Mostrar(id, cor, padrao, cep), caixa As New CaixaDeMensagem()
            ' An ARGB integer column colours the box, both ways of linking.
            id.Text = "1"
            ' Both ways of linking colour the box from the integer; the second way also sets
            ' Padrao from row 1.
            Assert.True(Controles.Forms.LinkarDados(form, conexao, "SELECT Id, ColorFundo, Padrao, CEP FROM clientes WHERE Id=1", "Id"))
            Assert.Equal(Color.Blue.ToArgb(), cor.BackColor.ToArgb())
            cor.BackColor = Color.White
            Controles.Forms.LinkarDadosSQL(conexao, form, "SELECT ColorFundo FROM clientes WHERE Id=1")
            Assert.Equal(Color.Blue.ToArgb(), cor.BackColor.ToArgb())
            Assert.True(padrao.Checked)

            ' A new default that fails its checks keeps the old one; once saved, it is the only one.
            id.Text = ""
            id.Enabled = True
            cep.Text = "0131"
            Assert.False(Controles.Forms.GravarDados(conexao, form, "clientes", id))
            Assert.Equal("1", conexao.ProcurarValorSQL("SELECT group_concat(Id) FROM clientes WHERE Padrao=1"))
            ' With the full CEP the insert succeeds as Id 3, and row 1 loses its flag, so
            ' group_concat gives "3".
            cep.Text = "01310100"
            Assert.True(Controles.Forms.GravarDados(conexao, form, "clientes", id))
            Assert.Equal("3", conexao.ProcurarValorSQL("SELECT group_concat(Id) FROM clientes WHERE Padrao=1"))
        End Using
    End Sub

    <Fact>
    Public Sub FormBindingNullColumnsAndEmptyChoices()
        Dim conexao = Conectar()
        ' The new columns are NULL in both existing rows, except ColorFundo, which is text with an
        ' empty default.
        conexao.ExecutarSQL("ALTER TABLE clientes ADD Desde DATE, ADD Aviso TINYINT UNSIGNED, ADD IdVendedor INT, ADD ColorFundo VARCHAR(11) NOT NULL DEFAULT ''")
        Dim id As New TextBox With {.Name = "Id"}
        Dim desde As New DateTimePicker With {.Name = "Desde", .Value = #1/2/2020#, .Top = 30}
        Dim aviso As New CheckBox With {.Name = "Aviso", .Checked = True, .Top = 60}
        ' Its source has no rows, so nothing is chosen in the box.
        Dim vendedor As New ComboBox With {.Name = "IdVendedor", .Top = 90, .DisplayMember = "Nome", .ValueMember = "Id", .DataSource = conexao.AbrirSQL("SELECT Id, Nome FROM clientes WHERE Id=0")}
        Dim nome As New TextBox With {.Name = "Nome", .Top = 120}
        Dim cor As New TextBox With {.Name = "ColorFundo", .Top = 150, .BackColor = Color.White}
        Using form = Mostrar(id, desde, aviso, vendedor, nome, cor), caixa As New CaixaDeMensagem()
            ' Null columns leave the date as it is and the box unchecked; the fields after them are filled.
            Controles.Forms.LinkarDadosSQL(conexao, form, "SELECT Desde, Aviso, Nome FROM clientes WHERE Id=2")
            Assert.Equal("Bruno", nome.Text)
            Assert.False(aviso.Checked)
            Assert.Equal(#1/2/2020#, desde.Value.Date)
            aviso.Checked = True
            id.Text = "1"
            ' This overload takes the DataTable itself. Ana's Aviso is NULL too, so the box
            ' checked by hand is cleared again.
            Assert.True(Controles.Forms.LinkarDados(form, conexao.AbrirSQL("SELECT * FROM clientes WHERE Id=1", False), "Id"))
            Assert.Equal("Ana", nome.Text)
            Assert.False(aviso.Checked)

            ' A new row with no seller chosen and a white colour.
            id.Text = ""
            id.Enabled = True
            nome.Text = "Carla"
            ' No seller chosen leaves IdVendedor NULL, shown as '' by ifnull, and the white colour
            ' saves an empty ColorFundo: "Carla||". No box appears.
            Assert.True(Controles.Forms.GravarDados(conexao, form, "clientes", id))
            Assert.Equal("Carla||", conexao.ProcurarValorSQL("SELECT concat_ws('|', Nome, ifnull(IdVendedor, ''), ColorFundo) FROM clientes WHERE Id=3"))
            Assert.Empty(caixa.Textos)
        End Using
    End Sub

    <Fact>
    Public Sub ComboAndListBoxLoadAndSelect()
        Dim conexao = Conectar()
        Dim combo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        Dim lista As New ListBox With {.Location = New Point(10, 40)}
        Dim texto As New ComboBox With {.Location = New Point(10, 150)}
        Using form = Mostrar(combo, lista, texto)
            ' Id is the value and Nome the text; the last argument, "2", selects Bruno, and
            ' GetComboID returns that Id.
            Controles.ComboBox.CarregarDataTab(combo, conexao, "clientes", "Id,Nome", "1=1", "2")
            Assert.Equal("Bruno", combo.Text)
            Assert.Equal(2, Controles.ComboBox.GetComboID(combo))
            Controles.ComboBox.SetarComboID(combo, "1")
            Assert.Equal("Ana", combo.Text)
            Controles.ComboBox.CarregarTexto(texto, conexao, "SELECT Nome FROM clientes ORDER BY Nome")
            Assert.Equal(2, texto.Items.Count)
            ' A match on the start of the text, ignoring case: "bru" gives index 1, Bruno, after
            ' Ana in name order.
            Assert.Equal(1, Controles.ComboBox.SetarComboTxt(texto, "bru"))
            ' The list shows the second column, Nome.
            Controles.ListBox.CarregarListBox(lista, conexao.AbrirSQL("SELECT Id, Nome FROM clientes ORDER BY Id"))
            Assert.Equal(2, lista.Items.Count)
            Assert.Equal("Ana", lista.GetItemText(lista.Items(0)))
        End Using
    End Sub

    <Fact>
    Public Sub ListViewHeadersItemsSqlSortSumsIdsReportAndLog()
        Dim conexao = Conectar()
        Dim lista As New ListView With {.View = View.Details, .CheckBoxes = True, .Width = 400}
        Using form = Mostrar(lista)
            ' Three specs give four columns: the first column is left empty, and the specs fill
            ' columns 1 to 3.
            Controles.ListView.AdicionarHeader(lista, "Id,40,N", "Nome,0,S", "Limite,80,C2,R")
            Assert.Equal(4, lista.Columns.Count)
            ' Key and tag first, then one value a column; the key in the list's Tag is reselected.
            lista.Tag = "2"
            ' Id and Nome come first as key and tag, then Id, Nome and Limite as column values, so
            ' SubItems(3) is Limite in C2 format.
            Controles.ListView.AdicionarDados(lista, conexao, "SELECT Id, Nome, Id, Nome, Limite FROM clientes ORDER BY Id")
            Assert.Equal(2, lista.Items.Count)
            Assert.Equal({"2"}, lista.SelectedItems.Cast(Of ListViewItem)().Select(Function(i) i.Name).ToArray())
            Assert.Equal("100,50", lista.Items(0).SubItems(3).Text)
            Controles.ListView.AdicionaGrupo(lista, "G1", "Grupo 1")
            ' Key k3, an empty first column, then 3, Carlos and 5 in the group G1.
            Controles.ListView.AdicionarItemGrupo(lista, "G1", "k3", "", "3", "Carlos", "5")
            Assert.Equal("G1", lista.Items(2).Group.Name)
            ' Column 3 holds 100.50 + 20 + 5 = 125.5.
            Assert.Equal(125.5, Controles.ListView.SomarColuna(lista, 3))

            ' Descending by name gives Carlos, Bruno, Ana. The checked first and last rows sum to
            ' 5 + 100.50 = 105.5, and their Ids read "3,1".
            Controles.ListView.OrdenarListView(lista, 2, SortOrder.Descending)
            Assert.Equal("Carlos", lista.Items(0).SubItems(2).Text)
            lista.Items(0).Checked = True
            lista.Items(2).Checked = True
            Assert.Equal(105.5, Controles.ListView.SomarColuna(lista, 3, True))
            Assert.Equal("3,1", Controles.ListView.MontaArrayIDs(lista, 1))
            Dim filtros As New ListView With {.CheckBoxes = True}
            filtros.Items.Add(New ListViewItem({"", "Loja", "", "c.IDLoja", "", "12"}) With {.Checked = True})
            ' The checked row whose column 1 reads Loja gives the field c.IDLoja and the value 12,
            ' as " and (c.IDLoja=12)".
            Assert.Equal(" and (c.IDLoja=12)", Controles.ListView.MontaIDListView2(filtros, "Loja", 1))
            ' Currency text passes IsNumeric but not Double.Parse: the sort keeps going.
            Dim precos As New ListView With {.View = View.Details, .Top = 200}
            precos.Columns.AddRange({New ColumnHeader(), New ColumnHeader()})
            precos.Items.Add(New ListViewItem({"", "R$ 10,00"}))
            precos.Items.Add(New ListViewItem({"", "R$ 5,00"}))
            form.Controls.Add(precos)
            ' The sort must finish without an error and keep both rows.
            Controles.ListView.OrdenarListView(precos, 1, SortOrder.Ascending)
            Assert.Equal(2, precos.Items.Count)

            Dim arquivo = Path.Combine(Path.GetTempPath(), "lv" & Guid.NewGuid().ToString("N") & ".txt")
            Controles.ListView.GerarRelatorioTXT(lista, arquivo, False)
            Assert.Contains("Carlos", File.ReadAllText(arquivo))

            ' The log layout clears the list: after one log entry the count is 1.
            Controles.ListView.MontarListaLog(lista)
            Controles.ListView.AdicionarItemListaLog(lista, "Importação", "Ok")
            Assert.Equal(1, lista.Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub DataGridHeadersRowsLinkedSumsAndSearch()
        Dim conexao = Conectar()
        Dim grade As New DataGridView With {.Width = 400, .AllowUserToAddRows = False}
        Using form = Mostrar(grade), caixa As New CaixaDeMensagem()
            ' A spec of a kind that adds no column ("OC") leaves the others in place.
            Controles.DataGrid.AdicionarHeader(grade, "Situacao,OC", "Campo,TB,TX,100,L", "Descricao,TB,TX,120,L", "Valor,TE,TX,150,L")
            Assert.Empty(caixa.Textos)
            Assert.Equal(3, grade.Columns.Count)
            ' Each row names its column. The last part of the spec holds a condition, empty here
            ' and "Id=2" in the key row below.
            Controles.DataGrid.AdicionarLinha(grade, "Nome", "Nome", "Nome do cliente", "TE|TX|")
            Controles.DataGrid.AdicionarLinha(grade, "Limite", "Limite", "Limite", "TE|N2|")
            Controles.DataGrid.AdicionarLinha(grade, "Desde", "Desde", "Cliente desde", "TE|DT|")
            conexao.ExecutarSQL("ALTER TABLE clientes ADD Desde DATE")
            conexao.ExecutarSQL("UPDATE clientes SET Desde='2024-03-15' WHERE Id=2")
            ' Values go to column 2 of the row whose field matches; the DATE reads 15/03/2024 in
            ' the third row.
            Controles.DataGrid.LinkarDados(grade, conexao.AbrirSQL("SELECT * FROM clientes WHERE Id=2"))
            Assert.Equal("15/03/2024", grade.Rows(2).Cells(2).Value)
            Assert.Equal("Bruno", Controles.DataGrid.BuscarValor(grade, "Nome"))
            Assert.Equal("nada", Controles.DataGrid.BuscarValor(grade, "Outro", "nada"))

            ' Text already shaped like a short date is left unchanged by the DT format.
            Dim celula As New DataGridViewCellFormattingEventArgs(2, 2, "15/03/24", GetType(String), New DataGridViewCellStyle With {.Tag = "DT"})
            Controles.DataGrid.ValidarFormato(celula)
            Assert.Equal("15/03/24", celula.Value)

            ' The condition and a key row are both applied.
            grade.Rows(0).Cells(2).Value = "Bruna"
            ' The key row, styled "@=", gives Id=2. With Ativo=0 also applied, only Bruno's row,
            ' which has Ativo 0, gets the new name.
            Controles.DataGrid.AdicionarLinha(grade, "Chave", "Chave", "Chave", "TE|TX|Id=2").Cells(2).Style.Tag = "@="
            Assert.True(Controles.DataGrid.GravarDadosRow(grade, conexao, "clientes", "Ativo=0"))
            Assert.Equal("Bruna", conexao.ProcurarValor("clientes", "Nome", "Id=2"))

            ' An image row goes to the row that the key rows name.
            conexao.ExecutarSQL("ALTER TABLE clientes ADD Foto LONGBLOB")
            Dim foto = Path.Combine(Path.GetTempPath(), "foto" & Guid.NewGuid().ToString("N") & ".png")
            Using imagem As New Bitmap(2, 2)
                imagem.Save(foto, Imaging.ImageFormat.Png)
            End Using
            ' The image row holds the file path in its value cell's Tag. The save writes it only
            ' to row 2, which the key row names.
            Controles.DataGrid.AdicionarLinha(grade, "Foto", "Foto", "Foto", "TE|IM|").Cells(2).Tag = foto
            Assert.True(Controles.DataGrid.GravarDadosRow(grade, conexao, "clientes", ""))
            Assert.Equal("2", conexao.ProcurarValorSQL("SELECT group_concat(Id) FROM clientes WHERE Foto IS NOT NULL"))

            ' Memorized twice without clearing, the last value is kept.
            Dim codigo As New TextBox With {.Enabled = False}
            ' The first call with True and the second with False keep the later "Bia" after the
            ' cell is cleared.
            Controles.DataGrid.MemorizarCampos(grade, codigo, True, "Nome")
            grade.Rows(0).Cells(2).Value = "Bia"
            Controles.DataGrid.MemorizarCampos(grade, codigo, False, "Nome")
            grade.Rows(0).Cells(2).Value = ""
            Controles.DataGrid.RecuperarCampos(grade, True)
            Assert.Equal("Bia", grade.Rows(0).Cells(2).Value)

            ' A null cell adds nothing to a column total.
            Dim totais As New DataGridView
            totais.Columns.Add("Valor", "Valor")
            totais.Rows.Add(2.5)
            totais.Rows.Add(DBNull.Value)
            Assert.Equal(2.5, Controles.DataGrid.SomarColuna(totais, "Valor"))

            ' A grid of rows keyed by its first column: the condition and the key are both applied.
            Dim itens As New DataGridView With {.AllowUserToAddRows = False}
            form.Controls.Add(itens)
            Controles.DataGrid.AdicionarHeader(itens, "Id|Código,TB,N0,40,L", "Nome|Nome,TE,TX,100,L")
            itens.Rows.Add("1", "Ana Paula")
            Controles.DataGrid.GravarDadosGrid(itens, conexao, "clientes", "Ativo=1")
            Assert.Equal("Ana Paula", conexao.ProcurarValor("clientes", "Nome", "Id=1"))
            Assert.Equal(#3/15/2024#, CDate(conexao.ProcurarValorSQL("SELECT Desde FROM clientes WHERE Id=2")))
            Assert.Empty(caixa.Textos)
        End Using
    End Sub

    <Fact>
    Public Sub TreeViewLinkedSavedAndJson()
        Dim conexao = Conectar()
        Dim arvore As New TreeView With {.CheckBoxes = True}
        Using form = Mostrar(arvore)
            ' The child nodes are named like the columns Vip and Email: they are checked from the
            ' row and saved back as 1 and 1.
            Dim pai = arvore.Nodes.Add("Permissoes", "Permissões")
            pai.Nodes.Add("Vip", "Cliente VIP")
            pai.Nodes.Add("Email", "Recebe e-mail")
            conexao.ExecutarSQL("UPDATE clientes SET Vip=1 WHERE Id=1")
            Controles.TreeView.LinkarDados(arvore, conexao.AbrirSQL("SELECT Vip, Email FROM clientes WHERE Id=1"))
            Assert.True(pai.Nodes("Vip").Checked)
            Assert.False(pai.Nodes("Email").Checked)
            pai.Nodes("Email").Checked = True
            Controles.TreeView.GravarDados(arvore, conexao, "clientes", "Id=1")
            Assert.Equal("11", conexao.ProcurarValorSQL("SELECT concat(Vip, Email) FROM clientes WHERE Id=1"))

            Dim json As New TreeView
            ' The root is called JSON, object keys become nodes, values read as "id: 7", and array
            ' items as "[1]: b".
            Controles.TreeView.LoadJsonToTreeView(json, "{""pedido"":{""id"":7,""itens"":[""a"",""b""]}}")
            Assert.Equal("JSON", json.Nodes(0).Text)
            Assert.Equal("id: 7", json.Nodes(0).Nodes(0).Nodes(0).Text)
            Assert.Equal("[1]: b", json.Nodes(0).Nodes(0).Nodes(1).Nodes(1).Text)
        End Using
    End Sub

    <Fact>
    Public Sub TableLayoutTotalsAndSql()
        Dim tabela As New TableLayoutPanel With {.ColumnCount = 3, .RowCount = 2}
        Dim auto As New TableLayoutPanel With {.ColumnCount = 2, .RowCount = 4, .Top = 100}
        Using form = Mostrar(tabela, auto)
            ' Dots are dropped from names, so TOTAL.ITENS becomes TOTALITENS with label
            ' LbTOTALITENS reading "Itens". The last number is the column, so VALOR goes to column
            ' 1, and each label is added before its field.
            Controles.TableLayout.MontarTableTotal(tabela, "", 0, "TOTAL.ITENS,Itens,0", "VALOR,1")
            Assert.Equal({"LbTOTALITENS", "TOTALITENS", "LbVALOR", "VALOR"}, tabela.Controls.Cast(Of Control).Select(Function(c) c.Name).ToArray())
            Assert.Equal("Itens", tabela.Controls("LbTOTALITENS").Text)
            Assert.Equal(1, tabela.GetColumn(tabela.Controls("VALOR")))

            ' Frete's field is red, and the third name, Total, puts its label in row 2.
            Controles.TableLayout.MontarTableTotalAuto(auto, "", 0, 0, "Desconto$,Desconto", "Frete$,Frete", "Total")
            Assert.Equal(Color.Red, auto.Controls("Frete").ForeColor)
            Assert.Equal(2, auto.GetRow(auto.Controls("LbTotal")))
            auto.Controls("Desconto").Text = "1,5"
            ' "1,5" becomes '1.5' and empty fields give '0.00', joined with commas.
            Assert.Equal("Desconto='1.5',Frete='0.00',Total='0.00'", Controles.TableLayout.MontarSQL(auto))
        End Using
    End Sub

    <Fact>
    Public Sub MenuPanelBuildsButtonsAndMarksTheChosenOne()
        Dim painel As New Panel With {.Width = 300, .Height = 40}
        Using form = Mostrar(painel)
            Dim menu As New clsMenuPainel
            menu.ConfigMenu(Color.Navy, Color.Orange, Color.White, Nothing)
            ' Horizontal buttons are placed side by side, so the second starts at the first's
            ' width, 80.
            menu.MontarMenu(painel, Nothing, "Horizontal", "BtnInicio,Início,30,80", "BtnVendas,Vendas,30,90")
            Dim botoes = painel.Controls.OfType(Of Button)().ToList()
            Assert.Equal({"BtnInicio", "BtnVendas"}, botoes.Select(Function(b) b.Name).ToArray())
            Assert.Equal(80, botoes(1).Left)
            ' The clicked button takes the second colour and the others keep the first.
            botoes(1).PerformClick()
            Assert.Equal(Color.Orange, botoes(1).BackColor)
            Assert.Equal(Color.Navy, botoes(0).BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub DialogBoxGroupHighlightAndPanelMessage()
        Using caixa As New CaixaDeMensagem()
            ' The dialog's form is a plain Form; pressing Não makes DialogBox return No.
            caixa.QuandoAbrir("Form", Sub(f) f.Controls.OfType(Of Button)().Single(Function(b) b.Text = "Não").PerformClick())
            Assert.Equal(DialogResult.No, Controles.MyMessageBox.DialogBox("Continuar?", "Pergunta"))
        End Using
        Dim grupo As New GroupBox
        Dim a As New RadioButton With {.Checked = True}
        Dim outro As New RadioButton With {.Top = 30}
        grupo.Controls.AddRange({a, outro})
        Dim painel As New Panel With {.Visible = False, .Top = 200}
        Using form = Mostrar(grupo, painel)
            ' The checked option turns blue and the other black.
            Controles.GroupBox.DestacarSelecao(grupo)
            Assert.Equal({Color.Blue, Color.Black}, {a.ForeColor, outro.ForeColor})
            ' The Error kind shows the panel in MistyRose, with the text in its first child.
            Controles.Panel.ExibirMensagem(painel, "Falhou", "Error")
            Assert.True(painel.Visible)
            Assert.Equal(Color.MistyRose, painel.BackColor)
            Assert.Equal("Falhou", painel.Controls(0).Text)
        End Using
    End Sub
End Class
