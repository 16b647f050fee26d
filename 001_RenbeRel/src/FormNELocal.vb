' Shows a list of products supplied by the caller in a checkable ListView, with every row drawn in
' red, plus a footer with the total and checked counts. Load reads listaprodutos, so the caller
' must assign it before the form loads. Sorting and check handling go to the shared objControles
' helpers.
Imports Models

Public Class FormNELocal

    ''' <summary>
    ''' Must be non-null before the form loads, because the Load handler iterates it directly.
    ''' </summary>
    Public listaprodutos As List(Of ProductDTO)

    Private Sub FormNELocal_Load(sender As Object, e As EventArgs) Handles Me.Load

        objControles.ListView.AdicionarHeader(Lista, New String() {"Codigo,75,N",
                                                               "EAN,100,S",
                                                               "Nome,0,S",
                                                               "Categoria,125,S",
                                                               "V.Delivery,75,C2,R",
                                                               "Ativo,75,S,C"})

        For Each prd In listaprodutos
            ' Ativo is the inverse of paused: a paused product shows "N", any other shows "S".
            objControles.ListView.AdicionarItem(Lista, "", "", New String() {prd.external_code,
                                                                         prd.ean,
                                                                         StrConv(prd.name, VbStrConv.ProperCase),
                                                                         StrConv(prd.category_name, VbStrConv.ProperCase),
                                                                         prd.price,
                                                                         IIf(prd.paused, "N", "S")})
        Next

        ' This runs after all rows are added, so each product row is red.
        For Each item As ListViewItem In Lista.Items
            item.ForeColor = Color.Red
        Next

        AtualizarTotais()

    End Sub

    Private Sub AtualizarTotais()
        Dim total(1) As String
        ' The footer is built only on the first call. Later calls just update the text of the
        ' controls it created.
        If Rodape.Controls.Count = 0 Then
            total(0) = "TOTAL,3"
            total(1) = "SELECIONADOS,4"
            objControles.TableLayout.MontarTableTotal(Rodape, "", 0, total)
        End If
        Rodape.Controls("TOTAL").Text = Lista.Items.Count
        Rodape.Controls("SELECIONADOS").Text = Lista.CheckedItems.Count
    End Sub

    Private Sub Lista_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles Lista.ColumnClick
        objControles.ListView.OrdenarListView(Lista, e.Column, Lista.Sorting)
    End Sub

    Private Sub Lista_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles Lista.ItemCheck
        ' ItemCheck fires before the item's checked state changes.
        objControles.ListView.ChecarItemBC(Lista, e)
    End Sub

    Private Sub BtnCancelar_Click(sender As Object, e As EventArgs) Handles BtnCancelar.Click
        Me.Close()
    End Sub
End Class
