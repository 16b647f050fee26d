<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormUpdate
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then Cliente.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.LbArquivo = New System.Windows.Forms.Label()
        Me.Progresso = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        Me.LbArquivo.Location = New System.Drawing.Point(12, 12)
        Me.LbArquivo.Size = New System.Drawing.Size(360, 20)
        Me.Progresso.Location = New System.Drawing.Point(12, 40)
        Me.Progresso.Size = New System.Drawing.Size(360, 23)
        Me.ClientSize = New System.Drawing.Size(384, 78)
        Me.Controls.Add(Me.LbArquivo)
        Me.Controls.Add(Me.Progresso)
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Atualização"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents LbArquivo As System.Windows.Forms.Label
    Friend WithEvents Progresso As System.Windows.Forms.ProgressBar
End Class
