' Helpers that fill a WinForms DataGridView from a DataTable or an SQL query and format its cells
' by short text codes. The codes ("N0" to "N5", "DT", "DH", "TX…", combo codes, "IM") are stored
' in each cell's Style.Tag, either copied from the column's default style by
' FormatarCelulasbyHeader or set by FormatarCelula. ValidarCelulas, ValidarFormato and
' EditingControlShowing later read that Tag to fix values or set up the editing control. So a row
' has to be formatted before it is validated or edited. A header cell Tag of "TE" marks a column
' as editable.
Imports Torronex.FrameworkVB.clsControles

Partial Public Class clsControles

    Partial Public Class clsDataGridView

        ''' <summary>
        ''' Only the font is copied into a new style, so it replaces the whole
        ''' ColumnHeadersDefaultCellStyle and drops any earlier header colours or alignment. The
        ''' RowTemplate font applies to rows added after this call.
        ''' </summary>
        Public Sub AjustarFonte(ByVal DataGrid As DataGridView, ByVal FonteHeader As Font, ByVal FonteItens As Font)
            Dim objStyle As New System.Windows.Forms.DataGridViewCellStyle
            'Ajusta a Fonte do Header
            objStyle.Font = FonteHeader
            DataGrid.ColumnHeadersDefaultCellStyle = objStyle
            'Ajusta a Fonte da lista
            DataGrid.RowTemplate.DefaultCellStyle.Font = FonteItens
        End Sub

        ''' <summary>
        ''' The DataRow's ItemArray is added by position, so the DataTable's column order must match
        ''' the grid's columns. Each new row then takes its Tag, format and read-only state from its
        ''' column header.
        ''' </summary>
        Public Sub AdicionarDados(ByVal DataGrid As DataGridView, ByVal dt As DataTable, Optional ByVal LimparLista As Boolean = True)
            ' The clear runs outside the Try, so an error here is not logged by GravarLogEx.
            If LimparLista Then DataGrid.Rows.Clear()
            Try
                If dt.Rows.Count > 0 Then
                    For Each dataRow As DataRow In dt.Rows
                        DataGrid.Rows.Add(dataRow.ItemArray)
                        FormatarCelulasbyHeader(DataGrid.Rows(DataGrid.RowCount - 1))
                    Next
                End If
            Catch ex As Exception
                objFuncoes.GravarLogEx("DataGridView", "AdicionarDados", ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Same loading as the DataTable overload, but the table comes from Conexao.AbrirSQL. The
        ''' Using block disposes it once the rows are copied.
        ''' </summary>
        Public Sub AdicionarDados(ByVal DataGrid As DataGridView, ByVal Conexao As clsConexao, ByVal SQL As String, Optional ByVal LimparLista As Boolean = True)
            If LimparLista Then DataGrid.Rows.Clear()
            Try
                Using dt As DataTable = Conexao.AbrirSQL(SQL, True, False)
                    If dt.Rows.Count > 0 Then
                        For Each dataRow As DataRow In dt.Rows
                            DataGrid.Rows.Add(dataRow.ItemArray)
                            FormatarCelulasbyHeader(DataGrid.Rows(DataGrid.RowCount - 1))
                        Next
                    End If
                End Using
            Catch ex As Exception
                objFuncoes.GravarLogEx("DataGridView", "AdicionarDados", ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Only the listed column indices are checked. Tags starting with "N" turn non-numeric or
        ''' Nothing values into 0. "DT" values of exactly six characters are first split into
        ''' two-digit groups, so "010524" becomes "01/05/24". If IsDate then rejects the text, or it
        ''' is under 8 characters, it is blanked. DBNull dates are left alone.
        ''' </summary>
        Public Sub ValidarCelulas(ByVal DataRow As DataGridViewRow, ByVal ParamArray Indices() As Integer)
            'Valida as celular com base no Tag
            '1) Numérico
            '2) Data
            '3) String
            Dim Cell As DataGridViewCell
            Try
                For Idx As Integer = 0 To Indices.Count - 1
                    Cell = DataRow.Cells(Indices(Idx))
                    ' Strings.Left on the first character makes any Tag such as "N0" or "N5" count
                    ' as numeric.
                    If Strings.Left(Cell.Style.Tag, 1) = "N" Then
                        If Not IsNumeric(Cell.Value) Or IsNothing(Cell.Value) Then
                            Cell.Value = 0
                        End If
                    ElseIf Cell.Style.Tag = "DT" Then
                        If Not IsDBNull(Cell.Value) Then
                            If Len(Cell.Value) = 6 Then Cell.Value = Strings.Left(Cell.Value, 2) & "/" & Strings.Mid(Cell.Value, 3, 2) & "/" & Strings.Right(Cell.Value, 2)
                            If Not IsDate(Cell.Value) Or Len(Cell.Value) < 8 Then
                                Cell.Value = ""
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                objFuncoes.GravarLogEx("DataGridView", "ValidarCelulas", ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Called from a CellFormatting handler, this changes only the displayed e.Value, not the
        ''' stored cell value. "N1" only replaces non-numeric values with 0. "N0" and "N2" to "N5"
        ''' also turn numeric values into text using the cell style's Format string.
        ''' </summary>
        Public Sub ValidarFormato(ByVal e As DataGridViewCellFormattingEventArgs)
            'Valida as celular com base no Tag
            '1) Numérico
            '2) Data
            '3) String
            Dim Conteudo As Object
            Try
                Conteudo = e.CellStyle.Tag
                If Conteudo = "N1" Then
                    If Not IsNumeric(e.Value) Or IsNothing(e.Value) Then e.Value = 0
                ElseIf Conteudo = "N0" Or Conteudo = "N2" Or Conteudo = "N3" Or Conteudo = "N4" Or Conteudo = "N5" Then
                    If Not IsNumeric(e.Value) Or IsNothing(e.Value) Then
                        e.Value = 0
                    Else
                        ' CDbl followed by Format applies the style's Format string, for example
                        ' "N2" giving two decimals. The result is a String, not a number.
                        e.Value = Format(CDbl(e.Value), e.CellStyle.Format)
                    End If
                ElseIf Conteudo = "DT" Then
                    If Not IsDBNull(e.Value) Then
                        ' The same 8-character limit as ValidarCelulas, so its "dd/MM/yy" text is kept.
                        If Not IsDate(e.Value) Or Len(e.Value) < 8 Then
                            e.Value = ""
                        End If
                    End If
                End If
            Catch ex As Exception
                objFuncoes.GravarLogEx("DataGridView", "ValidarFormato", ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Copies the column's default Tag, and its Format when it is not empty, onto every cell of
        ''' the row. Each cell in a header column tagged "TE" becomes editable with a white
        ''' background. Every other cell becomes read-only in WhiteSmoke.
        ''' </summary>
        Public Sub FormatarCelulasbyHeader(ByVal DataRow As DataGridViewRow)
            'Reaquestra o formato armazenado no Header.Style.Tag as o impacto performático será muito alto, sobretudo em grids com mais de 10 mil linhas

            'Se ele tem células, faz o processkamento, senão é 0, apenas a linha de totais onde ninguém coloca nada 
            If DataRow.Cells.Count = 0 Then
                Exit Sub
            Else
                For Each Cell As DataGridViewCell In DataRow.Cells
                    Cell.Style.Tag = Cell.OwningColumn.DefaultCellStyle.Tag
                    If Not Cell.OwningColumn.DefaultCellStyle.Format = "" Then Cell.Style.Format = Cell.OwningColumn.DefaultCellStyle.Format
                    If Cell.OwningColumn.HeaderCell.Tag = "TE" Then
                        Cell.ReadOnly = False
                        Cell.Style.BackColor = Color.White
                    Else
                        Cell.ReadOnly = True
                        Cell.Style.BackColor = Color.WhiteSmoke
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Counts rows whose first column equals True. The function's return variable starts at 0
        ''' and is increased once per checked row.
        ''' </summary>
        Public Function ContarCheckBox(ByVal DataGrid As DataGridView) As Integer
            For Each Linha As DataGridViewRow In DataGrid.Rows
                If Linha.Cells(0).Value = True Then ContarCheckBox = ContarCheckBox + 1
            Next
        End Function

        ''' <summary>
        ''' For each row, reads the "Tipo", "Opcoes" and "Valor" columns by name. Tipo is passed to
        ''' FormatarCelula as the format code and Opcoes as its list or value. A non-empty Valor
        ''' then overwrites the cell. For example, Tipo "CB", Opcoes "A;B", Valor "B" gives a combo
        ''' with items A and B, shown as B.
        ''' </summary>
        Public Sub FormatarCelulasByTipo(ByVal DataGrid As DataGridView, ByVal Indice As Integer)
            Dim Tipo, Opcoes, Valor As String

            Tipo = ""
            Opcoes = ""
            Valor = ""

            ' The three variables are set outside the loop. If a column is missing, the value from
            ' the previous row is reused.
            For Each dataRow As DataGridViewRow In DataGrid.Rows
                For Each Column As DataGridViewColumn In DataGrid.Columns
                    If Column.Name = "Tipo" Then
                        Tipo = dataRow.Cells(Column.Index).Value
                    ElseIf Column.Name = "Opcoes" Then
                        Opcoes = dataRow.Cells(Column.Index).Value
                    ElseIf Column.Name = "Valor" Then
                        Valor = dataRow.Cells(Column.Index).Value
                    End If
                Next
                FormatarCelula(dataRow, Indice, Tipo, Opcoes)
                If Not Valor = "" Then dataRow.Cells(Indice).Value = Valor
            Next

        End Sub

        ''' <summary>
        ''' Sets the cell's Tag, format, alignment or cell type from the code in Formato. For text,
        ''' combo, printer, image and "RG" codes, it replaces the cell object itself at Indice.
        ''' </summary>
        Public Sub FormatarCelula(ByVal DataRow As DataGridViewRow, ByVal Indice As Integer, ByVal Formato As String, Optional ByVal Valor As String = "", Optional ByVal Tamanho As Integer = 0)
            Select Case Formato
                Case "N0", "N1" 'Numérico com separador
                    DataRow.Cells(Indice).Style.Tag = Formato
                    DataRow.Cells(Indice).Style.Format = Formato
                    DataRow.Cells(Indice).Style.Alignment = DataGridViewContentAlignment.MiddleRight
                    If Not Valor = "" Then DataRow.Cells(Indice).Value = Valor
                Case "N2", "N3", "N4", "N5" 'Numérico
                    DataRow.Cells(Indice).Style.Tag = Formato
                    DataRow.Cells(Indice).Style.Format = Formato
                    DataRow.Cells(Indice).Style.Alignment = DataGridViewContentAlignment.MiddleRight
                    If Not Valor = "" Then DataRow.Cells(Indice).Value = Valor
                Case "DT"
                    DataRow.Cells(Indice).Style.Tag = Formato
                    DataRow.Cells(Indice).Style.Format = "dd/MM/yy"
                    If Not Valor = "" Then DataRow.Cells(Indice).Value = Valor
                Case "DH"
                    DataRow.Cells(Indice).Style.Tag = Formato
                    DataRow.Cells(Indice).Style.Format = "dd/MM/yy HH:mm"
                    If Not Valor = "" Then DataRow.Cells(Indice).Value = Valor
                Case "RG" 'Apenas Exibição
                    ' InStr returns a position, so any "_" in Valor counts as true. Without one,
                    ' the "RG" case changes nothing.
                    If InStr(Valor, "_") Then 'Escondida
                        Dim valueCell As New DataGridViewTextBoxCell
                        valueCell.Style.Tag = Formato
                        DataRow.Cells(Indice) = valueCell
                        DataRow.Cells(Indice).Tag = Valor
                        DataRow.Cells(Indice).ReadOnly = True
                    End If
                Case "TX", "TXU", "TXL", "TXB", "TXM", "TXP"
                    Dim valueCell As New DataGridViewTextBoxCell
                    valueCell.Style.Tag = Formato
                    ' With Tamanho 0 or below, MaxInputLength keeps the DataGridViewTextBoxCell
                    ' default.
                    If Tamanho > 0 Then
                        valueCell.MaxInputLength = Tamanho
                    End If
                    DataRow.Cells(Indice) = valueCell
                    DataRow.Cells(Indice).Value = Valor
                    If Formato = "TXM" Then
                        valueCell.Style.WrapMode = DataGridViewTriState.True
                        ' Multiline text also makes the whole row 75 pixels tall so the wrapped
                        ' text is visible.
                        DataRow.Height = 75
                    ElseIf Formato = "TXB" Then
                        valueCell.ReadOnly = True
                        valueCell.Style.BackColor = Color.WhiteSmoke
                    End If
                    If InStr(DataRow.Cells(0).Value, "*") Then
                        DataRow.Cells(Indice).Style.BackColor = Color.FromArgb(255, 255, 200)
                    End If
                Case "CB", "CT", "CN", "CboLst", "CboTxt", "Lista", "Opcao" 'ComboBox
                    Dim valueCell As New DataGridViewComboBoxCell
                    Dim Separador As String
                    Dim Conteudo() As String

                    valueCell.Style.Tag = Formato
                    ' ";" wins whenever it appears. "A;B,C" splits into "A" and "B,C", and "A,B"
                    ' splits on the comma into "A" and "B".
                    Separador = IIf(InStr(Valor, ";"), ";", ",")
                    Conteudo = Strings.Split(Valor, Separador)
                    valueCell.Items.AddRange(Conteudo.ToArray)

                    valueCell.FlatStyle = FlatStyle.Flat
                    DataRow.Cells(Indice) = valueCell
                    DataRow.Cells(Indice).Tag = Valor
                    ' "CB", "CboLst" and "CN" preselect the first item. The other combo codes
                    ' start empty. The full option string stays in the cell Tag.
                    If Formato = "CB" Or Formato = "CboLst" Then
                        DataRow.Cells(Indice).Value = valueCell.Items(0)
                    ElseIf Formato = "CN" Then
                        DataRow.Cells(Indice).Value = valueCell.Items(0)
                    End If
                Case "CboPrn" 'Lista de Impressoras
                    Dim valueCell As New DataGridViewComboBoxCell
                    valueCell.Style.Tag = Formato
                    ' The leading empty item lets the user choose no printer. The items that
                    ' follow are the names from InstalledPrinters.
                    valueCell.Items.Add("")
                    For Each strPrinters As Object In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                        valueCell.Items.Add(strPrinters)
                    Next
                    valueCell.FlatStyle = FlatStyle.Flat 'Ocultas as setas até clicar
                    DataRow.Cells(Indice) = valueCell
                    DataRow.Cells(Indice).Tag = Valor
                Case "IM"
                    Dim valueCell = New DataGridViewImageCell
                    valueCell.Style.Tag = Formato
                    DataRow.Cells(Indice) = valueCell
                    DataRow.Height = 75
            End Select
            ' A "*" anywhere in the first column's value marks the row. The formatted cell gets a
            ' pale yellow background, whatever its code.
            If InStr(DataRow.Cells(0).Value, "*") Then
                DataRow.Cells(Indice).Style.BackColor = Color.FromArgb(255, 255, 200)
            End If

        End Sub

        ''' <summary>
        ''' After adding and formatting a new row, Indice returns, through ByRef, the index of the
        ''' first row whose second column is null or empty. If none is found, the caller's value
        ''' stays unchanged.
        ''' </summary>
        Public Sub AdicionarLinha(ByVal DataGrid As DataGridView, Optional ByRef Indice As Integer = 0)
            DataGrid.Rows.Add()
            FormatarCelulasbyHeader(DataGrid.Rows(DataGrid.RowCount - 1))

            For Each Linha As DataGridViewRow In DataGrid.Rows
                If String.IsNullOrEmpty(Linha.Cells(1).Value) Then
                    Indice = Linha.Index
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Each entry in Celulas describes one column by position. Text with no "|" is a fixed,
        ''' read-only value. With "|", four parts are type, format, length and value, so
        ''' "TE|TXU|20|ABC" gives an editable upper-case cell limited to 20 characters. Three parts
        ''' drop the length. Two parts take the type from the column header Tag, as in "N2|10". It
        ''' returns the new row, or Nothing after logging an error.
        ''' </summary>
        Public Function AdicionarLinha(ByVal DataGrid As DataGridView, ByVal DataRowTag As String, ByVal ParamArray Celulas() As String) As DataGridViewRow
            Dim Campos() As String
            Dim Formato As String
            Dim Valor As String
            Dim Tipo As String 'Tabela, Textbox, Lookup, ComboBox, CheckBox e Imagem, qualquer outro é Fixo
            Dim Tamanho As Integer

            Campos = Nothing
            Formato = ""
            Valor = ""
            Tipo = ""

            Try
                DataGrid.Rows.Add()
                Dim DataRow As DataGridViewRow = DataGrid.Rows(DataGrid.RowCount - 1)
                DataRow.Tag = DataRowTag
                For Idx As Integer = 0 To UBound(Celulas)
                    If InStr(Celulas(Idx), "|") Then
                        Campos = Strings.Split(Celulas(Idx), "|")
                        If Not UBound(Campos) < 3 Then
                            Tipo = Campos(0) 'Um campo textbox nunca vai ter esse valor setado, os TE, para evitar confusão tem a opção TB que aceita referência
                            Formato = Campos(1)
                            ' The length part is converted implicitly from text. A non-numeric
                            ' part throws and ends in the Catch below.
                            Tamanho = Campos(2)
                            Valor = Campos(3)
                        ElseIf Not UBound(Campos) < 2 Then
                            Tipo = Campos(0)
                            Formato = Campos(1)
                            Valor = Campos(2)
                        Else
                            Tipo = DataRow.Cells(Idx).OwningColumn.HeaderCell.Tag
                            Formato = Campos(0)
                            Valor = Campos(1)
                        End If
                        ' "TB" is the only type that makes the cell read-only. Any other type,
                        ' including one read from the header, leaves it editable in white.
                        If Tipo = "TB" Then
                            DataRow.Cells(Idx).ReadOnly = True
                            DataRow.Cells(Idx).Style.BackColor = Color.WhiteSmoke
                        Else
                            DataRow.Cells(Idx).ReadOnly = False
                            DataRow.Cells(Idx).Style.BackColor = Color.White
                        End If
                        ' The handler applies the TXU, TXL, TXP and CT behaviour when the cell's
                        ' editor opens.
                        AddHandler DataGrid.EditingControlShowing, AddressOf EditingControlShowing
                        FormatarCelula(DataRow, Idx, Formato, Valor, Tamanho)
                    Else
                        DataRow.Cells(Idx).ReadOnly = True 'Evitar remover valor fixo
                        DataRow.Cells(Idx).Style.BackColor = Color.WhiteSmoke
                        DataRow.Cells(Idx).Value = Celulas(Idx)
                    End If
                Next
                Return DataRow
            Catch ex As Exception
                objFuncoes.GravarLogEx("DataGridView", "AdicionarItem", ex, True)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Values are set by position through SetValues after the header-based formatting. Extra
        ''' values beyond the row's cell count are ignored by SetValues.
        ''' </summary>
        Public Sub AdicionarLinhaValores(ByVal DataGrid As DataGridView, ByVal DataRowTag As String, ByVal ParamArray Values() As Object)
            DataGrid.Rows.Add()
            FormatarCelulasbyHeader(DataGrid.Rows(DataGrid.RowCount - 1))
            DataGrid.Rows(DataGrid.RowCount - 1).SetValues(Values)
            DataGrid.Rows(DataGrid.RowCount - 1).Tag = DataRowTag
        End Sub

        ''' <summary>
        ''' e.CellStyle.Tag carries the code that FormatarCelula or FormatarCelulasbyHeader stored.
        ''' Upper, lower and password codes expect a TextBox editor, and "CT" expects a ComboBox,
        ''' which it makes typeable with autocomplete from its items.
        ''' </summary>
        Private Sub EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs)
            'carregar os valores das linhas aqui é muito lento
            If e.CellStyle.Tag = "TXU" Then
                CType(e.Control, TextBox).CharacterCasing = CharacterCasing.Upper
            ElseIf e.CellStyle.Tag = "TXL" Then
                CType(e.Control, TextBox).CharacterCasing = CharacterCasing.Lower
            ElseIf e.CellStyle.Tag = "TXP" Then
                CType(e.Control, TextBox).PasswordChar = "*"c
            ElseIf e.CellStyle.Tag = "CT" Then
                CType(e.Control, ComboBox).DropDownStyle = ComboBoxStyle.DropDown
                CType(e.Control, ComboBox).AutoCompleteSource = AutoCompleteSource.ListItems
                CType(e.Control, ComboBox).AutoCompleteMode = AutoCompleteMode.Append
            End If
        End Sub

        ''' <summary>
        ''' Passes the table returned by Conexao.AbrirSQL, with the same arguments used in
        ''' AdicionarDados, to the DataTable overload of LinkarDados.
        ''' </summary>
        Public Sub LinkarDados(ByVal DataGrid As DataGridView, ByVal Conexao As clsConexao, ByVal SQL As String)
            LinkarDados(DataGrid, Conexao.AbrirSQL(SQL, True, False))
        End Sub

    End Class


End Class
