' Loads one QC item's online chart data from the SPC web service and fills the control's QC item
' grid. funLoadVarQCItemChartData clears dsSPC, copies the service's tables into it, and appends
' the in-memory test values from colTestValue as detail rows. funAddFactorLogOnline adds one
' factor row for each sample serial. frmVar_OnlineControlChart_test_Activated builds dtQCItem from
' the charted entries of dvQCItem, activates each matching grid row, and stores the rule action
' and message for each item. Flags shared across calls (blnNewData, blnViewChart, blncolTestValue,
' blnDtQCItemClear) decide which branch runs on the next activation.
Imports System.IO
Imports System.Text
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Xml

Imports Microsoft.VisualBasic

Imports iMESException.ExceptionManager
Imports iMESException.MESException
Imports System.Xml.XPath
Imports iMESWinFormUserControl.UserControlHandler
Imports iMESOnlineControlChart.wsInvoke
Imports Infragistics.Win.UltraWinGrid

Partial Public Class iMESOnlineControlChartControl
    Inherits System.Windows.Forms.UserControl

#Region " users defined vars "
#End Region



    Private Sub iMESOnlineControlChart_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub


    ''' <summary>
    ''' Runs on each activation, so the setup steps check state before changing it. The two branches
    ''' both rely on grid row j being the j-th dvQCItem entry whose ChartControl is not 0, which
    ''' holds because dtQCItem rows are added in that same order.
    ''' </summary>
    Public Sub frmVar_OnlineControlChart_test_Activated()

        Dim j As Integer, i As Integer, strMsg As String = ""

        gLanguageMode = gLanguageMode_Dll
        iugQCItem.obraNix.Text = ""
        iugQCItem.obraNix.DisplayLayout.GroupByBox.Hidden = True
        iugQCItem.obraNix.DisplayLayout.Override.CellClickAction = CellClickAction.CellSelect
        iugQCItem.obraNix.DisplayLayout.Override.ExpansionIndicator = ShowExpansionIndicator.Default
        iugQCItem.UserNo = gUserNo

        ' One-shot flag: the rows are dropped only once per request and the flag is then reset.
        If blnDtQCItemClear = True Then
            dtQCItem.Rows.Clear()
            blnDtQCItemClear = False
        End If

        ' The columns are added only if missing, because dtQCItem outlives a single activation and
        ' adding a column twice throws.
        If dtQCItem.Columns.Contains("QCItemNo") = False Then
            dtQCItem.Columns.Add("QCItemNo", Type.GetType("System.String"))
        End If

        If dtQCItem.Columns.Contains("QCItemName") = False Then
            dtQCItem.Columns.Add("QCItemName", Type.GetType("System.String"))
        End If

        iugQCItem.obraNix.DataSource = dtQCItem
        iugQCItemInControl = iugQCItem

        ' Replaying charts needs both grid rows and test values; an empty colTestValue leaves
        ' blnViewChart as it was.
        If dtQCItem.Rows.Count > 0 And Not colTestValue Is Nothing Then
            If colTestValue.Count > 0 Then blnViewChart = True
        End If


        If blnViewChart = True Then
            ' i walks every QC item, while j advances only for charted items, giving the grid row
            ' index; with ChartControl values 1,0,1, items 0 and 2 map to rows 0 and 1.
            For i = 0 To dvQCItem.Count - 1
                If dvQCItem.Item(i)("ChartControl") <> 0 Then
                    ugrRow = iugQCItem.obraNix.Rows(j)
                    ' Clearing first makes the next assignment a real change even when row j is
                    ' already the active row.
                    iugQCItem.obraNix.ActiveRow = Nothing
                    iugQCItem.obraNix.ActiveRow = ugrRow
                    ' strRuleAction is read right after the row is activated, so each item gets
                    ' the value the field holds at that moment.
                    RuleAction(i) = strRuleAction
                    j += 1
                End If
                ' Removing "$" means a message made only of "$" characters counts as empty and no
                ' box is shown.
                strMsg = Replace(strRuleMsg, "$", "")
                ' Messages are stored and shown only when DefMode is 0, and only for an item with a
                ' chart: the message of an item without one is still the last item's.
                If dvQCItem.Item(i)("ChartControl") <> 0 AndAlso strMsg <> "" AndAlso DefMode = 0 Then
                    RuleMsg(i) = strRuleMsg
                    MsgBox(ChgTranslateName_Msg("0000-000702", "(( " & RuleAction(i) & " )) QCItemNo: " & strQCItemNo & vbCrLf & strMsg), MsgBoxStyle.Exclamation)
                End If
            Next

            ' Reset so the next activation does not replay the messages again.
            blnViewChart = False

        ElseIf blnNewData = True Then
            ' These early exits leave blnNewData True, so a later activation tries again.
            If dvQCItem Is Nothing Then Exit Sub
            If dtFactor Is Nothing Then Exit Sub
            If colTestValue Is Nothing Then Exit Sub


            ' RuleAction and RuleMsg are indexed by the dvQCItem position, so the blnViewChart
            ' branch can only run safely after this branch has sized them for the current view.
            ReDim RuleAction(0 To dvQCItem.Count - 1)
            ReDim RuleMsg(0 To dvQCItem.Count - 1)

            ' The sort is set before rows are copied into dtQCItem, so that grid order and the
            ' loop order below agree.
            dvQCItem.Sort = IIf(dvQCItem.Table.Columns.Contains("ShowOrder") = True, "ShowOrder,QCItemNo", "QCItemNo")

            Dim row As DataRow

            For i = 0 To dvQCItem.Count - 1
                If dvQCItem.Item(i)("ChartControl") <> 0 Then
                    row = dtQCItem.NewRow
                    row("QCItemNo") = dvQCItem.Item(i)("QCItemNo")
                    row("QCItemName") = dvQCItem.Item(i)("QCItemName")
                    dtQCItem.Rows.Add(row)
                End If
                '清空RuleMsg,RuleAction
                RuleMsg(i) = ""
                RuleAction(i) = ""

            Next

            ' =====遍历QC Item 数据源
            j = 0
            ' Second pass, after all grid rows exist, so that row j can be activated.
            For i = 0 To dvQCItem.Count - 1
                If dvQCItem.Item(i)("ChartControl") <> 0 Then
                    ugrRow = iugQCItem.obraNix.Rows(j)
                    iugQCItem.obraNix.ActiveRow = ugrRow
                    RuleAction(i) = strRuleAction
                    j += 1
                End If
                strMsg = Replace(strRuleMsg, "$", "")
                If dvQCItem.Item(i)("ChartControl") <> 0 AndAlso strMsg <> "" AndAlso DefMode = 0 Then
                    RuleMsg(i) = strRuleMsg
                    MsgBox(ChgTranslateName_Msg("0000-000702", "(( " & RuleAction(i) & " )) QCItemNo: " & strQCItemNo & vbCrLf & strMsg), MsgBoxStyle.Exclamation)
                End If
            Next

            ' Clearing blncolTestValue stops funLoadVarQCItemChartData from adding the same test
            ' values as detail rows again.
            blnNewData = False
            blncolTestValue = False

        End If

    End Sub

    ''' <summary>
    ''' Returns -1 when the service sends no tables, the detail table is missing, or an exception is
    ''' caught. When it succeeds it reaches the end with no Return, so VB gives the default value 0.
    ''' Afterwards dsSPC holds the service tables plus the in-memory detail and factor rows.
    ''' </summary>
    Private Function funLoadVarQCItemChartData(ByVal curQCItemIdx As Integer) As Integer

        Dim xmlDoc As New XmlDocument
        Dim sReader As StringReader = Nothing
        Dim strMessage As String
        Dim strResponse As String
        Dim sb_Detail_XMLRequest As New StringBuilder()
        Dim sb_factor_XMLRequest As New StringBuilder()
        Dim sbFactorList As New StringBuilder()
        Dim strBasisCreateDate As String
        Dim strCreateMethod As String
        Dim newrow As DataRow
        Dim i As Integer
        Dim j As Integer
        Dim dsLoadVarData As New DataSet
        Dim strQCItemNo As String

        ' Tables are removed from the last index down, so removing one does not shift the
        ' positions still to be visited.
        For i = dsSPC.Tables.Count - 1 To 0 Step -1
            dsSPC.Tables.Remove(dsSPC.Tables(i).TableName)
        Next

        strQCItemNo = dvQCItem(curQCItemIdx)("QCItemNo")

        Dim xmlTemp As String
        xmlTemp = CombineXMLIdentity(gComputerName, gUserNo, Now())
        sb_Detail_XMLRequest.Append(xmlTemp)
        ' The request names the QC item, its factor serial, a factor list and OnlyOnLine "Y",
        ' wrapped with the computer, user and current time as identity.
        sb_factor_XMLRequest.Append(CombineXMLParameter("qcitemno", "QCItemNo", "String", CInput(strQCItemNo), ""))
        sb_factor_XMLRequest.Append(CombineXMLParameter("factorserial", "FactorSerial", "String", dvQCItem(curQCItemIdx)("FactorSerial"), ""))
        sb_factor_XMLRequest.Append(CombineXMLParameterMultiValue("factor", "Factor", "String", sbFactorList.ToString, ""))
        sb_factor_XMLRequest.Append(CombineXMLParameter("onlyonline", "OnlyOnLine", "String", "Y", ""))

        strMessage = CombineXMLRequest(sb_Detail_XMLRequest.ToString, sb_factor_XMLRequest.ToString)

        Try
            Using ws As New wsInvoke.wsInvoke
                ws.Url = LocalizeWebService(ws.Url.ToString, False)
                ws.EnableDecompression = True
                strResponse = ws.invokeSrv_DataSet("wsSPC.LoadVarQCItemChartData", strMessage, dsLoadVarData)

            End Using
            xmlDoc.LoadXml(strResponse)

            For i = 0 To dsLoadVarData.Tables.Count - 1
                ' Each table is copied because a DataTable can belong to only one DataSet, and
                ' dsLoadVarData is dropped in Finally.
                dsSPC.Tables.Add(dsLoadVarData.Tables(i).Copy)
            Next
            strQCChartBasis = "QCChartBasis"
            strQCChartDetailLog = "QCChartDetailLog"
            strFactorOnLine = "SPCVarFactorOnLine"
            strDetailOnLine = "SPCVarDetailOnLine"
            ' With no tables, the response XML is searched for an exception element; a message is
            ' shown only if that element has a sysmsg child.
            If dsLoadVarData.Tables.Count = 0 Then
                For i = 0 To xmlDoc.DocumentElement.ChildNodes.Count - 1
                    If xmlDoc.DocumentElement.ChildNodes.Item(i).LocalName = "exception" Then
                        For j = 0 To xmlDoc.DocumentElement.ChildNodes.Item(i).ChildNodes.Count - 1
                            If xmlDoc.DocumentElement.ChildNodes.Item(i).ChildNodes.Item(j).LocalName = "sysmsg" Then
                                MsgBox(ChgTranslateName_Msg("0000-200091", "Load [%QCItem%] Chart Data Failed!! " & GetExceptionSysMsg(xmlDoc) & Chr(13) & GetExceptionMesMsg(xmlDoc)), MsgBoxStyle.Exclamation, Text)
                            End If
                        Next
                        Exit For
                    End If
                Next
                Return -1
            End If

            Dim strFactorSerial As String = "FTemp001"
            Dim strSPCSerial As String = "STemp001"
            ' The date is formatted and converted back, which drops fractions of a second so every
            ' row of this load shares one time.
            Dim datCreateDate As Date = FormatDateTime(Now(), DateFormat.GeneralDate)
            Dim datFromCreateDate As Date = FormatDateTime(DateAdd(DateInterval.Second, -1, datCreateDate), DateFormat.GeneralDate)
            Dim strComponentNo As String

            ' Sample size comes from the first QCChartBasis row when that table was returned,
            ' otherwise from the QC item itself.
            If IsNothing(dsSPC.Tables(strQCChartBasis)) = True Then
                intSampleSize = dvQCItem(curQCItemIdx)("SampleSize")
                strFactorSerial = "FTemp001"
            Else
                intSampleSize = dsSPC.Tables(strQCChartBasis).Rows(0).Item("SampleSize")
            End If

            ' For CalType 1, each run of consecutive test values with the same ComponentNo gets
            ' its own SPC serial. For components A,A,B: A becomes STemp001 with two rows; reaching
            ' B writes the factor row for STemp001, and B becomes STemp002. Its factor row is
            ' written after the loop because j > 0. If a component appears again after a gap, it
            ' gets a new serial.
            If (dvQCItem(curQCItemIdx)("CalType") & "") = 1 Then
                If blncolTestValue = True Then
                    CompIdx = 0
                    strComponentNo = "InitialComponentNo"
                    For i = 1 To colTestValue.Count
                        If colTestValue.Item(i).QCItemNo = strQCItemNo Then
                            If colTestValue.Item(i).ComponentNo <> strComponentNo Then
                                ' The sentinel skips the factor row before the first component,
                                ' since no serial has been used yet.
                                If strComponentNo <> "InitialComponentNo" Then funAddFactorLogOnline(strFactorSerial, strSPCSerial, strQCItemNo, LotNo, datCreateDate, drFactor)
                                CompIdx += 1
                                strSPCSerial = "STemp" & Format(CompIdx, "000")
                                strComponentNo = colTestValue.Item(i).ComponentNo

                                j = 0
                            End If
                            ' -------記錄實際的量測內容 testValue & ComponentNo
                            newrow = dsSPC.Tables(strDetailOnLine).NewRow
                            newrow.Item("FactorSerial") = strFactorSerial
                            newrow.Item("SPCSerial") = strSPCSerial
                            newrow.Item("QCItemNo") = strQCItemNo
                            newrow.Item("SerialNo") = colTestValue.Item(i).SerialNo
                            newrow.Item("TestValue") = colTestValue.Item(i).TestValue
                            newrow.Item("CreateDate") = CDate(Format(datCreateDate, "yyyy/MM/dd HH:mm:ss"))
                            newrow.Item("ComponentNo") = colTestValue.Item(i).ComponentNo
                            dsSPC.Tables(strDetailOnLine).Rows.Add(newrow)

                            j = j + 1
                        End If
                    Next
                    ' Writes the factor row for the last component, which no later change of
                    ' component triggers.
                    If j > 0 Then funAddFactorLogOnline(strFactorSerial, strSPCSerial, strQCItemNo, LotNo, datCreateDate, drFactor)
                End If
            Else
                ' For other CalTypes, one factor row with serials FTemp001 and STemp001 covers
                ' every test value of this QC item.
                If blncolTestValue = True Then
                    funAddFactorLogOnline(strFactorSerial, strSPCSerial, strQCItemNo, LotNo, datCreateDate, drFactor)
                    j = 0
                    For i = 1 To colTestValue.Count
                        If colTestValue.Item(i).QCItemNo = strQCItemNo Then
                            newrow = dsSPC.Tables(strDetailOnLine).NewRow
                            newrow.Item("FactorSerial") = strFactorSerial
                            newrow.Item("SPCSerial") = strSPCSerial
                            newrow.Item("QCItemNo") = strQCItemNo
                            newrow.Item("SerialNo") = colTestValue.Item(i).SerialNo
                            newrow.Item("TestValue") = colTestValue.Item(i).TestValue
                            newrow.Item("CreateDate") = CDate(Format(datCreateDate, "yyyy/MM/dd HH:mm:ss"))
                            dsSPC.Tables(strDetailOnLine).Rows.Add(newrow)
                            j += 1
                        End If
                    Next
                End If
            End If


            ' The DataTableCollection lookup by name returns Nothing for a missing table, which
            ' this reports as empty online detail data.
            If IsNothing(dsSPC.Tables(strDetailOnLine)) = True Then
                MsgBox(ChgTranslateName_Msg("0000-200001", "On Line Detail Data is empty!!"), MsgBoxStyle.Exclamation, Text)

                Return -1
            End If


        Catch ex As iMESException.MESException
            ' Both handlers set the return value to -1 and show the error dialog; "0000-899999" is
            ' the code used for exceptions that are not MESException.
            funLoadVarQCItemChartData = -1
            iMESExceptionManager.ExceptionManager.iMESShowDialog(CStr(ex.ErrorCode), ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")

        Catch ex As Exception
            funLoadVarQCItemChartData = -1
            iMESExceptionManager.ExceptionManager.iMESShowDialog("0000-899999", ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")

        Finally
            xmlDoc = Nothing
            sReader = Nothing
            dsLoadVarData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Adds one row to the online factor table for a given sample serial, linked by FactorSerial,
    ''' SPCSerial and QCItemNo to the detail rows built by funLoadVarQCItemChartData.
    ''' </summary>
    Private Function funAddFactorLogOnline(ByVal strFactorSerial As String, _
                                           ByVal strSPCSerial As String, _
                                           ByVal strQCItemNo As String, _
                                           ByVal strLotNo As String, _
                                           ByVal datCreateDate As DateTime, _
                                           ByVal drFac() As DataRow)
        Dim newrow As DataRow
        Dim i As Integer

        ' -------- record factor & value
        newrow = dsSPC.Tables(strFactorOnLine).NewRow
        newrow.Item("FactorSerial") = strFactorSerial
        newrow.Item("SPCSerial") = strSPCSerial
        newrow.Item("QCItemNo") = strQCItemNo
        newrow.Item("Creator") = gUserNo
        ' Like the detail rows, the time is cut to whole seconds so that factor and detail rows
        ' carry the same CreateDate.
        newrow.Item("CreateDate") = CDate(Format(datCreateDate, "yyyy/MM/dd HH:mm:ss"))
        newrow.Item("LotNo") = strLotNo


        ' Each factor's FactorNo is used as a column name, so the factor table must have a column
        ' for every factor in drFac, or the assignment throws.
        For i = 0 To drFac.Length - 1
            newrow.Item(drFac(i).Item("FactorNo")) = drFac(i).Item("FactorValue")
        Next
        dsSPC.Tables(strFactorOnLine).Rows.Add(newrow)
    End Function

End Class
