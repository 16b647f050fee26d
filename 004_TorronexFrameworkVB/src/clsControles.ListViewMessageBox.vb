' Helpers for WinForms ListViews, a runtime-built three-button dialog and radio-button
' highlighting in a group box. The ListView helpers read item names, checked or selected state and
' subitem text to build SQL filter fragments shaped like " and (A OR B)", comma-joined id lists,
' sums and counts. Others check items from an id list or a query result, colour rows, search and
' sort. No state is kept between calls except on the ListView passed in. OrdenarListView installs
' the private ListViewSorter, whose constructor also flips the list's Sorting property.
' MontarListaLog sets up the columns that AdicionarItemListaLog later fills.
Imports System.Reflection

Partial Public Class clsControles

    Partial Public Class clsListView

        ''' <summary>
        ''' Sums the IndiceCol column over the rows whose IndiceCond text matches either condition,
        ''' trimmed and ignoring case, so "pago" matches " PAGO ". When Condicao2 is omitted it is
        ''' "", so rows with a blank condition column are summed too. The result is 0 when IndiceCol
        ''' is not below the column count.
        ''' </summary>
        Public Function SomarColunaCondicao(Lista As ListView, IndiceCol As Integer, IndiceCond As Integer, Condicao1 As String, Optional Condicao2 As String = "") As Double
            If Lista.Columns.Count > IndiceCol Then
                For Each Item As ListViewItem In Lista.Items
                    If LCase(Trim(Item.SubItems(IndiceCond).Text)) = LCase(Trim(Condicao1)) _
                        Or LCase(Trim(Item.SubItems(IndiceCond).Text)) = LCase(Trim(Condicao2)) Then
                        ' Adding subitem text to the Double result relies on VB's implicit
                        ' string-to-number conversion under the current culture, so text that is
                        ' not numeric raises an exception.
                        SomarColunaCondicao += Item.SubItems(IndiceCol).Text
                    End If
                Next
            End If
        End Function

        ''' <summary>
        ''' Builds an OR filter from the Names of the checked items; for example, names 5 and 7 with
        ''' field "Cod" give " and (Cod=5 OR Cod=7)". With NameFieldID2 each term becomes "(Cod=5 OR
        ''' Cod2=5)". Returns "" when nothing is checked.
        ''' </summary>
        Public Function MontaIDListView(Lista As ListView, NameFieldID As String, Optional NameFieldID2 As String = "") As String
            MontaIDListView = ""
            If Lista.CheckedItems.Count > 0 Then
                For Each item As ListViewItem In Lista.Items
                    If item.Checked Then
                        If MontaIDListView = "" Then
                            MontaIDListView = " and ("
                        Else
                            MontaIDListView = MontaIDListView & " OR "
                        End If
                        ' A value is quoted when the name holds "-" or ".", or when column 2's Tag
                        ' is "S", so "A-1" becomes Cod='A-1'. Reading Columns(2) needs at least
                        ' three columns.
                        If InStr(item.Name, "-") > 0 Or InStr(item.Name, ".") > 0 Or Lista.Columns(2).Tag = "S" Then
                            If NameFieldID2 <> "" Then
                                MontaIDListView = MontaIDListView & "(" + NameFieldID + "='" & item.Name & "' OR " & NameFieldID2 & "='" & item.Name & "')"
                            Else
                                MontaIDListView = MontaIDListView & NameFieldID + "='" & item.Name & "'"
                            End If
                        Else
                            If NameFieldID2 <> "" Then
                                MontaIDListView = MontaIDListView & "(" & NameFieldID + "=" & item.Name & " OR " & NameFieldID2 & "=" & item.Name & ")"
                            Else
                                MontaIDListView = MontaIDListView & NameFieldID + "=" & item.Name
                            End If
                        End If
                    End If
                Next
            End If
            ' The closing parenthesis is added only when some term was written, so an empty result
            ' stays "".
            If MontaIDListView <> "" Then MontaIDListView = MontaIDListView & ")"
        End Function

        ''' <summary>
        ''' Like MontaIDListView, but it uses only the checked rows whose IndiceCampo text matches
        ''' Campo, and it takes both field and value from the row itself.
        ''' </summary>
        Public Function MontaIDListView2(Lista As ListView, Campo As String, IndiceCampo As Integer) As String
            MontaIDListView2 = ""
            If Lista.Items.Count > 0 Then
                For Each Item As ListViewItem In Lista.Items
                    If LCase(Trim(Item.SubItems(IndiceCampo).Text)) = LCase(Trim(Campo)) Then
                        If Item.Checked Then
                            If MontaIDListView2 = "" Then
                                MontaIDListView2 = " and ("
                            Else
                                MontaIDListView2 = MontaIDListView2 & " OR "
                            End If
                            ' A value is quoted unless the field in subitem 3 contains "Status".
                            ' Otherwise it is quoted when the full subitem 5 text holds "-" or
                            ' ".", or when objValidacoes.ValidarNumero rejects it. "12-Loja"
                            ' therefore yields ='12' even though the written value is numeric.
                            If InStr(Item.SubItems(3).Text, "Status") = 0 And (InStr(Item.SubItems(5).Text, "-") > 0 Or InStr(Item.SubItems(5).Text, ".") > 0 Or objValidacoes.ValidarNumero(Item.SubItems(5).Text) = False) Then
                                ' The field name comes from subitem 3 with "2." turned into ".";
                                ' the value is the text of subitem 5 before its first "-", or all
                                ' of it when it has none, e.g. "12-Loja" gives 12.
                                MontaIDListView2 = MontaIDListView2 & Replace(Item.SubItems(3).Text, "2.", ".") & "='" & Left(Item.SubItems(5).Text, InStr(1, Item.SubItems(5).Text & "-", "-") - 1) & "'"
                            Else
                                ' This branch writes the value bare, for example a Status field or
                                ' a plain "7" giving Campo=7.
                                MontaIDListView2 = MontaIDListView2 & Replace(Item.SubItems(3).Text, "2.", ".") & "=" & Left(Item.SubItems(5).Text, InStr(1, Item.SubItems(5).Text & "-", "-") - 1)
                            End If
                        End If
                    End If
                Next
            End If
            If MontaIDListView2 <> "" Then MontaIDListView2 = MontaIDListView2 & ")"
        End Function

        ''' <summary>
        ''' Builds a filter like MontaIDListView2, but every matching row counts whether checked or
        ''' not. The field name is taken from subitem 5 and the whole text of subitem 1 is the
        ''' value.
        ''' </summary>
        Public Function MontaIDListView3(Lista As ListView, Campo As String, IndiceCampo As Integer) As String
            MontaIDListView3 = ""
            If Lista.Items.Count > 0 Then
                For Each Item As ListViewItem In Lista.Items
                    If LCase(Trim(Item.SubItems(IndiceCampo).Text)) = LCase(Trim(Campo)) Then
                        If MontaIDListView3 = "" Then
                            MontaIDListView3 = " and ("
                        Else
                            MontaIDListView3 = MontaIDListView3 & " OR "
                        End If
                        ' The quoting rule mirrors MontaIDListView2 with the columns swapped: no
                        ' quotes for a "Status" field, quotes when the value holds "-" or "." or
                        ' fails objValidacoes.ValidarNumero.
                        If InStr(Item.SubItems(5).Text, "Status") = 0 And (InStr(Item.SubItems(1).Text, "-") > 0 Or InStr(Item.SubItems(1).Text, ".") > 0 Or objValidacoes.ValidarNumero(Item.SubItems(1).Text) = False) Then
                            MontaIDListView3 = MontaIDListView3 & Replace(Item.SubItems(5).Text, "2.", ".") & "='" & Item.SubItems(1).Text & "'"
                        Else
                            MontaIDListView3 = MontaIDListView3 & Replace(Item.SubItems(5).Text, "2.", ".") & "=" & Item.SubItems(1).Text
                        End If
                    End If
                Next
            End If
            If MontaIDListView3 <> "" Then MontaIDListView3 = MontaIDListView3 & ")"
        End Function

        ''' <summary>
        ''' Indice selects what is collected from each row: above 0 the subitem text, -1 the Tag,
        ''' and 0 or any other negative number the item Name. Checked chooses between the checked
        ''' rows and all rows. Values are joined through objFuncoes.Concat with ",".
        ''' </summary>
        Public Function MontaArrayIDs(Lista As ListView, Optional Indice As Integer = 0, Optional Checked As Boolean = True) As String
            MontaArrayIDs = ""
            If Checked Then
                For Each item As ListViewItem In Lista.CheckedItems
                    If Indice > 0 Then
                        MontaArrayIDs = objFuncoes.Concat(MontaArrayIDs, item.SubItems(Indice).Text, ",")
                    ElseIf Indice = -1 Then
                        MontaArrayIDs = objFuncoes.Concat(MontaArrayIDs, item.Tag, ",")
                    Else
                        MontaArrayIDs = objFuncoes.Concat(MontaArrayIDs, item.Name, ",")
                    End If
                Next
            Else
                For Each item As ListViewItem In Lista.Items
                    If Indice > 0 Then
                        MontaArrayIDs = objFuncoes.Concat(MontaArrayIDs, item.SubItems(Indice).Text, ",")
                    ElseIf Indice = -1 Then
                        MontaArrayIDs = objFuncoes.Concat(MontaArrayIDs, item.Tag, ",")
                    Else
                        MontaArrayIDs = objFuncoes.Concat(MontaArrayIDs, item.Name, ",")
                    End If
                Next
            End If
        End Function

        ''' <summary>
        ''' Checks every item whose Name equals one of the comma-separated pieces and never unchecks
        ''' any. Matching is exact with no trimming, so a piece " 2" does not match the name "2".
        ''' </summary>
        Public Sub ChecarItensArrayIDs(Lista As ListView, ArrayIDs As String)
            Dim Itens = Split(ArrayIDs, ",")
            For Each Id In Itens
                For Each item As ListViewItem In Lista.Items
                    If item.Name = Id Then item.Checked = True
                Next
            Next
        End Sub

        ''' <summary>
        ''' Runs the query and, for each result row, checks the first item whose Name equals the
        ''' row's first column as text. It returns how many rows found a match. Rows with no
        ''' matching item add nothing, and the Using block disposes the table afterwards.
        ''' </summary>
        Public Function MarcarItensListaSQL(Lista As ListView, Conexao As clsConexao, SQL As String) As Integer
            Using Tabela = Conexao.AbrirSQL(SQL, True, False)
                For Each Item As DataRow In Tabela.Rows
                    For Each Registro As ListViewItem In Lista.Items
                        If Registro.Name = Item(0).ToString Then
                            Registro.Checked = True
                            MarcarItensListaSQL += 1
                            Exit For
                        End If
                    Next
                Next
            End Using
        End Function

        ''' <summary>
        ''' Counts the selected rows by scanning every item; it returns 0 for an empty list.
        ''' </summary>
        Public Function ContaItensSelecionados(Lista As ListView) As Integer
            ContaItensSelecionados = 0
            For Each Item As ListViewItem In Lista.Items
                If Item.Selected Then
                    ContaItensSelecionados += 1
                End If
            Next
        End Function

        ''' <summary>
        ''' Counts rows with the same matching as SomarColunaCondicao, including blank rows when
        ''' Condicao2 is omitted. The count is returned as a Double.
        ''' </summary>
        Public Function ContaItensCondicao(Lista As ListView, IndiceColuna As Integer, Condicao1 As String, Optional Condicao2 As String = "") As Double
            ContaItensCondicao = 0
            For Each Item As ListViewItem In Lista.Items
                If LCase(Trim(Item.SubItems(IndiceColuna).Text)) = LCase(Trim(Condicao1)) _
                    Or LCase(Trim(Item.SubItems(IndiceColuna).Text)) = LCase(Trim(Condicao2)) Then
                    ContaItensCondicao += 1
                End If
            Next
        End Function

        ''' <summary>
        ''' Text above zero, such as "3", turns red and zero or negative text turns green. The
        ''' comparison converts the text to a number, so text that is not numeric raises an
        ''' exception.
        ''' </summary>
        Public Sub DestacarItensCondicao(Lista As ListView, IndiceColuna As Integer)
            For Each Item As ListViewItem In Lista.Items
                ' Without this the ListView draws every subitem in the item's own style and
                ' ignores the subitem BackColor.
                Item.UseItemStyleForSubItems = False
                If Item.SubItems(IndiceColuna).Text > 0 Then
                    Item.SubItems(IndiceColuna).BackColor = Color.IndianRed
                Else
                    Item.SubItems(IndiceColuna).BackColor = Color.LightGreen
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns the requested subitem of the first selected row in list order, or "" when
        ''' nothing is selected.
        ''' </summary>
        Public Function PegarItemSelecionado(Lista As ListView, SubItemIndex As Integer) As String
            For Each Item As ListViewItem In Lista.Items
                If Item.Selected Then Return Item.SubItems(SubItemIndex).Text
            Next
            Return ""
        End Function

        Public Sub SelecionarUltimoItem(Lista As ListView)
            ' The list must not be empty, because index Count - 1 is -1 then. Selections already
            ' made elsewhere are left in place.
            Lista.Items(Lista.Items.Count - 1).Selected = True
        End Sub

        Public Sub SetDoubleBuffering(control As Control, value As Boolean)
            ' DoubleBuffered is protected on Control, so it can only be set from outside through
            ' reflection with NonPublic binding flags.
            Dim controlProperty As PropertyInfo = GetType(Control).GetProperty("DoubleBuffered", BindingFlags.Instance Or BindingFlags.NonPublic)
            controlProperty.SetValue(control, value, Nothing)
        End Sub

        ''' <summary>
        ''' Finds the first row whose subitem 1 starts with Texto, ignoring case, then focuses,
        ''' selects and scrolls to it. An empty Texto matches the first row, since Left of length 0
        ''' is "".
        ''' </summary>
        Public Sub SearchListView(Lista As ListView, Texto As String)
            For Each Item As ListViewItem In Lista.Items
                If LCase(Texto) = LCase(Left(Item.SubItems(1).Text, Len(Texto))) Then
                    Item.Focused = True
                    Item.Selected = True
                    Item.EnsureVisible()
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' The loop also covers subitem 0, the item's own text, so the whole row takes the colour.
        ''' </summary>
        Public Sub ColorForeListItem(ItemLista As ListViewItem, CorTexto As Color)
            ItemLista.UseItemStyleForSubItems = False
            For Each Item In ItemLista.SubItems
                Item.ForeColor = CorTexto
            Next
        End Sub

        Public Sub ColorBackListItem(ItemLista As ListViewItem, CorFundo As Color)
            ItemLista.UseItemStyleForSubItems = False
            For Each Item In ItemLista.SubItems
                Item.BackColor = CorFundo
            Next
        End Sub

        ''' <summary>
        ''' Acao is checked by substring: "Check" needs checked items, "Select" needs selected
        ''' items, and anything else needs at least one item. If Acao also contains "Exc", the user
        ''' must confirm the deletion. For example "CheckExc" first tests CheckedItems and then
        ''' asks. A No answer or an empty set returns False.
        ''' </summary>
        Public Function VerificarLista(Lista As ListView, Acao As String) As Boolean
            If (InStr(Acao, "Check")) > 0 Then
                If Lista.CheckedItems.Count = 0 Then
                    MsgBox("Nenhum item foi encontrado/selecionado.", MsgBoxStyle.Exclamation)
                    Return False
                End If
            ElseIf (InStr(Acao, "Select")) > 0 Then
                If Lista.SelectedItems.Count = 0 Then
                    MsgBox("Nenhum item foi encontrado/selecionado.", MsgBoxStyle.Exclamation)
                    Return False
                End If
            Else
                If Lista.Items.Count = 0 Then
                    MsgBox("Nenhum item foi encontrado/selecionado.", MsgBoxStyle.Exclamation)
                    Return False
                End If
            End If
            If (InStr(Acao, "Exc")) <> 0 Then
                If MsgBox("Confirma exclusão do(s) item(s) selecionado(s)?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                    Return False
                End If
            End If
            Return True
        End Function

        Public Sub MontarListaLog(Lista As ListView)
            ' Defines the Hora, Descrição and Status columns that AdicionarItemListaLog writes
            ' into.
            AdicionarHeader(Lista, {"Hora,75,S,C", "Descrição,0,S", "Status,100,S,C"})
        End Sub

        ''' <summary>
        ''' Appends a log row stamped with the current time and the text followed by "...". The
        ''' plain text is kept in Tag. A result of "0" or "False" shows the row in red with status
        ''' "Erro", and any other result shows "Ok".
        ''' </summary>
        Public Sub AdicionarItemListaLog(Lista As ListView, Texto As String, Resultado As String)
            AdicionarItem(Lista, "", "", {Format(Date.Now, "HH:mm:ss"), Texto + "...", Resultado})
            ' The new row is assumed to be the last item, and it must have a subitem at index 3
            ' for the status.
            Dim n As Integer = Lista.Items.Count - 1
            Lista.Items(n).Tag = Texto
            If Resultado = "0" Or Resultado = "False" Then
                Lista.Items(n).ForeColor = Color.Red
                Lista.Items(n).SubItems(3).Text = "Erro"
            Else
                Lista.Items(n).SubItems(3).Text = "Ok"
            End If
            Lista.EnsureVisible(n)
            ' DoEvents lets the list repaint while a long task logs step by step on the UI thread.
            Application.DoEvents()
        End Sub

        ''' <summary>
        ''' Returns True when every checked row has the same text in the given column, and also when
        ''' zero or one row is checked. A comparison only starts once an earlier row has given a
        ''' non-empty value.
        ''' </summary>
        Public Function CompararItens(Lista As ListView, Coluna As Integer) As Boolean
            Dim Texto As String = ""
            For Each Item As ListViewItem In Lista.CheckedItems
                If Texto <> "" Then
                    If Texto <> Item.SubItems(Coluna).Text Then
                        Return False
                    End If
                End If
                Texto = Item.SubItems(Coluna).Text
            Next
            Return True
        End Function

        Public Sub OrdenarListView(Lista As ListView, column_number As Integer, sort_order As SortOrder)
            ' On a checkbox list, column 0 acts as a toggle rather than a sort: any checked row
            ' clears all checks through ChecarItems, otherwise all rows are checked.
            If Lista.CheckBoxes And column_number = 0 Then
                If Lista.CheckedItems.Count > 0 Then
                    ChecarItems(Lista, False)
                Else
                    ChecarItems(Lista, True)
                End If
            Else
                ' Assigning ListViewItemSorter makes the ListView re-sort at once. The checks are
                ' then cleared.
                Lista.ListViewItemSorter = New ListViewSorter(Lista, column_number, sort_order)
                If Lista.CheckedItems.Count > 0 Then
                    For Each Item As ListViewItem In Lista.CheckedItems
                        Item.Checked = False
                    Next
                End If
            End If

        End Sub

        ''' <summary>
        ''' Changes only the last row so that the column adds up to ValorTotal. For example, three
        ''' rows of 33.34 sum to 100.02 against a total of 100.00, so the last row becomes 33.32. It
        ''' needs at least two rows and writes the result in "#,##0.00" format.
        ''' </summary>
        Public Sub AjustarTotalColuna(Lista As ListView, Indice As Integer, ValorTotal As Decimal)
            If Lista.Items.Count > 1 Then
                Dim x = SomarColuna(Lista, Indice, False)
                Dim Item As ListViewItem = Lista.Items(Lista.Items.Count - 1)
                If x <> ValorTotal Then
                    If x > ValorTotal Then
                        Item.SubItems(Indice).Text = Format(Item.SubItems(Indice).Text - (x - ValorTotal), "#,##0.00")
                    ElseIf x < ValorTotal Then
                        Item.SubItems(Indice).Text = Format(Item.SubItems(Indice).Text + (ValorTotal - x), "#,##0.00")
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Matches the column Name, not its header text, ignoring case. A missing name returns 0,
        ''' which is the same as the first column.
        ''' </summary>
        Public Function IndiceColuna(Lista As ListView, Nome As String) As Integer
            For Each column As ColumnHeader In Lista.Columns
                If UCase(column.Name) = UCase(Nome) Then Return column.Index
            Next
            Return 0
        End Function

        ''' <summary>
        ''' Comparer the ListView uses to order its items by one column. It tries numbers first,
        ''' then dates, then text.
        ''' </summary>
        Private Class ListViewSorter
            Implements IComparer
            Private m_ColumnNumber As Integer
            Private m_SortOrder As SortOrder

            'Classe para ordenar a ListView
            'https://docs.microsoft.com/en-us/dotnet/visual-basic/developing-apps/programming/computer-resources/how-to-sort-the-items-of-a-listview-control
            Public Sub New(Lista As ListView, column_number As Integer, sort_order As SortOrder)
                ' Each new sorter flips the list's Sorting value. The direction Compare uses comes
                ' only from m_SortOrder.
                If Lista.Sorting = SortOrder.Ascending Then
                    Lista.Sorting = SortOrder.Descending
                Else
                    Lista.Sorting = SortOrder.Ascending
                End If
                m_ColumnNumber = column_number
                m_SortOrder = sort_order
            End Sub

            ''' <summary>
            ''' A row with too few subitems compares as "". When both values parse as numbers they
            ''' compare numerically, so "9" sorts before "10". Failing that, two dates compare as
            ''' dates, and anything else compares as culture-aware text. Descending order swaps the
            ''' operands. Any exception makes the pair equal.
            ''' </summary>
            Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
                Try
                    Dim lvi_x As ListViewItem = CType(x, ListViewItem)
                    Dim lvi_y As ListViewItem = CType(y, ListViewItem)
                    Dim item_x As String
                    If lvi_x.SubItems.Count > m_ColumnNumber Then
                        item_x = lvi_x.SubItems(m_ColumnNumber).Text
                    Else
                        item_x = ""
                    End If
                    Dim item_y As String
                    If lvi_y.SubItems.Count > m_ColumnNumber Then
                        item_y = lvi_y.SubItems(m_ColumnNumber).Text
                    Else
                        item_y = ""
                    End If
                    If m_SortOrder = SortOrder.Ascending Then
                        If IsNumeric(item_x) And IsNumeric(item_y) Then
                            Return Double.Parse(item_x).CompareTo(Double.Parse(item_y))
                        ElseIf IsDate(item_x) And IsDate(item_y) Then
                            Return DateTime.Parse(item_x).CompareTo(DateTime.Parse(item_y))
                        Else
                            Return String.Compare(item_x, item_y)
                        End If
                    Else
                        If IsNumeric(item_x) And IsNumeric(item_y) Then
                            Return Double.Parse(item_y).CompareTo(Double.Parse(item_x))
                        ElseIf IsDate(item_x) And IsDate(item_y) Then
                            Return DateTime.Parse(item_y).CompareTo(DateTime.Parse(item_x))
                        Else
                            Return String.Compare(item_y, item_x)
                        End If
                    End If
                Catch ex As Exception
                    Return 0
                End Try
            End Function
        End Class

    End Class

    ''' <summary>
    ''' Shows a modal dialog built in code, with up to three buttons.
    ''' </summary>
    Public Class clsMyMessageBox

        ''' <summary>
        ''' The buttons return Yes, No and Cancel. Enter gives Yes and Esc gives No. Passing Nothing
        ''' for button3 hides the Cancel button and shifts the other two right.
        ''' </summary>
        Public Function DialogBox(promptText As String, title As String, Optional button1 As String = "Sim", Optional button2 As String = "Não", Optional button3 As String = "Cancelar") As DialogResult
            'https://stackoverflow.com/questions/48336012/vb-net-how-can-i-add-text-to-the-msgbox

            Dim formulario As New Form
            Dim rotulo As New Label
            Dim caixaTexto As New TextBox
            Dim buttonOK As New Button
            Dim buttonNO As New Button
            Dim buttonCancel As New Button
            ' Button positions come from Larg. With Cancel, Larg is 147, so OK spans 147-222, No
            ' 228-303 and Cancel 309-384. Without Cancel, Larg is 228, so OK and No sit at 228 and
            ' 309, ending at 384.
            Dim Larg As Integer = 228

            If button3 IsNot Nothing Then
                Larg = 147
            Else
                buttonCancel.Visible = False
                buttonCancel.Enabled = False
            End If

            formulario.Text = title
            formulario.BackColor = Color.White
            rotulo.Text = promptText
            rotulo.SetBounds(9, 20, 372, 13)
            rotulo.Font = New Font("Tahoma", 10, FontStyle.Regular)
            buttonOK.Text = button1
            buttonNO.Text = button2
            buttonCancel.Text = If(button3 Is Nothing, String.Empty, button3)
            buttonOK.DialogResult = DialogResult.Yes
            buttonNO.DialogResult = DialogResult.No
            buttonCancel.DialogResult = DialogResult.Cancel
            buttonOK.SetBounds(Larg, 72, 75, 23)
            buttonNO.SetBounds(Larg + 81, 72, 75, 23)
            buttonCancel.SetBounds(Larg + 162, 72, 75, 23)
            rotulo.AutoSize = True

            buttonOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            buttonNO.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            buttonCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            formulario.ClientSize = New Size(396, 107)
            formulario.Controls.AddRange(New Control() {rotulo, buttonOK, buttonNO})
            If button3 IsNot Nothing Then
                formulario.Controls.Add(buttonCancel)
            End If
            ' The width is set after the controls are added so the auto-sized label's Right is
            ' known. It is at least 300 and can shrink below 396, and the bottom-right anchors
            ' move the buttons with the right edge.
            formulario.ClientSize = New Size(Math.Max(300, rotulo.Right + 10), formulario.ClientSize.Height)
            formulario.FormBorderStyle = FormBorderStyle.FixedDialog
            formulario.StartPosition = FormStartPosition.CenterScreen
            formulario.MinimizeBox = False
            formulario.MaximizeBox = False
            formulario.AcceptButton = buttonOK
            formulario.CancelButton = buttonNO

            Dim resultado As DialogResult = formulario.ShowDialog()
            Return resultado

        End Function

    End Class

    Public Class clsGroupBox
        ''' <summary>
        ''' Every control in the group box is cast to RadioButton, so the group must hold only radio
        ''' buttons. The checked one turns blue and the others black.
        ''' </summary>
        Public Sub DestacarSelecao(GroupBox As GroupBox)
            For Each rb As RadioButton In GroupBox.Controls
                If rb.Checked Then
                    rb.ForeColor = Color.Blue
                Else
                    rb.ForeColor = Color.Black
                End If
            Next
        End Sub
    End Class

    Partial Public Class clsChart

    End Class

End Class
