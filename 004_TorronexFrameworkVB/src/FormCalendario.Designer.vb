<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormCalendario
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.Calendario = New System.Windows.Forms.MonthCalendar()
        Me.SuspendLayout()
        Me.Calendario.Location = New System.Drawing.Point(0, 0)
        Me.Calendario.MaxSelectionCount = 1
        Me.ClientSize = New System.Drawing.Size(230, 165)
        Me.Controls.Add(Me.Calendario)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Calendário"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents Calendario As System.Windows.Forms.MonthCalendar
End Class
