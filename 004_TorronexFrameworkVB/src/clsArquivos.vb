Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net.Security
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Security.Cryptography.X509Certificates
Imports System.IO.Compression

Public Class clsArquivos
    Public objFuncoes As clsFuncoes

    ''' <summary>
    ''' Until SetarDadosAplicacao is called, the log folder is the Temp folder under the application
    ''' directory, created if missing. The empty file name leaves Logs_Arquivo as it was.
    ''' </summary>
    Sub New()
        objFuncoes = New clsFuncoes
        ConfigurarLogs("", My.Application.Info.DirectoryPath & "\Temp")
    End Sub

    ''' <summary>
    ''' App_Path is stored before anything else, because the INI helpers resolve relative file names
    ''' against it. The same values are then forwarded to objFuncoes.
    ''' </summary>
    Public Sub SetarDadosAplicacao(ProductName As String, ProductVersion As String, StartupPath As String, Optional ByVal ArquivoLogs As String = "", Optional ByVal PastaLogs As String = "")
        AppGlobals.App_Name = ProductName
        AppGlobals.App_Version = ProductVersion
        AppGlobals.App_Path = StartupPath
        ConfigurarLogs(ArquivoLogs, PastaLogs)
        objFuncoes.SetarDadosAplicacao(ProductName, ProductVersion, StartupPath, ArquivoLogs, PastaLogs)
    End Sub

    ''' <summary>
    ''' Empty arguments leave the current settings alone. For example, "{pf}\Logs" becomes the
    ''' Program Files (x86) folder followed by \Logs, and that folder is created if it is absent.
    ''' </summary>
    Sub ConfigurarLogs(ArquivoLogs As String, Optional ByVal PastaLogs As String = "")
        If ArquivoLogs <> "" Then AppGlobals.Logs_Arquivo = ArquivoLogs
        If PastaLogs <> "" Then
            AppGlobals.Logs_Diretorio = Replace(PastaLogs, "{pf}", Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86))
            If Not Directory.Exists(AppGlobals.Logs_Diretorio) Then Directory.CreateDirectory(AppGlobals.Logs_Diretorio)
        End If
    End Sub

