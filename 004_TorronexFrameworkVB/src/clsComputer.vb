' Gathers Windows helper routines that a COM client can call on one object: process counts,
' folder, file and printer pickers, ODBC driver and DSN registry checks and creation, network
' address and connectivity probes, drive serials, special folders and FTP test and upload. The
' methods share no state except the UrlInternet property and the ODBC_ADD_DSN constant. CriarDSN
' relies on CheckDSN to decide whether the ODBC installer call is needed, and then writes the same
' values to the registry itself. GetSpecialFolder passes every path through PathExt, so the
' folders it returns end in a backslash.
Imports System.IO
Imports System.Management
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports Microsoft.Win32

''' <summary>
''' AutoDual gives COM clients a dual interface built from the public members, so both early-bound
''' and late-bound callers can reach these methods.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class clsComputer

    ''' <summary>
    ''' Passed as the fRequest argument of SQLConfigDataSourceW. The Integer is narrowed to the
    ''' UShort parameter when the call is made.
    ''' </summary>
    Private Const ODBC_ADD_DSN As Integer = 1     ' Add data source 

    ' verifica quantas instancias estão rodando /1=
    Public Function AppRunCount(ByVal NomeApp As String) As Integer
        ' lista todos os processos com nome definido
        Dim lstProcess As Process() = Process.GetProcessesByName(NomeApp)
        ' Process.GetProcessesByName takes the name without the ".exe" extension, and the count is
        ' 0 when no process matches.
        Return lstProcess.Length
    End Function

    ' Mostra uma caixa de brows de diretórios /2=
    Public Function BrowseFolder(ByVal Titulo As String, Optional ByVal DirPadrao As String = "", Optional ByVal DirIfNull As String = "") As String
        Using FolderBrowserDialog As New FolderBrowserDialog
            ' An empty DirPadrao leaves the dialog at its default starting folder.
            If DirPadrao <> "" Then
                FolderBrowserDialog.SelectedPath = DirPadrao
            End If
            FolderBrowserDialog.ShowNewFolderButton = False
            FolderBrowserDialog.Description = Titulo
            If FolderBrowserDialog.ShowDialog() = DialogResult.OK Then
                Return FolderBrowserDialog.SelectedPath
            End If
        End Using
        ' A cancelled or closed dialog gives back the caller's fallback, which is an empty string
        ' by default.
        Return DirIfNull
    End Function

    ' Mostra uma caixa de brows de arquivo /3=
    Public Function BrowseFile(ByVal Titulo As String, Optional ByVal Filtros As String = "", Optional ByVal FileIfNull As String = "") As String
        Using OpenFileDialog1 As New OpenFileDialog
            ' Filtros uses the dialog's "Description|*.ext" pattern syntax, and a malformed
            ' pattern makes the Filter setter throw.
            If Filtros <> "" Then
                OpenFileDialog1.Filter = Filtros
            End If
            OpenFileDialog1.Title = Titulo
            If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                Return OpenFileDialog1.FileName
            End If
        End Using
        Return FileIfNull
    End Function

    ' Mostra uma caixa de brows para selecionar uma impressora /4=
    Public Function BrowserPrinter() As String
        Using ImpComum As New PrintDialog()
            If ImpComum.ShowDialog() = DialogResult.OK Then
                Return ImpComum.PrinterSettings.PrinterName
            Else
                ' On cancel the caller gets an empty string rather than a printer name.
                Return ""
            End If
        End Using
    End Function

    ' Verifica o Driver ODBC MySQL informado /5=
    Public Function CheckMySQLDriver(ByVal strDriverODBC As String) As Boolean
        Dim Key As RegistryKey
        'HKEY_LOCAL_MACHINE\Software\ODBC\ODBCINST.INI
        Dim HKLM As RegistryKey = Registry.LocalMachine
        Dim HKLM_Path As String = "Software\ODBC\ODBCINST.INI\" & strDriverODBC
        Try
            Key = HKLM.OpenSubKey(HKLM_Path)
            ' When the driver key is missing, OpenSubKey returns Nothing and reading ValueCount
            ' throws. The Catch turns that into False, so a missing key and a key with no values
            ' give the same answer.
            If Key.ValueCount > 0 Then
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
        Return False
    End Function

    ' Verifica se o DSN informado existe /6=
    Public Function CheckDSN(ByVal strDSN As String) As Boolean
        Dim Key As RegistryKey
        Dim HKCU As RegistryKey = Registry.CurrentUser
        Dim HKCU_Path As String = "Software\ODBC\ODBC.INI\" & strDSN

        Try
            ' Only the current user's ODBC.INI is searched, so a DSN defined for the whole machine
            ' is not reported here.
            Key = HKCU.OpenSubKey(HKCU_Path)
            If Not IsNothing(Key) Then
                If Key.ValueCount > 0 Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
        Return False
    End Function

    ' Cria um DSN MySQL ODBC com permissão de leitura e gravação no registro (Admin) /6=
    Public Function CriarDSN(ByVal NameDSN As String, ByVal DriverName As String, ByVal ServerName As String, ByVal ServerPort As Integer, ByVal DatabaseName As String, ByVal UserName As String, ByVal UserPass As String) As Boolean
        ' Definindo as configurações do DSN
        ' ODBC_ADD_DSN utilizada para, se existir no registro do windows, apenas sobreescreve as informações
        Dim strAttributes As String = "DSN=" & NameDSN & Chr(0)
        ' Each attribute pair ends in Chr(0). The string marshaller adds one more terminating
        ' null, which gives the double-null-terminated list the ODBC installer expects.
        strAttributes = strAttributes & "DESCRIPTION=" & NameDSN & Chr(0)
        strAttributes = strAttributes & "SERVER=" & ServerName & Chr(0)
        strAttributes = strAttributes & "PORT=" & ServerPort & Chr(0)
        strAttributes = strAttributes & "DATABASE=" & DatabaseName & Chr(0)
        strAttributes = strAttributes & "USER=" & UserName & Chr(0)
        strAttributes = strAttributes & "PASSWORD=" & UserPass & Chr(0)
        strAttributes = strAttributes & "TRUSTED_CONNECTION=YES" & Chr(0)

        Try
            ' Cadastro do DSN
            Dim iReturn As Integer

            ' The installer is called only for a new DSN. For an existing DSN, iReturn is set to a
            ' non-zero value so the registry rewrite below still runs and overwrites the old
            ' settings.
            If Not (CheckDSN(NameDSN)) Then
                ' The API is declared to return Boolean, so assigning the result to an Integer
                ' gives -1 for True and 0 for False. Only 0 is treated as failure.
                iReturn = SQLConfigDataSourceW(IntPtr.Zero, ODBC_ADD_DSN, DriverName, strAttributes)
            Else
                iReturn = 1
            End If

            ' caso não deu erro ao add no registro, acessa a chave
            If iReturn <> 0 Then

                ' direciona para a entrada do registro
                Dim Key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\ODBC\ODBC.INI\" & NameDSN, True)

                ' Opening the key for writing assumes the installer created the key under the
                ' current user's hive. If the key is absent, the Nothing reference throws and the
                ' Catch returns False.
                Key.SetValue("DESCRIPTION", NameDSN)
                Key.SetValue("DATABASE", DatabaseName)
                Key.SetValue("USER", UserName)
                Key.SetValue("PASSWORD", UserPass)
                Key.SetValue("SERVER", ServerName)

                ' ServerPort is an Integer, so it is stored as a DWORD value, while the other
                ' values above are stored as strings.
                Key.SetValue("PORT", ServerPort)

                ' adiciona o valor das opções de conexão
                ' https://dev.mysql.com/doc/dev/connector-odbc/html/connector-odbc-configuration-connection-parameters.html
                ' https://impact.support.abb.com/support/solutions/articles/42000067090-how-to-configure-odbc-driver-ch06s02-html
                Key.SetValue("OPTION", "16384")

                Key.SetValue("NO_BIGINT", 1)
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
        Return False
    End Function

    ' retorna o endereço IPv4 do computador /7=
    Public Function GetIPv4Address() As String

        Dim strIp As String = String.Empty
        Dim strHostName As String = Dns.GetHostName()

        Dim oIPHost As IPHostEntry = Dns.GetHostEntry(strHostName)
        Dim arrIP As IPAddress() = oIPHost.AddressList
        For Each oItem As IPAddress In arrIP
            ' Each IPv4 match overwrites strIp, so the last IPv4 address in the host's list wins.
            ' A host with only IPv6 addresses yields an empty string.
            If oItem.AddressFamily = AddressFamily.InterNetwork Then
                strIp = oItem.ToString()
            End If
        Next
        Return strIp

    End Function

    ' Retorna o nome do computador
    Public Function GetComputerName() As String
        Return My.Computer.Name
    End Function

    ' Retorna o número de serial de uma unidade /8 /++10=
    Public Function GetDriveSerial(ByVal strDrive As String) As String
        Dim diskEquipamento As ManagementObject
        ' Only the first character of strDrive is used. For example, "D", "D:" and "D:\data" all
        ' query DeviceID "D:".
        diskEquipamento = New ManagementObject("Win32_LogicalDisk.DeviceID=""" + Left(strDrive, 1) + ":""")
        Try
            diskEquipamento.Get()
            ' WMI reports the serial as hex text, which is parsed into an Int32. For example,
            ' "0000000A" becomes 10 and is returned as the string "10", and values of 80000000 and
            ' above come out negative.
            Dim nSerial As Integer = Integer.Parse(diskEquipamento("VolumeSerialNumber"), Globalization.NumberStyles.HexNumber)
            Return nSerial
        Catch ex As Exception
            ' Any WMI or parse error is rethrown unchanged to the caller.
            Throw
        End Try

    End Function

    Public Function GetSpecialFolder(ByVal Tipo As String) As String
        ' Tipos: pf / pf32 = Program Files X86 / pf64 = Program Files /
        ' win = windows / sys32 = system X86 / sys64 = system

        If Tipo = "pf" Or Tipo = "pf32" Then
            ' "pf" and "pf32" are the same option. Codes are matched case-sensitively, and any
            ' other code returns an empty string.
            Return PathExt(System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86))
        ElseIf Tipo = "pf64" Then
            Return PathExt(System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles))
        ElseIf Tipo = "win" Then
            Return PathExt(System.Environment.GetFolderPath(Environment.SpecialFolder.Windows))
        ElseIf Tipo = "sys32" Then
            Return PathExt(System.Environment.GetFolderPath(Environment.SpecialFolder.SystemX86))
        ElseIf Tipo = "sys64" Then
            Return PathExt(System.Environment.GetFolderPath(Environment.SpecialFolder.System))
        Else
            Return ""
        End If
    End Function

    ' Verifica se o caminho é diferente de vazio e ten "\" ao final /9=
    Public Sub PathExtByRef(ByRef Caminho As String)
        ' Both operands of And are always evaluated, and Right on an empty string returns an empty
        ' string. An empty Caminho is therefore left empty, not turned into "\".
        If Caminho <> "" And Right(Caminho, 1) <> "\" Then
            Caminho = Caminho & "\"
        End If
    End Sub

    ' Verifica se o caminho é diferente de vazio e ten "\" ao final /9=
    Public Function PathExt(ByVal Caminho As String) As String
        ' Works the same way as PathExtByRef but returns a new string. For example, "C:\Temp"
        ' becomes "C:\Temp\" and "C:\Temp\" is returned as is.
        If Caminho <> "" And Right(Caminho, 1) <> "\" Then
            Return Caminho & "\"
        Else
            Return Caminho
        End If
    End Function

    Public Function TestarFTP(ByVal Endereco As String, Usuario As String, Senha As String) As Boolean
        Try
            ' Listing the directory is used as the connection test: GetResponse throws on a bad
            ' address, a bad login or a refused connection.
            Dim requisicao As FtpWebRequest = CType(FtpWebRequest.Create(Endereco), FtpWebRequest)
            requisicao.Credentials = New NetworkCredential(Usuario, Senha)
            requisicao.Method = WebRequestMethods.Ftp.ListDirectory
            Dim resposta As WebResponse = requisicao.GetResponse
            resposta.Close()
            ' The outcome is shown to the user in a message box as well as returned, so this
            ' method is meant for interactive use.
            MsgBox("Sucesso ao conectar no FTP.", MsgBoxStyle.Information)
            Return True
        Catch erro As Exception
            MsgBox(erro.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    Public Function UploadFTP(ByVal Endereco As String, Usuario As String, Senha As String, PathFileName As String, Arquivo As String) As Boolean
        Try
            'PathFileName = Local path fullname
            'Arquivo = Nome do arquivo
            Dim pathFinal As String = System.IO.Path.Combine(Endereco, Arquivo & ".zip")
            Dim requisicao As FtpWebRequest = CType(FtpWebRequest.Create(pathFinal), FtpWebRequest)
            requisicao.Credentials = New NetworkCredential(Usuario, Senha)
            requisicao.Method = WebRequestMethods.Ftp.UploadFile
            requisicao.KeepAlive = True
            requisicao.UseBinary = True

            ' The whole file is read into memory before the request stream opens, so memory use
            ' grows with the file size.
            Dim bytes As Byte() = System.IO.File.ReadAllBytes(PathFileName & ".zip")

            Using requisicaoEscrita As IO.Stream = requisicao.GetRequestStream()
                requisicaoEscrita.Write(bytes, 0, bytes.Length)
                requisicaoEscrita.Close()
                requisicaoEscrita.Dispose()
            End Using

            Return True

        Catch erro As Exception

            ' Unlike TestarFTP, this method shows no message, so the caller only sees False and
            ' not the cause.
            Return False

        End Try

    End Function

    ' Verifica se há internet /9
    ''' <summary>Endereço consultado por VerificaConexaoInternet.</summary>
    Public Property UrlInternet As String = "https://www.google.com.br"

    Public Function VerificaConexaoInternet() As Boolean
        ' The Uri constructor sits outside the Try, so a malformed UrlInternet throws to the
        ' caller instead of returning False.
        Dim objUrl As New System.Uri(UrlInternet)
        Dim objWebReq As System.Net.WebRequest
        Dim objResp As System.Net.WebResponse
        Try
            objWebReq = System.Net.WebRequest.Create(objUrl)
            ' Any completed response counts as connected. Timeouts, DNS failures and error status
            ' codes raise a WebException, which gives False.
            objResp = objWebReq.GetResponse
            objResp.Close()
            objResp = Nothing
            Return True
        Catch ex As Exception
            objResp = Nothing
            objWebReq = Nothing
            Return False
        End Try
    End Function

    ' Verifica se o usuario tem poderes de Admin /10=
    Public Function WinUserAdmin() As Boolean
        Try
            Dim usuarioWindows As WindowsIdentity = WindowsIdentity.GetCurrent()
            Dim Principal As New WindowsPrincipal(usuarioWindows)
            ' The check runs against the current process token, so the result reflects the rights
            ' this process holds.
            Return Principal.IsInRole(WindowsBuiltInRole.Administrator)
        Catch UnauthorizedAccessException As UnauthorizedAccessException
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function


    ' Cria um DSN MySQL ODBC /5b =
    <DllImport("ODBCCP32.dll", EntryPoint:="SQLConfigDataSourceW",
  CharSet:=CharSet.Unicode, SetLastError:=True)>
    Public Shared Function SQLConfigDataSourceW(ByVal hwndParent As IntPtr,
                                                ByVal fRequest As UShort,
                                                ByVal lpszDriver As String,
                                                ByVal lpszAttributes As String) As Boolean
    End Function

End Class
