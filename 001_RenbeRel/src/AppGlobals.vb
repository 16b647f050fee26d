Imports Torronex.FrameworkVB

Module AppGlobals
    Public objParametros As New Parametros
    Public objArquivos As New clsArquivos
    Public objFuncoes As New clsFuncoes
    Public objControles As New clsControles

    ''' <summary>
    ''' Lê as configurações do RenbeRel.ini e abre a tela principal.
    ''' </summary>
    <STAThread>
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        objParametros.InicializarParametros()
        Application.Run(New FormAplicativo())
    End Sub
End Module
