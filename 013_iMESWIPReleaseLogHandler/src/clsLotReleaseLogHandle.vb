' Builds the text of SQL statements that record a lot's release history: a row in
' tblWIPReleaseLog, component rows in tblWIPReleaseLogComponent and a bin-count row in
' tblWIPReleaseLogBIN. funCreateSQL is the entry point. When funCheckExistCustomer finds an add-on
' method, every argument goes to that method instead. Otherwise the lot, component and bin
' builders run in that order, and the lot builder writes the serials it resolves back into the
' locals that the later builders receive. The builders query the database only to fill gaps and to
' skip rows already logged; the inserts come back as text and, when set, are also appended to
' ColSQL and ColSQL_Rows.
Imports velvaNex.Settings
Imports velvaNex.Base
Imports velvaNex.DataBase
Imports velvaNex.DataBase.DataTrans_Agent
Imports velvaNex.Base.iMESConst
Public Class clsLotReleaseLogHandle

    ''' <summary>
    ''' Read once in the constructor; the database type and connection string below both come from
    ''' it.
    ''' </summary>
    Dim objSetting As velvaNex.Settings.AppSettings
    ''' <summary>
    ''' Each builder opens and closes its own connection with this string for its lookups. The
    ''' add-on also receives it so it can query the same database.
    ''' </summary>
    Dim strConnectionString As String
    ''' <summary>
    ''' Holds the database type read at construction. funGetBinColumns takes its own type argument
    ''' rather than this value.
    ''' </summary>
    Dim strDataBaseType As String
    ''' <summary>
    ''' Counter written into the SysActiveSequence column of each lot log row. It goes up by one
    ''' just before each lot log statement is built, so after funInitSysActiveSequence the first row
    ''' gets 1, the next 2, and so on. Component and bin rows do not advance it. The add-on path
    ''' receives the current value but does not raise it here.
    ''' </summary>
    Private Property SysActiveSequence() As Integer = 0

    ''' <summary>
    ''' Written unchecked into each lot log row; unlike UserNo and EventTime, an unset value is not
    ''' rejected.
    ''' </summary>
    Public Property UserActiveId() As Integer = iMESConst.defInt  '變更人員的活動ID 

    ''' <summary>
    ''' Passed to the lot builder on every call. If it is empty or still unset when a LotNo is
    ''' given, the lot builder throws "UserNo Not Found".
    ''' </summary>
    Public Property UserNo() As String = iMESConst.defStr      '變更人員 

    ''' <summary>
    ''' Must be set before any lot log row is built, or the lot builder throws. In the insert it is
    ''' formatted down to seconds.
    ''' </summary>
    Public Property EventTime() As Date = iMESConst.defDateTime  '變更時間

    ''' <summary>
    ''' Default for the ERP_Name column; a LotData.ERPName that is set overrides it for that row.
    ''' </summary>
    Public Property ERPName() As String = iMESConst.defStr   '所屬ERP名稱  

    ''' <summary>
    ''' When the caller sets this, every statement the class generates is appended here in call
    ''' order, including the delete statements and the add-on's statements.
    ''' </summary>
    Public Property ColSQL As Collection
    ''' <summary>
    ''' Kept in step with ColSQL: a -1 is appended for each statement added there, so when both
    ''' collections are set their counts stay equal.
    ''' </summary>
    Public Property ColSQL_Rows As Collection   '回傳tab
    ''' <summary>
    ''' When set, component rows are not returned as separate inserts. Instead
    ''' funCreateComponentLogSQL adds one parameterized insert with per-row arrays to this
    ''' dictionary, keyed by intSQLIndex.
    ''' </summary>
    Public Property oSQLContent As Dictionary(Of UInt32, velvaNex.DataBase._SQLContent)
    ''' <summary>
    ''' Key handed with oSQLContent to iMESSql.funAddSQLContent; it starts at 1.
    ''' </summary>
    Public Property intSQLIndex As UInt32 = 1
    ''' <summary>
    ''' Reads the database type first because the connection string is looked up by that type. The
    ''' other constructors chain to this one, so every instance has both values.
    ''' </summary>
    Public Sub New()
        objSetting = New velvaNex.Settings.AppSettings
        strDataBaseType = objSetting.GetDataBaseType
        strConnectionString = objSetting.GetConnectionString(strDataBaseType)
    End Sub
    ''' <summary>
    ''' The overloads chain: each one sets one more of UserActiveId, UserNo, EventTime and ERPName
    ''' on top of the previous overload.
    ''' </summary>
    Public Sub New(ByVal UserActiveID As Integer)
        Me.New()
        Me.UserActiveId = UserActiveID
    End Sub
    Public Sub New(UserActiveID As Integer, ByVal UserNo As String)
        Me.New(UserActiveID)
        Me.UserNo = UserNo
    End Sub
    Public Sub New(UserActiveID As Integer, ByVal UserNo As String, ByVal EventTime As Date)
        Me.New(UserActiveID, UserNo)
        Me.EventTime = EventTime
    End Sub
    Public Sub New(UserActiveID As Integer, ByVal UserNo As String, ByVal EventTime As Date, ByVal ERPName As String)
        Me.New(UserActiveID, UserNo, EventTime)
        Me.ERPName = ERPName
    End Sub
    ''' <summary>
    ''' Resets the sequence counter so the next lot log row is numbered 1. Call it when starting a
    ''' new set of rows that should be numbered from the beginning.
    ''' </summary>
    Public Sub funInitSysActiveSequence()
        Me.SysActiveSequence = 0
    End Sub
    ''' <summary>
    ''' Returns the statements for one call in order: the lot log first, then the component inserts,
    ''' then the bin insert. Each part is optional: the lot row is built only when LotNo is set,
    ''' component rows only for a non-empty list, and the bin row only when BinData is given.
    ''' LotSerial and LogGroupSerial may be left unset, because the lot step resolves them and
    ''' updates these parameters for the later steps. Exceptions from the builders propagate to the
    ''' caller, and statements already appended to ColSQL stay there.
    ''' </summary>
    Public Function funCreateSQL(Optional ByVal LotData As clsLotData = Nothing,
                                       Optional ByVal ERFData As clsLotData.clsERF = Nothing,
                                       Optional ByVal WaitData As clsLotData.clsWait = Nothing,
                                       Optional ByVal ChangeProductData As clsLotData.clsChangeProduct = Nothing,
                                       Optional ByVal ChangeLotData As clsLotData.clsChangeLot = Nothing,
                                       Optional ByVal ChangeInventoryData As clsLotData.clsChangeInventory = Nothing,
                                       Optional ByVal ComponentDataList As List(Of clsComponentData) = Nothing,
                                       Optional ByVal BinData As clsBinData = Nothing,
                                       Optional ByVal LotNo As String = iMESConst.defStr,
                                       Optional ByVal LotSerial As String = iMESConst.defStr,
                                       Optional ByVal LogGroupSerial As String = iMESConst.defStr,
                                       Optional ByVal SysActiveId As Integer = iMESConst.defInt,
                                       Optional ByVal ReferenceLotNo As String = iMESConst.defStr,
                                       Optional Customer_Field As Dictionary(Of String, Object) = Nothing) As List(Of String)

        Dim lstSQL As List(Of String) = New List(Of String)
        Dim strExecuteSQL As String = ""

        ' With no lot number, no components and no bin data there is nothing to log, so an empty
        ' list is returned before the add-on lookup. An empty but non-null ComponentDataList still
        ' passes this check.
        If (String.IsNullOrEmpty(LotNo) OrElse LotNo = iMESConst.defStr) AndAlso ComponentDataList Is Nothing AndAlso BinData Is Nothing Then Return lstSQL
        ' The add-on lookup loads the assembly again on every call. When the lookup fails for any
        ' reason it yields Nothing, and the built-in steps run.
        Dim oClsReflectionData As clsReflectionData = funCheckExistCustomer("funCreateSQL")
        ' When the add-on supplies a matching method, it does all the work and none of the steps
        ' below run. Its statements are returned in lstSQL and handed on in ColSQL and ColSQL_Rows,
        ' as the steps' own are.
        If Not oClsReflectionData Is Nothing Then '改為呼叫客戶端程式
            ' Activator.CreateInstance with only a type needs a public parameterless constructor
            ' on the add-on class.
            Dim objTarget As Object = Activator.CreateInstance(oClsReflectionData.MainType) '建立物件實體
            ' Only fields are matched, public or not, and only by exact name. A VB auto-property
            ' in the add-on keeps its value in a backing field whose name starts with an
            ' underscore, so such a property would not receive these values.
            Dim fields = oClsReflectionData.MainType.GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
            For Each field In fields   '取出並設定物件內的屬性值
                If field.Name = "SysActiveSequence" Then
                    field.SetValue(objTarget, Me.SysActiveSequence)
                ElseIf field.Name = "UserActiveId" Then
                    field.SetValue(objTarget, Me.UserActiveId)
                ElseIf field.Name = "UserNo" Then
                    field.SetValue(objTarget, Me.UserNo)
                ElseIf field.Name = "EventTime" Then
                    field.SetValue(objTarget, Me.EventTime)
                ElseIf field.Name = "strConnectionString" Then
                    ' The connection string and database type let the add-on run its own lookups
                    ' against the same database.
                    field.SetValue(objTarget, Me.strConnectionString)
                ElseIf field.Name = "strDataBaseType" Then
                    field.SetValue(objTarget, Me.strDataBaseType)
                ElseIf field.Name = "ERPName" Then
                    field.SetValue(objTarget, Me.ERPName)
                End If
            Next
            ' Invoke passes these fourteen arguments by position, so the add-on method must
            ' declare them in the same order and with compatible types. An exception thrown inside
            ' the add-on arrives wrapped in a TargetInvocationException.
            Dim rtnobj As Object = oClsReflectionData.MainMethod.Invoke(
                                                                        objTarget, New Object() {LotData,
            ERFData, WaitData, ChangeProductData, ChangeLotData, ChangeInventoryData, ComponentDataList, BinData, LotNo, LotSerial, LogGroupSerial, SysActiveId, ReferenceLotNo, Customer_Field})  '執行客製方法
            '呼叫客端端共用類方法時，需轉回物件
            Dim oList = CType(rtnobj, IEnumerable)
            For Each item As String In oList
                lstSQL.Add(item)
                If Me.ColSQL IsNot Nothing Then Me.ColSQL.Add(item.ToString)   '回傳sql
                If Me.ColSQL_Rows IsNot Nothing Then Me.ColSQL_Rows.Add(-1)   '回傳sql
            Next


        Else
            ' The counter is raised before the lot statement is built, so the row carries the new
            ' value. It stays raised even if the lot builder then throws.
            If Not String.IsNullOrEmpty(LotNo) AndAlso LotNo <> iMESConst.defStr Then
                Me.SysActiveSequence = Me.SysActiveSequence + 1
                ' LotSerial and LogGroupSerial are passed by reference, so the serials the lot
                ' builder resolves replace this method's copies and reach the component and bin
                ' builders below. UserNo here is the instance property, not a parameter.
                strExecuteSQL = funCreateLotLogSQL(LotData, LotNo, LotSerial, LogGroupSerial, UserNo, SysActiveId, ReferenceLotNo, ERFData, WaitData, ChangeProductData, ChangeLotData, ChangeInventoryData, Customer_Field)
                lstSQL.Add(strExecuteSQL)

                If Me.ColSQL IsNot Nothing Then Me.ColSQL.Add(strExecuteSQL)   '回傳sql
                If Me.ColSQL_Rows IsNot Nothing Then Me.ColSQL_Rows.Add(-1)   '回傳sql
            End If

            If ComponentDataList IsNot Nothing AndAlso ComponentDataList.Count > 0 Then
                ' This builder receives the serials as updated by the lot step, when that step
                ' ran.
                Dim lstComponentSql As List(Of String) = funCreateComponentLogSQL(ComponentDataList, LotNo, LotSerial, LogGroupSerial, Customer_Field)
                ' With oSQLContent set, the builder has already placed the component rows in
                ' oSQLContent as one parameterized statement. The per-row inserts it returns are
                ' therefore left out of both the result and ColSQL.
                If Me.oSQLContent Is Nothing Then
                    For Each strsql As String In lstComponentSql
                        lstSQL.Add(strsql)
                        If Me.ColSQL IsNot Nothing Then Me.ColSQL.Add(strsql)   '回傳sql
                        If Me.ColSQL_Rows IsNot Nothing Then Me.ColSQL_Rows.Add(-1)   '回傳sql
                    Next
                End If
            End If

            If BinData IsNot Nothing Then
                strExecuteSQL = funCreateBinLogSQL(BinData, LotNo, LotSerial, LogGroupSerial, Customer_Field)
                ' An empty string from the bin builder means a bin row already exists for this lot
                ' serial, so nothing is added.
                If strExecuteSQL <> "" Then
                    lstSQL.Add(strExecuteSQL)
                    If Me.ColSQL IsNot Nothing Then Me.ColSQL.Add(strExecuteSQL)   '回傳sql
                    If Me.ColSQL_Rows IsNot Nothing Then Me.ColSQL_Rows.Add(-1)   '回傳sql
                End If
            End If
        End If

        Return lstSQL
    End Function

    ''' <summary>
    ''' Builds one insert into tblWIPReleaseLog. Each value comes from the first of three sources
    ''' that supplies it: a field set in LotData, then the current state of ReferenceLotNo read from
    ''' tblWIPLotState joined with tblWIPLotBasis, then the unset default. Optional columns are
    ''' appended only when their values are set. LotSerial and LogGroupSerial are ByRef and receive
    ''' the resolved values, but only when the statement is built without error.
    ''' </summary>
    Private Function funCreateLotLogSQL(ByVal LotData As clsLotData,
                                        Optional ByVal LotNo As String = iMESConst.defStr,
                                        Optional ByRef LotSerial As String = iMESConst.defStr,
                                        Optional ByRef LogGroupSerial As String = iMESConst.defStr,
                                        Optional ByVal UserNo As String = iMESConst.defStr,
                                        Optional ByVal SysActiveId As Integer = iMESConst.defInt,
                                        Optional ByVal ReferenceLotNo As String = iMESConst.defStr,
                               Optional ByVal ERFData As clsLotData.clsERF = Nothing,
                               Optional ByVal WaitData As clsLotData.clsWait = Nothing,
                               Optional ByVal ChangeProductData As clsLotData.clsChangeProduct = Nothing,
                               Optional ByVal ChangeLotData As clsLotData.clsChangeLot = Nothing,
                               Optional ByVal ChangeInventoryData As clsLotData.clsChangeInventory = Nothing,
                               Optional Customer_Field As Dictionary(Of String, Object) = Nothing) As String

        Dim strSQL As String = ""
        Dim columns As String = ""  '選項欄位
        Dim values As String = ""   '選項值

        ' Working copies, so the ByRef arguments change only after the statement has been fully
        ' built.
        Dim _LotSerial As String = LotSerial
        Dim _LogGroupSerial As String = LogGroupSerial
        ' The quantities start at the unset marker so the lookup below can tell whether LotData
        ' supplied them.
        Dim CurQty As Decimal = CLng(defInt)
        Dim CurUnitNo As String = iMESConst.defStr
        Dim SysQty As Decimal = CLng(defInt)
        Dim SysUnitNo As String = iMESConst.defStr
        ' Scrap and loss start at 0, not at the unset marker, and are never filled from the
        ' lookup. They are written as 0 unless LotData sets them.
        Dim ScrapQty As Decimal = 0
        Dim LossQty As Decimal = 0
        Dim LotStamp As Integer = iMESConst.defInt
        Dim OPNo As String = iMESConst.defStr
        Dim NodeId As String = iMESConst.defStr
        Dim ProductNo As String = iMESConst.defStr
        Dim ProductVersion As String = iMESConst.defStr
        ' These three are held as strings but are initialised from the integer marker and compared
        ' against it. They are written unquoted, as numbers.
        Dim InSPCType As String = iMESConst.defInt
        Dim LotDispType As String = iMESConst.defInt
        Dim CloseType As String = iMESConst.defInt
        Dim _ERPName As String = ERPName

        Dim dbConnection As IDbConnection = Nothing
        Dim drSource As System.Data.Common.DbDataReader = Nothing

        Try
            ' Each of these checks throws before any connection is opened. A LotNo, SysActiveId,
            ' EventTime and UserNo are all required for a lot log row.
            If String.IsNullOrEmpty(LotNo) OrElse LotNo = iMESConst.defStr Then Throw New Exception("LotNo Not Found")
            If SysActiveId = iMESConst.defInt Then Throw New Exception("SysActiveId Not Found")
            If Me.EventTime = iMESConst.defDateTime Then Throw New Exception("EventTime Not Found")
            If String.IsNullOrEmpty(UserNo) OrElse UserNo = iMESConst.defStr Then Throw New Exception("UserNo Not Found")
            ' A LotData field counts as supplied only when it differs from the unset marker; for
            ' string fields, an empty value also counts as not supplied.
            If Not LotData Is Nothing Then
                If Not String.IsNullOrEmpty(LotData.ProductNo) AndAlso LotData.ProductNo <> iMESConst.defStr Then ProductNo = LotData.ProductNo
                If Not String.IsNullOrEmpty(LotData.ProductVersion) AndAlso LotData.ProductVersion <> iMESConst.defStr Then ProductVersion = LotData.ProductVersion
                If Not String.IsNullOrEmpty(LotData.CurUnitNo) AndAlso LotData.CurUnitNo <> iMESConst.defStr Then CurUnitNo = LotData.CurUnitNo
                If Not String.IsNullOrEmpty(LotData.SysUnitNo) AndAlso LotData.SysUnitNo <> iMESConst.defStr Then SysUnitNo = LotData.SysUnitNo
                If Not String.IsNullOrEmpty(LotData.OPNo) AndAlso LotData.OPNo <> iMESConst.defStr Then OPNo = LotData.OPNo
                If Not String.IsNullOrEmpty(LotData.NodeId) AndAlso LotData.NodeId <> iMESConst.defStr Then NodeId = LotData.NodeId
                If Not String.IsNullOrEmpty(LotData.ERPName) AndAlso LotData.ERPName <> iMESConst.defStr Then _ERPName = LotData.ERPName
                If LotData.CurQty <> iMESConst.defInt Then CurQty = LotData.CurQty
                If LotData.SysQty <> iMESConst.defInt Then SysQty = LotData.SysQty
                If LotData.ScrapQty <> iMESConst.defInt Then ScrapQty = LotData.ScrapQty
                If LotData.LossQty <> iMESConst.defInt Then LossQty = LotData.LossQty
                If LotData.InSPCType <> iMESConst.defInt Then InSPCType = LotData.InSPCType
                If LotData.LotDispType <> iMESConst.defInt Then LotDispType = LotData.LotDispType
                If LotData.CloseType <> iMESConst.defInt Then CloseType = LotData.CloseType
                If LotData.LotStamp <> iMESConst.defInt Then LotStamp = LotData.LotStamp
            End If


            ' The lookup uses ReferenceLotNo, not LotNo, so the row can take its serials,
            ' quantities, route and product from the lot it refers to. Only fields still unset are
            ' filled from it.
            strSQL = " Select B.LotSerial,B.LogGroupSerial,B.CurQty,B.CurUnitNo,B.SysQty,B.SysUnitNo,B.LotStamp,B.OPNo,B.NodeId,A.ProductNo,A.ProductVersion " & _
                        " From tblWIPLotBasis A " & _
                        " Left Join tblWIPLotState B On A.BaseLotNo = B.BaseLotNo " & _
                        " Where B.LotNo='" & funSqlText(ReferenceLotNo) & "'"

            dbConnection = velvaNex.DataBase.iMESSql.CreateConnection(Me.strConnectionString)

            drSource = velvaNex.DataBase.iMESSql.ExecuteSQLQuery_Reader(strSQL, dbConnection)

            ' When no row matches, every field keeps the value set above. Only the first row is
            ' read.
            If drSource.Read = True Then
                ' Example: LotData sets CurQty to 50 and leaves OPNo unset, and the reference row
                ' has CurQty 40 and OPNo OP1. The log row then gets CurQty 50 and OPNo OP1.
                If _LotSerial = iMESConst.defStr AndAlso Not Microsoft.VisualBasic.IsDBNull(drSource.Item("LotSerial")) Then
                    _LotSerial = drSource.Item("LotSerial").ToString
                End If
                If _LogGroupSerial = iMESConst.defStr AndAlso Not Microsoft.VisualBasic.IsDBNull(drSource.Item("LogGroupSerial")) Then
                    _LogGroupSerial = drSource.Item("LogGroupSerial").ToString
                End If
                If CurQty = iMESConst.defInt AndAlso Not Microsoft.VisualBasic.IsDBNull(drSource.Item("CurQty")) Then
                    CurQty = drSource.Item("CurQty").ToString
                End If
                If CurUnitNo = iMESConst.defStr AndAlso Not Microsoft.VisualBasic.IsDBNull(drSource.Item("CurUnitNo")) Then
                    CurUnitNo = drSource.Item("CurUnitNo").ToString
                End If
                If SysQty = iMESConst.defInt AndAlso Not Microsoft.VisualBasic.IsDBNull(drSource.Item("SysQty")) Then
                    SysQty = drSource.Item("SysQty").ToString
                End If
                If SysUnitNo = iMESConst.defStr AndAlso Not Microsoft.VisualBasic.IsDBNull(drSource.Item("SysUnitNo")) Then
                    SysUnitNo = drSource.Item("SysUnitNo").ToString
                End If

                If LotStamp = iMESConst.defInt AndAlso Not Microsoft.VisualBasic.IsDBNull(drSource.Item("LotStamp")) Then
                    LotStamp = drSource.Item("LotStamp").ToString
                End If
                If OPNo = iMESConst.defStr AndAlso Not Microsoft.VisualBasic.IsDBNull(drSource.Item("OPNo")) Then
                    OPNo = drSource.Item("OPNo").ToString
                End If
                If NodeId = iMESConst.defStr AndAlso Not Microsoft.VisualBasic.IsDBNull(drSource.Item("NodeId")) Then
                    NodeId = drSource.Item("NodeId").ToString
                End If
                If ProductNo = iMESConst.defStr AndAlso Not Microsoft.VisualBasic.IsDBNull(drSource.Item("ProductNo")) Then
                    ProductNo = drSource.Item("ProductNo").ToString
                End If
                If ProductVersion = iMESConst.defStr AndAlso Not Microsoft.VisualBasic.IsDBNull(drSource.Item("ProductVersion")) Then
                    ProductVersion = drSource.Item("ProductVersion").ToString
                End If
            End If


            ' The reader is closed before the inventory lookups open new readers on the same
            ' connection.
            drSource.Close()

            ' LogGroupSerial is an optional column here. LotSerial, by contrast, is always in the
            ' fixed column list, even when no value was found for it.
            If Not String.IsNullOrEmpty(_LogGroupSerial) And _LogGroupSerial <> iMESConst.defStr Then
                columns = columns & ",LogGroupSerial"
                values = values & ",'" & funSqlText(_LogGroupSerial) & "'"
            End If

            If InSPCType <> iMESConst.defInt Then
                columns = columns & ",InSPCType"
                values = values & "," & InSPCType
            End If

            If LotDispType <> iMESConst.defInt Then
                columns = columns & ",LotDispType"
                values = values & "," & LotDispType
            End If

            If CloseType <> iMESConst.defInt Then
                columns = columns & ",CloseType"
                values = values & "," & CloseType
            End If

            If Not String.IsNullOrEmpty(_ERPName) AndAlso _ERPName <> iMESConst.defStr Then
                columns = columns & ",ERP_Name"
                values = values & ",'" & funSqlText(_ERPName) & "'"
            End If

            ' Each optional group adds columns only for its own fields that are set, and a group
            ' passed as Nothing adds none. The column and value lists grow in the same order, each
            ' entry prefixed with a comma, so they line up after the fixed list in the insert.
            If Not ERFData Is Nothing Then
                If Not ERFData.ERFType = iMESConst.defInt Then
                    columns = columns & ",ERFType"
                    values = values & "," & ERFData.ERFType
                End If
                If Not String.IsNullOrEmpty(ERFData.ERFNo) AndAlso ERFData.ERFNo <> iMESConst.defStr Then
                    columns = columns & ",ERFNo"
                    values = values & ",'" & funSqlText(ERFData.ERFNo) & "'"
                End If
            End If

            If Not WaitData Is Nothing Then
                If Not WaitData.WaitType = iMESConst.defInt Then
                    columns = columns & ",WaitType"
                    values = values & "," & WaitData.WaitType
                End If
                If Not String.IsNullOrEmpty(WaitData.WaitNo) AndAlso WaitData.WaitNo <> iMESConst.defStr Then
                    columns = columns & ",WaitNo"
                    values = values & ",'" & funSqlText(WaitData.WaitNo) & "'"
                End If
            End If

            If Not ChangeProductData Is Nothing Then
                If Not ChangeProductData.ChangePRDType = iMESConst.defInt Then
                    columns = columns & ",ChangePRDType"
                    values = values & "," & ChangeProductData.ChangePRDType
                End If
                If Not String.IsNullOrEmpty(ChangeProductData.FromProductNo) AndAlso ChangeProductData.FromProductNo <> iMESConst.defStr Then
                    columns = columns & ",FromProductNo"
                    values = values & ",'" & funSqlText(ChangeProductData.FromProductNo) & "'"
                End If
                If Not String.IsNullOrEmpty(ChangeProductData.FromProductVersion) AndAlso ChangeProductData.FromProductVersion <> iMESConst.defStr Then
                    columns = columns & ",FromProductVersion"
                    values = values & ",'" & funSqlText(ChangeProductData.FromProductVersion) & "'"
                End If
                If Not String.IsNullOrEmpty(ChangeProductData.ToProductNo) AndAlso ChangeProductData.ToProductNo <> iMESConst.defStr Then
                    columns = columns & ",ToProductNo"
                    values = values & ",'" & funSqlText(ChangeProductData.ToProductNo) & "'"
                End If
                If Not String.IsNullOrEmpty(ChangeProductData.ToProductVersion) AndAlso ChangeProductData.ToProductVersion <> iMESConst.defStr Then
                    columns = columns & ",ToProductVersion"
                    values = values & ",'" & funSqlText(ChangeProductData.ToProductVersion) & "'"
                End If
            End If

            If Not ChangeLotData Is Nothing Then 'Release_Log紀錄 "LOT別異動類型與子母批" 欄位
                If Not ChangeLotData.SplitType = iMESConst.defInt Then
                    columns = columns & ",SplitType"
                    values = values & "," & ChangeLotData.SplitType
                End If
                If Not ChangeLotData.MergeType = iMESConst.defInt Then
                    columns = columns & ",MergeType"
                    values = values & "," & ChangeLotData.MergeType
                End If
                If Not String.IsNullOrEmpty(ChangeLotData.FromLotNo) AndAlso ChangeLotData.FromLotNo <> iMESConst.defStr Then
                    columns = columns & ",FromLotNo"
                    values = values & ",'" & funSqlText(ChangeLotData.FromLotNo) & "'"
                End If
                If Not String.IsNullOrEmpty(ChangeLotData.FromLotSerial) AndAlso ChangeLotData.FromLotSerial <> iMESConst.defStr Then
                    columns = columns & ",FromLotSerial"
                    values = values & ",'" & funSqlText(ChangeLotData.FromLotSerial) & "'"
                End If
                If Not String.IsNullOrEmpty(ChangeLotData.ToLotNo) AndAlso ChangeLotData.ToLotNo <> iMESConst.defStr Then
                    columns = columns & ",ToLotNo"
                    values = values & ",'" & funSqlText(ChangeLotData.ToLotNo) & "'"
                End If
                If Not String.IsNullOrEmpty(ChangeLotData.ToLotSerial) AndAlso ChangeLotData.ToLotSerial <> iMESConst.defStr Then
                    columns = columns & ",ToLotSerial"
                    values = values & ",'" & funSqlText(ChangeLotData.ToLotSerial) & "'"
                End If
            End If

            ' Inventory types given in ChangeInventoryData act only as defaults. When an inventory
            ' number is given and TBLINVINVENTORYBASIS has a non-null type for it, that type is
            ' used instead.
            If Not ChangeInventoryData Is Nothing Then
                Dim FromInventoryType As Integer = ChangeInventoryData.FromInventoryType
                Dim ToInventoryType As Integer = ChangeInventoryData.ToInventoryType
                If Not String.IsNullOrEmpty(ChangeInventoryData.FromInventoryNo) AndAlso ChangeInventoryData.FromInventoryNo <> iMESConst.defStr Then
                    strSQL = " Select InventoryType " & _
                                " From TBLINVINVENTORYBASIS " & _
                                " Where InventoryNo='" & funSqlText(ChangeInventoryData.FromInventoryNo) & "'"
                    ' This reuses the connection opened above; the earlier reader was closed
                    ' before this one is opened.
                    drSource = velvaNex.DataBase.iMESSql.ExecuteSQLQuery_Reader(strSQL, dbConnection)
                    If drSource.Read Then  '客製欄位-倉別
                        If Not IsDBNull(drSource.Item("InventoryType")) Then FromInventoryType = drSource.Item("InventoryType")
                    End If
                    drSource.Close()
                End If
                If Not String.IsNullOrEmpty(ChangeInventoryData.ToInventoryNo) AndAlso ChangeInventoryData.ToInventoryNo <> iMESConst.defStr Then
                    strSQL = " Select InventoryType " & _
                                " From TBLINVINVENTORYBASIS " & _
                                " Where InventoryNo='" & funSqlText(ChangeInventoryData.ToInventoryNo) & "'"
                    drSource = velvaNex.DataBase.iMESSql.ExecuteSQLQuery_Reader(strSQL, dbConnection)
                    If drSource.Read Then  '客製欄位-倉別
                        If Not IsDBNull(drSource.Item("InventoryType")) Then ToInventoryType = drSource.Item("InventoryType")
                    End If
                    drSource.Close()
                End If
                ' A type is written only when it is set, whether it came from the argument or from
                ' the lookup. The inventory and locator numbers are written independently of it.
                If Not FromInventoryType = iMESConst.defInt Then
                    columns = columns & ",FromInventoryType"
                    values = values & "," & FromInventoryType
                End If
                If Not String.IsNullOrEmpty(ChangeInventoryData.FromInventoryNo) AndAlso ChangeInventoryData.FromInventoryNo <> iMESConst.defStr Then
                    columns = columns & ",FromInventoryNo"
                    values = values & ",'" & funSqlText(ChangeInventoryData.FromInventoryNo) & "'"
                End If
                If Not String.IsNullOrEmpty(ChangeInventoryData.FromLocatorNo) AndAlso ChangeInventoryData.FromLocatorNo <> iMESConst.defStr Then
                    columns = columns & ",FromLocatorNo"
                    values = values & ",'" & funSqlText(ChangeInventoryData.FromLocatorNo) & "'"
                End If
                If Not ToInventoryType = iMESConst.defInt Then
                    columns = columns & ",ToInventoryType"
                    values = values & "," & ToInventoryType
                End If
                If Not String.IsNullOrEmpty(ChangeInventoryData.ToInventoryNo) AndAlso ChangeInventoryData.ToInventoryNo <> iMESConst.defStr Then
                    columns = columns & ",ToInventoryNo"
                    values = values & ",'" & funSqlText(ChangeInventoryData.ToInventoryNo) & "'"
                End If
                If Not String.IsNullOrEmpty(ChangeInventoryData.ToLocatorNo) AndAlso ChangeInventoryData.ToLocatorNo <> iMESConst.defStr Then
                    columns = columns & ",ToLocatorNo"
                    values = values & ",'" & funSqlText(ChangeInventoryData.ToLocatorNo) & "'"
                End If
            End If

            '開放客製欄位
            If Not Customer_Field Is Nothing Then
                ' The offsets are applied after the lookup, so they add to whichever value was
                ' chosen. Example: CurQty resolved as 40 from the reference lot with CurQty_plus
                ' of -5 writes 35. Each value must convert to Decimal.
                If Customer_Field.ContainsKey("CurQty_plus") Then
                    Dim intCurQty_plus As Decimal = Customer_Field("CurQty_plus")
                    CurQty = CurQty + intCurQty_plus
                End If
                If Customer_Field.ContainsKey("SysQty_plus") Then
                    Dim intSysQty_plus As Decimal = Customer_Field("SysQty_plus")
                    SysQty = SysQty + intSysQty_plus
                End If
            End If

            ' The fixed columns come first, then the optional ones in the order they were
            ' appended. EventTime is wrapped in To_Date with a matching mask, which is Oracle
            ' syntax. Numbers are written unquoted, and every string value passes through
            ' funSqlText.
            strSQL = "  Insert  Into  tblWIPReleaseLog " & _
                     " (LotNo  ,LotSerial,UserActiveId,SysActiveId,SysActiveSequence,EventTime,UserNo,ProductNo,ProductVersion,CurUnitNo,SysUnitNo,OPNo,NodeId,CurQty,SysQty,ScrapQty,LossQty,LotStamp " & columns & ") " & _
                     " Values ('" & funSqlText(LotNo) & "','" & funSqlText(_LotSerial) & "'," & _
                     UserActiveId & "," & SysActiveId & "," & _
                     SysActiveSequence & ",To_Date('" & Microsoft.VisualBasic.Format(Me.EventTime, "yyyy/MM/dd HH:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')" & " ,'" &
                     funSqlText(UserNo) & "','" & funSqlText(ProductNo) & "','" & funSqlText(ProductVersion) & "','" &
                     funSqlText(CurUnitNo) & "','" & funSqlText(SysUnitNo) & "','" & funSqlText(OPNo) & "','" & funSqlText(NodeId) & "'," &
                     CurQty & "," & SysQty & "," & ScrapQty & "," & LossQty & "," & LotStamp & _
                     values & ")"

            ' The resolved serials go back to the caller only here, after the statement is
            ' complete.
            LotSerial = _LotSerial
            LogGroupSerial = _LogGroupSerial
            Return strSQL
        Catch ex As Exception
            Throw

        Finally
            ' This runs on both success and failure. Only the last reader opened is disposed here;
            ' the earlier ones were closed where they were used.
            iMESSql.CloseConnection(dbConnection)
            If Not drSource Is Nothing Then drSource.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Builds inserts into tblWIPReleaseLogComponent, one for each component not already logged
    ''' under the lot serial. When oSQLContent is set, it also adds one parameterized insert
    ''' carrying per-row arrays. LotSerial and LogGroupSerial are ByVal here, so serials looked up
    ''' inside this method stay local to it.
    ''' </summary>
    Private Function funCreateComponentLogSQL(ByVal ComponentDataList As List(Of clsComponentData),
                                              Optional ByVal LotNo As String = iMESConst.defStr,
                                              Optional ByVal LotSerial As String = iMESConst.defStr,
                                              Optional ByVal LogGroupSerial As String = iMESConst.defStr,
                                              Optional Customer_Field As Dictionary(Of String, Object) = Nothing) As List(Of String)

        Dim lstSQL As List(Of String) = New List(Of String)
        Dim strSQL As String = ""

        Dim strExecuteSQL As String = ""
        Dim columnsValue As String = ""
        Dim paramsValue As String = ""

        Dim dbConnection As IDbConnection = Nothing
        Dim drSource As System.Data.Common.DbDataReader = Nothing

        Try
            dbConnection = velvaNex.DataBase.iMESSql.CreateConnection(Me.strConnectionString)
            ' Every entry is validated before any statement is built, so one entry without a
            ' ComponentNo yields no statements at all.
            For Each ComponentData As clsComponentData In ComponentDataList
                If String.IsNullOrEmpty(ComponentData.ComponentNo) OrElse ComponentData.ComponentNo = iMESConst.defStr Then Throw New Exception("ComponentNo Not Found")
            Next

            ' Serials are looked up by LotNo only when a LotNo is given and at least one serial is
            ' still unset. When funCreateSQL ran the lot step, they may already be resolved.
            If LotNo <> iMESConst.defStr AndAlso (LotSerial = iMESConst.defStr OrElse LogGroupSerial = iMESConst.defStr) Then
                strSQL = " Select LotSerial,LogGroupSerial From tblWIPLotState Where LotNo='" & funSqlText(LotNo) & "'"

                drSource = velvaNex.DataBase.iMESSql.ExecuteSQLQuery_Reader(strSQL, dbConnection)

                If drSource.Read = True Then
                    If LotSerial = iMESConst.defStr AndAlso Not Microsoft.VisualBasic.IsDBNull(drSource.Item("LotSerial")) Then
                        LotSerial = drSource.Item("LotSerial").ToString
                    End If
                    If LogGroupSerial = iMESConst.defStr AndAlso Not Microsoft.VisualBasic.IsDBNull(drSource.Item("LogGroupSerial")) Then
                        LogGroupSerial = drSource.Item("LogGroupSerial").ToString
                    End If
                End If

                drSource.Close()
            End If

            ' Rows cannot be keyed without a lot serial, so this throws. With no LotNo, the caller
            ' must pass LotSerial directly.
            If String.IsNullOrEmpty(LotSerial) OrElse LotSerial = iMESConst.defStr Then Throw New Exception("LotSerial Not Found")

            Dim dtResult As New DataTable
            ' The components already logged under this serial are loaded once and then checked in
            ' memory below.
            strSQL = " Select ComponentNo From tblWIPReleaseLogComponent Where LotSerial='" & funSqlText(LotSerial) & "'"
            iMESSql.ExecuteSQLQuery_Adapter(strSQL, dtResult, dbConnection)

            ' The arrays are sized to the full list, but ParamIndex only advances for written
            ' components, and only that many rows are bound.
            Dim ComponentNoArr(ComponentDataList.Count - 1) As String, LogGroupSerialArr(ComponentDataList.Count - 1) As String
            Dim CPassArr(ComponentDataList.Count - 1) As Integer, In_GoodQtyArr(ComponentDataList.Count - 1) As Integer, In_ScrapQtyArr(ComponentDataList.Count - 1) As Integer
            Dim Out_GoodQtyArr(ComponentDataList.Count - 1) As Integer, Out_ScrapQtyArr(ComponentDataList.Count - 1) As Integer, UnitNoArr(ComponentDataList.Count - 1) As String
            Dim ParamIndex As Integer = 0
            ' These three dictionaries hold column types, string arrays and integer arrays by
            ' column name; they are passed to funAddSQLContent.
            Dim dicDataType As New Dictionary(Of String, String)
            Dim dicScmValue As New Dictionary(Of String, String())
            Dim dicIdxValue As New Dictionary(Of String, Integer())

            For Each ComponentData As clsComponentData In ComponentDataList
                Dim ComponentNo As String = ComponentData.ComponentNo, CPass As Integer = ComponentData.CPass, In_GoodQty As Decimal = ComponentData.In_GoodQty, In_ScrapQty As Decimal = ComponentData.In_ScrapQty, Out_GoodQty As Decimal = ComponentData.Out_GoodQty, Out_ScrapQty As Decimal = ComponentData.Out_ScrapQty, UnitNo As String = ComponentData.UnitNo

                ' The empty Then branch skips a component. A component is skipped when it already
                ' appears in the log under this serial, unless Customer_Field holds
                ' NOTCHECKCOMPONENT with a value other than True; in that case existing components
                ' are written again. Example: with A already logged, a list of A and B, and no
                ' such key, only B gets an insert.
                If (Not (Customer_Field IsNot Nothing AndAlso Customer_Field.ContainsKey("NOTCHECKCOMPONENT")) OrElse Customer_Field("NOTCHECKCOMPONENT") = True) AndAlso (dtResult.Rows.Count > 0 AndAlso dtResult.Select("ComponentNo='" & funSqlText(ComponentNo) & "'").Length > 0) Then '客戶端開關
                Else
                    ' The per-row column list, parameter list and literal values are rebuilt from
                    ' scratch for each component that is written.
                    strSQL = ""
                    columnsValue = ",ComponentNo"
                    paramsValue = ",:ComponentNo"
                    strExecuteSQL = ",'" & funSqlText(ComponentNo) & "'"
                    ' ParamIndex is this component's slot in every array. The arrays hold only
                    ' written components, packed from index 0.
                    ComponentNoArr(ParamIndex) = ComponentNo

                    If Not String.IsNullOrEmpty(LogGroupSerial) AndAlso LogGroupSerial <> iMESConst.defStr Then
                        columnsValue = columnsValue & ",LogGroupSerial"
                        paramsValue = paramsValue & ",:LogGroupSerial"
                        strExecuteSQL = strExecuteSQL & ",'" & funSqlText(LogGroupSerial) & "'"
                        LogGroupSerialArr(ParamIndex) = LogGroupSerial
                    End If

                    ' Optional columns follow the same unset-marker rule as in the lot builder.
                    ' Literal numeric values here are written inside quotes.
                    If Not CPass = iMESConst.defInt Then
                        columnsValue = columnsValue & ",CPass"
                        paramsValue = paramsValue & ",:CPass"
                        strExecuteSQL = strExecuteSQL & ",'" & CPass & "'"
                        CPassArr(ParamIndex) = CPass
                    End If

                    If Not In_GoodQty = iMESConst.defInt Then
                        columnsValue = columnsValue & ",In_GoodQty"
                        paramsValue = paramsValue & ",:In_GoodQty"
                        strExecuteSQL = strExecuteSQL & ",'" & In_GoodQty & "'"
                        ' Assigning the Decimal to the Integer array converts it, which matches
                        ' the Int32 type declared for this column below.
                        In_GoodQtyArr(ParamIndex) = In_GoodQty
                    End If
                    If Not In_ScrapQty = iMESConst.defInt Then
                        columnsValue = columnsValue & ",In_ScrapQty"
                        paramsValue = paramsValue & ",:In_ScrapQty"
                        strExecuteSQL = strExecuteSQL & ",'" & In_ScrapQty & "'"
                        In_ScrapQtyArr(ParamIndex) = In_ScrapQty
                    End If
                    If Not Out_GoodQty = iMESConst.defInt Then
                        columnsValue = columnsValue & ",Out_GoodQty"
                        paramsValue = paramsValue & ",:Out_GoodQty"
                        strExecuteSQL = strExecuteSQL & ",'" & Out_GoodQty & "'"
                        Out_GoodQtyArr(ParamIndex) = Out_GoodQty
                    End If
                    If Not Out_ScrapQty = iMESConst.defInt Then
                        columnsValue = columnsValue & ",Out_ScrapQty"
                        paramsValue = paramsValue & ",:Out_ScrapQty"
                        strExecuteSQL = strExecuteSQL & ",'" & Out_ScrapQty & "'"
                        Out_ScrapQtyArr(ParamIndex) = Out_ScrapQty
                    End If
                    If Not String.IsNullOrEmpty(UnitNo) AndAlso UnitNo <> iMESConst.defStr Then
                        columnsValue = columnsValue & ",UnitNo"
                        paramsValue = paramsValue & ",:UnitNo"
                        strExecuteSQL = strExecuteSQL & ",'" & funSqlText(UnitNo) & "'"
                        UnitNoArr(ParamIndex) = UnitNo
                    End If

                    ' Counts the written components; the total becomes the row count of the
                    ' parameterized statement.
                    ParamIndex = ParamIndex + 1

                    strSQL = "  Insert  Into  tblWIPReleaseLogComponent" & _
                            "  (LotSerial " & columnsValue & ")" & _
                            "  Values ('" & funSqlText(LotSerial) & "'" & strExecuteSQL & ")"

                    lstSQL.Add(strSQL)
                End If
            Next

            ' columnsValue still holds the column list of the last written component, so the
            ' parameterized statement uses those columns for every row. It is empty, and nothing
            ' is added, when no component was written.
            If Me.oSQLContent IsNot Nothing AndAlso columnsValue <> "" Then
                ' A type is declared for every column, even for columns that are absent from
                ' columnsValue.
                dicDataType.Add("ComponentNo", "Varchar")
                dicDataType.Add("LogGroupSerial", "Varchar")
                dicDataType.Add("CPass", "Int32")
                dicDataType.Add("In_GoodQty", "Int32")
                dicDataType.Add("In_ScrapQty", "Int32")
                dicDataType.Add("Out_GoodQty", "Int32")
                dicDataType.Add("Out_ScrapQty", "Int32")
                dicDataType.Add("UnitNo", "Varchar")

                dicScmValue.Add("ComponentNo", ComponentNoArr)
                dicScmValue.Add("LogGroupSerial", LogGroupSerialArr)

                dicIdxValue.Add("CPass", CPassArr)
                dicIdxValue.Add("In_GoodQty", In_GoodQtyArr)
                dicIdxValue.Add("In_ScrapQty", In_ScrapQtyArr)
                dicIdxValue.Add("Out_GoodQty", Out_GoodQtyArr)
                dicIdxValue.Add("Out_ScrapQty", Out_ScrapQtyArr)

                dicScmValue.Add("UnitNo", UnitNoArr)

                ' LotSerial stays a quoted literal, shared by all rows. The other columns are
                ' bound through the :name placeholders from the arrays.
                strSQL = "Insert  Into  tblWIPReleaseLogComponent" & _
                         "  (LotSerial " & columnsValue & ")" & _
                         "  Values ('" & funSqlText(LotSerial) & "'" & paramsValue & ")"
                iMESSql.funAddSQLContent(Me.oSQLContent, Me.intSQLIndex, strSQL, -1, True, dicDataType, dicScmValue, dicIdxValue, ParaElementQty:=ParamIndex)
            End If

            ' When oSQLContent is set, the list is still filled and returned, but funCreateSQL
            ' discards it.
            Return lstSQL
        Catch ex As Exception
            Throw

        Finally
            iMESSql.CloseConnection(dbConnection)
            If Not drSource Is Nothing Then drSource.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Builds the single insert into tblWIPReleaseLogBIN. It returns an empty string when a row
    ''' already exists for the lot serial, so this path writes at most one bin row per serial. The
    ''' serials are resolved by LotNo exactly as in the component builder.
    ''' </summary>
    Private Function funCreateBinLogSQL(ByVal BinData As clsBinData,
                                        Optional ByVal LotNo As String = iMESConst.defStr,
                                        Optional ByVal LotSerial As String = iMESConst.defStr,
                                        Optional ByVal LogGroupSerial As String = iMESConst.defStr,
                                        Optional Customer_Field As Dictionary(Of String, Object) = Nothing) As String

        Dim strSQL As String = ""
        Dim columns As String = ""
        Dim values As String = ""

        Dim dbConnection As IDbConnection = Nothing
        Dim drSource As System.Data.Common.DbDataReader = Nothing

        Try
            dbConnection = velvaNex.DataBase.iMESSql.CreateConnection(Me.strConnectionString)

            If LotNo <> iMESConst.defStr AndAlso (LotSerial = iMESConst.defStr OrElse LogGroupSerial = iMESConst.defStr) Then
                strSQL = " Select LotSerial,LogGroupSerial From tblWIPLotState Where LotNo='" & funSqlText(LotNo) & "'"

                drSource = velvaNex.DataBase.iMESSql.ExecuteSQLQuery_Reader(strSQL, dbConnection)

                If drSource.Read = True Then
                    If LotSerial = iMESConst.defStr AndAlso Not Microsoft.VisualBasic.IsDBNull(drSource.Item("LotSerial")) Then
                        LotSerial = drSource.Item("LotSerial").ToString
                    End If
                    If LogGroupSerial = iMESConst.defStr AndAlso Not Microsoft.VisualBasic.IsDBNull(drSource.Item("LogGroupSerial")) Then
                        LogGroupSerial = drSource.Item("LogGroupSerial").ToString
                    End If
                End If

                drSource.Close()
            End If

            ' Without a lot serial the row cannot be keyed, so this throws.
            If String.IsNullOrEmpty(LotSerial) OrElse LotSerial = iMESConst.defStr Then Throw New Exception("LotSerial Not Found")

            strSQL = " Select LotSerial From tblWIPReleaseLogBin " & _
                     " Where LotSerial='" & funSqlText(LotSerial) & "'"

            ' Only the presence of rows is checked. The reader stays open and is disposed in
            ' Finally, including on the early return below.
            drSource = velvaNex.DataBase.iMESSql.ExecuteSQLQuery_Reader(strSQL, dbConnection)

            ' An existing row is never replaced by this path. funCreateDeleteBinSQL produces the
            ' statement that removes it.
            If drSource.HasRows = True Then Return ""

            If Not String.IsNullOrEmpty(LogGroupSerial) AndAlso LogGroupSerial <> iMESConst.defStr Then
                columns = columns & ",LogGroupSerial"
                values = values & ",'" & funSqlText(LogGroupSerial) & "'"
            End If

            If Not BinData Is Nothing Then
                ' Bin must not be Nothing here. Its keys are used as column names just as they
                ' are, so they must match columns of tblWIPReleaseLogBIN, such as the keys
                ' funGetBinColumns returns. Example: {BIN1:12, BIN2:3} gives columns ",BIN1,BIN2"
                ' and values ",12,3". An empty dictionary yields an insert with only LotSerial and
                ' LogGroupSerial.
                For Each strBinCode As String In BinData.Bin.Keys
                    columns = columns & "," & strBinCode
                    values = values & "," & BinData.Bin(strBinCode)
                Next

            End If

            strSQL = "  Insert  Into  tblWIPReleaseLogBIN" & _
                     "  (LotSerial  " & columns & ")" & _
                     "  Values ('" & funSqlText(LotSerial) & "'" & values & ")"
            Return strSQL
        Catch ex As Exception
            Throw

        Finally
            iMESSql.CloseConnection(dbConnection)
            If Not drSource Is Nothing Then drSource.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Finds an add-on method by naming convention: the assembly iMESWIPReleaseLogHandler_C.dll in
    ''' the bin folder under the application base directory, the type
    ''' iMESWIPReleaseLogHandler_C.&lt;class name&gt;_C, and the method &lt;MethodName&gt;_C. Any
    ''' exception, such as a missing file, is caught and gives Nothing, as does a missing method, so
    ''' the caller falls back to its built-in steps.
    ''' </summary>
    Private Function funCheckExistCustomer(ByVal MethodName As String) As clsReflectionData
        Try
            Dim customerAssemblyPath As String = System.AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\") & "\bin\iMESWIPReleaseLogHandler_C.dll" '客製組件名稱要加"_C"，顧客可自行設定
            Dim customerdll As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(customerAssemblyPath)   '載入客製dll 
            ' Me.GetType().Name is the runtime class name, so a derived class would look for a
            ' type named after itself.
            Dim FullName As String = "iMESWIPReleaseLogHandler_C." & Me.GetType().Name & "_C"
            ' GetType returns Nothing for an unknown type name. The GetMethod call on the next
            ' line then throws, and the Catch returns Nothing.
            Dim MainType As Type = customerdll.GetType(FullName)  '獲取 typeof(ClassName)類型, 相當於strMainClass.GetType()
            ' GetMethod by name alone throws AmbiguousMatchException when the add-on declares
            ' overloads of that name; the Catch then returns Nothing.
            Dim MainMethod As Reflection.MethodInfo = MainType.GetMethod(MethodName & "_C")
            If MainMethod Is Nothing Then
                Return Nothing
            Else
                Return New clsReflectionData With {.MainType = MainType, .MainMethod = MainMethod}
            End If
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal; for example, A'B
    ''' becomes A''B. Nothing stays Nothing, which VB string concatenation treats as empty.
    ''' </summary>
    Private Shared Function funSqlText(ByVal Value As String) As String
        If Value Is Nothing Then Return Nothing
        Return Value.Replace("'", "''")
    End Function
    ''' <summary>
    ''' 產生刪除Component的SQL
    ''' 放在此因為要將彙總SQL放在第一個
    ''' </summary>
    ''' <param name="LotSerial">Lot流水號</param>
    ''' <returns>String 傳回SQL字串</returns>
    ''' <remarks></remarks>
    Public Function funCreateDeleteComponentSQL(ByVal LotSerial As String) As String
        ' Builds a statement that removes every component row for the serial. It is appended to
        ' ColSQL at the moment of the call, so its position among the collected statements is set
        ' by call order.
        Dim strSQL As String = ""
        Try
            strSQL = "  Delete From  tblWIPReleaseLogComponent" & _
                     " Where LotSerial = '" & funSqlText(LotSerial) & "'"
            If Me.ColSQL IsNot Nothing Then Me.ColSQL.Add(strSQL)   '回傳sql
            If Me.ColSQL_Rows IsNot Nothing Then Me.ColSQL_Rows.Add(-1)   '回傳sql
            Return strSQL
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 產生刪除BIN的SQL
    ''' </summary>
    ''' <param name="LotSerial">Lot流水號</param>
    ''' <returns>String 傳回SQL字串</returns>
    ''' <remarks></remarks>
    Public Function funCreateDeleteBinSQL(ByVal LotSerial As String) As String
        ' Built only as text, so funCreateBinLogSQL still finds the existing bin row, and returns
        ' an empty string, until this delete has actually been executed.
        Dim strSQL As String = ""
        Try
            strSQL = "  Delete From  tblWIPReleaseLogBin" & _
                     " Where LotSerial = '" & funSqlText(LotSerial) & "'"
            If Me.ColSQL IsNot Nothing Then Me.ColSQL.Add(strSQL)   '回傳sql
            If Me.ColSQL_Rows IsNot Nothing Then Me.ColSQL_Rows.Add(-1)   '回傳sql
            Return strSQL
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 取得BIN欄位
    ''' </summary>
    ''' <param name="DataBaseType">資料庫類型 oracle/mssql</param>
    ''' <returns>Dictionary(Of String, Integer)</returns>
    ''' <remarks></remarks>
    Public Function funGetBinColumns(ByVal DataBaseType As String) As Dictionary(Of String, Integer)
        ' Returns the bin columns as a dictionary of column name to 0. A column of
        ' tblWIPReleaseLogBIN is kept only if tblWIPGoodBinState has a column of the same name
        ' whose type is not RAW. DataBaseType must be exactly "oracle" or "mssql"; any other value
        ' runs no query and returns an empty dictionary.
        Dim strSQL As String = ""
        Dim dbConnection As IDbConnection = Nothing
        Dim dtResult As DataTable = New DataTable
        Dim dtBinState As DataTable = New DataTable
        Dim dicResult As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)

        ' The connection is opened before the Try, so a failure here propagates without reaching
        ' the Finally block.
        dbConnection = velvaNex.DataBase.iMESSql.CreateConnection(Me.strConnectionString)

        Try
            ' Oracle reads user_tab_cols for the current schema, and mssql reads
            ' INFORMATION_SCHEMA.COLUMNS. Upper-casing the table name matches how Oracle stores
            ' unquoted names.
            If DataBaseType = "oracle" Then
                strSQL = "Select * from user_tab_cols where Table_name=upper('tblWIPReleaseLogBIN')"
                velvaNex.DataBase.iMESSql.ExecuteSQLQuery_Adapter(strSQL, dtResult, dbConnection)

                strSQL = "Select * from user_tab_cols where Table_name=upper('tblWIPGoodBinState')"
                velvaNex.DataBase.iMESSql.ExecuteSQLQuery_Adapter(strSQL, dtBinState, dbConnection)
            ElseIf DataBaseType = "mssql" Then
                strSQL = "Select * from INFORMATION_SCHEMA.COLUMNS where Table_name=upper('tblWIPReleaseLogBIN')"
                velvaNex.DataBase.iMESSql.ExecuteSQLQuery_Adapter(strSQL, dtResult, dbConnection)

                strSQL = "Select * from INFORMATION_SCHEMA.COLUMNS where Table_name=upper('tblWIPGoodBinState')"
                velvaNex.DataBase.iMESSql.ExecuteSQLQuery_Adapter(strSQL, dtBinState, dbConnection)
            End If

            For intIdx As Integer = 0 To dtResult.Rows.Count - 1
                Dim strBinCodeName As String = dtResult.Rows(intIdx).Item("Column_name")
                ' Example: BIN1 exists in both tables as a numeric column, so the result holds
                ' BIN1 with 0. A column found only in the log table is left out.
                Dim dataResult As DataRow() = dtBinState.Select("Column_name='" & strBinCodeName & "' and DATA_TYPE <> 'RAW'")
                If dataResult.Length > 0 Then
                    dicResult.Add(strBinCodeName, 0)
                End If
            Next
            ' With the default comparer, Remove is case-sensitive and does nothing when the key is
            ' absent, so only an upper-case LOTSERIAL is dropped.
            dicResult.Remove("LOTSERIAL") 'PRO-338 Lot Bin state 不含 Lotserial 
            Return dicResult
        Catch ex As Exception
            ' This assignment does not reach callers, because the exception is rethrown.
            funGetBinColumns = Nothing
            Throw
        Finally
            iMESSql.CloseConnection(dbConnection)
            If Not dtResult Is Nothing Then dtResult.Dispose()
            If Not dtBinState Is Nothing Then dtBinState.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Carries optional lot values. Every property starts at the unset marker, and
    ''' funCreateLotLogSQL uses only those changed from it, taking the rest from the reference lot.
    ''' Each nested class groups the columns of one kind of event.
    ''' </summary>
    Public Class clsLotData
        Public Property ProductNo As String = iMESConst.defStr  '產品別
        Public Property ProductVersion As String = iMESConst.defStr   '產品版本別
        Public Property CurQty As Decimal = iMESConst.defInt  '現在數量
        Public Property CurUnitNo As String = iMESConst.defStr   '現在單位
        Public Property SysQty As Decimal = iMESConst.defInt  '對帳數量
        Public Property SysUnitNo As String = iMESConst.defStr   '對帳單位
        ''' <summary>
        ''' ScrapQty and LossQty have no lookup fallback; left unset, they are written as 0.
        ''' </summary>
        Public Property ScrapQty As Decimal = iMESConst.defInt '報廢數量
        Public Property LossQty As Decimal = iMESConst.defInt '溶損數量  
        Public Property OPNo As String = iMESConst.defStr   '制程 
        Public Property NodeId As String = iMESConst.defStr       '站別 
        Public Property InSPCType As Integer = iMESConst.defInt  '投入批管制別 
        Public Property LotDispType As Integer = iMESConst.defInt  '批轉入類型 
        Public Property CloseType As Integer = iMESConst.defInt  '關批類型 
        Public Property ERPName As String = iMESConst.defStr   '所屬ERP名稱  
        Public Property LotStamp As Integer = iMESConst.defInt   '批卡 

        ''' <summary>
        ''' ERFType and ERFNo are written independently; leaving both unset adds no columns.
        ''' </summary>
        Public Class clsERF
            Public Property ERFType As Integer = iMESConst.defInt  'ERF類型 
            Public Property ERFNo As String = iMESConst.defStr    'ERF單號
        End Class
        Public Class clsWait
            Public Property WaitType As Integer = iMESConst.defInt  'Wait類型 
            Public Property WaitNo As String = iMESConst.defStr   'Wait單號
        End Class
        Public Class clsChangeProduct
            Public Property ChangePRDType As Integer = iMESConst.defInt  '產品變更異動類型
            Public Property FromProductNo As String = iMESConst.defStr  '變更前產品別
            Public Property FromProductVersion As String = iMESConst.defStr  '變更前產品別版本
            Public Property ToProductNo As String = iMESConst.defStr  '變更後產品別 
            Public Property ToProductVersion As String = iMESConst.defStr  '變更後產品別版本 
        End Class
        ''' <summary>
        ''' SplitType and MergeType are separate columns, and both may be set on the same row.
        ''' </summary>
        Public Class clsChangeLot
            Public Property SplitType As Integer = iMESConst.defInt '拆批類型 
            Public Property MergeType As Integer = iMESConst.defInt '併批類型 
            Public Property FromLotNo As String = iMESConst.defStr  '原LOT號 
            Public Property FromLotSerial As String = iMESConst.defStr  '原LOT流水號 
            Public Property ToLotNo As String = iMESConst.defStr  '新LOT號 
            Public Property ToLotSerial As String = iMESConst.defStr  '新LOT流水號 
        End Class
        ''' <summary>
        ''' These types are replaced by the TBLINVINVENTORYBASIS value when the matching inventory
        ''' number is set and found there.
        ''' </summary>
        Public Class clsChangeInventory
            Public Property FromInventoryType As Integer = iMESConst.defInt  '原倉別類型
            Public Property FromInventoryNo As String = iMESConst.defStr  '原倉碼 
            Public Property FromLocatorNo As String = iMESConst.defStr  '原儲位
            Public Property ToInventoryType As Integer = iMESConst.defInt  '新倉別類型
            Public Property ToInventoryNo As String = iMESConst.defStr  '新倉碼 
            Public Property ToLocatorNo As String = iMESConst.defStr  '新儲位
        End Class
    End Class

    ''' <summary>
    ''' Describes one component row. The builder requires ComponentNo; every other property is
    ''' optional. The constructors chain, setting ComponentNo, then UnitNo, then CPass.
    ''' </summary>
    Public Class clsComponentData
        Public Sub New(ByVal ComponentNo As String)
            Me.ComponentNo = ComponentNo
        End Sub

        Public Sub New(ByVal ComponentNo As String, ByVal UnitNo As String)
            Me.New(ComponentNo)
            Me.UnitNo = UnitNo
        End Sub

        Public Sub New(ByVal ComponentNo As String, ByVal UnitNo As String, ByVal CPass As Integer)
            Me.New(ComponentNo, UnitNo)
            Me.CPass = CPass
        End Sub
        Public Property ComponentNo As String = iMESConst.defStr  '物料編號
        Public Property CPass As Integer = iMESConst.defInt '是否走Pass站
        ''' <summary>
        ''' The quantities are Decimal here but become Integer in the parameterized arrays built
        ''' from them.
        ''' </summary>
        Public Property In_GoodQty As Decimal = iMESConst.defInt
        Public Property In_ScrapQty As Decimal = iMESConst.defInt
        Public Property Out_GoodQty As Decimal = iMESConst.defInt
        Public Property Out_ScrapQty As Decimal = iMESConst.defInt
        Public Property UnitNo As String = iMESConst.defStr  '單位 
    End Class

    ''' <summary>
    ''' Bin maps column names to counts. The parameterless constructor leaves Bin as Nothing, so Bin
    ''' must be assigned before the object is passed to funCreateSQL.
    ''' </summary>
    Public Class clsBinData
        Public Property Bin As Dictionary(Of String, Integer)  'BIN別

        Public Sub New()
        End Sub

        Public Sub New(ByVal Bin As Dictionary(Of String, Integer))
            Me.Bin = Bin
        End Sub
    End Class
    ''' <summary>
    ''' Pairs the add-on type with its method so funCreateSQL can create an instance and invoke the
    ''' method on it.
    ''' </summary>
    Private Class clsReflectionData
        Public Property MainType As Type
        Public Property MainMethod As Reflection.MethodInfo
    End Class
End Class
