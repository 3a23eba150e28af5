Imports System.Reflection
Imports Infragistics.Win.Misc
Imports lorviDor
Imports Xunit

' WinForms under Mono: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs under xvfb-run (CI). Positions are checked against the picture the control draws, using
' the geometry the control reports (bar Left/Top/Height) or ratios between drawn features.
Public Class ChartTests

    ' counts of 12 bins of width 0.25 from 8.5 to 11.5 (mean 10, sigma 0.5)
    Private Shared ReadOnly Counts As Integer() = {0, 2, 5, 11, 18, 24, 24, 18, 11, 5, 2, 0}

    Private Shared Function Histogram() As lorviDorControl
        Dim h As New lorviDorControl With {.Width = 600, .Height = 400}
        For k = 0 To 11
            h.Add(New Bar With {.Name = CStr(8.625 + 0.25 * k), .Value = Counts(k), .FillColor = RGB(120, 160, 230)})
        Next
        h.Histogram = True : h.ChartWidth = 590 : h.ChartHeight = 390 : h.BarWidth = 30 : h.DisplayLegend = False
        h.HistogramMean = 10 : h.HistogramVariance = 0.5 : h.HistogramMin = 8.5 : h.HistogramMax = 11.5
        h.HistogramUS = "11.2" : h.HistogramLS = "8.8" : h.HistogramUSVisible = True : h.HistogramLSVisible = True
        Return h
    End Function

    Private Shared Function Dark(ByVal p As Color) As Boolean
        Return p.R < 90 AndAlso p.G < 90 AndAlso p.B < 90
    End Function

    Private Shared Function Reddish(ByVal p As Color) As Boolean
        Return p.R > 150 AndAlso CInt(p.R) - p.G > 60 AndAlso CInt(p.R) - p.B > 60
    End Function

    <Fact>
    Public Sub HistogramWithNormalCurveAndSpecLines()
        Dim h = Histogram()
        Dim img As Bitmap = Nothing
        h.DrawChart(img)
        Dim bars = h.GetBars().Cast(Of Bar)().ToList()
        Dim left = bars(0).Left, bottom = bars(5).Top + bars(5).Height + 1
        ' bars stand on one baseline with heights in proportion to their counts
        Dim perCount = (bars(5).Height + 1) / 24.0
        Assert.InRange((bars(3).Height + 1) / perCount, 10.5, 11.5)
        ' spec lines map 8.5..11.5 onto the 360 pixels of bars: US 11.2 at 324, LS 8.8 at 36
        For Each x In {left + 324, left + 36}
            Assert.True(Enumerable.Range(bottom - 100, 90).Count(Function(y) Reddish(img.GetPixel(x, y)) OrElse Reddish(img.GetPixel(x + 1, y))) > 20, "spec line at " & x)
        Next
        Assert.False(Enumerable.Range(bottom - 100, 90).Any(Function(y) Reddish(img.GetPixel(left + 300, y))))
        ' normal curve at 10.5 (z = 1): density 0.24197 times the 120 readings, 240 px right
        Dim expected = bottom - 0.24197 * 120 * perCount
        Assert.True(Enumerable.Range(CInt(expected) - 3, 7).Any(Function(y) Dark(img.GetPixel(left + 240, y))), "curve")
        h.Dispose()
    End Sub

    <Fact>
    Public Sub ClickOnBarRaisesBarClickedAndSelectsOnlyThatBar()
        Dim h = Histogram()
        h.DrawChart()
        Dim got As New List(Of Bar)
        AddHandler h.BarClicked, Sub(s, e, b) got.Add(b)
        Dim labels = h.Controls(0).Controls
        Dim onClick = GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance)
        onClick.Invoke(labels("Bar5"), {EventArgs.Empty})
        onClick.Invoke(labels("Bar7"), {EventArgs.Empty})
        Assert.Equal({"9.8750", "10.3750"}, got.Select(Function(b) b.Name).ToArray())
        Assert.Equal({7}, h.GetBars().Cast(Of Bar)().Where(Function(b) b.Selected).Select(Function(b) b.Index).ToArray())
        Assert.Equal(Infragistics.Win.UIElementBorderStyle.Inset, CType(labels("Bar7"), UltraLabel).BorderStyleOuter)
        Assert.Equal(Infragistics.Win.UIElementBorderStyle.None, CType(labels("Bar5"), UltraLabel).BorderStyleOuter)
        ' Drawn again with every bar filtered out: no label of the last draw is left to click.
        h.Histogram = False : h.YFrom = 100 : h.YTo = 200
        h.DrawChart()
        Assert.Empty(labels)
        h.Dispose()
        ' A chart of zero counts is still drawn, on an axis up to YTo.
        Dim z As New lorviDorControl With {.Width = 600, .Height = 400, .YTo = 10}
        For k = 1 To 3 : z.Add(New Bar With {.Name = "D" & k, .Value = 0}) : Next
        z.DrawChart()
        Assert.Equal(3, z.Controls(0).Controls.Count)
        z.Dispose()
    End Sub

    ' Right ends of the bars, bottom to top: rows are grouped by their rightmost bluish column.
    Private Shared Function BarEnds(ByVal img As Bitmap) As List(Of Integer)
        Dim ends As New List(Of Integer), rowsInGroup = 0, last = 0
        For y = img.Height - 1 To 0 Step -1
            Dim yy = y
            Dim e = Enumerable.Range(0, img.Width).LastOrDefault(Function(x) CInt(img.GetPixel(x, yy).B) - img.GetPixel(x, yy).R > 80)
            If e = 0 OrElse Math.Abs(e - last) > 3 Then rowsInGroup = 0
            rowsInGroup += 1
            If e > 0 AndAlso rowsInGroup = 10 Then ends.Add(e)
            last = e
        Next
        Return ends
    End Function

    <Fact>
    Public Sub HorizontalBarChartLengthsFollowValues()
        Dim c As New lorviDorControl With {.Width = 600, .Height = 320}
        For Each v In {12, 30, 7, 21} : c.Add(New Bar With {.Name = "L" & v, .Value = v}) : Next
        c.ChartWidth = 590 : c.ChartHeight = 310 : c.AddCurve = False
        c.XAxisDisplayRange = New DisplayRangeBarChart(0, 35) : c.YAxisDisplayRange = New DisplayRangeBarChart(0, 4)
        c.NumberOfIntervalsInYAxis = 4
        c.DrawBarChart()
        Dim ends = BarEnds(New Bitmap(CType(c.Controls(0), PictureBox).Image))
        Assert.Equal(4, ends.Count)
        ' equal pixels per unit between each pair of bars: (30-12), (30-7), (21-7)
        Dim perUnit = (ends(1) - ends(0)) / 18.0
        Assert.InRange((ends(1) - ends(2)) / 23.0, perUnit * 0.95, perUnit * 1.05)
        Assert.InRange((ends(3) - ends(2)) / 14.0, perUnit * 0.95, perUnit * 1.05)
        c.Dispose()
    End Sub

    <Fact>
    Public Sub BoxPlotsDrawWhiskersAndMedianAtTheirValues()
        Dim c As New lorviDorControl With {.Width = 400, .Height = 360}
        c.Add(New Bar With {.Name = "not a box"})
        c.Add(New Box With {.Name = "Lot1", .MinValue = 8.6, .Q1Value = 9.6, .MedValue = 10, .Q3Value = 10.3, .MaxValue = 11.4})
        c.Add(New Box With {.Name = "Lot2", .MinValue = 9, .Q1Value = 9.5, .MedValue = 9.8, .Q3Value = 10.4, .MaxValue = 11})
        Assert.Equal({0, 1}, CType(c.GetType().GetField("colActualBoxes", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(c), ArrayList).Cast(Of Box)().Select(Function(b) b.Index).ToArray())
        c.ChartWidth = 390 : c.ChartHeight = 350 : c.BoxLengthRatio = 0.3 : c.LineLengthRatio = 0.15
        c.XAxisDisplayRange = New DisplayRangeBarChart(0, 3) : c.YAxisDisplayRange = New DisplayRangeBarChart(8, 12)
        c.NumberOfIntervalsInXAxis = 3 : c.NumberOfIntervalsInYAxis = 8 : c.ShowXGridLine = False : c.ShowYGridLine = False
        c.DrawBaxPlotChart()
        Dim img As New Bitmap(CType(c.Controls(0), PictureBox).Image)
        Dim darkRun = Function(x As Integer) Enumerable.Range(0, img.Height).Count(Function(y) Dark(img.GetPixel(x, y)))
        ' whiskers: the long dark columns inside the frame, left to right
        Dim cols = Enumerable.Range(40, img.Width - 55).Where(Function(x) darkRun(x) > 50).ToList()
        Dim whiskers = cols.Where(Function(x, i) i = 0 OrElse x - cols(i - 1) > 1).ToList()
        Assert.Equal(2, whiskers.Count)
        For Each b In {Tuple.Create(0, 8.6, 10.0, 11.4), Tuple.Create(1, 9.0, 9.8, 11.0)}
            Dim x = whiskers(b.Item1) + 4
            Dim rows = Enumerable.Range(0, img.Height).Where(Function(y) Dark(img.GetPixel(x, y))).ToList()
            ' dark rows beside the whisker: frame top, max cap, (median line), min cap, frame bottom
            Dim groups = rows.Where(Function(y, i) i = 0 OrElse y - rows(i - 1) > 2).ToList()
            Dim top = groups(1), bottom = groups(groups.Count - 2)
            ' the box is blue from Q3 down to the median and red below it
            Dim median = Enumerable.Range(top, bottom - top).First(Function(y) CInt(img.GetPixel(x, y).R) - img.GetPixel(x, y).B > 20)
            Dim ratio = (bottom - median) / CDbl(bottom - top)
            Assert.InRange(ratio, (b.Item3 - b.Item2) / (b.Item4 - b.Item2) - 0.03, (b.Item3 - b.Item2) / (b.Item4 - b.Item2) + 0.03)
        Next
        c.Dispose()
    End Sub
End Class
