' Sends a window of control-chart samples to the server's QC chart rule check and applies the
' result to the charts and to shared violation state. funChkQCChartRule joins the trend, X-bar and
' range series into pipe-separated XML parameters and calls wsSPC.ExecuteQCChartRuleCheck. For
' each flagged result row it calls funMarkDataPoint to tag the matching chart point. For rows in
' the final window it also appends text to strRuleMsg, escalates strRuleAction and records
' violation IDs in dtViolation through funAddViolationData. Those three fields build up across
' calls and are not reset here. A scroll on the trend chart moves the range and X-bar charts to
' the same location.
Option Explicit On
Option Strict Off
Imports caltaTia
Imports obraNix
Imports iMESException
Imports iMESExceptionManager
Imports iMESMainMenu.iMESMainMenu
Imports System.IO

Partial Public Class iMESOnlineControlChartControl
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

#End Region

#Region " Common Variables Define "

    ' ChartType：0-R chart 1-S chart 2-Rm chart

#End Region

#Region " Functions Define "
    ''' <summary>
    ''' Checks samples intDataStart to intDataEnd, both 1-based and inclusive, against the server's
    ''' chart rules. Trend values are indexed per measurement, so the window covers slots
    ''' (intDataStart-1)*intSampleSize through intDataEnd*intSampleSize-1, while X-bar and range
    ''' values are indexed per sample. Chart points are marked whatever LastFlag is. Messages, rule
    ''' actions and violation rows are produced only when LastFlag is set. No result value is
    ''' assigned, and failures are shown in a dialog.
    ''' </summary>
    Private Function funChkQCChartRule(ByVal intDataStart As Integer, ByVal intDataEnd As Integer, ByVal StartTime As Date _
                                        , ByVal LastFlag As Boolean, Optional ByVal CompNo As String = "" _
                                        , Optional ByVal SpecLineType As Integer = -999, Optional ByVal FactorSerial As String = "Null")

        Dim dtData As DataTable
        Dim strDataGroup As String
        Dim xmlServerReturn As New Xml.XmlDocument
        Dim XReader As StringReader
        Dim strServerReturn, strXML_Identity, strXML_Content, strXML_Request As String
        Dim intPos As Integer

        Dim intNowType As Short
        Dim intDataCount, intDataIndex, intLastIndex As Long
        Dim DS As New DataSet
        Dim strErrorCode, strMsg() As String
        Dim strMsgA, strMsgB, strMsgC As New System.Text.StringBuilder
        Dim intStart As Integer
        Dim tmpMsg As String
        Dim bMarkStart, bMarkEnd As Boolean

        strXML_Identity = CombineXMLIdentity(gComputerName, gUserNo, Now())

        strMsgA.Append(CombineXMLParameter("factorserial", "FactorSerial", "String", FactorSerial, ""))
        strMsgA.Append(CombineXMLParameter("charttype", "ChartType", "String", tmpChartType, ""))

        strMsgA.Append(CombineXMLParameter("starttime", "StartTime", "Date", StartTime, ""))
        strMsgA.Append(CombineXMLParameter("speclinetype", "SpecLineType", "String", SpecLineType, ""))
        strMsgA.Append(CombineXMLParameter("samplesize", "SampleSize", "String", intSampleSize, ""))
        ' Trend Data
        intLastIndex = (intDataStart - 1) * intSampleSize
        ' Example: intDataStart=3, intDataEnd=4, intSampleSize=5 sends trend slots 10 to 19.
        ' Values and their real-value flags are joined in the same order, so they pair up by
        ' position. A slot whose intRealValue is 0 is flagged 0.
        strMsgB.Length = 0
        strMsgB.Append(dblTValue(intLastIndex))
        strMsgC.Append(IIf(intRealValue(intLastIndex) = 0, "0", "1"))
        For intDataIndex = intLastIndex + 1 To intDataEnd * intSampleSize - 1
            strMsgB.Append("|" & dblTValue(intDataIndex))
            strMsgC.Append("|" & IIf(intRealValue(intDataIndex) = 0, "0", "1"))
        Next
        strMsgA.Append(CombineXMLParameter("trend", "Trend", "String", strMsgB.ToString, ""))
        strMsgA.Append(CombineXMLParameter("trendrealvalue", "TrendRealValue", "String", strMsgC.ToString, ""))

        ' X-Bar Data
        If tmpChartType <> 2 Then
            ' X-bar values are sent only for R and S charts, one per sample, over the same sample
            ' window as the trend.
            intLastIndex = intDataStart - 1
            strMsgB.Length = 0
            strMsgB.Append(dblXValue(intLastIndex))
            For intDataIndex = intLastIndex + 1 To intDataEnd - 1
                strMsgB.Append("|" & dblXValue(intDataIndex))
            Next
            strMsgA.Append(CombineXMLParameter("xbar", "Xbar", "String", strMsgB.ToString, ""))
        End If

        ' R Data
        If tmpChartType <> 2 Then
            intLastIndex = intDataStart - 1
            strMsgB.Length = 0
            strMsgB.Append(dblRValue(intLastIndex))
            For intDataIndex = intLastIndex + 1 To intDataEnd - 1
                strMsgB.Append("|" & dblRValue(intDataIndex))
            Next
        Else
            strMsgB.Length = 0
            ' The Rm series is sent starting one sample earlier (index intDataStart-2), and a
            ' negative index is skipped. Example: intDataStart=3, intDataEnd=4 sends indices 1 and
            ' 2. intDataStart=1, intDataEnd=2 sends only index 0.
            For intDataIndex = intDataStart - 2 To intDataEnd - 2
                If intDataIndex >= 0 Then
                    If strMsgB.Length > 0 Then
                        strMsgB.Append("|" & dblRValue(intDataIndex))
                    Else
                        strMsgB.Append(dblRValue(intDataIndex))
                    End If
                End If
            Next
        End If
        ' Graph can be empty only on the Rm path, when intDataEnd is 1, and is then left out of
        ' the request.
        If strMsgB.Length > 0 Then strMsgA.Append(CombineXMLParameter("graph", "Graph", "String", strMsgB.ToString, ""))

        strXML_Content = strMsgA.ToString

        strXML_Request = CombineXMLRequest(strXML_Identity, strXML_Content)

        Try
            'Submit to Server
            Using websrv_srm As New wsInvoke.wsInvoke
                websrv_srm.Url = LocalizeWebService(websrv_srm.Url.ToString, False)
                websrv_srm.EnableDecompression = True
                ' invokeSrv_DataSet fills DS with the result tables and returns an XML status
                ' document, which is parsed next.
                strServerReturn = websrv_srm.invokeSrv_DataSet("wsSPC.ExecuteQCChartRuleCheck", _
                    strXML_Request, DS)
            End Using

            xmlServerReturn.LoadXml(strServerReturn)

            ' On success at least one table must come back. Otherwise a message is shown and the
            ' function exits without marking anything.
            If ChkExecutionSuccess(xmlServerReturn) Then
                'Return message, Handle data returned.
                If DS.Tables.Count = 0 OrElse DS.Tables(0) Is Nothing Then
                    MsgBox(ChgTranslateName_Msg("0000-203006", "Get Rule Check Result fail !"), MsgBoxStyle.Exclamation, Me.Text)
                    Exit Function
                End If

                ' One pass per result group. intPos is the chart code stored with each violation
                ' row: 0 trend, 1 X-bar, 2 R, 3 S, 4 Rm. A missing XbarData or GraphData table is
                ' skipped.
                For intNowType = 0 To 2 'Trend, XBar, Graophy
                    tmpMsg = ""
                    Select Case intNowType
                        Case 0  'Trend
                            dtData = DS.Tables("TrendData")
                            strDataGroup = "[Trend]"
                            intPos = 0
                        Case 1  'X-Bar
                            dtData = DS.Tables("XbarData")
                            strDataGroup = "[X-Bar]"
                            If dtData Is Nothing Then Continue For
                            intPos = 1
                        Case 2  'Graphy
                            dtData = DS.Tables("GraphData")
                            If dtData Is Nothing Then Continue For
                            If tmpChartType = 0 Then
                                strDataGroup = "[R-Chart]"
                                intPos = 2
                            End If
                            If tmpChartType = 1 Then
                                strDataGroup = "[S-Chart]"
                                intPos = 3
                            End If
                            If tmpChartType = 2 Then
                                strDataGroup = "[Rm-Chart]"
                                intPos = 4
                            End If
                    End Select

                    ' Only rows with Result greater than 0 are violations. The Result value later
                    ' chooses the rule action.
                    For intDataIndex = 0 To dtData.Rows.Count - 1
                        If dtData.Rows(intDataIndex)("Result") > 0 Then
                            If intNowType = 0 Then
                                ' Trend result rows line up with the submitted slots, so row i
                                ' marks slot (intDataStart-1)*intSampleSize+i. With the example
                                ' above, row 0 marks trend point 10. Each call marks a single
                                ' point (MarkCount 1).
                                funMarkDataPoint(dtData.Rows(intDataIndex)("RuleViolate"), intNowType, (intDataStart - 1) * intSampleSize + intDataIndex, 1)
                            Else
                                ' When intDataStart>1, Rm rows start one sample earlier, matching
                                ' the Graph series sent above, so row i maps to intDataStart-2+i.
                                ' At intDataStart=1 no earlier sample was sent, and the normal
                                ' offset applies.
                                If tmpChartType = 2 And intDataStart > 1 Then
                                    funMarkDataPoint(dtData.Rows(intDataIndex)("RuleViolate"), intNowType, intDataStart - 2 + intDataIndex, 1)
                                Else
                                    funMarkDataPoint(dtData.Rows(intDataIndex)("RuleViolate"), intNowType, intDataStart - 1 + intDataIndex, 1)

                                End If
                            End If

                            ' intStart stays -1 for X-bar and range rows, so their violation rows
                            ' carry SerialNo -1.
                            bMarkStart = False
                            bMarkEnd = True
                            intStart = -1

                            Select Case intNowType
                                Case 0 'Trend
                                    If LastFlag Then
                                        ' On the last window, only the final sample's measurements
                                        ' are reported, and of those only the first intColCount.
                                        ' Example: 25 rows, intSampleSize 5, intColCount 3: rows
                                        ' 20 to 24 set bMarkStart and rows 23 and 24 clear
                                        ' bMarkEnd. So rows 20, 21 and 22 are reported, with
                                        ' intStart 1, 2 and 3.
                                        intStart = intDataIndex - (dtData.Rows.Count - intSampleSize) + 1
                                        If (intDataIndex > dtData.Rows.Count - intSampleSize - 1) Then
                                            bMarkStart = True
                                            If intDataIndex > dtData.Rows.Count - intSampleSize + intColCount - 1 Then
                                                bMarkEnd = False
                                            End If
                                        End If
                                    End If
                                Case Else
                                    ' For X-bar and range, only the last row (the newest sample)
                                    ' is reported, and only on the last window.
                                    If LastFlag And intDataIndex = dtData.Rows.Count - 1 Then bMarkStart = True
                            End Select

                            If bMarkStart And bMarkEnd Then
                                If tmpMsg = "" Then
                                    tmpMsg = strQCItemNo & ":" & strQCItemName & vbCrLf & _
                                             strDataGroup & " Value: " & dtData.Rows(intDataIndex)("Value") & " Rule: " & dtData.Rows(intDataIndex)("RuleViolate")
                                Else
                                    tmpMsg = tmpMsg & vbCrLf & strQCItemNo & ":" & strQCItemName & vbCrLf & _
                                             strDataGroup & " Value: " & dtData.Rows(intDataIndex)("Value") & " Rule: " & dtData.Rows(intDataIndex)("RuleViolate")
                                End If

                                ' strRuleAction only escalates, in the order Hold (1), Alert (4),
                                ' Wait (2), Warning (3). A result never replaces a higher action
                                ' already set, including one left from an earlier call. Example:
                                ' results 3 then 4 give Warning, then Alert, and a later 2 leaves
                                ' Alert.
                                If dtData.Rows(intDataIndex)("Result") = 1 Then
                                    strRuleAction = "Hold"
                                Else
                                    If dtData.Rows(intDataIndex)("Result") = 4 AndAlso strRuleAction <> "Hold" Then
                                        strRuleAction = "Alert"
                                    Else
                                        If dtData.Rows(intDataIndex)("Result") = 2 AndAlso strRuleAction <> "Hold" AndAlso strRuleAction <> "Alert" Then
                                            strRuleAction = "Wait"
                                        Else
                                            If dtData.Rows(intDataIndex)("Result") = 3 AndAlso strRuleAction <> "Hold" AndAlso strRuleAction <> "Alert" AndAlso strRuleAction <> "Wait" Then
                                                strRuleAction = "Warning"
                                            End If
                                        End If
                                    End If
                                End If
                                ' funAddViolationData begin
                                If dtData.Rows(intDataIndex)("ViolationID") <> "" Then
                                    ' ViolationID may hold several IDs joined by "|". Each ID
                                    ' becomes its own row in dtViolation with the same chart code
                                    ' and intStart.
                                    strMsg = dtData.Rows(intDataIndex)("ViolationID").ToString.Split("|"c)
                                    For intDataCount = 0 To strMsg.Length - 1
                                        funAddViolationData(strQCItemNo, intPos, intStart, strMsg(intDataCount), CompNo)
                                    Next
                                End If
                                ' funAddViolationData end
                            End If
                        End If
                    Next
                    ' Each group's text is prefixed with CompNo and joined to earlier entries in
                    ' strRuleMsg by a line break.
                    If tmpMsg <> "" Then
                        strRuleMsg = IIf(strRuleMsg = "", "", strRuleMsg & vbCrLf) & CompNo & tmpMsg
                    End If
                Next intNowType
            Else
                ' handle error message
                ExceptionManager.iMESShowDialog(GetExceptionCode(xmlServerReturn), GetExceptionSysMsg(xmlServerReturn), GetExceptionStack(xmlServerReturn), MessageBoxButtons.OK, MessageBoxIcon.Warning, ExceptionManager.UserErrorDefaultButton.OK, "")
            End If

        Catch ex As MESException
            ExceptionManager.iMESShowDialog(ex.ErrorCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Warning, ExceptionManager.UserErrorDefaultButton.OK, "")
        Catch ex As Exception
            ' Other errors, such as a failed web call or an unparsable status document, are shown
            ' under a fixed general code.
            ExceptionManager.iMESShowDialog("0000-899999", ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Warning, ExceptionManager.UserErrorDefaultButton.OK, "")
        Finally
            xmlServerReturn = Nothing
            XReader = Nothing
            DS = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Appends one violation row to dtViolation and does nothing when that table is not set.
    ''' curSPCID is the chart code (0 trend, 1 X-bar, 2 R, 3 S, 4 Rm). curSerialNo is the position
    ''' within the final sample, or -1, as passed by funChkQCChartRule.
    ''' </summary>
    Private Sub funAddViolationData(ByVal curQCItemNo As String, ByVal curSPCID As Integer _
                                    , ByVal curSerialNo As Integer, ByVal curViolationID As String _
                                    , Optional ByVal curComponentNo As String = "Null")

        Dim drCur As DataRow

        If IsNothing(dtViolation) Then Exit Sub

        drCur = dtViolation.NewRow
        drCur("QCItemNo") = curQCItemNo
        ' ComponentNo is written only when the table has that column and the value is not the
        ' literal "Null". funChkQCChartRule passes its own CompNo, whose default is an empty
        ' string, so in that case an empty ComponentNo is still written.
        If dtViolation.Columns.Contains("ComponentNo") AndAlso curComponentNo <> "Null" Then
            drCur("ComponentNo") = curComponentNo
        End If
        drCur("SPCID") = curSPCID
        drCur("SerialNo") = curSerialNo
        drCur("ViolationID") = curViolationID

        dtViolation.Rows.Add(drCur)
    End Sub

    ''' <summary>
    ''' Tags chart points with rule numbers and switches them to a rule figure. SPCID picks the
    ''' group: 0 trend, 1 X-bar, 2 range. Starting at LastIndex, it walks backwards over MarkCount
    ''' points and stops after index 0. Example: LastIndex 7, MarkCount 3 marks points 7, 6 and 5.
    ''' </summary>
    Private Sub funMarkDataPoint(ByVal RuleNoSet As String, ByVal SPCID As Integer _
                                 , ByVal LastIndex As Integer, ByVal MarkCount As Integer)

        Dim tmpNote As caltaTia.Note
        Dim intDataIndex, intRuleIndex, intNoteIndex As Integer
        Dim strRuleNoArr() As String
        Dim bExisted, bUpdate As Boolean

        ' RuleNoSet holds rule numbers joined by "|", and each one becomes a separate note.
        strRuleNoArr = Split(RuleNoSet, "|")

        If strRuleNoArr.Length <= 0 Then Exit Sub

        ' A negative LastIndex marks nothing.
        If LastIndex < 0 Then Exit Sub

        intDataIndex = LastIndex

        Select Case SPCID  'ChartType : 0-[Trend] 1-[X-Bar] 2-[Graphy]
            Case 0     'Trend
                Do
                    bUpdate = True
                    ' Points drawn with "SystemFigure" still get rule notes but keep their figure.
                    If tmpTrendDataGroup.GetDataPoint(intDataIndex).FigureName = "SystemFigure" Then bUpdate = False
                    For intRuleIndex = 0 To strRuleNoArr.Length - 1
                        bExisted = False
                        For intNoteIndex = 0 To tmpTrendDataGroup.GetDataPoint(intDataIndex).NoteCount - 1
                            ' A rule note is added only if the point has no "Rule" note with the
                            ' same number, compared case-insensitively. This way, checking
                            ' overlapping windows again does not duplicate notes.
                            If (tmpTrendDataGroup.GetDataPoint(intDataIndex).FindNote(intNoteIndex).Name = "Rule") And _
                               (StrComp(tmpTrendDataGroup.GetDataPoint(intDataIndex).FindNote(intNoteIndex).Description, strRuleNoArr(intRuleIndex), vbTextCompare) = 0) Then
                                bExisted = True
                                Exit For
                            End If
                        Next intNoteIndex

                        If Not (bExisted) Then
                            tmpNote = New caltaTia.Note
                            tmpNote.Name = "Rule"
                            tmpNote.Description = strRuleNoArr(intRuleIndex)
                            tmpTrendDataGroup.GetDataPoint(intDataIndex).AddNotes(tmpNote)
                            tmpNote = Nothing
                        End If
                        If bUpdate Then
                            tmpTrendDataGroup.GetDataPoint(intDataIndex).FigureName = "RuleTrendFigure"
                        End If
                    Next
                    intDataIndex = intDataIndex - 1
                Loop Until intDataIndex = LastIndex - MarkCount Or intDataIndex < 0

            Case 1      'XBar
                Do
                    For intRuleIndex = 0 To strRuleNoArr.Length - 1
                        bExisted = False
                        For intNoteIndex = 0 To tmpXBarDataGroup.GetDataPoint(intDataIndex).NoteCount - 1
                            If (tmpXBarDataGroup.GetDataPoint(intDataIndex).FindNote(intNoteIndex).Name = "Rule") And _
                               (StrComp(tmpXBarDataGroup.GetDataPoint(intDataIndex).FindNote(intNoteIndex).Description, strRuleNoArr(intRuleIndex), vbTextCompare) = 0) Then
                                bExisted = True
                                Exit For
                            End If
                        Next intNoteIndex
                        If Not (bExisted) Then
                            tmpNote = New caltaTia.Note
                            tmpNote.Name = "Rule"
                            tmpNote.Description = strRuleNoArr(intRuleIndex)
                            tmpXBarDataGroup.GetDataPoint(intDataIndex).AddNotes(tmpNote)
                            tmpNote = Nothing
                        End If
                        ' Only points still in the plain X-bar figure are switched; any other
                        ' figure is kept.
                        If tmpXBarDataGroup.GetDataPoint(intDataIndex).FigureName = "XBarFigure" Then
                            tmpXBarDataGroup.GetDataPoint(intDataIndex).FigureName = "RuleXBarFigure"
                        End If
                    Next
                    intDataIndex = intDataIndex - 1
                Loop Until intDataIndex = LastIndex - MarkCount Or intDataIndex < 0
            Case 2      'Graphy
                Do
                    For intRuleIndex = 0 To strRuleNoArr.Length - 1
                        bExisted = False
                        For intNoteIndex = 0 To tmpRangeDataGroup.GetDataPoint(intDataIndex).NoteCount - 1
                            If (tmpRangeDataGroup.GetDataPoint(intDataIndex).FindNote(intNoteIndex).Name = "Rule") And _
                               (StrComp(tmpRangeDataGroup.GetDataPoint(intDataIndex).FindNote(intNoteIndex).Description, strRuleNoArr(intRuleIndex), vbTextCompare) = 0) Then
                                bExisted = True
                                Exit For
                            End If
                        Next intNoteIndex
                        If Not (bExisted) Then
                            tmpNote = New caltaTia.Note
                            tmpNote.Name = "Rule"
                            tmpNote.Description = strRuleNoArr(intRuleIndex)
                            tmpRangeDataGroup.GetDataPoint(intDataIndex).AddNotes(tmpNote)
                            tmpNote = Nothing
                        End If
                        ' Range points are switched to the rule figure whatever their current
                        ' figure is.
                        tmpRangeDataGroup.GetDataPoint(intDataIndex).FigureName = "RuleGraphFigure"
                    Next
                    intDataIndex = intDataIndex - 1
                Loop Until intDataIndex = LastIndex - MarkCount Or intDataIndex < 0
        End Select
    End Sub
#End Region

#Region " Events Define "

    ''' <summary>
    ''' Keeps the range and X-bar charts scrolled to the same location as the trend chart.
    ''' </summary>
    Private Sub ChartT_ChartScroll(ByVal sender As Object, ByVal e As System.EventArgs, ByVal LocationX As Integer, ByVal LocationY As Integer) Handles ChartT.ChartScroll
        ChartR.ChartLocation(LocationX, LocationY)
        ChartX.ChartLocation(LocationX, LocationY)
    End Sub

#End Region

End Class
