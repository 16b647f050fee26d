' Prints a receipt-style slip from the list of Impressao items, with a preview and a print button.
' When the form is shown it sizes the page from the item count, attaches the page handler, binds
' the preview control, and prints at once if a printer name is set. The page handler draws the
' items top to bottom in a fixed font and records the final height. Callers must fill the public
' fields before showing the form, because they are read when the page is drawn.
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports Torronex.Models.Delivery

Public Class FormImpressao
    Public TamanhoTotal As Integer
    Public Property NomeImpressora As String

    Dim PrintDocument1 As New PrintDocument
    Public Colunas As Integer
    Public LinhasFeed As Integer
    Public NumVias As Integer
    Public FontSize As Integer = 8
    Public FontName As String = "Bitstream Vera Sans Mono"
    Public objImpressao As New List(Of Impressao)

    Private Sub FormImpressao_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' PaperSize is in hundredths of an inch, so the slip is 3 inches wide and, below the top
        ' offset of 10, 15 per item and 10 per feed line tall. For example, 40 items and 2 feed
        ' lines give 630. Blank items are measured as 15.
        PrintDocument1.DefaultPageSettings.PaperSize = New PaperSize("", 300, 10 + objImpressao.Count * 15 + LinhasFeed * 10)
        PrintDocument1.DefaultPageSettings.Margins = New Margins(10, 10, 10, 10)
        ' The handler reads Colunas, LinhasFeed, the font fields and objImpressao each time a page
        ' is rendered, for both the preview and real printing.
        AddHandler PrintDocument1.PrintPage, AddressOf Printdoc_PrintPage
        print1.Document = PrintDocument1
        print1.Zoom = 1.25
        ' With a printer name already given, the slip prints without user action, and the form
        ' closes once printing succeeds.
        If NomeImpressora <> "" Then
            BtnImprimir.PerformClick()
        End If
    End Sub

    Private Sub BtnImprimir_Click(sender As Object, e As EventArgs) Handles BtnImprimir.Click
        Try
            PrintDocument1.PrinterSettings.PrinterName = Me.NomeImpressora
            PrintDocument1.Print()
            Application.DoEvents()
            ' Only a value of exactly 2 gives a second copy; any other value prints one.
            If NumVias = 2 Then
                PrintDocument1.Print()               'Imprime segunda via
                Application.DoEvents()
            End If
            Me.Close()
        Catch ex As Exception
            ' On failure the error is logged and the form stays open.
            AppGlobals.objFuncoes.GravarLogEx(Me.Name, "Imprimir", ex, False)
        End Try
    End Sub

    Private Sub Printdoc_PrintPage(sender As Object, e As Printing.PrintPageEventArgs)
        Try
            Dim yPos As Integer = 10
            Dim myStringFormat As New StringFormat
            myStringFormat.Alignment = StringAlignment.Near
            Dim IncLinha As Integer
            Dim SmallDefaultFont As New Font(Me.FontName, Me.FontSize, FontStyle.Regular)

            For Each item In objImpressao

                IncLinha = 0
                ' The font is rebuilt for each item, bold when Parametros contains "FB". The font
                ' created above gives the first Dispose an object and also serves the feed lines
                ' after the loop.
                SmallDefaultFont.Dispose()
                If InStr(item.Parametros, "FB") <> 0 Then 'Fonte Bold
                    SmallDefaultFont = New Font(Me.FontName, Me.FontSize, FontStyle.Bold)
                Else
                    SmallDefaultFont = New Font(Me.FontName, Me.FontSize, FontStyle.Regular)
                End If

                If item.Tipo = "TXT" Then
                    If item.Texto2 <> "" Then
                        e.Graphics.DrawString(AppGlobals.objFuncoes.MontaLinha2(Colunas, item.Texto1, item.Texto2), SmallDefaultFont, Brushes.Black, 0, yPos, myStringFormat)
                        yPos += 15
                    Else
                        If InStr(item.Parametros, "TC") <> 0 Then
                            e.Graphics.DrawString(AppGlobals.objFuncoes.MontaLinha(Colunas, item.Texto1, 1), SmallDefaultFont, Brushes.Black, 0, yPos, myStringFormat)
                        Else
                            e.Graphics.DrawString(item.Texto1, SmallDefaultFont, Brushes.Black, 0, yPos, myStringFormat)

                        End If
                        yPos += 15
                    End If
                ElseIf item.Tipo = "LIN" Then
                    ' A separator is Colunas dashes, so 40 columns give 40 dashes.
                    e.Graphics.DrawString(AppGlobals.objFuncoes.RepeatStr("-", Colunas), SmallDefaultFont, Brushes.Black, 0, yPos, myStringFormat)
                    yPos += 15
                ElseIf item.Tipo = "ESP" Then
                    ' A spacer advances 10 rather than 15, so each one leaves 5 units unused
                    ' against the page height.
                    e.Graphics.DrawString(vbCr, SmallDefaultFont, Brushes.Black, 0, yPos, myStringFormat)
                    yPos += 10
                End If

                If IncLinha > 0 Then
                    yPos = yPos + (IncLinha * 10)
                End If

            Next

            ' Each feed line adds 10, matching the page-height formula.
            If Me.LinhasFeed > 0 Then
                For i As Integer = 1 To LinhasFeed
                    e.Graphics.DrawString(vbCr, SmallDefaultFont, Brushes.Black, 0, yPos, myStringFormat)
                    yPos += 10
                Next
            End If

            SmallDefaultFont.Dispose()
            ' Forty text items and 2 feed lines end at 10 + 600 + 20 = 630, the paper height.
            Me.TamanhoTotal = yPos
            e.HasMorePages = False
        Catch ex As Exception
            AppGlobals.objFuncoes.GravarLogEx(Me.Name, "Printdoc_PrintPage", ex, False)
            Me.Close()
        End Try
    End Sub


End Class
