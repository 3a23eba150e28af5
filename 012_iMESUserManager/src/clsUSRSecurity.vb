Imports System.Text
Imports System.Data.Common
Imports velvaNex.Base
Imports velvaNex.DataBase
Imports velvaNex.Settings.clsDBCom
Imports velvaNex.Settings
Imports System.Reflection

Public Class clsUSRSecurity
    Implements IDisposable

    Private disposedValue As Boolean = False
    ''' <summary>
    ''' AppSettings instance read only by the constructor to pick the database type, its connection
    ''' string and the MQ type; Dispose drops the reference afterwards.
    ''' </summary>
    Private objSetting As New AppSettings
    ''' <summary>
    ''' Source of the built-in account: MESUserNo and MESPassword are compared with the caller's
    ''' user number and password in several methods below. That account skips the tblUSRUserBasis
    ''' lookup and is treated as user level 0.
    ''' </summary>
    Private objDBCom As New clsDBCom
    Private strConnectionString As String
    Private strDataBaseType As String
    Private strMQType As String
    ''' <summary>
    ''' strSQLAddField and strSQLAddValue hold the column list and the value list of an INSERT while
    ''' it is being built. They are left without their closing parenthesis so that
    ''' SeparateAddXML_Add can still append extra columns from AdditionalXml.
    ''' </summary>
    Private strSQLAddField As String
    Private strSQLAddValue As String
    ''' <summary>
    ''' strSQL is scratch text shared by almost every method of the instance, including the private
    ''' helpers GetParameterValue and chkPassword. Each method therefore rebuilds it from scratch
    ''' before use, and one instance should not serve two calls at the same time.
    ''' </summary>
    Private strSQL As String
    ''' <summary>
    ''' Equals the unset Date value that the date parameters use as their 'not given' default. The
    ''' agent methods declare a local defDateTime of their own, which shadows this constant inside
    ''' them.
    ''' </summary>
    Private Const defDateTime As Date = #12:00:00 AM#

    Public Sub New()
        Me.strDataBaseType = objSetting.GetDataBaseType()
        Me.strConnectionString = objSetting.GetConnectionString(Me.strDataBaseType)
        Me.strMQType = objSetting.GetMQType()
    End Sub

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If

            If Not Me.objSetting Is Nothing Then
                Me.objSetting = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Exposes the connection string chosen in the constructor. funChkUserSecurity uses it to run
    ''' queued rule statements after its own connection has been closed.
    ''' </summary>
    Public ReadOnly Property ConnectionString
        Get
            Return strConnectionString
        End Get
    End Property

    ''' <summary>
    ''' Returns the raw type string from AppSettings, which is also passed to the execute helpers.
    ''' ParamMarker compares it with 'oracle' ignoring case, while ShowAgentUserGroup compares it
    ''' case-sensitively.
    ''' </summary>
    Public ReadOnly Property DataBaseType
        Get
            Return strDataBaseType
        End Get
    End Property

    Public ReadOnly Property MQType
        Get
            Return strMQType
        End Get
    End Property


#Region "UserSecurity"
    ''' <summary>
    ''' Inserts one tblUSRUserBasis row. Optional strings use the literal "Null" and optional
    ''' integers use -999 to mean 'not supplied', and such columns are left out of the INSERT so the
    ''' table defaults apply. IssueState is always written as 0, but the login and level checks
    ''' below accept only IssueState 2, so a new user needs SetUserSecurityIssueState before it can
    ''' sign in. Returns "success"; any database error is rethrown unchanged.
    ''' </summary>
    Public Function AddUserSecurity(ByVal UserNo As String,
                               ByVal UserLevel As Integer,
                               ByVal Password As String,
                               ByVal UserName As String,
                               ByVal UserType As Integer,
                               Optional ByVal DepartmentNo As String = "Null",
                               Optional ByVal CustomerNo As String = "Null",
                               Optional ByVal EMailAddress As String = "Null",
                               Optional ByVal Description As String = "Null",
                               Optional ByVal Creator As String = "Null",
                               Optional ByVal CreateDate As Date = #12:00:00 AM#,
                               Optional ByVal AdditionalXml As String = "",
                               Optional ByVal ShiftNo As String = "Null",
                               Optional ByVal MobileNo As String = "Null",
                               Optional ByVal ResetPassword As Integer = -999) As String

        ' The unset Date means 'now'. After this line CreateDate can no longer equal the sentinel,
        ' so the CreateDate column below is always written.
        If CreateDate = #12:00:00 AM# Then CreateDate = Now

        Try
            Dim lstParameter As New List(Of clsDbParameter)
            ' UserLevel and UserType are Integers and go into the text directly. Every string
            ' value goes through AddParameter, which numbers markers in the order they are
            ' appended, so the value list and lstParameter stay in step.
            strSQLAddField = "Insert into tblUSRUserBasis (UserNo, UserName, UserLevel, Password, UserType, IssueState "
            ' The password is not stored as typed. PasswordEncoding reverses it, Base64-encodes
            ' its ASCII bytes and reverses the result; PasswordDecoding undoes this during the
            ' login checks.
            strSQLAddValue = " Values (" & AddParameter(lstParameter, UserNo) & "," & AddParameter(lstParameter, UserName) & "," & UserLevel & "," & AddParameter(lstParameter, PasswordEncoding(Password)) & "," & UserType & ", 0"

            If DepartmentNo <> "Null" Then
                strSQLAddField &= ",DepartmentNo"
                strSQLAddValue &= "," & AddParameter(lstParameter, DepartmentNo)
            End If

            If CustomerNo <> "Null" Then
                strSQLAddField &= ",CustomerNo"
                strSQLAddValue &= "," & AddParameter(lstParameter, CustomerNo)
            End If

            If EMailAddress <> "Null" Then
                strSQLAddField &= ",EMailAddress"
                strSQLAddValue &= "," & AddParameter(lstParameter, EMailAddress)
            End If

            If Description <> "Null" Then
                strSQLAddField &= ",Description"
                strSQLAddValue &= "," & AddParameter(lstParameter, Description)
            End If

            If Creator <> "Null" Then
                strSQLAddField &= ",Creator"
                strSQLAddValue &= "," & AddParameter(lstParameter, Creator)
            End If

            If CreateDate <> #12:00:00 AM# Then
                strSQLAddField &= ",CreateDate"
                ' Dates are embedded as text inside To_Date calls. The .NET pattern yyyy/MM/dd
                ' H:mm:ss lines up with the 'YYYY/MM/DD HH24:MI:SS' mask; for example, 9:05:07 in
                ' the morning is written as 9:05:07 and read back as hour 9.
                strSQLAddValue &= ", To_Date('" & Format(CreateDate, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')"
            End If

            If ShiftNo <> "Null" Then
                strSQLAddField &= ",ShiftNo"
                strSQLAddValue &= "," & AddParameter(lstParameter, ShiftNo)
            End If

            If MobileNo <> "Null" Then
                strSQLAddField &= ",MobileNo"
                strSQLAddValue &= "," & AddParameter(lstParameter, MobileNo)
            End If
            ' ResetPassword is a plain Integer and is concatenated rather than parameterised. The
            ' value -999 keeps the column out of the statement.
            If ResetPassword <> -999 Then
                strSQLAddField &= ",ResetPassword"
                strSQLAddValue &= "," & ResetPassword.ToString()
            End If
            ' ChangeDate is stamped with the current time on every insert. funChkUserSecurity
            ' reads it back after a successful password check.
            strSQLAddField &= ",ChangeDate"
            strSQLAddValue &= ", To_Date('" & Format(Date.Now, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')"

            ' Without extra XML, the two halves are closed and joined here, giving for example
            ' 'Insert into tblUSRUserBasis (UserNo, ..., ChangeDate) Values (@p0, ...,
            ' To_Date(...))'. Otherwise SeparateAddXML_Add receives both open halves and produces
            ' the final statement.
            If AdditionalXml = "" Then
                strSQL = strSQLAddField & ")" & strSQLAddValue & ")"
            Else
                strSQL = SeparateAddXML_Add(strSQLAddField, strSQLAddValue, AdditionalXml)
            End If

            ' The parameter list built alongside the text is passed with it. Each marker resolves
            ' to its value through the position-based names p0, p1 and so on.
            ExecuteSQLNoneQuery_Parameter(DataBaseType, strConnectionString, strSQL, lstParameter)

            Return "success"
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Builds an UPDATE for one user from only those arguments that differ from their 'not
    ''' supplied' sentinels. Each fragment ends with a comma, and the last comma is trimmed before
    ''' the WHERE clause. When nothing at all was supplied the statement is skipped, yet the method
    ''' still returns "success".
    ''' </summary>
    Public Function EditUserSecurity(ByVal UserNo As String,
                                     Optional ByVal UserLevel As Integer = -999,
                                     Optional ByVal Password As String = "Null",
                                     Optional ByVal UserType As Integer = -999,
                                     Optional ByVal UserName As String = "Null",
                                     Optional ByVal EMailAddress As String = "Null",
                                     Optional ByVal DepartmentNo As String = "Null",
                                     Optional ByVal CustomerNo As String = "Null",
                                     Optional ByVal Description As String = "Null",
                                     Optional ByVal AdditionalXml As String = "",
                                     Optional ByVal ShiftNo As String = "Null",
                                     Optional ByVal MobileNo As String = "Null",
                                     Optional ByVal ResetPassword As Integer = -999,
                                     Optional ByVal UseDefaultPassword As Integer = -999) As String
        strSQL = ""
        Dim lstParameter As New List(Of clsDbParameter)
        Try
            strSQL = "Update tblUSRUserBasis Set "
            If UserLevel <> -999 Then
                strSQL &= "UserLevel = " & UserLevel & ","
            End If
            If UserType <> -999 Then
                strSQL &= "UserType = " & UserType & ","
            End If
            ' The user type decides which of these columns are written. Type 0 clears CustomerNo
            ' and may set DepartmentNo and ShiftNo; type 1 clears department and shift and may set
            ' CustomerNo; type 2 clears all three. With UserType left at -999 no case matches, so
            ' DepartmentNo, ShiftNo and CustomerNo arguments are ignored entirely.
            Select Case UserType
                Case 0
                    strSQL &= "CustomerNo = Null,"
                    If DepartmentNo <> "Null" Then
                        strSQL &= "DepartmentNo = " & AddParameter(lstParameter, DepartmentNo) & ","
                    End If
                    If ShiftNo <> "Null" Then
                        strSQL &= "ShiftNo = " & AddParameter(lstParameter, ShiftNo) & ","
                    End If
                Case 1
                    strSQL &= "DepartmentNo = Null, ShiftNo = Null,"
                    If CustomerNo <> "Null" Then
                        strSQL &= "CustomerNo = " & AddParameter(lstParameter, CustomerNo) & ","
                    End If
                Case 2
                    strSQL &= "DepartmentNo = Null, ShiftNo = Null, CustomerNo = Null,"
            End Select
            ' A new password also restamps ChangeDate. With UseDefaultPassword = 1 the lock state
            ' and the error counter are cleared too, so an account with LockStatus 1 or 2, which
            ' funChkUserSecurity rejects, can sign in again.
            If Password <> "Null" Then
                If UseDefaultPassword = 1 Then
                    strSQL &= "LockStatus = 0,"
                    strSQL &= "PwdErrorCount = 0,"
                End If

                strSQL &= "Password = " & AddParameter(lstParameter, PasswordEncoding(Password)) & ","
                strSQL &= "ChangeDate = To_Date('" & Format(Date.Now, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS'),"
            End If

            If UserName <> "Null" Then
                strSQL &= "UserName = " & AddParameter(lstParameter, UserName) & ","
            End If
            If EMailAddress <> "Null" Then
                strSQL &= "EMailAddress = " & AddParameter(lstParameter, EMailAddress) & ","
            End If

            If Description <> "Null" Then
                strSQL &= "Description = " & AddParameter(lstParameter, Description) & ","
            End If
            If MobileNo <> "Null" Then
                strSQL &= "MobileNo = " & AddParameter(lstParameter, MobileNo) & ","
            End If
            If ResetPassword <> -999 Then
                strSQL &= "ResetPassword=" & ResetPassword.ToString() & ","
            End If
            ' Extra SET fragments from the XML are appended before the comma check, so the XML
            ' alone can make the statement run.
            If AdditionalXml <> "" Then
                strSQL &= SeparateAddXML_Edit(AdditionalXml)
            End If
            ' 'Update tblUSRUserBasis Set ' contains no comma, so any comma proves at least one
            ' assignment was appended. Example: with only UserName given, 'Set UserName = @p0,' is
            ' trimmed to 'Set UserName = @p0' and then followed by ' Where UserNo = @p1'.
            If InStr(1, strSQL, ",") <> 0 Then
                If Right(strSQL, 1) = "," Then strSQL = Mid(strSQL, 1, Len(strSQL) - 1)
                ' UserNo is added last, so its marker number is one past every SET value, which
                ' keeps the text and the parameter list aligned.
                strSQL &= " Where UserNo = " & AddParameter(lstParameter, UserNo)
                If AdditionalXml <> "" Then
                    strSQL &= SeparateAddXML_Condition(AdditionalXml)
                End If
                ExecuteSQLNoneQuery_Parameter(DataBaseType, strConnectionString, strSQL, lstParameter)
            End If

            Return "success"
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Removes a user's group memberships first and then the user row, passing both statements to
    ''' ExecuteSQLNoneQuery_UPD_Parameter in that order. Both statements use marker index 0 and
    ''' share one parameter list that holds the user number as p0. The outer list holds one
    ''' parameter list per statement, paired by position.
    ''' </summary>
    Public Function DelUserSecurity(ByVal UserNo As String,
                               Optional ByVal AdditionalXml As String = "") As String

        Dim colsql As New Collection

        Try
            strSQL = "Delete From tblUSRUserGroup  Where UserNo=" & ParamMarker(0)
            colsql.Add(strSQL)

            strSQL = "Delete From tblUSRUserBasis  Where UserNo=" & ParamMarker(0)
            ' The extra XML condition narrows only the tblUSRUserBasis delete. The user's
            ' tblUSRUserGroup rows are deleted regardless of it.
            If AdditionalXml <> "" Then
                strSQL &= SeparateAddXML_Condition(AdditionalXml)
            End If
            colsql.Add(strSQL)

            Dim lstParameter As New List(Of clsDbParameter) From {New clsDbParameter("p0", UserNo)}
            ExecuteSQLNoneQuery_UPD_Parameter(DataBaseType, strConnectionString, colsql, New List(Of List(Of clsDbParameter)) From {lstParameter, lstParameter})

            Return "success"
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the built-in account's user number, the same value the privilege and login methods
    ''' compare against to skip database lookups.
    ''' </summary>
    Public Function GetMESUserNo() As String
        Try
            Return objDBCom.MESUserNo

        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Queries tblUSRUserBasis with optional filters and returns the rows as an XML string that
    ''' CombineXMLReturnValue builds from the DataSet's schema and data. The always-true 'UserNo Is
    ''' Not Null' lets every optional filter start with ' And '. The XML is built before the Finally
    ''' block runs, so disposing the DataSet and closing the connection there does not affect the
    ''' returned text.
    ''' </summary>
    Public Function LoadUserSecurity(Optional ByVal UserNo As String = "Null",
                                     Optional ByVal UserLevel As Integer = -999,
                                     Optional ByVal IssueState As Integer = -999,
                                     Optional ByVal DepartmentNo As String = "Null",
                                     Optional ByVal AdditionalXml As String = "") As String

        Dim DS As New DataSet
        Dim DBConnection As IDbConnection = Nothing

        Dim lstParameter As New List(Of clsDbParameter)
        Try
            DBConnection = CreateConnection(strConnectionString)

            strSQL = "Select * From tblUSRUserBasis Where UserNo Is Not Null"
            If UserNo <> "Null" Then
                strSQL &= " And UserNo = " & AddParameter(lstParameter, UserNo)
            End If
            ' UserLevel and IssueState are Integers and are concatenated as numbers; the string
            ' filters are parameterised.
            If UserLevel <> -999 Then
                strSQL &= " And UserLevel = " & UserLevel
            End If
            If IssueState <> -999 Then
                strSQL &= " And IssueState = " & IssueState
            End If
            If DepartmentNo <> "Null" Then
                strSQL &= " And DepartmentNo = " & AddParameter(lstParameter, DepartmentNo)
            End If

            If AdditionalXml <> "" Then
                strSQL &= SeparateAddXML_Condition(AdditionalXml)
            End If
            ExecuteSQLQuery_Adapter(strSQL, DS, "USRUserSecurity", lstParameter, DBConnection)

            Return CombineXMLReturnValue("loadusersecurity", "USRUserSecurity", "DataSet", FormatXMLSchema(DS.GetXmlSchema), DS.GetXml, "")
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        Finally
            CloseConnection(DBConnection)
            If DS IsNot Nothing Then
                DS.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Uses the same filters and XML result as LoadUserSecurity, with DepartmentName added through
    ''' a left join. Users whose department is missing or unknown therefore still appear, with a
    ''' null DepartmentName. The derived table exposes only DepartmentNo and DepartmentName, which
    ''' is why DepartmentNo must be qualified as A.DepartmentNo while the other filter columns can
    ''' stay unqualified.
    ''' </summary>
    Public Function LoadUserSecurityJoinDepartmentName(Optional ByVal UserNo As String = "Null",
                                     Optional ByVal UserLevel As Integer = -999,
                                     Optional ByVal IssueState As Integer = -999,
                                     Optional ByVal DepartmentNo As String = "Null",
                                     Optional ByVal AdditionalXml As String = "") As String

        Dim DS As New DataSet
        Dim DBConnection As IDbConnection = Nothing

        Dim lstParameter As New List(Of clsDbParameter)
        Try
            DBConnection = CreateConnection(strConnectionString)

            strSQL = "Select A.*,B.DepartmentName " &
                "From tblUSRUserBasis A " &
                "Left Join (Select DepartmentNo,DepartmentName from tblUSRDepartmentBasis) B " &
                "On A.DepartmentNo = B.DepartmentNo " &
                "Where UserNo Is Not Null"
            If UserNo <> "Null" Then
                strSQL &= " And UserNo = " & AddParameter(lstParameter, UserNo)
            End If
            If UserLevel <> -999 Then
                strSQL &= " And UserLevel = " & UserLevel
            End If
            If IssueState <> -999 Then
                strSQL &= " And IssueState = " & IssueState
            End If
            If DepartmentNo <> "Null" Then
                strSQL &= " And A.DepartmentNo = " & AddParameter(lstParameter, DepartmentNo)
            End If

            If AdditionalXml <> "" Then
                strSQL &= SeparateAddXML_Condition(AdditionalXml)
            End If
            ExecuteSQLQuery_Adapter(strSQL, DS, "USRUserSecurity", lstParameter, DBConnection)

            Return CombineXMLReturnValue("loadusersecurityjoindepartmentname", "USRUserSecurity", "DataSet", FormatXMLSchema(DS.GetXmlSchema), DS.GetXml, "")
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        Finally
            CloseConnection(DBConnection)
            If DS IsNot Nothing Then
                DS.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Runs the same query as LoadUserSecurity, without the level and department filters. It hands
    ''' back the DataSet itself, with its table named USRUserSecurity, instead of XML.
    ''' </summary>
    Public Function ShowUserSecurity(Optional ByVal UserNo As String = "Null",
                                     Optional ByVal IssueState As Integer = -999,
                                     Optional ByVal AdditionalXml As String = "") As DataSet

        Dim DS As New DataSet
        Dim DBConnection As IDbConnection = Nothing

        Dim lstParameter As New List(Of clsDbParameter)
        Try
            DBConnection = CreateConnection(strConnectionString)

            strSQL = "Select * From tblUSRUserBasis Where UserNo Is Not Null"
            If UserNo <> "Null" Then
                strSQL &= " And UserNo = " & AddParameter(lstParameter, UserNo)
            End If
            If IssueState <> -999 Then
                strSQL &= " And IssueState = " & IssueState
            End If

            If AdditionalXml <> "" Then
                strSQL &= SeparateAddXML_Condition(AdditionalXml)
            End If
            ExecuteSQLQuery_Adapter(strSQL, DS, "USRUserSecurity", lstParameter, DBConnection)

            Return DS
        Catch ex As Exception
            ShowUserSecurity = Nothing
            Throw
        Finally
            CloseConnection(DBConnection)
            If DS IsNot Nothing Then
                DS.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Returns the first matching row. When nothing matches it returns a detached empty row from
    ''' DataTable.NewRow with the same columns, so callers never receive Nothing on an empty result
    ''' and must test the values or the RowState instead. With several matches, only the first row
    ''' in database order is returned.
    ''' </summary>
    Public Function GetUserSecurity(Optional ByVal UserNo As String = "Null",
                           Optional ByVal IssueState As Integer = -999,
                           Optional ByVal AdditionalXml As String = "") As DataRow

        Dim DS As New DataSet
        Dim DBConnection As IDbConnection = Nothing

        Dim lstParameter As New List(Of clsDbParameter)
        Try
            DBConnection = CreateConnection(strConnectionString)

            strSQL = "Select * From tblUSRUserBasis Where UserNo Is Not Null"
            If UserNo <> "Null" Then
                strSQL &= " And UserNo = " & AddParameter(lstParameter, UserNo)
            End If
            If IssueState <> -999 Then
                strSQL &= " And IssueState = " & IssueState
            End If
            If AdditionalXml <> "" Then
                strSQL &= SeparateAddXML_Condition(AdditionalXml)
            End If
            ExecuteSQLQuery_Adapter(strSQL, DS, "USRUserSecurity", lstParameter, DBConnection)

            If DS.Tables(0).Rows.Count > 0 Then
                Return DS.Tables(0).Rows(0)
            Else
                Return DS.Tables(0).NewRow
            End If

        Catch ex As Exception
            GetUserSecurity = Nothing
            Throw
        Finally
            CloseConnection(DBConnection)
            If DS IsNot Nothing Then
                DS.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Tells whether a user number exists, comparing both sides in upper case so that 'abc' matches
    ''' a stored 'ABC'. UserType narrows the match when given. IssueState is not examined, so
    ''' inactive users count as valid here.
    ''' </summary>
    Public Function ChkUserValid(ByVal UserNo As String, Optional ByVal UserType As Integer = -999) As Boolean

        Dim DBConnection As IDbConnection = Nothing

        Try
            DBConnection = CreateConnection(strConnectionString)

            strSQL = "Select * From tblUSRUserBasis Where Upper(UserNo) = " & ParamMarker(0)
            If UserType <> -999 Then
                strSQL &= " And UserType =" & UserType
            End If

            Dim tmpDataReader As DbDataReader
            ' The single positional value becomes parameter p0, matching the ParamMarker(0) placed
            ' in the text.
            tmpDataReader = ExecuteParameterizedReader(strSQL, DBConnection, UserNo.ToUpper)

            If Not tmpDataReader.Read() Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ChkUserValid = False
            Throw
        Finally
            CloseConnection(DBConnection)
        End Try

    End Function

    ''' <summary>
    ''' JSON front end for the login check, in which failures do not propagate. A MESException keeps
    ''' its own error code, any other exception is reported as 0000-799999, and the message and
    ''' stack trace are copied into the response. dc_ret is assigned only when funChkUserSecurity
    ''' returns normally, so the Finally block fills the success fields and code "0" only after a
    ''' successful login. AdditionalXml is not passed on from here.
    ''' </summary>
    Public Function ChkUserSecurity_json(ByVal UserNo As String,
                                    ByVal Password As String,
                                    ByVal ComputerName As String,
                                    ByVal SessionID As String,
                                    ByVal LicenseKeyPath As String,
                                    Optional ByVal LanguageMode As String = "") As String

        Dim res As New ResponseBase_UserSecurity
        Dim er As String = "0"

        Dim dc_ret As Dictionary(Of String, String) = Nothing
        Try
            dc_ret = funChkUserSecurity(UserNo, Password, ComputerName, SessionID, LicenseKeyPath)

        Catch ex As iMESException.MESException
            res.code = ex.ErrorCode
            res.exception = ex.Message
            res.stacktrace = ex.StackTrace
        Catch ex As Exception
            res.code = "0000-799999"
            res.exception = ex.Message
            res.stacktrace = ex.StackTrace
        Finally
            ' Known keys go into typed response properties. Every other key returned by the
            ' password rules is attached as a dynamic property, so a new rule result appears in
            ' the JSON without changes here.
            If dc_ret IsNot Nothing Then
                res.code = er
                If dc_ret.ContainsKey("guard_server_check_day") Then res.guard_server_check_day = dc_ret("guard_server_check_day")
                If dc_ret.ContainsKey("resetpassword") Then res.resetpassword = dc_ret("resetpassword")
                If dc_ret.ContainsKey("username") Then res.username = dc_ret("username")
                If dc_ret.ContainsKey("userlevel") Then res.userlevel = dc_ret("userlevel")
                If dc_ret.ContainsKey("sessionid") Then res.sessionid = dc_ret("sessionid")
                If dc_ret.ContainsKey("changedate") Then res.changedate = dc_ret("changedate")
                '其他的
                For Each sKey As String In dc_ret.Keys
                    If sKey <> "guard_server_check_day" AndAlso sKey <> "resetpassword" AndAlso sKey <> "username" AndAlso sKey <> "userlevel" AndAlso sKey <> "sessionid" AndAlso sKey <> "changedate" Then
                        res.AddDynamicProperty(sKey, dc_ret(sKey))
                    End If
                Next
            End If
        End Try
        ' The filled response and the caller's LanguageMode go to CombineRsponseMessage, which
        ' produces the returned text for success and failure alike.
        Return res.CombineRsponseMessage(res, LanguageMode)
    End Function

    ''' <summary>
    ''' XML front end for the same login check. Unlike the JSON variant it rethrows any failure to
    ''' the caller. On success it returns a concatenation of XML fragments, one per dictionary key,
    ''' starting from an empty string.
    ''' </summary>
    Public Function ChkUserSecurity(ByVal UserNo As String,
                                    ByVal Password As String,
                                    ByVal ComputerName As String,
                                    ByVal SessionID As String,
                                    ByVal LicenseKeyPath As String,
                                    Optional ByVal AdditionalXml As String = "") As String


        Dim er As String


        Dim dc_ret As Dictionary(Of String, String) = Nothing
        Try
            er = ""
            dc_ret = funChkUserSecurity(UserNo, Password, ComputerName, SessionID, LicenseKeyPath, AdditionalXml)

        Catch ex As iMESException.MESException
            er = "fail"
            Throw
        Catch ex As Exception
            er = "fail"
            Throw
        Finally
            If dc_ret IsNot Nothing Then
                ' guard_server_check_day passes its own name as the first CombineXMLReturnValue
                ' argument, whereas the other values pass chkusersecurity. userlevel is declared
                ' as integer and the rest as string.
                If dc_ret.ContainsKey("guard_server_check_day") Then er &= CombineXMLReturnValue("guard_server_check_day", "guard_server_check_day", "string", "", dc_ret("guard_server_check_day"), "")
                If dc_ret.ContainsKey("resetpassword") Then er &= CombineXMLReturnValue("chkusersecurity", "resetpassword", "string", "", dc_ret("resetpassword"), "")
                If dc_ret.ContainsKey("username") Then er &= CombineXMLReturnValue("chkusersecurity", "username", "string", "", dc_ret("username"), "")
                If dc_ret.ContainsKey("userlevel") Then er &= CombineXMLReturnValue("chkusersecurity", "userlevel", "integer", "", dc_ret("userlevel"), "")
                If dc_ret.ContainsKey("sessionid") Then er &= CombineXMLReturnValue("chkusersecurity", "sessionid", "string", "", dc_ret("sessionid"), "")
                If dc_ret.ContainsKey("changedate") Then er &= CombineXMLReturnValue("chkusersecurity", "changedate", "string", "", dc_ret("changedate"), "")
                '其他的
                For Each sKey As String In dc_ret.Keys
                    If sKey <> "guard_server_check_day" AndAlso sKey <> "resetpassword" AndAlso sKey <> "username" AndAlso sKey <> "userlevel" AndAlso sKey <> "sessionid" AndAlso sKey <> "changedate" Then
                        er &= CombineXMLReturnValue("chkusersecurity", sKey, "string", "", dc_ret(sKey), "")
                    End If
                Next
            End If

        End Try
        Return er
    End Function

    ''' <summary>
    ''' Performs the whole sign-in check for a session and returns the result values, keyed
    ''' case-insensitively. The order matters: the session must already exist; then the Guard Server
    ''' and license state, database identity, expiry, security code and licensed user count are
    ''' checked; then the department seat limit, the user record, its lock state, the password rules
    ''' and the password itself. Finally the login row is either reused or written. Any failed check
    ''' throws a MESException and stops the rest.
    ''' </summary>
    Private Function funChkUserSecurity(ByVal UserNo As String,
                                    ByVal Password As String,
                                    ByVal ComputerName As String,
                                    ByVal SessionID As String,
                                    ByVal LicenseKeyPath As String,
                                    Optional ByVal AdditionalXml As String = "") As Dictionary(Of String, String)

        ' Keys ignore case. A rule that returns username, userlevel or sessionid would therefore
        ' collide with the entries added later, and that later Add would throw.
        Dim ret_dictionary As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Dim DBConnection As IDbConnection = Nothing
        Dim tmpDataReader As DbDataReader
        '-------------------------------實例一個LogInfo 信息類-----------------------------
        Dim LogInfo As New clsUSRLoginInfo
        '-----------------------------------------License 校對------------------------------------------------
        Dim LicxfullFileName As String = IO.Path.Combine(LicenseKeyPath, "iMESLicenses.licx")
        Dim lastModified As Date
        Dim strDatabaseID As String         '數據庫名
        Dim strUserID As String
        Dim strSecurityCode As String
        ' Stays "Null" when the UseMSSQLAG system parameter is absent, which selects the
        ' single-database identity check instead of the availability-group one.
        Dim UseMSSQLAG As String = "Null"

        Dim dt As New DataTable
        '---------------执行序列化的Sql--------------
        Dim Sqls As New Collection
        Try
            DBConnection = CreateConnection(strConnectionString)

            ' The UseMSSQLAG parameter is read before anything else. Only the value "1" switches
            ' to the availability-group check.
            strSQL = "SELECT * FROM tblSYSParameter WHERE ParameterNo = 'UseMSSQLAG'"
            Dim tmpDataReader_UseMSSQLAG As DbDataReader = ExecuteSQLQuery_Reader(strSQL, DBConnection)
            If tmpDataReader_UseMSSQLAG.Read Then
                UseMSSQLAG = tmpDataReader_UseMSSQLAG("ParameterValue")
            End If
            tmpDataReader_UseMSSQLAG.Close()

            ' The session must already be registered in TBLLOGININFO. An unknown SessionID fails
            ' with 0000-200091 before any license or user work is done.
            strSQL = "Select * From TBLLOGININFO Where SESSIONID = " & ParamMarker(0)
            tmpDataReader = ExecuteParameterizedReader(strSQL, DBConnection, SessionID)

            If Not tmpDataReader.Read() Then
                'FMT0301 Login failed.(None Session To Use MES System)
                Throw New iMESException.MESException("0000-200091", "None Session To Use MES System!")
            End If
            tmpDataReader.Close()

            '----------------获取Licenx---------------
            Dim strGuardServerInfo As GuardServerProvider.Class.GuardServerInfo = GuardServerProvider.Methods.LicenseProvider.CheckLicense(LicenseKeyPath, LicenseKeyPath, LogInfo.GetUserID())

            ' The Guard Server status obtained just above decides the branch further down.
            ' strDatabaseID and strUserID come from clsUSRLoginInfo and are used both for the
            ' comparisons and in every error text.
            strDatabaseID = LogInfo.GetDataBaseID
            strUserID = LogInfo.GetUserID()

            '--------数据库校对（数据库名，密码或者防止串库）--------
            If Not IO.File.Exists(LicxfullFileName) Then
                ' A missing iMESLicenses.licx in LicenseKeyPath fails with 0000-203088, and the
                ' message carries the database ID and database name.
                Throw New iMESException.MESException("0000-203088", "iMESLicenses.licx [%Not Found%]" & vbCrLf & _
                                                                    "[%DatabaseID%]：" & strDatabaseID & vbCrLf & _
                                                                    "[%DatabaseName%]：" & strUserID)
            End If

            ' The license file is read only after its existence has been confirmed. Its UserID,
            ' DatabaseID, ExpiredDate, SecurityCode and LicenseLimit drive the remaining checks.
            Dim iMESref As New iMESLicxManager.clsLicense
            iMESref.FullFileName = LicxfullFileName
            iMESref.ReadLicenseFromFile()


            '================================檢查License有效期====================================
            If strGuardServerInfo.Status = GuardServerProvider.Class.LicenseCode.LicenseOK Then
                '------------檢查UserID(DBName)------------
                If iMESref.GetLicenseInfo.UserID <> "AllowUser" Then
                    ' The database-name check runs only when the Guard Server reports LicenseOK,
                    ' and a license UserID of "AllowUser" disables it. Otherwise the two names are
                    ' compared ignoring case.
                    If strUserID.ToUpper <> iMESref.GetLicenseInfo.UserID.ToUpper Then
                        Throw New iMESException.MESException("0000-203098", "[%Check Database Name fail%]" & vbCrLf & _
                                                                            "[%DatabaseID%]：" & strDatabaseID & vbCrLf & _
                                                                            "[%DatabaseName%]：" & strUserID)
                    End If
                End If
            Else
                '---------------------License時間掃描校驗 Start-------------------------------------- 
                Select Case CType(strGuardServerInfo.Status, Integer)
                    ' The status is switched on as an Integer. GuardServerOK and
                    ' GuardServerNotConnectException fall through without error,
                    ' GuardServerCheckDayException only flags the result, and every other status,
                    ' including unlisted ones, fails with 0000-130001.
                    Case GuardServerProvider.Class.LicenseCode.GuardServerNotConnectException,
                         GuardServerProvider.Class.LicenseCode.GuardServerOK
                    Case GuardServerProvider.Class.LicenseCode.UnknowException
                        Throw New iMESException.MESException("0000-130001", "Guard Server [%UnknowException%]")
                    Case GuardServerProvider.Class.LicenseCode.GuardServerCheckDayException
                        ' The login continues, and the caller receives guard_server_check_day =
                        ' "true".
                        ret_dictionary.Add("guard_server_check_day", "true")
                    Case GuardServerProvider.Class.LicenseCode.ConfigFileNotFoundFoundException
                        Throw New iMESException.MESException("0000-130001", "[%Can Not%] [%Found%] Guard Server [%Config%] [%File%]")
                    Case GuardServerProvider.Class.LicenseCode.LicesesFileNotFoundException
                        Throw New iMESException.MESException("0000-130001", "[%Can Not%] [%Found%] Licenses [%File%]")
                    Case GuardServerProvider.Class.LicenseCode.GuardServerLocalIPAbnormalException
                        Throw New iMESException.MESException("0000-130001", "GuardServerLocalIPAbnormalException Fail!")
                    Case GuardServerProvider.Class.LicenseCode.GuardServerConnectAbnormalException
                        Throw New iMESException.MESException("0000-130001", "GuardServerConnectAbnormalException Fail!")
                    Case GuardServerProvider.Class.LicenseCode.GuardServerSyncException
                        Throw New iMESException.MESException("0000-130001", "GuardServerSyncException Fail!")
                    Case GuardServerProvider.Class.LicenseCode.LicenseException
                        Throw New iMESException.MESException("0000-130001", "LicenseException Fail!")
                    Case Else
                        Throw New iMESException.MESException("0000-130001", "GuardServer Fail!")
                End Select

                '----------------------------------------License時間掃描校驗 End-----------------------------------------
            End If

            '----------------获取SQL_AG的Licenx---------------
            If UseMSSQLAG = "1" Then
                ' Availability-group mode: the license DatabaseID must match one of the group
                ' names from clsUSRLoginInfo, ignoring case. strDatabaseID is reset to "Null" and
                ' set to the first matching name; if it is still "Null" after the loop, the login
                ' fails. A "TrialVersion" license never matches here, so it cannot pass in this
                ' mode.
                Dim errMsg As String = String.Empty
                strDatabaseID = "Null"
                Dim SqlAvGroup = LogInfo.GetMSSQLAGGroup
                ' A group list that is Nothing or empty fails with 0000-203098 before the loop.
                If SqlAvGroup Is Nothing OrElse SqlAvGroup.Length.Equals(0) Then
                    errMsg = "Not found SQL Server Availability Groups Data!"
                    Throw New iMESException.MESException("0000-203098", errMsg)
                End If
                For Each sqlag As String In SqlAvGroup
                    If iMESref.GetLicenseInfo.DatabaseID <> "TrialVersion" Then
                        If sqlag.ToUpper = iMESref.GetLicenseInfo.DatabaseID.ToUpper Then strDatabaseID = sqlag : Exit For
                    End If
                Next

                If strDatabaseID.Equals("Null") Then
                    errMsg = "Not found licensed server in SQL Server Availability Groups!" & vbCrLf & _
                             "UserID:" & strUserID
                    Throw New iMESException.MESException("0000-203098", errMsg)
                End If
            Else
                ' Single-database mode: a "TrialVersion" license skips the ID comparison.
                ' Otherwise the current database ID must equal the licensed one, ignoring case.
                If iMESref.GetLicenseInfo.DatabaseID <> "TrialVersion" Then
                    If strDatabaseID.ToUpper <> iMESref.GetLicenseInfo.DatabaseID.ToUpper Then
                        Throw New iMESException.MESException("0000-203098", "Check Database ID fail!" & vbCrLf & _
                                                            "DataBase ID:" & strDatabaseID & vbCrLf & _
                                                            "UserID:" & strUserID)
                    End If

                End If
            End If

            '------------檢查Expired Date(過期時間掃描校驗)------------

            If CType(Now.ToString("yyyy/MM/dd"), Date) > iMESref.GetLicenseInfo.ExpiredDate Then
                ' The expiry check compares dates only. Now is turned into a date string and back,
                ' which drops the time, so a license whose ExpiredDate is today at midnight is
                ' still accepted and fails from the next day on.
                Throw New iMESException.MESException("0000-103022", "[%License Expired%]" & vbCrLf & _
                                                                    "[%License Expired Date%]：" & iMESref.GetLicenseInfo.ExpiredDate & vbCrLf & _
                                                                    "[%DatabaseID%]：" & strDatabaseID & vbCrLf & _
                                                                    "[%DatabaseName%]：" & strUserID)
            End If

            '------------檢查SecurityCode(SecurityCode加密掃描)-------------
            If iMESref.GetLicenseInfo.UserID <> "AllowUser" Then
                ' Both branches assign the same literal, so every EnterpriseNo yields the same
                ' expected code. The lookup still opens its own connection through
                ' GetParameterValue and overwrites strSQL, which is rebuilt below before its next
                ' use.
                Select Case GetParameterValue(ParameterNo:="EnterpriseNo").ToUpper
                    Case "ZALRILOR"
                        strSecurityCode = "N/A"
                    Case Else
                        strSecurityCode = "N/A"
                End Select


                ' The license SecurityCode must equal the expected code exactly, including case.
                ' This check is skipped for "AllowUser" licenses.
                If strSecurityCode <> iMESref.GetLicenseInfo.SecurityCode Then
                    Throw New iMESException.MESException("0000-203098", "[%Check SecurityCode fail%]" & vbCrLf & _
                                                                        "[%DatabaseID%]：" & strDatabaseID & vbCrLf & _
                                                                        "[%DatabaseName%]：" & strUserID & vbCrLf & _
                                                                        "[%SecurityCode%]：" & strSecurityCode)
                End If
            End If

            '--------------licence登入用戶數量掃描校驗 start----------------------
            If iMESref.GetLicenseInfo.LicenseLimit <> 0 Then
                ' A LicenseLimit of 0 means no limit. Otherwise the current count from
                ' clsUSRLoginInfo is compared: a limit of 10 rejects when GetUserCount returns 11
                ' and accepts at 10.
                If LogInfo.GetUserCount() > iMESref.GetLicenseInfo.LicenseLimit Then
                    Throw New iMESException.MESException("0000-203001", "[%Connecting over limitation%]：" & iMESref.GetLicenseInfo.LicenseLimit)
                End If
            End If
            '-------------------licence登入用戶數量掃描校驗 end---------------------------

            '-------------------------------根據部門名稱判斷登入用戶數量驗證-------------------------------
            Dim DepartmentControl As Boolean = False
            ' DepartmentLimit and CurrentDepartMentNo keep these sentinels unless the user's
            ' department has seat control switched on.
            Dim DepartmentLimit As Integer = -999
            Dim CurrentDepartMentNo As String = "Null"
            strSQL = "Select * from TBLUSRDEPARTMENTBASIS where  DepartmentNo in (Select DepartmentNo From tblUSRUserBasis Where UserNO = " & ParamMarker(0) & ") "
            tmpDataReader = ExecuteParameterizedReader(strSQL, DBConnection, UserNo)
            If tmpDataReader.Read() Then
                ' An empty ControlDTConect value counts as no control, and DBNull counts as empty
                ' because its ToString is empty. Any other value is converted to Boolean, and
                ' DTConectQty is converted to Integer on assignment.
                DepartmentControl = CType(IIf(tmpDataReader("ControlDTConect").ToString = "", False, tmpDataReader("ControlDTConect")), Boolean)
                If DepartmentControl Then
                    DepartmentLimit = tmpDataReader("DTConectQty")
                    CurrentDepartMentNo = tmpDataReader("DepartMentNo")
                End If
            End If
            tmpDataReader.Close()

            If DepartmentControl Then
                Dim iCount As Integer = 0
                ' The subquery collects the user numbers of the department by joining the
                ' department table to tblUSRUSerBasis. The count therefore covers the login rows
                ' of every user in that department, including existing rows of this same user.
                strSQL = "Select Count(*) Count from tblLoginINFO Where UserNo In (Select UserNo From tblUSRDepartmentBasis DT 
                          Join tblUSRUSerBasis User_Basis On User_Basis.DEPARTMENTNO=DT.DEPARTMENTNO Where DT.DepartMentNo=" & ParamMarker(0) & ") "

                tmpDataReader = ExecuteParameterizedReader(strSQL, DBConnection, CurrentDepartMentNo)
                If tmpDataReader.Read Then
                    ' One is added for the login in progress. Example: DTConectQty 5 with 5
                    ' existing rows gives 6 > 5, and the login fails with 0000-203001; with 4 rows
                    ' it gives 5 and passes.
                    iCount = tmpDataReader("Count") + 1
                End If
                tmpDataReader.Close()
                If iCount > DepartmentLimit Then
                    Throw New iMESException.MESException("0000-203001", "[%DepartMentNo%]:" & CurrentDepartMentNo & ",[%Connecting over limitation%]：" & DepartmentLimit)
                End If
            End If
            '--------------------------------------------------------------------

            If UserNo <> objDBCom.MESUserNo Then
                ' Ordinary users are looked up case-insensitively. The built-in account takes the
                ' Else branch further down and never touches tblUSRUserBasis.
                strSQL = "Select * From tblUSRUserBasis Where upper(UserNo) = " & ParamMarker(0)
                If AdditionalXml <> "" Then
                    strSQL &= SeparateAddXML_Condition(AdditionalXml)
                End If

                tmpDataReader = ExecuteParameterizedReader(strSQL, DBConnection, UserNo.ToUpper)

                ' dic is the argument bag handed to each password rule. It starts with the typed
                ' password and the computer name under underscore keys, then receives every column
                ' of the user row and the decoded stored password, all with case-insensitive keys.
                Dim dic As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                dic.Add("_Input_P", Password)
                dic.Add("_ComputerName", ComputerName)

                ' An unknown user and an inactive user (IssueState other than 2) both fail with
                ' the same 0000-202415 code and message as a wrong password.
                If Not tmpDataReader.Read Then
                    Throw New iMESException.MESException("0000-202415", "[%INPUT%] [%IS WRONG%]")
                Else
                    If tmpDataReader("IssueState") <> 2 Then
                        Throw New iMESException.MESException("0000-202415", "[%INPUT%] [%IS WRONG%]")
                    End If

                    ' RESETPASSWORD = 1 is reported as resetpassword "true"; any other value is
                    ' reported as "false".
                    If tmpDataReader("RESETPASSWORD") = 1 Then
                        ret_dictionary.Add("resetpassword", "true")
                    Else
                        ret_dictionary.Add("resetpassword", "false")
                    End If


                    For i As Integer = 0 To tmpDataReader.FieldCount - 1
                        dic.Add(tmpDataReader.GetName(i), tmpDataReader.GetValue(i))
                    Next
                    ' _Decoding_P holds the stored password after PasswordDecoding, so the rules
                    ' see the plain stored value next to the typed one under _Input_P.
                    dic.Add("_Decoding_P", PasswordDecoding(dic("Password")))

                    ' A non-zero LockStatus blocks the login with 0000-202422 before the password
                    ' is checked. Value 1 reports an overdue password change, 2 reports too many
                    ' errors together with PwdErrorCount, and any other non-zero value gives an
                    ' empty message. EditUserSecurity with UseDefaultPassword = 1 clears it.
                    If CInt(dic("LockStatus")) <> 0 Then
                        Dim strTip As String = ""
                        If CInt(dic("LockStatus")) = 1 Then
                            '修改密碼超期
                            strTip = "[%Password change exceeds time limit%]"
                        ElseIf CInt(dic("LockStatus")) = 2 Then
                            '密碼錯誤超限
                            strTip = "[%Errors exceeded%]([%TIMES%]:" & dic("PwdErrorCount") & " [%TIMES2%])"
                        End If
                        Throw New iMESException.MESException("0000-202422", strTip)
                    End If

                    ' Password rules apply to every user level except 0. Each tblSysParameter row
                    ' of type PasswordRule names, by its ParameterNo, a public instance method of
                    ' clsUserLockRule; rows without such a method are skipped silently.
                    If dic("UserLevel").ToString <> "0" Then
                        strSQL = "Select * From tblSysParameter Where ParameterType='PasswordRule'"
                        ExecuteSQLQuery_Adapter(strSQL, dt, DBConnection)
                        dic.Add("tblSysParameter", dt)

                        For Each dr As DataRow In dt.Rows
                            Dim MethodName As String = dr("ParameterNo").ToString()
                            Dim ParaValue As String = dr("ParameterValue").ToString()
                            Dim MethodInfo As MethodInfo = GetType(clsUserLockRule).GetMethod(MethodName, BindingFlags.Instance Or BindingFlags.Public)
                            If MethodInfo Is Nothing Then
                            Else
                                ' Each rule runs on a fresh clsUserLockRule built with its
                                ' parameterless constructor. Its public fields ParameterValue and
                                ' Args are set by name before the method is invoked, so renaming
                                ' those fields breaks every rule at run time rather than at
                                ' compile time.
                                Dim defaultcontructor As ConstructorInfo = GetType(clsUserLockRule).GetConstructor(Type.EmptyTypes)
                                Dim obj = defaultcontructor.Invoke(Nothing)
                                GetType(clsUserLockRule).GetField("ParameterValue").SetValue(obj, ParaValue)
                                GetType(clsUserLockRule).GetField("Args").SetValue(obj, dic)
                                Dim result As clsUserLockRuleResult = MethodInfo.Invoke(obj, Nothing)

                                ' Statements from every rule are only queued here. They run in
                                ' Finally, so they take effect even when a later rule or the
                                ' password check throws.
                                For Each sql As String In result.Sqls
                                    Sqls.Add(sql)
                                Next

                                For Each sKey As String In result.Info.Keys
                                    '-------首先判斷修改密碼是否過期-------------
                                    If sKey = "changedate" AndAlso CBool(result.Info.Item(sKey)) Then
                                        Throw New iMESException.MESException("0000-202422", "[%Password change exceeds time limit%]")
                                    End If
                                    If sKey = "pwderrorlock" Then
                                        Throw New iMESException.MESException("0000-202422", "[%Errors exceeded%]([%TIMES%]:" & result.Info.Item(sKey) & " [%TIMES2%])")
                                    End If
                                    ret_dictionary.Add(sKey.ToLower, result.Info.Item(sKey))
                                Next

                            End If
                        Next


                    End If
                    '----------------end-------------
                    chkPassword(UserNo, Password, tmpDataReader("Password"))
                    ' chkPassword, called just above, throws on a wrong password, so these values
                    ' are added only for a verified user. The session ID is stored trimmed.
                    ret_dictionary.Add("username", tmpDataReader("UserName").ToString)
                    ret_dictionary.Add("userlevel", tmpDataReader("UserLevel").ToString)
                    ret_dictionary.Add("sessionid", SessionID.Trim())

                    ' ChangeDate has to be read before Close, because a closed reader can no
                    ' longer return column values.
                    lastModified = tmpDataReader("ChangeDate")
                    tmpDataReader.Close()

                    '-------判斷是否已經有登入,如果已經又登入就繼續頂下去，將之前的MESClient頂下來--------
                    '---------------------------------------------------------------------------------------
                End If
            Else
                ' The built-in account's password is compared with objDBCom.MESPassword exactly as
                ' given, without decoding, and the account is reported as level 0.
                If Password <> objDBCom.MESPassword Then
                    Throw New iMESException.MESException("0000-202415", "[%INPUT%] [%IS WRONG%]")
                Else
                    ret_dictionary.Add("username", objDBCom.MESUserNo)
                    ret_dictionary.Add("userlevel", "0")
                    ret_dictionary.Add("sessionid", SessionID.Trim())
                End If

            End If

            '--------------mes-----------------------------------------------------
            Using tmpLoginInfo As DataSet = LogInfo.ShowLoginInfo("Null", UserNo, ComputerName, "")
                ' ShowLoginInfo looks for an existing login of this user on this computer. If one
                ' is found and its idle time can be refreshed, the new session's row is cleared
                ' and the existing SESSIONID is returned instead. Otherwise the new SessionID is
                ' recorded through EditLoginInfo.
                Dim isEdit As Boolean = False
                Dim currentSESSIONID As String = ""
                If tmpLoginInfo.Tables(0).Rows.Count > 0 Then
                    ' When several logins exist, only the first returned row is used.
                    currentSESSIONID = tmpLoginInfo.Tables(0).Rows(0).Item("SESSIONID").ToString


                    ' The update runs as a bare command on this method's open connection.
                    ' SQLCommandTuning receives the database type and the text with its To_Date
                    ' call before the text is assigned to the command.
                    Using objcmd As System.Data.IDbCommand = CreateCommand("", DBConnection)
                        strSQL = "Update TBLLOGININFO Set "
                        strSQL &= " R_IDLETIME =  To_Date('" & Format(Now, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')"
                        strSQL &= " Where SESSIONID = '" & currentSESSIONID & "'"

                        strSQL = SQLCommandTuning(strDataBaseType, strSQL)
                        objcmd.CommandText = strSQL
                        Dim RecoundCount As Integer = objcmd.ExecuteNonQuery()
                        ' isEdit becomes True only when the UPDATE changed at least one row. If no
                        ' row carries that SESSIONID any more, 0 rows change and the code falls
                        ' back to EditLoginInfo.
                        If RecoundCount > 0 Then isEdit = True
                    End Using


                End If
                If isEdit Then
                    LogInfo.ClearLoginInfo(SessionID.Trim, "Null", "Null")
                    ' Overwrites the trimmed session ID added earlier; the key exists in both the
                    ' ordinary-user branch and the built-in account branch.
                    ret_dictionary.Item("sessionid") = currentSESSIONID
                Else
                    LogInfo.EditLoginInfo(SessionID, UserNo, ComputerName)
                End If

            End Using

            '----------------------------------------------------------------------------

            Return ret_dictionary
        Catch ex As iMESException.MESException
            Throw
        Catch ex As Exception
            Throw
        Finally
            ' The connection is closed before the queued rule statements run;
            ' ExecuteSQLNoneQuery_UPD executes them separately through ConnectionString. Their
            ' errors are swallowed, so they never replace the login result or the original
            ' exception.
            CloseConnection(DBConnection)

            LogInfo = Nothing
            If Sqls.Count > 0 Then
                Try
                    ExecuteSQLNoneQuery_UPD(DataBaseType, ConnectionString, Sqls)
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the UserLevel of an active user. Unlike most lookups in this class, the UserNo match
    ''' is exact, not upper-cased. A missing user throws 0000-200003 and an IssueState other than 2
    ''' throws 0000-200021; the -1 set on failure never reaches the caller, because the exception is
    ''' rethrown.
    ''' </summary>
    Public Function GetUserLevel(ByVal UserNo As String,
                                     Optional ByVal AdditionalXml As String = "") As Integer

        Dim UserLevel As Integer
        Dim DBConnection As IDbConnection = Nothing
        Dim tmpDataReader As DbDataReader
        UserLevel = -1
        Try
            DBConnection = CreateConnection(strConnectionString)

            strSQL = "Select * From tblUSRUserBasis Where UserNo = " & ParamMarker(0)
            If AdditionalXml <> "" Then
                strSQL &= SeparateAddXML_Condition(AdditionalXml)
            End If

            tmpDataReader = ExecuteParameterizedReader(strSQL, DBConnection, UserNo)

            If Not tmpDataReader.Read Then
                Throw New iMESException.MESException("0000-200003", "[%UserNo%]:" & UserNo)
            Else
                If tmpDataReader("IssueState") <> 2 Then
                    Throw New iMESException.MESException("0000-200021", "[%UserNo%](" & UserNo & ") is not active")
                Else
                    ' The column is converted to a string and then implicitly converted to Integer
                    ' by the assignment.
                    UserLevel = tmpDataReader("UserLevel").ToString
                End If
            End If
            Return UserLevel
        Catch ex As Exception
            UserLevel = -1
            Throw
        Finally
            CloseConnection(DBConnection)
        End Try

    End Function


    ''' <summary>
    ''' Sets IssueState for one user. Value 2 is the only state accepted by the login, level and
    ''' test checks in this class, while AddUserSecurity creates users with 0.
    ''' </summary>
    Public Function SetUserSecurityIssueState(ByVal UserNo As String,
                                      ByVal IssueState As Integer) As String

        Dim lstParameter As New List(Of clsDbParameter)
        Try
            strSQL = "Update tblUSRUserBasis Set IssueState = " & IssueState & " Where UserNo = " & AddParameter(lstParameter, UserNo)
            ExecuteSQLNoneQuery_Parameter(DataBaseType, strConnectionString, strSQL, lstParameter)

            Return "success"
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Verifies a password without the license, session and rule checks of funChkUserSecurity, and
    ''' returns XML fragments for username and userlevel. chkPassword consults the plug-in adapter
    ''' only when it is called from funChkUserSecurity, so this path always uses the
    ''' stored-password, LDAP or WinNT comparison.
    ''' </summary>
    Public Function ChkUserPassword(ByVal UserNo As String,
                                    ByVal Password As String,
                                    Optional ByVal AdditionalXml As String = "") As String

        Dim DBConnection As IDbConnection = Nothing
        Dim tmpDataReader As DbDataReader
        Dim er As String

        Try
            If UserNo = objDBCom.MESUserNo Then
                If Password <> objDBCom.MESPassword Then
                    Throw New iMESException.MESException("0000-202415", "[%INPUT%] [%IS WRONG%]")
                Else
                    er = CombineXMLReturnValue("chkuserpassword", "username", "string", "", objDBCom.MESUserNo, "")
                    Return er & CombineXMLReturnValue("chkuserpassword", "userlevel", "integer", "", "0", "")
                End If

            Else
                DBConnection = CreateConnection(strConnectionString)
                ' Only the four needed columns are selected, and the user number is matched in
                ' upper case.
                strSQL = "Select IssueState,Password,UserName,UserLevel From tblUSRUserBasis  Where Upper(UserNo)=" & ParamMarker(0)
                If AdditionalXml <> "" Then
                    strSQL &= SeparateAddXML_Condition(AdditionalXml)
                End If
                tmpDataReader = ExecuteParameterizedReader(strSQL, DBConnection, UserNo.ToUpper)

                If tmpDataReader.Read Then
                    ' An inactive user gets 0000-200021 here, while a missing user gets the
                    ' generic 0000-202415 further down.
                    If tmpDataReader("IssueState") <> 2 Then
                        Throw New iMESException.MESException("0000-200021", "[%UserNo%](" & UserNo & ") is not active!")
                    Else
                        chkPassword(UserNo, Password, tmpDataReader("Password"))
                        er = CombineXMLReturnValue("chkuserpassword", "username", "string", "", tmpDataReader("UserName"), "")
                        er &= CombineXMLReturnValue("chkuserpassword", "userlevel", "integer", "", tmpDataReader("UserLevel"), "")
                    End If
                Else
                    Throw New iMESException.MESException("0000-202415", "[%INPUT%] [%IS WRONG%]")
                End If
                tmpDataReader.Close()
                Return er
            End If
        Catch ex As iMESException.MESException
            Dim er1 As String = "fail"
            Throw
        Catch ex As Exception
            Dim er1 As String = "fail"
            Throw
        Finally
            CloseConnection(DBConnection)
        End Try

    End Function

#End Region

#Region "UserGroup"
    ''' <summary>
    ''' Adds a direct membership. GroupType 0 and AgentOf 'NA' set it apart from rows created for
    ''' agents, which carry the delegating user in AgentOf.
    ''' </summary>
    Public Function AddUserGroup(ByVal UserNo As String,
                                 ByVal GroupNo As String,
                                 Optional ByVal AdditionalXml As String = "") As String

        Dim lstParameter As New List(Of clsDbParameter)
        Try
            strSQLAddField = "Insert into tblUSRUserGroup (UserNo, GroupNo, GroupType, AgentOf"
            strSQLAddValue = " Values (" & AddParameter(lstParameter, UserNo) & "," & AddParameter(lstParameter, GroupNo) & ", 0, 'NA'"

            If AdditionalXml = "" Then
                strSQL = strSQLAddField & ")" & strSQLAddValue & ")"
            Else
                strSQL = SeparateAddXML_Add(strSQLAddField, strSQLAddValue, AdditionalXml)
            End If

            ExecuteSQLNoneQuery_Parameter(DataBaseType, strConnectionString, strSQL, lstParameter)

            Return "success"
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Deletes type-0 group rows that match the given filters. A user number matches rows where it
    ''' is either the member or the delegating user, so the user's own rows and the rows created for
    ''' its agents are removed together. With no filter at all nothing is deleted, but "success" is
    ''' still returned.
    ''' </summary>
    Public Function DelUserGroup(Optional ByVal UserNo As String = "Null",
                                 Optional ByVal GroupNo As String = "Null",
                                 Optional ByVal AdditionalXml As String = "") As String

        Dim wh As String = ""

        Dim lstParameter As New List(Of clsDbParameter)
        Try
            If UserNo <> "Null" Then
                ' The same value is added twice because each AddParameter call appends a new
                ' marker. Example on a non-Oracle database: UserNo alone gives ' And (UserNo = @p0
                ' Or AgentOf = @p1)', with p0 and p1 both holding the user number.
                wh &= " And (UserNo = " & AddParameter(lstParameter, UserNo) & " Or AgentOf = " & AddParameter(lstParameter, UserNo) & ")"
            End If

            If GroupNo <> "Null" Then
                wh &= " And GroupNo =" & AddParameter(lstParameter, GroupNo)
            End If

            If AdditionalXml <> "" Then
                wh &= SeparateAddXML_Condition(AdditionalXml)
            End If

            If wh <> "" Then
                strSQL = "Delete From tblUSRUserGroup Where GroupType = 0 " & wh
                ExecuteSQLNoneQuery_Parameter(DataBaseType, strConnectionString, strSQL, lstParameter)
            End If

            Return "success"
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns type-0 group rows joined with the member's tblUSRUserBasis columns, as XML. The left
    ''' join keeps membership rows whose user no longer exists, with null user columns. The filters
    ''' are qualified with A because both tables have a UserNo column.
    ''' </summary>
    Public Function LoadUserGroup(Optional ByVal UserNo As String = "Null",
                                  Optional ByVal GroupNo As String = "Null",
                                  Optional ByVal AgentOf As String = "Null",
                                  Optional ByVal AdditionalXml As String = "") As String

        Dim DS As New DataSet
        Dim DBConnection As IDbConnection = Nothing

        Dim lstParameter As New List(Of clsDbParameter)
        Try
            DBConnection = CreateConnection(strConnectionString)

            strSQL = "Select * From tblUSRUserGroup A Left Join tblUSRUserBasis B On A.UserNo = B.UserNo Where A.GroupType=0"
            If UserNo <> "Null" Then
                strSQL &= " And A.UserNo = " & AddParameter(lstParameter, UserNo)
            End If
            If GroupNo <> "Null" Then
                strSQL &= " And A.GroupNo = " & AddParameter(lstParameter, GroupNo)
            End If
            If AgentOf <> "Null" Then
                strSQL &= " And A.AgentOf = " & AddParameter(lstParameter, AgentOf)
            End If
            If AdditionalXml <> "" Then
                strSQL &= SeparateAddXML_Condition(AdditionalXml)
            End If
            ExecuteSQLQuery_Adapter(strSQL, DS, "USRUserGroup", lstParameter, DBConnection)

            Return CombineXMLReturnValue("loadusergroup", "USRUserGroup", "DataSet", FormatXMLSchema(DS.GetXmlSchema), DS.GetXml, "")
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        Finally
            CloseConnection(DBConnection)
            If DS IsNot Nothing Then
                DS.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Applies the same type-0 filters as LoadUserGroup, but on tblUSRUserGroup alone, and returns
    ''' the DataSet instead of XML.
    ''' </summary>
    Public Function ShowUserGroup(Optional ByVal UserNo As String = "Null",
                                  Optional ByVal GroupNo As String = "Null",
                                  Optional ByVal AgentOf As String = "Null",
                                  Optional ByVal AdditionalXml As String = "") As DataSet

        Dim DS As New DataSet
        Dim DBConnection As IDbConnection = Nothing

        Dim lstParameter As New List(Of clsDbParameter)
        Try
            DBConnection = CreateConnection(strConnectionString)

            strSQL = "Select * From tblUSRUserGroup Where GroupType=0 "
            If UserNo <> "Null" Then
                strSQL &= " And UserNo = " & AddParameter(lstParameter, UserNo)
            End If
            If GroupNo <> "Null" Then
                strSQL &= " And GroupNo = " & AddParameter(lstParameter, GroupNo)
            End If
            If AgentOf <> "Null" Then
                strSQL &= " And AgentOf = " & AddParameter(lstParameter, AgentOf)
            End If
            If AdditionalXml <> "" Then
                strSQL &= SeparateAddXML_Condition(AdditionalXml)
            End If
            ExecuteSQLQuery_Adapter(strSQL, DS, "USRUserGroup", lstParameter, DBConnection)

            Return DS
        Catch ex As Exception
            ShowUserGroup = Nothing
            Throw
        Finally
            CloseConnection(DBConnection)
            If DS IsNot Nothing Then
                DS.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Returns the first matching type-0 row, or a detached empty row from NewRow when nothing
    ''' matches, never Nothing.
    ''' </summary>
    Public Function GetUserGroup(Optional ByVal UserNo As String = "Null",
                                  Optional ByVal GroupNo As String = "Null",
                                  Optional ByVal AgentOf As String = "Null",
                                  Optional ByVal AdditionalXml As String = "") As DataRow

        Dim DS As New DataSet
        Dim DBConnection As IDbConnection = Nothing

        Dim lstParameter As New List(Of clsDbParameter)
        Try
            DBConnection = CreateConnection(strConnectionString)

            strSQL = "Select * From tblUSRUserGroup Where GroupType = 0"
            If UserNo <> "Null" Then
                strSQL &= " And UserNo = " & AddParameter(lstParameter, UserNo)
            End If
            If GroupNo <> "Null" Then
                strSQL &= " And GroupNo = " & AddParameter(lstParameter, GroupNo)
            End If
            If AgentOf <> "Null" Then
                strSQL &= " And AgentOf = " & AddParameter(lstParameter, AgentOf)
            End If
            If AdditionalXml <> "" Then
                strSQL &= SeparateAddXML_Condition(AdditionalXml)
            End If
            ExecuteSQLQuery_Adapter(strSQL, DS, "USRUserGroup", lstParameter, DBConnection)

            If DS.Tables(0).Rows.Count > 0 Then
                Return DS.Tables(0).Rows(0)
            Else
                Return DS.Tables(0).NewRow
            End If

        Catch ex As Exception
            GetUserGroup = Nothing
            Throw
        Finally
            CloseConnection(DBConnection)
            If DS IsNot Nothing Then
                DS.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' True when the exact combination of group, user and group type exists. Unlike the listing
    ''' methods, the caller chooses GroupType, and the user number is compared as given, not
    ''' upper-cased.
    ''' </summary>
    Public Function ChkGroupUser(ByVal GroupNo As String, ByVal UserNo As String, ByVal GroupType As Integer) As Boolean

        Dim DBConnection As IDbConnection = Nothing

        Dim lstParameter As New List(Of clsDbParameter)
        Try
            DBConnection = CreateConnection(strConnectionString)

            strSQL = "Select * From tblUSRUserGroup Where GroupNo = " & AddParameter(lstParameter, GroupNo) & " And UserNo = " & AddParameter(lstParameter, UserNo) & " And GroupType = " & GroupType
            Dim tmpDataReader As DbDataReader
            tmpDataReader = ExecuteSQLQuery_Reader(strSQL, lstParameter, DBConnection)

            If tmpDataReader.Read Then
                ChkGroupUser = True
            Else
                ChkGroupUser = False
            End If
            tmpDataReader.Close()
        Catch ex As Exception
            ChkGroupUser = False
            Throw
        Finally
            CloseConnection(DBConnection)
        End Try

    End Function
    ''' <summary>
    ''' Lists the group rows of AgentOf whose group-and-type pair UserNo does not hold yet;
    ''' SetUserAgent uses it to find the groups still to be copied to an agent. All group types are
    ''' considered, not only type 0. AgentOf becomes p0 and UserNo becomes p1.
    ''' </summary>
    Public Function ShowAgentUserGroup(ByVal AgentOf As String, _
                                       ByVal UserNo As String, _
                                       Optional ByVal AdditionalXml As String = "") As DataSet

        Dim DS As New DataSet
        Dim DBConnection As IDbConnection = Nothing

        Dim lstParameter As New List(Of clsDbParameter)
        Try
            DBConnection = CreateConnection(strConnectionString)

            ' For non-Oracle types the pair is compared as one concatenated key. In SQL Server,
            ' str pads to ten characters, so group 'G1' of type 0 becomes 'G1' followed by nine
            ' spaces and '0'. The comparison with "oracle" here is case-sensitive.
            If strDataBaseType <> "oracle" Then
                strSQL = "Select * From tblUSRUserGroup Where UserNo = " & AddParameter(lstParameter, AgentOf) & " And " & _
                    " GroupNo +str(GroupType) Not In ( Select  GroupNo +str(GroupType)  From tblUSRUserGroup Where UserNo = " & AddParameter(lstParameter, UserNo) & ")"
            Else
                strSQL = "Select * From tblUSRUserGroup Where UserNo = " & AddParameter(lstParameter, AgentOf) & " And " & _
                    "(GroupNo, GroupType) Not In ( Select GroupNo, GroupType From tblUSRUserGroup Where UserNo = " & AddParameter(lstParameter, UserNo) & ")"
            End If
            If AdditionalXml <> "" Then
                strSQL &= SeparateAddXML_Condition(AdditionalXml)
            End If
            ExecuteSQLQuery_Adapter(strSQL, DS, "USRUserGroup", lstParameter, DBConnection)

            Return DS
        Catch ex As Exception
            ShowAgentUserGroup = Nothing
            Throw
        Finally
            CloseConnection(DBConnection)
            If DS IsNot Nothing Then
                DS.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' For each agent registered for UserNo in tblUSRUserAgent that is not yet in the given group
    ''' as UserNo's agent, builds an INSERT that gives the agent that group with AgentOf = UserNo.
    ''' AgentDate and AgentCreateDate are copied when they are not null. When colSQL is supplied,
    ''' the statements are appended to it for the caller to run later with its own; otherwise they
    ''' run here. The values are written into the text as quoted literals, not as parameters.
    ''' </summary>
    Public Function AddUserAgentToGroup(ByVal UserNo As String, ByVal GroupNo As String, ByVal GroupType As Integer, _
                        Optional ByVal AdditionalXml As String = "", _
                        Optional ByRef colSQL As Collection = Nothing) As String
        Dim DBConnection As IDbConnection = Nothing
        Dim tmpDataReader As DbDataReader
        Dim colSql1 As New Collection
        Try
            DBConnection = CreateConnection(strConnectionString)
            strSQL = "Select Agent, AgentDate, AgentCreateDate From tblUSRUserAgent " & _
                " Where UserNo = " & ParamMarker(0) & " And Agent Not In " & _
                "(Select UserNo From tblUSRUserGroup " & _
                " Where AgentOf = " & ParamMarker(1) & " And GroupNo =" & ParamMarker(2) & " And GroupType = " & GroupType & " )"
            ' Parameters are positional: UserNo fills both p0 and p1, and GroupNo fills p2,
            ' matching the markers placed in the text.
            tmpDataReader = ExecuteParameterizedReader(strSQL, DBConnection, UserNo, UserNo, GroupNo)
            Do While tmpDataReader.Read
                strSQLAddField = "Insert into tblUSRUserGroup (UserNo, GroupNo, GroupType, AgentOf "
                strSQLAddValue = " Values ('" & tmpDataReader("Agent") & "','" & GroupNo & "'," & GroupType & ",'" & UserNo & "'"
                If Not IsDBNull(tmpDataReader("AgentDate")) Then
                    strSQLAddField &= ",AgentDate"
                    strSQLAddValue &= ", To_Date('" & Format(tmpDataReader("AgentDate"), "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')"
                End If

                If Not IsDBNull(tmpDataReader("AgentCreateDate")) Then
                    strSQLAddField &= ",AgentCreateDate"
                    strSQLAddValue &= ", To_Date('" & Format(tmpDataReader("AgentCreateDate"), "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')"
                End If
                colSql1.Add(strSQLAddField & ")" & strSQLAddValue & ")")
            Loop
            tmpDataReader.Close()

            If colSQL Is Nothing Then
                ExecuteSQLNoneQuery_UPD(DataBaseType, strConnectionString, colSql1)
            Else
                ' Collection indexes start at 1, so the loop runs from 1 to Count while copying
                ' into the caller's collection.
                For i As Integer = 1 To colSql1.Count
                    colSQL.Add(colSql1(i).ToString)
                Next
            End If

            Return "success"
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        Finally
            CloseConnection(DBConnection)
        End Try
    End Function

#End Region

#Region "UserAgent"
    ''' <summary>
    ''' Lists agent records as XML. AgentCreateDate must lie between StartDate and EndDate.
    ''' AgentDate, when given, acts as an upper bound: only records whose AgentDate lies between the
    ''' local defDateTime and that bound are returned.
    ''' </summary>
    Public Function LoadUserAgent(Optional ByVal UserNo As String = "Null", _
                                  Optional ByVal Agent As String = "Null", _
                                  Optional ByVal AgentDate As Date = #12:00:00 AM#, _
                                  Optional ByVal StartDate As Date = #12:00:00 AM#, _
                                  Optional ByVal EndDate As Date = #12:00:00 AM#, _
                                  Optional ByVal AdditionalXml As String = "") As String
        Dim DS As New DataSet
        Dim DBConnection As IDbConnection = Nothing
        ' Lower bound of the AgentDate window; it shadows the class constant of the same name.
        Dim defDateTime As DateTime = CType("1900/01/01 00:00:00", DateTime)

        ' Missing bounds are replaced by a very early and a very late date. The AgentCreateDate
        ' filter, which is always part of the query, then lets every record through.
        If StartDate = #12:00:00 AM# Then StartDate = CType("1900/01/01 00:00:00", DateTime)
        If EndDate = #12:00:00 AM# Then EndDate = CType("2900/01/01 00:00:00", DateTime)
        If AgentDate <> #12:00:00 AM# Then
            ' Comparing the Date with its own date-only text is true only when the time is
            ' midnight. Such a value is widened to 23:59:59 of the same day so the whole day is
            ' included, while a value that has a time keeps it.
            If AgentDate = Format(AgentDate, "yyyy/MM/dd") Then
                AgentDate = CType(Format(AgentDate, "yyyy/MM/dd") & " 23:59:59", DateTime)
            End If
        End If
        Dim lstParameter As New List(Of clsDbParameter)
        Try
            DBConnection = CreateConnection(strConnectionString)
            strSQL = "Select * From tblUSRUserAgent Where Agent is not null And " & _
                "AgentCreateDate Between To_Date('" & Format(StartDate, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')" & _
                " And To_Date('" & Format(EndDate, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')"
            If UserNo <> "Null" Then
                strSQL &= " And UserNo = " & AddParameter(lstParameter, UserNo)
            End If
            If Agent <> "Null" Then
                strSQL &= " And Agent = " & AddParameter(lstParameter, Agent)
            End If
            If AgentDate <> #12:00:00 AM# Then
                strSQL &= " And AgentDate Between To_Date('" & Format(defDateTime, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')" & _
                        " And To_Date('" & Format(AgentDate, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')"
            End If
            If AdditionalXml <> "" Then
                strSQL &= SeparateAddXML_Condition(AdditionalXml)
            End If
            ' SQLCommandTuning receives the database type and the finished text, including its
            ' To_Date calls, before execution.
            strSQL = SQLCommandTuning(strDataBaseType, strSQL)
            ExecuteSQLQuery_Adapter(strSQL, DS, "USRUserAgent", lstParameter, DBConnection)

            Return CombineXMLReturnValue("loaduseragent", "USRUserAgent", "DataSet", FormatXMLSchema(DS.GetXmlSchema), DS.GetXml, "")
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        Finally
            CloseConnection(DBConnection)
            If DS IsNot Nothing Then
                DS.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns all agent records of one user as a DataSet, narrowed only by the optional XML
    ''' condition.
    ''' </summary>
    Public Function ShowUserAgent(ByVal UserNo As String, _
                                 Optional ByVal AdditionalXml As String = "") As DataSet

        Dim DS As New DataSet
        Dim DBConnection As IDbConnection = Nothing

        Dim lstParameter As New List(Of clsDbParameter)
        Try
            DBConnection = CreateConnection(strConnectionString)
            strSQL = "Select * From tblUSRUserAgent Where UserNo = " & AddParameter(lstParameter, UserNo)
            If AdditionalXml <> "" Then
                strSQL &= SeparateAddXML_Condition(AdditionalXml)
            End If
            ExecuteSQLQuery_Adapter(strSQL, DS, "USRUserAgent", lstParameter, DBConnection)

            Return DS
        Catch ex As Exception
            ShowUserAgent = Nothing
            Throw
        Finally
            CloseConnection(DBConnection)
            If DS IsNot Nothing Then
                DS.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Registers Agent as the agent of UserNo and copies every group of UserNo that Agent does not
    ''' hold yet, with AgentOf = UserNo and the same AgentDate. All statements go to
    ''' ExecuteSQLNoneQuery_UPD_Parameter in one call, with one parameter list per statement.
    ''' </summary>
    Public Function SetUserAgent(ByVal UserNo As String, _
                                 ByVal Agent As String, _
                                 ByVal AgentDate As DateTime) As String

        Dim j As Integer
        Dim colsql As New Collection
        ' lstParameters(0) belongs to the agent INSERT, and group row j gets list j + 1, so the
        ' lists stay paired with the statements in colsql. Each list starts its numbering at p0.
        Dim lstParameters As New List(Of List(Of clsDbParameter)) From {New List(Of clsDbParameter)}
        Try
            strSQLAddField = "Insert into tblUSRUserAgent (UserNo,  Agent, AgentDate, AgentCreateDate "
            strSQLAddValue = " Values (" & AddParameter(lstParameters(0), UserNo) & "," & AddParameter(lstParameters(0), Agent) & "," & _
                " To_Date('" & Format(AgentDate, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS'), " & _
                " To_Date('" & Format(Now, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')"

            strSQL = strSQLAddField & ")" & strSQLAddValue & ")"
            ' The agent INSERT is stored before ShowAgentUserGroup is called, because that call
            ' overwrites the shared strSQL.
            colsql.Add(strSQL)
            Dim ds As DataSet = ShowAgentUserGroup(UserNo, Agent, "")
            For j = 0 To ds.Tables(0).Rows.Count - 1

                lstParameters.Add(New List(Of clsDbParameter))
                strSQLAddField = "Insert into tblUSRUserGroup (UserNo, GroupNo, GroupType, AgentOf, AgentDate, AgentCreateDate "
                ' GroupType is concatenated as a number, while the agent, the group number and the
                ' delegating user go through parameters.
                strSQLAddValue = " Values (" & AddParameter(lstParameters(j + 1), Agent) & "," & AddParameter(lstParameters(j + 1), ds.Tables(0).Rows(j).Item("GroupNo")) & "," & _
                    ds.Tables(0).Rows(j).Item("GroupType") & "," & AddParameter(lstParameters(j + 1), UserNo) & "," & _
                    " To_Date('" & Format(AgentDate, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS'), " & _
                    " To_Date('" & Format(Now, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')"
                strSQL = strSQLAddField & ")" & strSQLAddValue & ")"
                colsql.Add(strSQL)
            Next
            ExecuteSQLNoneQuery_UPD_Parameter(DataBaseType, strConnectionString, colsql, lstParameters)
            Return "success"
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Removes agent records and the group rows they produced, as two separate calls. The first
    ''' deletes from tblUSRUserAgent by UserNo, Agent and AgentDate. The second deletes from
    ''' tblUSRUserGroup the rows with AgentOf = UserNo and UserNo = Agent in the same AgentDate
    ''' window. Passing "Null" for UserNo removes that filter from both statements.
    ''' </summary>
    Public Function DelUserAgent(ByVal UserNo As String, _
                                 Optional ByVal Agent As String = "Null", _
                                 Optional ByVal AgentDate As Date = #12:00:00 AM#) As String
        Dim defDateTime As DateTime = CType("1900/01/01 00:00:00", DateTime)

        If AgentDate <> #12:00:00 AM# Then
            ' A date without a time is widened to 23:59:59, so records dated at any time that day
            ' are included. The lower bound of the window is the local defDateTime.
            If AgentDate = Format(AgentDate, "yyyy/MM/dd") Then
                AgentDate = CType(Format(AgentDate, "yyyy/MM/dd") & " 23:59:59", DateTime)
            End If
        End If
        Dim lstParameter As New List(Of clsDbParameter)
        Try
            strSQL = "Delete From tblUSRUserAgent Where UserNo is Not Null"
            If UserNo <> "Null" Then
                strSQL &= " And UserNo=" & AddParameter(lstParameter, UserNo)
            End If
            If Agent <> "Null" Then
                strSQL &= " And Agent=" & AddParameter(lstParameter, Agent)
            End If
            If AgentDate <> #12:00:00 AM# Then
                strSQL &= " And AgentDate Between " & _
                     "To_Date('" & Format(defDateTime, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS') And " & _
                     "To_Date('" & Format(AgentDate, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')"
            End If

            ExecuteSQLNoneQuery_Parameter(DataBaseType, strConnectionString, strSQL, lstParameter)

            ' A fresh list restarts marker numbering at p0 for the second statement.
            lstParameter = New List(Of clsDbParameter)
            strSQL = "Delete From tblUSRUserGroup  Where UserNo is Not Null"
            If UserNo <> "Null" Then
                strSQL &= " And AgentOf=" & AddParameter(lstParameter, UserNo)
            End If
            If Agent <> "Null" Then
                strSQL &= " And UserNo=" & AddParameter(lstParameter, Agent)
            End If
            If AgentDate <> #12:00:00 AM# Then
                strSQL &= " And AgentDate Between " & _
                        "To_Date('" & Format(defDateTime, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS') And " & _
                        "To_Date('" & Format(AgentDate, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')"
            End If
            ExecuteSQLNoneQuery_Parameter(DataBaseType, strConnectionString, strSQL, lstParameter)

            Return "success"
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Applies the same filters as LoadUserAgent and adds the agent's UserName as UserAgentName
    ''' through a left join on the agent's user number. Agents missing from tblUSRUserBasis appear
    ''' with a null name. UserNo is qualified because both tables have that column.
    ''' </summary>
    Public Function LoadUserAgentJoinUserSecurity(Optional ByVal UserNo As String = "Null", _
                                  Optional ByVal Agent As String = "Null", _
                                  Optional ByVal AgentDate As Date = #12:00:00 AM#, _
                                  Optional ByVal StartDate As Date = #12:00:00 AM#, _
                                  Optional ByVal EndDate As Date = #12:00:00 AM#, _
                                  Optional ByVal AdditionalXml As String = "") As String
        Dim DS As New DataSet
        Dim DBConnection As IDbConnection = Nothing
        Dim defDateTime As DateTime = CType("1900/01/01 00:00:00", DateTime)

        If StartDate = #12:00:00 AM# Then StartDate = CType("1900/01/01 00:00:00", DateTime)
        If EndDate = #12:00:00 AM# Then EndDate = CType("2900/01/01 00:00:00", DateTime)
        If AgentDate <> #12:00:00 AM# Then
            If AgentDate = Format(AgentDate, "yyyy/MM/dd") Then
                AgentDate = CType(Format(AgentDate, "yyyy/MM/dd") & " 23:59:59", DateTime)
            End If
        End If
        Dim lstParameter As New List(Of clsDbParameter)
        Try
            DBConnection = CreateConnection(strConnectionString)
            strSQL = "Select UserAgent.*,UserSecurity.UserName as UserAgentName From tblUSRUserAgent UserAgent Left join tblUSRUserBasis UserSecurity on UserAgent.Agent = UserSecurity.UserNo " & _
                "Where Agent is not null And AgentCreateDate Between To_Date('" & Format(StartDate, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')" & _
                " And To_Date('" & Format(EndDate, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')"
            If UserNo <> "Null" Then
                strSQL &= " And UserAgent.UserNo = " & AddParameter(lstParameter, UserNo)
            End If
            If Agent <> "Null" Then
                strSQL &= " And Agent = " & AddParameter(lstParameter, Agent)
            End If
            If AgentDate <> #12:00:00 AM# Then
                strSQL &= " And AgentDate Between To_Date('" & Format(defDateTime, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')" & _
                        " And To_Date('" & Format(AgentDate, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')"
            End If
            If AdditionalXml <> "" Then
                strSQL &= SeparateAddXML_Condition(AdditionalXml)
            End If
            strSQL = SQLCommandTuning(strDataBaseType, strSQL)
            ExecuteSQLQuery_Adapter(strSQL, DS, "USRUserAgentJoinUserSecurity", lstParameter, DBConnection)

            Return CombineXMLReturnValue("loaduseragentjoinusersecurity", "USRUserAgentJoinUserSecurity", "DataSet", FormatXMLSchema(DS.GetXmlSchema), DS.GetXml, "")
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        Finally
            CloseConnection(DBConnection)
            If DS IsNot Nothing Then
                DS.Dispose()
            End If
        End Try
    End Function

#End Region

#Region "UserPriv"

    ''' <summary>
    ''' Returns, as XML, the tblSYSFunction rows the user may open. If no tblSYSParameter row has
    ''' PRIVTYPE/SYSPRIV with value '1', control is off and every function is returned. With control
    ''' on, level 0 and the built-in account get every function, and level 3 gets only functions
    ''' whose PrivOption is not 1. Other levels get the functions granted with PrivType 0 to their
    ''' type-0 groups, plus every function whose PrivOption is not 1.
    ''' </summary>
    Public Function LoadUserPriv(ByVal UserNo As String,
                                 Optional ByVal GroupNo As String = "Null",
                                 Optional ByVal ModuleNo As String = "Null",
                                 Optional ByVal AdditionalXml As String = "",
                                 Optional ByVal FunctionNo As String = "Null") As String

        Dim DS As New DataSet
        Dim DBConnection As IDbConnection = Nothing
        Dim TmpDataReader As DbDataReader
        Dim FuncSQL As String
        Dim lstParameter As New List(Of clsDbParameter)
        Dim NoControl As Boolean = False

        Try
            DBConnection = CreateConnection(strConnectionString)

            '---------------檢察不控制模式啟用!!---------------
            FuncSQL = "Select ParameterValue From tblSYSParameter  " & _
                      "Where Upper(ParameterType)='PRIVTYPE' " & _
                      "And Upper(ParameterNo)='SYSPRIV' " & _
                      "And ParameterValue='1'"
            ' Control counts as switched on only when that row exists with value '1'. A missing
            ' row, or any other value, disables privilege control.
            TmpDataReader = ExecuteSQLQuery_Reader(FuncSQL, DBConnection)
            If TmpDataReader.Read Then
                NoControl = False
            Else
                NoControl = True
            End If
            TmpDataReader.Close()

            '-------------不控制模式----------------
            If NoControl Then
                FuncSQL = "Select * From tblSYSFunction Where FunctionNo is not Null"
            Else
                Dim UserLevel As Integer

                If UserNo = objDBCom.MESUserNo Then
                    UserLevel = 0
                Else
                    ' Here the user number is matched exactly, whereas the Chk*Priv methods below
                    ' compare it in upper case.
                    FuncSQL = "Select UserLevel From tblUSRUserBasis Where UserNo =" & ParamMarker(0)
                    TmpDataReader = ExecuteParameterizedReader(FuncSQL, DBConnection, UserNo)
                    If TmpDataReader.Read Then
                        UserLevel = TmpDataReader.Item("UserLevel")
                    Else
                        Throw New iMESException.MESException("0000-200002", "「User Level of User(" & UserNo & ") not found.」")
                    End If
                    TmpDataReader.Close()
                End If

                Select Case UserLevel
                    Case 0
                        FuncSQL = "Select * From tblSYSFunction Where FunctionNo is not Null"
                    Case 3
                        FuncSQL = "Select * From tblSYSFunction Where PrivOption <> 1"
                    Case Else
                        ' A GroupNo restricts the grants to that one group of the user; functions
                        ' whose PrivOption is not 1 stay visible either way. The outer parentheses
                        ' keep the OR inside, so later ' And' filters apply to the whole
                        ' condition.
                        If GroupNo <> "Null" Then
                            FuncSQL = "Select * From tblSYSFunction  " & _
                               "Where (FunctionNo In " & _
                               "(Select PrivNo From tblUSRGroupPriv  " & _
                               "Where GroupNo In (Select GroupNo From tblUSRUserGroup Where GroupType = 0 " & _
                               "And UserNo = " & AddParameter(lstParameter, UserNo) & " " & _
                               "And GroupNo = " & AddParameter(lstParameter, GroupNo) & ") And PrivType = 0 )  " & _
                               "OR PrivOption <>1 )"
                        Else
                            FuncSQL = "Select * From tblSYSFunction  " & _
                               "Where (FunctionNo In " & _
                               "(Select PrivNo From tblUSRGroupPriv  " & _
                               "Where GroupNo In (Select GroupNo From tblUSRUserGroup Where GroupType = 0 " & _
                               "And UserNo = " & AddParameter(lstParameter, UserNo) & ") And PrivType = 0 )  " & _
                               "OR PrivOption <>1 )"
                        End If
                End Select
            End If

            '-----------失能管控-----------

            If ModuleNo <> "Null" Then
                FuncSQL = FuncSQL & " And ModuleNo =" & AddParameter(lstParameter, ModuleNo)
            End If
            ' FunctionNo may list several numbers separated by '|'. Example on a non-Oracle
            ' database, in the grouped branch without GroupNo or ModuleNo: UserNo is p0, so
            ' 'F1|F2' adds ' And FunctionNo In(@p1,@p2)'.
            If FunctionNo <> "Null" Then
                Dim FunctionNoWhere As String = ""
                Dim i As Integer
                Dim iArray As Array
                iArray = Split(FunctionNo, "|")
                FunctionNoWhere = " And FunctionNo In(" & AddParameter(lstParameter, iArray(0))
                For i = 1 To UBound(iArray)
                    FunctionNoWhere += "," & AddParameter(lstParameter, iArray(i))
                Next
                FunctionNoWhere += ")"
                FuncSQL = FuncSQL & FunctionNoWhere
            End If
            If AdditionalXml <> "" Then
                FuncSQL &= SeparateAddXML_Condition(AdditionalXml)
            End If

            ExecuteSQLQuery_Adapter(FuncSQL, DS, "USRUserPriv", lstParameter, DBConnection)

            Return CombineXMLReturnValue("loaduserpriv", "USRUserPriv", "DataSet", FormatXMLSchema(DS.GetXmlSchema), DS.GetXml, "")
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        Finally
            CloseConnection(DBConnection)
            If DS IsNot Nothing Then
                DS.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Applies the same privilege rules as LoadUserPriv and returns the DataSet. Here FunctionNo is
    ''' a single exact value rather than a '|' list, and the ModuleNo and FunctionNo filters are
    ''' added inside each branch.
    ''' </summary>
    Public Function ShowUserPriv(ByVal UserNo As String,
                                 Optional ByVal GroupNo As String = "Null",
                                 Optional ByVal ModuleNo As String = "Null",
                                 Optional ByVal AdditionalXml As String = "",
                                 Optional ByVal FunctionNo As String = "Null") As DataSet

        Dim DS As New DataSet
        Dim DBConnection As IDbConnection = Nothing
        Dim TmpDataReader As DbDataReader
        Dim FuncSQL As String
        Dim lstParameter As New List(Of clsDbParameter)
        Dim NoControl As Boolean = False

        Try
            DBConnection = CreateConnection(strConnectionString)

            '---------------檢察不控制模式啟用!!---------------
            FuncSQL = "Select ParameterValue From tblSYSParameter  " & _
                      "Where Upper(ParameterType)='PRIVTYPE' " & _
                      "And Upper(ParameterNo)='SYSPRIV' " & _
                      "And ParameterValue='1'"
            TmpDataReader = ExecuteSQLQuery_Reader(FuncSQL, DBConnection)
            If TmpDataReader.Read Then
                NoControl = False
            Else
                NoControl = True
            End If
            TmpDataReader.Close()

            '-------------不控制模式----------------
            If NoControl Then
                FuncSQL = "Select * From tblSYSFunction Where FunctionNo is not Null"
                If ModuleNo <> "Null" Then
                    FuncSQL = FuncSQL & " And ModuleNo =" & AddParameter(lstParameter, ModuleNo)
                End If
                If FunctionNo <> "Null" Then
                    FuncSQL = FuncSQL & " And FunctionNo =" & AddParameter(lstParameter, FunctionNo)
                End If
            Else
                Dim UserLevel As Integer

                If UserNo = objDBCom.MESUserNo Then
                    UserLevel = 0
                Else
                    FuncSQL = "Select UserLevel From tblUSRUserBasis Where UserNo =" & ParamMarker(0)
                    TmpDataReader = ExecuteParameterizedReader(FuncSQL, DBConnection, UserNo)
                    If TmpDataReader.Read Then
                        UserLevel = TmpDataReader.Item("UserLevel")
                    Else
                        Throw New iMESException.MESException("0000-200002", "User Level of User(" & UserNo & ") not found.")
                    End If
                    TmpDataReader.Close()
                End If

                Select Case UserLevel
                    Case 0
                        FuncSQL = "Select * From tblSYSFunction Where FunctionNo is not Null"
                        If ModuleNo <> "Null" Then
                            FuncSQL = FuncSQL & " And ModuleNo =" & AddParameter(lstParameter, ModuleNo)
                        End If
                        If FunctionNo <> "Null" Then
                            FuncSQL = FuncSQL & " And FunctionNo =" & AddParameter(lstParameter, FunctionNo)
                        End If
                    Case 3
                        FuncSQL = "Select * From tblSYSFunction Where PrivOption<>1"
                        If ModuleNo <> "Null" Then
                            FuncSQL = FuncSQL & " And ModuleNo =" & AddParameter(lstParameter, ModuleNo)
                        End If
                        If FunctionNo <> "Null" Then
                            FuncSQL = FuncSQL & " And FunctionNo =" & AddParameter(lstParameter, FunctionNo)
                        End If
                    Case Else
                        If GroupNo <> "Null" Then
                            FuncSQL = "Select * From tblSYSFunction  " & _
                               "Where (FunctionNo In " & _
                               "(Select PrivNo From tblUSRGroupPriv  " & _
                               "Where GroupNo In (Select GroupNo From tblUSRUserGroup Where GroupType = 0 " & _
                               "And UserNo = " & AddParameter(lstParameter, UserNo) & " " & _
                               "And GroupNo = " & AddParameter(lstParameter, GroupNo) & ") And PrivType = 0 )  " & _
                               "OR PrivOption <>1 )"
                        Else
                            FuncSQL = "Select * From tblSYSFunction  " & _
                               "Where (FunctionNo In " & _
                               "(Select PrivNo From tblUSRGroupPriv  " & _
                               "Where GroupNo In (Select GroupNo From tblUSRUserGroup Where GroupType = 0 " & _
                               "And UserNo = " & AddParameter(lstParameter, UserNo) & ") And PrivType = 0 )  " & _
                               "OR PrivOption <>1 )"
                        End If
                        If ModuleNo <> "Null" Then
                            FuncSQL = FuncSQL & " And ModuleNo =" & AddParameter(lstParameter, ModuleNo)
                        End If
                        If FunctionNo <> "Null" Then
                            FuncSQL = FuncSQL & " And FunctionNo =" & AddParameter(lstParameter, FunctionNo)
                        End If
                End Select
            End If

            '-----------失能管控-----------


            If AdditionalXml <> "" Then
                FuncSQL &= SeparateAddXML_Condition(AdditionalXml)
            End If

            ExecuteSQLQuery_Adapter(FuncSQL, DS, "USRUserPriv", lstParameter, DBConnection)

            Return DS
        Catch ex As Exception
            ShowUserPriv = Nothing
            Throw
        Finally
            CloseConnection(DBConnection)
            If DS IsNot Nothing Then
                DS.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Applies the same privilege rules as ShowUserPriv, without the FunctionNo filter. Returns the
    ''' first permitted function row, or a detached empty row when none is permitted.
    ''' </summary>
    Public Function GetUserPriv(ByVal UserNo As String,
                                Optional ByVal GroupNo As String = "Null",
                                Optional ByVal ModuleNo As String = "Null",
                                Optional ByVal AdditionalXml As String = "") As DataRow

        Dim DS As New DataSet
        Dim DBConnection As IDbConnection = Nothing
        Dim TmpDataReader As DbDataReader
        Dim FuncSQL As String
        Dim lstParameter As New List(Of clsDbParameter)
        Dim NoControl As Boolean = False

        Try
            DBConnection = CreateConnection(strConnectionString)

            '---------------檢察不控制模式啟用!!---------------
            FuncSQL = "Select ParameterValue From tblSYSParameter  " & _
                      "Where Upper(ParameterType)='PRIVTYPE' " & _
                      "And Upper(ParameterNo)='SYSPRIV' " & _
                      "And ParameterValue='1'"
            TmpDataReader = ExecuteSQLQuery_Reader(FuncSQL, DBConnection)
            If TmpDataReader.Read Then
                NoControl = False
            Else
                NoControl = True
            End If
            TmpDataReader.Close()

            '-------------不控制模式----------------
            If NoControl Then
                FuncSQL = "Select * From tblSYSFunction Where FunctionNo is not Null"
                If ModuleNo <> "Null" Then
                    FuncSQL = FuncSQL & " And ModuleNo =" & AddParameter(lstParameter, ModuleNo)
                End If
            Else
                Dim UserLevel As Integer

                If UserNo = objDBCom.MESUserNo Then
                    UserLevel = 0
                Else
                    FuncSQL = "Select UserLevel From tblUSRUserBasis Where UserNo =" & ParamMarker(0)
                    TmpDataReader = ExecuteParameterizedReader(FuncSQL, DBConnection, UserNo)
                    If TmpDataReader.Read Then
                        UserLevel = TmpDataReader.Item("UserLevel")
                    Else
                        Throw New iMESException.MESException("0000-200002", "User Level of User(" & UserNo & ") not found.")
                    End If
                    TmpDataReader.Close()
                End If

                Select Case UserLevel
                    Case 0
                        FuncSQL = "Select * From tblSYSFunction Where FunctionNo is not Null"
                        If ModuleNo <> "Null" Then
                            FuncSQL = FuncSQL & " And ModuleNo =" & AddParameter(lstParameter, ModuleNo)
                        End If
                    Case 3
                        FuncSQL = "Select * From tblSYSFunction Where PrivOption<>1"
                        If ModuleNo <> "Null" Then
                            FuncSQL = FuncSQL & " And ModuleNo =" & AddParameter(lstParameter, ModuleNo)
                        End If
                    Case Else
                        If GroupNo <> "Null" Then
                            FuncSQL = "Select * From tblSYSFunction  " & _
                               "Where (FunctionNo In " & _
                               "(Select PrivNo From tblUSRGroupPriv  " & _
                               "Where GroupNo In (Select GroupNo From tblUSRUserGroup Where GroupType = 0 " & _
                               "And UserNo = " & AddParameter(lstParameter, UserNo) & " " & _
                               "And GroupNo = " & AddParameter(lstParameter, GroupNo) & ") And PrivType = 0 )  " & _
                               "OR PrivOption <>1 )"
                        Else
                            FuncSQL = "Select * From tblSYSFunction  " & _
                               "Where (FunctionNo In " & _
                               "(Select PrivNo From tblUSRGroupPriv  " & _
                               "Where GroupNo In (Select GroupNo From tblUSRUserGroup Where GroupType = 0 " & _
                               "And UserNo = " & AddParameter(lstParameter, UserNo) & ") And PrivType = 0 )  " & _
                               "OR PrivOption <>1 )"
                        End If
                        If ModuleNo <> "Null" Then
                            FuncSQL = FuncSQL & " And ModuleNo =" & AddParameter(lstParameter, ModuleNo)
                        End If
                End Select
            End If

            '-----------失能管控-----------


            If AdditionalXml <> "" Then
                FuncSQL &= SeparateAddXML_Condition(AdditionalXml)
            End If

            ExecuteSQLQuery_Adapter(FuncSQL, DS, "USRUserPriv", lstParameter, DBConnection)

            If DS.Tables(0).Rows.Count > 0 Then
                Return DS.Tables(0).Rows(0)
            Else
                Return DS.Tables(0).NewRow
            End If

        Catch ex As Exception
            GetUserPriv = Nothing
            Throw
        Finally
            CloseConnection(DBConnection)
            If DS IsNot Nothing Then
                DS.Dispose()
            End If
        End Try

    End Function


    ''' <summary>
    ''' Answers whether the user may use operation OPNo. If PRIVTYPE/OPPRIV is not set to '1', every
    ''' user is allowed. Otherwise level 0 and the built-in account always pass, level 3 never
    ''' passes, and other levels pass only when one of their type-0 groups holds a PrivType 1 grant
    ''' for OPNo. AdditionalXml is not used, and a user missing from tblUSRUserBasis throws
    ''' 0000-200002.
    ''' </summary>
    Public Function ChkUserOPPriv(ByVal UserNo As String,
                                  ByVal OPNo As String,
                                  Optional ByVal AdditionalXml As String = "") As Boolean

        Dim DBConnection As IDbConnection = Nothing
        Dim tmpDataReader As DbDataReader
        Dim strsql As String
        Dim NoControl As Boolean = False

        Try
            DBConnection = CreateConnection(strConnectionString)

            '-----------檢查是不是不控制模式
            strsql = "Select ParameterValue From tblSYSParameter  Where Upper(ParameterType)='PRIVTYPE' And Upper(ParameterNo)='OPPRIV' And ParameterValue='1'"
            tmpDataReader = ExecuteSQLQuery_Reader(strsql, DBConnection)
            If tmpDataReader.Read Then
                NoControl = False
            Else
                NoControl = True
            End If
            tmpDataReader.Close()
            If NoControl Then Return True

            Dim UserLevel As Integer

            If UserNo = objDBCom.MESUserNo Then
                UserLevel = 0
            Else
                strsql = "Select UserLevel From tblUSRUserBasis Where Upper(UserNo) =" & ParamMarker(0)
                tmpDataReader = ExecuteParameterizedReader(strsql, DBConnection, UserNo.ToUpper)
                If tmpDataReader.Read Then
                    UserLevel = tmpDataReader.Item("UserLevel")
                Else
                    Throw New iMESException.MESException("0000-200002", "User Level of User(" & UserNo & ") not found.")
                End If
                tmpDataReader.Close()
            End If

            Select Case UserLevel
                Case 0
                    Return True
                Case 3
                    Return False
                Case Else
                    ' NoControl is reused as the result here: it ends True when a grant row is
                    ' found.
                    strsql = "Select PrivNo From tblUSRGroupPriv  Where GroupNo In (Select GroupNo From tblUSRUserGroup Where GroupType=0 And Upper(UserNo)=" & ParamMarker(0) & ") And PrivType=1 And PrivNo=" & ParamMarker(1)
                    tmpDataReader = ExecuteParameterizedReader(strsql, DBConnection, UserNo.ToUpper, OPNo)
                    If tmpDataReader.Read Then
                        NoControl = True
                    Else
                        NoControl = False
                    End If
                    tmpDataReader.Close()
            End Select
            Return NoControl
        Catch ex As Exception
            Dim er As Boolean = False
            Throw
        Finally
            CloseConnection(DBConnection)
        End Try

    End Function

    ''' <summary>
    ''' Makes the same decision as ChkUserOPPriv, but is switched by the SPCOPPRIV parameter instead
    ''' of OPPRIV. The grant lookup uses the same PrivType 1, so one grant row for a number counts
    ''' for both checks.
    ''' </summary>
    Public Function ChkUserSPCOPPriv(ByVal UserNo As String,
                                  ByVal OPNo As String,
                                  Optional ByVal AdditionalXml As String = "") As Boolean

        Dim DBConnection As IDbConnection = Nothing
        Dim tmpDataReader As DbDataReader
        Dim strsql As String
        Dim NoControl As Boolean = False

        Try
            DBConnection = CreateConnection(strConnectionString)

            '-----------檢查是不是不控制模式
            strsql = "Select ParameterValue From tblSYSParameter  Where Upper(ParameterType)='PRIVTYPE' And Upper(ParameterNo)='SPCOPPRIV' And ParameterValue='1'"
            tmpDataReader = ExecuteSQLQuery_Reader(strsql, DBConnection)
            If tmpDataReader.Read Then
                NoControl = False
            Else
                NoControl = True
            End If
            tmpDataReader.Close()
            If NoControl Then Return True

            Dim UserLevel As Integer

            If UserNo = objDBCom.MESUserNo Then
                UserLevel = 0
            Else
                strsql = "Select UserLevel From tblUSRUserBasis Where Upper(UserNo) =" & ParamMarker(0)
                tmpDataReader = ExecuteParameterizedReader(strsql, DBConnection, UserNo.ToUpper)
                If tmpDataReader.Read Then
                    UserLevel = tmpDataReader.Item("UserLevel")
                Else
                    Throw New iMESException.MESException("0000-200002", "User Level of User(" & UserNo & ") not found.")
                End If
                tmpDataReader.Close()
            End If

            Select Case UserLevel
                Case 0
                    Return True
                Case 3
                    Return False
                Case Else
                    strsql = "Select PrivNo From tblUSRGroupPriv  Where GroupNo In (Select GroupNo From tblUSRUserGroup Where GroupType = 0 And Upper(UserNo) = " & ParamMarker(0) & ") And PrivType = 1 And PrivNo = " & ParamMarker(1)
                    tmpDataReader = ExecuteParameterizedReader(strsql, DBConnection, UserNo.ToUpper, OPNo)
                    If tmpDataReader.Read Then
                        NoControl = True
                    Else
                        NoControl = False
                    End If
                    tmpDataReader.Close()
            End Select
            Return NoControl
        Catch ex As Exception
            Dim er As Boolean = False
            Throw
        Finally
            CloseConnection(DBConnection)
        End Try

    End Function


    ''' <summary>
    ''' Makes the same decision as ChkUserOPPriv for PSNo, switched by PSPRIV and looking for
    ''' PrivType 2 grants.
    ''' </summary>
    Public Function ChkUserPSPriv(ByVal UserNo As String,
                                  ByVal PSNo As String,
                                  Optional ByVal AdditionalXml As String = "") As Boolean

        Dim DBConnection As IDbConnection = Nothing
        Dim tmpDataReader As DbDataReader
        Dim strsql As String
        Dim NoControl As Boolean = False

        Try
            DBConnection = CreateConnection(strConnectionString)

            '-----------檢查是不是不控制模式
            strsql = "Select ParameterValue From tblSYSParameter  Where Upper(ParameterType)='PRIVTYPE' And Upper(ParameterNo)='PSPRIV' And ParameterValue='1'"
            tmpDataReader = ExecuteSQLQuery_Reader(strsql, DBConnection)
            If tmpDataReader.Read Then
                NoControl = False
            Else
                NoControl = True
            End If
            tmpDataReader.Close()
            If NoControl Then Return True

            Dim UserLevel As Integer

            If UserNo = objDBCom.MESUserNo Then
                UserLevel = 0
            Else
                strsql = "Select UserLevel From tblUSRUserBasis Where Upper(UserNo) =" & ParamMarker(0)
                tmpDataReader = ExecuteParameterizedReader(strsql, DBConnection, UserNo.ToUpper)
                If tmpDataReader.Read Then
                    UserLevel = tmpDataReader.Item("UserLevel")
                Else
                    Throw New iMESException.MESException("0000-200002", "User Level of User(" & UserNo & ") not found.")
                End If
                tmpDataReader.Close()
            End If

            Select Case UserLevel
                Case 0
                    Return True
                Case 3
                    Return False
                Case Else
                    strsql = "Select PrivNo From tblUSRGroupPriv  Where GroupNo In (Select GroupNo From tblUSRUserGroup Where GroupType = 0 And Upper(UserNo) = " & ParamMarker(0) & ") And PrivType = 2 And PrivNo = " & ParamMarker(1)
                    tmpDataReader = ExecuteParameterizedReader(strsql, DBConnection, UserNo.ToUpper, PSNo)
                    If tmpDataReader.Read Then
                        NoControl = True
                    Else
                        NoControl = False
                    End If
                    tmpDataReader.Close()
            End Select
            Return NoControl
        Catch ex As Exception
            Dim er As Boolean = False
            Throw
        Finally
            CloseConnection(DBConnection)
        End Try

    End Function

    ''' <summary>
    ''' Tells whether FunctionNo is marked ControlPriv = 1 for the user, through a PrivType 0 grant
    ''' in one of the user's type-0 groups, or in the given group only. No system switch is read
    ''' here. Level 0 users, including the built-in account, always get False, and level 3 is
    ''' treated like any other level.
    ''' </summary>
    Public Function ChkUserFunctionControlPriv(ByVal UserNo As String,
                                             ByVal FunctionNo As String,
                                             Optional ByVal GroupNo As String = "Null",
                                             Optional ByVal AdditionalXml As String = "") As Boolean

        Dim DBConnection As IDbConnection = Nothing
        Dim tmpDataReader As DbDataReader = Nothing
        Dim strsql As String
        Dim lstParameter As New List(Of clsDbParameter)
        Dim NoControl As Boolean = False

        Try
            DBConnection = CreateConnection(strConnectionString)

            Dim UserLevel As Integer

            If UserNo = objDBCom.MESUserNo Then
                UserLevel = 0
            Else
                strsql = "Select UserLevel From tblUSRUserBasis Where Upper(UserNo) =" & ParamMarker(0)
                tmpDataReader = ExecuteParameterizedReader(strsql, DBConnection, UserNo.ToUpper)
                If tmpDataReader.Read Then
                    UserLevel = tmpDataReader.Item("UserLevel")
                Else
                    Throw New iMESException.MESException("0000-200002", "[%UserNo%]:" & UserNo & ",[%UserLevel%] [%not found%]")
                End If
                tmpDataReader.Close()
            End If

            Select Case UserLevel
                Case 0
                    Return NoControl
                Case Else
            End Select

            If GroupNo <> "Null" Then
                ' The upper-cased user number, the optional group and the function all go through
                ' AddParameter, so their marker numbers follow the order in which they appear:
                ' user p0, group p1 if given, then the function.
                strsql = "Select * From tblUSRGroupPriv Where GroupNo In ( Select GroupNo From tblUSRUserGroup Where GroupType=0 And Upper(UserNo)=" & AddParameter(lstParameter, UserNo.ToUpper) & " And GroupNo = " & AddParameter(lstParameter, GroupNo) & ") And PrivType=0 And PrivNo=" & AddParameter(lstParameter, FunctionNo) & " And ControlPriv = 1"
            Else
                strsql = "Select * From tblUSRGroupPriv Where GroupNo In (Select GroupNo From tblUSRUserGroup Where GroupType=0 And Upper(UserNo)=" & AddParameter(lstParameter, UserNo.ToUpper) & ") And PrivType=0 And PrivNo=" & AddParameter(lstParameter, FunctionNo) & " And ControlPriv = 1"
            End If

            tmpDataReader = ExecuteSQLQuery_Reader(strsql, lstParameter, DBConnection)
            If tmpDataReader.Read Then
                NoControl = True
            Else
                NoControl = False
            End If
            tmpDataReader.Close()

            Return NoControl
        Catch ex As Exception
            Dim er As Boolean = False
            Throw
        Finally
            CloseConnection(DBConnection)
            ' The reader is disposed even when an exception left it open. It can still be Nothing
            ' here when the built-in account skipped the lookup.
            If tmpDataReader IsNot Nothing Then
                tmpDataReader.Dispose()
            End If
        End Try

    End Function


#End Region

#Region "AccessToControl"

    ''' <summary>
    ''' Returns, as XML, the distinct control names granted for FunctionNo in tblUSRGroupPrivControl
    ''' to any type-0 group of the user, or only to GroupNo when it is given. The user number is
    ''' matched exactly, and neither the user level nor a system switch is considered.
    ''' </summary>
    Public Function LoadUserFormUsableControl(ByVal UserNo As String,
                                              ByVal FunctionNo As String,
                                              Optional ByVal GroupNo As String = "Null",
                                              Optional ByVal AdditionalXml As String = "") As String

        Dim DS As New DataSet
        Dim DBConnection As IDbConnection = Nothing

        Dim lstParameter As New List(Of clsDbParameter)
        Try
            DBConnection = CreateConnection(strConnectionString)

            Dim strsql As String
            If GroupNo <> "Null" Then
                strsql = "SELECT DISTINCT ControlName From tblUSRGroupPrivControl Where " & _
                         "PrivNo =" & AddParameter(lstParameter, FunctionNo) & " " & _
                         "AND GroupNo In (Select GroupNo From tblUSRUserGroup Where GroupType = 0 " & _
                         "And UserNo = " & AddParameter(lstParameter, UserNo) & " AND GroupNo = " & AddParameter(lstParameter, GroupNo) & ")"
            Else
                strsql = "SELECT DISTINCT ControlName From tblUSRGroupPrivControl  " & _
                         "Where PrivNo =" & AddParameter(lstParameter, FunctionNo) & "  " & _
                         "AND GroupNo In (Select GroupNo From tblUSRUserGroup Where GroupType = 0 " & _
                         "And UserNo = " & AddParameter(lstParameter, UserNo) & ")"
            End If

            If AdditionalXml <> "" Then
                strsql &= SeparateAddXML_Condition(AdditionalXml)
            End If

            ExecuteSQLQuery_Adapter(strsql, DS, "USRUsableControl", lstParameter, DBConnection)

            Return CombineXMLReturnValue("loaduserformusablecontrol", "USRUsableControl", "DataSet", FormatXMLSchema(DS.GetXmlSchema), DS.GetXml, "")
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        Finally
            CloseConnection(DBConnection)
            If DS IsNot Nothing Then
                DS.Dispose()
            End If
        End Try

    End Function

#End Region

#Region "Exception Define"

    ''' <summary>
    ''' Lists exception items as XML; ExceptionItemName filters the EXCEPREASON column. The values
    ''' are written into the SQL text inside single quotes, so this adapter call takes no parameter
    ''' list.
    ''' </summary>
    Public Function LoadExceptionBasis(Optional ByVal ExceptionItemNo As String = "Null",
                                       Optional ByVal ExceptionItemName As String = "Null",
                                       Optional ByVal AdditionalXml As String = "") As String

        Dim DS As New DataSet
        Dim DBConnection As IDbConnection = Nothing

        Try
            DBConnection = CreateConnection(strConnectionString)

            strSQL = "Select * From  tblUSRExceptionItemBasis Where ExceptionItemNo is not null"
            If ExceptionItemNo <> "Null" Then
                strSQL &= " And EXCEPTIONITEMNO = '" & ExceptionItemNo & "'"
            End If
            If ExceptionItemName <> "Null" Then
                strSQL &= " And EXCEPREASON = '" & ExceptionItemName & "'"
            End If
            If AdditionalXml <> "" Then
                strSQL &= SeparateAddXML_Condition(AdditionalXml)
            End If
            ExecuteSQLQuery_Adapter(strSQL, DS, "LoadExceptionBasis", DBConnection)

            Return CombineXMLReturnValue("loadexceptionbasis", "LoadExceptionBasis", "DataSet", FormatXMLSchema(DS.GetXmlSchema), DS.GetXml, "")
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        Finally
            CloseConnection(DBConnection)
            If DS IsNot Nothing Then
                DS.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Inserts one exception item. CreateDate defaults to now and is therefore always written,
    ''' while Reviser and ReviseDate are written only when given. The values are placed in the text
    ''' as quoted literals, and the statement runs through ExecuteSQLNoneQuery without parameters.
    ''' </summary>
    Public Function AddExceptionBasis(ByVal ExceptionItemNo As String,
                                      ByVal ExcepReason As String,
                                      Optional ByVal Creator As String = "Null",
                                      Optional ByVal CreateDate As Date = #12:00:00 AM#,
                                      Optional ByVal Reviser As String = "Null",
                                      Optional ByVal ReviseDate As Date = #12:00:00 AM#,
                                      Optional ByVal AdditionalXml As String = "") As String
        If CreateDate = #12:00:00 AM# Then CreateDate = Now

        Try
            strSQLAddField = "Insert into tblUSRExceptionItemBasis (EXCEPTIONITEMNO, EXCEPREASON "
            strSQLAddValue = " Values ('" & ExceptionItemNo & "','" & ExcepReason & "'"

            If Creator <> "Null" Then
                strSQLAddField &= ",Creator"
                strSQLAddValue &= ",'" & Creator & "'"
            End If

            If CreateDate <> #12:00:00 AM# Then
                strSQLAddField &= ",CreateDate"
                strSQLAddValue &= ", To_Date('" & Format(CreateDate, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')"
            End If

            If Reviser <> "Null" Then
                strSQLAddField &= ",Reviser"
                strSQLAddValue &= ",'" & Reviser & "'"
            End If

            If ReviseDate <> #12:00:00 AM# Then
                strSQLAddField &= ",ReviseDate"
                strSQLAddValue &= ", To_Date('" & Format(ReviseDate, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS')"
            End If

            If AdditionalXml = "" Then
                strSQL = strSQLAddField & ")" & strSQLAddValue & ")"
            Else
                strSQL = SeparateAddXML_Add(strSQLAddField, strSQLAddValue, AdditionalXml)
            End If
            ExecuteSQLNoneQuery(DataBaseType, strConnectionString, strSQL)

            Return "success"
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Updates one exception item. ExceptionItemNo is written back to itself whenever it is not
    ''' "Null", so the comma check always passes for a real item number, and an UPDATE runs even
    ''' when nothing else was supplied.
    ''' </summary>
    Public Function EditExceptionBasis(ByVal ExceptionItemNo As String,
                                       Optional ByVal ExcepReason As String = "Null",
                                       Optional ByVal Reviser As String = "Null",
                                       Optional ByVal ReviseDate As Date = #12:00:00 AM#,
                                       Optional ByVal AdditionalXml As String = "") As String
        Try
            strSQL = "Update tblUSRExceptionItemBasis Set "
            If ExceptionItemNo <> "Null" Then
                strSQL &= "ExceptionItemNo = '" & ExceptionItemNo & "',"
            End If
            If ExcepReason <> "Null" Then
                strSQL &= "ExcepReason = '" & ExcepReason & "',"
            End If
            If Reviser <> "Null" Then
                strSQL &= "Reviser  = '" & Reviser & "',"
            End If
            If ReviseDate <> #12:00:00 AM# Then
                strSQL &= "ReviseDate=To_Date('" & Format(ReviseDate, "yyyy/MM/dd H:mm:ss") & "','YYYY/MM/DD HH24:MI:SS'),"
            End If
            If AdditionalXml <> "" Then
                strSQL &= SeparateAddXML_Edit(AdditionalXml)
            End If
            If InStr(1, strSQL, ",") <> 0 Then
                If Right(strSQL, 1) = "," Then strSQL = Mid(strSQL, 1, Len(strSQL) - 1)
                strSQL &= " Where ExceptionItemNo = '" & ExceptionItemNo & "'"
                If AdditionalXml <> "" Then
                    strSQL &= SeparateAddXML_Condition(AdditionalXml)
                End If
                ExecuteSQLNoneQuery(DataBaseType, strConnectionString, strSQL)
            End If

            Return "success"
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Deletes one exception item through the collection-based executor, with the optional XML
    ''' condition appended.
    ''' </summary>
    Public Function DelExceptionBasis(ByVal ExceptionItemNo As String,
                               Optional ByVal AdditionalXml As String = "") As String

        Dim colsql As New Collection

        Try
            strSQL = "Delete From tblUSRExceptionItemBasis Where   ExceptionItemNo = '" & ExceptionItemNo & "'"
            If AdditionalXml <> "" Then
                strSQL &= SeparateAddXML_Condition(AdditionalXml)
            End If
            colsql.Add(strSQL)

            ExecuteSQLNoneQuery_UPD(DataBaseType, strConnectionString, colsql)

            Return "success"
        Catch ex As Exception
            Dim er As String = "fail"
            Throw
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Checks that the database answers and that a user is active, and returns a message with the
    ''' stored UserName and the database type. The built-in account is answered without opening a
    ''' connection. A missing user throws 0000-200003 and an inactive one throws 0000-200021.
    ''' </summary>
    Public Function Test(ByVal UserNo As String) As String

        Dim DBTestCon As IDbConnection = Nothing

        Try
            If UserNo <> objDBCom.MESUserNo Then
                DBTestCon = CreateConnection(strConnectionString)

                strSQL = "Select UserName,IssueState From tblUSRUserBasis Where Upper(UserNo) = " & ParamMarker(0)
                Dim tmpDataReader As DbDataReader
                tmpDataReader = ExecuteParameterizedReader(strSQL, DBTestCon, UserNo.ToUpper)

                If tmpDataReader.Read() Then
                    If tmpDataReader("IssueState") <> 2 Then
                        Throw New iMESException.MESException("0000-200021", "UserNo: " & UserNo & " is not active")
                    End If
                Else
                    Throw New iMESException.MESException("0000-200003", "UserNo: " & UserNo & " is not found")
                End If
                ' Assigning to the function name sets the return value, which is returned after
                ' the reader is closed and the connection is closed in Finally.
                Test = "Test successfully, UserName: " & tmpDataReader("UserName") & ", DataBase is " & DataBaseType & " !"
                tmpDataReader.Close()
            Else
                Return "Test successfully, UserName:" & objDBCom.MESUserNo & ", DataBase is " & DataBaseType & " !"
            End If
        Catch ex As Exception
            Test = "Test fail!"
            Throw
        Finally
            CloseConnection(DBTestCon)
        End Try
    End Function


    ''' <summary>
    ''' JSON variant of Test. The request must be a flat JSON object with a "userno" key. Bad JSON,
    ''' a missing key and a failed user check all end up in the response as code "00000-9999" with
    ''' message "Test fail!" instead of an exception. Unlike Test, the success message repeats the
    ''' requested user number rather than the stored UserName.
    ''' </summary>
    Public Function Test_Connection(Requestjson As String) As String
        Dim DBTestCon As IDbConnection = Nothing
        Dim RequestjsonXMLDic As New Dictionary(Of String, String)
        Dim USERNO As String = ""
        Dim iMESRespon As New iMESResponseBase
        Dim er As String = "0"
        Try
            RequestjsonXMLDic = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(Requestjson)
            USERNO = RequestjsonXMLDic("userno")
            If USERNO <> objDBCom.MESUserNo Then
                DBTestCon = CreateConnection(strConnectionString)

                strSQL = "Select UserName,IssueState From tblUSRUserBasis Where Upper(UserNo) = " & ParamMarker(0)
                Dim tmpDataReader As DbDataReader
                tmpDataReader = ExecuteParameterizedReader(strSQL, DBTestCon, USERNO.ToUpper)

                If tmpDataReader.Read() Then
                    If tmpDataReader("IssueState") <> 2 Then
                        Throw New iMESException.MESException("0000-200021", "UserNo: " & USERNO & " is not active")
                    End If
                Else
                    Throw New iMESException.MESException("0000-200003", "UserNo: " & USERNO & " is not found")
                End If
                tmpDataReader.Close()
                iMESRespon.message = "Test successfully, UserName:" & USERNO & ", DataBase is " & DataBaseType & " !"

            Else
                iMESRespon.message = "Test successfully, UserName:" & objDBCom.MESUserNo & ", DataBase is " & DataBaseType & " !"
            End If
            iMESRespon.username = USERNO
            ' Code "0" marks success and is set only after every check above has passed.
            iMESRespon.code = er
        Catch ex As Exception
            iMESRespon.code = "00000-9999"
            iMESRespon.exception = ex.Message
            iMESRespon.message = "Test fail!"
        Finally
            CloseConnection(DBTestCon)
        End Try
        Return iMESRespon.CombineRsponseMessage(iMESRespon, "")
    End Function

#Region "Other Functions"
    ''' <summary>
    ''' Reverses the text, Base64-encodes its ASCII bytes and reverses the Base64 string. Example:
    ''' "ab" becomes "ba", then bytes 98 and 97, then "YmE=", and is stored as "=EmY".
    ''' Encoding.ASCII turns characters outside ASCII into '?', so they do not come back unchanged
    ''' from PasswordDecoding.
    ''' </summary>
    Private Function PasswordEncoding(ByRef Password As String) As String
        Return StrReverse(Convert.ToBase64String(Encoding.ASCII.GetBytes(StrReverse(Password))))
    End Function

    ''' <summary>
    ''' Undoes PasswordEncoding step by step in reverse order: "=EmY" is reversed to "YmE=", decoded
    ''' to "ba" and reversed to "ab". Text that is not valid Base64 after reversing makes
    ''' Convert.FromBase64String throw a FormatException.
    ''' </summary>
    Private Function PasswordDecoding(ByRef Password As String) As String
        Return StrReverse(Encoding.ASCII.GetString(Convert.FromBase64String(StrReverse(Password))))
    End Function

    Private Function ParamMarker(ByVal Index As Integer) As String
        Return If(String.Equals(strDataBaseType, "oracle", StringComparison.OrdinalIgnoreCase), ":p", "@p") & Index.ToString()
    End Function

    ''' <summary>
    ''' Runs SQL with positional values: the i-th value becomes parameter p followed by i, and
    ''' Nothing is sent as DBNull. The text must contain ParamMarker(i) for each value, in the same
    ''' order. The reader is returned open; the caller closes it, and the connection is closed in
    ''' the caller's Finally.
    ''' </summary>
    Private Function ExecuteParameterizedReader(ByVal SQL As String, ByVal DBConnection As IDbConnection, ByVal ParamArray Values() As Object) As DbDataReader
        Dim objcmd As IDbCommand = CreateCommand("", DBConnection)
        objcmd.CommandText = SQL
        For i As Integer = 0 To Values.Length - 1
            Dim param As IDbDataParameter = objcmd.CreateParameter()
            param.ParameterName = "p" & i.ToString()
            param.Value = If(Values(i), DBNull.Value)
            objcmd.Parameters.Add(param)
        Next
        Return CType(objcmd.ExecuteReader(), DbDataReader)
    End Function


    ''' <summary>Adds Value as the next parameter and returns its marker.</summary>
    Private Function AddParameter(ByVal Parameters As List(Of clsDbParameter), ByVal Value As Object) As String
        ' Example: with two parameters already in the list, Value is stored as p2 and '@p2' (or
        ' ':p2' on Oracle) is returned, so markers follow the order of the calls that build the
        ' text.
        Parameters.Add(New clsDbParameter("p" & Parameters.Count.ToString(), Value))
        Return ParamMarker(Parameters.Count - 1)
    End Function

    ''' <summary>
    ''' Throws a MESException when the password is wrong and returns normally otherwise. When called
    ''' directly by funChkUserSecurity, it first offers the user number and the LicenseDecoding2
    ''' result of the password to the plug-in adapter's chkPassword, and a true Result skips every
    ''' other check. Otherwise the UseAD value in tblSYSParameter chooses the method: 0 or missing
    ''' compares with the stored password, 2 binds over LDAP, and any other value authenticates
    ''' through the WinNT provider. It opens its own connection.
    ''' </summary>
    Private Function chkPassword(UserNo As String, ByVal Password As String, ByVal sysPassword As String) As String
        Dim DBConnection As IDbConnection = Nothing

        Try

            '***調用licx，執行加密比對**********************************
            Dim frameName = New System.Diagnostics.StackTrace().GetFrame(1).GetMethod().Name
            ' The caller is identified from the stack frame one level up, by method name compared
            ' case-insensitively. ChkUserPassword therefore never reaches the adapter.
            If frameName.ToLower = "funChkUserSecurity".ToLower Then
                Dim clsDecoding As New iMESLicxManager.clsDecoding
                Dim decodingWord As String = clsDecoding.LicenseDecoding2(Password)
                Dim iMESPlugInAdapter = New iMESPlugIn.Adapter.AdapterHandler
                Dim lstrInputPara = New Object() {UserNo, decodingWord}
                Dim colRes As IDictionary = iMESPlugInAdapter.ExecAdapter("chkPassword", New Object() {lstrInputPara})
                iMESPlugInAdapter = Nothing
                Dim objRes As New Collection
                If (colRes IsNot Nothing) Then
                    If (colRes.Contains("Result")) Then
                        ' A missing adapter result, a missing Result key or a false Result all
                        ' fall through to the configured check below.
                        If (colRes.Item("Result")) Then
                            GoTo chkend
                        End If
                    End If
                End If
            End If

            DBConnection = CreateConnection(strConnectionString)
            ' "0" is the default, so a database without the UseAD row uses the stored-password
            ' comparison.
            Dim tmpValue As String = "0"
            Dim ADName As String = ""
            Dim tmpDataReader As DbDataReader
            strSQL = "Select ParameterValue From tblSYSParameter Where ParameterType = 'SysInfo' And ParameterNo = 'UseAD'"
            tmpDataReader = ExecuteSQLQuery_Reader(strSQL, DBConnection)
            If tmpDataReader.Read Then
                tmpValue = tmpDataReader("ParameterValue").ToString
            End If
            tmpDataReader.Close()

            If tmpValue = "0" Then
                Dim cls_LicEncode As New iMESLicxManager.clsEncoding
                ' Mode 0 accepts either the encoded form of 'sso' followed by the user number,
                ' which replaces the stored-password check entirely, or the plain password
                ' compared with PasswordDecoding of the stored value. Here the input is compared
                ' as given, whereas the directory modes first pass it through LicenseDecoding2.
                If Password <> cls_LicEncode.LicenseEncoding2("sso" & UserNo) Then
                    '-----------------------密碼驗證(原版本,用戶密碼數據庫加密存儲,讀取到服務器時解密比對)-------------------------------
                    If Password <> PasswordDecoding(sysPassword) Then
                        Throw New iMESException.MESException("0000-202415", "[%INPUT%] [%IS WRONG%]")
                    End If
                Else

                    '----------将输入的密文与自己加密的密文相比较比较，相同说明密码正确（解决交互没有加密密码的问题）
                End If
                '---------LDAP驗證(極簡風格獨立密碼)------------------------------

            ElseIf tmpValue = "2" Then
                strSQL = "Select ParameterValue From tblSYSParameter Where ParameterType = 'SysInfo' And ParameterNo = 'ADName'"
                tmpDataReader = ExecuteSQLQuery_Reader(strSQL, DBConnection)
                If tmpDataReader.Read Then
                    ADName = tmpDataReader("ParameterValue").ToString
                Else
                    Throw New iMESException.MESException("0000-203099", "Get ADName Error!")
                End If
                tmpDataReader.Close()

                Try
                    ' ADName must have the form host:port, and the host also serves as the
                    ' credential domain. A value without a colon makes the index 1 lookup throw,
                    ' which is reported as 0000-203100.
                    Dim ident As New System.DirectoryServices.Protocols.LdapDirectoryIdentifier(ADName.Split(":")(0), CInt(ADName.Split(":")(1)))
                    Dim clsDecoding As New iMESLicxManager.clsDecoding

                    Using ldapcon As New System.DirectoryServices.Protocols.LdapConnection(ident)
                        ldapcon.AuthType = System.DirectoryServices.Protocols.AuthType.Negotiate
                        ldapcon.SessionOptions.ProtocolVersion = 3
                        Dim ncre As New System.Net.NetworkCredential(UserNo.ToUpper, clsDecoding.LicenseDecoding2(Password), ADName.Split(":")(0))
                        Try
                            ' A successful Bind is the whole check. Any bind failure is turned
                            ' into 0000-203100, carrying the directory's message.
                            ldapcon.Bind(ncre)
                            '-----验证通过直接略过-----------
                        Catch ex As Exception
                            ldapcon.Dispose()
                            Throw New iMESException.MESException("0000-203100", ex.Message)
                        End Try
                    End Using
                Catch ex As Exception
                    Throw New iMESException.MESException("0000-203100", ex.Message)
                End Try
            Else
                strSQL = "Select ParameterValue From tblSYSParameter Where ParameterType = 'SysInfo' And ParameterNo = 'ADName'"
                tmpDataReader = ExecuteSQLQuery_Reader(strSQL, DBConnection)
                If tmpDataReader.Read Then
                    ADName = tmpDataReader("ParameterValue").ToString
                Else
                    Throw New iMESException.MESException("0000-203099", "Get ADName Error!")
                End If
                tmpDataReader.Close()
                Try
                    Dim clsDecoding As New iMESLicxManager.clsDecoding
                    ' In this mode ADName is used as the WinNT path. Reading NativeGuid forces the
                    ' bind, so a wrong password surfaces as an exception and becomes 0000-203100.
                    Using de As New System.DirectoryServices.DirectoryEntry("WinNT://" & ADName, UserNo.ToUpper, clsDecoding.LicenseDecoding2(Password), System.DirectoryServices.AuthenticationTypes.Secure Or System.DirectoryServices.AuthenticationTypes.ServerBind)
                        Dim nativeObject As Object = de.NativeGuid
                    End Using
                Catch ex As Exception
                    Throw New iMESException.MESException("0000-203100", ex.Message)
                End Try
            End If
' Reached either after the configured check below has passed, or directly when the plug-in adapter
' accepted the password.
chkend:
        Catch ex As iMESException.MESException
            Throw
        Catch ex As Exception
            Throw
        Finally
            CloseConnection(DBConnection)
        End Try
    End Function


    ''' <summary>
    ''' Returns the ParameterValue of the first tblSYSParameter row whose ParameterNo matches in
    ''' upper case, whatever its ParameterType, or an empty string when there is none. The
    ''' upper-cased name is written into the text inside quotes. It opens its own connection and
    ''' overwrites strSQL.
    ''' </summary>
    Private Function GetParameterValue(ByVal ParameterNo As String) As String

        Dim DBConnection As IDbConnection = Nothing

        Try
            DBConnection = CreateConnection(strConnectionString)

            strSQL = "Select ParameterValue From tblSYSParameter Where Upper(ParameterNo) = '" & ParameterNo.ToUpper & "'"
            Dim tmpDataReader As DbDataReader
            tmpDataReader = ExecuteSQLQuery_Reader(strSQL, DBConnection)
            If tmpDataReader.Read Then
                GetParameterValue = tmpDataReader("ParameterValue")
            Else
                GetParameterValue = ""
            End If
            tmpDataReader.Close()
        Catch ex As Exception
            GetParameterValue = Nothing
            Throw
        Finally
            CloseConnection(DBConnection)
        End Try

    End Function

#End Region

End Class
