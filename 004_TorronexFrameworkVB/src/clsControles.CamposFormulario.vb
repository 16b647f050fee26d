' Helpers for Windows Forms screens that walk every control of a form in tab order with
' GetNextControl and match controls by name: they fill combos and lists, mark and check required
' fields, copy object or DataTable values into controls, and clear a form for a new record. A
' pale-yellow BackColor of RGB(255,255,200) is the shared state that marks a field as required.
' MarcarCamposObrigatorios sets that colour, while the parameterless ValidarCamposObrigatorios and
' the date and time defaults in LimparDados read it back, so marking has to happen first.
' LinkarDados fills controls from the first row of a table and disables the ID control;
' LimparDados re-enables the ID and undoes the read-only locks that LinkarDados applies.
Imports System.ComponentModel.DataAnnotations
Imports System.Reflection
Imports System.Windows.Forms.DataVisualization.Charting

Partial Public Class clsControles

    Partial Public Class clsComboBox

        ''' <summary>
        ''' Selects the first item of every ComboBox on the form that has items, except the combos
        ''' named in the comma-separated ArrayFieldsEx.
        ''' </summary>
        Public Sub SetarCombos(Formulario As Form, Optional ArrayFieldsEx As String = "")
            ' Passing the form itself as the start with forward = True yields the first control in
            ' tab order, including those nested in containers. Each later call continues from the
            ' previous control until Nothing ends the walk.
            Dim ctrl As Control = Formulario.GetNextControl(Formulario, True)

            Try
                Do While Not ctrl Is Nothing
                    If TypeOf ctrl Is ComboBox Then
                        If Not objFuncoes.InArray(ArrayFieldsEx, ctrl.Name, ",") Then
                            ' Combos with no items are left alone, because setting SelectedIndex =
                            ' 0 on an empty list would throw.
                            If TryCast(ctrl, ComboBox).Items.Count > 0 Then TryCast(ctrl, ComboBox).SelectedIndex = 0
                        End If
                    End If

                    ctrl = Formulario.GetNextControl(ctrl, True)
                Loop
            Catch ex As Exception
                ' Any failure is only logged and not rethrown, so combos after the failing one
                ' stay unchanged.
                objFuncoes.GravarLog("logControles", "ZerarCombos", ex.Message, False)
            End Try
        End Sub

        ''' <summary>
        ''' Replaces the combo's items with the names of the printers installed on the machine, as
        ''' reported by PrinterSettings.InstalledPrinters.
        ''' </summary>
        Public Sub CarregarPrinters(Combo As ComboBox)

            Combo.Items.Clear()

            For Each printer In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                Combo.Items.Add(printer)
            Next

        End Sub

        ''' <summary>
        ''' Busca todos os valores de um Combo [DisplayMember]
        ''' </summary>
        ''' <param name="Combo">Combo a carregar os itens</param>
        ''' <returns>Valores separados por vírgula</returns>
        Public Function GetAllValues(Combo As ComboBox) As String
            ' The combo must be data-bound, so that each item is a DataRowView with a column named
            ' exactly like the combo.
            Dim Resultado As String = ""

            For Each Registro As DataRowView In Combo.Items
                ' Only values greater than zero are joined. For example, rows holding 3, 0 and 5
                ' contribute only 3 and 5 to the comma-separated result.
                If Registro(Combo.Name) > 0 Then Resultado = objFuncoes.Concat(Resultado, Registro(Combo.Name), ",")
            Next

            ' Returns an empty string when no row has a positive value.
            Return Resultado
        End Function


    End Class
    ''' <summary>
    ''' Helpers for list-style controls bound to DataTables.
    ''' </summary>
    Public Class clsListBox

        ''' <summary>
        ''' Carrega a lista
        ''' <example>
        ''' Utilize da seguinte forma:
        ''' <code>
        '''   Dim dt as New DataTable= objConexao.AbrirSQL(SQL)
        '''   objControles.objListBox.CarregarListBox(ListBox1, dt)
        ''' </code>
        ''' </example>
        ''' </summary>
        ''' <param name="Lista">Control da Listbox</param>
        ''' <param name="dt">Dados (Somente duas colunas - ValueMember | DisplayMember)</param>
        Public Sub CarregarListBox(Lista As ListBox, dt As DataTable)
            Try
                If dt.Rows.Count > 0 Then
                    ' The list is bound through the table's DefaultView. When the table has no
                    ' rows, the list keeps whatever it showed before.
                    Lista.DataSource = dt.DefaultView

                    ' With two or more columns, column 0 becomes the value and column 1 the text.
                    ' A single column serves only as the displayed text, and any columns after the
                    ' second are ignored.
                    If dt.Columns.Count > 1 Then
                        Lista.ValueMember = dt.Columns(0).ColumnName
                        Lista.DisplayMember = dt.Columns(1).ColumnName
                    Else
                        Lista.DisplayMember = dt.Columns(0).ColumnName
                    End If
                End If

                dt.Dispose()
            Catch ex As Exception
                ' Errors, such as a Nothing table, are logged and not rethrown.
                objFuncoes.GravarLogEx("logControles", "CarregarListBox", ex, False)
            End Try

        End Sub

        ''' <summary>
        ''' Trata valores de um CheckedListBox e monta Array com demais IDs
        ''' </summary>
        ''' <param name="Lista">Nome da Lista</param>
        ''' <returns>Valores separados por vírgula</returns>
        Public Function MontarArrayIDs(Lista As CheckedListBox) As String
            ' Builds a comma-separated list of the ValueMember value of every checked item, in the
            ' order the items are checked in the list.
            Dim Resultado As String = ""

            For Each item In Lista.CheckedItems
                ' The item is indexed late-bound by the ValueMember column name, so the items must
                ' support indexing by name, as bound DataRowView items do. Returns an empty string
                ' when nothing is checked.
                Resultado = objFuncoes.Concat(Resultado, item(Lista.ValueMember).ToString, ",")
            Next

            Return Resultado
        End Function

    End Class
    Partial Public Class clsFormularios

        ''' <summary>
        ''' Used by ValidarValorCampo to read the raw text of masked fields.
        ''' </summary>
        Dim objText As New clsTextBox

        ''' <summary>
        ''' Used by LinkarDados to set unsorted combos by text.
        ''' </summary>
        Dim objCombo As New clsComboBox

        Dim CamposValores As New Dictionary(Of String, String)

        ''' <summary>
        ''' Marca todos os campos obrigatórios de um Form
        ''' </summary>
        ''' <param name="Formulario">Tela de Cadastro</param>
        ''' <param name="ArrayCampos">Campos obrigatórios</param>
        ''' <remarks>Cor padrão dos campos obrigatórios = RGB(255,255,200)</remarks>
        Public Sub MarcarCamposObrigatorios(Formulario As Form, ParamArray ArrayCampos As String())
            ' Walks the whole form once per requested name and colours every control whose name
            ' matches, ignoring case. Names that match no control are silently skipped.
            For Each Campo In ArrayCampos
                Dim Controle As Control = Formulario.GetNextControl(Formulario, True)

                Do While Not Controle Is Nothing
                    If LCase(Controle.Name) = LCase(Campo) Then
                        Controle.BackColor = Color.FromArgb(255, 255, 200)
                    End If

                    Controle = Formulario.GetNextControl(Controle, True)
                Loop
            Next
        End Sub

        ''' <summary>
        ''' Marca todos os campos obrigatórios de um Form
        ''' </summary>
        ''' <param name="Formulario">Tela de Cadastro</param>
        ''' <param name="Opcao">Marcar / Desmarcar</param>
        ''' <param name="ArrayCampos">Campos obrigatórios</param>
        ''' <remarks>Cor padrão dos campos obrigatórios = IIf(Opcao, RGB(255,255,200), RGB(255,255,255))</remarks>
        Public Sub MarcarCamposObrigatorios(Formulario As Form, Opcao As Boolean, ParamArray ArrayCampos As String())
            ' Same walk as the overload above, but Opcao = False paints matching controls white,
            ' which removes the required marker that the validation overload reads.
            For Each Campo In ArrayCampos
                Dim Controle As Control = Formulario.GetNextControl(Formulario, True)

                Do While Not Controle Is Nothing
                    If LCase(Controle.Name) = LCase(Campo) Then
                        If Opcao Then
                            Controle.BackColor = Color.FromArgb(255, 255, 200)
                        Else
                            Controle.BackColor = Color.FromArgb(255, 255, 255)
                        End If
                    End If

                    Controle = Formulario.GetNextControl(Controle, True)
                Loop
            Next
        End Sub

        ''' <summary>
        ''' Marca todos os campos obrigatórios de um Form
        ''' </summary>
        ''' <param name="Formulario">Tela de Cadastro</param>
        ''' <param name="dt">Tabela de Campos obrigatórios (Um único registro | Coluna [0] será o nome dos Campos obrigatórios)</param>
        ''' <remarks>Cor padrão dos campos obrigatórios = RGB(255,255,200)</remarks>
        Public Sub MarcarCamposObrigatorios(Formulario As Form, dt As DataTable)
            ' Each row of the table names one required field in column 0. Every row is applied,
            ' not only the first.
            If dt.Rows.Count > 0 Then
                For Each Registro As DataRow In dt.Rows
                    Dim ctrl As Control = Formulario.GetNextControl(Formulario, True)

                    Do While Not ctrl Is Nothing
                        ' Registro(0) is compared after LCase, so a DBNull in column 0 becomes an
                        ' empty name and matches no named control.
                        If LCase(ctrl.Name) = LCase(Registro(0)) Then
                            ctrl.BackColor = Color.FromArgb(255, 255, 200)
                        End If

                        ctrl = Formulario.GetNextControl(ctrl, True)
                    Loop
                Next
            End If
        End Sub

        ''' <summary>
        ''' Valida Campos obrigatórios
        ''' </summary>
        ''' <param name="Formulario">Tela com os campos a validar</param>
        ''' <param name="ArrayCampos">Campos obrigatórios [Array]</param>
        ''' <returns>Booleano</returns>
        ''' <example>Utilize da seguinte forma:
        ''' <code>
        '''   objControles.objFormularios.ValidarCamposObrigatorios(Me, "NomeCampo1", "NomeCampo2")
        ''' </code>
        ''' </example>
        Public Function ValidarCamposObrigatorios(Formulario As Form, ParamArray ArrayCampos As String()) As Boolean
            ' Receives the name of the failing field from ValidarValorCampo.
            Dim NomeCampo As String = ""

            ' Fields are checked in the order given in ArrayCampos, not in tab order. The first
            ' empty field shows an error message, takes the focus and ends the check with False.
            For Each Campo In ArrayCampos
                Dim ctrl As Control = Formulario.GetNextControl(Formulario, True)

                Do While Not ctrl Is Nothing
                    If LCase(ctrl.Name) = LCase(Campo) Then
                        If Not ValidarValorCampo(ctrl, NomeCampo) Then
                            MsgBox("O Campo [" & NomeCampo & "] é obrigatório!", vbCritical)
                            ctrl.Focus()
                            Return False
                        End If
                    End If

                    ctrl = Formulario.GetNextControl(ctrl, True)
                Loop
            Next

            ' True also results when none of the names match a control, because an unmatched name
            ' is never checked.
            Return True
        End Function

        ''' <summary>
        ''' Instead of taking a list of names, this overload treats as required every control
        ''' painted RGB(255,255,200) by MarcarCamposObrigatorios. It also checks every control whose
        ''' name contains "Lista" or "Grid", whatever its colour.
        ''' </summary>
        Public Function ValidarCamposObrigatorios(Formulario As Form, Optional CampoID As TextBox = Nothing) As Boolean
            Dim NomeCampo As String = ""
            Dim ctrl As Control = Formulario.GetNextControl(Formulario, True)

            ' When an ID box is passed, an empty ID means no record is loaded, so validation stops
            ' before any field is checked.
            If Not IsNothing(CampoID) Then
                If CampoID.Text = "" Then
                    MsgBox("Nenhum cadastro foi selecionado.", vbCritical)
                    Return False
                End If
            End If

            Do While Not ctrl Is Nothing
                ' The colour test only matches when the BackColor equals the exact ARGB value set
                ' by MarcarCamposObrigatorios.
                If ctrl.BackColor = Color.FromArgb(255, 255, 200) Or InStr(ctrl.Name, "Lista") > 0 Or InStr(ctrl.Name, "Grid") > 0 Then
                    If Not ValidarValorCampo(ctrl, NomeCampo) Then
                        MsgBox("O Campo [" & NomeCampo & "] é obrigatório!", vbCritical)
                        ctrl.Focus()
                        Return False
                    End If
                End If

                ctrl = Formulario.GetNextControl(ctrl, True)
            Loop

            Return True
        End Function

        ''' <summary>
        ''' Returns False and sets NomeCampo to the field name when the control holds no usable
        ''' value. Control types not handled below always pass.
        ''' </summary>
        Private Function ValidarValorCampo(Controle As Control, ByRef NomeCampo As String) As Boolean
            Select Case True
                Case TypeOf Controle Is TextBox
                    With (Controle)
                        If String.IsNullOrEmpty(Controle.Text) Then
                            NomeCampo = Controle.Name
                            Return False
                        Else
                            ' Subclasses are recognised by type name. For IntegerTextBox and
                            ' CurrencyTextBox, a text such as "0" counts as empty, so a required
                            ' numeric field must hold a non-zero amount.
                            If Controle.GetType().Name = "IntegerTextBox" Then
                                If CDbl(Controle.Text) = 0 Then
                                    NomeCampo = Controle.Name
                                    Return False
                                End If
                            ElseIf Controle.GetType().Name = "CurrencyTextBox" Then
                                If CDbl(Controle.Text) = 0 Then
                                    NomeCampo = Controle.Name
                                    Return False
                                End If
                            End If
                        End If
                    End With
                ' MaskedTextBox does not derive from TextBox, so it needs its own case. Only the
                ' raw text returned by MaskRawText is tested, so a mask with no typed characters
                ' fails.
                Case TypeOf Controle Is MaskedTextBox
                    With (Controle)
                        If String.IsNullOrEmpty(objText.MaskRawText(DirectCast(Controle, MaskedTextBox), True)) Then
                            NomeCampo = Controle.Name
                            Return False
                        End If
                    End With
                Case TypeOf Controle Is ComboBox
                    With (Controle)
                        If String.IsNullOrEmpty(Controle.Text) Then
                            NomeCampo = Controle.Name
                            Return False
                        End If
                    End With
                Case TypeOf Controle Is DataGridView
                    With (Controle)
                        ' InStr returns a position, and a non-zero result of the Or counts as
                        ' True.
                        If InStr(Controle.Name, "Lista") Or InStr(Controle.Name, "Grid") Then
                            For Each row As DataGridViewRow In DirectCast(Controle, DataGridView).Rows
                                ' A row whose first cell contains "*" is a required entry, and its
                                ' value is read from cell 2. For example, a row with cell 0
                                ' "Valor*" and cell 2 "0,00" fails with NomeCampo "Valor".
                                If InStr(row.Cells(0).Value, "*") Then
                                    If String.IsNullOrEmpty(row.Cells(2).Value) Or row.Cells(2).Value = "0,00" Then
                                        NomeCampo = Replace(row.Cells(0).Value, "*", "")
                                        Return False
                                    End If
                                End If
                            Next
                        End If
                    End With
            End Select

            Return True
        End Function

        Public Sub SetarCamposObjeto(Formulario As Form, Objeto As Object)
            ' Only properties whose getter is not flagged virtual are copied, which excludes
            ' Overridable properties. Each property is matched to a control with the same name.
            For Each propriedade As PropertyInfo In Objeto.GetType().GetProperties.Where(Function(x) Not x.GetGetMethod.IsVirtual)

                ' Values that convert to an empty string or are Nothing are skipped, so the
                ' existing control text is kept for them.
                If propriedade.CanRead And Not String.IsNullOrEmpty(propriedade.GetValue(Objeto)) Then
                    SetarValorCampo(Formulario, propriedade.Name, propriedade.GetValue(Objeto))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes Valor into the Text of the first control in tab order whose name matches
        ''' NomeCampo, ignoring case, and stops there. Returns False when no control has that name.
        ''' </summary>
        Public Function SetarValorCampo(Formulario As Form, NomeCampo As String, Valor As String) As Boolean
            Dim Controle As Control = Formulario.GetNextControl(Formulario, True)

            Do While Not Controle Is Nothing
                If Controle.Name.ToLower() = NomeCampo.ToLower() Then
                    Controle.Text = Valor
                    Return True
                End If

                Controle = Formulario.GetNextControl(Controle, True)
            Loop

            Return False
        End Function

        ''' <summary>
        ''' Limpar formulário para novo cadastro
        ''' </summary>
        ''' <param name="Formulario">Formulário</param>
        ''' <param name="CampoID">Campo "ID" do Formulario [Opcional]</param>
        ''' <param name="ArrayFieldsEx">Array de Campos a ignorar [Opcional]</param>
        ''' <returns>Booleano</returns>
        ''' <example>Utilize da seguinte forma:
        ''' <code>
        '''   objControles.objFormularios.LimparDados(Me, "txtID")
        ''' </code>
        ''' </example>
        Public Function LimparDados(Formulario As Form, Optional CampoID As String = "", Optional ArrayFieldsEx As String = "") As Boolean
            ' Every control that is not listed in ArrayFieldsEx is reset by LimparDadosControle.
            ' The ID control is then re-enabled, undoing the grey, disabled state that LinkarDados
            ' gives it.
            Dim ctrl As Control = Formulario.GetNextControl(Formulario, True)

            Try
                Do While Not ctrl Is Nothing
                    If Not objFuncoes.InArray(ArrayFieldsEx, ctrl.Name, ",") Then LimparDadosControle(ctrl, CampoID)

                    If ctrl.Name.ToLower() = CampoID.ToLower() Then
                        If TypeOf ctrl Is MaskedTextBox Then
                            ' A masked ID box is given the required colour, so the parameterless
                            ' ValidarCamposObrigatorios will demand it. Any other ID box becomes
                            ' white.
                            ctrl.BackColor = Color.FromArgb(255, 255, 200)
                            ctrl.Enabled = True
                        Else
                            ctrl.BackColor = Color.White
                            ctrl.Enabled = True
                        End If
                    End If

                    ctrl = Formulario.GetNextControl(ctrl, True)
                Loop

                Return True
            Catch ex As Exception
                ' On an error the walk stops, controls already cleared stay cleared, and False is
                ' returned.
                objFuncoes.GravarLogEx("logControles", "LimparFormulario", ex, True)
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Resets one control to its blank state according to its type. Types not listed here, such
        ''' as labels or grids, are left untouched.
        ''' </summary>
        Private Sub LimparDadosControle(Controle As Control, Optional CampoID As String = "")
            Select Case True
                Case TypeOf Controle Is TextBox

                    ' Verificação do tipo de maskTextBox
                    If Controle.GetType().Name = "IntegerTextBox" Then
                        ' The Tag of an IntegerTextBox acts as its default value. For example, Tag
                        ' "1" refills the box with "1", while an empty Tag clears it.
                        If CStr(Controle.Tag) <> "" Then
                            Controle.Text = Controle.Tag
                        Else
                            Controle.Text = ""
                        End If
                    ElseIf Controle.GetType().Name = "CurrencyTextBox" Then
                        ' The number 0 is converted to the text "0".
                        Controle.Text = 0
                    Else
                        ' Boxes whose name contains "Color" show a colour through their BackColor,
                        ' so they are reset to white and their text is kept.
                        If InStr(Controle.Name, "Color") Then
                            Controle.BackColor = Color.White
                        Else
                            ' A "_" in the Tag marks a box that LinkarDados may lock. Clearing
                            ' unlocks it and restores black text.
                            If InStr(Controle.Tag, "_") > 0 Then
                                DirectCast(Controle, Windows.Forms.TextBox).ReadOnly = False
                                Controle.ForeColor = Color.Black
                            End If

                            ' A "$" in the Tag marks a money field, which restarts at "0,00"
                            ' instead of empty.
                            If InStr(Controle.Tag, "$") Then
                                Controle.Text = "0,00"
                            Else
                                Controle.Text = ""
                            End If
                        End If
                    End If

                Case TypeOf Controle Is MaskedTextBox
                    Controle.Text = ""

                    'Caso seja data, Carrega com a data atual
                    If InStr(Controle.Name, "Data") Then
                        If Controle.BackColor = Color.FromArgb(255, 255, 200) Then Controle.Text = DateTime.Now.ToString("dd/MM/yyyy")
                    ElseIf InStr(Controle.Name, "Hora") Then
                        If Controle.BackColor = Color.FromArgb(255, 255, 200) Then Controle.Text = DateTime.Now.ToString("HH:mm")
                    End If

                Case TypeOf Controle Is ComboBox
                    ' Se o combobox é de lista --> Seta a posição [0] | Senão --> Limpa o Item
                    If DirectCast(Controle, Windows.Forms.ComboBox).DropDownStyle = ComboBoxStyle.DropDownList Then
                        If DirectCast(Controle, Windows.Forms.ComboBox).Items.Count > 0 Then DirectCast(Controle, Windows.Forms.ComboBox).SelectedIndex = 0
                    Else
                        DirectCast(Controle, Windows.Forms.ComboBox).Text = ""
                        DirectCast(Controle, Windows.Forms.ComboBox).SelectedIndex = -1
                        DirectCast(Controle, Windows.Forms.ComboBox).ResetText()
                    End If
                Case TypeOf Controle Is CheckBox
                    DirectCast(Controle, Windows.Forms.CheckBox).Checked = False
                Case TypeOf Controle Is DateTimePicker
                    ' The value goes back to now and the checkbox is cleared, which marks the date
                    ' as not given when the picker shows a checkbox.
                    DirectCast(Controle, Windows.Forms.DateTimePicker).Value = DateTime.Now
                    DirectCast(Controle, Windows.Forms.DateTimePicker).Checked = False
                Case TypeOf Controle Is ListView
                    DirectCast(Controle, Windows.Forms.ListView).Items.Clear()
            End Select
        End Sub

        ''' <summary>
        ''' Linkar os valores a um formulário
        ''' </summary>
        ''' <param name="Formulario">Formulário</param>
        ''' <param name="Conexao">Conexão com Banco de Dados</param>
        ''' <param name="SQL">Script de exibição do Cadastro</param>
        ''' <param name="CampoID">Campo "ID" do Formulario [Opcional]</param>
        ''' <returns>Booleano</returns>
        ''' <example>Utilize da seguinte forma:
        ''' <code>objControles.objFormularios.LinkarDados(Me, objConexao, "SELECT * FROM [TabelaMaster] WHERE [ID] = 1", "txtID")</code>
        ''' </example>
        Public Function LinkarDados(Formulario As Form, Conexao As clsConexao, SQL As String, Optional CampoID As String = "") As Boolean
            ' Runs the query through AbrirSQL and fills the form from the resulting table using
            ' the DataTable overload, without any excluded fields.
            Return LinkarDados(Formulario, Conexao.AbrirSQL(SQL, True, False), CampoID)
        End Function

        ''' <summary>
        ''' Linkar os valores a um formulário
        ''' </summary>
        ''' <param name="Formulario">Formulário</param>
        ''' <param name="dt">Tabela contendo os dados a linkar</param>
        ''' <param name="CampoID">Campo "ID" do Formulario [Opcional]</param>
        ''' <param name="ArrayFieldsEx">Array de Campos a ignorar [Opcional]</param>
        ''' <returns>Booleano</returns>
        ''' <example>Utilize da seguinte forma:
        ''' <code>objControles.objFormularios.LinkarDados(Me, dt, "txtID", "NomeCampo1,NomeCampo2")</code>
        ''' </example>
        Public Function LinkarDados(Formulario As Form, dt As DataTable, Optional CampoID As String = "", Optional ArrayFieldsEx As String = "") As Boolean
            Try
                Dim Nome As String = ""
                ' Only dt.Rows(0) is read. Each control takes the column with its own name, so
                ' every control of a handled type needs a matching column, or the lookup throws
                ' and the remaining controls are not filled.
                Dim ctrl As Control = Formulario.GetNextControl(Formulario, True)

                If dt.Rows.Count > 0 Then
                    Do While Not ctrl Is Nothing
                        ' The controls IDEntidade and IDVeicEquip read their column name from
                        ' AccessibleName instead of their own name.
                        Nome = IIf(ctrl.Name = "IDEntidade" Or ctrl.Name = "IDVeicEquip", ctrl.AccessibleName, ctrl.Name)

                        ' An empty ArrayFieldsEx excludes nothing.
                        If Not objFuncoes.InArray(ArrayFieldsEx, Nome, ",") Or ArrayFieldsEx = "" Then
                            ' The ID control keeps its current text, trimmed, and is greyed and
                            ' disabled so the key of a loaded record cannot be edited. LimparDados
                            ' re-enables it.
                            If LCase(Nome) = LCase(CampoID) And CampoID <> "" Then
                                ctrl.Text = Trim(ctrl.Text)
                                ctrl.BackColor = Color.LightGray
                                ctrl.Enabled = False

                            Else
                                ' Controls whose name ends in "ex" are never filled from the
                                ' table.
                                If Right(LCase(Nome), 2) = "ex" Then
                                Else
                                    Select Case True
                                        ' IntegerTextBox is tested before the general TextBox case
                                        ' so that it gets its own rule. A stored "0" leaves the
                                        ' box showing its current value, for example the Tag
                                        ' default set by LimparDados.
                                        Case ctrl.GetType().Name = "IntegerTextBox"
                                            If dt.Rows(0)(Nome).ToString <> "0" Then
                                                ctrl.Text = dt.Rows(0)(Nome).ToString
                                            End If

                                        Case TypeOf ctrl Is TextBox
                                            ' A "_" Tag locks the box read-only once a stored
                                            ' value is shown, and unlocks it when the column is
                                            ' empty. LimparDadosControle undoes the lock.
                                            If InStr(ctrl.Tag, "_") > 0 Then
                                                If dt.Rows(0)(Nome).ToString <> "" Then
                                                    ctrl.Text = dt.Rows(0)(Nome).ToString
                                                    DirectCast(ctrl, TextBox).ReadOnly = True
                                                Else
                                                    ctrl.Text = ""
                                                    DirectCast(ctrl, TextBox).ReadOnly = False
                                                End If
                                            Else
                                                If InStr(ctrl.Name, "Color") Then
                                                    If dt.Rows(0)(Nome).ToString <> "" Then
                                                        ' A "Color" box stores a colour as an ARGB integer.
                                                        ' For example, -16777216 gives opaque black, and an
                                                        ' empty value gives white.
                                                        ctrl.BackColor = Color.FromArgb(dt.Rows(0)(Nome))
                                                    Else
                                                        ctrl.BackColor = Color.White
                                                    End If
                                                Else
                                                    ctrl.Text = dt.Rows(0)(Nome).ToString()
                                                End If
                                            End If

                                        Case TypeOf ctrl Is MaskedTextBox
                                            ctrl.Text = dt.Rows(0)(Nome).ToString()

                                        Case TypeOf ctrl Is ComboBox
                                            If DirectCast(ctrl, ComboBox).Sorted = False Then
                                                ' O Combobox não está ordenado | Precisa ser totalmente reescrito
                                                If VerificaComboBox(DirectCast(ctrl, ComboBox)) Then
                                                    ' Setar Texto
                                                    objCombo.SetarComboTxt(DirectCast(ctrl, ComboBox), dt.Rows(0)(Nome))
                                                ElseIf Not IsDBNull(dt.Rows(0)(Nome)) Then
                                                    ' Setar ID (a null leaves the combo as it is)
                                                    If Left(LCase(Nome), 2) = "id" Then
                                                        ' Columns whose name starts with "id" select the
                                                        ' item by its bound value, which needs a
                                                        ' ValueMember. Other columns hold a position in the
                                                        ' list, such as 2 for the third item.
                                                        DirectCast(ctrl, ComboBox).SelectedValue = CInt(dt.Rows(0)(Nome))
                                                    Else
                                                        DirectCast(ctrl, ComboBox).SelectedIndex = CInt(dt.Rows(0)(Nome))
                                                    End If
                                                End If
                                            ElseIf DirectCast(ctrl, ComboBox).Sorted Then
                                                ' Ordenado
                                                DirectCast(ctrl, ComboBox).Text = dt.Rows(0)(Nome)
                                            End If

                                        Case TypeOf ctrl Is CheckBox
                                            ' A null column leaves the box unchecked.
                                            DirectCast(ctrl, CheckBox).Checked = Not IsDBNull(dt.Rows(0)(Nome)) AndAlso CBool(dt.Rows(0)(Nome))

                                        Case TypeOf ctrl Is DateTimePicker
                                            If Not IsDBNull(dt.Rows(0)(Nome)) Then
                                                ' A null date keeps the picker's current value.
                                                DirectCast(ctrl, DateTimePicker).Value = dt.Rows(0)(Nome)
                                            End If
                                    End Select
                                End If
                            End If
                        End If

                        ctrl = Formulario.GetNextControl(ctrl, True)
                    Loop
                End If

                ' Lets the form process pending window messages, so the filled values are painted
                ' before the method returns. An empty table leaves the form unchanged and still
                ' returns True.
                Application.DoEvents()
                Return True
            Catch ex As Exception
                ' Any failure is logged and turned into False. Controls filled before the error
                ' keep their new values.
                objFuncoes.GravarLogEx("logControles", "LinkarDados", ex, True)
                Return False
            End Try
        End Function


    End Class

End Class
