Imports System.Drawing
Imports System.IO
Imports Torronex.FrameworkVB
Imports Xunit

''' <summary>
''' clsConexao against MariaDB (database renberel_framework, made by scripts/services.sh).
''' </summary>
Public Class ConexaoTests
    ''' <summary>
    ''' Its property names match columns of pessoas, which InserirObjeto and AtualizarObjeto fill
    ''' from the object.
    ''' </summary>
    Public Class Pessoa
        Public Property Nome As String
        Public Property Saldo As Decimal
        Public Property Idade As Integer
    End Class

    ''' <summary>
    ''' Each test drops and recreates pessoas, so ids start at 1 and the counts and ids asserted
    ''' below do not depend on which tests ran before.
    ''' </summary>
    Private Shared Function Conectar() As clsConexao
        Dim conexao As New clsConexao
        Assert.True(conexao.AbrirConexao("127.0.0.1", 3306, "renberel_framework", "renberel", "renberel"))
        conexao.ExecutarSQL("DROP TABLE IF EXISTS pessoas")
        conexao.ExecutarSQL("CREATE TABLE pessoas (Id INT AUTO_INCREMENT PRIMARY KEY, Nome VARCHAR(60), Saldo DECIMAL(12,2), Idade INT, Foto LONGBLOB, FileBytes LONGBLOB, FileSize INT)")
        Return conexao
    End Function

    <Fact>
    Public Sub EveryWayToConnect()
        ' A fresh temp folder for each run keeps the two connection files from meeting older ones.
        Dim pasta = Path.Combine(Path.GetTempPath(), "cx" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(pasta)
        ' Both files hold the encrypted password; since the connections below succeed, the readers
        ' decrypt it before connecting.
        Dim senha = New clsCriptografia().EncryptAes("renberel", "AES_KEY_PLACEHOLDER")
        File.WriteAllText(Path.Combine(pasta, "conexoes.json"), "{""Conexoes"":[{""Nome"":""Local"",""ServerName"":""127.0.0.1"",""ServerPort"":""3306"",""DbName"":""renberel_x"",""DbUserName"":""renberel"",""DbUserPass"":""" & senha & """}]}")
        File.WriteAllText(Path.Combine(pasta, "conexoes.xml"), "<TorronexSoftware><Conexao Nome=""Local""><ServerName>127.0.0.1</ServerName><ServerPort>3306</ServerPort><Database>renberel_framework</Database><Usuario>renberel</Usuario><Senha>" & senha & "</Senha></Conexao></TorronexSoftware>")

        Dim json As New clsConexao
        ' The file names database renberel_x, but the third argument overrides it, as the
        ' DATABASE() check on the next line shows.
        Assert.True(json.AbrirConexaoJson(Path.Combine(pasta, "conexoes.json"), "Local", "renberel_framework"))
        Assert.Equal("renberel_framework", json.ProcurarValorSQL("SELECT DATABASE()"))
        Dim xml As New clsConexao
        ' The entry is called Local in the file and looked up as local, so the name is matched
        ' ignoring case.
        Assert.True(xml.AbrirConexaoXml(Path.Combine(pasta, "conexoes.xml"), "local"))
        Assert.True(xml.StatusConn())
        xml.FecharConexao()
        Assert.False(xml.StatusConn())
        Dim texto As New clsConexao
        Assert.True(texto.AbrirConexaoStr("server=127.0.0.1;port=3306;database=renberel_framework;user id=renberel;pwd=renberel"))
        Assert.Equal("renberel_framework", texto.DadosConexao.DbName)
        ' Given only ServidorWeb, AbrirConexaoWeb reaches database banco_web, which comes from
        ' clsConexao itself.
        Dim web As New clsConexao With {.ServidorWeb = "127.0.0.1"}
        Assert.True(web.AbrirConexaoWeb())
        Assert.Equal("banco_web", web.ProcurarValorSQL("SELECT DATABASE()"))

        ' Data set but no connection opened yet: the query opens it.
        Dim tardia As New clsConexao
        ' Data is set but no connection is opened; ContaRegistros and AbrirSQL each open it.
        ' tardia2 is new so that ExecutarSQL is the first call on its object.
        tardia.SetarDadosConexao("127.0.0.1", 3306, "renberel_framework", "renberel", "renberel")
        Assert.Equal(0, tardia.ContaRegistros("information_schema.tables"))
        Assert.Equal(1, tardia.AbrirSQL("SELECT 1").Rows.Count)
        Dim tardia2 As New clsConexao
        tardia2.SetarDadosConexao("127.0.0.1", 3306, "renberel_framework", "renberel", "renberel")
        Assert.True(tardia2.ExecutarSQL("DO 1"))
    End Sub

    <Fact>
    Public Sub QueriesIdsCountsJsonObjectsAndVariables()
        Dim conexao = Conectar()
        ' The insert returns the new key: the first row of a fresh table gets 1.
        Assert.Equal(1L, CLng(conexao.InserirValores("pessoas", "Nome='Ana'", "Saldo=10.5", "Idade=30")))
        Assert.Equal(2, conexao.InserirObjeto("pessoas", New Pessoa With {.Nome = "Bia", .Saldo = 2.25D, .Idade = 20}))
        Assert.Equal(2L, conexao.UltimoIDTabela("pessoas"))
        ' NovoID is the highest Id plus one: the rows have 1 and 2, giving 3.
        Assert.Equal(3, conexao.NovoID("pessoas", "Id"))
        Assert.True(conexao.AtualizarObjeto("pessoas", New Pessoa With {.Nome = "Bea", .Saldo = 3D}, "Id=2"))
        Assert.True(conexao.AtualizarValores("pessoas", "Idade=21", "Id=2"))
        Assert.Equal("Bea", conexao.ProcurarValor("pessoas", "Nome", "Id=2"))
        ' The fourth argument is returned when no row matches.
        Assert.Equal("nada", conexao.ProcurarValor("pessoas", "Nome", "Id=99", "nada"))
        Assert.Equal(2, conexao.ContaRegistros("pessoas"))
        ' Values are joined with a trailing comma, and the condition may carry ORDER BY after the
        ' WHERE text: "Ana,Bea,".
        Assert.Equal("Ana,Bea,", conexao.DataToArray("pessoas", "Nome", "1=1 ORDER BY Id"))
        ' Decimals keep the column's two places (10.50, 3.00) and keys are written as "Name":
        ' value, with no spaces between objects.
        Assert.Equal("[{""Nome"": ""Ana"",""Saldo"": 10.50,""Idade"": 30},{""Nome"": ""Bea"",""Saldo"": 3.00,""Idade"": 21}]",
                     conexao.GerarJson("SELECT Nome, Saldo, Idade FROM pessoas ORDER BY Id", True))

        Dim texto = "Olá {Nome}, idade { IDADE }"
        ' Called as a statement, the method changes texto itself. {Nome} is replaced because names
        ' match ignoring case, while "{ IDADE }" has spaces inside the braces and is left as it
        ' is.
        conexao.SubstituirVariaveis(texto, conexao.AbrirSQL("SELECT Nome, Idade FROM pessoas WHERE Id=1"), "nome, Idade")
        Assert.Equal("Olá Ana, idade { IDADE }", texto)
        texto = "{NOME} tem {idade}"
        Assert.Equal("Ana tem 30", conexao.SubstituirVariaveis(texto, conexao.AbrirSQL("SELECT Nome, Idade FROM pessoas WHERE Id=1"), "Nome, Idade"))

        ' A failing command throws; a failing query returns Nothing and keeps the error.
        Assert.ThrowsAny(Of Exception)(Sub() conexao.ExecutarSQL("INSERT INTO nao_existe VALUES (1)"))
        ' Of the four calls, only the last three hit a missing table and show a box, so three
        ' texts are kept.
        Using caixa As New CaixaDeMensagem()
            Assert.Equal(2, conexao.AbrirDataTable("pessoas").Rows.Count)
            Assert.Null(conexao.AbrirSQL("SELECT * FROM nao_existe"))
            Assert.Equal("", conexao.ProcurarValor("nao_existe", "Nome"))
            Assert.Equal(0, conexao.ContaRegistros("nao_existe"))
            Assert.Equal(3, caixa.Textos.Count)
            Assert.All(caixa.Textos, Sub(t) Assert.Contains("nao_existe", t))
        End Using
        ' The last error message stays until LimparErros empties it.
        Assert.Contains("nao_existe", conexao.UltimoErro)
        conexao.LimparErros()
        Assert.Equal("", conexao.UltimoErro)
    End Sub

    <Fact>
    Public Sub ImagesAndFilesInBlobs()
        Dim conexao = Conectar()
        conexao.InserirValores("pessoas", "Nome='Ana'")
        Dim pasta = Path.Combine(Path.GetTempPath(), "blob" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(pasta)
        ' A 4×3 PNG with one red pixel lets the read-back check both size and pixel, which a
        ' lossless format keeps exactly.
        Using imagem As New Bitmap(4, 3)
            imagem.SetPixel(1, 1, Color.Red)
            imagem.Save(Path.Combine(pasta, "FOTO.PNG"), Imaging.ImageFormat.Png)
        End Using
        ' The upper-case extension is part of what the save must accept.
        Assert.True(conexao.SalvarImagemMySQL(Path.Combine(pasta, "FOTO.PNG"), "pessoas", "Foto", "Id=1"))
        Using caixa As New CaixaDeMensagem(), lida = CType(conexao.BuscarImagemMySQL("pessoas", "Foto", "Id=1"), Bitmap)
            Assert.Empty(caixa.Textos)
            Assert.Equal(New Size(4, 3), lida.Size)
            Assert.Equal(Color.Red.ToArgb(), lida.GetPixel(1, 1).ToArgb())
        End Using

        ' Byte 250 is above 127, so a signed or text conversion on the way would change it.
        File.WriteAllBytes(Path.Combine(pasta, "dados.bin"), {1, 2, 3, 250})
        Assert.True(conexao.SalvarArquivoMySQL(Path.Combine(pasta, "dados.bin"), "pessoas", "Id=1"))
        Assert.True(conexao.CarregarArquivoMySQL(Path.Combine(pasta, "volta.bin"), "pessoas", "Id=1"))
        Assert.Equal({CByte(1), CByte(2), CByte(3), CByte(250)}, File.ReadAllBytes(Path.Combine(pasta, "volta.bin")))
        ' Braces and the backslash of RTF must come back unchanged from the text column.
        Assert.True(conexao.SalvarRTF("pessoas", "Nome", "Id=1", "{\rtf1 Ana}"))
        Assert.Equal("{\rtf1 Ana}", conexao.ProcurarValor("pessoas", "Nome", "Id=1"))
    End Sub

    <Fact>
    Public Sub TableAndColumnHelpers()
        Dim conexao = Conectar()
        ' The database is dropped right after, so the next run can create it again.
        conexao.CriarBanco("renberel_criado")
        Assert.Equal("renberel_criado", conexao.ProcurarValorSQL("SHOW DATABASES LIKE 'renberel_criado'"))
        conexao.ExecutarSQL("DROP DATABASE renberel_criado")

        Assert.True(conexao.VerificarTabela("pessoas"))
        Assert.True(conexao.CriarCampo("pessoas", "Cidade", "VARCHAR(40)"))
        ' A column that already exists gives False instead of an error.
        Assert.False(conexao.CriarCampo("pessoas", "Cidade", "VARCHAR(40)"))
        Assert.True(conexao.VerificarCampo("pessoas", "Cidade"))
        Assert.True(conexao.RenomearCampo("pessoas", "Cidade", "Municipio", "VARCHAR(50)"))
        Assert.True(conexao.AlterarCampo("pessoas", "Municipio", "VARCHAR(80)"))
        Assert.True(conexao.ExcluirCampo("pessoas", "Municipio"))
        Assert.False(conexao.VerificarCampo("pessoas", "Municipio"))
        ' A name in the list that does not exist does not stop the existing one from being
        ' dropped, and the call still returns True.
        Assert.True(conexao.ExcluirCampos("pessoas", "FileSize,NaoExiste"))
        Assert.False(conexao.VerificarCampo("pessoas", "FileSize"))

        conexao.InserirValores("pessoas", "Nome='Ana'")
        Assert.True(conexao.ExcluirDadosTabela("pessoas", "Id=1", True))
        Assert.True(conexao.RenomearTabela("pessoas", "pessoas2"))
        Assert.False(conexao.VerificarTabela("pessoas"))
        ' At least one, because other tests leave their tables in the same database.
        Assert.True(conexao.ContarTabelas() >= 1)
        Assert.True(conexao.ExcluirTabela("pessoas2"))
        Assert.False(conexao.VerificarTabela("pessoas2"))
    End Sub
End Class
