''' <summary>
''' Calendário aberto na Location definida pelo chamador; Retorno é a data escolhida (dd/MM/yyyy) ou "".
''' </summary>
Public Class FormCalendario
    Public Property Retorno As String = ""

    Private Sub Calendario_DateSelected(sender As Object, e As DateRangeEventArgs) Handles Calendario.DateSelected
        Retorno = e.Start.ToString("dd/MM/yyyy")
        Close()
    End Sub

    Private Sub Calendario_KeyDown(sender As Object, e As KeyEventArgs) Handles Calendario.KeyDown
        If e.KeyCode = Keys.Enter Then
            Retorno = Calendario.SelectionStart.ToString("dd/MM/yyyy")
            Close()
        ElseIf e.KeyCode = Keys.Escape Then
            Close()
        End If
    End Sub
End Class
