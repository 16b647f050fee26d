''' <summary>
''' On load, sets the version label to product name plus version.
''' </summary>
Public Class FormSobre
    Private Sub FormSobre_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LbVersao.Text = My.Application.Info.ProductName & My.Application.Info.Version.ToString
    End Sub
End Class
