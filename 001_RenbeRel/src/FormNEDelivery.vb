' Shows a list of products supplied by the caller, lets the user tick up to 100 of them and sends
' the ticked rows to a remote API in one bulk create-or-update POST. The caller must fill
' listaprodutos before the form loads; the load handler turns each product into a list row and
' builds the footer totals. Check events keep the footer counts current. The register button
' builds a JSON body from the ticked rows, saves a copy, posts it and closes the form whatever the
' outcome.
Imports Torronex.FrameworkVB
Imports System.Text
Imports Models

Public Class FormNEDelivery

    ''' <summary>
    ''' Must be assigned before the form is shown: the load handler loops over it directly, so
    ''' Nothing raises a NullReferenceException.
    ''' </summary>
    Public listaprodutos As List(Of ProductDTO)


    Private Sub FormNEDelivery_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        objControles.ListView.AdicionarHeader(Lista, {"Codigo,75,N", "EAN,100,S", "Nome,0,S", "Categoria,125,S", "V.Mercado,75,C2,R", "Estoque,75,C2,R"})

        ' Name and category are shown in proper case. The register step later reads these
        ' displayed texts back, not the DTOs, and it never reads the stock column.
        For Each Item As ProductDTO In listaprodutos
            objControles.ListView.AdicionarItem(Lista, "", "", {Item.external_code, Item.ean, StrConv(Item.name, VbStrConv.ProperCase), StrConv(Item.category_name, VbStrConv.ProperCase), CStr(Item.price), CStr(Item.stock)})
        Next

        ' Every loaded row starts red; nothing in this form changes the color afterwards.
        For Each li As ListViewItem In Lista.Items
            li.ForeColor = Color.Red
        Next

        AtualizarTotais()
    End Sub


    Private Sub AtualizarTotais()
        ' The footer is built only on the first call, while the panel has no controls; later calls
        ' just update the TOTAL and SELECIONADOS cells by name.
        If Rodape.Controls.Count = 0 Then objControles.TableLayout.MontarTableTotal(Rodape, "", 0, {"TOTAL,3", "SELECIONADOS,4"})

        Rodape.Controls.Item("TOTAL").Text = Lista.Items.Count
        Rodape.Controls.Item("SELECIONADOS").Text = Lista.CheckedItems.Count
    End Sub

    Private Sub Lista_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles Lista.ColumnClick
        objControles.ListView.OrdenarListView(Lista, e.Column, Lista.Sorting)
    End Sub

    Private Sub Lista_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles Lista.ItemCheck
        objControles.ListView.ChecarItemBC(Lista, e)
    End Sub

    Private Sub Lista_KeyDown(sender As Object, e As KeyEventArgs) Handles Lista.KeyDown
        ' The numpad plus key passes True and the minus key passes False to the shared check
        ' helper.
        If e.KeyCode = Keys.Add Then objControles.ListView.ChecarItems(Lista, True)
        If e.KeyCode = Keys.Subtract Then objControles.ListView.ChecarItems(Lista, False)
    End Sub

    Private Sub BtnCadastrar_Click(sender As Object, e As EventArgs) Handles BtnCadastrar.Click
        Dim i As Integer
        Dim body As StringBuilder
        Dim objApi As clsApi

        ' No request is sent when nothing is ticked or more than 100 rows are ticked; otherwise
        ' the user must confirm.
        If Lista.CheckedItems.Count = 0 Then
            MsgBox("Nenhum item foi encontrado/selecionado.", vbExclamation)
        ElseIf Lista.CheckedItems.Count > 100 Then
            MsgBox("Selecione no máximo 100 itens.", vbExclamation)
        ElseIf MsgBox("Confirma cadastramento de produtos no DeliveryVIP?", vbQuestion + vbYesNo) = vbYes Then
            ExibirMensagem("Aguarde, enviando itens...")


            ' Builds {"data":{"type":"products","attributes":{"products":[...]}}} by hand. The
            ' four appends after the loop close the array and then the three objects in reverse
            ' order.
            body = New StringBuilder
            body.Append("{")
            body.Append("""data"": {")
            body.Append("""type"": ""products"",")
            body.Append("""attributes"": {")
            body.Append("""products"": [")
            For Each li As ListViewItem In Lista.CheckedItems
                ' Rows with an empty code are skipped, and i counts only rows written, so a comma
                ' precedes every row but the first. Example: ticked codes 10, empty and 12 give
                ' two objects joined by one comma, and i ends at 2. If no ticked row has a code,
                ' an empty array is still sent.
                If li.SubItems(1).Text <> "" Then
                    If i > 0 Then body.Append(",")
                    ' The code fills both id and external_code. Name and category are sent as
                    ' shown in the list, already in proper case, as escaped JSON strings.
                    body.Append("{ " &
                                """id"": """ & li.SubItems(1).Text & """, " &
                                """external_code"": """ & li.SubItems(1).Text & """, " &
                                """ean"": """ & li.SubItems(2).Text & """, " &
                                """name"": " & Newtonsoft.Json.JsonConvert.ToString(li.SubItems(3).Text) & ", " &
                                """category_name"": " & Newtonsoft.Json.JsonConvert.ToString(Trim(li.SubItems(4).Text)) & ", " &
                                """price"": " & objFuncoes.sqlDecimalJson(li.SubItems(5).Text) & "}")
                    i += 1
                End If
            Next
            body.Append("]")
            body.Append("}")
            body.Append("}")
            body.Append("}")


            objApi = New clsApi
            objApi.Configure(objParametros.UrlApi, "Token token=" & objParametros.Token, True)

            ' The body is written to Temp\UltimoCadastro.json under the application folder before
            ' the POST, so the last attempt can be inspected even if the request fails.
            objArquivos.SalvarArquivo(My.Application.Info.DirectoryPath & "\Temp\", "UltimoCadastro.json", body.ToString, False)
            objApi.Execute("POST", "/v2/bulk/products/create-or-update", body.ToString, "json")


            If objApi.Success Then
                MsgBox("Cadastro efetuado com sucesso." & vbNewLine & "Aguarde de 1 a 5 minutos para fazer um novo Download.", vbInformation)
                ' On success, the current time is stored under key Upload in section Sistema of
                ' the parameters INI file.
                objArquivos.WriteINI("Sistema", "Upload", Date.Now, objParametros.Arquivo)
            Else
                ' On failure, both the request body and the API response are logged before the
                ' response is shown.
                objFuncoes.GravarLog("", "BtnEnviar", body.ToString, False)
                objFuncoes.GravarLog("", "BtnEnviar", objApi.Resposta, False)
                MsgBox(objApi.Resposta, vbCritical)
            End If

            ' Whether the request succeeds or fails, the message is cleared and the form closes,
            ' so the same list cannot be resent.
            AtualizarTotais()
            ExibirMensagem("")
            Close()
        End If
    End Sub

    Private Sub ExibirMensagem(Texto As String)
        ' Non-blank text locks both buttons and shows the panel while the request runs; blank text
        ' restores them. DoEvents lets the label repaint before the blocking call that follows.
        If Trim(Texto) <> "" Then
            BtnCadastrar.Enabled = False
            BtnCancelar.Enabled = False
            LbMensagem.Text = Texto
            LbMensagem.Visible = True
            PanelMsg.Visible = True
        Else
            BtnCadastrar.Enabled = True
            BtnCancelar.Enabled = True
            LbMensagem.Visible = False
            PanelMsg.Visible = False
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' ItemChecked fires after the state changes, so CheckedItems already reflects the new tick
    ''' when the footer counts are read.
    ''' </summary>
    Private Sub Lista_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles Lista.ItemChecked
        AtualizarTotais()
    End Sub

    Private Sub BtnCancelar_Click(sender As Object, e As EventArgs) Handles BtnCancelar.Click
        Close()
    End Sub
End Class
