' Helpers for WinForms screens: keyboard shortcuts, sizing a form to the screen, reading raw
' masked text, and enabling, showing, saving, loading and remembering controls by walking a
' container's tab order with GetNextControl. Controls are matched by Name throughout. Form values
' go to and from objArquivos under one section, keyed by control name. The TreeView helpers treat
' child node names as column names, both when loading checks from a DataTable and when writing
' them back as an UPDATE, and turn parsed JSON into nested nodes. The grid helper builds columns
' from comma-separated specs.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Forms.DataVisualization.Charting
Imports Newtonsoft.Json.Linq

Partial Public Class clsControles

#Region "Classe clsFormularios"

 Partial Public Class clsFormularios

   ''' <summary>
   ''' Returns True when the key was handled, so the caller can stop further processing. Keys are
   ''' matched by the lowercased KeyCode name ("return", "escape", "delete", "f2" to "f12"), and
   ''' KeyCode carries no modifiers, so Shift+F5 is handled like F5. F1 is not in the list and
   ''' always returns False.
   ''' </summary>
   Public Function ExecutarAcaoBotoes(Formulario As Form, ByVal e As KeyEventArgs) As Boolean
     Dim Botao As Button
     Dim ControleAtivo As Control = Formulario.ActiveControl

     Select Case LCase(e.KeyCode.ToString)
       Case "return"
         ' Enter is turned into a queued Tab, so focus moves to the next control in tab order
         ' instead of the Enter reaching the control.
         SendKeys.Send("{TAB}")
         Return True

       Case "escape"
         Formulario.Close()
         Return True

       Case "delete"
         If TypeOf ControleAtivo Is TextBox Then
           ' Only TextBoxes whose Tag contains an underscore are cleared. Any other control under
           ' Delete falls through to the final Return False, so the key behaves normally.
           If InStr(ControleAtivo.Tag, "_") Then
             DirectCast(ControleAtivo, TextBox).ReadOnly = False
             ControleAtivo.ForeColor = Color.Black
             ControleAtivo.Text = ""
             Return True
           End If
         End If

       ' Buttons are searched before menus, and only buttons placed directly on the form; the
       ' first match wins. Menus are searched one level deep, on the items under each top-level
       ' entry, by Text only; separators are skipped.
       Case "f2", "f3", "f4", "f5", "f6", "f7", "f8", "f9", "f10", "f11", "f12"
         'Procura item do Botão
         For Each Botao In Formulario.Controls.OfType(Of Button)()
           ' Matching is by substring on the lowercased button Text or Tag. For example, F5 with a
           ' button text of "Salvar (F5)" gives "salvar (f5)", which contains "f5", so that button
           ' is clicked.
           If InStr(LCase(Botao.Text), LCase(e.KeyCode.ToString)) Or InStr(LCase(Botao.Tag), LCase(e.KeyCode.ToString)) Then
             Botao.PerformClick()
             ' Stops the key press from also reaching the focused control after the shortcut has
             ' run.
             e.SuppressKeyPress = True
             Return True
           End If
         Next

         'Procura item do Menu
         For Each MainMenuStrip In Formulario.Controls.OfType(Of MenuStrip)()
           For Each MenuItem As ToolStripMenuItem In MainMenuStrip.Items.OfType(Of ToolStripMenuItem)()
             For Each SubMenuFilho As ToolStripMenuItem In MenuItem.DropDownItems.OfType(Of ToolStripMenuItem)()
               If InStr(LCase(SubMenuFilho.Text), LCase(e.KeyCode.ToString)) Then
                 SubMenuFilho.PerformClick()
                 e.SuppressKeyPress = True
                 Return True
               End If
             Next
           Next
         Next
     End Select
     ' Reached for unmatched F-keys, any key outside the list, and Delete on a control that does
     ' not qualify.
     Return False

   End Function

   ''' <summary>
   ''' Integer optionals set to Nothing are 0, so by default the form sits at 0,0 and fills the
   ''' primary screen. Bounds covers the whole screen, including the taskbar. WorkingArea leaves the
   ''' taskbar out. The corrections are added to that size, so a 1920-wide working area with
   ''' CorrecaoWidth -20 gives 1900.
   ''' </summary>
   Public Sub AjustarTamanho(Formulario As Form, Optional ByVal Left As Integer = Nothing, Optional Top As Integer = Nothing, Optional CorrecaoWidth As Integer = Nothing, Optional CorrecaoHeight As Integer = Nothing, Optional OcultarTaskBar As Boolean = False)
     Formulario.Left = Left
     Formulario.Top = Top
     If OcultarTaskBar Then
       Formulario.Width = Screen.PrimaryScreen.Bounds.Width + CorrecaoWidth
       Formulario.Height = Screen.PrimaryScreen.Bounds.Height + CorrecaoHeight
     Else
       Formulario.Width = Screen.PrimaryScreen.WorkingArea.Width + CorrecaoWidth
       Formulario.Height = Screen.PrimaryScreen.WorkingArea.Height + CorrecaoHeight
     End If

   End Sub

   ''' <summary>
   ''' Switches to ExcludePromptAndLiterals just long enough to read only the typed characters. For
   ''' example, "123.456.789-01" under mask "000.000.000-00" gives "12345678901". Afterwards the
   ''' format is set to IncludeLiterals, whatever it was before the call.
   ''' </summary>
   Public Function MaskRawText(Objeto As MaskedTextBox) As String
     Dim Texto As String = ""
     Objeto.TextMaskFormat = Windows.Forms.MaskFormat.ExcludePromptAndLiterals
     Texto = Objeto.Text
     Objeto.TextMaskFormat = Windows.Forms.MaskFormat.IncludeLiterals
     Return Texto

   End Function

   ''' <summary>
   ''' GetNextControl started from the parent walks every descendant in tab order, nested containers
   ''' included, until it returns Nothing. With no names given, every descendant is changed. Names
   ''' are compared exactly, so case matters here.
   ''' </summary>
   Public Sub HabDesObjetos(ObjetoPai As Control,
                            Opcao As Boolean,
                            ParamArray ArrayObjetos() As String)

     Dim Objeto As Control = ObjetoPai.GetNextControl(ObjetoPai, True)

     If ArrayObjetos.Length > 0 Then
       Do While (Objeto IsNot Nothing)
         If ArrayObjetos.Contains(Objeto.Name) Then
           Objeto.Enabled = Opcao
         End If
         Objeto = ObjetoPai.GetNextControl(Objeto, True)
       Loop
     Else
       Do While (Objeto IsNot Nothing)
         Objeto.Enabled = Opcao
         Objeto = ObjetoPai.GetNextControl(Objeto, True)
       Loop
     End If

   End Sub

   ''' <summary>
   ''' Same walk as the name overload, but controls are matched by reference, so the caller passes
   ''' the control objects themselves.
   ''' </summary>
   Public Sub HabDesObjetos(ObjetoPai As Control,
                            Opcao As Boolean,
                            ParamArray ArrayObjetos() As Object)

     Dim Objeto As Control = ObjetoPai.GetNextControl(ObjetoPai, True)

     If ArrayObjetos.Length > 0 Then
       Do While (Objeto IsNot Nothing)
         If ArrayObjetos.Contains(Objeto) Then
           Objeto.Enabled = Opcao
         End If
         Objeto = ObjetoPai.GetNextControl(Objeto, True)
       Loop
     Else
       Do While (Objeto IsNot Nothing)
         Objeto.Enabled = Opcao
         Objeto = ObjetoPai.GetNextControl(Objeto, True)
       Loop
     End If

   End Sub

   ''' <summary>
   ''' When names are given, a matching control also shows or hides a companion label named "Lb"
   ''' plus its name. For example, "txtNome" pairs with "LbtxtNome". That label is searched only
   ''' among direct children of the parent. With no names, every descendant is toggled, labels
   ''' included.
   ''' </summary>
   Public Sub ExibeOcultaObjetos(ObjetoPai As Control,
                                 Opcao As Boolean,
                                 ParamArray ArrayObjetos() As String)

     Dim Objeto As Control = ObjetoPai.GetNextControl(ObjetoPai, True)

     If ArrayObjetos.Length > 0 Then
       Do While (Objeto IsNot Nothing)
         If ArrayObjetos.Contains(Objeto.Name) Then
           Objeto.Visible = Opcao
           Dim Lb As Control = ObjetoPai.Controls.Find("Lb" & Objeto.Name, False).FirstOrDefault
           If Not IsNothing(Lb) Then
             Lb.Visible = Opcao
           End If
         End If
         Objeto = ObjetoPai.GetNextControl(Objeto, True)
       Loop
     Else
       Do While (Objeto IsNot Nothing)
         Objeto.Visible = Opcao
         Objeto = ObjetoPai.GetNextControl(Objeto, True)
       Loop
     End If

   End Sub

