Imports System.ComponentModel
Imports System.Net

''' <summary>
''' Baixa PathFileRemote para PathFileLocal mostrando o progresso e fecha quando o arquivo está completo.
''' </summary>
Public Class FormUpdate
    Public Property PathFileRemote As String
    Public Property PathFileLocal As String
    Private WithEvents Cliente As New WebClient

    ''' <summary>
    ''' Download starts only once the form is shown, so both paths must be set before showing it.
    ''' NoCacheNoStore makes the client neither read nor store a cached copy of the remote file.
    ''' </summary>
    Private Sub FormUpdate_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        LbArquivo.Text = "Baixando " & IO.Path.GetFileName(PathFileLocal) & "..."
        Cliente.CachePolicy = New Cache.RequestCachePolicy(Cache.RequestCacheLevel.NoCacheNoStore)
        Cliente.DownloadFileAsync(New Uri(PathFileRemote), PathFileLocal)
    End Sub

    Private Sub Cliente_DownloadProgressChanged(sender As Object, e As DownloadProgressChangedEventArgs) Handles Cliente.DownloadProgressChanged
        Progresso.Value = e.ProgressPercentage
    End Sub

    ''' <summary>
    ''' Runs on success and on failure alike: an error is only logged, then the bar is set to 100
    ''' and the form closes, so the caller cannot tell the two apart from this form.
    ''' </summary>
    Private Sub Cliente_DownloadFileCompleted(sender As Object, e As AsyncCompletedEventArgs) Handles Cliente.DownloadFileCompleted
        If Not IsNothing(e.Error) Then objFuncoes.GravarLogEx("logArquivos", "FormUpdate", e.Error, False)
        Progresso.Value = 100
        Close()
    End Sub
End Class
