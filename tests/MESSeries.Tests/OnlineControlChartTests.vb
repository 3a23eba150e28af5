Imports caltaTia
Imports Xunit

''' <summary>005's online control chart as MESSeries' screen fills it from a measurement file, against the web service.</summary>
<Collection("MESws")>
Public Class OnlineControlChartTests
    Inherits ClientTest

    ' Trend, X-bar and R limits {US, LS, UCL, CL, LCL} of the items below.
    Private Shared ReadOnly Trend As Object() = {10.5D, 9.5D, 10.3D, 10D, 9.7D}
    Private Shared ReadOnly Xbar As Object() = {Nothing, Nothing, 10.17D, 10D, 9.83D}
    Private Shared ReadOnly R As Object() = {Nothing, Nothing, 0.5D, 0.2D, 0D}

    Public Sub New(service As Service)
        MyBase.New(service)
    End Sub

    Private Function Chart(name As String) As caltaTiaControl
        Return Part(Of caltaTiaControl)(name)
    End Function

    Private Function Line(chartName As String, name As String) As Single
        Return Chart(chartName).GetHorizontalLines(name).GetHorizontalLine(0).YAxisValue
    End Function

    <Fact>
    Public Sub Two_QC_items_load_their_history_append_the_new_readings_as_a_subgroup_and_draw_three_charts_with_limits()
        AddChart("A", 0, 3, Trend, Xbar, R, {10D, 10.1D, 9.9D}, {10.05D, 9.95D, 10D}, {10.1D, 10D, 9.95D}, {9.9D, 10D, 10.05D})
        AddChart("B", 1, 2, {5.5D, 4.5D, 5.3D, 5D, 4.7D}, {Nothing, Nothing, 5.2D, 5D, 4.8D}, {Nothing, Nothing, 0.3D, 0.1D, 0D}, {5D, 5.1D}, {4.95D, 5D}, {5.05D, 5D})
        ' An item without a chart comes first: the grid lists only charted items, so its rows and the items differ.
        Measure("0", -1, 3, 0)
        Measure("A", 0, 3, 1, 10D, 10.05D, 9.95D)
        Measure("B", 1, 2, 2, 5.02D, 4.98D)
        OpenScreen()

        ' A was loaded: its sample size from the server and its factor column in its grid row.
        Dim grid = Part(Of obraNix.obraNixControl)("iugQCItem").obraNix
        Assert.Equal({Key & "A", "3", "M-A"}, {grid.Rows(0).Cells("QCItemNo").Value, grid.Rows(0).Cells("SampleSize").Value, grid.Rows(0).Cells("MachineNo").Value})
        Assert.Equal({"", "Pass", "Pass"}, Screen.Chart.RuleAction)

        ' B, drawn last: 3 subgroups of history and the new one, in X-bar, S and trend charts with their limits.
        Assert.True(Chart("ChartX").Visible AndAlso Chart("ChartR").Visible AndAlso Chart("ChartT").Visible)
        Assert.Equal({"S00000001", "S00000002", "S00000003", "STemp001"}, Chart("ChartX").GetDataGroup(0).GetAllDataPoints().Cast(Of DataPoint).Select(Function(p) p.Name))
        Assert.Equal(5.0F, Chart("ChartX").GetDataGroup(0).GetDataPoint(3).YAxisValue)
        Assert.Equal(4, Chart("ChartR").GetDataGroup(0).NumberOfDataPoints)
        Assert.Equal(8, Chart("ChartT").GetDataGroup(0).NumberOfDataPoints)
        Assert.Equal({5.2F, 0.3F, 5.3F, 5.5F}, {Line("ChartX", "UCL"), Line("ChartR", "UCL"), Line("ChartT", "UCL"), Line("ChartT", "US")})
    End Sub

    <Fact>
    Public Sub An_S_chart_takes_the_spread_of_a_short_subgroup_from_its_real_readings()
        AddChart("S", 1, 3, {5.5D, 4.5D, 5.3D, 5D, 4.7D}, {Nothing, Nothing, 5.2D, 5D, 4.8D}, {Nothing, Nothing, 0.3D, 0.1D, 0D}, {5D, 5.2D})
        Measure("S", 1, 3, 1, 5D, 5.1D, 4.9D)
        OpenScreen()

        ' Two readings of three, 5 and 5.2, give S = 0.1414; the padded third adds nothing.
        Assert.Equal(0.1414, Chart("ChartR").GetDataGroup(0).GetDataPoint(0).YAxisValue, 4)
    End Sub

    <Fact>
    Public Sub A_reading_beyond_the_limits_is_marked_and_reported_and_readings_within_them_pass()
        AddChart("A", 0, 3, Trend, Xbar, R, {10D, 10.1D, 9.9D}, {10.05D, 9.95D, 10D})
        AddChart("B", 0, 3, Trend, Xbar, R, {10D, 10.1D, 9.9D}, {10.05D, 9.95D, 10D})
        Measure("B", 0, 3, 1, 10D, 10.05D, 9.95D)
        Measure("A", 0, 3, 2, 10D, 10.6D, 9.9D)
        ' An item without a chart after the held one has no message of its own.
        Measure("0", -1, 3, 3)
        OpenScreen()

        Assert.Equal({"Pass", "Hold", ""}, Screen.Chart.RuleAction)
        Assert.Contains("[Trend] Value: 10.6 Rule: US|UCL", Screen.Chart.RuleMsg(1))
        Assert.Equal("", Screen.Chart.RuleMsg(2))
        Assert.Contains("(( Hold )) QCItemNo: " & Key & "A", Assert.Single(Shown, Function(m) m.Contains("QCItemNo:")))
        Assert.Equal("Hold", Screen.Results.Items(1).SubItems(1).Text)
        ' The reading (second of the third subgroup) carries the rules and their figure.
        Dim p As DataPoint = Chart("ChartT").GetDataGroup(0).GetDataPoint(7)
        Assert.Equal(10.6F, p.YAxisValue)
        Assert.Equal("RuleTrendFigure", p.FigureName)
        Assert.Equal({"UCL", "US"}, Enumerable.Range(0, p.NoteCount).Select(Function(i) p.FindNote(i).Description).OrderBy(Function(d) d))
    End Sub

    <Fact>
    Public Sub Only_the_end_of_the_new_subgroup_runs_its_own_rule_check()
        AddChart("A", 0, 3, Trend, Xbar, R, {10D, 10.1D, 9.9D}, {10.05D, 9.95D, 10D}, {10D, 10.05D, 9.95D})
        ' History serials that sort after the new subgroup's STemp001, so ordinary subgroups follow it.
        For Each t As String In {"SPCVarFactorOnLine", "SPCVarDetailOnLine"}
            Service.Sql("UPDATE " & t & " SET SPCSerial = 'T' || SPCSerial WHERE FactorSerial = @p0", Key & "A")
        Next
        Measure("A", 0, 3, 1, 10D, 10.6D, 9.9D)
        OpenScreen()

        Assert.Equal(1, Screen.Chart.RuleMsg(0).Count(Function(c) c = "$"c))
    End Sub

    <Fact>
    Public Sub A_click_on_a_point_shows_its_lot_time_values_and_rules_in_the_memo()
        ' The second subgroup's mean lies above the X-bar UCL.
        AddChart("A", 0, 3, Trend, Xbar, R, {10D, 10.1D, 9.9D}, {10.2D, 10.3D, 10.25D}, {10D, 9.95D, 10.05D})
        Measure("A", 0, 3, 1, 10D, 10.05D, 9.95D)
        OpenScreen()

        Dim x = Chart("ChartX")
        Dim pic = CType(GetType(caltaTiaControl).GetProperty("picLineChart", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(x), System.Windows.Forms.Control)
        Dim target As DataPoint = x.GetDataGroup(0).GetDataPoint(1)
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        GetType(System.Windows.Forms.Control).GetMethod("OnMouseDown", flags).Invoke(pic, {New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, target.Location.X + 3, target.Location.Y + 3, 0)})
        GetType(System.Windows.Forms.Control).GetMethod("OnClick", flags).Invoke(pic, {EventArgs.Empty})

        Dim memo As String = Part(Of System.Windows.Forms.RichTextBox)("RichTextBox1").Text
        For Each s As String In {"LotNo : L2", Start.AddHours(2).ToString("yyyy/MM/dd HH:mm:ss"), "No.2  Value= 10.25", "Rule: UCL"}
            Assert.Contains(s, memo)
        Next
        Dim readings As String = Part(Of System.Windows.Forms.RichTextBox)("RichTextBox3").Text
        For Each s As String In {"LotNo : L2", "Value= 10.2", "Value= 10.3", "Value= 10.25"}
            Assert.Contains(s, readings)
        Next
    End Sub

    <Fact>
    Public Sub An_item_without_history_on_the_server_is_reported_instead_of_drawn()
        Measure("N", 0, 3, 1, 10D, 10.05D, 9.95D)
        OpenScreen()

        Assert.Contains(Shown, Function(m) m.Contains("Chart Data Failed") AndAlso m.Contains("QCChartBasis"))
        Assert.Equal({0, 0, 0}, {Chart("ChartX").GetDataGroupCount(), Chart("ChartR").GetDataGroupCount(), Chart("ChartT").GetDataGroupCount()})
        Assert.Equal("Cancel", Screen.Chart.RuleAction(0))
    End Sub
End Class
