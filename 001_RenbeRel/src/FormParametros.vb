''' <summary>
''' Edits the settings kept in RenbeRel.ini in the application folder. On load, each field is filled
''' from a section and key of that file. Confirm writes every field back under the same section and
''' key, has objParametros reinitialise, and then closes. Load and Confirm must stay paired: a key
''' renamed in one but not the other would be saved but never read back. Cancel closes without
''' writing anything.
''' </summary>
Public Class FormParametros
    ''' <summary>
    ''' Built once per form instance, so reading and writing use the same path.
    ''' </summary>
    Dim Arquivo As String = My.Application.Info.DirectoryPath + "\RenbeRel.ini"
    Private Sub FormParametros_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Token.Text = objArquivos.ReadINI("API", "Token", "", Arquivo)
        Aplicativo.Text = objArquivos.ReadINI("Sistema", "Aplicativo", "Colibri", Arquivo)
        CodLoja.Text = objArquivos.ReadINI("Conexao", "CodLoja", "1", Arquivo)
        ' The flag is stored as the text CStr gives, and CBool converts it back; a hand-edited
        ' value that CBool cannot parse raises an exception during load.
        EnviarStatus.Checked = CBool(objArquivos.ReadINI("Sistema", "EnviarStatus", CStr(True), Arquivo))
        EnderecoIP.Text = objArquivos.ReadINI("Conexao", "EnderecoIP", "", Arquivo)
        Banco.Text = objArquivos.ReadINI("Conexao", "Banco", "", Arquivo)
        ' The port is kept as free text, and nothing here checks that it is numeric.
        Porta.Text = objArquivos.ReadINI("Conexao", "Porta", CStr(3600), Arquivo)
        Usuario.Text = objArquivos.ReadINI("Conexao", "Usuario", "", Arquivo)
        Senha.Text = objArquivos.ReadINI("Conexao", "Senha", "", Arquivo)
    End Sub

    Private Sub BtnConfirmar_Click(sender As Object, e As EventArgs) Handles BtnConfirmar.Click
        objArquivos.WriteINI("API", "Token", Token.Text, Arquivo)
        objArquivos.WriteINI("Sistema", "Aplicativo", Aplicativo.Text, Arquivo)
        objArquivos.WriteINI("Conexao", "CodLoja", CodLoja.Text, Arquivo)
        objArquivos.WriteINI("Sistema", "EnviarStatus", CStr(EnviarStatus.Checked), Arquivo)
        objArquivos.WriteINI("Conexao", "EnderecoIP", EnderecoIP.Text, Arquivo)
        objArquivos.WriteINI("Conexao", "Banco", Banco.Text, Arquivo)
        objArquivos.WriteINI("Conexao", "Porta", Porta.Text, Arquivo)
        objArquivos.WriteINI("Conexao", "Usuario", Usuario.Text, Arquivo)
        objArquivos.WriteINI("Conexao", "Senha", Senha.Text, Arquivo)
        MsgBox("Dados salvos com sucesso.", vbInformation)
        ' Runs only after every write, so InicializarParametros sees the complete new set of
        ' values.
        objParametros.InicializarParametros()
        Close()
    End Sub

    Private Sub BtnCancelar_Click(sender As Object, e As EventArgs) Handles BtnCancelar.Click
        Close()
    End Sub
End Class
