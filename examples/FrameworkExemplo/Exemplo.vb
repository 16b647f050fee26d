Imports System.IO
Imports Torronex.FrameworkVB

''' <summary>
''' Uses TorronexFrameworkVB the way a program does: settings, logs, files, encryption, text helpers
''' and MySQL (the renberel_framework database that scripts/services.sh creates).
''' </summary>
Module Exemplo
    Sub Main()
        Dim pasta = Path.Combine(Path.GetTempPath(), "exemplo-framework")
        Dim objArquivos As New clsArquivos
        Dim objFuncoes As New clsFuncoes
        objArquivos.SetarDadosAplicacao("Exemplo", "1.00.000", pasta, "exemplo", Path.Combine(pasta, "Logs"))

        ' Writes today's date as dd/MM/yyyy under section Sistema, key Ultimo; the next line reads
        ' it back with "" as its default.
        objArquivos.WriteINI("Sistema", "Ultimo", Date.Now.ToString("dd/MM/yyyy"), "Exemplo")
        Console.WriteLine("INI: Ultimo = " & objArquivos.ReadINI("Sistema", "Ultimo", "", "Exemplo"))
        objFuncoes.GravarLog("logExemplo", "Main", "exemplo iniciado")
        ' The log path read back here is built from the same pasta, "Logs" and "exemplo" that were
        ' passed to SetarDadosAplicacao.
        Console.WriteLine("Log: " & File.ReadAllLines(Path.Combine(pasta, "Logs", "exemplo.txt")).Last())

        ' nota.txt is written first because the next call zips it into nota.zip in the same
        ' folder.
        objArquivos.SalvarArquivo(pasta, "nota.txt", "Olá")
        objArquivos.CompactarArquivo(Path.Combine(pasta, "nota.zip"), Path.Combine(pasta, "nota.txt"))
        Console.WriteLine("Zip: " & New FileInfo(Path.Combine(pasta, "nota.zip")).Length & " bytes")

        Dim cripto As New clsCriptografia
        ' The same key "chave" goes to both calls, so the line prints the ciphertext beside its
        ' round trip.
        Dim cifrado = cripto.EncryptAes("minha senha", "chave")
        Console.WriteLine("AES: " & cifrado & " -> " & cripto.DecryptAes(cifrado, "chave"))
        Console.WriteLine("SHA256(abc): " & cripto.GenerateSHA256String("abc"))
        Console.WriteLine("Extenso: " & objFuncoes.NumeroToExtenso(1234.56D))
        Console.WriteLine("ABNT: " & objFuncoes.ArredondaABNT(2.675D) & "  CPF: " & objFuncoes.FormatarCPFCNPJ("12345678909"))

        Dim conexao As New clsConexao
        ' Everything in this block runs only when AbrirConexao returns True; otherwise the
        ' database part is skipped with no message.
        If conexao.AbrirConexao("127.0.0.1", 3306, "renberel_framework", "renberel", "renberel") Then
            ' IF NOT EXISTS lets the example run again against a table it already made.
            conexao.ExecutarSQL("CREATE TABLE IF NOT EXISTS exemplo (Id INT AUTO_INCREMENT PRIMARY KEY, Nome VARCHAR(40))")
            ' The returned id feeds the WHERE of the JSON query on the next line.
            Dim id = conexao.InserirValores("exemplo", "Nome='Exemplo'")
            Console.WriteLine("MySQL: id " & id & ", " & conexao.ContaRegistros("exemplo") & " registros, " & conexao.GerarJson("SELECT * FROM exemplo WHERE Id=" & id))
            conexao.FecharConexao()
        End If
    End Sub
End Module
