Imports System.IO
Imports Torronex.FrameworkVB
Imports Xunit

Public Class IniTests
    <Fact>
    Public Sub ReadWriteDeleteThroughKernel32StandIn()
        Dim pasta = Path.Combine(Path.GetTempPath(), "ini" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(pasta)
        Dim arquivo = pasta & "\Teste.ini"
        ' The INI is written directly, with spaces around the key and value and two sections, so
        ' the calls below work on a known layout.
        File.WriteAllText(Path.Combine(pasta, "Teste.ini"), "[Sistema]" & vbCrLf & "  APLICATIVO  =  torronex  " & vbCrLf & "[Outra]" & vbCrLf & "Chave=1" & vbCrLf)
        Dim objArquivos As New clsArquivos

        ' Section and key match without case, the value comes back trimmed.
        Assert.Equal("torronex", objArquivos.ReadINI("sistema", "Aplicativo", "x", arquivo))
        ' An absent key gives the default and writes it.
        Assert.Equal("1433", objArquivos.ReadINI("Conexao", "Porta", "1433", arquivo))
        ' The default returned for the missing key is also left in the file as Porta=1433.
        Assert.Contains("Porta=1433", File.ReadAllText(Path.Combine(pasta, "Teste.ini")))
        ' This overwrites an existing key. Reading it back with an empty default shows that the
        ' new value came from the file.
        objArquivos.WriteINI("Sistema", "Aplicativo", "sysmo", arquivo)
        Assert.Equal("sysmo", objArquivos.ReadINI("Sistema", "Aplicativo", "", arquivo))

        ' Deleting a section removes its keys too, while the other sections remain.
        objArquivos.DeleteINISection("Outra", arquivo)
        Dim texto = File.ReadAllText(Path.Combine(pasta, "Teste.ini"))
        Assert.DoesNotContain("[Outra]", texto)
        Assert.DoesNotContain("Chave", texto)
        Assert.Contains("[Sistema]", texto)
    End Sub
End Class
