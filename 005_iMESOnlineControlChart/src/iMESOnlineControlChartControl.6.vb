' Handles clicks, layout and helpers for the control's stacked charts ChartX, ChartR and ChartT;
' when tmpChartType is 2, ChartX is hidden and every routine here skips it. A point click clears
' selections and flags through UnFlaggedAll, then passes a chart ID and the point index to
' MapPointFlagged and MapPointDetail. A ChartX click also finds the point's row in dsSPC so that
' Var_Measure or Var_InlineMeasure can select the matching cell. funAddHorizontalLines adds
' reference lines to each chart, and funArrangeDisplayRange then fits a chart's Y range around
' them, so lines added afterwards are not covered. GroupBox1 resizing drives funReSizeChart and a
' redraw, activating a QC item row stores it and calls funLoadQCItem, and LocalizeWebService swaps
' a service URL's host for one cached in globals or read from the config file.
Imports System.IO

Partial Public Class iMESOnlineControlChartControl
    Inherits System.Windows.Forms.UserControl

    '2.3.1.7 : The parameter for QCItem

    '2.3.1.11 : The rentangleforID3 Type

    '2.3.1.13 : For locking the active row

    '2.3.1.21 : For capture screen

    Private Sub ChartX_DataPointClicked(ByVal sender As Object, ByVal e As System.EventArgs, ByVal ClickedDataPoints As System.Collections.ArrayList) Handles ChartX.DataPointClicked
        ' Only the first clicked point is used; chart ID 1 identifies ChartX to MapPointFlagged
        ' and MapPointDetail.
        Dim theDataPoint As caltaTia.DataPoint = CType(ClickedDataPoints(0), caltaTia.DataPoint)

        ' The other charts' selections and all flags are cleared first, so nothing flagged by an
        ' earlier click on any chart remains.
        ChartR.UnSelectAll()
        ChartT.UnSelectAll()
        UnFlaggedAll()
        Call MapPointFlagged(1, theDataPoint.Index)
        Call MapPointDetail(1, theDataPoint.Index)

        If Not IsNothing(Var_Measure) Then
            ' The point's Name on ChartX is the SPCSerial used to find its row in the
            ' strFactorOnLine table. Only the first match is used, and with no match the measure
            ' view is left unchanged.
            drSelA = dsSPC.Tables(strFactorOnLine).Select("SPCSerial='" & ChartX.GetDataGroup(0).GetDataPoint(theDataPoint.Index).Name & "'")
            If drSelA.Length <> 0 Then
                ' A row that has a GSPCSerial is selected by that value, otherwise by its own
                ' SPCSerial, in both cases together with the row's QCItemNo.
                If Not IsDBNull(drSelA(0).Item("GSPCSerial")) Then
                    Var_Measure.iugCellselect(drSelA(0).Item("GSPCSerial"), drSelA(0).Item("QCItemNo"))
                Else
                    Var_Measure.iugCellselect(drSelA(0).Item("SPCSerial"), drSelA(0).Item("QCItemNo"))
                End If
            End If
        End If

        If Not IsNothing(Var_InlineMeasure) Then
            ' The inline measure view is selected by SPCSerial only, with no GSPCSerial fallback.
            drSelA = dsSPC.Tables(strFactorOnLine).Select("SPCSerial='" & ChartX.GetDataGroup(0).GetDataPoint(theDataPoint.Index).Name & "'")
            If drSelA.Length <> 0 Then
                Var_InlineMeasure.iugCellselect(drSelA(0).Item("SPCSerial"), drSelA(0).Item("QCItemNo"))
            End If
        End If
    End Sub


    Private Sub ChartR_DataPointClicked(sender As Object, e As EventArgs, ClickedDataPoints As ArrayList) Handles ChartR.DataPointClicked
        Dim theDataPoint As caltaTia.DataPoint = CType(ClickedDataPoints(0), caltaTia.DataPoint)
        Dim intChartID As Integer

        ' ChartR's ID depends on the chart type: 0 maps to 2, 1 to 3 and 2 to 4. Any other type
        ' leaves intChartID at 0, the ID that ChartT clicks use.
        If tmpChartType = 0 Then
            intChartID = 2
        ElseIf tmpChartType = 1 Then
            intChartID = 3
        ElseIf tmpChartType = 2 Then
            intChartID = 4
        End If


        ChartT.UnSelectAll()
        ' ChartX is hidden for type 2, so its selection is cleared only while it is shown.
        If tmpChartType <> 2 Then
            ChartX.UnSelectAll()
        End If

        UnFlaggedAll()
        Call MapPointFlagged(intChartID, theDataPoint.Index)
        Call MapPointDetail(intChartID, theDataPoint.Index)
    End Sub

    Private Sub ChartT_DataPointClicked(sender As Object, e As EventArgs, ClickedDataPoints As ArrayList) Handles ChartT.DataPointClicked
        Dim theDataPoint As caltaTia.DataPoint = CType(ClickedDataPoints(0), caltaTia.DataPoint)

        ' ChartT clicks report chart ID 0, and ChartX is skipped for type 2 as in ChartR's
        ' handler.
        If tmpChartType <> 2 Then
            ChartX.UnSelectAll()
        End If

        ChartR.UnSelectAll()
        UnFlaggedAll()

        Call MapPointFlagged(0, theDataPoint.Index)
        Call MapPointDetail(0, theDataPoint.Index)

    End Sub

    ''' <summary>
    ''' Adds a line called Name to ChartT, to ChartX unless tmpChartType is 2, and to ChartR,
    ''' building a separate HorizontalLines object with the same settings for each chart. -999 is
    ''' the value BorderColor and SpecLineType take when not given.
    ''' </summary>
    Private Function funAddHorizontalLines(ByVal Name As String, ByVal Title As String, Optional ByVal BorderColor As Integer = -999, Optional ByVal TitleShift As Boolean = False, Optional ByVal SpecLineType As Integer = -999)

        Dim chartHorizontalLine As New caltaTia.HorizontalLines

        With chartHorizontalLine
            .DrawExtendedToEdge = True
            .DrawStyle = caltaTia.HorizontalLines.LineDrawStyle.HorizontalLine

            ' Spec lines are dashed as SpecLineType selects: 3 dashes both US and LS, 1 only LS, 2
            ' only US. For example, type 1 with Name "US" stays solid, and the default -999 gives
            ' solid for every name.
            If ((SpecLineType = 3 And (Name = "US" Or Name = "LS")) Or (SpecLineType = 1 And Name = "LS") Or (SpecLineType = 2 And Name = "US")) Then
                .LineStyle = caltaTia.Line.LineStyle.Dashed
            Else
                .LineStyle = caltaTia.Line.LineStyle.solid
            End If

            .Visible = True
            .Name = Name
            .Title = Title
            If BorderColor <> -999 Then
                .BorderColor = Color.Red.ToArgb
                If Name = "US" Or Name = "LS" Then .Width = 1.8 Else .Width = 2
            End If
            .TitleShift = TitleShift
        End With
        ChartT.AddHorizontalLines(chartHorizontalLine)
        chartHorizontalLine = Nothing

        ' The same settings are rebuilt into a new object for ChartX, which is skipped for type 2
        ' because it is hidden then.
        If tmpChartType <> 2 Then
            chartHorizontalLine = New caltaTia.HorizontalLines
            With chartHorizontalLine
                .DrawExtendedToEdge = True
                .DrawStyle = caltaTia.HorizontalLines.LineDrawStyle.HorizontalLine

                If ((SpecLineType = 3 And (Name = "US" Or Name = "LS")) Or (SpecLineType = 1 And Name = "LS") Or (SpecLineType = 2 And Name = "US")) Then
                    .LineStyle = caltaTia.Line.LineStyle.Dashed
                Else
                    .LineStyle = caltaTia.Line.LineStyle.solid
                End If

                .Visible = True
                .Name = Name
                .Title = Title
                If BorderColor <> -999 Then
                    .BorderColor = Color.Red.ToArgb
                    If Name = "US" Or Name = "LS" Then .Width = 1.8 Else .Width = 2
                End If
                .TitleShift = TitleShift
            End With
            ChartX.AddHorizontalLines(chartHorizontalLine)
            chartHorizontalLine = Nothing
        End If

        chartHorizontalLine = New caltaTia.HorizontalLines
        With chartHorizontalLine
            .DrawExtendedToEdge = True
            .DrawStyle = caltaTia.HorizontalLines.LineDrawStyle.HorizontalLine

            If ((SpecLineType = 3 And (Name = "US" Or Name = "LS")) Or (SpecLineType = 1 And Name = "LS") Or (SpecLineType = 2 And Name = "US")) Then
                .LineStyle = caltaTia.Line.LineStyle.Dashed
            Else
                .LineStyle = caltaTia.Line.LineStyle.solid
            End If

            .Visible = True
            .Name = Name
            .Title = Title
            If BorderColor <> -999 Then
                .BorderColor = Color.Red.ToArgb
                If Name = "US" Or Name = "LS" Then .Width = 1.8 Else .Width = 2
            End If
            .TitleShift = TitleShift
        End With
        ChartR.AddHorizontalLines(chartHorizontalLine)
        chartHorizontalLine = Nothing
    End Function

    ''' <summary>
    ''' Sets Chart's Y display range so that the given data max and min, plus every visible line in
    ''' the US, UCL, LS and LCL groups, fit inside it, with 7.5% of the span added above and below.
    ''' </summary>
    Private Sub funArrangeDisplayRange(ByRef Chart As caltaTia.caltaTiaControl, ByVal dblMaxValue As Decimal, ByVal dblMinValue As Decimal)
        Try
            Dim intMaxIndex, intMinIndex As Integer
            Dim dblIndexValue As Decimal
            Dim dblYMaxValue As Decimal = dblMaxValue
            Dim dblYMinValue As Decimal = dblMinValue
            Dim dblFixedYMargin As Decimal
            Dim intLoopCount As Integer

            ' All four groups are scanned the same way. Hidden lines are ignored, so they never
            ' stretch the axis, and each line value updates both the max and the min, so a limit
            ' below the data lowers the bottom.
            intMaxIndex = Chart.GetHorizontalLines("US").GetAllHorzontalLine.Count

            For intLoopCount = 0 To intMaxIndex - 1
                If Chart.GetHorizontalLines("US").GetHorizontalLine(intLoopCount).Visible = True Then
                    dblIndexValue = Chart.GetHorizontalLines("US").GetHorizontalLine(intLoopCount).YAxisValue
                    dblYMaxValue = Math.Max(dblIndexValue, dblYMaxValue)
                    dblYMinValue = Math.Min(dblIndexValue, dblYMinValue)
                End If
            Next

            intMaxIndex = Chart.GetHorizontalLines("UCL").GetAllHorzontalLine.Count

            For intLoopCount = 0 To intMaxIndex - 1
                If Chart.GetHorizontalLines("UCL").GetHorizontalLine(intLoopCount).Visible = True Then
                    dblIndexValue = Chart.GetHorizontalLines("UCL").GetHorizontalLine(intLoopCount).YAxisValue
                    dblYMaxValue = Math.Max(dblIndexValue, dblYMaxValue)
                    dblYMinValue = Math.Min(dblIndexValue, dblYMinValue)
                End If
            Next

            intMaxIndex = Chart.GetHorizontalLines("LS").GetAllHorzontalLine.Count

            For intLoopCount = 0 To intMaxIndex - 1
                If Chart.GetHorizontalLines("LS").GetHorizontalLine(intLoopCount).Visible = True Then
                    dblIndexValue = Chart.GetHorizontalLines("LS").GetHorizontalLine(intLoopCount).YAxisValue
                    dblYMaxValue = Math.Max(dblIndexValue, dblYMaxValue)
                    dblYMinValue = Math.Min(dblIndexValue, dblYMinValue)
                End If
            Next

            intMaxIndex = Chart.GetHorizontalLines("LCL").GetAllHorzontalLine.Count

            For intLoopCount = 0 To intMaxIndex - 1
                If Chart.GetHorizontalLines("LCL").GetHorizontalLine(intLoopCount).Visible = True Then
                    dblIndexValue = Chart.GetHorizontalLines("LCL").GetHorizontalLine(intLoopCount).YAxisValue
                    dblYMaxValue = Math.Max(dblIndexValue, dblYMaxValue)
                    dblYMinValue = Math.Min(dblIndexValue, dblYMinValue)
                End If
            Next

            ' When every value is the same, spread by 10% of its size: 50 gives 45..55, -50 -55..-45. Zero
            ' stays zero, which the next check handles.
            If dblYMaxValue = dblYMinValue Then
                dblYMaxValue = dblYMaxValue + Math.Abs(dblYMaxValue) * 0.1
                dblYMinValue = dblYMinValue - Math.Abs(dblYMinValue) * 0.1

            End If

            ' Both ends at zero become a fixed -0.1 to 0.1.
            If dblYMaxValue = 0 And dblYMinValue = 0 Then
                dblYMaxValue = dblYMaxValue + 0.1
                dblYMinValue = dblYMinValue - 0.1
            End If

            ' Example: max 10 and min 0 give a margin of 0.75 and a range of -0.75 to 10.75. A
            ' single value of 50 widens to 45..55, giving the same margin and 44.25..55.75.
            dblFixedYMargin = ((dblYMaxValue - dblYMinValue) * 0.075)
            Chart.YAxisDisplayRange = New caltaTia.DisplayRange(dblYMinValue - dblFixedYMargin, dblYMaxValue + dblFixedYMargin, Nothing)

        Catch ex As Exception
            ' Any failure above reaches the caller as a new Exception with this fixed message,
            ' without the original attached.
            Throw New Exception("frmAnsLineChart.funArrangeDisplayRange Error!")
        End Try
    End Sub

    ''' <summary>
    ''' Clears Flagged on every point of data group 0 in each shown chart and redraws it, so the
    ''' change is visible at once. Every click handler calls this before a new point is flagged.
    ''' </summary>
    Private Sub UnFlaggedAll()
        For Each objDataPoint As caltaTia.DataPoint In ChartT.GetDataGroup(0).GetAllDataPoints()
            objDataPoint.Flagged = False
        Next
        ChartT.DrawChart()

        If tmpChartType <> 2 Then
            For Each objDataPoint As caltaTia.DataPoint In ChartX.GetDataGroup(0).GetAllDataPoints()
                objDataPoint.Flagged = False
            Next
            ChartX.DrawChart()
        End If

        For Each objDataPoint As caltaTia.DataPoint In ChartR.GetDataGroup(0).GetAllDataPoints()
            objDataPoint.Flagged = False
        Next
        ChartR.DrawChart()
    End Sub

    ''' <summary>
    ''' A general click on a chart clears that chart's selection and the flags on all charts; the
    ''' other charts' selections stay.
    ''' </summary>
    Private Sub ChartX_ChartClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChartX.ChartClicked
        ChartX.UnSelectAll()
        UnFlaggedAll()
    End Sub

    Private Sub ChartT_ChartClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChartT.ChartClicked
        ChartT.UnSelectAll()
        UnFlaggedAll()
    End Sub

    Private Sub ChartR_ChartClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChartR.ChartClicked
        ChartR.UnSelectAll()
        UnFlaggedAll()
    End Sub

    ''' <summary>
    ''' Lays out the charts in GroupBox1 with a 2-pixel left and 4-pixel top margin. It stacks
    ''' ChartX, ChartR and ChartT in thirds of the height, or ChartR over ChartT in halves for type
    ''' 2, with each plot area 20 pixels narrower and 30 pixels shorter than its chart.
    ''' </summary>
    Private Sub funReSizeChart()
        Dim ChartWidth As Integer
        Dim ChartHeight As Integer

        Dim iChartXLeftMargin As Integer = 2
        Dim iChartTopMargin As Integer = 4
        ' A box too small for the margins (width up to 4 or height up to 8) leaves the previous
        ' layout as it is.
        If GroupBox1.Width - (iChartXLeftMargin * 2) <= 0 Or GroupBox1.Height - (iChartTopMargin * 2) <= 0 Then Exit Sub

        ChartX.Visible = True
        ChartR.Visible = True
        ChartT.Visible = True
        RichTextBox1.Visible = True
        RichTextBox2.Visible = True
        RichTextBox3.Visible = True

        ChartT.XAxisValueSetting = False
        ChartT.XVerticleLabelHeight = 0

        ChartX.XAxisValueSetting = False
        ChartX.XVerticleLabelHeight = 0

        ChartR.XAxisValueSetting = False
        ChartR.XVerticleLabelHeight = 0

        If tmpChartType = 2 Then
            ChartX.Visible = False
            RichTextBox1.Visible = False

            ' The width is divided by 10 and multiplied back, so charts get a multiple of 10 near
            ' the available width once the Integer assignment rounds the quotient. Example: width
            ' 1004 gives 100, so charts are 1000 wide; height 408 gives two charts of 200 with
            ' plot height 170.
            ChartWidth = (GroupBox1.Width - (iChartXLeftMargin * 2)) / 10
            ChartHeight = (GroupBox1.Height - (iChartTopMargin * 2)) / 2

            ChartT.Size = New System.Drawing.Size(ChartWidth * 10, ChartHeight)
            ChartR.Size = New System.Drawing.Size(ChartWidth * 10, ChartHeight)

            ' Under 400 pixels the plot width falls back to intChartWidth instead of following the
            ' control, while the plot height still follows it.
            If ChartWidth * 10 < 400 Then
                ChartT.ChartWidth = intChartWidth
                ChartT.ChartHeight = ChartHeight - 30
                ChartR.ChartWidth = intChartWidth
                ChartR.ChartHeight = ChartHeight - 30
            Else
                ChartT.ChartWidth = ChartWidth * 10 - 20
                ChartT.ChartHeight = ChartHeight - 30
                ChartR.ChartWidth = ChartWidth * 10 - 20
                ChartR.ChartHeight = ChartHeight - 30
            End If

            ChartR.Location = New System.Drawing.Point(iChartXLeftMargin, iChartTopMargin)
            ChartT.Location = New System.Drawing.Point(iChartXLeftMargin, iChartTopMargin + ChartR.Height)

        Else

            ChartWidth = (GroupBox1.Width - (iChartXLeftMargin * 2)) / 10
            ' Example: a GroupBox1 height of 608 gives (608 - 8) / 3 = 200 per chart, so ChartR
            ' starts at y 204 and ChartT at 404.
            ChartHeight = (GroupBox1.Height - (iChartTopMargin * 2)) / 3

            ChartX.Size = New System.Drawing.Size(ChartWidth * 10, ChartHeight)
            ChartT.Size = New System.Drawing.Size(ChartWidth * 10, ChartHeight)
            ChartR.Size = New System.Drawing.Size(ChartWidth * 10, ChartHeight)

            If ChartWidth * 10 < 400 Then
                ChartX.ChartWidth = intChartWidth
                ChartX.ChartHeight = ChartHeight - 30
                ChartT.ChartWidth = intChartWidth
                ChartT.ChartHeight = ChartHeight - 30
                ChartR.ChartWidth = intChartWidth
                ChartR.ChartHeight = ChartHeight - 30
            Else
                ChartX.ChartWidth = ChartWidth * 10 - 20
                ChartX.ChartHeight = ChartHeight - 30
                ChartT.ChartWidth = ChartWidth * 10 - 20
                ChartT.ChartHeight = ChartHeight - 30
                ChartR.ChartWidth = ChartWidth * 10 - 20
                ChartR.ChartHeight = ChartHeight - 30
            End If

            ChartX.Location = New System.Drawing.Point(iChartXLeftMargin, iChartTopMargin)
            ChartR.Location = New System.Drawing.Point(iChartXLeftMargin, iChartTopMargin + ChartX.Height)
            ChartT.Location = New System.Drawing.Point(iChartXLeftMargin, iChartTopMargin + ChartX.Height + ChartR.Height)

        End If
    End Sub

    Private Sub frmVar_OnlineControlChart_Resize(sender As Object, e As EventArgs) Handles Me.Resize
    End Sub

    ''' <summary>
    ''' Copies the control's visible client area into memoryImage. BitBlt copies from the control's
    ''' device context into a bitmap of the same size, and any earlier image is disposed first.
    ''' </summary>
    Private Sub funCaptureScreen()
        Dim myGraphics As Graphics = Me.CreateGraphics
        If Not IsNothing(memoryImage) Then memoryImage.Dispose()
        memoryImage = New Bitmap(Me.ClientRectangle.Width, Me.ClientRectangle.Height, myGraphics)
        Dim memoryGraphics As Graphics = Graphics.FromImage(memoryImage)
        Dim dc1 As IntPtr = myGraphics.GetHdc
        Dim dc2 As IntPtr = memoryGraphics.GetHdc
        BitBlt(dc2, 0, 0, Me.ClientRectangle.Width, Me.ClientRectangle.Height, dc1, 0, 0, 13369376)
        ' Each device context is released before its Graphics is disposed, because a Graphics
        ' holding an HDC from GetHdc cannot be used until ReleaseHdc.
        myGraphics.ReleaseHdc(dc1)
        memoryGraphics.ReleaseHdc(dc2)
        memoryGraphics.Dispose()
        myGraphics.Dispose()
    End Sub

    ''' <summary>
    ''' Resources are reapplied with the current gLanguageMode whenever the control loses focus,
    ''' just as they are after the QC item grid's layout is built.
    ''' </summary>
    Private Sub iMESOnlineControlChart_LostFocus(sender As Object, e As EventArgs) Handles Me.LostFocus
        Call modWIN.ExeChangeUCTResource(Me, gLanguageMode)
    End Sub

    ''' <summary>
    ''' Returns wsUrl with its host replaced by the custom host when Customize is True, and by the
    ''' MES host otherwise. If that host is blank, or the URL's segment count is not a handled case,
    ''' the URL comes back unchanged.
    ''' </summary>
    Public Function LocalizeWebService(ByVal wsUrl As String, Optional ByVal Customize As Boolean = False) As String

        Dim UrlPathList() As String
        Dim strBaseDir As String

        Dim strConfigPath As String
        Dim strStartPath As String

        strBaseDir = AppDomain.CurrentDomain.BaseDirectory

        Dim xdDoc As New Xml.XmlDocument

        ' Each host is read from the Environment/Production element of the config file in the
        ' startup folder only while its global is empty. GetAttribute gives an empty string for a
        ' missing attribute, so an unset host makes the file be read again on every call.
        If IsNothing(gMESWebServiceHost) OrElse gMESWebServiceHost = "" Then
            strStartPath = Application.StartupPath
            strConfigPath = Path.Combine(strStartPath & "\MESSeries.exe.config")
            xdDoc.Load(strConfigPath)
            gMESWebServiceHost = CType(xdDoc.DocumentElement.SelectNodes("Environment").Item(0).SelectNodes("Production").Item(0), Xml.XmlElement).GetAttribute("MesWebServiceHost")
        End If

        If IsNothing(gCUSWebServiceHost) OrElse gCUSWebServiceHost = "" Then
            strStartPath = Application.StartupPath
            strConfigPath = Path.Combine(strStartPath & "\MESSeries.exe.config")
            xdDoc.Load(strConfigPath)
            gCUSWebServiceHost = CType(xdDoc.DocumentElement.SelectNodes("Environment").Item(0).SelectNodes("Production").Item(0), Xml.XmlElement).GetAttribute("CusWebServiceHost")
        End If

        UrlPathList = wsUrl.Split("/")
        If Customize Then
            If Trim(gCUSWebServiceHost) <> "" Then

                If UrlPathList.Length = 6 Then
                    wsUrl = UrlPathList(0).ToString & "/" & UrlPathList(1).ToString & "/" & gCUSWebServiceHost & "/" & UrlPathList(4).ToString & "/" & UrlPathList(5).ToString
                ElseIf UrlPathList.Length = 5 Then
                    wsUrl = "http://" & gCUSWebServiceHost & "/" & UrlPathList(UrlPathList.Length - 1).ToString
                End If
            End If
        Else
            If Trim(gMESWebServiceHost) <> "" Then
                If UrlPathList.Length = 5 Then
                    wsUrl = UrlPathList(0).ToString & "/" & UrlPathList(1).ToString & "/" & gMESWebServiceHost & "/" & UrlPathList(4).ToString
                End If
            End If
        End If

        Return wsUrl

    End Function

    ''' <summary>
    ''' Re-lays out the charts, then redraws only those whose XAxisDisplayRange has been set,
    ''' skipping ChartX for type 2.
    ''' </summary>
    Private Sub GroupBox1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupBox1.Resize
        Call funReSizeChart()

        If tmpChartType <> 2 Then
            If Not IsNothing(ChartX.XAxisDisplayRange) Then ChartX.DrawChart()
        End If

        If Not IsNothing(ChartT.XAxisDisplayRange) Then ChartT.DrawChart()
        If Not IsNothing(ChartR.XAxisDisplayRange) Then ChartR.DrawChart()
    End Sub

    ''' <summary>
    ''' Unhides every column of the first band, then gives QCItemNo and QCItemName their captions
    ''' and widths of 75 and 150.
    ''' </summary>
    Private Sub iugQCItem_ObraNix_InitializeLayOut(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles iugQCItem.obraNix_InitializeLayOut
        With e.Layout.Bands(0)
            For i As Integer = 0 To e.Layout.Bands(0).Columns.Count - 1
                .Columns(i).Hidden = False
            Next

            With .Columns("QCItemNo")
                .Header.Caption = "QCItemNo"
                .Width = 75
                .Hidden = False
            End With

            With .Columns("QCItemName")
                .Header.Caption = "QCItem Name"
                .Width = 150
                .Hidden = False
            End With
        End With
        Call modWIN.ExeChangeUCTResource(Me, gLanguageMode)
    End Sub

    ''' <summary>
    ''' For a data row, it stores the row in ugrRow, keeps its QCItemNo and QCItemName, puts that
    ''' item's dtFactor rows into drFactor and only then calls funLoadQCItem. A group-by row is
    ''' refused by making the last stored data row active again.
    ''' </summary>
    Private Sub iugQCItem_ObraNix_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles iugQCItem.obraNix_AfterRowActivate
        If Not (iugQCItem.obraNix.ActiveRow.IsGroupByRow) Then

            ugrRow = iugQCItem.obraNix.ActiveRow

            strQCItemNo = iugQCItem.obraNix.ActiveRow.Cells("QCItemNo").Value.ToString
            strQCItemName = iugQCItem.obraNix.ActiveRow.Cells("QCItemName").Value.ToString
            drFactor = dtFactor.Select("QCItemNo = '" & strQCItemNo & "'")

            Call funLoadQCItem(sender, e)
        Else
            iugQCItem.obraNix.ActiveRow = ugrRow
        End If
    End Sub

End Class