#Region "Classe SalvarLerINI"

   Public Sub SalvarDadosINI(Formulario As Form, Secao As String, PathFileName As String)

     Dim Objeto As Control = Formulario.GetNextControl(Formulario, True)

     Do While (Objeto IsNot Nothing)
       ' Controls whose lowercased name ends in "ex" are skipped, for example "txtIndex". The same
       ' rule is used when loading, so such controls never round-trip. Each key is the control
       ' name, so names must be unique within the form for load and save to match.
       If Right(Objeto.Name.ToLower, 2) <> "ex" Then
         Select Case True
           Case TypeOf Objeto Is TextBox
             objArquivos.WriteINI(Secao, Objeto.Name, DirectCast(Objeto, TextBox).Text, PathFileName)
           Case TypeOf Objeto Is ComboBox
             objArquivos.WriteINI(Secao, Objeto.Name, DirectCast(Objeto, ComboBox).Text, PathFileName)
           Case TypeOf Objeto Is CheckBox
             objArquivos.WriteINI(Secao, Objeto.Name, DirectCast(Objeto, CheckBox).Checked, PathFileName)

         End Select
       End If
       Objeto = Formulario.GetNextControl(Objeto, True)
     Loop

   End Sub

   ''' <summary>
   ''' Mirrors SalvarDadosINI: same walk, same "ex" exclusion and same keys. Missing keys default to
   ''' "" for text and False for checkboxes.
   ''' </summary>
   Public Sub CarregarDadosINI(Formulario As Form, Secao As String, PathFileName As String)

     Dim Objeto As Control = Formulario.GetNextControl(Formulario, True)

     Do While (Objeto IsNot Nothing)
       If Right(Objeto.Name.ToLower, 2) <> "ex" Then
         Select Case True
           Case TypeOf Objeto Is TextBox
             DirectCast(Objeto, TextBox).Text = objArquivos.ReadINI(Secao, Objeto.Name, "", PathFileName)
           Case TypeOf Objeto Is ComboBox
             DirectCast(Objeto, ComboBox).Text = objArquivos.ReadINI(Secao, Objeto.Name, "", PathFileName)
           Case TypeOf Objeto Is CheckBox
             ' ReadINI's result is assigned straight to Checked, so it must convert to a Boolean,
             ' as the value stored by SalvarDadosINI does.
             DirectCast(Objeto, CheckBox).Checked = objArquivos.ReadINI(Secao, Objeto.Name, False, PathFileName)
         End Select
       End If
       Objeto = Formulario.GetNextControl(Objeto, True)
     Loop

   End Sub

