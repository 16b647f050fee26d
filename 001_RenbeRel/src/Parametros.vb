''' <summary>
''' Holds the application's settings, read from an INI file beside the executable.
''' InicializarParametros fills the shared objParametros instance, not necessarily the one it is
''' called on, using objArquivos.ReadINI for each key with a default for missing entries. The
''' settings come from three sections: Sistema, Conexao and API.
''' </summary>
Public Class Parametros
    Property Aplicativo As String
    Property EnviarStatus As Boolean
    Property Arquivo As String
    Property Loja As String
    Property EnderecoIP As String
    Property Porta As String
    Property Banco As String
    Property Schema As String
    Property Usuario As String
    Property Senha As String
    Property Token As String
    Property UrlApi As String
    Property UrlAtualizacao As String

    Public Sub InicializarParametros()
        Dim Arquivo As String
        ' The local Arquivo is the INI path built from the application folder; the property of the
        ' same name is set through objParametros.
        Arquivo = My.Application.Info.DirectoryPath & "\RenbeRel.ini"

        Try
            objParametros.Arquivo = Arquivo
            objParametros.Aplicativo = objArquivos.ReadINI("Sistema", "Aplicativo", "", Arquivo)
            ' The result of ReadINI is converted to Boolean when assigned, so an entry that cannot
            ' be read as a Boolean raises an exception here.
            objParametros.EnviarStatus = objArquivos.ReadINI("Sistema", "EnviarStatus", True, Arquivo)
            objParametros.Loja = objArquivos.ReadINI("Conexao", "CodLoja", "1", Arquivo)
            objParametros.EnderecoIP = objArquivos.ReadINI("Conexao", "EnderecoIP", "", Arquivo)
            objParametros.Porta = objArquivos.ReadINI("Conexao", "Porta", "1433", Arquivo)
            objParametros.Banco = objArquivos.ReadINI("Conexao", "Banco", "", Arquivo)
            objParametros.Schema = objArquivos.ReadINI("Conexao", "Schema", "", Arquivo)
            objParametros.Usuario = objArquivos.ReadINI("Conexao", "Usuario", "", Arquivo)
            objParametros.Senha = objArquivos.ReadINI("Conexao", "Senha", "", Arquivo)
            objParametros.Token = objArquivos.ReadINI("API", "Token", "", Arquivo)
            objParametros.UrlApi = objArquivos.ReadINI("API", "Url", "https://app.lanvolor.example/api", Arquivo)
            objParametros.UrlAtualizacao = objArquivos.ReadINI("Sistema", "UrlAtualizacao", "https://lanvolor.example/setup/", Arquivo)
        Catch ex As Exception
            ' After a failure, properties assigned before the failing read keep their values and
            ' later ones stay unset; the error is only logged, not rethrown.
            objFuncoes.GravarLogEx("Parametros", "InicializarParametros", ex, False)
        End Try
    End Sub
End Class
