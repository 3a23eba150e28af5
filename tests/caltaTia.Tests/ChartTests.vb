Imports System.Reflection
Imports caltaTia
Imports Xunit

' WinForms under Mono: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs under xvfb-run (CI). DrawChart reports failures with a message box, so these tests only
' give it complete settings.
Public Class ChartTests

    ' 8 subgroups of 5 readings; subgroup 6 is shifted up.
    Private Shared ReadOnly Readings As Double()() = {
        New Double() {10.1, 9.8, 10.3, 9.9, 10.0}, New Double() {10.2, 10.4, 9.7, 10.0, 9.9},
        New Double() {9.6, 10.1, 10.2, 9.9, 10.3}, New Double() {10.0, 10.5, 9.8, 10.1, 9.7},
        New Double() {9.9, 10.2, 10.0, 9.6, 10.4}, New Double() {10.9, 11.2, 10.8, 11.0, 11.1},
        New Double() {10.1, 9.9, 10.0, 10.2, 9.8}, New Double() {9.7, 10.3, 10.1, 9.9, 10.0}}

    ''' <summary>
    ''' Builds a 610×300 chart with one circle figure "Pt" (white and black) and draws g with it. X
    ''' runs 0..9 in 9 intervals, so subgroups 1..8 land on interval marks; Y runs yFrom..yTo.
    ''' </summary>
    Private Shared Function NewChart(ByVal g As DataGroup, ByVal yFrom As Single, ByVal yTo As Single) As caltaTiaControl
        Dim c As New caltaTiaControl With {.Width = 610, .Height = 300}
        c.AddFigure(New Figure("Pt", Color.White.ToArgb, Color.Black.ToArgb, 1, Figure.FigureShape.ffsCircle))
        g.FigureName = "Pt"
        c.AddDataGroup(g)
        c.XAxisDisplayRange = New DisplayRange(0, 9, Nothing)
        c.NumberOfIntervalsInXAxis = 9
        c.YAxisDisplayRange = New DisplayRange(yFrom, yTo, Nothing)
        Return c
    End Function

    ''' <summary>
    ''' Adds one titled horizontal line at value y, 2 px wide and extended to both plot edges. Its
    ''' single point sits at X value 1.
    ''' </summary>
    Private Shared Sub AddLevel(ByVal c As caltaTiaControl, ByVal name As String, ByVal y As Single, ByVal color As Color, ByVal style As Line.LineStyle)
        Dim hls As New HorizontalLines With {.Name = name, .Title = name, .TitleVisible = True, .DrawExtendedToEdge = True,
            .DrawStyle = HorizontalLines.LineDrawStyle.HorizontalLine, .LineStyle = style, .BorderColor = color.ToArgb, .Width = 2}
        hls.AddHorizontalLine(New HorizontalLine With {.XAxisValue = 1, .YAxisValue = y})
        c.AddHorizontalLines(hls)
    End Sub

    ''' <summary>
    ''' Copies the background image of the control's first child, where DrawChart paints, so that
    ''' pixels can be read without touching the live image.
    ''' </summary>
    Private Shared Function Picture(ByVal c As caltaTiaControl) As Bitmap
        Return New Bitmap(c.Controls(0).BackgroundImage)
    End Function

    ' Pixel row of value v, from the drawn centres of the group's highest and lowest points.
    Private Shared Function RowOf(ByVal g As DataGroup, ByVal v As Double) As Double
        Dim pts = g.GetAllDataPoints().Cast(Of DataPoint)().OrderBy(Function(p) p.YAxisValue).ToList()
        Dim lo = pts.First(), hi = pts.Last()
        ' Pixels per value unit, taken from the two extreme points; rows grow downward, so the
        ' lowest value has the largest row. For example, lo 10.0 at row 200 and hi 11.0 at row 100
        ' give 100 px per unit, so v = 10.5 maps to 200 + 3 − 50 = 153. The group needs two
        ' distinct values, or the division is by zero.
        Dim perUnit = (lo.Location.Y - hi.Location.Y) / CDbl(hi.YAxisValue - lo.YAxisValue)
        ' Location + 3 is treated as the marker centre here, just as in the other pixel checks in
        ' this class.
        Return lo.Location.Y + 3 - (v - lo.YAxisValue) * perUnit
    End Function

    ''' <summary>
    ''' Searches a 5×7 box, from two rows above y to two below and from column x to x+6, for any
    ''' pixel that passes test. The whole box must lie inside the bitmap, or GetPixel throws.
    ''' </summary>
    Private Shared Function HasColourNear(ByVal bmp As Bitmap, ByVal x As Integer, ByVal y As Double, ByVal test As Func(Of Color, Boolean)) As Boolean
        For dy = -2 To 2
            For dx = 0 To 6
                If test(bmp.GetPixel(x + dx, CInt(y) + dy)) Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' CInt turns each subtraction into an Integer one, so a negative difference stays a plain
    ''' number instead of a Byte result. A line pixel of (230, 90, 90) counts as reddish; white,
    ''' grey or black do not.
    ''' </summary>
    Private Shared ReadOnly Reddish As Func(Of Color, Boolean) = Function(p) p.R > 150 AndAlso CInt(p.R) - p.G > 60 AndAlso CInt(p.R) - p.B > 60
    Private Shared ReadOnly Greenish As Func(Of Color, Boolean) = Function(p) CInt(p.G) - p.R > 40 AndAlso CInt(p.G) - p.B > 40
    Private Shared ReadOnly Bluish As Func(Of Color, Boolean) = Function(p) CInt(p.B) - p.R > 60 AndAlso CInt(p.B) - p.G > 60

    <Fact>
    Public Sub XbarAndRChartsFromSubgroupsShowLimitsSpecLinesAndSeparator()
        ' Both groups are built from the same eight subgroups: gx plots each subgroup's mean and
        ' gr its max minus min. Subgroup 6, for instance, gives mean 11.0 and range 11.2 − 10.8 =
        ' 0.4.
        Dim gx As New DataGroup With {.ChartSet = DataGroup.ChartSetOptionType.XbarR, .ChartType = DataGroup.ChartOptionType.Xbar, .GroupSize = 5}
        Dim gr As New DataGroup With {.ChartSet = DataGroup.ChartSetOptionType.XbarR, .ChartType = DataGroup.ChartOptionType.R, .GroupSize = 5}
        For i = 0 To Readings.Length - 1
            gx.AddDataPoint(New DataPoint With {.XAxisValue = i + 1, .YAxisValue = CSng(Readings(i).Average())})
            gr.AddDataPoint(New DataPoint With {.XAxisValue = i + 1, .YAxisValue = CSng(Readings(i).Max() - Readings(i).Min())})
        Next
        ' The means run from 10.0 to 11.0 and the ranges from 0.4 to 0.8, so every point fits
        ' inside 9..12 and 0..1.5.
        Dim cx = NewChart(gx, 9, 12), cr = NewChart(gr, 0, 1.5)
        ' The statistics must be calculated before the limits, because the limits take their
        ' means. gr's mean range is 4.9 / 8 = 0.6125.
        gx.CalculateStatistic(0, 7) : gr.CalculateStatistic(0, 7)
        ' CalMode 1, as used in DataGroupTests, takes sigma from the mean range given as the third
        ' argument. Here 0.6125 / 2.326 ≈ 0.263, which puts gx's UCL near 10.14 + 3 × 0.263 / √5 ≈
        ' 10.49 and gr's near 0.6125 + 3 × 0.263 × 0.8641 ≈ 1.30.
        gx.DataLimit.CalMode = 1 : gr.DataLimit.CalMode = 1
        gx.CalculateLimit(gx.DataStatistic.Mean, 0, gr.DataStatistic.Mean)
        gr.CalculateLimit(gr.DataStatistic.Mean, 0, gr.DataStatistic.Mean)
        For Each pair In {Tuple.Create(cx, gx), Tuple.Create(cr, gr)}
            AddLevel(pair.Item1, "UCL", pair.Item2.DataLimit.UCL, Color.Red, Line.LineStyle.Solid)
            AddLevel(pair.Item1, "CL", pair.Item2.DataLimit.CL, Color.Green, Line.LineStyle.Solid)
            ' A black, 2 px separate line at X value 6, where the shifted subgroup begins, is
            ' added to each chart.
            pair.Item1.AddSeparateLines(New SeparateLines With {.BorderColor = Color.Black.ToArgb, .Visible = True, .XAxisValue = 6, .Width = 2})
        Next
        AddLevel(cx, "LCL", gx.DataLimit.LCL, Color.Red, Line.LineStyle.Solid)
        AddLevel(cx, "US", 11.5, Color.Blue, Line.LineStyle.Dashed)
        AddLevel(cx, "LS", 9.2, Color.Blue, Line.LineStyle.Dashed)
        ' The point Locations read below are the ones this drawing gives them.
        cx.DrawChart() : cr.DrawChart()

        For Each pair In {Tuple.Create(cx, gx), Tuple.Create(cr, gr)}
            Dim bmp = Picture(pair.Item1), g = pair.Item2
            ' a column between subgroups 2 and 3, away from the point markers
            Dim x = (g.GetDataPoint(1).Location.X + g.GetDataPoint(2).Location.X) \ 2
            Assert.True(HasColourNear(bmp, x, RowOf(g, g.DataLimit.UCL), Reddish), "UCL")
            Assert.True(HasColourNear(bmp, x, RowOf(g, g.DataLimit.CL), Greenish), "CL")
            ' the separator before subgroup 6 runs down the plot between points 5 and 6
            Dim sx = (g.GetDataPoint(4).Location.X + g.GetDataPoint(5).Location.X) \ 2 + 3
            ' For each of 20 rows starting at the UCL row, checks whether any of the 7 columns
            ' around sx holds a pixel darker than brightness 0.3. At least 18 of the 20 rows must
            ' do so.
            Dim dark = Enumerable.Range(CInt(RowOf(g, g.DataLimit.UCL)), 20).Count(Function(y) Enumerable.Range(sx - 3, 7).Any(Function(xx) bmp.GetPixel(xx, y).GetBrightness() < 0.3))
            Assert.True(dark >= 18, "separator")
        Next
        ' The LCL and spec lines exist only on cx, so they are checked on cx alone, in the same
        ' column between subgroups 2 and 3.
        Dim bx = Picture(cx), px = (gx.GetDataPoint(1).Location.X + gx.GetDataPoint(2).Location.X) \ 2
        Assert.True(HasColourNear(bx, px, RowOf(gx, gx.DataLimit.LCL), Reddish), "LCL")
        Assert.True(HasColourNear(bx, px, RowOf(gx, 11.5), Bluish), "US")
        Assert.True(HasColourNear(bx, px, RowOf(gx, 9.2), Bluish), "LS")
        cx.Dispose() : cr.Dispose()
    End Sub

    <Fact>
    Public Sub ClickOnPointRaisesDataPointClickedAndElsewhereChartClicked()
        ' a click on a chart drawn before any group is added is a click on the chart
        Dim empty As New caltaTiaControl With {.Width = 610, .Height = 300, .XAxisDisplayRange = New DisplayRange(0, 9, Nothing), .YAxisDisplayRange = New DisplayRange(9, 12, Nothing)}
        ' Single selection mode is set so that a click on a point marks that point Selected.
        empty.SelectionMode = caltaTiaControl.SelectedModeOptionType.Single
        empty.DrawChart()
        Dim emptyClicks = 0
        AddHandler empty.ChartClicked, Sub(s, e) emptyClicks += 1
        ' The click goes to the child control that holds the picture, in its client coordinates.
        ClickAt(empty.Controls(0), 100, 100)
        Assert.Equal(1, emptyClicks)
        empty.Dispose()
        Dim g As New DataGroup
        ' One point per subgroup, using that subgroup's first reading.
        For i = 1 To 8 : g.AddDataPoint(New DataPoint With {.XAxisValue = i, .YAxisValue = CSng(Readings(i - 1)(0))}) : Next
        Dim c = NewChart(g, 9, 12)
        c.SelectionMode = caltaTiaControl.SelectedModeOptionType.Single
        c.DrawChart()
        Dim clicked As ArrayList = Nothing, chartClicks = 0
        ' The handler copies the reported list into a new ArrayList, so the assertions read the
        ' contents as they were at the click.
        AddHandler c.DataPointClicked, Sub(s, e, l) clicked = New ArrayList(l)
        AddHandler c.ChartClicked, Sub(s, e) chartClicks += 1
        Dim pic = c.Controls(0), target = g.GetDataPoint(5)
        ' Clicking the marker centre of point 6 must report that same DataPoint object first and
        ' mark it Selected.
        ClickAt(pic, target.Location.X + 3, target.Location.Y + 3)
        Assert.NotNull(clicked)
        Assert.Same(target, clicked(0))
        Assert.True(target.Selected)
        ' Clicking the corner (2, 2), away from every marker, must raise ChartClicked once and
        ' clear the earlier selection.
        ClickAt(pic, 2, 2)
        Assert.Equal(1, chartClicks)
        Assert.False(target.Selected)
        c.Dispose()
    End Sub

    ''' <summary>
    ''' Calls Control's protected OnMouseDown and then OnClick through reflection, the order in
    ''' which a real left click raises them. This needs neither a visible window nor a real mouse.
    ''' </summary>
    Private Shared Sub ClickAt(ByVal pic As Control, ByVal x As Integer, ByVal y As Integer)
        Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
        GetType(Control).GetMethod("OnMouseDown", flags).Invoke(pic, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
        GetType(Control).GetMethod("OnClick", flags).Invoke(pic, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub AxisRangeDialogSetsRangesAndRedraws()
        Dim g As New DataGroup
        For i = 1 To 8 : g.AddDataPoint(New DataPoint With {.XAxisValue = i, .YAxisValue = CSng(Readings(i - 1)(1))}) : Next
        Dim c = NewChart(g, 9, 12)
        c.ShowMenu = True
        c.DrawChart()
        ' The position of point 7 is kept so it can be compared after the redraw.
        Dim before = g.GetDataPoint(6).Location
        Dim reported As DisplayRange() = Nothing
        AddHandler c.FinishAxisSetting, Sub(s, e, x, y) reported = {x, y}
        ' The dialog is modal: a timer running in its message loop fills it in and closes it,
        ' as a user would.
        Dim t As New Timer With {.Interval = 200}
        ' Polls every 200 ms and returns until the dialog is open. It then stops the timer first,
        ' so the dialog is filled and closed only once.
        AddHandler t.Tick, Sub()
                               Dim f = Application.OpenForms.OfType(Of frmDisplayRange)().FirstOrDefault()
                               If f Is Nothing Then Return
                               t.Stop()
                               f.Controls("txtXAxisFrom").Text = "3" : f.Controls("txtXAxisTo").Text = "7"
                               f.Controls("txtYAxisFrom").Text = "9.5" : f.Controls("txtYAxisTo").Text = "10.5"
                               f.Close()
                           End Sub
        t.Start()
        ' Called directly, as a menu click would call it. Because the dialog is modal, control
        ' comes back here only after the timer has closed it.
        c.mnuDisplayRange_Click(c, EventArgs.Empty)
        t.Dispose()
        Assert.NotNull(reported)
        ' The texts typed into the dialog must come back as the Single values 3, 7, 9.5 and 10.5.
        Assert.Equal({3.0F, 7.0F, 9.5F, 10.5F}, {reported(0).DisplayFrom, reported(0).DisplayTo, reported(1).DisplayFrom, reported(1).DisplayTo})
        ' The reported X range must be the very object the control now holds, not an equal copy.
        Assert.Same(reported(0), c.XAxisDisplayRange)
        ' redrawn on the new range: point 7 now sits at the right end instead of 7/9 across
        Assert.True(g.GetDataPoint(6).Location.X > before.X)
        c.Dispose()
    End Sub

    <Fact>
    Public Sub RemovalsAfterAnEarlierRemoval()
        Dim c As New caltaTiaControl
        For Each n In {"A", "B", "C"} : c.AddDataGroup(New DataGroup With {.DataGroupName = n}) : Next
        ' Once "A" is gone, "C" must still be found by name, and index 1 must then remove "B", the
        ' only group left.
        Assert.True(c.RemoveDataGoup("A"))
        Assert.True(c.RemoveDataGoup("C"))
        Assert.True(c.RemoveDataGoup(1))
        Assert.Equal(0, c.GetDataGroupCount())
        For Each n In {"US", "UCL", "CL"} : c.AddHorizontalLines(New HorizontalLines With {.Name = n}) : Next
        Assert.True(c.RemoveHorizontalLines("US"))
        ' By these asserts, the horizontal lines keep their positions 1, 2, 3 after "US" is
        ' removed: 3 still removes "CL", and 2 still finds "UCL".
        Assert.True(c.RemoveHorizontalLines(3))
        Assert.Equal("UCL", c.GetHorizontalLines(2).Name)
        Assert.Equal(1, c.GetHorizontalLineCount())
        c.Dispose()
        ' A point added after a removal takes a new index, so each index still finds its own point.
        Dim g As New DataGroup
        For i = 1 To 3 : g.AddDataPoint(New DataPoint With {.YAxisValue = i}) : Next
        g.RemoveDataPoint(0)
        g.AddDataPoint(New DataPoint With {.YAxisValue = 4})
        ' Removing index 0 leaves indices 1 and 2 where they were, and the point added afterwards
        ' takes index 3.
        Assert.Equal({2.0F, 3.0F, 4.0F}, {g.GetDataPoint(1).YAxisValue, g.GetDataPoint(2).YAxisValue, g.GetDataPoint(3).YAxisValue})
    End Sub

    <Fact>
    Public Sub BoundaryLineAndPartsWithoutColourAreDrawnVisibly()
        Dim g As New DataGroup
        ' Each point takes its subgroup's third reading, and only point 3 is a data boundary.
        For i = 1 To 8 : g.AddDataPoint(New DataPoint With {.XAxisValue = i, .YAxisValue = CSng(Readings(i - 1)(2)), .DataBoundary = (i = 3)}) : Next
        Dim c = NewChart(g, 9, 12)
        ' No BorderColor is set, so the colour the separator ends up with comes from the control
        ' itself.
        c.AddSeparateLines(New SeparateLines With {.Visible = True, .XAxisValue = 6, .Width = 2})
        ' A figure with only a name and no colours.
        c.AddFigure(New Figure With {.Name = "Plain"})
        g.FigureName = "Plain"
        c.DrawChart()
        Dim bmp = Picture(c)
        ' bx is one pixel right of point 3's Location. sx is midway between points 5 and 6, plus
        ' 3.
        Dim bx = g.GetDataPoint(2).Location.X + 1, sx = (g.GetDataPoint(4).Location.X + g.GetDataPoint(5).Location.X) \ 2 + 3
        ' Forty rows starting at value 11.8, above the highest point (10.8), so RowOf extrapolates
        ' past the drawn extremes.
        Dim rows = Enumerable.Range(CInt(RowOf(g, 11.8)), 40)
        ' DataBoundaryLine: dotted blue, straight down the plot at the boundary point
        Assert.True(rows.Count(Function(y) Enumerable.Range(bx - 1, 3).Any(Function(x) Bluish(bmp.GetPixel(x, y)))) >= 10, "boundary")
        ' the separate line has no colour set: drawn black
        Assert.True(rows.Count(Function(y) Enumerable.Range(sx - 3, 7).Any(Function(x) bmp.GetPixel(x, y).GetBrightness() < 0.3)) >= 36, "separator")
        ' a figure without colours is filled white over the line through its centre
        Dim p = g.GetDataPoint(6).Location
        ' The centre of point 7's marker must be near white, with brightness above 0.9.
        Assert.True(bmp.GetPixel(p.X + 3, p.Y + 3).GetBrightness() > 0.9, "figure")
        c.Dispose()
    End Sub

    <Fact>
    Public Sub PointsBeforeHiddenPointsKeepTheirMarkersAndARefreshKeepsTheAxes()
        Dim g As New DataGroup
        ' Points 2 and 5 are hidden. RowOf's extremes, points 3 (9.6) and 6 (10.9), stay visible.
        For i = 1 To 8 : g.AddDataPoint(New DataPoint With {.XAxisValue = i, .YAxisValue = CSng(Readings(i - 1)(0)), .Visible = (i <> 2 AndAlso i <> 5)}) : Next
        Dim c = NewChart(g, 9, 12)
        AddLevel(c, "UCL", 10.5, Color.Red, Line.LineStyle.Solid)
        c.XVerticleLabelHeight = 40
        c.DrawChart()
        ' The array elements are evaluated in order, so the first picture is taken before the
        ' inline lambda calls RefreshChart and takes the second.
        For Each bmp In {Picture(c), Function()
                                        c.RefreshChart()
                                        Return Picture(c)
                                    End Function()}
            ' the white markers of points 1 and 4, each followed by a hidden point
            For Each i In {0, 3}
                Dim p = g.GetDataPoint(i).Location
                Assert.True(bmp.GetPixel(p.X + 3, p.Y + 3).GetBrightness() > 0.9, "marker " & (i + 1))
            Next
            ' the level stays where the points put it
            Dim x = (g.GetDataPoint(6).Location.X + g.GetDataPoint(7).Location.X) \ 2
            Assert.True(HasColourNear(bmp, x, RowOf(g, 10.5), Reddish), "UCL")
        Next
        c.Dispose()
    End Sub
End Class