#End Region

#Region "Classe Memorizar Formulários"

   ''' <summary>
   ''' Função utilizada para memorizar campos ao clicar em Novo.
   ''' A memorização só vale se o campo ID estiver desabilitado
   ''' </summary>
   ''' <remarks>
   ''' A comparação de nome de campos é NÃO Case Sensitive, minúsculo ou maiúsculo não terá diferença.
   ''' </remarks>
   Public Sub MemorizarCampos(Formulario As Form, CampoID As TextBox, ParamArray ArrayCampos() As String)

     ' Any earlier memory is discarded on every call, even when nothing new is stored because the
     ' ID field is enabled.
     CamposValores = New Dictionary(Of String, String)

     If Not CampoID.Enabled Then
       For Each Campo As String In ArrayCampos
         Dim Objeto As Control = Formulario.GetNextControl(Formulario, True)
         Do Until Objeto Is Nothing
           ' Names match case-insensitively, but the control's own Name is the key. Listing the
           ' same field twice makes Add throw, because that key is already present.
           If LCase(Objeto.Name) = LCase(Campo) Then CamposValores.Add(Objeto.Name, Objeto.Text)
           Objeto = Formulario.GetNextControl(Objeto, True)
         Loop
       Next
     End If

   End Sub

   Public Sub RecuperarCampos(Formulario As Form)
     Dim Campo As KeyValuePair(Of String, String)
     ' Does nothing when nothing was memorized. Otherwise it writes each stored Text into every
     ' control with a matching name.
     If CamposValores.Count > 0 Then

       For Each Campo In CamposValores
         Dim Objeto As Control = Formulario.GetNextControl(Formulario, True)
         Do Until Objeto Is Nothing
           If LCase(Objeto.Name) = LCase(Campo.Key) Then Objeto.Text = Campo.Value

           Objeto = Formulario.GetNextControl(Objeto, True)
         Loop
       Next
       ' Emptying the dictionary makes the restore one-shot. A second call does nothing until
       ' MemorizarCampos runs again.
       CamposValores = New Dictionary(Of String, String)
     End If

   End Sub

#End Region

 End Class

#End Region

#Region "Classe clsTreeView"

 ''' <summary>
 ''' Expects a two-level tree: root nodes group child nodes whose Name is a column of the table
 ''' being read or updated.
 ''' </summary>
 Public Class clsTreeView

#Region "LOAD E GRAVAR DADOS NO TREEVIEW"

   ''' <summary>
   ''' Every row sets every child, so with several rows the last row decides the checks. A parent is
   ''' expanded when any of its children is checked. A child name that is not a column throws, and
   ''' the error is logged, leaving the remaining nodes as they were.
   ''' </summary>
   Public Sub LinkarDados(Tree As TreeView, dt As DataTable)

     Try
       For Each row As DataRow In dt.Rows

         For Each NodoPai As TreeNode In Tree.Nodes
           For Each Nodo As TreeNode In NodoPai.Nodes

             If row(Nodo.Name) = 1 Then
               Nodo.Checked = True
               NodoPai.ExpandAll()
             Else
               Nodo.Checked = False
             End If

           Next
         Next

       Next
     Catch ex As Exception
       objFuncoes.GravarLogEx("TreeView", "LinkarDataTable", ex, True)
     End Try

   End Sub

   ''' <summary>
   ''' Builds one name=1 or name=0 assignment per child node, in tree order. Tabela and Condicao are
   ''' inserted into the statement text as given, so Condicao must be a complete WHERE predicate.
   ''' Errors are logged rather than raised.
   ''' </summary>
   Public Sub GravarDados(Tree As TreeView, Conexao As clsConexao, Tabela As String, Condicao As String)

     Dim ComandoUpdate As String = ""

     Try
       For Each NodoPai As TreeNode In Tree.Nodes
         For Each Nodo As TreeNode In NodoPai.Nodes
           ComandoUpdate = objFuncoes.Concat(ComandoUpdate, Nodo.Name & "=" & IIf(Nodo.Checked, 1, 0), ",")
         Next
       Next

       Conexao.ExecutarSQLEx("UPDATE " & Tabela & " SET " & ComandoUpdate & " WHERE " & Condicao, True)
     Catch ex As Exception
       objFuncoes.GravarLogEx("TreeView", "GravarDataTable", ex, True)
     End Try

   End Sub

#End Region

#Region "Carga Json para o TreeView"

   ''' <summary>
   ''' A new helper instance is used for each call, so no state carries over between loads.
   ''' </summary>
   Public Sub LoadJsonToTreeView(ByVal Tree As TreeView, ByVal json As String)
     Dim newJsonView As New JsonToTreeView

     newJsonView.LoadJsonToTreeView(Tree, json)
   End Sub

   Private Class JsonToTreeView
     Public Sub LoadJsonToTreeView(ByVal treeView As TreeView, ByVal json As String)
       ' Blank input leaves the tree untouched. Otherwise nodes are appended without clearing, so
       ' a second load adds a second "JSON" root.
       If String.IsNullOrWhiteSpace(json) Then
         Return
       End If
       ' JObject.Parse requires a JSON object at the top level. An array or invalid text throws
       ' here, uncaught, before any node is added.
       Dim raiz As JObject = JObject.Parse(json)
       AddObjectNodes(raiz, "JSON", treeView.Nodes)
     End Sub
     Private Sub AddObjectNodes(ByVal objeto As JObject, ByVal name As String, ByVal parent As TreeNodeCollection)
       Dim objNode As New TreeNode(name)
       ' Add the node to the parent's collection of nodes.
       parent.Add(objNode)
       ' Get all properties in this JObject.
       For Each prop As JProperty In objeto.Properties()
         ' Add this property to the tree.
         AddTokenNodes(prop.Value, prop.Name, objNode.Nodes)
       Next
     End Sub
     Private Sub AddArrayNodes(ByVal array As JArray, ByVal name As String, ByVal parent As TreeNodeCollection)
       ' Make a node.
       Dim arrayNode As New TreeNode(name)
       ' Add the array node to the parent collection of nodes.
       parent.Add(arrayNode)
       ' Add the array items.
       For i As Integer = 0 To array.Count - 1
         ' Add this item into the array subtree.
         AddTokenNodes(array.Item(i), $"[{i}]", arrayNode.Nodes)
       Next
     End Sub
     Private Sub AddTokenNodes(ByVal token As JToken, ByVal name As String, ByVal parent As TreeNodeCollection)
       ' Leaf values become "name: value". Arrays and objects recurse, with array items named by
       ' index. For example, {"a":1,"b":[true]} gives JSON > "a: 1" and b > "[0]: True". Any other
       ' token kind adds no node.
       If TypeOf token Is JValue Then
         ' Make a node for a data item.
         parent.Add(New TreeNode($"{name}: {DirectCast(token, JValue).Value}"))
       ElseIf TypeOf token Is JArray Then
         ' This token is a JArray. Process it.
         AddArrayNodes(DirectCast(token, JArray), name, parent)
       ElseIf TypeOf token Is JObject Then
         ' This token is a JObject. Process it.
         AddObjectNodes(DirectCast(token, JObject), name, parent)
       End If
     End Sub
   End Class

