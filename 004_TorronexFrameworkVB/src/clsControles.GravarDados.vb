Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Forms.DataVisualization.Charting
Partial Public Class clsControles
    Partial Public Class clsFormularios

        ''' <summary>
        ''' Walks the form's controls in tab order and builds three parallel lists, chosen by
        ''' control type: column names, INSERT values and UPDATE assignments. Controle is the key
        ''' control, and its AccessibleName, or else its Name, is the key column. A disabled key
        ''' with a value updates by key; otherwise the method runs INSERT ... ON DUPLICATE KEY
        ''' UPDATE, fills an empty key with Conexao.UltimoID and disables the key. Returns True only
        ''' after a write.
        ''' </summary>
        Public Function GravarDados(ByVal Conexao As clsConexao, ByVal Formulario As Form, ByVal Tabela As String, ByVal Controle As Control, ParamArray CamposValores() As String) As Boolean
            Dim Campos As String = ""
            Dim Valores As String = ""
            Dim UpValores As String = ""
            Dim Campo As String = ""
            Dim DadosID As String
            ' Default flags are cleared on the other records only once this one is saved.
            Dim LimparPadroes As New List(Of String)
            ' Mandatory-field validation runs before any SQL is built, and a failure returns False
            ' without touching the database.
            If Not ValidarCamposObrigatorios(Formulario, CType(Nothing, TextBox)) Then
                Return False
            End If
            DadosID = If(Controle.AccessibleName <> "", Controle.AccessibleName, Controle.Name)
            ' The key value is quoted only when the key control's exact type name is TextBox or
            ' MaskedTextBox. A derived type such as IntegerTextBox is used unquoted.
            Dim DadosVal As String = IIf(Controle.GetType.Name = "TextBox" Or Controle.GetType.Name = "MaskedTextBox", "'" & objFuncoes.TrataTextoSQL(Controle.Text, 0, False) & "'", Controle.Text)
            ' Passing the form itself starts the walk at its first control in tab order.
            ' GetNextControl also descends into child containers.
            Dim Control As Control = Formulario.GetNextControl(Formulario, True)
            Try
                While Not Control Is Nothing
                    ' IDEntidade and IDVeicEquip take their column name from AccessibleName. Every
                    ' other control uses its own Name.
                    Campo = IIf(Control.Name = "IDEntidade" Or Control.Name = "IDVeicEquip", Control.AccessibleName, Control.Name)
                    ' Controls whose name ends in "ex", in any case, or whose column name is empty
                    ' are not saved; for example, "NomeEx" is skipped.
                    If Right(Campo.ToLower, 2) <> "ex" And Campo <> "" Then
                        ' The first matching type wins. Subclasses of TextBox such as
                        ' IntegerTextBox are handled inside the TextBox branch by their type name.
                        Select Case True
                            Case TypeOf Control Is TextBox
                                ' A Tag containing "_" marks a lookup field. When its text
                                ' contains ":", only objFuncoes.GetCodigo(Text, 0) is stored.
                                If InStr(Control.Tag, "_") > 0 Then
                                    If InStr(Control.Text, ":") > 0 Then
                                        Select Case True
                                            ' Lookups with these tags store the code as quoted
                                            ' text; all other lookups store it unquoted as a
                                            ' number.
                                            Case objFuncoes.Contains(Control.Tag, "est_pro_gru", "fat_doc_mod", "fat_opf_nat", "icm_cst", "icm_cso", "fat_icm_aju_tab", "fat_icm_dec_tab", "fat_icm_dec_tab")
                                                Campos = objFuncoes.Concat(Campos, Campo, ",")
                                                Valores = objFuncoes.Concat(Valores, "'" & objFuncoes.TrataTextoSQL(CStr(objFuncoes.GetCodigo(Control.Text, 0)), 0, False) & "'", ",")
                                                UpValores = objFuncoes.Concat(UpValores, Campo & "='" & objFuncoes.TrataTextoSQL(CStr(objFuncoes.GetCodigo(Control.Text, 0)), 0, False) & "'", ",")
                                            Case Else
                                                Campos = objFuncoes.Concat(Campos, Campo, ",")
                                                Valores = objFuncoes.Concat(Valores, objFuncoes.GetCodigo(Control.Text, 0), ",")
                                                UpValores = objFuncoes.Concat(UpValores, Campo & "=" & objFuncoes.GetCodigo(Control.Text, 0), ",")

                                                ' For IDCidade, when the table has a Cidade column,
                                                ' the name part is split on "/" into Cidade and UF.
                                                ' "Campinas / SP" writes Cidade='Campinas' and
                                                ' UF='SP' after trimming.
                                                If Control.Name = "IDCidade" And Conexao.VerificarCampo(Tabela, "Cidade") Then
                                                    Dim NomeCidade As String = objFuncoes.GetNome(Control.Text, "")
                                                    ' Nothing compared as an Integer is 0, so this tests
                                                    ' that "/" occurs in the name.
                                                    If InStr(NomeCidade, "/") <> Nothing Then
                                                        Dim Cidade As String = NomeCidade.Split("/")(0)
                                                        Dim UF As String = NomeCidade.Split("/")(1)
                                                        Campos = objFuncoes.Concat(Campos, "Cidade", ",")
                                                        Valores = objFuncoes.Concat(Valores, "'" & objFuncoes.TrataTextoSQL(Trim(Cidade), 0, False) & "'", ",")
                                                        UpValores = objFuncoes.Concat(UpValores, "Cidade='" & objFuncoes.TrataTextoSQL(Trim(Cidade), 0, False) & "'", ",")
                                                        Campos = objFuncoes.Concat(Campos, "UF", ",")
                                                        Valores = objFuncoes.Concat(Valores, "'" & objFuncoes.TrataTextoSQL(Trim(UF), 0, False) & "'", ",")
                                                        UpValores = objFuncoes.Concat(UpValores, "UF='" & objFuncoes.TrataTextoSQL(Trim(UF), 0, False) & "'", ",")
                                                    End If
                                                End If
                                        End Select
                                    Else
                                        ' A lookup with no ":" in its text (empty or free text)
                                        ' inserts 0. On UPDATE these tag groups get '' and the
                                        ' rest get 0.
                                        If objFuncoes.Contains(Control.Tag, "pro_gru", "opf_nat", "icm_cst", "icm_cso") Then
                                            Campos = objFuncoes.Concat(Campos, Campo, ",")
                                            Valores = objFuncoes.Concat(Valores, 0, ",")
                                            UpValores = objFuncoes.Concat(UpValores, Campo & "=''", ",")
                                        Else
                                            Campos = objFuncoes.Concat(Campos, Campo, ",")
                                            Valores = objFuncoes.Concat(Valores, 0, ",")
                                            UpValores = objFuncoes.Concat(UpValores, Campo & "=0", ",")
                                        End If

                                    End If
                                Else
                                    Select Case True
                                        ' TextBox subtypes are recognised by type name or Tag.
                                        ' IntegerTextBox goes through sqlNumber. CurrencyTextBox,
                                        ' or a Tag containing "$", goes through sqlDecimal. A name
                                        ' containing "Color" saves the control's BackColor as an
                                        ' ARGB integer.
                                        Case Control.GetType.Name = "IntegerTextBox"
                                            Campos = objFuncoes.Concat(Campos, Campo, ",")
                                            Valores = objFuncoes.Concat(Valores, objFuncoes.sqlNumber(Control.Text, 0), ",")
                                            UpValores = objFuncoes.Concat(UpValores, Campo & "=" & objFuncoes.sqlNumber(Control.Text, 0), ",")
                                        Case Control.GetType.Name = "CurrencyTextBox" Or InStr(Control.Tag, "$")
                                            Campos = objFuncoes.Concat(Campos, Campo, ",")
                                            Valores = objFuncoes.Concat(Valores, objFuncoes.sqlDecimal(Trim(CType(Control, TextBox).Text)), ",")
                                            UpValores = objFuncoes.Concat(UpValores, Campo & "=" & objFuncoes.sqlDecimal(Trim(CType(Control, TextBox).Text)), ",")
                                        Case InStr(Control.Name, "Color") <> Nothing
                                            ' Opaque white has ARGB -1, so a white colour box is
                                            ' saved as '' instead of a number.
                                            If Control.BackColor.ToArgb <> "-1" Then
                                                Campos = objFuncoes.Concat(Campos, Campo, ",")
                                                Valores = objFuncoes.Concat(Valores, Control.BackColor.ToArgb, ",")
                                                UpValores = objFuncoes.Concat(UpValores, Campo & "=" & Control.BackColor.ToArgb, ",")
                                            Else
                                                Campos = objFuncoes.Concat(Campos, Campo, ",")
                                                Valores = objFuncoes.Concat(Valores, "''", ",")
                                                UpValores = objFuncoes.Concat(UpValores, Campo & "=''", ",")
                                            End If
                                        Case Else
                                            Campos = objFuncoes.Concat(Campos, Campo, ",")
                                            Valores = objFuncoes.Concat(Valores, "'" & objFuncoes.TrataTextoSQL(Trim(CType(Control, TextBox).Text), 0, False) & "'", ",")
                                            UpValores = objFuncoes.Concat(UpValores, Campo & "='" & objFuncoes.TrataTextoSQL(Trim(CType(Control, TextBox).Text), 0, False) & "'", ",")
                                    End Select
                                End If
                            Case TypeOf Control Is MaskedTextBox
                                ' The mask string decides the format: six digits become a number,
                                ' the date mask goes through sqlDate, and the phone masks are
                                ' saved as text with spaces removed.
                                Select Case CType(Control, MaskedTextBox).Mask
                                    Case "000000"
                                        Campos = objFuncoes.Concat(Campos, Campo, ",")
                                        Valores = objFuncoes.Concat(Valores, objFuncoes.sqlNumber(CType(Control, MaskedTextBox).Text, 0), ",")
                                        UpValores = objFuncoes.Concat(UpValores, Campo & "=" & objFuncoes.sqlNumber(CType(Control, MaskedTextBox).Text, 0), ",")
                                    Case "00/00/0000"
                                        Campos = objFuncoes.Concat(Campos, Campo, ",")
                                        Valores = objFuncoes.Concat(Valores, objFuncoes.sqlDate(CType(Control, MaskedTextBox).Text), ",")
                                        UpValores = objFuncoes.Concat(UpValores, Campo & "=" & objFuncoes.sqlDate(CType(Control, MaskedTextBox).Text), ",")
                                    Case "(00)0000-0000", "(00)00000-0000", "(00)90000-0000"
                                        ' A phone is kept only when the text is at least 13
                                        ' characters long; "(11)2345-6789" is exactly 13. Anything
                                        ' shorter is saved as ''.
                                        If Len(CType(Control, MaskedTextBox).Text) >= 13 Then
                                            Campos = objFuncoes.Concat(Campos, Campo, ",")
                                            Valores = objFuncoes.Concat(Valores, "'" & Replace(Trim(CType(Control, MaskedTextBox).Text), " ", "") & "'", ",")
                                            UpValores = objFuncoes.Concat(UpValores, Campo & "='" & Replace(Trim(CType(Control, MaskedTextBox).Text), " ", "") & "'", ",")
                                        Else
                                            Campos = objFuncoes.Concat(Campos, Campo, ",")
                                            Valores = objFuncoes.Concat(Valores, "''", ",")
                                            UpValores = objFuncoes.Concat(UpValores, Campo & "=''", ",")
                                        End If
                                    Case Else
                                        ' A completed mask is saved as quoted text. An incomplete
                                        ' one adds '' but then aborts the whole save with a
                                        ' message if MaskValidar rejects it.
                                        If CType(Control, MaskedTextBox).MaskCompleted Then
                                            Campos = objFuncoes.Concat(Campos, Campo, ",")
                                            Valores = objFuncoes.Concat(Valores, "'" & objFuncoes.TrataTextoSQL(Control.Text, 0, False) & "'", ",")
                                            UpValores = objFuncoes.Concat(UpValores, Campo & "='" & objFuncoes.TrataTextoSQL(Control.Text, 0, False) & "'", ",")
                                        Else
                                            Campos = objFuncoes.Concat(Campos, Campo, ",")
                                            Valores = objFuncoes.Concat(Valores, "''", ",")
                                            UpValores = objFuncoes.Concat(UpValores, Campo & "=''", ",")
                                            If Not objText.MaskValidar(CType(Control, MaskedTextBox), True) Then
                                                MsgBox("Campo " & Control.Name & " é inválido.", MsgBoxStyle.Critical)
                                                Return False
                                            End If
                                        End If

                                End Select


                            Case TypeOf Control Is ComboBox

                                ' An unsorted combo whose items look like "3-Ativo" saves the
                                ' number before the hyphen, here 3. Otherwise an "id…" field saves
                                ' SelectedValue, or Null when there is none, and any other field
                                ' saves SelectedIndex, which is -1 when nothing is selected. A
                                ' sorted combo saves its text quoted.
                                If CType(Control, ComboBox).Sorted = False Then
                                    If VerificaComboBox(Control) Then
                                        Campos = objFuncoes.Concat(Campos, Campo, ",")
                                        Valores = objFuncoes.Concat(Valores, objFuncoes.sqlNumber(CStr(Split(Control.Text, "-")(0)), 0), ",")
                                        UpValores = objFuncoes.Concat(UpValores, Campo & "=" & objFuncoes.sqlNumber(CStr(Split(Control.Text, "-")(0)), 0), ",")
                                    Else
                                        If Left(Campo.ToLower, 2) = "id" Then
                                            Campos = objFuncoes.Concat(Campos, Campo, ",")
                                            Valores = objFuncoes.Concat(Valores, "" & If(CType(Control, ComboBox).SelectedValue, "Null") & "", ",")
                                            UpValores = objFuncoes.Concat(UpValores, "" & (Campo & "=") & If(CType(Control, ComboBox).SelectedValue, "Null") & "", ",")
                                        Else
                                            Campos = objFuncoes.Concat(Campos, Campo, ",")
                                            Valores = objFuncoes.Concat(Valores, CType(Control, ComboBox).SelectedIndex, ",")
                                            UpValores = objFuncoes.Concat(UpValores, Campo & "=" & CType(Control, ComboBox).SelectedIndex, ",")
                                        End If
                                    End If
                                Else
                                    If CType(Control, ComboBox).Sorted Then
                                        Campos = objFuncoes.Concat(Campos, Campo, ",")
                                        Valores = objFuncoes.Concat(Valores, "'" & objFuncoes.TrataTextoSQL(CType(Control, ComboBox).Text, 0, False) & "'", ",")
                                        UpValores = objFuncoes.Concat(UpValores, Campo & "='" & objFuncoes.TrataTextoSQL(CType(Control, ComboBox).Text, 0, False) & "'", ",")
                                    End If
                                End If
                            ' Checkboxes save 1 or 0. A checked Padrao or PadraoFat queues a
                            ' statement that clears that flag on the other records, run only after
                            ' this record is written.
                            Case TypeOf Control Is CheckBox
                                Campos = objFuncoes.Concat(Campos, Campo, ",")
                                Valores = objFuncoes.Concat(Valores, IIf(CType(Control, CheckBox).Checked, 1, 0), ",")
                                UpValores = objFuncoes.Concat(UpValores, Campo & "=" & IIf(CType(Control, CheckBox).Checked, 1, 0), ",")
                                If CType(Control, CheckBox).Checked Then
                                    If Control.Name.ToLower = "padrao" Then
                                        LimparPadroes.Add("UPDATE " & Tabela & " SET Padrao=0 WHERE Padrao=1")
                                    ElseIf Control.Name.ToLower = "padraofat" Then
                                        LimparPadroes.Add("UPDATE " & Tabela & " SET PadraoFat=0 WHERE PadraoFat=1")
                                    End If
                                End If
                            Case TypeOf Control Is DateTimePicker
                                ' A value is written unless the picker shows a checkbox and it is
                                ' unchecked, in which case the column becomes Null.
                                If Not CType(Control, DateTimePicker).ShowCheckBox Or CType(Control, DateTimePicker).Checked Then
                                    Campos = objFuncoes.Concat(Campos, Campo, ",")
                                    Valores = objFuncoes.Concat(Valores, objFuncoes.sqlDateTime(CType(Control, DateTimePicker).Value), ",")
                                    UpValores = objFuncoes.Concat(UpValores, Campo & "=" & objFuncoes.sqlDateTime(CType(Control, DateTimePicker).Value), ",")
                                Else
                                    Campos = objFuncoes.Concat(Campos, Campo, ",")
                                    Valores = objFuncoes.Concat(Valores, "Null", ",")
                                    UpValores = objFuncoes.Concat(UpValores, Campo & "=Null", ",")
                                End If
                        End Select
                    End If
                    ' The loop ends when GetNextControl returns Nothing after the last control in
                    ' tab order.
                    Control = Formulario.GetNextControl(Control, True)
                End While
                ' Extra "Campo=Valor" pairs without "=" are ignored here. Only the text between
                ' the first and second "=" becomes the value: "Obs=a=b" inserts "a", while UPDATE
                ' receives the whole "Obs=a=b".
                If CamposValores.Count > 0 Then
                    For i As Integer = 0 To UBound(CamposValores)
                        If InStr(CamposValores(i), "=") > 0 Then
                            Campos = objFuncoes.Concat(Campos, CamposValores(i).Split("=")(0), ",")
                            Valores = objFuncoes.Concat(Valores, CamposValores(i).Split("=")(1), ",")
                            UpValores = objFuncoes.Concat(UpValores, CamposValores(i), ",")
                        End If
                    Next
                End If
                ' The UPDATE path needs a key column, a key value other than empty or "0", and a
                ' disabled key control, which the INSERT path below leaves behind. DataAlt=Now()
                ' is added only when the table has that column.
                If Trim(DadosID) <> "" And Trim(DadosVal) <> "" And Trim(DadosVal) <> "0" And Controle.Enabled = False Then
                    If Conexao.VerificarCampo(Tabela, "DataAlt") Then
                        UpValores = UpValores + ",DataAlt=Now()"
                    End If
                    Conexao.ExecutarSQLEx("UPDATE " & Tabela & " SET " & UpValores & " WHERE " & DadosID & " = " & DadosVal & "", True)
                    ' The flag-clearing statements skip the current record through the @ID
                    ' parameter, so this record keeps its Padrao or PadraoFat of 1.
                    For Each SQLPadrao In LimparPadroes : Conexao.ExecutarSQLParam(SQLPadrao & " AND " & DadosID & "<>@ID", "@ID," & Controle.Text) : Next
                    Return True
                ElseIf Trim(DadosID) <> "" Then
                    ' A new record, or an existing key typed into an enabled control, goes through
                    ' INSERT ... ON DUPLICATE KEY UPDATE. An empty key control then receives
                    ' Conexao.UltimoID, which the flag clearing uses to exclude the new record.
                    ' The control is greyed and disabled so the next save takes the UPDATE path.
                    Conexao.ExecutarSQLEx("INSERT INTO " & Tabela & "(" & Campos & ") VALUES (" & Valores & ") ON DUPLICATE KEY UPDATE " & UpValores & "", True)
                    If Controle.Text = "" Then
                        Controle.Text = Conexao.UltimoID
                    End If
                    For Each SQLPadrao In LimparPadroes : Conexao.ExecutarSQLParam(SQLPadrao & " AND " & DadosID & "<>@ID", "@ID," & Controle.Text) : Next
                    Controle.BackColor = Color.LightGray
                    Controle.Enabled = False
                    Return True
                Else
                    MsgBox("Não foi possível Gravar os Dados.", MsgBoxStyle.Critical)
                End If
            Catch ex As Exception
                ' Any exception is logged together with Conexao.UltimoErro, and the method falls
                ' through to return False.
                objFuncoes.GravarLogEx("logControles", "GravarDados", ex, True)
                objFuncoes.GravarLog("logControles", "GravarDados", Conexao.UltimoErro, False)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' True only for a combo with no DataSource whose first item contains "-". A bound or empty
        ''' combo returns False.
        ''' </summary>
        Private Function VerificaComboBox(ByVal Combo As ComboBox) As Boolean
            If IsNothing(Combo.DataSource) Then
                If Combo.Items.Count > 0 Then
                    If InStr(Combo.Items(0), "-") Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Function
    End Class
End Class
