Imports System.Diagnostics
Imports System.IO
Imports System.Windows.Forms
Imports Torronex.FrameworkVB
Imports Xunit

''' <summary>
''' TorronexFrameworkVB as a caller uses it: INI, logs, files, downloads, encryption and the text
''' helpers (pt-BR culture, as the tests run).
''' </summary>
Public Class FrameworkTests
    ''' <summary>
    ''' Creates a new empty folder under the temp path, named with a GUID without dashes, so each
    ''' test writes to files that no other test or earlier run shares; the tests leave these folders
    ''' in place.
    ''' </summary>
    Private Shared Function PastaNova() As String
        Dim pasta = Path.Combine(Path.GetTempPath(), "fw" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(pasta)
        Return pasta
    End Function

    <Fact>
    Public Sub IniFormsAndFormFieldsSaveAndLoad()
        Dim pasta = PastaNova()
        ' App_Path is shared global state, and setting it before the INI-forms calls is what makes
        ' Formularios.ini appear in this folder.
        Torronex.AppGlobals.App_Path = pasta
        Dim objArquivos As New clsArquivos
        objArquivos.WriteINIForms("FormX", "Largura", "640")
        ' The third argument is the default. Getting 640 rather than 1 back shows that the value
        ' was written and read from the file.
        Assert.Equal("640", objArquivos.ReadINIForms("FormX", "Largura", "1"))
        Assert.True(File.Exists(Path.Combine(pasta, "Formularios.ini")))

        Using form As New Form With {.Name = "FormDados"}
            Dim nome As New TextBox With {.Name = "Nome", .Text = "Maria"}
            Dim ativo As New CheckBox With {.Name = "Ativo", .Checked = True}
            form.Controls.AddRange({nome, ativo})
            Dim controles As New clsControles
            Dim arquivo = pasta & "\Dados.ini"
            controles.Forms.SalvarDadosINI(form, "FormDados", arquivo)
            ' Clearing both controls before loading proves that the restored values come from
            ' Dados.ini and not from the controls' earlier state.
            nome.Text = ""
            ativo.Checked = False
            controles.Forms.CarregarDadosINI(form, "FormDados", arquivo)
            Assert.Equal("Maria", nome.Text)
            Assert.True(ativo.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub LogsGoToTheConfiguredFolderAndFile()
        Dim pasta = PastaNova()
        Dim objFuncoes As New clsFuncoes
        Try
            ' The arguments are the application name, version, folder, log file name and log
            ' folder. The name and version reappear in both log lines asserted below.
            objFuncoes.SetarDadosAplicacao("Exemplo", "1.2.3", pasta, "meulog", Path.Combine(pasta, "Logs"))
            objFuncoes.GravarLog("logTeste", "Funcao", "linha de log")
            objFuncoes.GravarLogEx("logTeste", "Funcao", New InvalidOperationException("falhou"))
            ' Both calls pass the plain origin "logTeste", yet both lines end up in meulog.txt
            ' under the configured Logs folder, so a plain origin name does not choose the file
            ' once a log file is set.
            Dim linhas = File.ReadAllLines(Path.Combine(pasta, "Logs", "meulog.txt"))
            Assert.Matches("\| Log \| Exemplo 1\.2\.3 \| Funcao \| linha de log$", linhas(0))
            ' An exception entry is tagged Err instead of Log, and it ends with the exception
            ' message after a '#'.
            Assert.Matches("\| Err \| Exemplo 1\.2\.3 \| Funcao \| .*# falhou$", linhas(1))
            ' A path as Origem writes that file instead.
            objFuncoes.GravarLog(pasta & "\proprio", "F", "x")
            Assert.True(File.Exists(Path.Combine(pasta, "proprio.txt")))
        Finally
            ' Logs_Arquivo is global. Resetting it in Finally stops the configured log file from
            ' redirecting other tests' logs, even when an assertion above fails.
            Torronex.AppGlobals.Logs_Arquivo = ""
        End Try
    End Sub

    <Fact>
    Public Sub FilesZipUnzipCopyMoveCountAndDelete()
        Dim pasta = PastaNova()
        Dim objArquivos As New clsArquivos
        ' These are two overloads: folder plus file name, or a full path. Folder 'a' does not
        ' exist yet, so the first save has to create it.
        objArquivos.SalvarArquivo(Path.Combine(pasta, "a"), "um.txt", "linha1" & vbLf & "linha2")
        objArquivos.SalvarArquivo(Path.Combine(pasta, "a", "dois.txt"), "outro")
        ' The text has one line feed, yet the expected count is 3, so the count for the saved file
        ' is one more than the number of lines passed in.
        Assert.Equal(3, objArquivos.ContaLinhasArquivo(Path.Combine(pasta, "a", "um.txt")))

        Dim zip = Path.Combine(pasta, "a.zip")
        ' Several files are passed as one comma-separated string. They are stored without folders,
        ' because dois.txt is later read directly under b.
        Assert.True(objArquivos.CompactarArquivo(zip, Path.Combine(pasta, "a", "um.txt") & "," & Path.Combine(pasta, "a", "dois.txt")))
        Directory.CreateDirectory(Path.Combine(pasta, "b"))
        Assert.True(objArquivos.DescompactarArquivo(zip, Path.Combine(pasta, "b")))
        Assert.Equal("outro", File.ReadAllText(Path.Combine(pasta, "b", "dois.txt")).Trim())
        objArquivos.SalvarArquivo(Path.Combine(pasta, "b", "sub", "dois.txt"), "sub")
        Directory.CreateDirectory(Path.Combine(pasta, "b", "vazia"))
        ' Passing True as the third argument removes the source folder after zipping, which the
        ' next assertion checks.
        Assert.True(objArquivos.CompactarDiretorio(Path.Combine(pasta, "dir.zip"), Path.Combine(pasta, "b"), True))
        Assert.False(objArquivos.VerificaDiretorio(Path.Combine(pasta, "b")))
        ' Folders come back as they were.
        Assert.True(objArquivos.DescompactarArquivo(Path.Combine(pasta, "dir.zip"), Path.Combine(pasta, "f")))
        Assert.Equal({"outro", "sub"}, {File.ReadAllText(Path.Combine(pasta, "f", "dois.txt")).Trim(), File.ReadAllText(Path.Combine(pasta, "f", "sub", "dois.txt")).Trim()})
        ' The empty folder 'vazia' survives the round trip, so empty directories are stored in the
        ' zip as entries of their own.
        Assert.True(Directory.Exists(Path.Combine(pasta, "f", "vazia")))

        ' Folders c and d do not exist beforehand, so the copy and the move both create their
        ' destination folders.
        objArquivos.CopiarArquivo(Path.Combine(pasta, "a", "um.txt"), Path.Combine(pasta, "c", "copia.txt"))
        objArquivos.MoverArquivo(Path.Combine(pasta, "c", "copia.txt"), Path.Combine(pasta, "d", "movido.txt"))
        Assert.True(objArquivos.VerificaArquivo(Path.Combine(pasta, "d", "movido.txt")))
        Assert.False(objArquivos.VerificaArquivo(Path.Combine(pasta, "c", "copia.txt")))
        ' After the move, e holds um.txt and dois.txt and a holds no files.
        objArquivos.MoverArquivosDiretorios(Path.Combine(pasta, "a"), Path.Combine(pasta, "e"))
        Assert.Equal(2, Directory.GetFiles(Path.Combine(pasta, "e")).Length)
        Assert.Empty(Directory.GetFiles(Path.Combine(pasta, "a")))
        ' The pattern limits the deletion to .txt files, and here every file in e matches it.
        objArquivos.DeletarArquivosDiretorio(Path.Combine(pasta, "e"), "*.txt")
        Assert.Empty(Directory.GetFiles(Path.Combine(pasta, "e")))
    End Sub

    <Fact>
    Public Sub DownloadsFromAnHttpServerAndVersionChecks()
        Dim pasta = PastaNova()
        ' The version is written as text in major.minor.build form with zero-padded parts, the
        ' same form VerificaVersao takes below.
        File.WriteAllText(Path.Combine(pasta, "versao.txt"), "1.02.003")
        Dim porta As Integer
        ' Python's own static file server stands in for the FTP/HTTP site.
        Dim site = Ambiente.IniciarServidor("-m http.server {0} --bind 127.0.0.1 --directory """ & pasta & """", porta)
        Try
            Dim objArquivos As New clsArquivos
            ' The base URL with a file name and the full URL alone return the same text, so the
            ' second argument is joined to the first when it is given.
            Assert.Equal("1.02.003", objArquivos.BaixarStringFTP($"http://127.0.0.1:{porta}/", "versao.txt"))
            Assert.Equal("1.02.003", objArquivos.BaixarStringFTP($"http://127.0.0.1:{porta}/versao.txt"))
            Dim destino = PastaNova()
            ' The file is saved into a second new folder under the name given as the third
            ' argument.
            Assert.True(objArquivos.BaixarArquivoFTP($"http://127.0.0.1:{porta}/", destino, "versao.txt"))
            Assert.Equal("1.02.003", File.ReadAllText(Path.Combine(destino, "versao.txt")))
        Finally
            ' Killing the server in Finally stops the Python process even when a download
            ' assertion fails.
            site.Kill()
        End Try

        ' The installed file's version (Tests.dll is 1.0.0.0, i.e. 1.00.000) against the program's.
        Dim objArq As New clsArquivos
        ' Trace: the installed 1.00.000 against 0.09.000 gives True, and against 1.00.000 gives
        ' False, so an equal version does not count.
        Assert.True(objArq.VerificaVersao(Ambiente.PastaPrograma, "Tests.dll", "0.09.000"))
        Assert.False(objArq.VerificaVersao(Ambiente.PastaPrograma, "Tests.dll", "1.00.000"))
        ' VersaoArquivo returns the raw four-part version, not the padded three-part form the
        ' comparisons use.
        Assert.Equal("1.0.0.0", objArq.VersaoArquivo(Ambiente.PastaPrograma, "Tests.dll"))
    End Sub

    <Fact>
    Public Sub CiphersRoundTripAndHashesMatchKnownValues()
        Dim cripto As New clsCriptografia
        Assert.Equal("minha senha", cripto.DecryptAes(cripto.EncryptAes("minha senha", "chave"), "chave"))
        ' A wrong key yields an empty string rather than an exception, and this assertion relies
        ' on that.
        Assert.Equal("", cripto.DecryptAes(cripto.EncryptAes("minha senha", "chave"), "outra"))
        ' The text contains non-ASCII characters, so the round trip also covers the text encoding.
        Assert.Equal("texto secreto: Feijão", cripto.DecryptECB(cripto.EncryptECB("texto secreto: Feijão", "chave"), "chave"))
        Assert.Equal("Abc 123", cripto.Decrypt(cripto.Encrypt("Abc 123", "senha"), "senha"))
        ' MD5 is expected in lower-case hex, while SHA-256 and SHA-512 are expected in upper-case
        ' hex. Only the first 32 characters of the SHA-512 digest are compared.
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", cripto.HashMD5("abc"))
        Assert.Equal("BA7816BF8F01CFEA414140DE5DAE2223B00361A396177A9CB410FF61F20015AD", cripto.GenerateSHA256String("abc"))
        Assert.StartsWith("DDAF35A193617ABACC417349AE204131", cripto.GenerateSHA512String("abc"))
        ' With True as the second argument, the 12-character password must contain digits only.
        Dim senha As String = cripto.GeneratePassword(12, True)
        Assert.Matches("^[0-9]{12}$", senha)
    End Sub

    <Fact>
    Public Sub TextNumberDateAndDocumentHelpers()
        Dim f As New clsFuncoes
        ' ABNT rounding: below 5 drops, above 5 rounds up, 5 followed by zero rounds to even.
        Assert.Equal(1.23D, f.ArredondaABNT(1.2349D))
        Assert.Equal(1.24D, f.ArredondaABNT(1.2361D))
        ' Trace: in 1.235 the 5 has nothing after it and the kept digit 3 is odd, so it goes up to
        ' the even 4. In 1.245 the kept digit 4 is already even and stays.
        Assert.Equal(1.24D, f.ArredondaABNT(1.235D))
        Assert.Equal(1.24D, f.ArredondaABNT(1.245D))
        ' 1.2451 has a nonzero digit after the 5, so it rounds up regardless of parity.
        Assert.Equal(1.25D, f.ArredondaABNT(1.2451D))
        ' A value that already has fewer than two decimals comes back unchanged.
        Assert.Equal(1.2D, f.ArredondaABNT(1.2D))

        ' The amount is spelled out as currency: 'Real' in the singular for 1, 'e' joining reais
        ' and centavos, and 'Mil e' inside 2021.
        Assert.Equal("Vinte Reais", f.NumeroToExtenso(20D))
        Assert.Equal("Cem Reais e Cinquenta centavos", f.NumeroToExtenso(100.5D))
        Assert.Equal("Dois Mil e Vinte e Um Reais", f.NumeroToExtenso(2021D))
        Assert.Equal("Um Real", f.NumeroToExtenso(1D))

        ' The fragments are joined with commas inside braces and are not quoted or escaped again.
        Assert.Equal("{""a"":1,""b"":""x""}", f.MontarJson("""a"":1", """b"":""x"""))

        ' The 11-digit input gets the CPF mask and the 14-digit input gets the CNPJ mask.
        Assert.Equal("123.456.789-09", f.FormatarCPFCNPJ("12345678909"))
        Assert.Equal("12.345.678/0001-95", f.FormatarCPFCNPJ("12345678000195"))
        Assert.Equal("Acao Sao Joao", f.RetiraAcentos("Ação São João"))
        Assert.Equal("123", f.SoNumeros("a1b2c3"))
        ' Thousands dots are dropped and the decimal comma becomes a dot, so 1.234,5 becomes
        ' 1234.5.
        Assert.Equal("1.5", f.sqlDecimalJson("1,5"))
        Assert.Equal("1234.5", f.sqlDecimalJson("1.234,5"))
        ' The gap is padded to the total width: 6 letters, 5 spaces and 5 characters make 16.
        Assert.Equal("Fulano     10,00", f.MontaLinha2(16, "Fulano", "10,00"))
        Assert.Equal("---", f.RepeatStr("-", 3))
        ' A leading zero is accepted, but a comma makes the check fail.
        Assert.True(f.ValidarNumero("0123"))
        Assert.False(f.ValidarNumero("1,5"))
        ' Weights 1 and 3 alternate from the left over 7,8,9,1,0…0,1, giving 7+24+9+3+3=46, and 10
        ' minus 6 is 4.
        Assert.Equal(4, f.CalcularDigitoEAN13("789100000001"))
        ' Year-month-day text comes back as day/month/year.
        Assert.Equal("31/12/2024", f.FormataData("2024-12-31"))
        ' The ampersand and angle brackets are escaped, while the ã is left as is.
        Assert.Equal("&lt;b&gt;Arroz &amp; Feijão&lt;/b&gt;", f.HTMLXmlEncode("<b>Arroz & Feijão</b>"))
        ' With 'Contenha' the text is wrapped in % wildcards. Without a mode the text is kept
        ' unchanged, and both results get the ' AND ' prefix.
        Assert.Equal(" AND %Ana%", f.AjustarCriterio("Ana", "Contenha"))
        Assert.Equal(" AND Nome='Ana'", f.AjustarCriterio("Nome='Ana'"))
        ' DBNull and Nothing both fall back to the default, while a string passes through.
        Assert.Equal({"-", "-", "x"}, {f.TratarObjeto(DBNull.Value, "-"), f.TratarObjeto(Nothing, "-"), f.TratarObjeto("x", "-")})
        ' Day/month/year becomes a quoted yyyyMMdd literal.
        Assert.Equal("'20241231'", f.sqlDate("31/12/2024"))
    End Sub
End Class
