' Loads and redraws the control chart for the selected QC item, and saves a picture of the chart
' to disk. funLoadQCItem finds the item in dvQCItem, loads its data, writes sample size and online
' factor values into the item's row in dtQCItem, then clears and redraws the X, R and trend
' charts. It highlights the newest points and selects one point by calling the chart click
' handlers directly. tmpChartType carries the chart type from one load to the next, so the order
' of its reads and writes matters. mnuSaveGraph_Click captures the screen and writes memoryImage
' in the format chosen in a save dialog.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.IO
Imports caltaTia
Imports Infragistics.Win.UltraWinToolbars

Imports System.Data
Imports System.Math
Imports iMESExceptionManager
Imports Microsoft.VisualBasic.Strings
Imports Infragistics.Win.UltraWinEditors

Imports System.Collections

Partial Public Class iMESOnlineControlChartControl
    Inherits System.Windows.Forms.UserControl

    Private Sub funLoadQCItem(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim j, Index As Integer
        Index = -1

        strRuleMsg = ""
        strRuleAction = "Cancel"

        ' The comparison ignores case, and there is no early exit, so when several rows match, the
        ' last matching row wins.
        For j = 0 To dvQCItem.Count - 1
            If StrComp(dvQCItem(j)("QCItemNo"), strQCItemNo, vbTextCompare) = 0 Then
                Index = j
            End If
        Next

        If Index = -1 Then
            MsgBox(ChgTranslateName_Msg("0000-200091", "Draw Chart fail!"), MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End If

        ' intColCount is taken from the item's own SampleSize before the chart data is loaded.
        intColCount = dvQCItem(Index)("SampleSize")

        Cursor.Current = Cursors.WaitCursor

        If funLoadVarQCItemChartData(Index) < 0 Then
            Exit Sub
        End If
        ' A load that failed keeps "Cancel"; a loaded item passes unless a rule check says more.
        strRuleAction = "Pass"

        RichTextBox1.Text = ""
        RichTextBox2.Text = ""
        RichTextBox3.Text = ""

        Dim dr() As DataRow
        Dim drTmp() As DataRow

        ' SampleSize is added as a string column on first use, so the assignment below cannot fail
        ' for a missing column.
        If Not (dtQCItem.Columns.Contains("SampleSize")) Then
            dtQCItem.Columns.Add("SampleSize", System.Type.GetType("System.String"))
        End If

        ' Single quotes are doubled to fit the DataTable filter syntax, so an item number such as
        ' O'Ring becomes 'O''Ring' and the filter still parses.
        dr = dtQCItem.Select("QCItemNo = '" & Replace(strQCItemNo, "'", "''") & "'")
        If dr.Length > 0 Then
            dr(0).BeginEdit()
            dr(0)("SampleSize") = intSampleSize
            dr(0).EndEdit()
        End If

        ' Only factors flagged "Y" for FactorOnline are copied, each into a string column named by
        ' its FactorNo on the item's row.
        For j = 0 To drFactor.Length - 1
            If (drFactor(j)("FactorOnline") = "Y") Then
                If Not (dtQCItem.Columns.Contains(drFactor(j)("FactorNo"))) Then
                    dtQCItem.Columns.Add(drFactor(j)("FactorNo"), System.Type.GetType("System.String"))
                End If

                drTmp = dtQCItem.Select("QCItemNo = '" & Replace(strQCItemNo, "'", "''") & "'")
                If drTmp.Length > 0 Then
                    drTmp(0).Item(drFactor(j)("FactorNo")) = drFactor(j)("FactorValue")
                End If
            End If
        Next

        ' At this point tmpChartType still holds the type from the previous load, so ChartX is
        ' left uncleared when that chart was Individual.
        If tmpChartType <> 2 Then ChartX.Clear()
        ChartR.Clear()
        ChartT.Clear()

        If tmpChartType <> 2 Then
            If dvQCItem(Index)("ChartType") <> 2 Then ChartX.SelectionMode = caltaTia.caltaTiaControl.SelectedModeOptionType.Line
        End If

        ChartR.SelectionMode = caltaTia.caltaTiaControl.SelectedModeOptionType.Line
        ChartT.SelectionMode = caltaTia.caltaTiaControl.SelectedModeOptionType.Line

        ' Charts are drawn only when ChartControl is 1; otherwise the charts stay cleared.
        If dvQCItem(Index)("ChartControl") = 1 Then
            Select Case dvQCItem(Index)("ChartType")
                Case 0 'SubGroup
                    tmpChartType = 0
                Case 1 'Trend
                    tmpChartType = 1
                Case 2 'Individual
                    tmpChartType = 2
                    ' An Individual chart plots one value per point, so the sample size is forced
                    ' to 1.
                    intSampleSize = 1
            End Select

            funReSizeChart()
            funDrawChart(Index, dvQCItem(Index)("FactorSerial"))

            Select Case tmpChartType
                Case 0, 1
                    ChartR.AutoScroll = False
                    ChartX.AutoScroll = False

                Case 2
                    ChartR.AutoScroll = False
            End Select

            If tmpChartType <> 2 Then
                ' Highlights the newest X and R points, found as the last index (count minus 1) of
                ' each chart's first data group.
                funDrawClickPoint_XBar(ChartX.GetDataGroup(0).GetDataPoint(ChartX.GetDataGroup(0).NumberOfDataPoints - 1))
                funDrawClickPoint_Range(ChartR.GetDataGroup(0).GetDataPoint(ChartR.GetDataGroup(0).NumberOfDataPoints - 1))

                Dim intPlotValue, intTrd As Integer

                ' This assumes the trend chart holds intSampleSize points per X point. With 10 X
                ' points and sample size 5, intPlotValue is 50 and points 45 to 49 are
                ' highlighted, which are the readings behind the newest subgroup.
                intPlotValue = ChartX.GetDataGroup(0).NumberOfDataPoints * intSampleSize
                For intTrd = intPlotValue - intSampleSize To intPlotValue - 1
                    funDrawClickPoint_Trend(ChartT.GetDataGroup(0).GetDataPoint(intTrd))
                Next
            Else
                ' An Individual chart has no X chart, so the newest trend and range points are
                ' highlighted instead.
                funDrawClickPoint_Trend(ChartT.GetDataGroup(0).GetDataPoint(ChartT.GetDataGroup(0).NumberOfDataPoints - 1))
                funDrawClickPoint_Range(ChartR.GetDataGroup(0).GetDataPoint(ChartR.GetDataGroup(0).NumberOfDataPoints - 1))
            End If

            ' When SPCSerial is set, the point whose Name equals this item's serial is selected by
            ' calling the click handler with a one-item list. Only the first match is used, and
            ' nothing is selected if no point matches.
            If Not IsNothing(SPCSerial) Then
                If tmpChartType <> 2 Then
                    Dim h As Integer
                    For h = 0 To ChartX.GetDataGroup(0).GetAllDataPoints.Count - 1
                        If ChartX.GetDataGroup(0).GetDataPoint(h).Name = SPCSerial(Index) Then
                            Dim iList As New Collections.ArrayList
                            iList.Add(ChartX.GetDataGroup(0).GetDataPoint(h))
                            Call ChartX_DataPointClicked(sender, e, iList)
                            Exit For
                        End If
                    Next
                Else
                    Dim h As Integer
                    For h = 0 To ChartT.GetDataGroup(0).GetAllDataPoints.Count - 1
                        If ChartT.GetDataGroup(0).GetDataPoint(h).Name = SPCSerial(Index) Then
                            Dim iList As New Collections.ArrayList
                            iList.Add(ChartT.GetDataGroup(0).GetDataPoint(h))
                            Call ChartT_DataPointClicked(sender, e, iList)
                            Exit For
                        End If
                    Next
                End If
            Else  'Add for Diselect Confilct,20110519
                ' With no serial to look for, the newest point is selected through the same
                ' handler path.
                Dim iList As New Collections.ArrayList
                If tmpChartType <> 2 Then
                    iList.Add(ChartX.GetDataGroup(0).GetDataPoint(ChartX.GetDataGroup(0).GetAllDataPoints.Count - 1))
                    Call ChartX_DataPointClicked(sender, e, iList)
                Else
                    iList.Add(ChartT.GetDataGroup(0).GetDataPoint(ChartT.GetDataGroup(0).GetAllDataPoints.Count - 1))
                    Call ChartT_DataPointClicked(sender, e, iList)
                End If
            End If
        End If

        Cursor.Current = Cursors.Default
    End Sub

    Private Sub mnuSaveGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveGraph.Click
        Dim fileSave As New SaveFileDialog
        fileSave.RestoreDirectory = True
        fileSave.Filter = "JPeg Image|*.jpg|Bitmap Image|*.bmp|Gif Image|*.gif"
        fileSave.Title = "Save an Image File"
        fileSave.ShowDialog()

        ' FileName stays empty when the dialog is cancelled, so nothing is captured or written.
        If fileSave.FileName <> "" Then
            Try
                Cursor.Current = Cursors.WaitCursor
                ' Pending window messages are processed here so the form can repaint after the
                ' dialog closes and before the screen is captured.
                Application.DoEvents()
                funCaptureScreen()

                Using fsSave As System.IO.FileStream = fileSave.OpenFile
                    ' FilterIndex is 1-based and follows the order of the Filter string: 1 is
                    ' JPEG, 2 is BMP, 3 is GIF.
                    Select Case fileSave.FilterIndex
                        Case 1
                            memoryImage.Save(fsSave, Drawing.Imaging.ImageFormat.Jpeg)
                        Case 2
                            memoryImage.Save(fsSave, Drawing.Imaging.ImageFormat.Bmp)
                        Case 3
                            memoryImage.Save(fsSave, Drawing.Imaging.ImageFormat.Gif)
                    End Select
                End Using
                Cursor.Current = Cursors.Default
                MsgBox("Save Chart OK!")
            Catch ex As Exception
                ' Any failure in the capture or the write is shown through ExceptionManager with a
                ' fixed code, and the Finally block restores the cursor.
                ExceptionManager.iMESShowDialog("0000-899999", ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, ExceptionManager.UserErrorDefaultButton.Button1, "")
            Finally
                Cursor.Current = Cursors.Default
            End Try
        End If
    End Sub
End Class