#End Region

 End Class

#End Region

#Region "Classe clsDataGridView"
 Partial Public Class clsDataGridView

#Region "Declarações"
   Private CamposValores As New Dictionary(Of String, String)
#End Region

   ''' <summary>
   ''' Each spec is "title,type,format,width,align". ID adds a hidden text column, CK a centered
   ''' checkbox, TE/TB/TO a text column, and IM a centered image column. Any other type, such as
   ''' "OC", adds nothing. Every added type reads the width field, and text types also read the
   ''' align field. A spec with too few fields throws, and the error is logged, keeping the columns
   ''' already added.
   ''' </summary>
   Public Sub AdicionarHeader(DataGrid As Windows.Forms.DataGridView, ParamArray colunas() As String) '"Titulo,TE,DV,25,L","Nome,NO,DV,50,L"
     'Legendas - "[Opcional]" / ID=Oculta; TE=Texto;  IM=Imagem; CK=Checkbox / DV=Dicionário/Símbolo Moeda, N=Numérico, DT/DH=Data / L=Left, C=Centro, R=Right
     'Exemplos - "Situação,OC" - não será gerada (queda de performance)
     '           "Pesquisar,TE,DV,25,L" - String
     '           "Criação,TO,DT,56,L" - Somente leitura e oculta
     '           "Codigio,TB,DV,40,C" - Somente leitura
     '           "Declaração,ID,,40,L" - Aparecerá em modo HIDE
     '           "Preço|Salao,TE,N1,40,R" - Formato exibição = N1 / Nome = Preço; aparecerá como Salao
     '           "Status,IM,Status_99,90,L;"

     DataGrid.Rows.Clear() 'Remove imagem branco da primeira linha
     DataGrid.Columns.Clear()
     ' Turned off so that binding a data source shows only the columns built here.
     DataGrid.AutoGenerateColumns = False

     Try

       Dim ColunaArray As String()
       Dim Tipo As String

       'Gera as colunas
       For i = 0 To UBound(colunas)
         ' Titles cannot contain commas, because the spec itself is split on commas.
         ColunaArray = Split(colunas(i), ",")
         Tipo = ColunaArray(1)

         Select Case Tipo
           Case "ID" 'ID
             Dim TextBoxColumn As New Windows.Forms.DataGridViewTextBoxColumn()
             TextBoxColumn.Tag = ColunaArray(0) 'Título
             TextBoxColumn.Name = Replace(ColunaArray(0), ".", "")
             TextBoxColumn.HeaderText = ColunaArray(0)
             TextBoxColumn.HeaderCell.Tag = ColunaArray(1)
             TextBoxColumn.DefaultCellStyle.Tag = ColunaArray(2)
             TextBoxColumn.Width = ColunaArray(3)

             TextBoxColumn.Visible = False

             DataGrid.Columns.Add(TextBoxColumn)
             TextBoxColumn = Nothing

           Case "CK" 'CheckBox
             Dim TextBoxColumn As New Windows.Forms.DataGridViewCheckBoxColumn()
             TextBoxColumn.Tag = ColunaArray(0) 'Título
             TextBoxColumn.Name = Replace(ColunaArray(0), ".", "")
             TextBoxColumn.HeaderText = ColunaArray(0)
             TextBoxColumn.HeaderCell.Tag = ColunaArray(1)
             TextBoxColumn.DefaultCellStyle.Tag = ColunaArray(2)
             TextBoxColumn.Width = ColunaArray(3)
             TextBoxColumn.HeaderCell.Style.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleCenter
             TextBoxColumn.DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleCenter

             DataGrid.Columns.Add(TextBoxColumn)
             TextBoxColumn = Nothing

           Case "TE", "TB", "TO" 'Textbox
             Dim TextBoxColumn As New Windows.Forms.DataGridViewTextBoxColumn()
             TextBoxColumn.HeaderCell.Tag = ColunaArray(1)
             TextBoxColumn.DefaultCellStyle.Tag = ColunaArray(2)

             ' "Preço|Salao" gives Tag and Name "Preço" and header "Salao". Without a pipe, the
             ' text column gets no Tag, and its Name is the title with dots removed, so
             ' "Cód.Cliente" becomes "CódCliente".
             If InStr(ColunaArray(0), "|") Then
               TextBoxColumn.Tag = ColunaArray(0).Split("|")(0) 'Alias
               TextBoxColumn.Name = Replace(ColunaArray(0).Split("|")(0), ",", "")
               TextBoxColumn.HeaderText = ColunaArray(0).Split("|")(1) 'Campo
             Else
               TextBoxColumn.Name = Replace(ColunaArray(0), ".", "")
               TextBoxColumn.HeaderText = ColunaArray(0)
             End If

             If ColunaArray(1) = "TB" Then
               TextBoxColumn.ReadOnly = True
             ElseIf ColunaArray(1) = "TO" Then
               TextBoxColumn.ReadOnly = True
               TextBoxColumn.Visible = False
             End If

             ' DT and DH set fixed date formats. A code starting with N is used as the format
             ' itself, with "N1" swapped for "G29", while "N2" stays "N2". DV and other codes keep
             ' the default format.
             If ColunaArray(2) = "DT" Then
               TextBoxColumn.DefaultCellStyle.Format = "dd/MM/yy"
             ElseIf ColunaArray(2) = "DH" Then
               TextBoxColumn.DefaultCellStyle.Format = "dd/MM/yy HH:mm"
             ElseIf Left(ColunaArray(2), 1) = "N" Then
               TextBoxColumn.DefaultCellStyle.Format = ColunaArray(2).Replace("N1", "G29")
             End If
             TextBoxColumn.Width = ColunaArray(3)
             ' Each of L, C and R also turns off auto-sizing and sorting. Any other value leaves
             ' the column's defaults in place.
             If ColunaArray(4) = "L" Then
               TextBoxColumn.AutoSizeMode = Windows.Forms.DataGridViewAutoSizeColumnMode.None
               TextBoxColumn.HeaderCell.Style.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
               TextBoxColumn.DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
               TextBoxColumn.SortMode = Windows.Forms.DataGridViewColumnSortMode.NotSortable
             ElseIf ColunaArray(4) = "C" Then
               TextBoxColumn.AutoSizeMode = Windows.Forms.DataGridViewAutoSizeColumnMode.None
               TextBoxColumn.HeaderCell.Style.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleCenter
               TextBoxColumn.DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleCenter
               TextBoxColumn.SortMode = Windows.Forms.DataGridViewColumnSortMode.NotSortable
             ElseIf ColunaArray(4) = "R" Then
               TextBoxColumn.AutoSizeMode = Windows.Forms.DataGridViewAutoSizeColumnMode.None
               TextBoxColumn.HeaderCell.Style.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleRight
               TextBoxColumn.DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleRight
               TextBoxColumn.SortMode = Windows.Forms.DataGridViewColumnSortMode.NotSortable
             End If

             DataGrid.Columns.Add(TextBoxColumn)
             TextBoxColumn = Nothing

           Case "IM" 'Imagem
             Dim TextBoxColumn As New Windows.Forms.DataGridViewImageColumn
             TextBoxColumn.Tag = ColunaArray(0)
             TextBoxColumn.Name = Replace(ColunaArray(0), ".", "")
             TextBoxColumn.HeaderText = ColunaArray(0)
             TextBoxColumn.HeaderCell.Tag = ColunaArray(1)
             TextBoxColumn.DefaultCellStyle.Tag = ColunaArray(2)
             TextBoxColumn.Width = ColunaArray(3)

             TextBoxColumn.HeaderCell.Style.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleCenter
             TextBoxColumn.DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleCenter

             DataGrid.Columns.Add(TextBoxColumn)

             TextBoxColumn = Nothing

         End Select

       Next

       'Workaround para ajustar a coluna é forçar para Fill e depois forçar para None e diminuir 17px
       For i = 0 To DataGrid.Columns.Count - 1
         ' Only columns given a width of 5 or less take part. Each is switched to Fill, back to
         ' None, and then made 17 pixels narrower, per the workaround note above.
         If DataGrid.Columns(i).Width > 5 Then Continue For
         DataGrid.Columns(i).AutoSizeMode = Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
         DataGrid.Columns(i).AutoSizeMode = Windows.Forms.DataGridViewAutoSizeColumnMode.None
         With DataGrid.Columns(i)
           .Width -= 17
         End With

       Next
     Catch ex As Exception
       objFuncoes.GravarLogEx("logControles", "AdicionarHeader", ex, True)
     End Try
   End Sub

 End Class
#End Region

End Class
