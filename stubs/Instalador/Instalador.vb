' Stand-in for RenbeRel's installer: installs nothing, only records that it ran and with which
' arguments in installrenberel.log beside itself.
Imports System.IO

Module Instalador
    Sub Main(args As String())
        Dim pasta = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
        File.AppendAllText(Path.Combine(pasta, "installrenberel.log"), DateTime.Now.ToString("s") & " " & String.Join(" ", args) & Environment.NewLine)
    End Sub
End Module
