' Backs a grid user control. Search walks sibling rows of UltraGrid1 from the active row, tests
' each with funMatchText, and activates the first match. Export writes the grid to an Excel file,
' using a path that funGetFileName can supply. funInitial_Menu sets menu check marks from the grid
' layout and decides whether the issue-state item shows, using web-service lookups. Every
' web-service call first sends its URL through LocalizeWebService, which also updates the shared
' MESWebServiceHost and EnableSSL fields. funInitial_LayOut_FileName must set strLayoutFile before
' funLoad_Invidual_LayOut can restore a saved per-user layout.
Imports System.Xml
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient
Imports COM_Kit.clsKit
Imports COM_Kit.clsGlobalVariables
Imports System.IO
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports iMESExceptionManager

Partial Public Class obraNixControl
  Inherits System.Windows.Forms.UserControl


  ''' <summary>
  ''' Searches in the direction held in m_searchInfo and stops at the first row funMatchText
  ''' accepts. On a match that row becomes active, and when m_oColumn is set, that column's cell is
  ''' activated and put into edit mode. Only when every pass finds nothing does it fall through to
  ''' the message at the end.
  ''' </summary>
  Public Sub Search()
    Dim oGridRow As Infragistics.Win.UltraWinGrid.UltraGridRow

    ' A grid with no active row starts from its first row, and an empty grid returns at once
    ' without any message.
    If UltraGrid1.ActiveRow Is Nothing Then
      If UltraGrid1.Rows.Count > 0 Then
        UltraGrid1.ActiveRow = UltraGrid1.Rows(0)
        oGridRow = UltraGrid1.ActiveRow
      Else
        Exit Sub
      End If
    Else
      oGridRow = UltraGrid1.ActiveRow
    End If

    ' A group-by row holds no cell data, so the search starts from the first child row of the
    ' first row in the same collection.
    If oGridRow.IsGroupByRow Then
      oGridRow = oGridRow.ParentCollection.All(0).Rows.All(0)
    End If

    If oGridRow Is Nothing Then
      oGridRow = UltraGrid1.GetRow(ChildRow.First)
    End If

    ' Down advances before testing, so the starting row itself is never tested. The loop ends when
    ' GetSibling passes the last sibling and returns Nothing.
    If m_searchInfo.searchDirection = SearchDirectionEnum.Down Then
      Do While Not (oGridRow Is Nothing)
        oGridRow = oGridRow.GetSibling(SiblingRow.Next)
        If funMatchText(oGridRow) Then
          Me.UltraGrid1.ActiveRow = oGridRow
          If Not (m_oColumn Is Nothing) Then
            UltraGrid1.ActiveCell = oGridRow.Cells(m_oColumn.Key)
            UltraGrid1.PerformAction(UltraGridAction.EnterEditMode)
          End If
          Exit Sub
        End If
      Loop
    ElseIf m_searchInfo.searchDirection = SearchDirectionEnum.Up Then
      ' Up mirrors Down, using the previous sibling, and likewise skips the starting row.
      Do While Not (oGridRow Is Nothing)
        oGridRow = oGridRow.GetSibling(SiblingRow.Previous)
        If funMatchText(oGridRow) Then
          Me.UltraGrid1.ActiveRow = oGridRow
          If Not (m_oColumn Is Nothing) Then
            UltraGrid1.ActiveCell = oGridRow.Cells(m_oColumn.Key)
            UltraGrid1.PerformAction(UltraGridAction.EnterEditMode)
          End If
          Exit Sub
        End If
      Loop
    ElseIf m_searchInfo.searchDirection = SearchDirectionEnum.All Then
      ' All first scans forward from the starting row to the end of its band, exactly as Down
      ' does, and then wraps around.
      Do While Not (oGridRow Is Nothing)

        oGridRow = oGridRow.GetSibling(SiblingRow.Next)

        If funMatchText(oGridRow) Then
          Me.UltraGrid1.ActiveRow = oGridRow
          If Not (m_oColumn Is Nothing) Then
            UltraGrid1.ActiveCell = oGridRow.Cells(m_oColumn.Key)
            UltraGrid1.PerformAction(UltraGridAction.EnterEditMode)
          End If
          Exit Sub
        End If
      Loop

      ' The wrap-around start depends on the group-by box. When it is hidden, the search restarts
      ' at the grid's first child row, resolving a group-by row. When it is shown, it restarts at
      ' the first sibling of the active row's band.
      Dim oGroup As Boolean = UltraGrid1.DisplayLayout.GroupByBox.Hidden


      If oGroup Then
        oGridRow = UltraGrid1.GetRow(ChildRow.First)
        If oGridRow.IsGroupByRow Then
          oGridRow = oGridRow.ParentCollection.All(0).Rows.All(0)
        End If
      Else
        oGridRow = UltraGrid1.ActiveRow
        If oGridRow.IsGroupByRow Then
          oGridRow = oGridRow.ParentCollection.All(0).Rows.All(0)
        End If
        oGridRow = oGridRow.GetSibling(SiblingRow.First)
      End If

      ' This pass tests the restart row before advancing, so the first row of the band is covered
      ' as well.
      Do While Not (oGridRow Is Nothing)
        If funMatchText(oGridRow) Then
          Me.UltraGrid1.ActiveRow = oGridRow
          If Not (m_oColumn Is Nothing) Then
            UltraGrid1.ActiveCell = oGridRow.Cells(m_oColumn.Key)
            UltraGrid1.PerformAction(UltraGridAction.EnterEditMode)
          End If
          Exit Sub
        End If
        oGridRow = oGridRow.GetSibling(SiblingRow.Next)
      Loop

      '到达第一笔了
      If UltraGrid1.ActiveRow Is Nothing Then
        If UltraGrid1.Rows.Count > 0 Then
          UltraGrid1.ActiveRow = UltraGrid1.Rows(0)
          oGridRow = UltraGrid1.ActiveRow
        Else
          Exit Sub
        End If
      Else
        ' Only when the active row has a parent row does the search restart at that parent's first
        ' child. Otherwise oGridRow is still Nothing from the loop above, and the next loop does
        ' not run.
        If Not IsNothing(UltraGrid1.ActiveRow.ParentRow) Then
          oGridRow = UltraGrid1.ActiveRow.ParentRow.GetChild(ChildRow.First)
        End If
      End If

      Do While Not (oGridRow Is Nothing)

        ' Because this loop advances before testing, it begins with the second child of the
        ' parent.
        oGridRow = oGridRow.GetSibling(SiblingRow.Next)
        If funMatchText(oGridRow) Then
          Me.UltraGrid1.ActiveRow = oGridRow
          If Not (m_oColumn Is Nothing) Then
            UltraGrid1.ActiveCell = oGridRow.Cells(m_oColumn.Key)
            UltraGrid1.PerformAction(UltraGridAction.EnterEditMode)
          End If
          Exit Sub
        End If
      Loop

      '从第一笔到前一笔都没找到
      If UltraGrid1.ActiveRow Is Nothing Then
        If UltraGrid1.Rows.Count > 0 Then
          UltraGrid1.ActiveRow = UltraGrid1.Rows(0)
          oGridRow = UltraGrid1.ActiveRow
        Else
          Exit Sub
        End If
      Else
        ' Uses the same restart rule as the pass above, so this pass starts from the same parent's
        ' children.
        If Not IsNothing(UltraGrid1.ActiveRow.ParentRow) Then
          oGridRow = UltraGrid1.ActiveRow.ParentRow.GetChild(ChildRow.First)
        End If
      End If

      Do While Not (oGridRow Is Nothing)
        oGridRow = oGridRow.GetSibling(SiblingRow.Next)
        If funMatchText(oGridRow) Then
          Me.UltraGrid1.ActiveRow = oGridRow
          If Not (m_oColumn Is Nothing) Then
            UltraGrid1.ActiveCell = oGridRow.Cells(m_oColumn.Key)
            UltraGrid1.PerformAction(UltraGridAction.EnterEditMode)
          End If
          Exit Sub
        End If

      Loop
    End If


    ' The message box takes the control's Text as its caption, with the message text obtained
    ' through ChgTranslateName_Msg.
    MsgBox(ChgTranslateName_Msg("0000-200003", "[%HAS SEARCHED ALL THE RECORDS. THE SEARCH ITEM WAS Not FOUND%]"), MsgBoxStyle.Exclamation, Text)

  End Sub

  ''' <summary>
  ''' An empty FileName, such as the empty string funGetFileName returns on cancel, makes Export do
  ''' nothing. If the exporter fails, its message is shown and the timing summary is skipped.
  ''' </summary>
  Public Sub Export(ByVal FileName As String, Optional ByVal flgMsg As Boolean = True)
    Dim start_Time As Date = DateTime.Now
    Dim final_Time As TimeSpan
    If FileName <> "" Then
      Try
        UltraGridExcelExporter1.Export(Me.UltraGrid1, FileName)
      Catch ex As Exception
        MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        Exit Sub
      End Try

      final_Time = DateTime.Now.Subtract(start_Time)
      ' The summary uses the TimeSpan Seconds and Milliseconds parts, not totals. For example,
      ' 65.25 seconds shows as "5sec : 250msec", and the row count comes from totalRowNum.
      If flgMsg Then MessageBox.Show("Exported " & totalRowNum & " rows in " & final_Time.Seconds & "sec : " & final_Time.Milliseconds & "msec" & ControlChars.NewLine & ControlChars.NewLine & "File: " & FileName)
    End If
  End Sub

  ''' <summary>
  ''' Makes the filter, fixed-column and hide-group-box menu checks match UltraGrid1's current
  ''' layout, then sets the visibility of the issue-state menu item.
  ''' </summary>
  Private Sub funInitial_Menu()
    If Me.UltraGrid1.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True Then
      mitEnableFilter.Checked = True
    Else
      mitEnableFilter.Checked = False
    End If

    '控制Fix Cloumn
    If Me.UltraGrid1.DisplayLayout.UseFixedHeaders Then
      mitEnableFixedColumn.Checked = True
    Else
      mitEnableFixedColumn.Checked = False
    End If

    If Me.UltraGrid1.DisplayLayout.GroupByBox.Hidden Then
      mitHideGroupHead.Checked = True
    Else
      mitHideGroupHead.Checked = False
    End If


    ' The issue-state item shows only when every condition holds. There must be a data source,
    ' _IssueStateMenuVisable must be set, and the source's exact type must be DataView or
    ' DataTable with an Issuestate column. The user must be defMESUserNo or in ISSUESTATEEDITORS,
    ' and UltraGridIssueControl must be nonzero. Every other path hides the item.
    If Not (Me.UltraGrid1.DataSource Is Nothing) Then
      If _IssueStateMenuVisable Then
        If Me.UltraGrid1.DataSource.GetType Is GetType(DataView) Then
          Dim oDataView As DataView = Me.UltraGrid1.DataSource
          If oDataView.Table.Columns.Contains("Issuestate") Then '判断有无Issuestate 字段
            ' OrElse skips the group lookup for defMESUserNo. funIdentityUserInGroup rethrows
            ' service errors, so a failed lookup propagates out of this method.
            If UserNo = defMESUserNo OrElse Me.funIdentityUserInGroup("ISSUESTATEEDITORS") Then
              ' funGetSYSParameter returns -1 when its call fails, and -1 counts as nonzero here.
              If funGetSYSParameter("UltraGridIssueControl") <> 0 Then
                mitIssueStateChange.Visible = True
                mitIssueStateChange.Enabled = _IssueStateMenuEnable
              Else
                mitIssueStateChange.Visible = False
              End If
            Else
              mitIssueStateChange.Visible = False
            End If
          Else
            mitIssueStateChange.Visible = False
          End If

        ElseIf Me.UltraGrid1.DataSource.GetType Is GetType(DataTable) Then
          Dim oDataView As DataTable = Me.UltraGrid1.DataSource
          If oDataView.Columns.Contains("Issuestate") Then '判断有无Issuestate 字段
            If UserNo = defMESUserNo OrElse Me.funIdentityUserInGroup("ISSUESTATEEDITORS") Then
              If funGetSYSParameter("UltraGridIssueControl") <> 0 Then
                mitIssueStateChange.Visible = True
                mitIssueStateChange.Enabled = _IssueStateMenuEnable
              Else
                mitIssueStateChange.Visible = False
              End If
            Else
              mitIssueStateChange.Visible = False
            End If
          Else
            mitIssueStateChange.Visible = False
          End If
        Else
          mitIssueStateChange.Visible = False
        End If


      Else
        mitIssueStateChange.Visible = False
      End If

    Else
      mitIssueStateChange.Visible = False
    End If


  End Sub

  ''' <summary>
  ''' Sends pTable and the target issue state to the service, choosing the AddXml variant only when
  ''' _IssueStateAddXml_Edit holds text. The returned XML is kept in OutXml and parsed. Success
  ''' returns True; otherwise the service's own exception code, message and stack are shown.
  ''' </summary>
  Private Function funExeIssueTable(ByVal pFormName As String, _
                                    ByVal pToIssieState As Integer, _
                                    ByVal pTable As DataTable) As Boolean
    Try
      Using mywsInvoke As New wsInvoke.wsInvoke
        mywsInvoke.Url = LocalizeWebService(mywsInvoke.Url.ToString)
        mywsInvoke.EnableDecompression = True

        If Not String.IsNullOrEmpty(_IssueStateAddXml_Edit) Then
          OutXml = mywsInvoke.invokeSrv_DataTableParameter("wsSYS.ExeChangeIssueState_UltraGrid_AddXml", _
                                      New Object() {pFormName, pToIssieState, UserNo, _IssueStateAddXml_Edit, gLanguageMode, gComputerName, Nothing}, pTable)
        Else
          OutXml = mywsInvoke.invokeSrv_DataTableParameter("wsSYS.ExeChangeIssueState_UltraGrid", _
                                      New Object() {pFormName, pToIssieState, UserNo, gLanguageMode, gComputerName, Nothing}, pTable)
        End If

        Dim xmlDoc As New XmlDocument()
        xmlDoc.LoadXml(OutXml)

        If ChkExecutionSuccess(xmlDoc) Then
          Return True
        Else
          ExceptionManager.iMESShowDialog(GetExceptionCode(xmlDoc), GetExceptionSysMsg(xmlDoc), GetExceptionStack(xmlDoc), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
          Return False
        End If
      End Using
    Catch ex As Exception
      ' Transport and XML parse errors show a generic dialog, and the function then returns
      ' Boolean's default value, False.
      ExceptionManager.iMESShowDialog("0000-899999", ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Try
  End Function

  ''' <summary>
  ''' Any service failure is swallowed, so -1 means the level could not be loaded.
  ''' </summary>
  Private Function funLoadUserLevel() As Integer
    Dim intUserLevel As Integer = -1

    Try
      Using wsInvoke As New wsInvoke.wsInvoke
        wsInvoke.Url = LocalizeWebService(wsInvoke.Url.ToString) 'Deployment Anywhere
        wsInvoke.EnableDecompression = True

        intUserLevel = wsInvoke.invokeSrv("wsUSR.LoadUserLevel_UltraGrid", _
          New Object() {UserNo})
      End Using
    Catch ex As Exception

    End Try

    Return intUserLevel
  End Function

  ''' <summary>
  ''' Unlike funLoadUserLevel and funGetSYSParameter, this function rethrows, so callers see service
  ''' failures.
  ''' </summary>
  Private Function funIdentityUserInGroup(Optional ByVal pGroupNo As String = "ISSUESTATEEDITORS") As Boolean
    Dim blFound As Boolean = False

    Try
      Using oWsInvoke As New wsInvoke.wsInvoke
        oWsInvoke.Url = LocalizeWebService(oWsInvoke.Url.ToString) 'Deployment Anywhere
        oWsInvoke.EnableDecompression = True
        blFound = oWsInvoke.invokeSrv("wsUSR.IdentityUserInGroup", _
                                      New Object() {UserNo, pGroupNo})

      End Using
    Catch ex As Exception
      Throw
    End Try
    Return blFound
  End Function

  ''' <summary>
  ''' Failures are swallowed and leave the -1 default, which callers cannot tell apart from a stored
  ''' value of -1.
  ''' </summary>
  Private Function funGetSYSParameter(ByVal pParameterNo As String) As Integer
    Dim intValue As Integer = -1
    Try
      Using mywsInvoke As New wsInvoke.wsInvoke
        mywsInvoke.Url = LocalizeWebService(mywsInvoke.Url.ToString)
        mywsInvoke.EnableDecompression = True

        intValue = mywsInvoke.invokeSrv("wsSYS.GetParameterValue_UltraGrid", _
          New Object() {pParameterNo, UserNo})
      End Using
    Catch ex As Exception
    End Try
    Return intValue
  End Function

  ''' <summary>
  ''' Rewrites a web-service URL to the configured host and, optionally, to https. When
  ''' MESWebServiceHost is empty or blank, the URL comes back unchanged.
  ''' </summary>
  Private Function LocalizeWebService(wsUrl As String) As String
    Dim xmlConfig As New XmlDocument
    ' For Excel--Modify begin 20091023
    Dim strWSUrl() As String
    ' For Excel--Modify end 20091023
    Dim strMESConfig As String

    If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then
      Dim strMESPath As String = String.Empty, deployUri As Uri
      ' ActivationUri is Nothing for some ClickOnce launches, so the update location is used
      ' instead to find the deployment root.
      deployUri = CType(IIf(System.Deployment.Application.ApplicationDeployment.CurrentDeployment.ActivationUri Is Nothing, _
                                              System.Deployment.Application.ApplicationDeployment.CurrentDeployment.UpdateLocation, _
                                              System.Deployment.Application.ApplicationDeployment.CurrentDeployment.ActivationUri), Uri)

      ' Removing the /ClickOnce/MESSeries.application tail points the config path at the folder
      ' above the ClickOnce manifest.
      strMESPath = deployUri.ToString.Replace("/ClickOnce/MESSeries.application", "")
      strMESConfig = strMESPath + "/MESSeries.exe.config"

    Else
      Dim strMESPath As String = (Application.StartupPath)
      strMESConfig = System.IO.Path.Combine(strMESPath + "\MESSeries.exe.config")
    End If

    ' The config file is loaded on every call, even when the app settings already supply the host.
    ' A load error propagates to the caller's Try.
    xmlConfig.Load(strMESConfig)

    MESWebServiceHost = GetAppSettings("MesWebServiceHost", "")

    EnableSSL = gEnableSSL

    If String.IsNullOrEmpty(MESWebServiceHost) Then
      ' As a fallback, the host is read from the MesWebServiceHost attribute of the first
      ' Environment/Production element in MESSeries.exe.config.
      MESWebServiceHost = CType(xmlConfig.DocumentElement.SelectNodes("Environment").Item(0) _
          .SelectNodes("Production").Item(0), XmlElement).GetAttribute("MesWebServiceHost")
    End If

    xmlConfig = Nothing

    ' For Excel--Modify begin 20091023
    strWSUrl = wsUrl.Split("/")
    ' For Excel--Modify end 20091023

    If Trim(MESWebServiceHost) <> "" Then
      If strWSUrl.Length = 5 Then
        wsUrl = strWSUrl(0).ToString + "/" + strWSUrl(1).ToString + "/" + MESWebServiceHost + "/" + strWSUrl(4).ToString
      End If

      ' The https switch only happens when a host value is present.
      If EnableSSL Then
        wsUrl = wsUrl.Replace("http://", "https://")
      End If
    End If

    Return wsUrl
  End Function

  ''' <summary>
  ''' Builds a "Condition" table of Key/Value string pairs from the row's non-empty cells. Strings
  ''' are quoted, and numeric types go in as plain text. Strings longer than 255 characters and
  ''' values of any other type, such as dates, are left out. An exception, for example a cell whose
  ''' Value is Nothing, makes the function return Nothing.
  ''' </summary>
  Private Function funGetIDConditionForUltragrid(ByVal gRow As Infragistics.Win.UltraWinGrid.UltraGridRow) As DataTable
    Try
      Dim oTable As New DataTable
      oTable.TableName = "Condition"
      Using oColumn As New DataColumn
        oColumn.ColumnName = "Key"
        oColumn.DataType = System.Type.GetType("System.String")
        oTable.Columns.Add(oColumn)
      End Using

      Using oColumn As New DataColumn
        oColumn.ColumnName = "Value"
        oColumn.DataType = System.Type.GetType("System.String")
        oTable.Columns.Add(oColumn)
      End Using

      Dim cellEnumerator As Infragistics.Win.UltraWinGrid.CellEnumerator = gRow.Cells.GetEnumerator

      While (cellEnumerator.MoveNext())
        Dim oGridCell As Infragistics.Win.UltraWinGrid.UltraGridCell = cellEnumerator.Current
        If oGridCell.Value.ToString <> String.Empty Then
          If oGridCell.Value.GetType Is System.Type.GetType("System.String") Then '如果資料類型為字符型 判斷長度

            If Len(oGridCell.Value) <= 255 Then '如果字符長度小於等於最大長度
              Dim oRow As DataRow = oTable.NewRow
              oRow("Key") = oGridCell.Column.Key
              ' Quotes inside the value are doubled before wrapping, so O'Neil becomes 'O''Neil'.
              oRow("Value") = "'" & ChkSingleQuation(oGridCell.Value.ToString) & "'"   '加字符識別符
              oTable.Rows.Add(oRow)
            End If

          Else '基于Web Service 的數值類型的值不要加字符識別符
            If oGridCell.Value.GetType Is System.Type.GetType("System.Int16") OrElse _
               oGridCell.Value.GetType Is System.Type.GetType("System.Int32") OrElse _
               oGridCell.Value.GetType Is System.Type.GetType("System.Int64") OrElse _
               oGridCell.Value.GetType Is System.Type.GetType("System.Single") OrElse _
               oGridCell.Value.GetType Is System.Type.GetType("System.Decimal") OrElse _
               oGridCell.Value.GetType Is System.Type.GetType("System.Byte") OrElse _
               oGridCell.Value.GetType Is System.Type.GetType("System.SByte") OrElse _
               oGridCell.Value.GetType Is System.Type.GetType("System.Double") OrElse _
               oGridCell.Value.GetType Is System.Type.GetType("System.UInt16") OrElse _
               oGridCell.Value.GetType Is System.Type.GetType("System.UInt32") OrElse _
               oGridCell.Value.GetType Is System.Type.GetType("System.UInt64") Then
              Dim oRow As DataRow = oTable.NewRow
              oRow("Key") = oGridCell.Column.Key
              oRow("Value") = oGridCell.Value.ToString
              oTable.Rows.Add(oRow)
            End If
          End If
        End If
      End While    ' > cellEnumerator.MoveNext

      Return oTable

    Catch ex As Exception

    End Try

  End Function

  ''' <summary>
  ''' Doubles single quotes, then escapes ampersands before angle brackets, so the entities added
  ''' later are not escaped again. For example, "a&lt;b" becomes "a&amp;lt;b" and not
  ''' "a&amp;amp;lt;b".
  ''' </summary>
  Private Function CInput(ByVal strInput As String) As String
    Dim rtnStr As String
    '對傳過來的參數做單引號和大于小于符號的process
    rtnStr = Replace(strInput, "'", "''")
    rtnStr = Replace(rtnStr, "&", "&amp;")
    rtnStr = Replace(rtnStr, ">", "&gt;")
    rtnStr = Replace(rtnStr, "<", "&lt;")
    Return rtnStr
  End Function

  ''' <summary>
  ''' Doubles every single quote. An empty string, or one with no quote, is returned unchanged.
  ''' </summary>
  Private Function ChkSingleQuation(ByVal SingleString As String) As String
    Dim i, j As Integer
    Dim BeginStr, LaterStr As String
    Dim SingleResult As String
    Try
      If SingleString = "" Then
        Return SingleString
      End If

      If InStr(1, SingleString, "'") = 0 Then
        Return SingleString
      End If

      j = 0
      SingleResult = SingleString
      For i = 1 To Len(SingleString)
        If Mid(SingleString, i, 1) = "'" Then
          ' j counts the quotes already inserted, which shifts positions in SingleResult. For
          ' "a'b", with i=2 and j=0, this gives "a'" + "'" + "b", which is "a''b".
          BeginStr = Mid(SingleResult, 1, i + j)
          LaterStr = Mid(SingleResult, i + j + 1, Len(SingleResult) - i - j)
          SingleResult = BeginStr + "'" + LaterStr
          j = j + 1
        End If
      Next

      Return SingleResult
    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>
  ''' When no saved file exists, the grid keeps its designer layout. strLayoutFile must already be
  ''' set by funInitial_LayOut_FileName.
  ''' </summary>
  Private Sub funLoad_Invidual_LayOut()
    If File.Exists(Me.strLayoutFile) Then
      UltraGrid1.DisplayLayout.Load(Me.strLayoutFile)
    End If
  End Sub

  Private Sub UltraGrid1_Paint(sender As Object, e As PaintEventArgs) Handles UltraGrid1.Paint
    ' The parent form's full type name is looked up once and then reused on later paints.
    If String.IsNullOrEmpty(_ParentFormName) Then
      If Me.FindForm IsNot Nothing Then
        _ParentFormName = Me.FindForm.GetType().FullName
      End If
    End If

    If _ShowStatusBar Then
      ' Forms whose type name starts with "BR_" hide the status panel when BRFormNotShowStatusBar
      ' is set, even if _ShowStatusBar is on.
      If _ParentFormName.StartsWith("BR_") AndAlso BRFormNotShowStatusBar Then
        FlowLayoutPanel1.Visible = False
      Else
        FlowLayoutPanel1.Visible = True
      End If
    Else
      FlowLayoutPanel1.Visible = False
    End If
    '给grid的record编辑器赋值
    If TypeOf Me.obraNix.DataSource Is DataTable Then
      ' For a DataView the count is taken after its row filter. Any other source type shows 0.
      Me.numRecords.Value = CType(Me.obraNix.DataSource, DataTable).Rows.Count
    ElseIf TypeOf Me.obraNix.DataSource Is DataView Then
      Me.numRecords.Value = CType(Me.obraNix.DataSource, DataView).Count
    Else
      Me.numRecords.Value = 0
    End If
  End Sub
  ''' <summary>
  ''' Builds the per-user layout path. For example, user U1, form F, identity G and control C give
  ''' "U1_F.G.C". Without an identity the name is "U1_F.C", and without a parent form it is "U1.C".
  ''' </summary>
  Private Sub funInitial_LayOut_FileName()
    Dim strFileName As String
    If Not Me.ParentForm Is Nothing Then
      If String.IsNullOrEmpty(_IdentityForm) Then
        strFileName = UserNo & "_" & Me.ParentForm.Name & "." & Me.Name
      Else
        '修改Layout的存储方式，在原先的名称前后加入identity，区分同一form下的的ultragrid1，ultragrid2layout
        strFileName = String.Format("{0}_{1}.{2}.{3}", UserNo, Me.ParentForm.Name, _IdentityForm, Me.Name)
      End If
    Else
      strFileName = UserNo & "." & Me.Name
    End If

    ' When no LayOutFilePath is set, the file goes under APPDATA\zalriLor\MESSeries, and that
    ' folder is created if it is missing.
    If LayOutFilePath = "" Then 'LayoutFilepath是在Form1(Page)中設置的屬性
      If Not Directory.Exists(Environment.GetEnvironmentVariable("APPDATA") & "\zalriLor\MESSeries") Then
        Directory.CreateDirectory(Environment.GetEnvironmentVariable("APPDATA") & "\zalriLor\MESSeries")
      End If

      strLayoutFile = Environment.GetEnvironmentVariable("APPDATA") & "\zalriLor\MESSeries\" & strFileName
    Else
      Try
        If Not Directory.Exists(LayOutFilePath) Then
          Directory.CreateDirectory(LayOutFilePath)
        End If
        strLayoutFile = LayOutFilePath & "\" & strFileName
      Catch ex As Exception
        ' If the custom folder cannot be checked or created, the file falls back to the APPDATA
        ' folder, so strLayoutFile is still set.
        If Not Directory.Exists(Environment.GetEnvironmentVariable("APPDATA") & "\zalriLor\MESSeries") Then
          Directory.CreateDirectory(Environment.GetEnvironmentVariable("APPDATA") & "\zalriLor\MESSeries")
        End If

        strLayoutFile = Environment.GetEnvironmentVariable("APPDATA") & "\zalriLor\MESSeries\" & strFileName
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Applies the saved layout file to UltraGrid1 through funLoad_Invidual_LayOut.
  ''' </summary>
  Private Sub funInitial_UltraGrid()
    Dim oLayout As Infragistics.Win.UltraWinGrid.UltraGridLayout
    oLayout = UltraGrid1.DisplayLayout
    funLoad_Invidual_LayOut()
    oLayout = Nothing
  End Sub

  ''' <summary>
  ''' Returns the path chosen in the save dialog, or an empty string on cancel, which Export treats
  ''' as nothing to do. FilterIndex 1 preselects .xlsx, AddExtension appends the selected filter's
  ''' extension when none is typed, and OverwritePrompt asks before replacing a file.
  ''' </summary>
  Private Function funGetFileName() As String
    Dim tmpFileName As String = Me.Identity.ToString & ".xlsx"

    dlgSaveFile.Title = "Export File"
    dlgSaveFile.AddExtension = True
    dlgSaveFile.Filter = "Excel File (*.xlsx)|*.xlsx|Excel File 97-2003 (*.xls)|*.xls"
    dlgSaveFile.FilterIndex = 1
    dlgSaveFile.CreatePrompt = False
    dlgSaveFile.OverwritePrompt = True

    If dlgSaveFile.ShowDialog = Windows.Forms.DialogResult.OK Then
      tmpFileName = dlgSaveFile.FileName
    Else
      tmpFileName = ""
    End If

    Return tmpFileName
  End Function

End Class