#Region "INI"
    ''' <summary>
    ''' Declared Auto, so on Windows the Unicode entry point is used. It fills the StringBuilder up
    ''' to nSize characters.
    ''' </summary>
    Private Declare Auto Function GetPrivateProfileString Lib "Kernel32" (ByVal lpApp_Name As String, _
                                                                    ByVal lpKeyName As String, _
                                                                    ByVal lpDefault As String, _
                                                                    ByVal lpReturnedString As StringBuilder, _
                                                                    ByVal nSize As Int32, _
                                                                    ByVal lpFileName As String) As Int32

    Private Declare Auto Function WritePrivateProfileString Lib "Kernel32" (ByVal lpApp_Name As String, _
                                                                    ByVal lpKeyName As String, _
                                                                    ByVal lpString As String, _
                                                                    ByVal lpFileName As String) As Int32

    ''' <summary>
    ''' Binds to the ANSI WritePrivateProfileString. Passing 0 for the key and value pointers makes
    ''' the API remove the whole section.
    ''' </summary>
    Private Declare Function DeletePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal Section As String, ByVal NoKey As Integer, ByVal NoSetting As Integer, ByVal FileName As String) As Integer

    ''' <summary>
    ''' For example, "C:\cfg\a.ini" is returned unchanged because it contains a backslash.
    ''' "Formularios" becomes App_Path\Formularios.ini, and "cfg.ini" loses and regains its
    ''' extension, giving App_Path\cfg.ini. An empty name uses App_Name.ini, and if App_Name is also
    ''' empty the empty string is passed through.
    ''' </summary>
    Private Function NomeArquivoIni(ByVal file_name As String) As String
        If file_name <> "" And InStr(file_name, "\") > 0 Then
            Return file_name
        ElseIf file_name <> "" And InStr(file_name, "\") = 0 Then
            Return Path.Combine(AppGlobals.App_Path, file_name.Replace(".ini", "") & ".ini")
        ElseIf file_name = "" And AppGlobals.App_Name <> "" Then
            Return Path.Combine(AppGlobals.App_Path, AppGlobals.App_Name & ".ini")
        Else
            Return file_name
        End If
    End Function

    Function ReadINI(ByVal section_name As String, ByVal key_name As String, _
                  Optional ByVal default_value As String = "", _
                  Optional ByVal file_name As String = "") As String
        'Ler valor do INI'
        Dim ret_val As String = ""
        Dim result As New System.Text.StringBuilder(500)
        ' Values longer than the 500-character buffer come back truncated. The API's return count
        ' is discarded.
        GetPrivateProfileString(section_name, key_name, _
                                "", result, 500, NomeArquivoIni(file_name)).ToString()
        ret_val = result.ToString.Trim
        ' A missing key and a blank value are treated the same way. The default is written into
        ' the file, so the next read finds it there.
        If ret_val = "" Then
            WriteINI(section_name, key_name, default_value, file_name)
            ret_val = default_value
        End If
        Return ret_val
    End Function

    Sub WriteINI(ByVal section_name As String, ByVal key_name As String, _
     ByVal Text As String, Optional ByVal file_name As String = "")
        'Escrever valor no INI'
        WritePrivateProfileString(section_name, _
                            key_name, Text, NomeArquivoIni(file_name))
    End Sub

    ''' <summary>
    ''' The zero arguments reach the API as null key and value pointers.
    ''' </summary>
    Sub DeleteINISection(ByVal section_name As String, Optional ByVal file_name As String = "")
        'Excluir Sessão'
        Dim i, j As Integer
        i = 0
        j = 0
        DeletePrivateProfileSection(section_name, i, j, NomeArquivoIni(file_name))
    End Sub
#End Region

#Region "INI FORM"
    Function ReadINIForms(ByVal section_name As String, ByVal key_name As String, _
                  Optional ByVal default_value As String = "") As String
        ' These settings live in App_Path\Formularios.ini, apart from the main application INI.
        Return ReadINI(section_name, key_name, default_value, "Formularios")
    End Function

    Sub WriteINIForms(ByVal section_name As String, ByVal key_name As String, _
                 ByVal Text As String)
        WriteINI(section_name, key_name, Text, "Formularios")
    End Sub
#End Region

    ''' <summary>
    ''' Arquivos is a single path or a comma-separated list, and each piece is used exactly as
    ''' split, without trimming. Any existing zip is replaced. Returns False on any exception, after
    ''' logging it.
    ''' </summary>
    Public Function CompactarArquivo(PathZipFileName As String, Arquivos As String, Optional ByVal ExcluirArquivos As Boolean = False) As Boolean
        Dim FileArquivosZip As New List(Of String)
        Try
            If File.Exists(PathZipFileName) Then File.Delete(PathZipFileName)

            Using zip = ZipFile.Open(PathZipFileName, ZipArchiveMode.Create)
                ' InStr returns a position, so any non-zero value counts as True. In the list
                ' case, files that do not exist are skipped quietly.
                If InStr(Arquivos, ",") Then
                    Dim vArquivos() As String = Split(Arquivos, ",")
                    For i As Integer = 0 To UBound(vArquivos)
                        If File.Exists(vArquivos(i)) Then
                            zip.CreateEntryFromFile(Path.GetFullPath(vArquivos(i)), Path.GetFileName(vArquivos(i)), CompressionLevel.Optimal)
                            FileArquivosZip.Add(vArquivos(i))
                        End If
                    Next
                Else
                    ' With a single path there is no existence check. A missing file throws, and
                    ' the method returns False.
                    zip.CreateEntryFromFile(Path.GetFullPath(Arquivos), Path.GetFileName(Arquivos), CompressionLevel.Optimal)
                    FileArquivosZip.Add(Arquivos)
                End If
            End Using

            ' Deletion happens only after the Using block has closed the archive, so the zip is
            ' complete before any source file goes. Only files actually added are deleted.
            If ExcluirArquivos Then
                For Each Arquivo In FileArquivosZip
                    If File.Exists(Arquivo.ToString) Then File.Delete(Arquivo.ToString)
                Next
            End If
            Return True
        Catch ex As Exception
            objFuncoes.GravarLogEx("logArquivos", "CompactarArquivo", ex, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Because the last argument is False, entries are stored relative to Diretorio, without its
    ''' own folder name. The source folder is deleted recursively only after the zip has been
    ''' written.
    ''' </summary>
    Public Function CompactarDiretorio(PathZipFileName As String, Diretorio As String, Optional ByVal ExcluirDiretorio As Boolean = False) As Boolean
        Dim FileArquivosZip As New List(Of String)
        Try
            If File.Exists(PathZipFileName) Then File.Delete(PathZipFileName)

            ZipFile.CreateFromDirectory(Diretorio, PathZipFileName, CompressionLevel.Optimal, False)

            If ExcluirDiretorio Then Directory.Delete(Diretorio, True)

            Return True
        Catch ex As Exception
            objFuncoes.GravarLogEx("logArquivos", "CompactarDiretorio", ex, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A missing zip file is not an error. The method returns True without extracting anything.
    ''' Existing files at the destination are overwritten.
    ''' </summary>
    Public Function DescompactarArquivo(PathZipFileName As String, PathSaida As String) As Boolean
        Try
            If File.Exists(PathZipFileName) Then
                Using zip = ZipFile.OpenRead(PathZipFileName)
                    ' Folders are kept; an entry that would land outside PathSaida is skipped.
                    For Each entry In zip.Entries
                        Dim Destino As String = Path.GetFullPath(Path.Combine(PathSaida, entry.FullName))
                        ' The trailing separator stops a sibling folder from passing the test.
                        ' With PathSaida "C:\out", a target of "C:\out2\x" fails the check against
                        ' "C:\out\", while "C:\out\x" passes.
                        If Not Destino.StartsWith(Path.GetFullPath(PathSaida).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar) Then Continue For
                        Directory.CreateDirectory(Path.GetDirectoryName(Destino))
                        ' Directory entries have an empty Name, so for them only the folder is
                        ' created.
                        If entry.Name <> "" Then entry.ExtractToFile(Destino, True)
                    Next
                End Using
            End If
            Return True
        Catch ex As Exception
            objFuncoes.GravarLogEx("logArquivos", "DescompactarArquivo", ex, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True as soon as the process has started. It does not wait for the process or check
    ''' how it exits.
    ''' </summary>
    Public Function ExecutarArquivo(PathFileName As String, Optional ByVal Parameters As String = "") As Boolean
        Try
            If File.Exists(PathFileName) Then
                Dim oStartInfo As New ProcessStartInfo()
                oStartInfo.FileName = PathFileName
                If Parameters <> "" Then oStartInfo.Arguments = Parameters
                oStartInfo.WindowStyle = ProcessWindowStyle.Normal
                Process.Start(oStartInfo)
                Return True
            Else
                objFuncoes.GravarLog("logArquivos", "ExecutarArquivo", "Arquivo não encontrado.", True)
                Return False
            End If
        Catch ex As Exception
            objFuncoes.GravarLogEx("logArquivos", "ExecutarArquivo", ex, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' WriteLine adds a line break after Conteudo. Adicionar chooses between appending and
    ''' overwriting, and the text is written as UTF-8. The folder is created outside the Try, so an
    ''' error there reaches the caller.
    ''' </summary>
    Public Sub SalvarArquivo(PathFileName As String, Conteudo As String, Optional ByVal Adicionar As Boolean = False)
        If Not Directory.Exists(Path.GetDirectoryName(PathFileName)) Then Directory.CreateDirectory(Path.GetDirectoryName(PathFileName))
        Try
            Using writer As New StreamWriter(PathFileName, Adicionar, System.Text.Encoding.UTF8)
                writer.WriteLine(Conteudo)
            End Using
        Catch ex As Exception
            objFuncoes.GravarLogEx("logArquivos", "SalvarArquivo", ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the other overload, but the folder and the file name are passed separately.
    ''' </summary>
    Public Sub SalvarArquivo(PathName As String, FileName As String, Conteudo As String, Optional ByVal Adicionar As Boolean = False)
        If Not Directory.Exists(PathName) Then Directory.CreateDirectory(PathName)
        Try
            Using writer As New StreamWriter(Path.Combine(PathName, FileName), Adicionar, System.Text.Encoding.UTF8)
                writer.WriteLine(Conteudo)
            End Using
        Catch ex As Exception
            objFuncoes.GravarLogEx("logArquivos", "SalvarArquivo", ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Counts the pieces produced by splitting on line feeds. "a\nb\n" gives 3, because the
    ''' trailing break leaves an empty last piece, and an empty file gives 1.
    ''' </summary>
    Public Function ContaLinhasArquivo(Arquivo As String) As Integer
        Dim reader As New StreamReader(Arquivo)
        Dim content As String = reader.ReadToEnd()
        reader.Close()

        'split the file 
        Dim data() As String = content.Split(ControlChars.Lf)
        Return data.Count
    End Function

    Public Function GetFileName(PathFileName As String) As String
        Return Path.GetFileName(PathFileName)
    End Function

    Public Function VerificaDiretorio(Diretorio As String) As Boolean
        If Diretorio.Trim <> "" Then Return Directory.Exists(Diretorio)
        Return False
    End Function

    ''' <summary>
    ''' The function name is used as the return variable. It starts as False and becomes True only
    ''' when the file exists. Blank paths return False and never show the message.
    ''' </summary>
    Public Function VerificaArquivo(PathFileName As String, Optional ByVal ExibeMsg As Boolean = False) As Boolean
        VerificaArquivo = False
        If PathFileName.Trim <> "" Then
            If File.Exists(PathFileName) Then
                VerificaArquivo = True
            Else
                If ExibeMsg Then MsgBox("Arquivo " & PathFileName & " não encontrado.", MsgBoxStyle.Exclamation)
            End If
        End If
    End Function

    Public Sub DeletarArquivo(Arquivo As String)
        If File.Exists(Arquivo) Then
            ' Forcing a collection and waiting for finalizers lets unreferenced objects release
            ' file handles they still hold before the delete.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            File.Delete(Arquivo)
        End If
    End Sub

    ''' <summary>
    ''' Extensao is a GetFiles search pattern, such as "*.log". Only the top folder is searched, and
    ''' the first failure stops the loop and is logged.
    ''' </summary>
    Public Sub DeletarArquivosDiretorio(Diretorio As String, Extensao As String)
        Try
            Dim di As New IO.DirectoryInfo(Diretorio)
            Dim aryFi As IO.FileInfo() = di.GetFiles(Extensao)
            For Each fi As IO.FileInfo In aryFi
                If File.Exists(fi.FullName) Then File.Delete(fi.FullName)
            Next
        Catch ex As Exception
            objFuncoes.GravarLogEx("logArquivos", "DeletarArquivosDiretorio", ex, False)
        End Try
    End Sub

    Public Sub DeletarArquivosTempo(Diretorio As String, Dias As Integer)
        Try
            Dim Arquivos As String() = Directory.GetFiles(Diretorio)
            For Each strArquivo As String In Arquivos
                Dim ifile As New IO.FileInfo(strArquivo)
                ' Dias = 7 deletes files whose last access is more than 7 days old. Dias = 0
                ' deletes nearly everything.
                If ifile.LastAccessTime < Date.Now.AddDays(-Dias) Then ifile.Delete()
            Next
        Catch ex As Exception
            objFuncoes.GravarLogEx("logArquivos", "DeletarArquivosTempo", ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Nothing happens when the source is missing. With SubstituirDestino False, an existing target
    ''' makes File.Copy throw, which is logged, and the source is kept. The source is deleted only
    ''' after a successful copy.
    ''' </summary>
    Public Sub CopiarArquivo(ArquivoOrigem As String, ArquivoDestino As String, Optional ByVal DeletarOrigem As Boolean = False, Optional ByVal SubstituirDestino As Boolean = False)
        Try
            If File.Exists(ArquivoOrigem) Then
                Dim DiretorioDestino As String = Path.GetDirectoryName(ArquivoDestino)
                CriarDiretorio(DiretorioDestino)
                File.Copy(ArquivoOrigem, ArquivoDestino, SubstituirDestino)
                If DeletarOrigem Then File.Delete(ArquivoOrigem)
            End If
        Catch ex As Exception
            objFuncoes.GravarLogEx("logArquivos", "CopiarArquivo", ex, False)
        End Try
    End Sub

    Public Sub MoverArquivo(ArquivoOrigem As String, ArquivoDestino As String)
        Try
            Dim DiretorioDestino As String = Path.GetDirectoryName(ArquivoDestino)
            CriarDiretorio(DiretorioDestino)

            ' File.Move throws if the target exists, so any existing target is removed first.
            If File.Exists(ArquivoDestino) Then File.Delete(ArquivoDestino)

            File.Move(ArquivoOrigem, ArquivoDestino)
        Catch ex As Exception
            objFuncoes.GravarLogEx("logArquivos", "MoverArquivo", ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Only top-level files are handled, each copied with overwrite and then deleted. A failing
    ''' file is logged inside CopiarArquivo, and the loop goes on to the next.
    ''' </summary>
    Public Sub MoverArquivosDiretorios(DiretorioOrigem As String, DiretorioDestino As String)
        Try
            Dim Arquivos As String() = Directory.GetFiles(DiretorioOrigem)
            For Each strArquivo As String In Arquivos
                CopiarArquivo(strArquivo, Path.Combine(DiretorioDestino, Path.GetFileName(strArquivo)), True, True)
            Next
        Catch ex As Exception
            objFuncoes.GravarLogEx("logArquivos", "MoverArquivosDiretorios", ex, False)
        End Try
    End Sub

    Public Sub CriarDiretorio(Diretorio As String)
        '## CRIAR DIRETORIO SE NÃO EXISTIR
        If Trim(Diretorio) <> "" Then
            If Not Directory.Exists(Diretorio) Then Directory.CreateDirectory(Diretorio)
        End If
    End Sub

    ''' <summary>
    ''' The file version is formatted with zero-padded parts, so product version 1.2.34 becomes
    ''' "1.02.034". The comparison is between strings: "1.02.034" &gt; "1.02.033" returns True.
    ''' Equal versions or a missing file return False.
    ''' </summary>
    Public Function VerificaVersao(PathFile As String, Arquivo As String, ProductVersion As String) As Boolean
        If File.Exists(Path.Combine(PathFile, Arquivo)) Then
            Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(Path.Combine(PathFile, Arquivo))
            Dim ArquivoVersao As String = fvi.ProductMajorPart & "." & Format(fvi.ProductMinorPart, "00") & "." & Format(fvi.ProductBuildPart, "000")

            objFuncoes.GravarLog("logArquivos", "VerificaVersao", Arquivo & " - " & ProductVersion & " - " & ArquivoVersao, False)

            If Trim(ArquivoVersao) > Trim(ProductVersion) Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The version string is read from a .txt beside the remote .exe. An update is offered only
    ''' when that string is greater and both strings are 8 characters long, such as "1.02.034".
    ''' ExecutarAuto skips the question, and True means the downloaded installer was started.
    ''' </summary>
    Public Function VerificaVersaoWeb(PathRemoto As String, PathLocal As String, NomeArquivo As String, ProductVersion As String, Optional ExecutarAuto As Boolean = False) As Boolean
        Try
            Using myWebClient As New Net.WebClient()
                Dim PathFileRemote As String = Path.Combine(PathRemoto, NomeArquivo)
                Dim PathFileLocal As String = Path.Combine(PathLocal, NomeArquivo)

                ' ServicePointManager is process-wide, so this TLS choice also affects later
                ' requests made elsewhere in the application.
                Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                myWebClient.CachePolicy = New Net.Cache.RequestCachePolicy(Net.Cache.RequestCacheLevel.NoCacheNoStore)

                Dim NovaVersao As String = myWebClient.DownloadString(PathFileRemote.Replace(".exe", ".txt"))

                If NovaVersao > ProductVersion And Len(NovaVersao) = 8 And Len(ProductVersion) = 8 Then
                    If Not ExecutarAuto Then
                        If MsgBox("Foi detectada uma nova versão (" & NovaVersao & ") para este Aplicativo." & vbNewLine & "Deseja atualizar agora?", vbQuestion + vbYesNo) = vbNo Then Return False
                    End If

                    ' FormUpdate receives both paths and is shown modally. Only after it closes is
                    ' the local file started with /SILENT.
                    Using frm As New FormUpdate
                        frm.PathFileRemote = PathFileRemote
                        frm.PathFileLocal = PathFileLocal
                        frm.ShowDialog()
                    End Using

                    Application.DoEvents()

                    Process.Start(PathFileLocal, " /SILENT")

                    Return True
                End If
            End Using
        Catch ex As Exception
            objFuncoes.GravarLogEx("logArquivos", "VerificaVersaoWeb", ex, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns "" on any failure, so an empty remote file and an error look the same to the caller.
    ''' </summary>
    Public Function BaixarStringFTP(URL As String) As String
        Try
            Using myWebClient As New Net.WebClient()
                ' The test looks for "https" anywhere in the URL. When it is absent,
                ' ValidarCertificado is installed as the process-wide certificate callback instead
                ' of forcing TLS 1.2.
                If InStr(URL, "https") Then
                    Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                Else
                    Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidarCertificado
                End If

                myWebClient.CachePolicy = New Net.Cache.RequestCachePolicy(Net.Cache.RequestCacheLevel.NoCacheNoStore)
                Return myWebClient.DownloadString(URL)
            End Using
        Catch ex As Exception
            objFuncoes.GravarLogEx("logArquivos", "BaixarStringFTP", ex, True)
        End Try
        Return ""
    End Function

    Public Function BaixarStringFTP(PathRemoto As String, NomeArquivo As String) As String
        Try
            Using myWebClient As New Net.WebClient()
                Dim PathFileRemote As String = Path.Combine(PathRemoto, NomeArquivo)

                If InStr(PathRemoto, "https") Then
                    Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                Else
                    Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidarCertificado
                End If

                ' Unlike the URL overload, this one sets UTF-8 so that accented text in the remote
                ' file decodes as UTF-8.
                myWebClient.Encoding = System.Text.Encoding.UTF8
                myWebClient.CachePolicy = New Net.Cache.RequestCachePolicy(Net.Cache.RequestCacheLevel.NoCacheNoStore)

                Return myWebClient.DownloadString(PathFileRemote)
            End Using
        Catch ex As Exception
            objFuncoes.GravarLogEx("logArquivos", "BaixarStringFTP", ex, True)
        End Try
        Return ""
    End Function

    Public Function BaixarArquivoFTP(PathRemoto As String, PathLocal As String, NomeArquivo As String) As Boolean
        Try
            Using myWebClient As New Net.WebClient()
                Dim PathFileRemote As String = Path.Combine(PathRemoto, NomeArquivo)
                Dim PathFileLocal As String = Path.Combine(PathLocal, NomeArquivo)

                If InStr(PathRemoto, "https") Then
                    Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                Else
                    Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidarCertificado
                End If

                myWebClient.CachePolicy = New Net.Cache.RequestCachePolicy(Net.Cache.RequestCacheLevel.NoCacheNoStore)

                ' The old local copy is removed before the download starts, so a failed download
                ' leaves no file at that path. The method then returns False.
                If File.Exists(PathFileLocal) Then File.Delete(PathFileLocal)

                myWebClient.DownloadFile(PathFileRemote, PathFileLocal)

                Return True
            End Using
        Catch ex As Exception
            objFuncoes.GravarLogEx("logArquivos", "BaixarArquivoFTP", ex, True)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Accepts a server certificate only when there are no SSL policy errors.
    ''' </summary>
    Private Function ValidarCertificado(sender As Object, certificate As X509Certificate, chain As X509Chain, sslPolicyErrors As SslPolicyErrors) As Boolean
        Return sslPolicyErrors = SslPolicyErrors.None
    End Function

    ''' <summary>
    ''' Returns the trimmed FileVersion string as stored in the file. It returns "" when the file is
    ''' missing, has no version resource, or reading it throws.
    ''' </summary>
    Public Function VersaoArquivo(PathFile As String, Arquivo As String) As String
        Try
            If File.Exists(Path.Combine(PathFile, Arquivo)) Then
                Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(Path.Combine(PathFile, Arquivo))

                If Not IsNothing(fvi.FileVersion) Then Return fvi.FileVersion.Trim
            End If
        Catch ex As Exception
            objFuncoes.GravarLogEx("logArquivos", "VersaoArquivo", ex, False)
        End Try
        Return ""
    End Function

End Class
