Imports System.Data.SqlClient

Imports System.IO

Imports System.Windows.Forms
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Drawing
Imports DGV = System.Windows.Forms.DataGridView

Partial Public Class clsControles

#Region "clsDataGridView"
    Partial Public Class clsDataGridView
        ''' <summary>
        ''' Fills column 2 of each grid row from the first row of dt only, matching the row's Tag
        ''' (the text before any "|") to a column name of dt.
        ''' </summary>
        Public Sub LinkarDados(ByVal DataGrid As DataGridView, ByVal dt As DataTable)
            Try
                ' Column 2 is blanked on every row first, so an empty table leaves all values
                ' empty and rows with no matching column stay empty.
                For Each Row As DataGridViewRow In DataGrid.Rows
                    Row.Cells(2).Value = ""
                Next

                If dt.Rows.Count > 0 Then
                    For Each Row As DataGridViewRow In DataGrid.Rows
                        Row.Cells(2).Value = ""
                        Dim Campo As String
                        ' IIf evaluates both branches, but Split of a Tag without "|" just returns
                        ' the whole text, so a Tag "Cliente|x" gives the field "Cliente" and
                        ' "Cliente" gives the same.
                        Campo = IIf(InStr(CStr(Row.Tag), "|"), Split(CStr(Row.Tag), "|")(0), Row.Tag)
                        ' Rows whose field is not a column of dt are skipped and keep the blank
                        ' from the first loop.
                        If dt.Rows(0).Table.Columns.Contains(Campo) Then
                            If Not IsDBNull(dt.Rows(0).Item(Campo)) Then
                                SetarDadosCell(Row.Cells(2), dt.Rows(0).Item(Campo))
                            Else
                                ' For a null field, image cells get Nothing, which clears the
                                ' image. Date cells also get Nothing, which IsDate rejects, so
                                ' they keep the blank. Every other format receives an empty
                                ' string.
                                If Row.Cells(2).Style.Tag = "IM" Then
                                    SetarDadosCell(Row.Cells(2), Nothing)
                                ElseIf Row.Cells(2).Style.Tag = "DT" Then
                                    SetarDadosCell(Row.Cells(2), Nothing)
                                Else
                                    SetarDadosCell(Row.Cells(2), "")
                                End If
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                objFuncoes.GravarLogEx("DataGridView", "LinkarDados", ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Writes Valor into column 2 of every row whose field name (the Tag before "|") equals
        ''' CampoBusca, ignoring case, so "cliente" also matches a row tagged "Cliente|x".
        ''' </summary>
        Public Sub SetarDadosRow(ByVal DataGrid As DataGridView, ByVal CampoBusca As String, ByVal Valor As String)
            Try
                For Each Row As DataGridViewRow In DataGrid.Rows
                    Dim Campo As String
                    Campo = IIf(InStr(CStr(Row.Tag), "|"), Split(CStr(Row.Tag), "|")(0), Row.Tag)
                    If LCase(Campo) = LCase(CampoBusca) Then
                        SetarDadosCell(Row.Cells(2), Valor)
                    End If
                Next
            Catch ex As Exception
                objFuncoes.GravarLogEx("DataGridView", "SetarDadosRow", ex, True)
            End Try
        End Sub

#Region "SetTexto"
        ''' <summary>
        ''' Converts Valor by the cell's own Style.Tag, as set by FormatarCelula or copied from the
        ''' column by FormatarCelulasbyHeader; a Tag matching no branch leaves the cell unchanged.
        ''' </summary>
        Private Sub SetarDadosCell(ByVal celula As DataGridViewCell, ByVal Valor As Object)
            Try
                'Retornar Dado
                Dim AtributoValor As Object = celula.Style.Tag
                If AtributoValor = "TX" Or AtributoValor = "TXU" Or AtributoValor = "TXL" Or AtributoValor = "TXB" Or AtributoValor = "TXM" Then
                    celula.Value = CStr(Valor)
                ElseIf AtributoValor = "N0" Or AtributoValor = "N1" Then
                    celula.Value = CStr(Valor)
                ElseIf AtributoValor = "N2" Then
                    ' N2 to N5 are stored as formatted text, not numbers, with the current
                    ' culture's separators; with comma grouping, N2 and 1234.5 give "1,234.50". A
                    ' value CDec cannot convert, such as an empty string, ends in the Catch.
                    celula.Value = Format(CDec(Valor), "#,##0.00")
                ElseIf AtributoValor = "N3" Then
                    celula.Value = Format(CDec(Valor), "#,###0.000")
                ElseIf AtributoValor = "N4" Then
                    celula.Value = Format(CDec(Valor), "#,#####.0000")
                ElseIf AtributoValor = "N5" Then
                    celula.Value = Format(CDec(Valor), "#,#####.00000")
                ElseIf AtributoValor = "CB" Then
                    ' For CB the value is an item index: 1 selects the second item, and an index
                    ' at or past the item count leaves the cell unchanged.
                    If CInt(Valor) < CType(celula, DataGridViewComboBoxCell).Items.Count Then
                        celula.Value = CType(celula, DataGridViewComboBoxCell).Items(CInt(Valor))
                    End If
                ElseIf AtributoValor = "CT" Then
                    ' CT keeps the value only when it is already one of the list items, so text
                    ' outside the list leaves the previous value.
                    If CType(celula, DataGridViewComboBoxCell).Items.Contains(Valor) Then
                        celula.Value = Valor.ToString
                    End If
                ElseIf AtributoValor = "CN" Then
                    ' CN items are "code-description" pairs, and Valor is compared with the text
                    ' before the first "-", so "2" selects "2-Beta". The loop does not stop at a
                    ' match, so with duplicate codes the last one wins; i tracks the item
                    ' position.
                    Dim i As Integer = 0
                    For Each val As Object In CType(celula, DataGridViewComboBoxCell).Items()
                        If InStr(val, "-") Then
                            If Valor = Split(val.ToString, "-")(0) Then
                                celula.Value = CType(celula, DataGridViewComboBoxCell).Items(i)
                            End If
                        End If
                        i += 1
                    Next
                ElseIf AtributoValor = "DT" Then
                    ' Values IsDate rejects, Nothing included, leave the cell as it is. Dates get
                    ' a four-digit year here, unlike the "dd/MM/yy" format FormatarCelula sets.
                    If IsDate(Valor) Then
                        celula.Value = Format(CDate(Valor), "dd/MM/yyyy")
                    End If
                ElseIf AtributoValor = "RG" Then
                    ' RG ignores empty and "0", so a missing or zero value never overwrites the
                    ' cell.
                    If CStr(Valor) <> "" And CStr(Valor) <> "0" Then celula.Value = CStr(Valor)
                ElseIf AtributoValor = "IM" Then
                    If Not IsDBNull(Valor) And Not IsNothing(Valor) Then
                        ' The bytes are read as an encoded image. The stream is left open because
                        ' Image.FromStream needs it for the image's lifetime.
                        Dim ms As New MemoryStream(CType(Valor, Byte()))
                        Dim imge As Image = Image.FromStream(ms)
                        celula.Value = imge
                    Else
                        celula.Value = Nothing
                    End If
                End If
            Catch ex As Exception
                objFuncoes.GravarLogEx("DataGridView", "SetarDadosCell", ex, True)
            End Try
        End Sub
#End Region

#Region "GravarDados"
        ''' <summary>Gravar dados do grid</summary>
        ''' <param name="DataGrid">Objeto do DataGrid que será passado para pegar os dados</param>
        ''' <param name="Conexao">Objeto da conexao para poder gravar os dados</param>
        ''' <param name="Tabela">Tabela principal onde sera realizada a gravacao</param>
        ''' <param name="Condicao">Condicao principal para gravar os dados</param>
        ''' <param name="CamposValores">Campos e Valores que serao gravados</param>
        Public Sub GravarDadosGrid(ByVal DataGrid As DataGridView, ByVal Conexao As clsConexao, ByVal Tabela As String, ByVal Condicao As String, ByVal ParamArray CamposValores As String())
            ' Campos and Valores build the column and value lists of an INSERT, csCampos the
            ' "field=value" list of an UPDATE, and Condicoes the row's WHERE terms; all four are
            ' cleared after each row.
            Dim Campos As String = ""
            Dim Valores As String = ""
            Dim csCampos As String = ""
            Dim Condicoes As String = ""
            Dim Valor As String = ""
            Dim csSql As String = ""
            Try
                ' EndEdit commits the cell being edited, so a value still being typed is saved
                ' too.
                DataGrid.EndEdit()
                For Each Row As DataGridViewRow In DataGrid.Rows
                    If DataGrid.Name = "GridItens" Then
                        Row.Cells(3).Style.ForeColor = Color.Black
                    End If

                    ' Only rows with a value in column 1 build field lists; other rows reach the
                    ' statement checks with empty lists and run no SQL.
                    If Not String.IsNullOrEmpty(Row.Cells(1).Value) Then
                        For Each Cell As DataGridViewCell In Row.Cells
                            'Atencao este 0 contém o campo chave 
                            If CStr(Cell.OwningColumn.Tag) = CStr(Row.Cells(0).OwningColumn.Tag) Then
                                ' A column whose Tag equals column 0's Tag is the key. A
                                ' non-empty, non-zero key assigns Condicoes rather than appending
                                ' to it, so key 12 under Tag "ID" gives "ID=12". An empty or "0"
                                ' key adds no condition.
                                If Not String.IsNullOrEmpty(Cell.Value) And Cell.Value <> "0" Then
                                    Condicoes = Cell.OwningColumn.Tag & "=" & objFuncoes.sqlNumber(Cell.Value, 0)
                                End If
                            Else
                                ' The column Tag is the database field name, so columns with an
                                ' empty Tag are not saved.
                                If Cell.OwningColumn.Tag <> "" Then
                                    Campos = objFuncoes.Concat(Campos, Cell.OwningColumn.Tag, ",")
                                    ' The save format comes from the column's
                                    ' DefaultCellStyle.Tag, not the cell's Style.Tag that
                                    ' SetarDadosCell reads.
                                    Dim AtributoValor As Object = Cell.OwningColumn.DefaultCellStyle.Tag
                                    If AtributoValor = "TX" Or AtributoValor = "TXU" Or AtributoValor = "TXL" Or AtributoValor = "TXB" Or AtributoValor = "TXM" Then
                                        Valor = objFuncoes.TrataTextoSQL(Cell.Value, 0, False)
                                        csCampos = objFuncoes.Concat(csCampos, Cell.OwningColumn.Tag & "='" & Valor & "'", ",")
                                        Valores = objFuncoes.Concat(Valores, "'" & Valor & "'", ",")
                                    ElseIf AtributoValor = "N0" Then
                                        ' N0 goes through sqlNumber and N1 to N5 through
                                        ' sqlDecimal, and both are written without quotes.
                                        Valor = objFuncoes.sqlNumber(Cell.Value, 0)
                                        csCampos = objFuncoes.Concat(csCampos, Cell.OwningColumn.Tag & "=" & Valor, ",")
                                        Valores = objFuncoes.Concat(Valores, Valor, ",")
                                    ElseIf AtributoValor = "N1" Or AtributoValor = "N2" Or AtributoValor = "N3" Or AtributoValor = "N4" Or AtributoValor = "N5" Then
                                        Valor = objFuncoes.sqlDecimal(Cell.Value)
                                        csCampos = objFuncoes.Concat(csCampos, Cell.OwningColumn.Tag & "=" & Valor, ",")
                                        Valores = objFuncoes.Concat(Valores, Valor, ",")
                                    ElseIf AtributoValor = "CB" Then
                                        ' CB saves the position of the selected item, the reverse
                                        ' of SetarDadosCell's lookup; IndexOf gives -1 when the
                                        ' value is not in the list.
                                        Valor = CType(Cell, DataGridViewComboBoxCell).Value
                                        Valor = CType(Cell, DataGridViewComboBoxCell).Items.IndexOf(Valor)
                                        csCampos = objFuncoes.Concat(csCampos, Cell.OwningColumn.Tag & "=" & Valor, ",")
                                        Valores = objFuncoes.Concat(Valores, Valor, ",")
                                    ElseIf AtributoValor = "CT" Then
                                        Valor = objFuncoes.TrataTextoSQL(Cell.Value, 0, False)
                                        csCampos = objFuncoes.Concat(csCampos, Cell.OwningColumn.Tag & "='" & Valor & "'", ",")
                                        Valores = objFuncoes.Concat(Valores, "'" & Valor & "'", ",")
                                    ElseIf AtributoValor = "CN" Then
                                        ' CN saves only the code before the first "-", so "2-Beta"
                                        ' is written as '2'. A value without "-" adds nothing to
                                        ' the value lists.
                                        If InStr(CType(Cell, DataGridViewComboBoxCell).Value, "-") Then
                                            Valor = objFuncoes.TrataTextoSQL(Split(CType(Cell, DataGridViewComboBoxCell).Value, "-")(0), 0, False)
                                            csCampos = objFuncoes.Concat(csCampos, Cell.OwningColumn.Tag & "='" & Valor & "'", ",")
                                            Valores = objFuncoes.Concat(Valores, "'" & Valor & "'", ",")
                                        End If
                                    ElseIf AtributoValor = "DT" Then
                                        ' A DBNull date is written as Null, and any other value
                                        ' goes through sqlDate.
                                        If Not IsDBNull(Cell.Value) Then
                                            csCampos = objFuncoes.Concat(csCampos, Cell.OwningColumn.Tag & "=" & objFuncoes.sqlDate(Cell.Value), ",")
                                            Valores = objFuncoes.Concat(Valores, objFuncoes.sqlDate(Cell.Value), ",")
                                        Else
                                            csCampos = objFuncoes.Concat(csCampos, Cell.OwningColumn.Tag & "=Null", ",")
                                            Valores = objFuncoes.Concat(Valores, "Null", ",")
                                        End If
                                    ElseIf AtributoValor = "@=" Then
                                        ' Columns tagged "@=", "@N" or "@T" feed the WHERE clause
                                        ' instead of the field lists, joined by " AND ". "@=" adds
                                        ' the cell text as a whole condition; "@N" and "@T" add
                                        ' "Tag=value" as a number or as quoted text.
                                        Condicoes = objFuncoes.Concat(Condicoes, Cell.Value, " AND ")
                                    ElseIf AtributoValor = "@N" Then
                                        Condicoes = objFuncoes.Concat(Condicoes, Cell.OwningColumn.Tag & "=" & objFuncoes.sqlNumber(Cell.Value, 0), " AND ")
                                    ElseIf AtributoValor = "@T" Then
                                        Condicoes = objFuncoes.Concat(Condicoes, Cell.OwningColumn.Tag & "='" & objFuncoes.TrataTextoSQL(Cell.Value, 0, False) & "'", " AND ")
                                    End If


                                End If
                            End If
                        Next

                    End If
                    If Campos <> "" And Valores <> "" Then
                        For x = 0 To UBound(CamposValores)
                            ' "@Ordem" stores the row's 1-based position, so the third row gets
                            ' Ordem=3. Other entries are "Field=Value" pairs split on "=", such as
                            ' "Empresa=1".
                            If CamposValores(x) = "@Ordem" Then
                                Campos = objFuncoes.Concat(Campos, "Ordem", ",")
                                Valores = objFuncoes.Concat(Valores, CStr(Row.Index + 1), ",")
                                csCampos = objFuncoes.Concat(csCampos, "Ordem=" & Row.Index + 1, ",")
                            Else
                                Campos = objFuncoes.Concat(Campos, CamposValores(x).Split("="c)(0), ",")
                                Valores = objFuncoes.Concat(Valores, CamposValores(x).Split("="c)(1), ",")
                                csCampos = objFuncoes.Concat(csCampos, CamposValores(x), ",")
                            End If
                        Next
                    End If


                    ' A row with SET items is updated when Condicao or its own key and "@" terms
                    ' give a WHERE; with both, they are joined, so "Pedido=5" and "ID=12" give
                    ' "WHERE Pedido=5 AND ID=12". The INSERT branch requires an empty Condicao, so
                    ' a save with a Condicao never inserts.
                    If csCampos <> "" And (Condicao <> "" Or Condicoes <> "") Then
                        csSql = "UPDATE " & Tabela & " SET " & csCampos & " WHERE " & Condicao & If(Condicao <> "" And Condicoes <> "", " AND ", "") & Condicoes
                        Conexao.ExecutarSQLEx(csSql, True)
                    ElseIf Campos <> "" And Valores <> "" And Condicao = "" Then
                        ' A row is inserted only while column 0 holds no key. The new key from
                        ' UltimoID is written back to column 0, so a later save of the same grid
                        ' updates that row.
                        If String.IsNullOrEmpty(Row.Cells(0).Value) Then
                            csSql = "INSERT INTO " & Tabela & "(" & Campos & ") VALUES (" & Valores & ")"
                            Conexao.ExecutarSQLEx(csSql, True)
                            Row.Cells(0).Value = Conexao.UltimoID()
                        End If
                    End If
                    ' Clearing here keeps one row's fields and conditions out of the next row's
                    ' statement.
                    Campos = "" : Valores = "" : csCampos = "" : Condicoes = ""
                Next
            Catch ex As Exception
                ' A failure ends the loop, so later rows are not processed; the last SQL text
                ' built is logged after the exception.
                objFuncoes.GravarLogEx("DataGridView", "GravarDadosGrid", ex, True)
                objFuncoes.GravarLog("DataGriView", "GravarDadosGrid", csSql, False)
            End Try
        End Sub
#End Region

    End Class
#End Region

End Class
