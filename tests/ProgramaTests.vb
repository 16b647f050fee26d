Imports System.IO
Imports System.Windows.Forms
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ProgramaTests
    <Fact>
    Public Sub StartsWithSettingsFromIniAndVersionInTitle()
        ' Store 2 written to the ini must reach objParametros.Loja and, through it, the price
        ' listed for 1001.
        Ambiente.EscreverIni("torronex", "renberel_torronex", "3306", "2")
        RenbeRel.objParametros.InicializarParametros()
        Assert.Equal("torronex", RenbeRel.objParametros.Aplicativo)
        Assert.Equal("2", RenbeRel.objParametros.Loja)
        Using form As New RenbeRel.FormAplicativo()
            form.Show()
            Application.DoEvents()
            ' The title contains the version of the assembly holding FormAplicativo.
            Assert.Contains(GetType(RenbeRel.FormAplicativo).Assembly.GetName().Version.ToString(), form.Text)
            ' Store 2 of the sample ERP: the arroz costs 26,50 there.
            Dim arroz = form.Lista.Items.Cast(Of ListViewItem)().Single(Function(i) i.SubItems(1).Text = "1001")
            Assert.Equal("26,50", arroz.SubItems(5).Text)
        End Using
    End Sub
End Class
