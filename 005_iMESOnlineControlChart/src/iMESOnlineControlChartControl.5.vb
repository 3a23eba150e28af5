' Builds and annotates the three SPC charts of the control: ChartT (individual points), ChartX
' (subgroup points) and ChartR (range-type points). funInitialStandardFigure registers the named
' point figures, and funDrawHorizontalLines adds the spec and control limit lines to those charts,
' one row at a time, through funAddHorizontalLine. For a chosen point, MapPointFlagged marks the
' related points on every chart. MapPointDetail then writes lot, value and rule text for them into
' RichTextBox1, RichTextBox2 and RichTextBox3 through the funDrawClickPoint_* methods. Those
' methods share the class fields drSelA and strMessage as scratch state. funSaveGraphToWS captures
' the control as a JPEG and uploads it through the wsInvoke web service.
Imports caltaTia
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D

Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win

Partial Public Class iMESOnlineControlChartControl
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Adds limit lines from each row in drData to the chart picked by the row's SPCID. SPCID 0
    ''' goes to ChartT, 1 goes to ChartX (only when tmpChartType is not 2), and 2, 3 or 4 go to
    ''' ChartR; any other SPCID is skipped. SpecLineType 0 adds both US and LS, 1 adds only US, 2
    ''' adds only LS, and any other value adds neither. UCL, CL and LCL are added in every handled
    ''' case.
    ''' </summary>
    Private Sub funDrawHorizontalLines(ByRef SpecLineType As Integer, ByRef drData() As DataRow, ByVal XAxisValue As Integer)
        Dim count As Integer = 0, total As Integer
        ' A Nothing array returns at once; an empty array gives total = -1, so the loop does not
        ' run.
        If drData Is Nothing Then Exit Sub
        total = drData.Length - 1
        For count = 0 To total
            Select Case drData(count).Item("SPCID")
                ' ChartT holds one point per sample, so the subgroup position is turned into the X
                ' of the subgroup's first sample. For example, XAxisValue 3 with intSampleSize 5
                ' gives (3-1)*5+1 = 11.
                Case 0
                    If SpecLineType = 0 Or SpecLineType = 1 Then
                        If Not IsDBNull(drData(count).Item("US")) Then
                            funAddHorizontalLine(CType(drData(count).Item("US"), String), CInt(XAxisValue - 1) * intSampleSize + 1, ChartT.GetHorizontalLines("US"))
                        Else
                            ' A DBNull limit is passed as the sentinel -999 rather than skipped.
                            ' funAddHorizontalLine still adds a line at this X but hides it, so
                            ' each group keeps one entry per subgroup.
                            funAddHorizontalLine(-999, CInt(XAxisValue - 1) * intSampleSize + 1, ChartT.GetHorizontalLines("US"))
                        End If
                    End If
                    If SpecLineType = 0 Or SpecLineType = 2 Then
                        If Not IsDBNull(drData(count).Item("LS")) Then
                            funAddHorizontalLine(CType(drData(count).Item("LS"), String), CInt(XAxisValue - 1) * intSampleSize + 1, ChartT.GetHorizontalLines("LS"))
                        Else
                            funAddHorizontalLine(-999, CInt(XAxisValue - 1) * intSampleSize + 1, ChartT.GetHorizontalLines("LS"))
                        End If
                    End If
                    If Not IsDBNull(drData(count).Item("UCL")) Then
                        funAddHorizontalLine(CType(drData(count).Item("UCL"), String), CInt(XAxisValue - 1) * intSampleSize + 1, ChartT.GetHorizontalLines("UCL"))
                    Else
                        funAddHorizontalLine(-999, CInt(XAxisValue - 1) * intSampleSize + 1, ChartT.GetHorizontalLines("UCL"))
                    End If
                    If Not IsDBNull(drData(count).Item("CL")) Then
                        funAddHorizontalLine(CType(drData(count).Item("CL"), String), CInt(XAxisValue - 1) * intSampleSize + 1, ChartT.GetHorizontalLines("CL"))
                    Else
                        funAddHorizontalLine(-999, CInt(XAxisValue - 1) * intSampleSize + 1, ChartT.GetHorizontalLines("CL"))
                    End If
                    If Not IsDBNull(drData(count).Item("LCL")) Then
                        funAddHorizontalLine(CType(drData(count).Item("LCL"), String), CInt(XAxisValue - 1) * intSampleSize + 1, ChartT.GetHorizontalLines("LCL"))
                    Else
                        funAddHorizontalLine(-999, CInt(XAxisValue - 1) * intSampleSize + 1, ChartT.GetHorizontalLines("LCL"))
                    End If
                Case 1
                    ' In chart type 2 the X chart is not used. funInitialStandardFigure creates no
                    ' ChartX figures in that mode either.
                    If tmpChartType <> 2 Then
                        If SpecLineType = 0 Or SpecLineType = 1 Then
                            If Not IsDBNull(drData(count).Item("US")) Then
                                funAddHorizontalLine(CType(drData(count).Item("US"), String), XAxisValue, ChartX.GetHorizontalLines("US"))
                            Else
                                funAddHorizontalLine(-999, XAxisValue, ChartX.GetHorizontalLines("US"))
                            End If
                        End If
                        If SpecLineType = 0 Or SpecLineType = 2 Then
                            If Not IsDBNull(drData(count).Item("LS")) Then
                                funAddHorizontalLine(CType(drData(count).Item("LS"), String), XAxisValue, ChartX.GetHorizontalLines("LS"))
                            Else
                                funAddHorizontalLine(-999, XAxisValue, ChartX.GetHorizontalLines("LS"))
                            End If
                        End If
                        If Not IsDBNull(drData(count).Item("UCL")) Then
                            funAddHorizontalLine(CType(drData(count).Item("UCL"), String), XAxisValue, ChartX.GetHorizontalLines("UCL"))
                        Else
                            funAddHorizontalLine(-999, XAxisValue, ChartX.GetHorizontalLines("UCL"))
                        End If
                        If Not IsDBNull(drData(count).Item("CL")) Then
                            funAddHorizontalLine(CType(drData(count).Item("CL"), String), XAxisValue, ChartX.GetHorizontalLines("CL"))
                        Else
                            funAddHorizontalLine(-999, XAxisValue, ChartX.GetHorizontalLines("CL"))
                        End If
                        If Not IsDBNull(drData(count).Item("LCL")) Then
                            funAddHorizontalLine(CType(drData(count).Item("LCL"), String), XAxisValue, ChartX.GetHorizontalLines("LCL"))
                        Else
                            funAddHorizontalLine(-999, XAxisValue, ChartX.GetHorizontalLines("LCL"))
                        End If
                    End If
                ' SPCID 2, 3 and 4 all share ChartR and use the plain subgroup X, with no
                ' sample-size scaling.
                Case 2, 3, 4
                    If SpecLineType = 0 Or SpecLineType = 1 Then
                        If Not IsDBNull(drData(count).Item("US")) Then
                            funAddHorizontalLine(CType(drData(count).Item("US"), String), XAxisValue, ChartR.GetHorizontalLines("US"))
                        Else
                            funAddHorizontalLine(-999, XAxisValue, ChartR.GetHorizontalLines("US"))
                        End If
                    End If
                    If SpecLineType = 0 Or SpecLineType = 2 Then
                        If Not IsDBNull(drData(count).Item("LS")) Then
                            funAddHorizontalLine(CType(drData(count).Item("LS"), String), XAxisValue, ChartR.GetHorizontalLines("LS"))
                        Else
                            funAddHorizontalLine(-999, XAxisValue, ChartR.GetHorizontalLines("LS"))
                        End If
                    End If
                    If Not IsDBNull(drData(count).Item("UCL")) Then
                        funAddHorizontalLine(CType(drData(count).Item("UCL"), String), XAxisValue, ChartR.GetHorizontalLines("UCL"))
                    Else
                        funAddHorizontalLine(-999, XAxisValue, ChartR.GetHorizontalLines("UCL"))
                    End If
                    If Not IsDBNull(drData(count).Item("CL")) Then
                        funAddHorizontalLine(CType(drData(count).Item("CL"), String), XAxisValue, ChartR.GetHorizontalLines("CL"))
                    Else
                        funAddHorizontalLine(-999, XAxisValue, ChartR.GetHorizontalLines("CL"))
                    End If
                    If Not IsDBNull(drData(count).Item("LCL")) Then
                        funAddHorizontalLine(CType(drData(count).Item("LCL"), String), XAxisValue, ChartR.GetHorizontalLines("LCL"))
                    Else
                        funAddHorizontalLine(-999, XAxisValue, ChartR.GetHorizontalLines("LCL"))
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Appends one HorizontalLine at (XAxisValue, YAxisValue) to the given group and returns no
    ''' value. An empty YAxisValue adds nothing. The value -999, which arrives converted to the
    ''' string "-999", adds a hidden line.
    ''' </summary>
    Private Function funAddHorizontalLine(ByVal YAxisValue As String, ByVal XAxisValue As Integer, ByVal tmpHorizontalLines As caltaTia.HorizontalLines)
        Dim tmpHorizontalLine As New caltaTia.HorizontalLine

        If YAxisValue <> "" Then
            ' TitleVisible is a group-wide setting and is overwritten on every call. The group's
            ' title therefore follows the last value added: hidden if that value was -999, shown
            ' otherwise.
            If YAxisValue = -999 Then
                tmpHorizontalLine.Visible = False
                tmpHorizontalLines.TitleVisible = False
            Else
                tmpHorizontalLines.TitleVisible = True
            End If
            tmpHorizontalLine.YAxisValue = YAxisValue
            tmpHorizontalLine.XAxisValue = XAxisValue
            tmpHorizontalLines.AddHorizontalLine(tmpHorizontalLine)
            ' The group holds the added line, so the local reference is dropped and a fresh
            ' HorizontalLine is built on each call.
            tmpHorizontalLine = Nothing
        End If

    End Function

    ''' <summary>
    ''' Rewrites RichTextBox1 with the details of one ChartX point. The lot header comes first, then
    ''' the point's number and value, then any "Rule" notes. Every exception is swallowed, so a
    ''' failed lookup or format just leaves the box partly filled.
    ''' </summary>
    Private Function funDrawClickPoint_XBar(ByVal tmpPoint As DataPoint)
        Dim X As Integer

        Try
            ' The box is cleared first, so the duplicate-header check below always finds no header
            ' and one header is written per call.
            RichTextBox1.Text = ""
            ' The point's Name is its SPCSerial and links the chart point back to its row in
            ' dsSPC. The result goes into the shared drSelA field, and only the first matching row
            ' is used.
            drSelA = dsSPC.Tables(strFactorOnLine).Select("SPCSerial='" + tmpPoint.Name + "'")
            If drSelA.Length <> 0 Then
                If RichTextBox1.Find("LotNo : " & drSelA(0)("LotNo")) < 0 Then
                    ' The header is two lines: the lot number, then CreateDate formatted as
                    ' yyyy/MM/dd HH:mm:ss. It is bolded by locating the just-appended text with
                    ' Find and selecting that span.
                    strMessage = "LotNo : " & drSelA(0)("LotNo") & Chr(13) & Format(drSelA(0)("CreateDate"), "yyyy/MM/dd HH:mm:ss").ToString() & Chr(13)

                    RichTextBox1.AppendText(strMessage)
                    RichTextBox1.Select(RichTextBox1.Find(strMessage), Len(strMessage))
                    RichTextBox1.SelectionFont = New Font("Times New Roman", 9, FontStyle.Bold)
                End If
            End If

            strMessage = "No." & CStr(tmpPoint.XAxisValue) & "  Value= " & CStr(tmpPoint.YAxisValue) & Chr(13)
            RichTextBox1.AppendText(strMessage)
            RichTextBox1.Select(RichTextBox1.Find(strMessage), Len(strMessage))
            RichTextBox1.SelectionFont = New Font("Times New Roman", 9, FontStyle.Underline)
            RichTextBox1.SelectionColor = Color.DarkBlue

            strMessage = ""
            ' Only notes named "Rule" are gathered, one line each. They are added as a single
            ' block so the whole block can be coloured red in one selection.
            For X = 0 To tmpPoint.NoteCount - 1
                If tmpPoint.FindNote(X).Name = "Rule" Then
                    strMessage = strMessage & "Rule: " & tmpPoint.FindNote(X).Description & Chr(13)
                End If
            Next
            If strMessage <> "" Then
                RichTextBox1.AppendText(strMessage)
                RichTextBox1.Select(RichTextBox1.Find(strMessage), Len(strMessage))
                RichTextBox1.SelectionFont = New Font("Times New Roman", 9, FontStyle.Regular)
                RichTextBox1.SelectionColor = Color.Red
            End If

        Catch
        End Try
    End Function


    ''' <summary>
    ''' Appends the details of one ChartT point to RichTextBox3 without clearing it, so repeated
    ''' calls build up a listing. MapPointFlagged clears the box, so calling it before
    ''' MapPointDetail starts a fresh listing.
    ''' </summary>
    Public Function funDrawClickPoint_Trend(ByVal tmpPoint As DataPoint)
        Dim X As Integer

        Try

            drSelA = dsSPC.Tables(strFactorOnLine).Select("SPCSerial='" + tmpPoint.Name + "'")
            If drSelA.Length <> 0 Then
                ' Checking for an existing "LotNo : " line makes several samples of the same lot
                ' share one header in the accumulated text.
                If RichTextBox3.Find("LotNo : " & drSelA(0)("LotNo")) < 0 Then
                    strMessage = "LotNo : " & drSelA(0)("LotNo") & Chr(13) & Format(drSelA(0)("CreateDate"), "yyyy/MM/dd HH:mm:ss").ToString() & Chr(13)

                    RichTextBox3.AppendText(strMessage)
                    RichTextBox3.Select(RichTextBox3.Find(strMessage), Len(strMessage))
                    RichTextBox3.SelectionFont = New Font("Times New Roman", 9, FontStyle.Bold)
                End If
            End If

            strMessage = "No." & CStr(tmpPoint.XAxisValue) & "  Value= " & CStr(tmpPoint.YAxisValue) & Chr(13)
            RichTextBox3.AppendText(strMessage)
            RichTextBox3.Select(RichTextBox3.Find(strMessage), Len(strMessage))
            RichTextBox3.SelectionFont = New Font("Times New Roman", 9, FontStyle.Underline)
            RichTextBox3.SelectionColor = Color.DarkBlue

            strMessage = ""
            ' Points drawn with the SystemFigure style get no rule lines. Only the header and the
            ' value line are written for them.
            If tmpPoint.FigureName <> "SystemFigure" Then
                For X = 0 To tmpPoint.NoteCount - 1
                    If tmpPoint.FindNote(X).Name = "Rule" Then
                        strMessage = strMessage & "Rule: " & tmpPoint.FindNote(X).Description & Chr(13)
                    End If
                Next
                If strMessage <> "" Then
                    RichTextBox3.AppendText(strMessage)
                    ' The rule block is selected by counting back from the end of the text rather
                    ' than with Find. This always targets the block just appended.
                    RichTextBox3.SelectionStart = RichTextBox3.TextLength - Len(strMessage)
                    RichTextBox3.SelectionLength = Len(strMessage)
                    RichTextBox3.SelectionFont = New Font("Times New Roman", 9, FontStyle.Regular)
                    RichTextBox3.SelectionColor = Color.Red
                End If
            End If

        Catch
        End Try
    End Function

    ''' <summary>
    ''' Same as funDrawClickPoint_XBar but for a ChartR point, written to RichTextBox2. The box is
    ''' cleared first, so it always shows only the latest point.
    ''' </summary>
    Private Function funDrawClickPoint_Range(ByVal tmpPoint As DataPoint)
        Dim X As Integer

        Try
            RichTextBox2.Text = ""
            drSelA = dsSPC.Tables(strFactorOnLine).Select("SPCSerial='" + tmpPoint.Name + "'")
            If drSelA.Length <> 0 Then
                If RichTextBox2.Find("LotNo : " & drSelA(0)("LotNo")) < 0 Then
                    strMessage = "LotNo : " & drSelA(0)("LotNo") & Chr(13) & Format(drSelA(0)("CreateDate"), "yyyy/MM/dd HH:mm:ss").ToString() & Chr(13)

                    RichTextBox2.AppendText(strMessage)
                    RichTextBox2.Select(RichTextBox2.Find(strMessage), Len(strMessage))
                    RichTextBox2.SelectionFont = New Font("Times New Roman", 9, FontStyle.Bold)
                End If
            End If

            strMessage = "No." & CStr(tmpPoint.XAxisValue) & "  Value= " & CStr(tmpPoint.YAxisValue) & Chr(13)
            RichTextBox2.AppendText(strMessage)
            RichTextBox2.Select(RichTextBox2.Find(strMessage), Len(strMessage))
            RichTextBox2.SelectionFont = New Font("Times New Roman", 9, FontStyle.Underline)
            RichTextBox2.SelectionColor = Color.DarkBlue

            strMessage = ""
            For X = 0 To tmpPoint.NoteCount - 1
                If tmpPoint.FindNote(X).Name = "Rule" Then
                    strMessage = strMessage & "Rule: " & tmpPoint.FindNote(X).Description & Chr(13)
                End If
            Next
            If strMessage <> "" Then
                RichTextBox2.AppendText(strMessage)
                RichTextBox2.Select(RichTextBox2.Find(strMessage), Len(strMessage))
                RichTextBox2.SelectionFont = New Font("Times New Roman", 9, FontStyle.Regular)
                RichTextBox2.SelectionColor = Color.Red
            End If

        Catch
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the web service reports the image saved. The control's on-screen
    ''' pixels are copied into a bitmap and written as a JPEG in the application's startup folder.
    ''' The file is read back into a byte array and sent with its name to wsSPC.SaveImage. Any
    ''' exception, including a missing QCChartBasis row, leaves the result False.
    ''' </summary>
    Private Function funSaveGraphToWS() As Boolean
        Dim grFrom, grTo As Graphics
        Dim bm As Bitmap
        Dim hdcDest, hdcSrc As IntPtr
        Dim fileName As String
        Dim fs As System.IO.FileStream
        Try
            ' The result starts as False, so every path that ends early or throws reports failure.
            funSaveGraphToWS = False
            grFrom = Me.CreateGraphics
            bm = New Bitmap(Me.Width, Me.Height, grFrom)

            grTo = Graphics.FromImage(bm)
            hdcSrc = grFrom.GetHdc
            hdcDest = grTo.GetHdc
            ' DoEvents lets pending paint messages run before the copy, so the capture reflects
            ' the current drawing.
            Application.DoEvents()
            If BitBlt(hdcDest, 0, 0, Me.ClientRectangle.Width, Me.ClientRectangle.Height, hdcSrc, 0, 0, 13369376) Then
                Application.DoEvents()
                grFrom.ReleaseHdc(hdcSrc)
                grTo.ReleaseHdc(hdcDest)
                ' The file name is the FactorSerial of the QCChartBasis row whose QCItemNo equals
                ' strQCItemNo. Indexing (0) throws when no row matches, which ends in the Catch
                ' with the result False.
                fileName = Me.dsSPC.Tables(strQCChartBasis).Select("QCItemNo='" + strQCItemNo + "'")(0)(CStr("FactorSerial")) & ".jpeg"
                bm.Save(System.Windows.Forms.Application.StartupPath & "\" & fileName, System.Drawing.Imaging.ImageFormat.Jpeg)
                fs = System.IO.File.Open(System.Windows.Forms.Application.StartupPath & "\" & fileName, IO.FileMode.Open, IO.FileAccess.Read)
                Dim Buffer(fs.Length - 1) As Byte
                fs.Read(Buffer, 0, fs.Length)

                Using ws As New iMESOnlineControlChart.wsInvoke.wsInvoke
                    ws.Url = LocalizeWebService(ws.Url.ToString, False)
                    ws.EnableDecompression = True
                    ' invokeSrv takes the service method name and an object array of arguments:
                    ' here the file name and the JPEG bytes.
                    If ws.invokeSrv("wsSPC.SaveImage", New Object() {fileName, Buffer}) Then
                        funSaveGraphToWS = True
                    End If
                End Using
                fs.Close()
                ' The local JPEG is deleted only after a successful upload, so a failed upload
                ' leaves the file in the startup folder.
                If funSaveGraphToWS Then
                    System.IO.File.Delete(System.Windows.Forms.Application.StartupPath & "\" & fileName)
                End If
            End If
        Catch ex As Exception

        Finally
            ' The stream and the graphics objects are released here whatever the outcome. Close on
            ' an already-closed FileStream has no further effect.
            If fs IsNot Nothing Then fs.Close()
            If grTo IsNot Nothing Then grTo.Dispose()
            If bm IsNot Nothing Then bm.Dispose()
            If grFrom IsNot Nothing Then grFrom.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Registers the named point styles on the charts. Points and checks elsewhere refer to these
    ''' names, for example "SystemFigure" in funDrawClickPoint_Trend. Each plain style has a "Rule"
    ''' counterpart that differs only in its first colour, red instead of white.
    ''' </summary>
    Private Sub funInitialStandardFigure()
        Try
            Dim tmpFigure As Figure
            ' The ChartX styles are skipped in chart type 2, matching funDrawHorizontalLines,
            ' which also skips ChartX in that mode.
            If tmpChartType <> 2 Then
                tmpFigure = New Figure("XBarFigure", Color.White.ToArgb, Color.Black.ToArgb, 1, Figure.FigureShape.ffsCircle)
                ChartX.AddFigure(tmpFigure)
                tmpFigure = Nothing
                tmpFigure = New Figure("RuleXBarFigure", Color.Red.ToArgb, Color.Black.ToArgb, 1, Figure.FigureShape.ffsCircle)
                ChartX.AddFigure(tmpFigure)
                tmpFigure = Nothing
                ' ERFFigure uses the ffsBarNone shape with an explicit 12 by 12 size, unlike the
                ' circle styles, which keep their default size.
                tmpFigure = New Figure("ERFFigure", Color.Red.ToArgb, Color.White.ToArgb, 1, Figure.FigureShape.ffsBarNone)
                tmpFigure.FigureSize = New Size(12, 12)
                ChartX.AddFigure(tmpFigure)
                tmpFigure = Nothing
            End If
            tmpFigure = New Figure("GraphFigure", Color.White.ToArgb, Color.Black.ToArgb, 1, Figure.FigureShape.ffsCircle)
            ChartR.AddFigure(tmpFigure)
            tmpFigure = Nothing
            tmpFigure = New Figure("RuleGraphFigure", Color.Red.ToArgb, Color.Black.ToArgb, 1, Figure.FigureShape.ffsCircle)
            ChartR.AddFigure(tmpFigure)
            tmpFigure = Nothing
            tmpFigure = New Figure("TrendFigure", Color.White.ToArgb, Color.Black.ToArgb, 1, Figure.FigureShape.ffsCircle)
            ChartT.AddFigure(tmpFigure)
            tmpFigure = Nothing
            tmpFigure = New Figure("RuleTrendFigure", Color.Red.ToArgb, Color.Black.ToArgb, 1, Figure.FigureShape.ffsCircle)
            ChartT.AddFigure(tmpFigure)
            tmpFigure = Nothing
            ' SystemFigure is registered only on ChartT, with a SkyBlue first colour.
            tmpFigure = New Figure("SystemFigure", Color.SkyBlue.ToArgb, Color.Black.ToArgb, 1, Figure.FigureShape.ffsCircle)
            ChartT.AddFigure(tmpFigure)
            tmpFigure = Nothing
        Catch ex As Exception
            MsgBox("Initail Standard Figures Error!", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Flags and redraws every chart point tied to point index pPIdx of the chart given by SPCID.
    ''' RichTextBox3 is cleared first, so a following MapPointDetail call fills it from empty. An
    ''' out-of-range index raises an exception, which is reported in a message box.
    ''' </summary>
    Private Sub MapPointFlagged(ByVal SPCID As Integer, ByVal pPIdx As Integer)

        Dim idx, StatIdx As Integer

        Try
            RichTextBox3.Text = ""
            If tmpChartType <> 2 Then
                ' When tmpChartType is not 2, SPCID 0 is a ChartT sample and flags only that
                ' point. Any other SPCID is treated as a subgroup and flags the same index on
                ' ChartX and ChartR.
                If SPCID = 0 Then
                    ChartT.GetDataGroup(0).GetDataPoint(pPIdx).Flagged = True
                    ChartT.DrawPoint(0, pPIdx)
                Else
                    ChartX.GetDataGroup(0).GetDataPoint(pPIdx).Flagged = True
                    ChartX.DrawPoint(0, pPIdx)
                    ChartR.GetDataGroup(0).GetDataPoint(pPIdx).Flagged = True
                    ChartR.DrawPoint(0, pPIdx)
                    ' A subgroup's samples on ChartT are the intSampleSize points ending at
                    ' (pPIdx+1)*intSampleSize-1. For example, pPIdx 2 with intSampleSize 5 gives
                    ' StatIdx 15 and flags ChartT points 10 to 14.
                    StatIdx = (pPIdx + 1) * intSampleSize
                    For idx = StatIdx - intSampleSize To StatIdx - 1
                        ChartT.GetDataGroup(0).GetDataPoint(idx).Flagged = True
                        ChartT.DrawPoint(0, idx)
                    Next
                End If
            Else
                ' In chart type 2, SPCID 4 links ChartR point pPIdx to the two ChartT points pPIdx
                ' and pPIdx+1. Any SPCID other than 4 or 0 flags nothing.
                If SPCID = 4 Then
                    ChartT.GetDataGroup(0).GetDataPoint(pPIdx).Flagged = True
                    ChartT.DrawPoint(0, pPIdx)
                    ChartT.GetDataGroup(0).GetDataPoint(pPIdx + 1).Flagged = True
                    ChartT.DrawPoint(0, pPIdx + 1)
                    ChartR.GetDataGroup(0).GetDataPoint(pPIdx).Flagged = True
                    ChartR.DrawPoint(0, pPIdx)
                ElseIf SPCID = 0 Then
                    ChartT.GetDataGroup(0).GetDataPoint(pPIdx).Flagged = True
                    ChartT.DrawPoint(0, pPIdx)
                End If

            End If
        Catch ex As System.Exception
            MsgBox("Flagged Map Points Error!", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the detail text for the same set of points that MapPointFlagged flags, using the same
    ''' SPCID and chart-type mapping. Subgroup clicks rewrite RichTextBox1 and RichTextBox2 and
    ''' append one entry per sample to RichTextBox3.
    ''' </summary>
    Private Sub MapPointDetail(ByVal SPCID As Integer, ByVal pPIdx As Integer)

        Dim idx, StatIdx As Integer

        Try
            If tmpChartType <> 2 Then
                If SPCID = 0 Then
                    Call funDrawClickPoint_Trend(ChartT.GetDataGroup(0).GetDataPoint(pPIdx))
                Else
                    Call funDrawClickPoint_XBar(ChartX.GetDataGroup(0).GetDataPoint(pPIdx))
                    Call funDrawClickPoint_Range(ChartR.GetDataGroup(0).GetDataPoint(pPIdx))
                    ' Uses the same index range as MapPointFlagged. RichTextBox3 therefore lists
                    ' each sample of the subgroup in order, with a lot header written once per
                    ' lot.
                    StatIdx = (pPIdx + 1) * intSampleSize
                    For idx = StatIdx - intSampleSize To StatIdx - 1
                        Call funDrawClickPoint_Trend(ChartT.GetDataGroup(0).GetDataPoint(idx))
                    Next
                End If
            Else
                If SPCID = 4 Then
                    Call funDrawClickPoint_Trend(ChartT.GetDataGroup(0).GetDataPoint(pPIdx))
                    ' The two ChartT entries are appended in order to RichTextBox3. The ChartR
                    ' call then replaces the contents of RichTextBox2.
                    Call funDrawClickPoint_Trend(ChartT.GetDataGroup(0).GetDataPoint(pPIdx + 1))
                    Call funDrawClickPoint_Range(ChartR.GetDataGroup(0).GetDataPoint(pPIdx))
                ElseIf SPCID = 0 Then
                    Call funDrawClickPoint_Trend(ChartT.GetDataGroup(0).GetDataPoint(pPIdx))
                End If

            End If

        Catch ex As System.Exception
            MsgBox("Show Detail Message of Map Points Error!", MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
