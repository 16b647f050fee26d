Imports System.IO

''' <summary>
''' What the tests share: RenbeRel.ini beside the program, pointed at the sample ERP databases
''' that scripts/services.sh creates.
''' </summary>
Public Module Ambiente
    Public ReadOnly Property PastaPrograma As String = RenbeRel.My.Application.Info.DirectoryPath

    Public Sub EscreverIni(aplicativo As String, banco As String, porta As String, loja As String, Optional schema As String = "", Optional token As String = "tk-teste")
        File.WriteAllLines(Path.Combine(PastaPrograma, "RenbeRel.ini"), {
            "[Sistema]", "Aplicativo=" & aplicativo, "EnviarStatus=True",
            "[Conexao]", "CodLoja=" & loja, "EnderecoIP=127.0.0.1", "Porta=" & porta, "Banco=" & banco, "Schema=" & schema,
            "Usuario=renberel", "Senha=renberel",
            "[API]", "Token=" & token})
    End Sub
End Module
