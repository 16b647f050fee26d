' Adds helper buttons and behaviour to WinForms input controls, checks and normalises masked date
' and text fields, writes formatted lines into a RichTextBox, and fills combo boxes from SQL
' queries or DataTables. AdicionarRegrasFormulario walks a form in tab order and calls
' AdicionarRegra for each masked field, picking a button type from the field's name.
' AdicionarRegra docks a flat button inside the field and wires it to the calendar, folder or file
' pickers. The combo helpers build a query, bind the resulting DataTable, then pick a default item
' through SetarComboID. SetComboTextbox1 and SetComboTextbox2 keep an ID TextBox and its combo in
' step.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Partial Public Class clsControles
    Private Shared objFuncoes As New clsFuncoes
    Private Shared objArquivos As New clsArquivos
    Private Shared objValidacoes As New clsFuncoes
    Private Shared NomeGrupo As String
    ''' <summary>
    ''' Public helper groups, one instance each, reached through an instance of this class, for
    ''' example TextBox.MaskRawText.
    ''' </summary>
    Public TextBox As New clsTextBox
    Public ComboBox As New clsComboBox
    Public ListBox As New clsListBox
    Public Forms As New clsFormularios
    Public ListView As New clsListView
    Public TreeView As New clsTreeView
    Public DataGrid As New clsDataGridView
    Public TableLayout As New clsTableLayoutPanel
    Public MyMessageBox As New clsMyMessageBox
    Public GroupBox As New clsGroupBox
    Public Panel As New clsPanel
    Public Chart As New clsChart
    ''' <summary>
    ''' Holds the button most recently built by AdicionarRegra and is replaced on every call; the
    ''' click lambdas capture Controle, not this field.
    ''' </summary>
    Private BotaoAcao As Button = Nothing
    ''' <summary>
    ''' Supplies the folder and file dialogs used by AcaoDiretorio and AcaoArquivo.
    ''' </summary>
    Private objComputer As New clsComputer
    ''' <summary>
    ''' https://stackoverflow.com/questions/46553671/basic-ui-checkbox-color-theme-change-visual-basic
    ''' Disables visual styles for a control.
    ''' </summary>
    ''' <param name="control">The control to disable visual styles for.</param>
    Public Sub DisableVisualStyles(control As Control)
        ' Passing empty strings to SetWindowTheme detaches the window from the visual style, so
        ' plain colours such as BackColor are drawn; on systems without themes there is nothing to
        ' turn off.
        If OSFeature.Feature.IsPresent(OSFeature.Themes) Then
            SetWindowTheme(control.Handle, "", "")
        End If
    End Sub
    ''' <summary>
    ''' Native uxtheme entry point used only by DisableVisualStyles.
    ''' </summary>
    <DllImport("uxtheme.dll", EntryPoint:="SetWindowTheme")>
    Private Shared Function SetWindowTheme(hWnd As IntPtr, appname As String, idlist As String) As Integer
    End Function
    ''' <summary>
    ''' 1.26
    ''' </summary>
    ''' <param name="Formulario"></param>
    ''' <param name="Controle"></param>
    ''' <param name="Acao"></param>
    ''' <param name="Obrigatorio"></param>
    ''' <param name="DefaultValue"></param>
    ''' <param name="AccessibleName"></param>
    ''' <param name="AccessibleDescription"></param>
    Public Sub AdicionarRegra(Formulario As Form,
                              Controle As Control,
                              Acao As String,               ' Acao = (Botão adicionado)
                              Optional Obrigatorio As Boolean = False,
                              Optional DefaultValue As String = "",
                              Optional AccessibleName As String = "",
                              Optional AccessibleDescription As String = "")
                                                            ' Procura   = (Botão de Procura)
                                                            ' Procura_W = (Inicio da descrição da Procura)
                                                            ' Diretorio = (Botão de Diretório)
                                                            ' Data      = (Botão com Calendário)
        BotaoAcao = New Button
        ' Larger fonts get a 32x24 button, because Width is set after Size; otherwise the button
        ' is 16x16.
        If Controle.Font.Size > 10 Then
            BotaoAcao.Size = New Size(24, 24)
            BotaoAcao.Width = 32
        Else
            BotaoAcao.Size = New Size(16, 16)
        End If
        BotaoAcao.FlatStyle = FlatStyle.Flat
        BotaoAcao.Cursor = Cursors.Default
        ' InStr returns a position, and Or of two positions is non-zero when either text is found,
        ' so any Acao containing "Procura" or an underscore takes this branch. No click handler is
        ' attached here; the action is stored in the control's Tag.
        If InStr(Acao, "Procura") Or InStr(Acao, "_") Then
            BotaoAcao.Name = "Proc" & Controle.Name
            BotaoAcao.Image = My.Resources.search
            Controle.Tag = Acao
        ElseIf Acao = "Diretorio" Then
            BotaoAcao.Name = "Pasta"
            BotaoAcao.Image = My.Resources.folder
            ' The lambda passes Controle as a Control; it is narrowed to the handler's parameter
            ' type only when the button is clicked.
            AddHandler BotaoAcao.Click, Sub(s, e) AcaoDiretorio(Controle)
        ElseIf Acao = "Arquivo" Then
            BotaoAcao.Name = "Arquivo"
            BotaoAcao.Image = My.Resources.folder
            AddHandler BotaoAcao.Click, Sub(s, e) AcaoArquivo(Controle)
        ElseIf Acao = "Data" Then
            BotaoAcao.Name = "Data"
            BotaoAcao.Image = My.Resources.calendar
            AddHandler BotaoAcao.Click, Sub(s, e) AcaoData(Controle)
            ' Date fields select all their text on focus and clear the selection when focus
            ' leaves, so a new date can be typed over the old one.
            AddHandler Controle.GotFocus, Sub(s, e) SetarFocoCampo(Controle, True)
            AddHandler Controle.Leave, Sub(s, e) SetarFocoCampo(Controle, False)
            AddHandler Controle.LostFocus, Sub(s, e) SetarFocoCampo(Controle, False)
        ElseIf Acao = "Mapa" Then
            BotaoAcao.Name = "Mapa"
            BotaoAcao.Image = My.Resources.map
        ElseIf Acao = "Insert" Then
            BotaoAcao.Name = "Insert"
            BotaoAcao.TextImageRelation = TextImageRelation.ImageBeforeText
            BotaoAcao.Font = New Font("Tahoma", 8, FontStyle.Bold)
            BotaoAcao.Image = My.Resources.insert
        ElseIf Acao = "Touch" Then
            BotaoAcao.Name = "Touch"
            BotaoAcao.TextImageRelation = TextImageRelation.ImageBeforeText
            BotaoAcao.Font = New Font("Tahoma", 8, FontStyle.Bold)
            BotaoAcao.Image = My.Resources.calculator
        Else
            BotaoAcao.Image = My.Resources.action
        End If
        ' The button keeps its action in Tag in every branch, so code handling the button can tell
        ' its purpose without parsing its name.
        BotaoAcao.Tag = Acao
        BotaoAcao.BackColor = Color.WhiteSmoke
        BotaoAcao.FlatAppearance.BorderSize = 0
        BotaoAcao.Dock = DockStyle.Right
        BotaoAcao.TabStop = False
        If DefaultValue <> "" Then
            Controle.Text = DefaultValue
        End If
        If Obrigatorio Then
            ' This light yellow is the required-field colour that AdicionarRegrasFormulario later
            ' compares against.
            Controle.BackColor = Color.FromArgb(255, 255, 200)
        End If
        If AccessibleName <> "" Then
            Controle.AccessibleName = AccessibleName
        End If
        If AccessibleDescription <> "" Then
            Controle.AccessibleDescription = AccessibleDescription
        End If
        ' The button becomes a child of the input control, docked right, so it sits inside the
        ' field; that child count is what AdicionarRegrasFormulario uses to skip fields already
        ' processed.
        Controle.Controls.Add(BotaoAcao)
    End Sub
    ''' <summary>
    ''' 1.26
    ''' </summary>
    ''' <param name="Formulario"></param>
    ''' <param name="ArrayCamposObrig"></param>
    Public Sub AdicionarRegrasFormulario(Formulario As Form, ParamArray ArrayCamposObrig() As String)
        Dim Controle As Control
        If Not IsNothing(ArrayCamposObrig) Then
            ' Done before the walk, whose date branch reads each field's back colour.
            Forms.MarcarCamposObrigatorios(Formulario, ArrayCamposObrig)
        End If
        ' GetNextControl with forward=True, starting from the form itself, visits the controls in
        ' tab order and returns Nothing after the last one, which ends the loop.
        Controle = Formulario.GetNextControl(Formulario, True)
        Do Until (Controle Is Nothing)
            If TypeOf Controle Is MaskedTextBox Then
                ' A field with a child control already has a button, so running this method twice
                ' does not stack buttons.
                If Controle.Controls.Count = 0 Then
                    ' The name tests run in this order, so a name containing both "Data" and "CEP"
                    ' is treated as a date; a name matching none of them gets no button.
                    If InStr(Controle.Name, "Data") Then
                        AdicionarRegra(Formulario, Controle, "Data")
                        ' Required date fields start filled with the current date and time, shown
                        ' through the field's mask.
                        If Controle.BackColor = Color.FromArgb(255, 255, 200) Then
                            Controle.Text = DateTime.Now
                        End If
                    ElseIf InStr(Controle.Name, "CEP") Then
                        AdicionarRegra(Formulario, Controle, "CEP")
                    ElseIf InStr(Controle.Name, "Telefone") Then
                        AdicionarRegra(Formulario, Controle, "WhatsApp")
                    ElseIf InStr(Controle.Name, "CPFCGC") Then
                        AdicionarRegra(Formulario, Controle, "CPFCGC")
                    End If
                End If
            End If
            Controle = Formulario.GetNextControl(Controle, True)
        Loop
    End Sub
    Private Sub AcaoData(Controle As MaskedTextBox)
        Using FormCal As New FormCalendario
            ' The calendar opens 20 pixels below and 4 pixels left of the field's top-left screen
            ' point, roughly under the field; the Using block disposes the dialog after it closes.
            Dim pnt = Controle.PointToScreen(Point.Empty)
            FormCal.Location = New Point(pnt.X - 4, pnt.Y + 20)
            FormCal.ShowDialog()
            ' An empty Retorno means no date was chosen, so the field keeps its text.
            If FormCal.Retorno <> "" Then
                Controle.Text = FormCal.Retorno
            End If
        End Using
    End Sub
    ''' <summary>
    ''' </summary>
    ''' <param name="Controle">TextBox</param>
    Private Sub AcaoDiretorio(Controle As TextBox)
        ' The current text is passed as the starting folder, and whatever the dialog returns
        ' replaces the text.
        Controle.Text = objComputer.BrowseFolder("Procurar Diretório", "", Controle.Text)
    End Sub
    ''' <summary>
    ''' OFD.Filter = "Excel Files *.xls (*.xls)|*.xls"
    ''' </summary>
    ''' <param name="Controle">TextBox</param>
    Private Sub AcaoArquivo(Controle As TextBox, Optional Parameters As String = "")
        ' Parameters is passed through as the dialog's second argument; the click handler in
        ' AdicionarRegra leaves it at its empty default.
        Controle.Text = objComputer.BrowseFile("Selecione o Arquivo.", Parameters, Controle.Text)
    End Sub
    Private Sub SetarFocoCampo(sender As Object, Opcao As Boolean)
        If Opcao Then
            ' sender must be a MaskedTextBox; AdicionarRegra passes the date field itself.
            CType(sender, MaskedTextBox).SelectAll()
        Else
            CType(sender, MaskedTextBox).DeselectAll()
        End If
    End Sub
    Public Class clsTextBox
        ''' <summary>
        '''       MaskTextBox2.Mask = "00/00/0000";
        '''       MaskValidarData(MaskTextBox2, "01/01/1900");
        ''' </summary>
        ''' <param name="Objeto"></param>
        ''' <param name="Data"></param>
        ''' <returns></returns>
        Public Function MaskValidarData(Objeto As MaskedTextBox, Optional Data As String = "") As Boolean
            ' With a "00/00/0000" mask a full date has 8 digits once literals are removed, so
            ' fewer means it is incomplete; the field is then reset to Data, which defaults to
            ' empty.
            If Len(MaskRawText(Objeto)) < 8 Then
                ' Se a data digitada é invalida, limpo o campo e retorno a Data informada
                Objeto.Text = Data
                Return False
            End If
            ' Eight digits can still be no date, for example "31/02/2024", so IsDate checks the
            ' shown text as well.
            If IsDate(Objeto.Text) = False Then
                ' Se a data digitada é invalida, limpo o campo e retorno a Data informada
                Objeto.Text = Data
                Return False
            End If
            Return True
        End Function
        ''' <summary>
        ''' clsControles.TextBox.MaskRawText(FieldData, True)
        ''' </summary>
        ''' <param name="Objeto">(String)</param>
        ''' <param name="RetiraEspacos">(Boolean)</param>
        ''' <returns>(String)</returns>
        Public Function MaskRawText(Objeto As MaskedTextBox, Optional RetiraEspacos As Boolean = True) As String
            ' The format is switched only to read the bare characters and is then set to
            ' IncludeLiterals whatever it was before; for "12/05/2024" the value read is
            ' "12052024".
            Objeto.TextMaskFormat = MaskFormat.ExcludePromptAndLiterals
            Dim Valor As String
            If RetiraEspacos Then
                Valor = Trim(Replace(Objeto.Text, " ", ""))
            Else
                Valor = Trim(Objeto.Text)
            End If
            Objeto.TextMaskFormat = MaskFormat.IncludeLiterals
            Return Valor
        End Function
        ''' <summary>
        ''' varVeiculosDtAqu = clsControles.TextBox.MaskTextValue(FieldData, True)
        ''' </summary>
        ''' <param name="Objeto">(String)</param>
        ''' <param name="RetiraEspacos">(Boolean)</param>
        ''' <returns>(String)</returns>
        Public Function MaskTextValue(Objeto As MaskedTextBox, Optional RetiraEspacos As Boolean = True) As String
            ' Reads the text with literals, so "12/05/2024" stays as typed.
            Objeto.TextMaskFormat = MaskFormat.IncludeLiterals
            Dim Valor As String
            If RetiraEspacos Then
                Valor = Trim(Replace(Objeto.Text, " ", ""))
            Else
                Valor = Trim(Objeto.Text)
            End If
            ' A value shorter than the mask is treated as incomplete and returned empty; with mask
            ' "00/00/0000" (10 characters), "12/05/202" gives "".
            If Len(Valor) < Len(Objeto.Mask) Then
                Valor = ""
            End If
            Return Valor
        End Function
        ''' <summary>
        ''' Sintaxe: clsControles.TextBox.MaskValidar(DateTimePicker1, False)
        ''' </summary>
        ''' <param name="Objeto"></param>
        ''' <returns></returns>
        Public Function MaskValidar(Objeto As MaskedTextBox, Optional RetiraEspacos As Boolean = True) As Boolean
            ' An empty field passes, and so does any field with mask "9999999999", whose positions
            ' are all optional digits; any other partly filled field fails unless the mask is
            ' completed.
            If MaskRawText(Objeto) <> "" And Objeto.Mask <> "9999999999" Then
                If Not Objeto.MaskCompleted Then
                    Return False
                End If
            End If
            Return True
        End Function
        ''' <summary>
        ''' Adiciona um texto a caixa RichTextBox com espaços especificos (Alinhamento, Bold, Centro Esquerda).
        ''' </summary>
        ''' <param name="RichText"></param>
        ''' <param name="Texto1"></param>
        ''' <param name="Texto2"></param>
        ''' <param name="ArrayParam"></param>
        ''' <param name="Tipo">LIN = Linha pontilhada; TXT = Texto com Parametros; ESP = Espaço</param>
        Public Sub AdicionarTextoRtf(RichText As RichTextBox, Tipo As String, Optional Texto1 As String = "", Optional Texto2 As String = "", Optional ArrayParam As String = "")
            Dim TextoIni As String
            Dim Fonte As Integer
            Dim Posicao As Integer
            Select Case Tipo
                Case "LIN"
                    ' A 70-dash rule is appended; the selection runs from its last occurrence and
                    ' is greyed before the line break is added.
                    TextoIni = objFuncoes.RepeatStr("-", 70)
                    RichText.AppendText(TextoIni)
                    Posicao = RichText.Text.LastIndexOf(TextoIni)
                    If Posicao >= 0 Then
                        RichText.SelectionStart = Posicao
                        RichText.SelectionLength = RichText.Text.Length - 1
                        RichText.SelectionColor = Color.Gainsboro
                    End If
                    RichText.AppendText(vbNewLine)

                Case "ESP"
                    RichText.AppendText(vbNewLine)

                Case "TXT"
                    ' ArrayParam is a comma list of codes: "FSn" sets the font size (default 10),
                    ' "TC" centres, "FB" makes it bold, and "FCGray" makes it grey. For example
                    ' "TC,FB,FS12" gives a centred, bold, 12-point monospace line.
                    Dim StringArray() As String = Split(ArrayParam, ",")
                    Fonte = 10
                    TextoIni = Space(2) & Texto1
                    If Trim(Texto2) <> "" Then
                        ' With a second text, the line is the result of MontaLinha2 for width 70
                        ' instead of the plain two-space-indented Texto1.
                        TextoIni = objFuncoes.MontaLinha2(70, Space(2) & Texto1, Texto2)
                    End If
                    RichText.AppendText(TextoIni)
                    For Each letra As String In StringArray
                        If Left(letra, 2) = "FS" Then
                            ' A later FS code overrides an earlier one; the part after "FS" is
                            ' converted with CInt.
                            Fonte = CInt(Mid(letra, 3))
                        End If
                    Next
                    ' Formatting applies from the last occurrence of the appended text to the end
                    ' of the box, so only the newest line changes style.
                    Posicao = RichText.Text.LastIndexOf(TextoIni)
                    If Posicao >= 0 Then
                        RichText.SelectionStart = Posicao
                        RichText.SelectionLength = RichText.Text.Length
                        RichText.SelectionAlignment = HorizontalAlignment.Left
                        ' Black is the default and is replaced by grey further down when an
                        ' "FCGray" code is present.
                        RichText.SelectionColor = Color.Black
                        If (StringArray.Contains("TC")) Then
                            RichText.SelectionAlignment = HorizontalAlignment.Center
                        End If
                        If (StringArray.Contains("FB")) Then
                            RichText.SelectionFont = New Font(FontFamily.GenericMonospace, Fonte, FontStyle.Bold)
                        Else
                            RichText.SelectionFont = New Font(FontFamily.GenericMonospace, Fonte, FontStyle.Regular)
                        End If
                        For Each letra As String In StringArray
                            If Left(letra, 2) = "FC" Then
                                If Mid(letra, 3) = "Gray" Then
                                    RichText.SelectionColor = Color.Gray
                                End If
                            End If
                        Next
                    End If
                    RichText.AppendText(vbNewLine)

            End Select
        End Sub
        ''' <summary>
        '''     ValidarCampoData(Data.TextData.
        ''' </summary>
        ''' <param name="Field"></param>
        ''' <returns></returns>
        Public Function ValidarCampoData(Field As MaskedTextBox, Optional ValorIfNull As String = "") As Boolean
            ' Texts under 5 characters cannot hold three date parts, so the field is cleared.
            If Len(Field.Text) < 5 Then
                Field.Text = ""
                Return False
            End If
            Dim DataArray() As String
            Dim Dia As String
            Dim Mes As String
            Dim Ano As String
            Dim TempDate As String
            ' Backslash, hyphen and dot are all turned into slashes, so "5.3.24" and "5-3-24" are
            ' both read as day, month and year.
            Dim regex As Regex = New Regex("(\\|-|\.)")
            TempDate = regex.Replace(Field.Text, "/")
            DataArray = TempDate.Split(New Char() {"/"c})
            ' At least two separators are needed, because parts 0, 1 and 2 are read without
            ' checking the array length.
            Dia = DataArray(0).Trim
            Mes = DataArray(1).Trim
            Ano = DataArray(2).Trim
            ' Empty parts take today's day, month or year, one-digit day and month parts get a
            ' leading zero, and a two-digit year gets "20" in front; "5.3.24" becomes
            ' "05/03/2024".
            If Len(Dia) = 0 Then
                Dia = Format(DateTime.Now, "dd")
            ElseIf Len(Dia) = 1 Then
                Dia = "0" & Dia
            End If
            If Len(Mes) = 0 Then
                Mes = Format(DateTime.Now, "MM")
            ElseIf Len(Mes) = 1 Then
                Mes = "0" & Mes
            End If
            If Len(Ano) = 0 Then
                Ano = Format(DateTime.Now, "yyyy")
            ElseIf Len(Ano) = 2 Then
                Ano = "20" & Ano
            End If
            If Len(Ano) = 0 Then
                Ano = DateTime.Now.Year
            End If
            Dim NewDate As String
            NewDate = Dia & "/" & Mes & "/" & Ano
            ' The length test rejects results shorter than dd/mm/yyyy, such as a three-digit year;
            ' a rejected value puts ValorIfNull in the field.
            If IsDate(NewDate) = False Or Len(NewDate) < 10 Then
                Field.Text = ValorIfNull
                Return False
            Else
                Field.Text = NewDate
            End If
            Return True
        End Function
        ''' <summary>
        '''        Se a data FInal não for informada, vamos preencher como o primeiro e último dia do mês
        ''' </summary>
        ''' <param name="Data1"></param>
        ''' <param name="Data2"></param>
        Public Sub PreencherDataFinal(Data1 As MaskedTextBox, Data2 As MaskedTextBox)
            ' Runs only when the start date is complete (10 characters) and the end date is not;
            ' the first two characters are taken as the day.
            If Len(Data1.Text) = 10 And Len(Data2.Text) < 10 And Microsoft.VisualBasic.Left(Data1.Text, 2) = "01" Then
                ' DateSerial with month+1 and day 0 gives the last day of the start month; for
                ' 01/02/2024 that is 29/02/2024.
                Data2.Text = DateSerial(Year(CDate(Data1.Text)), Month(CDate(Data1.Text)) + 1, 0)
                ' Guards the end date so it is never earlier than the start date.
                If DateDiff("d", Data1.Text, Data2.Text) < 0 Then
                    Data2.Text = Data1.Text
                End If
            ElseIf Len(Data1.Text) = 10 And Len(Data2.Text) < 10 And Microsoft.VisualBasic.Left(Data1.Text, 2) <> "01" Then
                ' A start date not on day 01 is copied into the end date, making a single-day
                ' range.
                Data2.Text = Data1.Text
            End If
        End Sub
        ''' <summary>
        '''    If Not ValidarDatas(Data1.Text, Data2.Text, False) Then
        ''' </summary>
        ''' <param name="DataInicial"></param>
        ''' <param name="DataFinal"></param>
        ''' <returns></returns>
        Public Function ValidarDatas(DataInicial As String, DataFinal As String, Optional TestarDias As Boolean = False) As Boolean
            ' Each failing check shows a message and returns False, so callers only need to test
            ' the result.
            If Len(DataInicial) < 10 Then
                MsgBox("Digite a Data Inicial.", vbExclamation)
                Return False
            End If
            If Len(DataFinal) < 10 Then
                MsgBox("Digite a Data Final.", vbExclamation)
                Return False
            End If
            If DateDiff("d", DataInicial, DataFinal) < 0 Then
                MsgBox("Data Inicial não pode ser maior que Data Final.", vbExclamation)
                Return False
            End If
            ' The month-boundary checks only warn; the function still returns True.
            If TestarDias = True Then
                If Len(DataInicial) = 10 And Len(DataFinal) = 10 Then
                    If CDate(DataInicial).Day <> 1 Then
                        MsgBox("Data de Início não corresponde ao primeiro dia do mês.", vbExclamation)
                    End If
                    ' Compares the end date with the last day of its own month; for 30/01/2024 the
                    ' expected date is 31/01/2024, so a warning is shown.
                    If CDate(DataFinal) <> DateSerial(CDate(DataFinal).Year, CDate(DataFinal).Month + 1, 0) Then
                        MsgBox("Data Final não corresponde ao último dia do mês.", vbExclamation)
                    End If
                End If
            End If
            Return True
        End Function
    End Class
    Partial Public Class clsComboBox
        ''' <summary>
        ''' Carrega um ComboBox com campos ID + Texto.<br />
        ''' ComboBranco = True : Adiciona uma linha em branco ao Combo.<br />
        ''' </summary>
        ''' <param name="Combo"></param>
        ''' <param name="Conexao"></param>
        ''' <param name="Tabela"></param>
        ''' <param name="Campos"></param>
        ''' <param name="DefaultValue">1 = Exibir todos os campos.</param>
        Public Sub CarregarDataTab(Combo As ComboBox, Conexao As clsConexao, Tabela As String, ByVal Campos As String, Optional Condicao As String = "Status=0", Optional DefaultValue As String = "", Optional CampoOrdem As String = "")
            Dim varField2 As String
            Dim varField3 As String
            Dim SQL0 As String = ""
            ' Campos is "ID,Display" with an optional third order part; a single name gets ",Nome"
            ' added as the display column.
            If InStr(Campos, ",") = 0 Then Campos = Campos + ",Nome"
            Dim varField1 As String = Split(Campos, ",")(0)
            varField2 = Split(Campos, ",")(1)
            ' "A+B" displays both columns joined with " - " under B's name; for
            ' "Codigo,Nome+Cidade" the query selects Codigo and concat(Nome,' - ',Cidade) as
            ' Cidade.
            If InStr(varField2, "+") > 0 Then
                varField3 = Split(varField2, "+")(1)
                varField2 = "concat(" + Split(varField2, "+")(0) + ",' - '," + Split(varField2, "+")(1) + ")"
            Else
                varField3 = varField2
            End If
            If CampoOrdem = "" Then
                ' With a third part, its "+" signs become commas, so "Nome+Codigo" gives ORDER BY
                ' Nome,Codigo; otherwise the list is ordered by the display alias.
                If Split(Campos, ",").Count = 3 Then
                    CampoOrdem = Replace(Split(Campos, ",")(2), "+", ",")
                Else
                    CampoOrdem = varField3
                End If
            End If
            ' DefaultValue "0" puts a "0 - Não Filtrar" row before the query rows, using the same
            ' column names so the UNION ALL lines up.
            If DefaultValue = "0" Then
                SQL0 = "SELECT 0 as " + varField1 + ",'0 - Não Filtrar' as " + varField3 + " UNION ALL "
            End If
            CarregarDataSql(Combo, Conexao, SQL0 +
                            "SELECT " + varField1 + "," + varField2 + " as " + varField3 +
                            " FROM " + Tabela +
                            " WHERE " + Condicao +
                            " ORDER BY " + CampoOrdem & "", DefaultValue)
        End Sub
        Public Sub CarregarDataSql(Combo As ComboBox, Conexao As clsConexao, SQL As String, Optional DefaultValue As String = "")
            ' AbrirSQL's DataTable result goes to the overload below, which does the binding.
            CarregarDataSql(Combo, Conexao.AbrirSQL(SQL, True, False), DefaultValue)
        End Sub
        Public Sub CarregarDataSql(Combo As ComboBox, dt As DataTable, Optional DefaultValue As String = "")
            Try
                ' An empty result unbinds and clears the combo instead of binding to no rows.
                If dt.Rows.Count > 0 Then
                    Combo.DataSource = dt.DefaultView
                    ' With two or more columns, column 0 is the value and column 1 the shown text;
                    ' a single column is shown and has no ValueMember.
                    If dt.Columns.Count > 1 Then
                        Combo.ValueMember = dt.Columns(0).ColumnName
                        Combo.DisplayMember = dt.Columns(1).ColumnName
                    Else
                        Combo.DisplayMember = dt.Columns(0).ColumnName
                    End If
                    ' "0" picks the first row, which is the "Não Filtrar" row when CarregarDataTab
                    ' added it; other numbers are looked up by ID; otherwise a DropDownList starts
                    ' on its first row and an editable combo starts blank.
                    If DefaultValue = "0" Then
                        Combo.SelectedIndex = 0
                    ElseIf DefaultValue <> "" And IsNumeric(DefaultValue) Then
                        SetarComboID(Combo, DefaultValue)
                    ElseIf Combo.DropDownStyle = ComboBoxStyle.DropDownList Then
                        Combo.SelectedIndex = 0
                    Else
                        Combo.SelectedIndex = -1
                    End If
                Else
                    Combo.DataSource = Nothing
                    Combo.Items.Clear()
                    Combo.ResetText()
                End If
                ' The table is disposed once the combo is bound to its DefaultView.
                dt.Dispose()
            Catch ex As Exception
                ' Load errors are logged and not rethrown, so the combo may be left partly filled.
                objFuncoes.GravarLogEx("logControles", "CarregarComboBox", ex, False)
            End Try
        End Sub
        Public Sub CarregarTexto(Combo As ComboBox, Conexao As clsConexao, SQL As String, Optional DefaultValue As String = "")
            CarregarTexto(Combo, Conexao.AbrirSQL(SQL, True, False), DefaultValue)
        End Sub
        Public Sub CarregarTexto(Combo As ComboBox, dt As DataTable, Optional DefaultValue As String = "")
            Try
                If dt.Rows.Count > 0 Then
                    ' Column 0 of each row is added after any items already in the list, so
                    ' repeated calls append rather than replace.
                    For Each row As DataRow In dt.Rows
                        Combo.Items.Add(row(0))
                    Next
                End If
                If DefaultValue <> "" Then
                    Combo.Text = DefaultValue
                End If
                dt.Dispose()
            Catch ex As Exception
                objFuncoes.GravarLogEx("logControles", "CarregarComboBoxTxt", ex, False)
            End Try
        End Sub
        Public Function GetComboID(Combo As ComboBox) As Integer
            ' Needs a data-bound combo with a selected row; the ValueMember column is converted to
            ' Integer on return.
            Dim drView As DataRowView = CType(Combo.SelectedItem, DataRowView)
            Dim SelectedCampo = drView(Combo.ValueMember.ToString())
            Return SelectedCampo
        End Function
        Public Sub SetComboTextbox1(CampoID As TextBox, Combo As ComboBox)
            If CampoID.Text <> "" Then
                If Combo.SelectedIndex <> -1 Then
                    ' A selection that no longer matches the typed ID is cleared first, so a
                    ' failed lookup leaves nothing selected and SetComboTextbox2 then clears both.
                    If Combo.SelectedValue.ToString() <> CampoID.Text Then
                        Combo.ResetText() : Combo.SelectedIndex = -1 : Combo.Enabled = True
                    End If
                End If
                SetarComboID(Combo, CampoID.Text)
                SetComboTextbox2(CampoID, Combo)
            Else
                CampoID.Text = "" : Combo.ResetText() : Combo.SelectedIndex = -1 : Combo.Enabled = True
            End If
        End Sub
        Public Sub SetComboTextbox2(CampoID As TextBox, Combo As ComboBox)
            If Combo.SelectedIndex <> -1 Then
                ' A found row writes its value back into the ID box and locks the combo, so the
                ' pair cannot drift apart until the ID is cleared.
                CampoID.Text = Combo.SelectedValue
                Combo.Enabled = False
            Else
                CampoID.Text = "" : Combo.ResetText() : Combo.SelectedIndex = -1 : Combo.Enabled = True
            End If
        End Sub
        ''' <summary>
        ''' SetarComboTxt(ListBox1, "Nome")
        ''' </summary>
        ''' <param name="Combo">Nome do ListBox.</param>
        ''' <param name="ValueMember">Nome a ser selecionado.</param>
        Public Function SetarComboTxt(Combo As ComboBox, ValueMember As String) As Integer
            Try
                If Trim(ValueMember) <> "" Then
                    For i As Integer = 0 To Combo.Items.Count - 1 Step 1
                        ' Items must be strings, as loaded by CarregarTexto; the match is a
                        ' case-insensitive prefix, and the first match wins, so "jo" selects
                        ' "João" before "Jorge" if it comes first.
                        If UCase(Microsoft.VisualBasic.Left(CType(Combo.Items(i), String), Len(ValueMember))) = UCase(ValueMember) Then
                            Combo.SelectedIndex = i
                            Return i
                        End If
                    Next
                End If
            Catch ex As Exception
                objFuncoes.GravarLog("logControles", "SetarComboTxt", ex.Message, True)
            End Try
            ' 0 is returned both when nothing matches and when the first item matches.
            Return 0
        End Function
        ''' <summary>
        '''      clsControles.SetarComboID(ComboBox1, DataTable.Rows(0).Item("Nome"))
        ''' </summary>
        ''' <param name="Combo">Nome do ComboBox.</param>
        ''' <param name="ValueMember">Nome a ser selecionado.</param>
        ''' <returns></returns>
        Public Function SetarComboID(Combo As ComboBox, ValueMember As String) As Integer
            Try
                If Trim(ValueMember) <> "" Then
                    For i As Integer = 0 To Combo.Items.Count - 1 Step 1
                        ' Each item's ValueMember column is compared to ValueMember as text with
                        ' exact equality; items must be DataRowView, as bound by CarregarDataSql.
                        If CType(CType(Combo.Items(i), DataRowView).Item(Combo.ValueMember), String) = ValueMember Then
                            Combo.SelectedIndex = i
                            Return i
                        End If
                    Next
                End If
            Catch ex As Exception
                objFuncoes.GravarLog("logControles", "SetarComboID", ex.Message, True)
            End Try
            ' With no match the selection is left as it was and 0 is returned, the same value a
            ' match on the first item gives.
            Return 0
        End Function
    End Class
End Class
