Imports System.Diagnostics
Imports System.IO
Imports System.Net.Sockets

''' <summary>
''' What the tests share: RenbeRel.ini beside the program, pointed at the sample ERP databases
''' that scripts/services.sh creates, and the stand-in servers of stubs/.
''' </summary>
Public Module Ambiente
    Public ReadOnly Property PastaPrograma As String = RenbeRel.My.Application.Info.DirectoryPath
    Public ReadOnly Property Raiz As String = Path.GetFullPath(Path.Combine(PastaPrograma, "..", "..", "..", ".."))
    ''' <summary>Closed ports unless a test starts the stand-in.</summary>
    Public Property UrlApi As String = "http://127.0.0.1:1/api"
    Public Property UrlAtualizacao As String = "http://127.0.0.1:1/setup/"

    Public Sub EscreverIni(aplicativo As String, banco As String, porta As String, loja As String, Optional schema As String = "", Optional token As String = "tk-teste")
        File.WriteAllLines(Path.Combine(PastaPrograma, "RenbeRel.ini"), {
            "[Sistema]", "Aplicativo=" & aplicativo, "EnviarStatus=True", "UrlAtualizacao=" & UrlAtualizacao,
            "[Conexao]", "CodLoja=" & loja, "EnderecoIP=127.0.0.1", "Porta=" & porta, "Banco=" & banco, "Schema=" & schema,
            "Usuario=renberel", "Senha=renberel",
            "[API]", "Token=" & token, "Url=" & UrlApi})
    End Sub

    ''' <summary>
    ''' Starts Debian's python3 with argumentos ({0} is the port, a free one unless given, {1} the repository)
    ''' and waits until it answers there.
    ''' </summary>
    Public Function IniciarServidor(argumentos As String, ByRef porta As Integer) As Process
        If porta = 0 Then
            Dim livre As New TcpListener(Net.IPAddress.Loopback, 0)
            livre.Start()
            porta = CType(livre.LocalEndpoint, Net.IPEndPoint).Port
            livre.Stop()
        End If
        Dim processo = Process.Start(New ProcessStartInfo("/usr/bin/python3", String.Format(argumentos, porta, Raiz)) With {.UseShellExecute = False})
        For i = 1 To 100
            Try
                Using cliente As New TcpClient("127.0.0.1", porta)
                    Return processo
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New TimeoutException(argumentos)
    End Function
End Module
