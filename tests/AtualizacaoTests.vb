Imports System.Diagnostics
Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The update check against the stand-in update site (stubs/atualizacao) and the About dialog.
''' </summary>
Public Class AtualizacaoTests
    ''' <summary>
    ''' The site takes a free port because porta starts at 0. The ini is written while
    ''' UrlAtualizacao points at that port, and the shared URL is then set back to the closed port.
    ''' EscreverIni reads UrlAtualizacao when it writes, so this file keeps the site's address but
    ''' later EscreverIni calls do not.
    ''' </summary>
    Private Shared Function IniciarSite(versao As String) As Process
        Dim porta As Integer
        Dim site = Ambiente.IniciarServidor("""{1}/stubs/atualizacao/servidor.py"" --porta {0} --versao " & versao, porta)
        Ambiente.UrlAtualizacao = $"http://127.0.0.1:{porta}/setup/"
        Ambiente.EscreverIni("torronex", "renberel_torronex", "3306", "1")
        Ambiente.UrlAtualizacao = "http://127.0.0.1:1/setup/"
        Return site
    End Function

    <Fact>
    Public Sub SameVersionSaysUpToDateOnlyFromTheMenu()
        Dim site = IniciarSite("1.00.000")
        Try
            Using caixa As New CaixaDeMensagem(), form = ListaErpTests.AbrirAplicativo()
                Application.DoEvents()
                ' One DoEvents pass lets start-up run: with the same version no box appears then,
                ' and the up-to-date message comes from the menu item alone.
                Assert.Empty(caixa.Textos)
                ListaErpTests.Clicar(form.MenuSobre, "Buscar Atualização")
                Assert.Equal({"O Aplicativo já encontra-se atualizado."}, caixa.Textos)
                Assert.True(form.Visible)
            End Using
        Finally
            ' Killed in Finally so that a failing assertion does not leave the python server
            ' running.
            site.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub NewerVersionDownloadsRunsTheInstallerAndCloses()
        Dim instalado = Path.Combine(Ambiente.PastaPrograma, "installrenberel.exe")
        Dim registro = Path.Combine(Ambiente.PastaPrograma, "installrenberel.log")
        ' Files left by an earlier run are removed first, so both file checks below prove that
        ' this run downloaded and ran the installer.
        File.Delete(instalado)
        File.Delete(registro)
        Dim site = IniciarSite("1.01.000")
        Try
            ' Yes accepts the new-version question.
            Using caixa As New CaixaDeMensagem(DialogResult.Yes), form = ListaErpTests.AbrirAplicativo()
                ' Up to 100 rounds of 100 ms, about ten seconds, pumping messages so that the
                ' program and the box-answering timer both run, until the installer's log appears.
                For i = 1 To 100
                    Application.DoEvents()
                    If File.Exists(registro) Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                Assert.StartsWith("Foi detectada uma nova versão (1.01.000)", caixa.Textos(0))
                Assert.True(File.Exists(instalado))
                ' The installer appends its arguments to the log, so the line ends with the
                ' /SILENT that the program passed.
                Assert.EndsWith("/SILENT", File.ReadAllText(registro).Trim())
                Assert.False(form.Visible)
            End Using
        Finally
            site.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub SobreShowsProductNameAndVersion()
        Ambiente.EscreverIni("torronex", "renberel_torronex", "3306", "1")
        Using caixa As New CaixaDeMensagem(), form = ListaErpTests.AbrirAplicativo()
            Dim versao As String = Nothing
            ' The About form is modal: the label is read and the form closed inside the action, so
            ' that the menu click can return.
            caixa.QuandoAbrir("FormSobre", Sub(f)
                                               versao = CType(f, WebPrint.FormSobre).LbVersao.Text
                                               f.Close()
                                           End Sub)
            ListaErpTests.Clicar(form.MenuSobre, "Sobre o Aplicativo")
            Assert.EndsWith("1.0.0.0", versao)
        End Using
    End Sub
End Class
