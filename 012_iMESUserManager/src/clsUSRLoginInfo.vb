Imports velvaNex.DataBase
Imports velvaNex.Base
Imports iMESAppSetting.Settings
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.DirectoryServices.Protocols
Imports System.DirectoryServices
Imports System.Security
Imports System.Security.Cryptography
Imports System.IO
Imports iMESLicxManager.clsLicense
Imports iMESException
Imports Newtonsoft.Json
Imports velvaNex.Settings

''' <summary>
''' Holds one database connection string, database type and MQ type, read once from the application
''' settings, and runs login-session and user queries against that database. Most methods build
''' their SQL in the shared strSQL field, so each call overwrites the text left by the previous one.
''' </summary>
Public Class clsUSRLoginInfo : Implements IDisposable
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' Settings reader used only in the constructor. Dispose drops this reference and nothing else.
    ''' </summary>
    Dim objSetting As velvaNex.Settings.AppSettings
    Dim strConnectionString As String
    Dim strDataBaseType As String
    Dim strMQType As String
    Dim strSQLAddField As String
    Dim strSQLAddValue As String
    ''' <summary>
    ''' SQL text shared by the query methods. Each of them rebuilds it from scratch before running
    ''' it. AddLoginInfo, AddLoginInfo_Mobile, ClearLoginInfo_json, ClearLoginInfo and SyncLoginInfo
    ''' declare a local of the same name, so they leave this field alone.
    ''' </summary>
    Dim strSQL As String

    Public Sub New()
        objSetting = New velvaNex.Settings.AppSettings
        ' The database type must be read first, because the connection string lookup on the next
        ' line is keyed by it.
        strDataBaseType = objSetting.GetDataBaseType
        strConnectionString = objSetting.GetConnectionString(strDataBaseType)
        strMQType = objSetting.GetMQType
    End Sub

    ''' <summary>
    ''' Only the settings reference is released here. The disposing branch is empty, so calling from
    ''' a finalizer or from Dispose does the same work.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
            If objSetting IsNot Nothing Then objSetting = Nothing
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ReadOnly Property ConnectionString
        Get
            ConnectionString = strConnectionString
        End Get
    End Property

    ''' <summary>
    ''' The methods below compare this value with the lowercase strings "oracle" and "mssql" to pick
    ''' dialect-specific SQL.
    ''' </summary>
    ReadOnly Property DataBaseType
        Get
            DataBaseType = strDataBaseType
        End Get
    End Property

    ReadOnly Property MQType
        Get
            MQType = strMQType
        End Get
    End Property

    ''' <summary>
    ''' Inserts a new session row stamped with the current time, and also stores the numeric login
    ''' source given by the caller.
    ''' </summary>
    Sub AddLoginInfo_Mobile(ByVal tmpSessionID As String, ByVal LogInSource As Integer)
        ' One timestamp is captured up front, so LOGINTIME and R_IDLETIME get exactly the same
        ' value and a new session starts with zero idle time.
        Dim dtNow As Date = Now
        Try
            Dim strSQL As String
            Dim strTemp As String

            strTemp = "Insert into TBLLOGININFO (SESSIONID, LOGINTIME,R_IDLETIME"
            strTemp &= ", LogInSource"

            ' Single quotes in the session ID are doubled, so O'Neil becomes O''Neil in the
            ' literal. The .NET format "yyyy/MM/dd H:mm:ss" gives an hour from 0 to 23, which
            ' matches the HH24 mask in To_Date.
            strSQL = " Values ('" & Replace(tmpSessionID, "'", "''") & "',To_Date('" & Format(dtNow, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS'),To_Date('" & Format(dtNow, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')"
            ' LogInSource is an Integer, so it is concatenated unquoted as a numeric literal, for
            ' example ", 2".
            strSQL &= ", " & LogInSource

            strSQL = strTemp & ")" & strSQL & ")"
            velvaNex.DataBase.iMESSql.ExecuteSQLNoneQuery(DataBaseType, strConnectionString, strSQL)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Does the same insert as AddLoginInfo_Mobile, but without the LogInSource column.
    ''' </summary>
    Sub AddLoginInfo(ByVal tmpSessionID As String)
        Dim dtNow As Date = Now
        Try
            Dim strSQL As String
            Dim strTemp As String

            strTemp = "Insert into TBLLOGININFO (SESSIONID, LOGINTIME,R_IDLETIME) "
            strSQL = " Values ('" & Replace(tmpSessionID, "'", "''") & "',To_Date('" & Format(dtNow, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS'),To_Date('" & Format(dtNow, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS'))"
            strSQL = strTemp & strSQL
            velvaNex.DataBase.iMESSql.ExecuteSQLNoneQuery(DataBaseType, strConnectionString, strSQL)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Deletes login rows like ClearLoginInfo, but reports the result as a response message instead
    ''' of throwing. Success gives code "0". A MESException gives its own error code, and any other
    ''' exception gives "0000-799999".
    ''' </summary>
    Function ClearLoginInfo_json(Optional ByVal SessionID As String = "Null" _
                      , Optional ByVal UserNo As String = "Null" _
                      , Optional ByVal ComputerName As String = "Null" _
                      , Optional ByVal LanguageMode As String = "") As String
        Dim strSQL As String = ""
        Dim output = New iMESResponseBase
        Dim txncode_gw As String = "0"
        Try
            ' The literal string "Null" (not Nothing) is the default that means "no filter". The
            ' always-true SESSIONID condition lets every filter start with "and". With all three
            ' defaults, every row that has a session ID is deleted.
            strSQL = "Delete From TBLLOGININFO where SESSIONID Is Not Null "
            If SessionID <> "Null" Then
                strSQL = strSQL & " and SESSIONID = '" & Replace(SessionID, "'", "''") & "'"
            End If
            If UserNo <> "Null" Then
                strSQL = strSQL & " and USERNO = '" & Replace(UserNo, "'", "''") & "'"
            End If
            If ComputerName <> "Null" Then
                strSQL = strSQL & " and COMPUTERNAME = '" & Replace(ComputerName, "'", "''") & "'"
            End If
            velvaNex.DataBase.iMESSql.ExecuteSQLNoneQuery(DataBaseType, strConnectionString, strSQL)
            ' The sessionid and username fields echo the arguments as given, so a caller that
            ' omitted them gets the text "Null" back.
            output.sessionid = SessionID
            output.username = UserNo
            output.code = txncode_gw
            Return output.CombineRsponseMessage(output, LanguageMode)
        Catch ex As iMESException.MESException
            output.code = ex.ErrorCode
            output.exception = ex.Message
            output.stacktrace = ex.StackTrace
            Return output.CombineRsponseMessage(output, LanguageMode)
        Catch ex As Exception
            output.code = "0000-799999"
            output.exception = ex.Message
            output.stacktrace = ex.StackTrace
            Return output.CombineRsponseMessage(output, LanguageMode)
        End Try
    End Function
    ''' <summary>
    ''' Deletes login rows matching any combination of session, user and computer. For example,
    ''' ClearLoginInfo(UserNo:="A01") runs "Delete From TBLLOGININFO where SESSIONID Is Not Null
    ''' and USERNO = 'A01'". It returns "success", or rethrows on error, so "fail" is never actually
    ''' returned.
    ''' </summary>
    Function ClearLoginInfo(Optional ByVal SessionID As String = "Null" _
                      , Optional ByVal UserNo As String = "Null" _
                      , Optional ByVal ComputerName As String = "Null") As String
        Try
            Dim strSQL As String = "Delete From TBLLOGININFO where SESSIONID Is Not Null "
            If SessionID <> "Null" Then
                strSQL = strSQL & " and SESSIONID = '" & Replace(SessionID, "'", "''") & "'"
            End If
            If UserNo <> "Null" Then
                strSQL = strSQL & " and USERNO = '" & Replace(UserNo, "'", "''") & "'"
            End If
            If ComputerName <> "Null" Then
                strSQL = strSQL & " and COMPUTERNAME = '" & Replace(ComputerName, "'", "''") & "'"
            End If
            velvaNex.DataBase.iMESSql.ExecuteSQLNoneQuery(DataBaseType, strConnectionString, strSQL)
            Return "success"
        Catch ex As Exception
            ClearLoginInfo = "fail"
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Removes every other login row on the given computer, so only rows whose user and session
    ''' both match the current pair survive. For example, computer PC1 with rows (A01,S1) and
    ''' (B02,S2), called with A01/S1, deletes only the B02 row.
    ''' </summary>
    Function SyncLoginInfo(ByVal ComputerName As String, ByVal UserNo As String, ByVal SessionID As String) As String
        Try
            Dim strSQL As String = "Delete From TBLLOGININFO "
            strSQL = strSQL & " Where COMPUTERNAME = '" & Replace(ComputerName, "'", "''") & "'"
            strSQL = strSQL & " and (USERNO <> '" & Replace(UserNo, "'", "''") & "'"
            strSQL = strSQL & " or SESSIONID <> '" & Replace(SessionID, "'", "''") & "'"
            strSQL = strSQL & ")"

            velvaNex.DataBase.iMESSql.ExecuteSQLNoneQuery(DataBaseType, strConnectionString, strSQL)
            Return "success"
        Catch ex As Exception
            SyncLoginInfo = "fail"
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Binds a user and computer to an existing session row and resets that user's password error
    ''' counter.
    ''' </summary>
    Function EditLoginInfo(ByVal tmpSessionID As String, ByVal UserNo As String, ByVal ComputerName As String) As String
        Dim Updatesqls As New Collection
        Try
            strSQL = "Update TBLLOGININFO Set "
            strSQL = strSQL & " USERNO = '" & Replace(UserNo, "'", "''") & "', "
            strSQL = strSQL & " COMPUTERNAME = '" & Replace(ComputerName, "'", "''") & "' "
            strSQL = strSQL & " Where SESSIONID = '" & Replace(tmpSessionID, "'", "''") & "'"

            ' Both statements are collected in order and passed together to
            ' ExecuteSQLNoneQuery_UPD, rather than run one at a time.
            Updatesqls.Add(strSQL)

            strSQL = "Update tblUSRUserBasis Set PwdErrorCount=0 Where UserNo='" & Replace(UserNo, "'", "''") & "'"
            Updatesqls.Add(strSQL)

            velvaNex.DataBase.iMESSql.ExecuteSQLNoneQuery_UPD(DataBaseType, strConnectionString, Updatesqls)

            Return "success"
        Catch ex As Exception
            EditLoginInfo = "fail"
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Wraps ShowLoginInfo's result into the common XML return format: the method tag, a table
    ''' name, the formatted schema and the data.
    ''' </summary>
    Function LoadLoginInfo(Optional ByVal SessionID As String = "Null" _
                      , Optional ByVal UserNo As String = "Null" _
                      , Optional ByVal ComputerName As String = "Null" _
                      , Optional ByVal AdditionalXml As String = "") As String
        Dim tmpDataSet As New DataSet

        Try
            tmpDataSet = ShowLoginInfo(SessionID, UserNo, ComputerName, AdditionalXml)
            Return velvaNex.Base.iMESComXML.CombineXMLReturnValue("loadlogininfo", "LoginInfo", "DataSet", velvaNex.Base.iMESComXML.FormatXMLSchema(tmpDataSet.GetXmlSchema()), tmpDataSet.GetXml(), "")
        Catch ex As Exception
            LoadLoginInfo = "fail"
            Throw
        Finally
            If Not IsNothing(tmpDataSet) Then tmpDataSet.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns login rows joined with the user's name, filtered like ClearLoginInfo, with an
    ''' optional extra condition built from AdditionalXml.
    ''' </summary>
    Function ShowLoginInfo(Optional ByVal SessionID As String = "Null" _
                      , Optional ByVal UserNo As String = "Null" _
                      , Optional ByVal ComputerName As String = "Null" _
                      , Optional ByVal AdditionalXml As String = "") As DataSet
        Dim tmpDataSet As New DataSet
        Dim tmpConnection As IDbConnection = Nothing
        Try
            tmpConnection = velvaNex.DataBase.iMESSql.CreateConnection(strConnectionString)
            ' Both branches are outer joins, so a login row whose USERNO has no entry in
            ' tblUSRUserBasis, or is still empty, is still returned with a null UserName.
            If strDataBaseType = "oracle" Then
                ' The Oracle form already has a WHERE clause from the (+) join, so the filters
                ' below can also start with "And". Unlike the other branch, it does not exclude
                ' null session IDs.
                strSQL = "Select a.*,b.UserName From TBLLOGININFO a, tblUSRUserBasis b Where a.UserNo=b.UserNo(+)"
            Else
                strSQL = "Select a.*,b.UserName From tblUSRUserBasis b Right outer join TBLLOGININFO a on a.UserNo=b.UserNo Where SESSIONID Is Not Null"
            End If

            If SessionID <> "Null" Then
                strSQL = strSQL & " And a.SESSIONID = '" & Replace(SessionID, "'", "''") & "'"
            End If
            If UserNo <> "Null" Then
                strSQL = strSQL & " And a.USERNO = '" & Replace(UserNo, "'", "''") & "'"
            End If
            If ComputerName <> "Null" Then
                strSQL = strSQL & " And a.COMPUTERNAME = '" & Replace(ComputerName, "'", "''") & "'"
            End If

            If AdditionalXml <> "" Then
                ' The condition text from SeparateAddXML_Condition is appended directly after the
                ' fixed filters.
                strSQL = strSQL & velvaNex.Base.iMESComXML.SeparateAddXML_Condition(AdditionalXml)
            End If

            tmpDataSet = New DataSet
            ' The result is filled into a table named "LoginInfo". LoadLoginInfo relies on that
            ' name when building its XML.
            velvaNex.DataBase.iMESSql.ExecuteSQLQuery_Adapter(strSQL, tmpDataSet, "LoginInfo", tmpConnection, "", -999)

            Return tmpDataSet

        Catch ex As Exception
            ShowLoginInfo = Nothing
            Throw
        Finally
            velvaNex.DataBase.iMESSql.CloseConnection(tmpConnection)
            If Not IsNothing(tmpDataSet) Then tmpDataSet.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns user master rows as XML, optionally filtered by user number and by the extra
    ''' AdditionalXml condition.
    ''' </summary>
    Function LoadUserBasis(Optional ByVal UserNo As String = "Null" _
                      , Optional ByVal AdditionalXml As String = "") As String
        Dim tmpDataSet As New DataSet
        Dim tmpConnection As IDbConnection = Nothing
        Try
            tmpConnection = velvaNex.DataBase.iMESSql.CreateConnection(strConnectionString)
            ' The always-true "UserNo is not null" condition gives the optional filters a WHERE
            ' clause to extend with "And".
            strSQL = "Select * From tblUSRUserBasis Where UserNo is not null"

            If UserNo <> "Null" Then
                strSQL = strSQL & " And USERNO = '" & Replace(UserNo, "'", "''") & "'"
            End If

            If AdditionalXml <> "" Then
                strSQL = strSQL & velvaNex.Base.iMESComXML.SeparateAddXML_Condition(AdditionalXml)
            End If

            velvaNex.DataBase.iMESSql.ExecuteSQLQuery_Adapter(strSQL, tmpDataSet, "LoadUserBasis", tmpConnection, "", -999)

            Return velvaNex.Base.iMESComXML.CombineXMLReturnValue("loaduserbasis", "LoadUserBasis", "DataSet", velvaNex.Base.iMESComXML.FormatXMLSchema(tmpDataSet.GetXmlSchema()), tmpDataSet.GetXml(), "")

        Catch ex As Exception
            LoadUserBasis = "fail"
            Throw
        Finally
            velvaNex.DataBase.iMESSql.CloseConnection(tmpConnection)
            If Not IsNothing(tmpDataSet) Then tmpDataSet.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads the session ID from the "sessionid" key of a JSON object of string values and stamps
    ''' its idle time with now. A missing key or bad JSON is caught and returned as code
    ''' "00000-9999" with a message instead of being thrown.
    ''' </summary>
    Function RefreshIdleTime_json(ByVal Requestjson As String) As String
        Dim tmpDataSet As New DataSet
        Dim tmpConnection As IDbConnection = Nothing
        Dim SessionID As String = ""
        Dim input As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim output = New iMESResponseBase
        Dim txncode_gw As String = "0"
        Try
            input = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(Requestjson)
            SessionID = input("sessionid")

            strSQL = "Update TBLLOGININFO Set "
            ' Resetting R_IDLETIME is what keeps a session from being removed by delSession's
            ' timeout sweep.
            strSQL = strSQL & " R_IDLETIME =  To_Date('" & Format(Now, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')"
            strSQL = strSQL & " Where SESSIONID = '" & Replace(SessionID, "'", "''") & "'"
            velvaNex.DataBase.iMESSql.ExecuteSQLNoneQuery(DataBaseType, strConnectionString, strSQL)
            output.sessionid = SessionID
            output.code = txncode_gw
            Return output.CombineRsponseMessage(output, "")
        Catch ex As Exception
            output.code = "00000-9999"
            output.exception = ex.Message
            output.message = "RefreshIdleTime_json fail!"
            Return output.CombineRsponseMessage(output, "")
        End Try
    End Function

    ''' <summary>
    ''' Same idle-time refresh as RefreshIdleTime_json, but takes the session ID directly and
    ''' rethrows on failure.
    ''' </summary>
    Function RefreshIdleTime(ByVal SessionID As String) As String
        Try
            strSQL = "Update TBLLOGININFO Set "
            strSQL = strSQL & " R_IDLETIME =  To_Date('" & Format(Now, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')"
            strSQL = strSQL & " Where SESSIONID = '" & Replace(SessionID, "'", "''") & "'"
            velvaNex.DataBase.iMESSql.ExecuteSQLNoneQuery(DataBaseType, strConnectionString, strSQL)
            Return "success"

        Catch ex As Exception
            RefreshIdleTime = "fail"
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Counts all rows in TBLLOGININFO with no filter. It returns 0 if the reader yields no row.
    ''' </summary>
    Function GetUserCount() As Integer
        Dim tmpConnection As IDbConnection = Nothing
        Dim intCount As Integer = 0
        Try
            tmpConnection = velvaNex.DataBase.iMESSql.CreateConnection(strConnectionString)
            strSQL = "Select count(*) as count From TBLLOGININFO"
            Dim rsQuery As Common.DbDataReader
            rsQuery = velvaNex.DataBase.iMESSql.ExecuteSQLQuery_Reader(strSQL, tmpConnection, "", -999)
            If rsQuery.Read() Then
                intCount = rsQuery.Item("count")
            End If
            rsQuery.Close()
        Catch ex As Exception
            Throw
        Finally
            velvaNex.DataBase.iMESSql.CloseConnection(tmpConnection)
        End Try

        Return intCount
    End Function

    ''' <summary>
    ''' On SQL Server, returns the DNS names of all availability group listeners. With no listeners,
    ''' ReDim tmp(-1) gives an empty array. For any other database type, Nothing is returned.
    ''' </summary>
    Function GetMSSQLAGGroup() As String()
        Dim tmpDataSet As New DataSet
        Dim tmpConnection As IDbConnection = Nothing
        Dim tmp As String() = Nothing

        Try
            tmpConnection = velvaNex.DataBase.iMESSql.CreateConnection(strConnectionString)

            If DataBaseType = "mssql" Then
                Dim dt As New DataTable
                strSQL = "SELECT dns_name FROM sys.availability_group_listeners"
                velvaNex.DataBase.iMESSql.ExecuteSQLQuery_Adapter(strSQL, dt, tmpConnection, "", -999)

                ReDim tmp(dt.Rows.Count - 1)
                For i = 0 To dt.Rows.Count - 1
                    tmp(i) = dt.Rows(i).Item("dns_name")
                Next
                dt.Dispose()
                dt = Nothing
            End If

        Catch ex As Exception
            Throw
        Finally
            velvaNex.DataBase.iMESSql.CloseConnection(tmpConnection)
        End Try
        Return tmp
    End Function

    ''' <summary>
    ''' Returns an identifier for the connected database. Oracle reads DBID from V$DataBase, and SQL
    ''' Server returns the local server name (srvid 0) under the alias DBID. If no row is read, the
    ''' string "Null" is returned.
    ''' </summary>
    Function GetDataBaseID() As String
        Dim tmpConnection As IDbConnection = Nothing
        Dim intDataBaseID As String = "0"
        Try
            intDataBaseID = "Null"
            tmpConnection = velvaNex.DataBase.iMESSql.CreateConnection(strConnectionString)
            If DataBaseType = "oracle" Then
                strSQL = "Select DBID, Name From V$DataBase"
            ElseIf DataBaseType = "mssql" Then
                strSQL = "Select srvname as DBID From master.dbo.sysservers where srvid=0"
            Else
            End If
            Dim rsQuery As Common.DbDataReader
            rsQuery = velvaNex.DataBase.iMESSql.ExecuteSQLQuery_Reader(strSQL, tmpConnection, "", -999)
            If rsQuery.Read() Then
                intDataBaseID = rsQuery.Item("DBID")
            End If
            rsQuery.Close()
        Catch ex As Exception
            Throw
        Finally
            velvaNex.DataBase.iMESSql.CloseConnection(tmpConnection)
        End Try

        Return intDataBaseID
    End Function

    ''' <summary>
    ''' Returns the current schema user on Oracle, or the current database name on SQL Server,
    ''' aliased as UserID. If no row is read, the string "Null" is returned.
    ''' </summary>
    Function GetUserID() As String
        Dim tmpConnection As IDbConnection = Nothing
        Dim intDataBaseID As String = "0"
        Try
            intDataBaseID = "Null"
            tmpConnection = velvaNex.DataBase.iMESSql.CreateConnection(strConnectionString)
            If DataBaseType = "oracle" Then
                strSQL = "Select SYS_CONTEXT('USERENV','CURRENT_USER') UserID From Dual"
            ElseIf DataBaseType = "mssql" Then
                strSQL = "Select db_name() as UserID"
            Else
            End If
            Dim rsQuery As Common.DbDataReader
            rsQuery = velvaNex.DataBase.iMESSql.ExecuteSQLQuery_Reader(strSQL, tmpConnection, "", -999)
            If rsQuery.Read() Then
                intDataBaseID = rsQuery.Item("UserID")
            End If
            rsQuery.Close()
        Catch ex As Exception
            Throw
        Finally
            velvaNex.DataBase.iMESSql.CloseConnection(tmpConnection)
        End Try

        Return intDataBaseID
    End Function

    ''' <summary>
    ''' Builds a one-row table that puts the values stored in the iMESLicenses.licx file beside the
    ''' live database ID and user ID, so the caller can compare them. It is returned as XML.
    ''' </summary>
    Function GetLicenseInfo(ByVal LicenseKeyPath As String) As String

        Dim tmpDataSet As New DataSet
        Dim tmpDatatable As New DataTable
        Dim tmpDataRow As DataRow
        Dim tmpDataColumn As DataColumn
        Dim FileName As String = Path.Combine(LicenseKeyPath, "iMESLicenses.licx")

        Try
            '--LicenseInfo DataTable
            tmpDataColumn = New DataColumn("DBID")
            tmpDataColumn.DataType = System.Type.GetType("System.String")
            tmpDataColumn.ReadOnly = False
            tmpDataColumn.Unique = False
            tmpDatatable.Columns.Add(tmpDataColumn)

            tmpDataColumn = New DataColumn("USERID")
            tmpDataColumn.DataType = System.Type.GetType("System.String")
            tmpDataColumn.ReadOnly = False
            tmpDataColumn.Unique = False
            tmpDatatable.Columns.Add(tmpDataColumn)

            tmpDataColumn = New DataColumn("LICENSELIMIT")
            tmpDataColumn.DataType = System.Type.GetType("System.Int16")
            tmpDataColumn.ReadOnly = False
            tmpDataColumn.Unique = False
            tmpDatatable.Columns.Add(tmpDataColumn)

            tmpDataColumn = New DataColumn("EXPIREDDATE")
            tmpDataColumn.DataType = System.Type.GetType("System.DateTime")
            tmpDataColumn.ReadOnly = False
            tmpDataColumn.Unique = False
            tmpDatatable.Columns.Add(tmpDataColumn)

            tmpDataColumn = New DataColumn("SERVERDBID")
            tmpDataColumn.DataType = System.Type.GetType("System.String")
            tmpDataColumn.ReadOnly = False
            tmpDataColumn.Unique = False
            tmpDatatable.Columns.Add(tmpDataColumn)

            tmpDataColumn = New DataColumn("SERVERUSERID")
            tmpDataColumn.DataType = System.Type.GetType("System.String")
            tmpDataColumn.ReadOnly = False
            tmpDataColumn.Unique = False
            tmpDatatable.Columns.Add(tmpDataColumn)

            ' The license file must be in LicenseKeyPath. If it is absent, error code
            ' "0000-203088" is thrown before any license parsing happens.
            If Not File.Exists(FileName) Then
                Throw New iMESException.MESException("0000-203088", "iMESLicenses.licx Not Found!")
            End If


            Dim x As New iMESLicxManager.clsLicense

            x.FullFileName = FileName
            x.ReadLicenseFromFile()

            tmpDataRow = tmpDatatable.NewRow()
            ' The row is filled by column position, so indexes 0 to 5 must stay in the same order
            ' as the column definitions above.
            tmpDataRow(0) = x.GetLicenseInfo.DatabaseID
            tmpDataRow(1) = x.GetLicenseInfo.UserID
            tmpDataRow(2) = x.GetLicenseInfo.LicenseLimit
            tmpDataRow(3) = x.GetLicenseInfo.ExpiredDate

            ' These two calls each open their own connection and query the live database. Indexes
            ' 4 and 5 therefore hold the server-side values that match the license's DBID and
            ' USERID at indexes 0 and 1.
            tmpDataRow(4) = GetDataBaseID()
            tmpDataRow(5) = GetUserID()

            tmpDatatable.Rows.Add(tmpDataRow)

            tmpDataSet.Tables.Add(tmpDatatable)

            Return velvaNex.Base.iMESComXML.CombineXMLReturnValue("loadlicenseinfo", "LicenseInfo", "DataSet", velvaNex.Base.iMESComXML.FormatXMLSchema(tmpDataSet.GetXmlSchema()), tmpDataSet.GetXml(), "")

        Catch ex As Exception
            GetLicenseInfo = "fail"
            Throw
        Finally
            If Not IsNothing(tmpDataSet) Then tmpDataSet.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes login rows idle for longer than the SessionTimeOut system parameter, in minutes.
    ''' Errors are swallowed and reported as "fail".
    ''' </summary>
    Function delSession() As String
        Try
            Using tmpConnection As IDbConnection = velvaNex.DataBase.iMESSql.CreateConnection(strConnectionString)
                strSQL = "select parametervalue from tblsysparameter where parametertype='SysInfo' and parameterno='SessionTimeOut'"
                Dim tmptime As Object

                tmptime = velvaNex.DataBase.iMESSql.ExecuteSQLQuery_Scalar(strSQL, tmpConnection, "", -999)

                ' A missing parameter row falls back to 360 minutes. A non-numeric value, or one
                ' that is zero or negative, skips the deletion but still returns "success".
                If IsNothing(tmptime) Then
                    tmptime = 360
                End If

                If IsNumeric(tmptime) Then
                    If Convert.ToDecimal(tmptime) > 0 Then
                        Dim nowdate As Date

                        nowdate = Date.Now
                        ' The cutoff is now minus the timeout. For example, at 14:00 with 360,
                        ' rows whose R_IDLETIME is before 08:00 are deleted.
                        nowdate = nowdate.AddMinutes(tmptime * -1)

                        strSQL = "Delete tblLoginInfo Where r_idletime < TO_DATE('" & nowdate.ToString("yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')"
                        velvaNex.DataBase.iMESSql.ExecuteSQLNoneQuery(DataBaseType, strConnectionString, strSQL)
                    End If
                End If
            End Using

            Return "success"
        Catch ex As Exception
            Return "fail"
        End Try

    End Function
End Class
