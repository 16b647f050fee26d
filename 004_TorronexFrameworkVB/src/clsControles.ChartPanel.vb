Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.DataVisualization.Charting

Partial Public Class clsControles
    Partial Public Class clsChart

        ''' <summary>
        ''' Returns how many series it added, one per result column other than "Nome", which
        ''' supplies the X value of every series. For example, columns Nome, Qtde and Vendas give
        ''' two series and return 2. An empty result or an exception leaves only the titles.
        ''' </summary>
        Public Function MontarGrafico(Conexao As clsConexao, SQL As String, Grafico As Chart, Titulo As String, Optional SubTitulo As String = "", Optional Tipo As String = "Coluna", Optional Legendas As Boolean = True) As Integer
            Dim i As Integer = 0
            Dim fFontp As New System.Drawing.Font("Verdana", 7, FontStyle.Regular)
            Dim fFonts As New System.Drawing.Font("Verdana", 7, FontStyle.Bold)
            Dim fFontTitle As New System.Drawing.Font("Verdana", 11, FontStyle.Bold)
            Dim fFontMsgError As New System.Drawing.Font("Verdana", 9, FontStyle.Bold)

            ' Clearing here and again inside the With block means an empty result or a failed
            ' query never leaves series from an earlier call on the chart.
            Grafico.Series.Clear()
            Grafico.Titles.Clear()

            '' Adicionando titulo
            Dim t As New Title
            t.Text = Titulo
            t.Font = fFontTitle
            Grafico.Titles.Add(t)

            If SubTitulo <> "" Then
                'Adicionando subtitulo
                Dim s As New Title
                s.Text = SubTitulo
                s.Font = fFontp
                s.ForeColor = Drawing.Color.DimGray
                Grafico.Titles.Add(s)
            End If

            Try
                ' The SQL result is disposed when the Using block ends. The chart is still
                ' data-bound to it as its DataSource.
                Using Dados As DataTable = Conexao.AbrirSQL(SQL, True, False)
                    If Dados.Rows.Count > 0 Then
                        With Grafico
                            .DataSource = Dados
                            ' An interval of 1 labels every category on the X axis instead of
                            ' letting the chart skip some.
                            .ChartAreas(0).AxisX.Interval = 1
                            .ChartAreas(0).AxisX.MajorGrid.Enabled = False
                            .ChartAreas(0).AxisX.LabelStyle.Font = fFontp
                            .ChartAreas(0).AxisY.LabelStyle.Font = fFontp
                            .Series.Clear()

                            ' The counter i advances only for added series. Because the series
                            ' were just cleared, Series(i) is always the series added in this
                            ' pass.
                            For Each Column As DataColumn In Dados.Columns
                                If Column.ColumnName <> "Nome" Then
                                    .Series.Add("Series" & i)
                                    .Series(i).XValueMember = "Nome"
                                    .Series(i).YValueMembers = Column.ColumnName
                                    .Series(i).IsVisibleInLegend = True
                                    .Series(i).IsValueShownAsLabel = True

                                    ' The axis format is overwritten for each series, so the last
                                    ' series decides it. With Qtde followed by Vendas, the axis
                                    ' ends up with "{#,##0.00}".
                                    If Column.ColumnName = "Qtde" Then
                                        .Series(i).LabelFormat = "{0}"
                                        .ChartAreas(0).AxisY.LabelStyle.Format = "{0}"
                                    Else
                                        .Series(i).LabelFormat = "{#,##0.00}"
                                        .ChartAreas(0).AxisY.LabelStyle.Format = "{#,##0.00}"
                                    End If

                                    .Series(i).Font = fFontp
                                    .Series(i).MarkerStyle = DataVisualization.Charting.MarkerStyle.Circle

                                    ' InStr returns a position, and any nonzero position counts as
                                    ' True. The tests therefore match substrings, and the first
                                    ' keyword found wins. A Tipo containing both "Coluna" and
                                    ' "Linha" becomes Column.
                                    If InStr(Tipo, "Coluna") Then
                                        .Series(i).ChartType = DataVisualization.Charting.SeriesChartType.Column
                                        .Series(i).LegendText = Column.ColumnName
                                    ElseIf InStr(Tipo, "Barra") Then
                                        .Series(i).ChartType = DataVisualization.Charting.SeriesChartType.Bar
                                        .Series(i).LegendText = Column.ColumnName
                                    ElseIf InStr(Tipo, "Linha") Then
                                        .Series(i).ChartType = DataVisualization.Charting.SeriesChartType.Line
                                        .Series(i).LegendText = Column.ColumnName
                                    ElseIf InStr(Tipo, "Pizza") Then
                                        ' Pie, Funnel and Pyramid leave LegendText unset, unlike
                                        ' the other types.
                                        .Series(i).ChartType = DataVisualization.Charting.SeriesChartType.Pie
                                    ElseIf InStr(Tipo, "Funil") Then
                                        .Series(i).ChartType = DataVisualization.Charting.SeriesChartType.Funnel
                                    ElseIf InStr(Tipo, "Piramide") Then
                                        .Series(i).ChartType = DataVisualization.Charting.SeriesChartType.Pyramid
                                    ElseIf InStr(Tipo, "Area") Then
                                        .Series(i).ChartType = DataVisualization.Charting.SeriesChartType.Area
                                        .Series(i).LegendText = Column.ColumnName
                                    ElseIf InStr(Tipo, "Radar") Then
                                        .Series(i).ChartType = DataVisualization.Charting.SeriesChartType.Radar
                                        .Series(i).LegendText = Column.ColumnName
                                    End If

                                    ' Or here combines the integer positions bitwise, so the
                                    ' result is nonzero when any keyword appears in the column
                                    ' name. Payables, inflows and purchases get red, and the next
                                    ' group gets green.
                                    If InStr(Column.ColumnName, "Pagar") Or InStr(Column.ColumnName, "Entradas") Or InStr(Column.ColumnName, "Compras") Then
                                        .Series(i).Color = Drawing.Color.IndianRed
                                    ElseIf InStr(Column.ColumnName, "Receber") Or InStr(Column.ColumnName, "Saidas") Or InStr(Column.ColumnName, "Vendas") Then
                                        .Series(i).Color = Drawing.Color.MediumSeaGreen
                                    Else
                                        ' A column that matches no keyword gets a fixed colour
                                        ' only as the first or second series. Later ones keep the
                                        ' chart's default palette colour.
                                        If i = 0 Then
                                            .Series(i).Color = Drawing.Color.SteelBlue
                                        ElseIf i = 1 Then
                                            .Series(i).Color = Drawing.Color.Goldenrod
                                        End If
                                    End If

                                    i += 1
                                End If
                            Next

                            ' When Legendas is False, any legends already on the chart are left as
                            ' they are.
                            If Legendas = True Then
                                .Legends.Clear()
                                .Legends.Add("Legenda")
                                .Legends("Legenda").Font = fFonts
                            End If
                        End With
                    Else
                        'Adicionando subtitulo
                        Dim s As New Title
                        ' With no rows, the notice is added as an extra title below the title and
                        ' subtitle, and no series are created.
                        s.Text = "Nenhum registro encontrado."
                        s.Font = fFontMsgError
                        s.ForeColor = Drawing.Color.DimGray
                        Grafico.Titles.Add(s)
                    End If
                End Using
            Catch ex As Exception
                ' The exception is handed to objFuncoes.GravarLogEx, and the method still returns
                ' the series added so far.
                objFuncoes.GravarLogEx("logControles", "MontarGrafico", ex, True)
            End Try

            Return i
        End Function

        ''' <summary>
        ''' Colours are applied by position, so the first colour goes to Series(0) and so on. Extra
        ''' colours are ignored, and series beyond the list keep their colour.
        ''' ColorTranslator.FromHtml accepts "#RRGGBB" strings and named colours.
        ''' </summary>
        Public Sub CorSeries(Grafico As Chart, ParamArray Cores() As String)
            Dim i As Integer
            If Grafico.Series.Count > 0 Then
                For Each strCor As String In Cores
                    ' This guard stops indexing past the last series when more colours are passed
                    ' than there are series.
                    If i >= Grafico.Series.Count Then Exit For
                    Grafico.Series(i).Color = Drawing.ColorTranslator.FromHtml(strCor)
                    i += 1
                Next
            End If
        End Sub

    End Class

    Public Class clsPanel

        Public Sub ExibirMensagem(PanelMsg As Panel, Mensagem As String, Optional Tipo As String = "Success")
            Dim lblMsg As New Label

            ' Previous children are disposed before the collection is cleared, because Clear alone
            ' only detaches them. ToList takes a copy, so disposing a control does not disturb the
            ' enumeration.
            For Each Anterior As Control In PanelMsg.Controls.OfType(Of Control).ToList() : Anterior.Dispose() : Next
            PanelMsg.Controls.Clear()

            lblMsg.Text = Mensagem
            lblMsg.Font = New Font("Tahoma", 8, FontStyle.Bold)

            ' Any Tipo other than "Error" or "Success" leaves the panel's BackColor unchanged and
            ' the label in its default ForeColor.
            If Tipo = "Error" Then
                lblMsg.ForeColor = Color.DarkRed
                PanelMsg.BackColor = Color.MistyRose
            ElseIf Tipo = "Success" Then
                lblMsg.ForeColor = Color.DarkGreen

                PanelMsg.BackColor = Color.MintCream
            End If

            lblMsg.Width = PanelMsg.Width
            lblMsg.Height = PanelMsg.Height
            ' Dock Fill keeps the label covering the panel after a resize. AutoSize False stops it
            ' from shrinking to fit the text, so MiddleCenter centres the message in the whole
            ' panel.
            lblMsg.Dock = DockStyle.Fill
            lblMsg.TextAlign = ContentAlignment.MiddleCenter
            lblMsg.AutoSize = False

            PanelMsg.Controls.Add(lblMsg)
            ' The panel is made visible on every call, so a hidden message panel appears when a
            ' message is shown.
            PanelMsg.Visible = True
        End Sub

    End Class

End Class
