' Runs a SQL query through the given connection and copies each column's value into the form
' control whose name matches the column, ignoring case, writing it in a way chosen by the control
' type. For every row and every column it walks the form's whole tab order with GetNextControl, so
' with several rows the last row's values win for text boxes, check boxes and date pickers, while
' combo boxes always read row zero. Any exception is logged rather than passed to the caller.
Partial Public Class clsControles

    Partial Public Class clsFormularios

        Public Sub LinkarDadosSQL(Conexao As clsConexao, Formulario As Form, SQL As String)

            Try
                ' The Using block disposes the returned table once filling ends, including when an
                ' exception leaves the block.
                Using tblColuna As DataTable = Conexao.AbrirSQL(SQL, True, False)
                    If tblColuna.Rows.Count > 0 Then
                        For Each Linha As DataRow In tblColuna.Rows
                            For Each Campo As DataColumn In tblColuna.Columns
                                ' Starting from the form itself with forward set to True yields
                                ' the first control in tab order, and later calls also reach
                                ' controls nested inside containers.
                                Dim ctrlComponente As Control = Formulario.GetNextControl(Formulario, True)
                                While Not (ctrlComponente Is Nothing)
                                    ' A control named "IdCliente" matches a column "idcliente",
                                    ' because both sides are lowered before comparing.
                                    If ctrlComponente.Name.ToLower = Campo.ColumnName.ToLower Then
                                        Select Case True
                                            Case TypeOf ctrlComponente Is TextBox
                                                ' A Tag containing "_" makes the box lock once it
                                                ' holds a value: any value other than "0" or empty
                                                ' is shown read-only, while "0" or empty clears the
                                                ' box and reopens it for typing.
                                                If InStr(ctrlComponente.Tag, "_") > 0 Then
                                                    If Linha(Campo).ToString <> "0" And Linha(Campo).ToString <> "" Then
                                                        ctrlComponente.Text = Linha(Campo).ToString
                                                        CType(ctrlComponente, TextBox).ReadOnly = True
                                                    Else
                                                        ctrlComponente.Text = ""
                                                        CType(ctrlComponente, TextBox).ReadOnly = False
                                                    End If
                                                ElseIf InStr(ctrlComponente.Name, "Color") <> 0 Then
                                                    ' Names containing "Color" treat the value as an
                                                    ' ARGB integer for the background; a null gives an
                                                    ' empty string from ToString, so it falls back to
                                                    ' white.
                                                    ctrlComponente.BackColor = If(Linha(Campo).ToString <> "", System.Drawing.Color.FromArgb(Linha(Campo)), System.Drawing.Color.White)
                                                Else
                                                    ctrlComponente.Text = Linha(Campo).ToString
                                                End If
                                            Case TypeOf ctrlComponente Is MaskedTextBox
                                                ctrlComponente.Text = Linha(Campo).ToString
                                            Case TypeOf ctrlComponente Is ComboBox
                                                ' In an unsorted list, a name starting with "id"
                                                ' selects by value, so a value of 3 in "idEstado"
                                                ' sets SelectedValue to 3; any other name uses the
                                                ' stored number as a position, so 2 selects the
                                                ' third item.
                                                If CType(ctrlComponente, ComboBox).Sorted = False Then
                                                    If VerificaComboBox(CType(ctrlComponente, ComboBox)) Then
                                                        objCombo.SetarComboTxt(ctrlComponente, tblColuna.Rows(0)(ctrlComponente.Name))
                                                    ElseIf IsDBNull(tblColuna.Rows(0)(ctrlComponente.Name)) Then
                                                        ' A null leaves the list as it is.
                                                    ElseIf Left(LCase(ctrlComponente.Name), 2) = "id" Then
                                                        CType(ctrlComponente, ComboBox).SelectedValue = CInt(tblColuna.Rows(0)(ctrlComponente.Name))
                                                    Else
                                                        CType(ctrlComponente, ComboBox).SelectedIndex = tblColuna.Rows(0)(ctrlComponente.Name)
                                                    End If
                                                ElseIf CType(ctrlComponente, ComboBox).Sorted = True Then
                                                    ' A sorted list is matched by its displayed text
                                                    ' instead.
                                                    CType(ctrlComponente, ComboBox).Text = tblColuna.Rows(0)(ctrlComponente.Name)
                                                End If
                                            Case TypeOf ctrlComponente Is CheckBox
                                                ' A null value clears the check rather than raising
                                                ' a conversion error.
                                                CType(ctrlComponente, CheckBox).Checked = Not IsDBNull(Linha(Campo)) AndAlso CBool(Linha(Campo))
                                            Case TypeOf ctrlComponente Is DateTimePicker
                                                ' A null date leaves the picker showing whatever
                                                ' value it already had.
                                                If Not IsDBNull(Linha(Campo)) Then CType(ctrlComponente, DateTimePicker).Value = Linha(Campo)
                                        End Select
                                    End If
                                    ' The loop ends when no further control in tab order remains
                                    ' and Nothing is returned.
                                    ctrlComponente = Formulario.GetNextControl(ctrlComponente, True)
                                End While
                            Next
                        Next
                    End If

                End Using

            Catch ex As Exception
                ' Errors are recorded in the "logControles" log, so a failed query or a bad
                ' conversion leaves the form partly filled.
                objFuncoes.GravarLogEx("logControles", "LinkarDadosSQL", ex, True)
            End Try


        End Sub

    End Class

End Class
