Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class clsControles

#Region " clsDataGridView "
    Partial Public Class clsDataGridView

#Region " Métodos "

        ''' <summary>
        ''' Returns the field name held in the row's Tag, which is either the bare name or the name
        ''' followed by "|" and further text; for example a Tag of "Preco|extra" gives "Preco", and
        ''' a Tag of "Preco" gives "Preco". A row with no Tag yields Nothing, which callers compare
        ''' equal to "" and so skip.
        ''' </summary>
        Private Function ExtrairNomeCampo(linha As DataGridViewRow) As String
            If InStr(linha.Tag, "|") > 0 Then
                Dim vet() As String = Split(linha.Tag, "|")
                Return vet(0)
            Else
                Return linha.Tag
            End If
        End Function

        ''' <summary>
        ''' Gravar dados via DataRow (Usar qdo não programar a função específica de gravação)
        ''' </summary>
        ''' <param name="Tabela">Tabela onde serão gravados os dados</param>
        ''' <param name="Condicao">WHERE</param>
        ''' <returns></returns>
        Public Function GravarDadosRow(DataGrid As DataGridView, Conexao As clsConexao, Tabela As String, Condicao As String, ParamArray CamposValores() As String) As Boolean
            ' The grid holds one row per database field: the row Tag names the field, the last
            ' column holds its value, and that cell's Style.Tag picks how the value is written.
            ' Plain fields become "Campo=valor" pairs in updates. The "@" codes build updatesw,
            ' which is ANDed onto Condicao to form the WHERE clause. Images are collected and
            ' written afterwards in their own statements.
            Dim campos As String = ""
            Dim params As String = ""
            Dim updates As String = ""
            Dim updatesw As String = ""
            Dim msg As String = ""
            ' Each entry is {field name, cell Tag}. The image UPDATEs run only after the main
            ' UPDATE, using the same WHERE clause.
            Dim imagens As New List(Of String())

            Try

                ' Commits any cell still being edited, so the value just typed is the one read
                ' below and not the previous one.
                DataGrid.EndEdit()

                For Each DataRow As DataGridViewRow In DataGrid.Rows
                    Dim Campo As String = ExtrairNomeCampo(DataRow)
                    If Campo = "" Then Continue For

                    campos = objFuncoes.Concat(campos, Campo, ",")
                    ' The value is always taken from the grid's last column, whatever the column
                    ' count.
                    Dim Cel As DataGridViewCell = DataRow.Cells(DataGrid.ColumnCount - 1)

                    ' Cells painted WhiteSmoke are left out of the SET list and the WHERE clause,
                    ' so that colour marks a value that must not be saved.
                    If Cel.Style.BackColor <> Color.WhiteSmoke Then
                        ' Text codes are quoted through TrataTextoSQL. N0 goes through sqlNumber
                        ' with 0, N1 to N5 through sqlDecimal, and DT through sqlDate. The combo
                        ' codes and RG each have their own rule, and codes starting with "@" feed
                        ' the WHERE clause instead of SET. Any other Tag writes nothing.
                        Select Case Cel.Style.Tag
                            Case "TX", "TXU", "TXL", "TXB", "TXM" : updates = objFuncoes.Concat(updates, Campo & "='" & objFuncoes.TrataTextoSQL(Cel.Value, 0, False) & "'", ",") : params = objFuncoes.Concat(params, "'" & objFuncoes.TrataTextoSQL(Cel.Value, 0, False) & "'", ",") ' Texto
                            Case "N0" : updates = objFuncoes.Concat(updates, Campo & "=" & objFuncoes.sqlNumber(Cel.Value, 0), ",") : params = objFuncoes.Concat(params, objFuncoes.sqlNumber(Cel.Value, 0), ",") ' Número (0 casas decimais)
                            Case "N1", "N2", "N3", "N4", "N5" : updates = objFuncoes.Concat(updates, Campo & "=" & objFuncoes.sqlDecimal(Cel.Value), ",") : params = objFuncoes.Concat(params, objFuncoes.sqlDecimal(Cel.Value), ",") ' Número (com casas decimais)
                            ' A DBNull date writes the literal Null rather than calling sqlDate.
                            Case "DT" : If Not IsDBNull(Cel.Value) Then updates = objFuncoes.Concat(updates, Campo & "=" & objFuncoes.sqlDate(Cel.Value), ",") : params = objFuncoes.Concat(params, objFuncoes.sqlDate(Cel.Value), ",") Else updates = objFuncoes.Concat(updates, Campo & "=Null", ",") : params = objFuncoes.Concat(params, "Null", ",") ' Data
                            ' Saves the position of the selected text within the combo's Items.
                            ' With items {"A","B","C"} and "B" selected, the SET gets Campo=1.
                            ' Text that is not in the list gives IndexOf's -1.
                            Case "CB" : Dim itemsel As String : itemsel = CType(Cel, DataGridViewComboBoxCell).Value : updates = objFuncoes.Concat(updates, Campo & "=" & CType(Cel, DataGridViewComboBoxCell).Items.IndexOf(itemsel), ",") : params = objFuncoes.Concat(params, CType(Cel, DataGridViewComboBoxCell).Items.IndexOf(itemsel), ",") ' ComboBox (Descrição)
                            Case "CT" : updates = objFuncoes.Concat(updates, Campo & "='" & objFuncoes.TrataTextoSQL(CType(Cel, DataGridViewComboBoxCell).Value, 0, False) & "'", ",") : params = objFuncoes.Concat(params, "'" & objFuncoes.TrataTextoSQL(CType(Cel, DataGridViewComboBoxCell).Value, 0, False) & "'", ",") ' ComboBox (Código em Texto)
                            ' Keeps only the text before the first hyphen, quoted: "12-Loja"
                            ' writes Campo='12'. A value with no hyphen adds nothing for this
                            ' field, because the rest of the line belongs to the single-line If.
                            Case "CN" : If InStr(CType(Cel, DataGridViewComboBoxCell).Value, "-") Then Dim vet() As String = Split(CType(Cel, DataGridViewComboBoxCell).Value, "-") : updates = objFuncoes.Concat(updates, Campo & "='" & objFuncoes.TrataTextoSQL(vet(0), 0, False) & "'", ",") : params = objFuncoes.Concat(params, "'" & objFuncoes.TrataTextoSQL(vet(0), 0, False) & "'", ",") ' ComboBox (Código em Número)
                            ' A value containing ":" is reduced to objFuncoes.GetCodigo(value, 0).
                            ' Any other value, including an empty one, writes 0.
                            Case "RG" : If InStr(Cel.Value, ":") > 0 Then updates = objFuncoes.Concat(updates, Campo & "=" & objFuncoes.GetCodigo(Cel.Value, 0), ",") : params = objFuncoes.Concat(params, objFuncoes.GetCodigo(Cel.Value, 0), ",") Else updates = objFuncoes.Concat(updates, Campo & "=0", ",") : params = objFuncoes.Concat(params, 0, ",")
                            ' "@=" appends the cell value itself as a ready-made condition. "@N"
                            ' and "@T" take the field name from the column's Tag, not the row's,
                            ' and compare it as a number or as quoted text.
                            Case "@=" : updatesw = objFuncoes.Concat(updatesw, Cel.Value, " AND ")
                            Case "@N" : updatesw = objFuncoes.Concat(updatesw, Cel.OwningColumn.Tag & "=" & objFuncoes.sqlNumber(Cel.Value, 0), " AND ")
                            Case "@T" : updatesw = objFuncoes.Concat(updatesw, Cel.OwningColumn.Tag & "='" & objFuncoes.TrataTextoSQL(Cel.Value, 0, False) & "'", " AND ")
                            Case "IM" : If Cel.Tag <> "" Then imagens.Add({Campo, Cel.Tag}) ' Saved after the loop, with the key rows
                        End Select
                    End If
                Next

                ' Gravar os campos não visíveis (Chave/Trigger)
                If campos <> "" And params <> "" Then
                    ' Each extra argument must read "Campo=Valor". The whole string is added to
                    ' the SET list, and its two halves are split apart for the field and value
                    ' lists. An argument with no "=" makes Split(...)(1) throw, which lands in the
                    ' Catch and returns False.
                    For i As Integer = 0 To UBound(CamposValores)
                        campos = objFuncoes.Concat(campos, CamposValores(i).Split("=")(0), ",")
                        params = objFuncoes.Concat(params, CamposValores(i).Split("=")(1), ",")
                        updates = objFuncoes.Concat(updates, CamposValores(i), ",")
                    Next
                End If

                ' " AND " is inserted only when both parts are present. For example, Condicao
                ' "ID=5" with updatesw "Tipo=1" gives "ID=5 AND Tipo=1", while an empty Condicao
                ' gives just "Tipo=1".
                Dim onde As String = Condicao & If(Condicao <> "" And updatesw <> "", " AND ", "") & updatesw
                ' The UPDATE runs only when something is being set and a WHERE clause exists, so
                ' an empty condition never updates the whole table.
                If updates <> "" And (Condicao <> "" Or updatesw <> "") Then
                    Conexao.ExecutarSQLEx("UPDATE " & Tabela & " SET " & updates & " WHERE " & onde, True)
                End If
                ' Each image gets its own UPDATE, with the cell Tag passed to ExecutarSQLParam as
                ' the @Imagem parameter rather than written into the SQL text.
                For Each imagem In imagens : Conexao.ExecutarSQLParam("UPDATE " & Tabela & " SET " & imagem(0) & "=@Imagem WHERE " & onde, "@Imagem," & imagem(1)) : Next

                ' Limpar variáveis 
                campos = "" : params = "" : updates = "" : updatesw = ""

                ' Returns True once every statement has run without an exception, even when no
                ' UPDATE was issued.
                Return True
            Catch ex As Exception
                ' Any exception is logged, and the method reports failure instead of throwing.
                objFuncoes.GravarLogEx("DataGridView", "GravarDadosRow", ex, True)
                objFuncoes.GravarLog("DataGridView", "GravarDadosRow", msg, False)
                Return False
            End Try
        End Function



        ''' <summary>
        ''' Somar os valores de uma coluna
        ''' </summary>
        ''' <param name="ColumnName">Nome da coluna que retorna os valores para efetuar a soma</param>
        ''' <returns></returns>
        Public Function SomarColuna(DataGrid As DataGridView, ColumnName As String) As Double
            ' Adds up the named column over all rows, skipping DBNull cells. Each cell value is
            ' converted implicitly to Double as it is added.
            Dim totalgeral As Double = 0

            For Each DG_Row As DataGridViewRow In DataGrid.Rows
                If Not IsDBNull(DG_Row.Cells(ColumnName).Value) Then totalgeral += DG_Row.Cells(ColumnName).Value
            Next

            Return totalgeral
        End Function

        Public Function BuscarValor(DataGrid As DataGridView, Chave As String, Optional ValorIfNull As String = "") As String
            ' Finds the row whose field name (the Tag text before any "|") equals Chave exactly,
            ' and reads column 2. If several rows match, the last one wins. An empty result
            ' returns ValorIfNull.
            Dim valor As String = ""

            For Each DG_Row As DataGridViewRow In DataGrid.Rows
                If InStr(DG_Row.Tag, "|") Then
                    If Split(DG_Row.Tag, "|")(0) = Chave Then
                        valor = DG_Row.Cells(2).Value
                    End If
                Else
                    If DG_Row.Tag = Chave Then
                        valor = DG_Row.Cells(2).Value
                    End If
                End If
            Next

            Return If(valor <> "", valor, ValorIfNull)
        End Function

        ''' <summary>
        ''' The direction depends on the grid's current overall SortOrder, not on the column
        ''' clicked. After an ascending sort on any column, clicking another column sorts that one
        ''' descending first. With no sort, or after a descending sort, the click sorts ascending.
        ''' </summary>
        Public Sub Ordenar(DataGrid As DataGridView, e As DataGridViewCellMouseEventArgs)
            If DataGrid.SortOrder = SortOrder.Ascending Then
                DataGrid.Sort(DataGrid.Columns(e.ColumnIndex), System.ComponentModel.ListSortDirection.Descending)
            Else
                DataGrid.Sort(DataGrid.Columns(e.ColumnIndex), System.ComponentModel.ListSortDirection.Ascending)
            End If
        End Sub

        ''' <summary>
        ''' Executa a Ação selecionada
        ''' </summary>
        ''' <param name="Tipo">Exc = Excluir (Pqe. Exclusão)</param>
        ''' <returns></returns>
        Public Function ExecutarAcao(DataGrid As DataGridView, Tipo As String) As Boolean
            ' Only checks whether the action may go ahead: returns True when at least one cell is
            ' selected and, if Tipo contains "Exc", the user answers Yes. The action itself is
            ' left to the caller.
            If DataGrid.SelectedCells.Count = 0 Then
                MsgBox("Nenhum item foi encontrado/selecionado.", MsgBoxStyle.Exclamation)
                Return False
            End If

            If InStr(Tipo, "Exc") Then
                If MsgBox("Confirma exclusão do(s) item(s) selecionado(s)?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                    Return False
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Memoriza campos a partir da valores digitados
        ''' </summary>
        ''' <param name="CampoID"></param>
        ''' <param name="Limpar">Limpar os dados memorizados?</param>
        ''' <param name="ArrayCampos">Nome do(s) campo(s)</param>
        Public Sub MemorizarCampos(DataGrid As DataGridView, CampoID As Windows.Forms.TextBox, Limpar As Boolean, ParamArray ArrayCampos() As String)
            ' CamposValores is the class-level dictionary that RecuperarCampos reads back. Without
            ' Limpar, new values overwrite keys already held and older keys stay.
            If Limpar Then
                CamposValores = New Dictionary(Of String, String)
            End If

            ' Values are captured only while CampoID is disabled, which GravarDados does once a
            ' record has been saved. Keys are stored exactly as passed in ArrayCampos, and rows
            ' are matched without regard to case.
            If CampoID.Enabled = False Then
                For Each campo As String In ArrayCampos
                    For Each row As DataGridViewRow In DataGrid.Rows
                        Dim c As String = ExtrairNomeCampo(row)
                        If LCase(c) = LCase(campo) Then
                            CamposValores(campo) = row.Cells(2).Value
                        End If
                    Next
                Next
            End If
        End Sub

        ''' <summary>
        ''' Recuperar valores memorizados para determinados campos
        ''' </summary>
        ''' <param name="Limpar">Limpar os dados memorizados?</param>
        Public Sub RecuperarCampos(DataGrid As DataGridView, Limpar As Boolean)
            ' Writes each memorized value into column 2 of the row whose field name matches its
            ' key, ignoring case. An empty dictionary does nothing, including the clearing step.
            If CamposValores.Count > 0 Then
                For Each item As KeyValuePair(Of String, String) In CamposValores
                    For Each dataRow As DataGridViewRow In DataGrid.Rows
                        Dim campo As String = ExtrairNomeCampo(dataRow)

                        If LCase(campo) = LCase(item.Key) Then
                            dataRow.Cells(2).Value = item.Value
                        End If
                    Next
                Next

                If Limpar Then
                    CamposValores = New Dictionary(Of String, String)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Marcar em negrito os campos que serão obrigatórios no preenchimento
        ''' </summary>
        ''' <param name="dt">DataTable da tabela no banco de dados que possui campos obrigatórios (NotNull)</param>
        Public Sub MarcarCamposObrigatorios(DataGrid As DataGridView, dt As DataTable)
            ' The first column of each row in dt is taken as the field name. Each matching grid
            ' row gets "*" appended to its label in column 0 and its value cell tinted
            ' (255,255,200). Calling this twice on the same grid gives "**".
            If dt.Rows.Count > 0 Then
                For Each row As DataRow In dt.Rows
                    For Each DataRow As DataGridViewRow In DataGrid.Rows
                        Dim Campo As String = ExtrairNomeCampo(DataRow)

                        If LCase(Campo) = LCase(row(0)) Then
                            ' CAMPO OBRIGATÓRIO (Colocar asterisco no Label) (<> de NULL NO BANCO DE DADOS E <> AUTO_INCREMENT)
                            DataRow.Cells(0).Value += "*"
                            DataRow.Cells(2).Style.BackColor = Color.FromArgb(255, 255, 200)
                        End If
                    Next
                Next
            End If
        End Sub

#End Region

    End Class
#End Region

#Region "clsTableLayoutPanel"
    Partial Public Class clsTableLayoutPanel

        Public Sub New()

        End Sub


        ''' <summary>
        ''' Runs only on an empty table, so calling it again adds no duplicate labels. Each entry
        ''' reads "Nome,Texto,Coluna", "Nome,Coluna" or just "Nome"; with just a name, the loop
        ''' index is used as the column. Every entry gets a regular caption label "Lb"+name in row 0
        ''' and a bold value label in row 1 that starts at "0,00". For example, "Frete,Frete
        ''' total,3" places the caption "Frete total" in column 3, row 0. An empty font name falls
        ''' back to Verdana, and size 0 falls back to 8.
        ''' </summary>
        Public Sub MontarTableTotal(Table As TableLayoutPanel, FontName As String, FontSize As Single, ParamArray colunas() As String)
            Dim parea As String

            If FontName = "" Then FontName = "Verdana"
            If FontSize = 0 Then FontSize = 8

            If Table.Controls.Count = 0 Then
                For i As Integer = 0 To UBound(colunas)
                    Dim vet() As String = Split(colunas(i), ",") ' (Nome,Texto,NumeroColuna)
                    ' The label name comes from the first part after RetiraPontos and
                    ' RetiraAcentos, with spaces then removed, so callers find the value label by
                    ' the first part, not the caption.
                    parea = Replace(objFuncoes.RetiraAcentos(objFuncoes.RetiraPontos(vet(0), False)), " ", "")

                    If UBound(vet) >= 2 Then
                        Table.Controls.Add(New Label With {.Font = New System.Drawing.Font(FontName, FontSize, FontStyle.Regular), .Name = "Lb" & parea, .Text = vet(1), .TextAlign = ContentAlignment.MiddleRight, .Dock = DockStyle.Fill, .BackColor = Color.Transparent}, vet(2), 0)
                        Table.Controls.Add(New Label With {.Font = New System.Drawing.Font(FontName, FontSize, FontStyle.Bold), .Name = parea, .Text = "0,00", .TextAlign = ContentAlignment.MiddleRight, .Dock = DockStyle.Fill, .BackColor = Color.Transparent}, vet(2), 1)
                    ElseIf UBound(vet) >= 1 Then
                        Table.Controls.Add(New Label With {.Font = New System.Drawing.Font(FontName, FontSize, FontStyle.Regular), .Name = "Lb" & parea, .Text = vet(0), .TextAlign = ContentAlignment.MiddleRight, .Dock = DockStyle.Fill, .BackColor = Color.Transparent}, vet(1), 0)
                        Table.Controls.Add(New Label With {.Font = New System.Drawing.Font(FontName, FontSize, FontStyle.Bold), .Name = parea, .Text = "0,00", .TextAlign = ContentAlignment.MiddleRight, .Dock = DockStyle.Fill, .BackColor = Color.Transparent}, vet(1), 1)
                    Else
                        Table.Controls.Add(New Label With {.Font = New System.Drawing.Font(FontName, FontSize, FontStyle.Regular), .Name = "Lb" & parea, .Text = vet(0), .TextAlign = ContentAlignment.MiddleRight, .Dock = DockStyle.Fill, .BackColor = Color.Transparent}, i, 0)
                        Table.Controls.Add(New Label With {.Font = New System.Drawing.Font(FontName, FontSize, FontStyle.Bold), .Name = parea, .Text = "0,00", .TextAlign = ContentAlignment.MiddleRight, .Dock = DockStyle.Fill, .BackColor = Color.Transparent}, i, 1)
                    End If
                Next
            End If
        End Sub

    End Class
#End Region

End Class
