' Builds up to three statistical control charts from one quality item's test readings: a trend
' chart of every reading, a subgroup average chart, and a spread chart showing range, standard
' deviation or moving range. funDrawChart walks the readings in subgroup-serial and sample-number
' order and pads each short subgroup with its mean, so every subgroup fills exactly intSampleSize
' trend positions. Along the way it fills the chart data groups and the class arrays dblTValue,
' intRealValue, dblXValue and dblRValue. Spec periods read from the detail log split the run: when
' a subgroup enters a new period, the previous period is checked with funChkQCChartRule,
' funDrawSeparateLine draws a divider, and that period's limit lines are drawn. The charts are
' attached and drawn only when blnShowChart is set, after each x range is widened to at least the
' item's LimitLotNum.
Imports System.Text

Imports caltaTia
Imports iMESExceptionManager.ExceptionManager

Partial Public Class iMESOnlineControlChartControl
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Every path returns Nothing, including success, the early exits and a handled MESException.
    ''' The work is done through side effects on the charts, the class arrays and strRuleMsg.
    ''' QCItemIdx indexes dvQCItem and FactorSerial selects the spec periods.
    ''' </summary>
    Private Function funDrawChart(ByVal QCItemIdx As Integer, ByVal FactorSerial As String)
        Dim tmpDataPoint As DataPoint
        Dim tmpHorizontalLines As HorizontalLines
        Dim tmpNote As Note
        Dim tmpNoteStr As String
        Dim drParent As DataRow
        Dim drDetail As DataRow
        Dim drNewSPC As DataRow
        Dim drCurrentSPC As DataRow
        Dim tmpSPCSerial As String
        Dim tmpAverage As Decimal
        Dim tmpRange As Decimal
        Dim tmpMax As Decimal
        Dim tmpMin As Decimal
        Dim tmpTotal As Decimal
        Dim tmpTotalSquare As Decimal
        Dim tmpVariance As Decimal
        Dim tmpSamples As Integer = 0
        Dim tmpDataPointsCount As Integer = 0
        Dim tmpYCoordinate As Integer = 1
        Dim tmpXCoordinate As Integer = 1
        Dim tmpTimeA As Date = #1/1/1901#
        Dim tmpTimeB As Date = #1/1/1901#
        Dim tmpStartPoint As Integer = 1
        Dim tmpEndPoint As Integer = 1
        Dim tmpLoadMsg As String
        Dim LoadStart As Boolean = False
        Dim LoadEnd As Boolean = False
        Dim blnLoadStandardFigure As Boolean = False
        Dim tmpValue As String
        Dim tmpMaintLoadItem As New ArrayList
        Dim tmpMaintLoadItemIndex As Integer = 0

        Dim tmpMaxTValue, tmpMinTValue As Decimal
        Dim AllAvgMax As Decimal
        Dim AllAvgMin As Decimal
        Dim AllRangeMax As Decimal
        Dim AllRangeMin As Decimal
        Dim idx As Integer
        Dim strComponentNo As String = ""
        Dim intSpecLineType As Integer

        Try
            ' Nothing is plotted without a detail table, and a zero sample size would leave no
            ' reading with a SerialNo in range.
            If dsSPC.Tables(strDetailOnLine) Is Nothing OrElse intSampleSize = 0 Then Return Nothing
            ' Only values 0 to 3 are copied, so any other SpecLineType leaves intSpecLineType at
            ' its default of 0. Type 3 skips the per-period spec handling in the main loop.
            Select Case dvQCItem(QCItemIdx).Item("SpecLineType")
                Case 0
                    intSpecLineType = 0
                Case 1
                    intSpecLineType = 1
                Case 2
                    intSpecLineType = 2
                Case 3
                    intSpecLineType = 3
            End Select
            dvTemp = New DataView(dsSPC.Tables(strDetailOnLine))
            If dvTemp.Count = 0 Then Return Nothing
            ' Readings whose SerialNo exceeds the sample size are dropped. Sorting by SPCSerial
            ' then SerialNo keeps each subgroup's readings contiguous, which the serial-change
            ' test in the main loop depends on.
            dvTemp.RowFilter = "SerialNo <=" & intSampleSize
            dvTemp.Sort = "SPCSerial,SerialNo"

            '顯示內控虛線規格
            funInitialStandardFigure()

            '顯示設置內控Ref規格
            drSpec = dsSPC.Tables(strQCChartDetailLog).Select("FactorSerial='" & FactorSerial & "'", "StartTime Asc")
            If drSpec.Length > 0 Then
                ' Collects the distinct StartTimes of this factor's spec periods. The rows arrive
                ' sorted ascending, so comparing with the previous time is enough to skip
                ' duplicates, and 1/1/1901 marks that no time has been taken yet.
                For idx = 0 To drSpec.Length - 1
                    If tmpTimeA = #1/1/1901# Then
                        tmpTimeA = drSpec(idx).Item("StartTime")
                        tmpMaintLoadItem.Add(tmpTimeA)
                    Else
                        If tmpTimeA <> drSpec(idx).Item("StartTime") Then
                            tmpTimeA = drSpec(idx).Item("StartTime")
                            tmpMaintLoadItem.Add(tmpTimeA)
                        End If
                    End If
                Next

                Dim isMultiRef As Boolean = False '時間交疊
                ' Finds the first period that starts strictly after the first reading's
                ' CreateDate; when none does, the For leaves idx equal to Count.
                If tmpMaintLoadItem.Count > 0 Then
                    For idx = 0 To tmpMaintLoadItem.Count - 1
                        If DateDiff(DateInterval.Second, dvTemp.Item(0).Item("CreateDate"), tmpMaintLoadItem(idx)) > 0 Then
                            isMultiRef = True
                            Exit For
                        End If
                    Next
                    ' Drops periods that end before the data starts, keeping the last one that
                    ' started at or before the first reading. Example: with starts T1 to T4 and
                    ' the first reading between T2 and T3, the search stops at idx 2 and only T1
                    ' is removed. If every start precedes the data, idx is 4 and T1 to T3 go,
                    ' leaving T4. A match at index 0 or 1 removes nothing.
                    If isMultiRef = True And idx > 1 Then
                        For idx = idx - 2 To 0 Step -1
                            tmpMaintLoadItem.RemoveAt(idx)
                        Next
                    ElseIf idx = tmpMaintLoadItem.Count Then
                        For idx = idx - 2 To 0 Step -1
                            tmpMaintLoadItem.RemoveAt(idx)
                        Next
                    End If
                End If
            End If

            'For Ref
            Me.funAddHorizontalLines("US", "US", Color.Red.ToArgb, False, intSpecLineType)
            Me.funAddHorizontalLines("LS", "LS", Color.Red.ToArgb, False, intSpecLineType)

            'For Control
            Me.funAddHorizontalLines("UCL", "UCL", -999, True, intSpecLineType)
            Me.funAddHorizontalLines("CL", "CL", -999, True, intSpecLineType)
            Me.funAddHorizontalLines("LCL", "LCL", -999, True, intSpecLineType)

            ' New groups are made on each call. The average group exists only for chart types
            ' other than 2, and every later use of tmpXBarDataGroup is guarded by the same test.
            tmpTrendDataGroup = New DataGroup
            If tmpChartType <> 2 Then
                tmpXBarDataGroup = New DataGroup
            End If
            tmpRangeDataGroup = New DataGroup

            tmpSPCSerial = dvTemp(0).Item("SPCSerial")
            ' drCurrentSPC is the factor row of the current subgroup. Its CreateDate places the
            ' subgroup in a spec period, and its ERFNo picks the figure name; taking element (0)
            ' requires a factor row for the serial.
            drCurrentSPC = dsSPC.Tables(strFactorOnLine).Select("SPCSerial='" & tmpSPCSerial & "'")(0)

            tmpTotal = 0
            tmpTotalSquare = 0
            tmpSPCSerial = dvTemp(0).Item("SPCSerial")
            ' Subgroup min and max start at the first reading, while tmpMaxTValue and tmpMinTValue
            ' track the whole run for the trend chart's y range.
            tmpMax = dvTemp(0).Item("TestValue")
            tmpMin = dvTemp(0).Item("TestValue")

            tmpMaxTValue = tmpMax
            tmpMinTValue = tmpMin
            ' Indexed by trend position minus one. The size is factor rows times sample size plus
            ' colTestValue.Count, and ReDim gives one slot more than the number given.
            ReDim dblTValue(dsSPC.Tables(strFactorOnLine).Rows.Count * intSampleSize + colTestValue.Count) '暫定處理無規格

            ' One slot per subgroup, indexed by subgroup position minus one.
            ReDim dblXValue(dsSPC.Tables(strFactorOnLine).Rows.Count)
            ReDim dblRValue(dsSPC.Tables(strFactorOnLine).Rows.Count)

            ReDim intRealValue(dsSPC.Tables(strFactorOnLine).Rows.Count * intSampleSize + colTestValue.Count)

            idx = 0
            ' idx advances only when a reading is consumed, and the subgroup-boundary test runs in
            ' the same pass right after it.
            Do While idx < dvTemp.Count
                If intSpecLineType <> 3 Then
                    ' Runs only when a subgroup is starting, so a spec period change always falls
                    ' on a subgroup boundary.
                    If tmpSamples = 0 And tmpMaintLoadItemIndex < tmpMaintLoadItem.Count Then
                        ' Formatting and parsing back drops fractions of a second, so the
                        ' comparison with the logged start is made in whole seconds.
                        tmpTimeB = CDate(Format(CDate(drCurrentSPC.Item("CreateDate")), "yyyy/MM/dd HH:mm:ss"))
                        tmpTimeA = tmpMaintLoadItem(tmpMaintLoadItemIndex)
                        ' The subgroup enters the period once it was created at or after the
                        ' period start.
                        If DateDiff(DateInterval.Second, tmpTimeA, tmpTimeB) >= 0 Then
                            ' Checks the previous period over subgroup points tmpStartPoint up to
                            ' the one just before this subgroup, with False as the fourth
                            ' argument, then starts the new period here. This is skipped for the
                            ' first subgroup and when no period was open yet.
                            If tmpXCoordinate > 1 And tmpMaintLoadItemIndex > 0 Then
                                tmpEndPoint = tmpXCoordinate - 1
                                funChkQCChartRule(tmpStartPoint, tmpEndPoint, CDate(Format(CDate(tmpMaintLoadItem(tmpMaintLoadItemIndex - 1)), "yyyy/MM/dd HH:mm:ss")), False, strComponentNo, intSpecLineType, FactorSerial)
                                tmpStartPoint = tmpXCoordinate
                            End If

                            ' No divider is drawn in front of the very first subgroup.
                            If tmpXCoordinate > 1 Then Call funDrawSeparateLine(tmpXCoordinate)

                            '顯示設置內控Ref規格
                            drSpec = dsSPC.Tables(strQCChartDetailLog).Select("FactorSerial='" & FactorSerial & "' And StartTime =#" & Format(tmpTimeA, "yyyy/MM/dd HH:mm:ss") & "#", "SPCID")
                            Call funDrawHorizontalLines(intSpecLineType, drSpec, tmpXCoordinate)
                            tmpMaintLoadItemIndex += 1
                        End If
                    End If
                End If

                ' Consumes a reading only while it belongs to the current subgroup and the
                ' subgroup is not yet full.
                If tmpSPCSerial = dvTemp(idx).Item("SPCSerial") And tmpSamples < intSampleSize Then
                    tmpNoteStr = ""

                    tmpDataPoint = New caltaTia.DataPoint
                    With tmpDataPoint
                        .Name = tmpSPCSerial
                        ' The trend x value is a running position across all subgroups that also
                        ' counts padded points, so subgroup k starts at (k - 1) * intSampleSize +
                        ' 1.
                        .XAxisValue = tmpYCoordinate
                        .YAxisValue = dvTemp(idx).Item("TestValue")
                        ' ERF marking on trend points applies only to chart type 2; other types
                        ' mark ERF on the average point instead.
                        If tmpChartType = 2 Then
                            If drCurrentSPC.Item("ERFNo") & "" = "" Then
                                .FigureName = "TrendFigure"
                            Else
                                .FigureName = "ERFFigure"
                            End If
                        Else
                            .FigureName = "TrendFigure"
                        End If
                    End With
                    Me.tmpTrendDataGroup.AddDataPoint(tmpDataPoint)
                    tmpDataPoint = Nothing

                    ' intRealValue holds 1 for a measured reading and 0 for a padded position.
                    dblTValue(tmpYCoordinate - 1) = dvTemp(idx).Item("TestValue")
                    intRealValue(tmpYCoordinate - 1) = 1

                    tmpMin = System.Math.Min(tmpMin, CDbl(dvTemp(idx).Item("TestValue")))
                    tmpMinTValue = System.Math.Min(tmpMinTValue, CDbl(dvTemp(idx).Item("TestValue")))
                    tmpMax = System.Math.Max(tmpMax, CDbl(dvTemp(idx).Item("TestValue")))
                    tmpMaxTValue = System.Math.Max(tmpMaxTValue, CDbl(dvTemp(idx).Item("TestValue")))

                    ' The sum and sum of squares cover measured readings only, and
                    ' tmpDataPointsCount counts them for the S calculation.
                    tmpTotal += CDbl(dvTemp(idx).Item("TestValue"))
                    tmpTotalSquare += CDbl((dvTemp(idx).Item("TestValue")) ^ 2)
                    tmpDataPointsCount += 1
                    tmpYCoordinate += 1
                    tmpSamples += 1
                    idx += 1

                End If
                LoadStart = False
                LoadEnd = False
                ' Reaching the end of the view flags the last subgroup through LoadStart, and a
                ' change of serial flags a finished subgroup through LoadEnd; the two are never
                ' both set.
                If idx = dvTemp.Count Then '需要算出Xbar與R
                    LoadStart = True
                Else
                    If tmpSPCSerial <> dvTemp(idx).Item("SPCSerial") Then
                        LoadEnd = True
                        ' Set for each finished subgroup: true when its serial starts with STEMP, in
                        ' any letter case.
                        blnLoadStandardFigure = (Mid(tmpSPCSerial.ToUpper, 1, 5) = "STEMP")
                    End If
                End If

                If LoadStart Or LoadEnd Then

                    ' With CalType 1 the component number comes from the subgroup's last reading,
                    ' and a null keeps the value from an earlier subgroup.
                    If dvQCItem(QCItemIdx).Item("CalType") & "" = 1 Then
                        If (Not IsDBNull(dvTemp(idx - 1).Item("ComponentNo"))) Then strComponentNo = CStr(dvTemp(idx - 1).Item("ComponentNo"))
                    End If

                    ' tmpSamples still holds the measured count at this point, so the mean
                    ' excludes padding.
                    If tmpSamples > 0 Then tmpAverage = CDbl(tmpTotal / tmpSamples)
                    ' Pads a short subgroup with its mean so it fills intSampleSize trend
                    ' positions. Example: sample size 5 with readings 2, 4 and 6 adds two
                    ' SystemFigure points at 4, each with intRealValue 0.
                    If tmpSamples < intSampleSize Then
                        tmpLoadMsg = "SystemFigure"
                        tmpNoteStr = ""

                        While tmpSamples < intSampleSize
                            tmpDataPoint = New caltaTia.DataPoint
                            With tmpDataPoint
                                .Name = tmpSPCSerial
                                .XAxisValue = tmpYCoordinate
                                .YAxisValue = System.Convert.ToSingle(tmpAverage)
                                .FigureName = tmpLoadMsg
                            End With
                            Me.tmpTrendDataGroup.AddDataPoint(tmpDataPoint)
                            tmpDataPoint = Nothing

                            dblTValue(tmpYCoordinate - 1) = tmpAverage
                            intRealValue(tmpYCoordinate - 1) = 0
                            tmpSamples += 1
                            tmpYCoordinate += 1
                        End While
                    End If

                    If tmpChartType <> 2 Then '除了單一值管制,其它都要Avg.

                        tmpNoteStr = ""
                        tmpDataPoint = New caltaTia.DataPoint
                        With tmpDataPoint
                            .Name = tmpSPCSerial
                            .XAxisValue = tmpXCoordinate
                            .YAxisValue = System.Convert.ToSingle(tmpAverage)

                            If drCurrentSPC.Item("ERFNo") & "" = "" Then
                                .FigureName = "XBarFigure"
                            Else
                                .FigureName = "ERFFigure"
                            End If
                        End With
                        Me.tmpXBarDataGroup.AddDataPoint(tmpDataPoint)
                        tmpDataPoint = Nothing
                        dblXValue(tmpXCoordinate - 1) = tmpAverage
                    End If

                    tmpNoteStr = ""
                    ' The reset means chart type 2 records a spread of 0 while the trend group
                    ' holds only one point, and that 0 then seeds AllRangeMin.
                    tmpRange = 0

                    Select Case tmpChartType
                        Case 0 'R管制
                            ' Padded points equal the mean, which lies between min and max, so
                            ' padding never changes the range. Example: readings 2, 4 and 6 give a
                            ' range of 4.
                            tmpRange = Math.Abs(tmpMax - tmpMin)
                            tmpDataPoint = New caltaTia.DataPoint
                            With tmpDataPoint
                                .Name = tmpSPCSerial
                                .XAxisValue = tmpXCoordinate
                                .YAxisValue = System.Convert.ToSingle(tmpRange)
                                .FigureName = "GraphFigure"
                            End With
                            Me.tmpRangeDataGroup.AddDataPoint(tmpDataPoint)
                            tmpDataPoint = Nothing
                            dblRValue(tmpXCoordinate - 1) = tmpRange

                        Case 1 'S管制
                            If tmpDataPointsCount > 1 Then
                                ' Variance is (sum of squares - n * mean^2) / (n - 1) over the n real
                                ' readings, as padding adds none to the sum of squares, and Abs
                                ' absorbs a small negative from rounding. Example: readings 2, 4
                                ' and 6 give 56 - 3 * 16 = 8, then 8 / 2 = 4, so S = 2.
                                tmpVariance = Math.Abs(CDbl(tmpTotalSquare) - tmpDataPointsCount * CDbl(tmpAverage) * CDbl(tmpAverage)) / (tmpDataPointsCount - 1)
                                ' A near-zero variance is treated as zero before the square root
                                ' is taken.
                                If tmpVariance < 0.0000000001 Then
                                    tmpRange = 0
                                Else
                                    tmpRange = System.Math.Sqrt(tmpVariance)
                                End If
                            Else
                                ' A subgroup with a single measured reading has no sample
                                ' deviation and plots 0.
                                tmpRange = 0
                            End If

                            tmpDataPoint = New caltaTia.DataPoint
                            With tmpDataPoint
                                .Name = tmpSPCSerial
                                .XAxisValue = tmpXCoordinate
                                .YAxisValue = System.Convert.ToSingle(tmpRange)
                                .FigureName = "GraphFigure"
                            End With
                            Me.tmpRangeDataGroup.AddDataPoint(tmpDataPoint)
                            tmpDataPoint = Nothing
                            dblRValue(tmpXCoordinate - 1) = tmpRange

                        Case 2 '單一值管制
                            ' The moving range is the absolute difference of the last two trend
                            ' points, padded ones included. It is stored at the subgroup position
                            ' minus two, so subgroup 2 writes slot 0. Example: 5.0 then 5.3 give
                            ' 0.3.
                            If tmpTrendDataGroup.NumberOfDataPoints > 1 Then
                                tmpRange = Math.Abs(tmpTrendDataGroup.GetDataPoint(tmpTrendDataGroup.NumberOfDataPoints - 1).YAxisValue - tmpTrendDataGroup.GetDataPoint(tmpTrendDataGroup.NumberOfDataPoints - 2).YAxisValue)
                                tmpDataPoint = New caltaTia.DataPoint
                                With tmpDataPoint
                                    .Name = tmpSPCSerial
                                    .XAxisValue = tmpXCoordinate
                                    .YAxisValue = System.Convert.ToSingle(tmpRange)
                                    .FigureName = "GraphFigure"
                                End With
                                Me.tmpRangeDataGroup.AddDataPoint(tmpDataPoint)
                                tmpDataPoint = Nothing
                                dblRValue(tmpXCoordinate - 2) = tmpRange
                            End If
                    End Select

                    ' The first subgroup seeds the overall extremes that later set the y ranges of
                    ' the average and spread charts.
                    If tmpXCoordinate = 1 Then
                        AllAvgMax = tmpAverage
                        AllAvgMin = tmpAverage
                        AllRangeMax = tmpRange
                        AllRangeMin = tmpRange
                    Else
                        AllAvgMax = System.Math.Max(AllAvgMax, tmpAverage)
                        AllAvgMin = System.Math.Min(AllAvgMin, tmpAverage)
                        AllRangeMax = System.Math.Max(AllRangeMax, tmpRange)
                        AllRangeMin = System.Math.Min(AllRangeMin, tmpRange)
                    End If

                    If LoadEnd Then

                        ' Only the end of a STEMP subgroup with an open period runs this check and
                        ' appends "$".
                        If blnLoadStandardFigure And tmpMaintLoadItemIndex > 0 Then
                            ' Unlike a period change, this check runs through the current
                            ' subgroup, and tmpStartPoint is left unchanged.
                            tmpEndPoint = tmpXCoordinate
                            funChkQCChartRule(tmpStartPoint, tmpEndPoint, CDate(Format(CDate(tmpMaintLoadItem(tmpMaintLoadItemIndex - 1)), "yyyy/MM/dd HH:mm:ss")), True, strComponentNo, intSpecLineType, FactorSerial)
                            strRuleMsg &= "$"
                        End If
                        ' Resets the accumulators and moves to the next subgroup, whose serial,
                        ' factor row and starting min and max come from the row at idx, which is
                        ' not yet consumed.
                        tmpSamples = 0
                        tmpDataPointsCount = 0
                        tmpTotal = 0
                        tmpTotalSquare = 0
                        tmpVariance = 0
                        tmpXCoordinate += 1
                        tmpSPCSerial = dvTemp(idx).Item("SPCSerial")
                        drCurrentSPC = dsSPC.Tables(strFactorOnLine).Select("SPCSerial='" & tmpSPCSerial & "'")(0)
                        tmpMax = dvTemp(idx).Item("TestValue")
                        tmpMin = dvTemp(idx).Item("TestValue")

                    End If

                    ' LoadStart marks the last subgroup, so any open period is checked through it;
                    ' the loop then ends because idx equals the count.
                    If LoadStart Then
                        If tmpMaintLoadItemIndex > 0 Then
                            tmpEndPoint = tmpXCoordinate
                            funChkQCChartRule(tmpStartPoint, tmpEndPoint, CDate(Format(CDate(tmpMaintLoadItem(tmpMaintLoadItemIndex - 1)), "yyyy/MM/dd HH:mm:ss")), True, strComponentNo, intSpecLineType, FactorSerial)
                        End If
                    End If
                End If
            Loop

            If blnShowChart Then
                If tmpChartType <> 2 Then
                    Me.ChartX.AddDataGroup(tmpXBarDataGroup)
                End If
                Me.ChartR.AddDataGroup(tmpRangeDataGroup)
                Me.ChartT.AddDataGroup(tmpTrendDataGroup)

                ' The x range covers at least LimitLotNum points, or all points when there are
                ' more. Chart type 2 counts trend points here instead of averages.
                Dim intMaxXBarDataPoints As Integer
                If tmpChartType <> 2 Then
                    If Me.tmpXBarDataGroup.NumberOfDataPoints < Me.dvQCItem(QCItemIdx).Item("LimitLotNum") Then
                        intMaxXBarDataPoints = Me.dvQCItem(QCItemIdx).Item("LimitLotNum")
                    Else
                        intMaxXBarDataPoints = Me.tmpXBarDataGroup.NumberOfDataPoints
                    End If
                Else
                    If Me.tmpTrendDataGroup.NumberOfDataPoints < Me.dvQCItem(QCItemIdx).Item("LimitLotNum") Then
                        intMaxXBarDataPoints = Me.dvQCItem(QCItemIdx).Item("LimitLotNum")
                    Else
                        intMaxXBarDataPoints = Me.tmpTrendDataGroup.NumberOfDataPoints
                    End If
                End If

                Dim tmpChart As caltaTia.caltaTiaControl

                If tmpChartType <> 2 Then
                    Me.ChartX.Title = "Xbar Chart"
                    ' This interval count is replaced by intMaxXBarDataPoints before drawing.
                    Me.ChartX.NumberOfIntervalsInXAxis = Me.tmpXBarDataGroup.NumberOfDataPoints
                    Me.ChartX.XAxisDisplayRange = New DisplayRange(0, intMaxXBarDataPoints, Nothing)
                    Me.ChartX.NumberOfIntervalsInXAxis = intMaxXBarDataPoints

                    Me.ChartX.RightSpace = 10

                    ' funArrangeDisplayRange receives the chart through tmpChart along with the
                    ' overall average extremes, and whatever tmpChart then holds is stored back.
                    tmpChart = Me.ChartX
                    Call funArrangeDisplayRange(tmpChart, AllAvgMax, AllAvgMin)
                    Me.ChartX = tmpChart

                    Me.ChartX.DrawChart()
                End If

                ' Type 0 is titled R and type 1 S; any other value is titled MR.
                If tmpChartType = 0 Then
                    Me.ChartR.Title = "R Chart"
                ElseIf tmpChartType = 1 Then
                    Me.ChartR.Title = "S Chart"
                Else
                    Me.ChartR.Title = "MR Chart"
                End If

                Me.ChartR.NumberOfIntervalsInXAxis = Me.tmpRangeDataGroup.NumberOfDataPoints
                Me.ChartR.XAxisDisplayRange = New DisplayRange(0, intMaxXBarDataPoints, Nothing)
                Me.ChartR.NumberOfIntervalsInXAxis = intMaxXBarDataPoints
                Me.ChartR.RightSpace = 10

                tmpChart = Me.ChartR
                Call funArrangeDisplayRange(tmpChart, AllRangeMax, AllRangeMin)
                Me.ChartR = tmpChart

                Me.ChartR.DrawChart()

                If tmpChartType <> 2 Then
                    Me.ChartT.Title = "Trend Chart"
                Else
                    Me.ChartT.Title = "X Chart"
                End If
                Me.ChartT.NumberOfIntervalsInXAxis = Me.tmpTrendDataGroup.NumberOfDataPoints
                ' Trend positions run subgroups times sample size, so the trend chart's x range
                ' scales by intSampleSize while its interval count stays per subgroup.
                Me.ChartT.XAxisDisplayRange = New DisplayRange(0, intMaxXBarDataPoints * Me.intSampleSize, Nothing)
                Me.ChartT.NumberOfIntervalsInXAxis = intMaxXBarDataPoints

                Me.ChartT.RightSpace = 10

                tmpChart = Me.ChartT
                ' The trend chart's y range uses the extremes of measured readings only, not
                ' padded points.
                Call funArrangeDisplayRange(tmpChart, tmpMaxTValue, tmpMinTValue)
                Me.ChartT = tmpChart

                Me.ChartT.DrawChart()
            End If
        Catch ex As iMESException.MESException
            ' A MESException is shown to the user and drawing stops where it failed; any other
            ' exception passes to the caller.
            iMESShowDialog(ex.ErrorCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, UserErrorDefaultButton.Button1, "")
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Draws a vertical divider on each chart at the start of subgroup XAxisValue, marking a spec
    ''' period change.
    ''' </summary>
    Private Sub funDrawSeparateLine(ByVal XAxisValue As Integer)

        Dim tmpSeparateLines As New caltaTia.SeparateLines

        'For T Group
        tmpSeparateLines.BorderColor = Color.Black.ToArgb
        tmpSeparateLines.LineStyle = caltaTia.Line.LineStyle.Solid
        ' Each divider is named from ChartT's current line count, including the ones added to the
        ' X and R charts.
        tmpSeparateLines.Name = CStr(ChartT.GetSeparateLineCount + 1)
        tmpSeparateLines.Visible = True
        ' Maps the subgroup position to its first trend position. Example: sample size 5 and
        ' subgroup 3 give (3 - 1) * 5 + 1 = 11.
        tmpSeparateLines.XAxisValue = (XAxisValue - 1) * Me.intSampleSize + 1
        tmpSeparateLines.Width = 2
        Me.ChartT.AddSeparateLines(tmpSeparateLines)
        tmpSeparateLines = Nothing

        'For X Group
        If tmpChartType <> 2 Then
            tmpSeparateLines = New SeparateLines
            tmpSeparateLines.BorderColor = Color.Black.ToArgb
            tmpSeparateLines.LineStyle = caltaTia.Line.LineStyle.Solid
            tmpSeparateLines.Name = CStr(ChartT.GetSeparateLineCount + 1)
            tmpSeparateLines.Visible = True
            tmpSeparateLines.XAxisValue = XAxisValue
            tmpSeparateLines.Width = 2
            Me.ChartX.AddSeparateLines(tmpSeparateLines)
            tmpSeparateLines = Nothing
        End If

        'For R Group
        tmpSeparateLines = New SeparateLines
        tmpSeparateLines.BorderColor = Color.Black.ToArgb
        tmpSeparateLines.LineStyle = caltaTia.Line.LineStyle.Solid
        tmpSeparateLines.Name = CStr(ChartT.GetSeparateLineCount + 1)
        tmpSeparateLines.Visible = True
        tmpSeparateLines.XAxisValue = XAxisValue
        tmpSeparateLines.Width = 2
        Me.ChartR.AddSeparateLines(tmpSeparateLines)
        tmpSeparateLines = Nothing
    End Sub

End Class
