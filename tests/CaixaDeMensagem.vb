Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Answers the message boxes that a test meets the way a user would: each box gets the next answer
''' given (OK, or Yes for a question, when none is left) and its text is kept in Textos. It also
''' acts on a dialog that the program opens, once, through QuandoAbrir.
''' </summary>
Public Class CaixaDeMensagem
    Implements IDisposable

    Public ReadOnly Textos As New List(Of String)
    Private ReadOnly Respostas As New Queue(Of DialogResult)
    Private ReadOnly Acoes As New Dictionary(Of String, Action(Of Form))
    Private WithEvents Relogio As New Timer With {.Interval = 50}

    Public Sub New(ParamArray respostas() As DialogResult)
        For Each r In respostas
            Me.Respostas.Enqueue(r)
        Next
        Relogio.Start()
    End Sub

    Public Sub QuandoAbrir(tipo As String, acao As Action(Of Form))
        Acoes(tipo) = acao
    End Sub

    Private Sub Relogio_Tick(sender As Object, e As EventArgs) Handles Relogio.Tick
        For Each caixa As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not caixa.Visible Then Continue For
            Dim tipo = caixa.GetType().Name
            If Acoes.ContainsKey(tipo) Then
                Dim acao = Acoes(tipo)
                Acoes.Remove(tipo)
                ' Outside the tick, so that the boxes the action meets are answered too.
                caixa.BeginInvoke(acao, caixa)
            ElseIf tipo = "MessageBoxForm" Then
                Dim campo = caixa.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Textos.Add(CStr(campo.GetValue(caixa)))
                Dim botoes = caixa.Controls.OfType(Of Button)().ToList()
                Dim resposta = If(Respostas.Count > 0, Respostas.Dequeue(), DialogResult.OK)
                Dim nome = If(resposta = DialogResult.OK AndAlso Not botoes.Any(Function(b) b.Text = "OK"), "Yes", resposta.ToString())
                botoes.First(Function(b) b.Text = nome).PerformClick()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Relogio.Dispose()
    End Sub
End Class
