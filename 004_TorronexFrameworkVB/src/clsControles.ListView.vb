' Builds WinForms input panels and ListViews from comma-separated column specifications. In the
' TableLayoutPanel class, MontarTableTotalAuto lays out caption/value pairs, and MontarSQL later
' reads the value controls back into a "name=value" list. In the ListView class, AdicionarHeader
' creates the columns and stores each column's format in its Tag. AdicionarItem and AdicionarDados
' then format every cell with the Tag of the matching column, so headers must be built before
' items are added. AdicionarItemGrupo passes its group through the NomeGrupo value, which
' AdicionarItem reads and then resets.
Partial Public Class clsControles

    Partial Public Class clsTableLayoutPanel

        ''' <summary>
        ''' Each spec is "name[,caption]". For spec i, a caption label goes in row Linha and a value
        ''' control one row below, in column ColunaInicio plus the running column counter. The
        ''' method only builds when the table has no controls, so calling it again on a filled table
        ''' adds nothing.
        ''' </summary>
        Public Sub MontarTableTotalAuto(Table As TableLayoutPanel, FontName As String, FontSize As Single, ColunaInicio As Integer, ParamArray colunas() As String)
            'Vai adicionar Label e Text 

            If FontName = "" Then FontName = "Verdana"
            If FontSize = 0 Then FontSize = 8

            Dim Col As Integer = 0
            Dim Coluna As Integer = 0
            Dim Linha As Integer = 0
            Dim strText As String = ""
            Dim strName As String = ""

            If Table.Controls.Count = 0 Then
                For i = 0 To UBound(colunas)

                    Dim campos() As String = Split(colunas(i), ",")
                    ' The cleaned name becomes the value control's Name and its caption gets an
                    ' "Lb" prefix, so MontarSQL can later tell the two apart and use the value
                    ' control's name as the field name.
                    strName = Replace(objFuncoes.RetiraAcentos(objFuncoes.RetiraPontos(campos(0), False)), " ", "")

                    ' With no caption part, the raw first field is shown as the caption.
                    If UBound(campos) >= 1 Then
                        strText = campos(1)
                    Else
                        strText = campos(0)
                    End If

                    Col = ColunaInicio + Coluna
                    Coluna += 1
                    ' A "$" in the name marks an editable money field, which gets a TextBox with
                    ' input filtering. Any other spec gets a read-only bold Label showing "0,00".
                    If InStr(strName, "$") Then
                        strName = strName.Replace("$", "")

                        ' The text colour is red when the name contains ACRESC, FRETE, SEGURO or
                        ' ALIQ in any case, and green otherwise. InStr returns a position, so any
                        ' nonzero match makes the Or true.
                        Dim cor As Color = IIf(InStr(strName.ToUpper, "ACRESC") Or InStr(strName.ToUpper, "FRETE") Or InStr(strName.ToUpper, "SEGURO") Or InStr(strName.ToUpper, "ALIQ"), Color.Red, Color.Green)

                        Table.Controls.Add(New Label With {.Font = New System.Drawing.Font(FontName, FontSize, FontStyle.Regular), .Name = "Lb" & strName, .Text = strText, .TextAlign = ContentAlignment.MiddleRight, .Dock = DockStyle.Fill, .BackColor = Color.Transparent}, Col, 0 + Linha)
                        Table.Controls.Add(New TextBox With {.Font = New System.Drawing.Font(FontName, FontSize, FontStyle.Bold), .Name = strName, .Text = "0,00", .Tag = "$", .TextAlign = HorizontalAlignment.Right, .Dock = DockStyle.Fill, .BorderStyle = BorderStyle.None, .ForeColor = cor, .BackColor = Color.LightYellow}, Col, 1 + Linha)

                        ' The TextBox is found again by the key it was just added with, so two
                        ' specs that clean to the same name would attach both handlers to the
                        ' first control.
                        AddHandler Table.Controls(strName).KeyPress, AddressOf Campo_KeyPressed
                        AddHandler Table.Controls(strName).LostFocus, AddressOf Campo_LostFocus

                    Else
                        Table.Controls.Add(New Label With {.Font = New System.Drawing.Font(FontName, FontSize, FontStyle.Regular), .Name = "Lb" & strName, .Text = strText, .TextAlign = ContentAlignment.MiddleRight, .Dock = DockStyle.Fill, .BackColor = Color.Transparent}, Col, 0 + Linha)
                        Table.Controls.Add(New Label With {.Font = New System.Drawing.Font(FontName, FontSize, FontStyle.Bold), .Name = strName, .Text = "0,00", .TextAlign = ContentAlignment.MiddleRight, .Dock = DockStyle.Fill, .BackColor = Color.Transparent}, Col, 1 + Linha)

                    End If

                    ' The layout wraps once: after the spec at index ColumnCount-1, the counter
                    ' restarts and the pairs move to rows 2 and 3. For example, with ColumnCount
                    ' 4, ColunaInicio 0 and six specs, specs 0 to 3 fill columns 0 to 3 in rows
                    ' 0/1, and specs 4 and 5 fill columns 0 and 1 in rows 2/3. Linha is already 2
                    ' after that, so the check never resets the counter a second time.
                    If i >= Table.ColumnCount - 1 Then
                        If Linha = 0 Then Coluna = 0 : Linha = 2
                    End If

                Next
            End If

        End Sub

        ''' <summary>
        ''' When focus leaves, empty or non-numeric text becomes "0,00". Valid numbers are reparsed
        ''' and shown with thousands grouping and two decimals in the current culture. For example,
        ''' "1234,5" becomes "1.234,50" under a comma-decimal culture.
        ''' </summary>
        Private Sub Campo_LostFocus(sender As Object, e As EventArgs)
            Dim txt As TextBox = sender

            If Not IsNumeric(txt.Text) Or txt.Text = "" Then
                txt.Text = "0,00"
            Else
                txt.Text = String.Format("{0:#,##0.00}", Double.Parse(txt.Text))
            End If
        End Sub

        ''' <summary>
        ''' The field accepts control keys (such as backspace), digits and a single comma. A second
        ''' comma is rejected once the text already has one.
        ''' </summary>
        Private Sub Campo_KeyPressed(sender As Object, e As KeyPressEventArgs)
            If Not Char.IsControl(e.KeyChar) AndAlso Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> "," Then
                e.Handled = True
            ElseIf e.KeyChar = "," Then
                If CType(sender, TextBox).Text.Contains(",") Then
                    e.Handled = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Every control whose name has no "Lb" anywhere and whose text is not empty adds
        ''' Name=sqlDecimal(Text). The pairs are joined with commas in the order of the Controls
        ''' collection. This relies on the naming scheme from MontarTableTotalAuto, where captions
        ''' carry the "Lb" prefix.
        ''' </summary>
        Public Function MontarSQL(Table As TableLayoutPanel) As String
            Dim sql As String = ""

            For Each Item As Control In Table.Controls
                If Item.Text <> "" And InStr(Item.Name, "Lb") = 0 Then
                    sql = objFuncoes.Concat(sql, Item.Name & "=" & objFuncoes.sqlDecimal(Item.Text), ",")
                End If
            Next

            Return sql
        End Function

    End Class

    Partial Public Class clsListView

        ''' <summary>
        ''' Each spec is "caption,width,format[,align]". The list is cleared first, removing items,
        ''' columns and groups. Column 0 is a placeholder: a 25-wide "V" column when checkboxes are
        ''' on, otherwise zero width. It becomes 35 wide when a SmallImageList is set. Total adds up
        ''' the fixed widths so that one zero-width column can take the remaining space.
        ''' </summary>
        Public Sub AdicionarHeader(Lista As ListView, ParamArray colunas() As String)
            SetDoubleBuffering(Lista, True)

            Lista.Clear()
            Lista.Groups.Clear()
            Dim Coluna As ColumnHeader
            Dim campos() As String
            Dim Total As Integer

            If Lista.CheckBoxes Then
                Lista.Columns.Add("V", 25, HorizontalAlignment.Center)
                Total += 25
            Else
                Lista.Columns.Add("", 0, HorizontalAlignment.Center)
            End If

            If Not IsNothing(Lista.SmallImageList) Then
                Lista.Columns(0).TextAlign = HorizontalAlignment.Center
                Lista.Columns(0).Width = 35
                Total += 35
            End If

            Dim itens, j As Integer

            Try
                itens = UBound(colunas)
                For j = 0 To itens
                    campos = Split(colunas(j), ",")

                    If UBound(campos) >= 3 Then

                        ' The fourth field sets the alignment: "0", "L" or empty means left, "1"
                        ' or "C" means center, and "2" or "R" means right.
                        If campos(3) = "0" Or campos(3) = "L" Or campos(3) = "" Then
                            Lista.Columns.Add(campos(0), CInt(campos(1)), HorizontalAlignment.Left)
                        ElseIf campos(3) = "1" Or campos(3) = "C" Then
                            Lista.Columns.Add(campos(0), CInt(campos(1)), HorizontalAlignment.Center)
                        ElseIf campos(3) = "2" Or campos(3) = "R" Then
                            Lista.Columns.Add(campos(0), CInt(campos(1)), HorizontalAlignment.Right)
                        End If

                        Coluna = Lista.Columns(Lista.Columns.Count - 1)
                        ' The column Name drops any dots from the caption. The Tag keeps the
                        ' format string, which AdicionarItem and AdicionarDados pass to
                        ' FormataTexto for each cell in that column.
                        Coluna.Name = campos(0).Replace(".", "")
                        Coluna.Tag = campos(2)
                        Total += CInt(campos(1))
                    Else
                        ' A spec with only three fields is left-aligned. A spec with fewer fields
                        ' throws when it reads campos(1) or campos(2); the error is logged and the
                        ' specs after it are not added.
                        Lista.Columns.Add(campos(0), CInt(campos(1)), HorizontalAlignment.Left)
                        Coluna = Lista.Columns(Lista.Columns.Count - 1)
                        Coluna.Name = campos(0).Replace(".", "")
                        Coluna.Tag = campos(2)
                        Total += CInt(campos(1))
                    End If
                Next

                ' The first column after index 0 whose width is 0 is stretched to fill the list,
                ' less 21 units. For example, a 600-wide list with checkboxes and specs of widths
                ' 100, 0 and 150 gives Total 275, so the middle column becomes 600-275-21 = 304.
                For Each Coluna In Lista.Columns
                    If Coluna.Index > 0 And Coluna.Width = 0 Then
                        Coluna.Width = Lista.Width - Total - 21
                        Exit For
                    End If
                Next

            Catch ex As Exception
                objFuncoes.GravarLogEx("ListView", "AdicionarHeader2", ex, False)
            End Try

        End Sub

        ''' <summary>
        ''' Specs arrive as a single "#"-separated string. Each width is multiplied by 0.07 and
        ''' stored in an Integer, so a width of 1000 gives a column 70 wide.
        ''' </summary>
        Public Sub AdicionarHeaderOld(Lista As ListView, ArrayColunas As String)
            Dim colunas() As String = Split(ArrayColunas, "#")
            Dim campos() As String

            Lista.Clear()
            Lista.Groups.Clear()

            Dim Total As Integer

            If Lista.CheckBoxes Then
                Lista.Columns.Add("V", 25, HorizontalAlignment.Center)
                Total += 25
            Else
                Lista.Columns.Add("", 0, HorizontalAlignment.Center)
            End If

            Dim itens, j, K As Integer

            Try
                itens = UBound(colunas)
                For j = 0 To itens
                    campos = Split(colunas(j), ",")

                    K = CInt(campos(1)) * 0.07

                    If UBound(campos) >= 3 Then

                        If campos(3) = "0" Or campos(3) = "L" Then
                            Lista.Columns.Add(campos(0), K, HorizontalAlignment.Left)
                        ElseIf campos(3) = "1" Or campos(3) = "C" Then
                            Lista.Columns.Add(campos(0), K, HorizontalAlignment.Center)
                        ElseIf campos(3) = "2" Or campos(3) = "R" Then
                            Lista.Columns.Add(campos(0), K, HorizontalAlignment.Right)
                        End If

                        Lista.Columns(Lista.Columns.Count - 1).Tag = campos(2)
                        Total += K
                    Else
                        ' With no alignment field, a format that starts with "C" is right-aligned.
                        ' A format that ends in "@", or is exactly "D" or "T", is then centered.
                        If Left(campos(2), 1) = "C" Then
                            Lista.Columns.Add(campos(0), K, HorizontalAlignment.Right)
                        Else
                            Lista.Columns.Add(campos(0), K, HorizontalAlignment.Left)
                        End If

                        Lista.Columns(Lista.Columns.Count - 1).Tag = campos(2)

                        If Right(campos(2), 1) = "@" Or campos(2) = "D" Or campos(2) = "T" Then
                            Lista.Columns(Lista.Columns.Count - 1).TextAlign = HorizontalAlignment.Center
                        End If

                        Total += K

                    End If
                Next

                For Each Coluna In Lista.Columns
                    If Coluna.Index > 0 And Coluna.Width = 0 Then
                        Coluna.Width = Lista.Width - Total - 21
                        Exit For
                    End If
                Next


            Catch ex As Exception
                objFuncoes.GravarLogEx("ListView", "MontarListView", ex, False)
            End Try

        End Sub

        Public Sub AdicionaGrupo(Lista As ListView, Nome As String, Descricao As String)
            Lista.Groups.Add(Nome, Descricao)
        End Sub

        ''' <summary>
        ''' SubItems(i) is formatted with the Tag of column i+1, because column 0 is the
        ''' placeholder, so the item's own Text stays empty. If a group name is pending, it is
        ''' looked up and cleared before the item is built, so it applies to this one item only. If
        ''' no group matches, the item is left ungrouped. Errors are logged and rethrown, including
        ''' the index error raised when there are more subitems than columns after the placeholder.
        ''' </summary>
        Public Function AdicionarItem(Lista As ListView, ItemKey As String, ItemTag As String, ParamArray SubItems() As String) As ListViewItem
            Dim objGrupo As ListViewGroup = Nothing

            If NomeGrupo <> "" Then
                objGrupo = ProcuraGrupo(Lista, NomeGrupo)
                NomeGrupo = ""
            End If

            Try
                Dim Item As New ListViewItem

                Item.Name = ItemKey
                Item.Tag = ItemTag

                For i As Integer = 0 To UBound(SubItems)
                    'Lista.Columns(i + 1).Tag - Contem o Formato dos dados

                    If SubItems(i) <> "" Then
                        Item.SubItems.Add(objFuncoes.FormataTexto(SubItems(i), Lista.Columns(i + 1).Tag).ToString)
                    Else
                        Item.SubItems.Add("")
                    End If

                Next

                If Not IsNothing(objGrupo) Then Item.Group = objGrupo

                Lista.Items.Add(Item)

                ' The item was appended just before this line, so the last entry in the list is
                ' the new item.
                Return Lista.Items(Lista.Items.Count - 1)

            Catch ex As Exception
                objFuncoes.GravarLogEx("ListView", "AdicionarItem", ex, False)
                Throw New Exception(ex.Message, ex)
            End Try

        End Function

        ''' <summary>
        ''' Both this method and AdicionarItemImg style the last list entry, which is the item
        ''' AdicionarItem just appended.
        ''' </summary>
        Public Sub AdicionarItemFC(Lista As ListView, ItemKey As String, ItemTag As String, ForeColor As Drawing.Color, ParamArray SubItems() As String)
            AdicionarItem(Lista, ItemKey, ItemTag, SubItems)
            Lista.Items(Lista.Items.Count - 1).ForeColor = ForeColor
        End Sub

        Public Sub AdicionarItemImg(Lista As ListView, ItemKey As String, ItemTag As String, ImageIndex As Integer, ParamArray SubItems() As String)
            AdicionarItem(Lista, ItemKey, ItemTag, SubItems)
            Lista.Items(Lista.Items.Count - 1).ImageIndex = ImageIndex
        End Sub


        ''' <summary>
        ''' The group name is handed over through NomeGrupo, which AdicionarItem reads and clears.
        ''' </summary>
        Public Sub AdicionarItemGrupo(Lista As ListView, GroupName As String, ItemKey As String, ItemTag As String, ParamArray SubItems() As String)
            NomeGrupo = GroupName
            AdicionarItem(Lista, ItemKey, ItemTag, SubItems)
        End Sub

        ''' <summary>
        ''' The query is run through Conexao.AbrirSQL, and the resulting DataTable goes to the
        ''' DataTable overload.
        ''' </summary>
        Public Sub AdicionarDados(Lista As ListView, Conexao As clsConexao, SQL As String, Optional LimparLista As Boolean = True, Optional VerificaLimitSQL As Boolean = False)
            AdicionarDados(Lista, Conexao.AbrirSQL(SQL, True, VerificaLimitSQL), LimparLista)
        End Sub

        ''' <summary>
        ''' The DataTable layout is: column 0 is the item key, column 1 is the item tag, and column
        ''' 2 onward are subitems. Data column n is formatted with the Tag of list column n-1.
        ''' Indice caps the subitems at the number of list columns after the placeholder. The list
        ''' is disabled while filling, and it is re-enabled after the Try, even when an error was
        ''' logged.
        ''' </summary>
        Public Sub AdicionarDados(Lista As ListView, dt As DataTable, Optional LimparLista As Boolean = True)
            If LimparLista Then Lista.Items.Clear()

            Try
                If dt.Rows.Count > 0 Then
                    Lista.Enabled = False

                    For Each row As DataRow In dt.Rows
                        Dim Indice As Integer = 0
                        Dim Item As New ListViewItem

                        Item.Name = row(0).ToString
                        Item.Tag = row(1).ToString

                        For Each dc As DataColumn In dt.Columns
                            ' For example, with four list columns, data columns 2, 3 and 4 fill
                            ' list columns 1, 2 and 3, and any further data columns are ignored.
                            If dc.Ordinal >= 2 And Indice < Lista.Columns.Count - 1 Then
                                Item.SubItems.Add(objFuncoes.FormataTexto(row(dc).ToString, Lista.Columns(dc.Ordinal - 1).Tag.ToString))
                                Indice += 1
                            End If
                        Next

                        Lista.Items.Add(Item)
                        If Lista.Items.Count = 1 Then Item.Selected = True
                        Item = Nothing
                    Next

                    ' Lista.Tag can hold the key of an item to reselect after a refresh, in place of
                    ' the first item. It is cleared once matched, so it applies to one load only.
                    If CType(Lista.Tag, String) <> "" Then
                        Dim Item As ListViewItem
                        For Each Item In Lista.Items
                            If Item.Name.ToString = CType(Lista.Tag, String) Then
                                ' The first item was selected automatically during the fill, so it
                                ' is deselected before the matching item is selected.
                                Lista.Items(0).Selected = False
                                Item.Selected = True
                                Item.EnsureVisible()
                                Lista.Tag = CObj("")
                            End If
                        Next
                    End If

                    ' If nothing ended up selected, the first item is selected. The selected item
                    ' then gets focus, so keyboard navigation starts from it.
                    If Lista.Items.Count > 0 Then
                        If Lista.SelectedItems.Count = 0 Then Lista.Items(0).Selected = True
                        Lista.SelectedItems(0).Focused = True
                        Lista.Focus()
                    End If
                End If

            Catch ex As Exception
                objFuncoes.GravarLogEx("ListView", "AdicionarDados", ex, False)
            End Try
            Lista.Enabled = True

        End Sub

        ''' <summary>
        ''' With checkboxes, the layout matches AdicionarDados. Without them, data column 2 becomes
        ''' the item Text and columns 3 onward map to list columns n-2. This version does not
        ''' disable the list or restore the selection.
        ''' </summary>
        Public Sub AdicionarDadosOld(Lista As ListView, dt As DataTable, Optional LimparLista As Boolean = True)
            If LimparLista Then Lista.Items.Clear()

            Try
                If dt.Rows.Count > 0 Then

                    For Each row As DataRow In dt.Rows
                        Dim Indice As Integer = 0
                        Dim Item As New ListViewItem

                        Item.Name = row(0).ToString
                        Item.Tag = row(1).ToString

                        If Lista.CheckBoxes Then
                            For Each dc As DataColumn In dt.Columns
                                If dc.Ordinal >= 2 And Indice < Lista.Columns.Count - 1 Then
                                    Item.SubItems.Add(objFuncoes.FormataTexto(row(dc).ToString, Lista.Columns(dc.Ordinal - 1).Tag.ToString))
                                    Indice += 1
                                End If
                            Next
                        Else
                            For Each dc As DataColumn In dt.Columns
                                Item.Text = row(2).ToString
                                If dc.Ordinal >= 3 And Indice < Lista.Columns.Count - 1 Then
                                    Item.SubItems.Add(objFuncoes.FormataTexto(row(dc).ToString, Lista.Columns(dc.Ordinal - 2).Tag.ToString))
                                    Indice += 1
                                End If
                            Next
                        End If

                        Lista.Items.Add(Item)
                        If Lista.Items.Count = 1 Then Item.Selected = True
                        Item = Nothing

                    Next
                End If

            Catch ex As Exception
                objFuncoes.GravarLogEx("ListView", "AdicionarDados", ex, False)
            End Try

        End Sub

        ''' <summary>
        ''' Both searches are linear and compare Name exactly. ProcuraItem only reports whether an
        ''' item with that name exists.
        ''' </summary>
        Public Function ProcuraGrupo(Lista As ListView, NomeGrupo As String) As ListViewGroup
            For Each Gr As ListViewGroup In Lista.Groups
                If Gr.Name = NomeGrupo Then Return Gr
            Next
            Return Nothing
        End Function

        Public Function ProcuraItem(Lista As ListView, Name As String) As Boolean
            For Each Item As ListViewItem In Lista.Items
                If Item.Name = Name Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' ItemCheck fires before the Checked value changes, so Checked still holds the old state.
        ''' An item that is being checked turns light yellow, and one that is being unchecked turns
        ''' white.
        ''' </summary>
        Public Sub ChecarItemBC(Lista As ListView, e As ItemCheckEventArgs)
            Lista.Items(e.Index).Selected = True
            If Lista.Items(e.Index).Checked Then
                Lista.Items(e.Index).BackColor = Color.White
            Else
                Lista.Items(e.Index).BackColor = Color.FromArgb(255, 255, 200)
            End If
        End Sub

        ''' <summary>
        ''' Because ItemCheck fires before the change, an item that is being checked turns red, and
        ''' one that is being unchecked returns to black.
        ''' </summary>
        Public Sub ChecarItemFC(Lista As ListView, e As ItemCheckEventArgs)
            Lista.Items(e.Index).Selected = True
            If Lista.Items(e.Index).Checked Then
                Lista.Items(e.Index).ForeColor = Color.Black
            Else
                Lista.Items(e.Index).ForeColor = Color.Red
            End If
        End Sub

        ''' <summary>
        ''' Every item is set to Opcao while the list is disabled, and the list is enabled again
        ''' afterwards.
        ''' </summary>
        Public Sub ChecarItems(Lista As ListView, Opcao As Boolean)
            Lista.Enabled = False
            For Each Item As ListViewItem In Lista.Items
                Item.Checked = Opcao
            Next
            Lista.Enabled = True
        End Sub

        ''' <summary>
        ''' Each column becomes a fixed-width field of its width divided by 3, for the header and
        ''' then for each item. SubItems(0) is the item's own text. The text is appended to
        ''' PathFileName, not overwritten, and the file can then be opened with its associated
        ''' program through Process.Start.
        ''' </summary>
        Public Sub GerarRelatorioTXT(Lista As ListView, PathFileName As String, Optional AbrirArquivo As Boolean = True)
            Dim Texto As String = ""

            For Each cnh As ColumnHeader In Lista.Columns
                Texto += objFuncoes.MontaLinha(cnh.Width / 3, cnh.Text, 0)
            Next

            Texto += vbCrLf

            For Each Item As ListViewItem In Lista.Items
                For Each cnh As ColumnHeader In Lista.Columns
                    Texto += objFuncoes.MontaLinha(cnh.Width / 3, Item.SubItems(cnh.Index).Text, 0)
                Next
                Texto += vbCrLf
            Next

            ' Texto always contains at least the header line break, so the report is always written;
            ' AbrirArquivo decides whether it is then opened.
            If Texto <> "" Then
                Using sw As System.IO.StreamWriter = New System.IO.StreamWriter(PathFileName, True)
                    sw.WriteLine(Texto)
                End Using

                If AbrirArquivo Then Process.Start(PathFileName)
            End If
        End Sub

        ''' <summary>
        ''' Column 0 is never summed. The cell text is converted to Double in the current culture,
        ''' and non-numeric text throws. An index of 0 or less, or one at or past the column count,
        ''' returns 0.
        ''' </summary>
        Public Function SomarColuna(Lista As ListView, Indice As Integer, Optional Checked As Boolean = False) As Double
            If Indice > 0 Then
                If Lista.Columns.Count > Indice Then
                    ' When Checked is True, only the checked items are summed; otherwise every
                    ' item is summed.
                    If Checked Then
                        Dim Total As Double
                        For Each Item As ListViewItem In Lista.CheckedItems
                            Total += Item.SubItems(Indice).Text
                        Next
                        Return Total
                    Else
                        Dim Total As Double
                        For Each Item As ListViewItem In Lista.Items
                            Total += Item.SubItems(Indice).Text
                        Next
                        Return Total
                    End If
                Else
                    'Coluna inexistente NA Listview
                End If
            End If
        End Function


    End Class

End Class
