' Runs as a hidden form that watches the login session of the current process and reports it to
' the wsUSR web service. On load it decides where the per-process login file lives and sets the
' Timer1 interval. Unless NoSID is TRUE, it also exits when another process with the same name is
' already running, clearing the server login record first. Timer1 calls funAutoLogOut, which
' rereads the login XML file and checks its computer name, user number and session id against the
' rows from LoadLoginInfo, showing a reconnect message when they disagree. Timer2 calls
' funRefreshIdletime to send the session id to RefreshIdleTime. All web calls share the InXml,
' OutXml, strIdentity and strParameter fields, so funGetLoginInfo must run first for UserNo,
' ComputerName and SessionId to hold file values rather than "Null".
Imports System.IO
Imports System.Xml
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports iMESExceptionManager.ExceptionManager


Partial Public Class AutoLogOut

    ''' <summary>
    ''' Fills the {0} placeholder of LoginInfoFileName with the process id, so process 4321 reads
    ''' and deletes "logininfo.4321.xml"; every file access later in the form uses this per-process
    ''' name.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        '此為 Windows 窗體設計工具所需的呼叫。
        InitializeComponent()

        '在 InitializeComponent() 呼叫後加入任何建構函式程式碼。
        LoginInfoFileName = String.Format(LoginInfoFileName, System.Diagnostics.Process.GetCurrentProcess.Id())
    End Sub

    ''' <summary>
    ''' Reads and writes the shared modWIN.gMESWebServiceHost, so setting it changes the host shown
    ''' in every error message of this form.
    ''' </summary>
    Property MESWebServiceHost() As String
        Get
            Return modWIN.gMESWebServiceHost
        End Get
        Set(ByVal Value As String)
            modWIN.gMESWebServiceHost = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter passes the string through CBool, so "True", "false" or a number are accepted and
    ''' any other text raises InvalidCastException.
    ''' </summary>
    Property EnableSSL() As String
        Get
            Return modWIN.gEnableSSL
        End Get
        Set(ByVal Value As String)
            modWIN.gEnableSSL = CBool(Value)
        End Set
    End Property

    Private InXml As String
    Private OutXml As String
    Private strIdentity As String
    Private strParameter As String
    Private strTableName As String
    ''' <summary>
    ''' Shared by funLoadLoginInfo, which removes and rebuilds its table on each call and returns
    ''' this same DataSet to the caller.
    ''' </summary>
    Private dsLoginInfo As New DataSet         '登入資訊結構
    ''' <summary>
    ''' The three identity fields start as the text "Null"; funLoadLoginInfo omits the session
    ''' parameter when it still sees this text.
    ''' </summary>
    Private SessionId As String = "Null"        '登入時電腦彼此唯一的識別碼
    Private UserNo As String = "Null"
    Private ComputerName As String = "Null"     '登入電腦的名稱
    ''' <summary>
    ''' Set only by funGetLoginInfo when the file has a logout element; if the element is absent the
    ''' previous value stays.
    ''' </summary>
    Private LogOut As Boolean = False           '自動登出
    Private LoginInfoFileName As String = "logininfo.{0}.xml"
    ''' <summary>
    ''' A date no real file write time can have, so the first comparison in funAutoLogOut always
    ''' differs and forces a read of the file.
    ''' </summary>
    Private LastUpdateDatetime As DateTime = #12/31/1900#
    ''' <summary>
    ''' Lets funAutoLogOut clear the server record only once while no process is found, instead of
    ''' on every tick.
    ''' </summary>
    Private ProcessQuit As Boolean = False
    ''' <summary>
    ''' May hold a URL instead of a folder; GetAppSetting overwrites it for network-deployed runs,
    ''' which changes the "http" checks in Load and funAutoLogOut.
    ''' </summary>
    Private strAppBase As String = System.AppDomain.CurrentDomain.BaseDirectory
    Private strAppRes As String = System.Windows.Forms.Application.StartupPath
    Private Const MESSERIES As String = "MESSERIES"
    Private autoUpdateResource As Boolean = False
    ''' <summary>
    ''' Chooses the resource folder before anything reads the login file, runs the
    ''' duplicate-instance check, then applies the configured timer interval.
    ''' </summary>
    Private Sub AutoLogOut_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' MESAutoUpdateResource is only consulted when the base directory starts with "http"; a
        ' value CBool cannot convert raises an exception out of Load.
        If Mid(strAppBase, 1, 4) = "http" Then
            If GetAppSettings("MESAutoUpdateResource", "") <> "" Then
                If CBool(GetAppSettings("MESAutoUpdateResource", "")) = True Then autoUpdateResource = True
            End If
        End If
        ' A ClickOnce network deployment always switches to the per-user resource folder, whatever
        ' the setting says.
        If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then
            autoUpdateResource = True
        End If
        If autoUpdateResource Then
            ' From here on the login file is looked up under the APPDATA subfolder instead of the
            ' startup path.
            strAppRes = System.Environment.GetEnvironmentVariable("APPDATA") & "\zalriLor\MESSeries"
        End If
        Dim nosid As String
        ' NoSID equal to "true" in any letter case skips the duplicate-instance check; a missing
        ' setting becomes "" and the check runs.
        nosid = GetAppSettings("NoSID", "")
        If nosid Is Nothing Then nosid = ""
        If nosid.ToUpper <> "TRUE" Then
            '如果程式已執行則離開                                    
            If PrevInstance() Then
                ' A default language is set first so the message box has one even when the config
                ' file cannot be read, since that failure is swallowed.
                LanguageMode = "zh-cht"
                Try
                    LanguageMode = GetAppSetting("LanguageMode")
                Catch ex As Exception
                End Try
                iMESMsgBoxShowDialog("[%Program Already Running%]", MsgBoxStyle.Exclamation, Nothing)

                '結束MESSeries.exe
                funGetLoginInfo()
                ' If this process has no login file yet, the three fields still hold "Null", and
                ' those values are what the clear request sends.
                funClearLoginInfo(ComputerName, UserNo, SessionId)
                If System.IO.File.Exists(strAppRes & "\" & LoginInfoFileName) Then
                    System.IO.File.Delete(strAppRes & "\" & LoginInfoFileName)
                End If
                ' Kill ends the process at once, so no Closing handler or later code in Load runs.
                System.Diagnostics.Process.GetCurrentProcess.Kill()
                Exit Sub
            End If
        End If
        Dim tmpTimeInterval As String
        ' A numeric TimeInterval is taken as milliseconds, so "60000" makes Timer1 tick once a
        ' minute; an empty or non-numeric value keeps the designer interval.
        tmpTimeInterval = GetAppSettings("TimeInterval", "")
        If tmpTimeInterval <> "" Then
            If IsNumeric(tmpTimeInterval) Then
                Timer1.Interval = Int32.Parse(tmpTimeInterval)
            End If
        End If
        gMESWebServiceHost = MESWebServiceHost
    End Sub

    Private Sub AutoLogOut_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub

    ''' <summary>
    ''' Hiding in Shown, after the form's first display, keeps the window invisible; a Hide during
    ''' Load would be undone when the form is shown.
    ''' </summary>
    Private Sub AutoLogOut_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Kills every running process whose name in upper case equals MESSERIES, showing each name
    ''' before killing it.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim ps As Process() = Process.GetProcesses
        Dim i As Integer
        For i = 0 To ps.Length - 1
            If (ps(i).ProcessName.ToUpper = MESSERIES) Then
                MsgBox(ps(i).ProcessName)
                ps(i).Kill()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Shows the identity values read from the login file, or "Null" for any the file did not
    ''' supply.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        funGetLoginInfo()
        MsgBox(UserNo & "," & ComputerName & "," & SessionId)
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        funRefreshIdletime()
    End Sub

    ''' <summary>
    ''' Shows this machine's host name and then each address it resolves to, one message box each.
    ''' </summary>
    Private Sub btnIPTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIPTest.Click
        Dim host As String = Nothing
        Dim r As New System.Text.RegularExpressions.Regex("^[a-zA-Z]\w{1,39}$")

        host = System.Net.Dns.GetHostName()
        MsgBox("Using current host: " + host)

        Dim hostInfo As IPHostEntry = Dns.Resolve(host)

        Dim address As IPAddress
        For Each address In hostInfo.AddressList
            MsgBox("Address: " + address.ToString())
        Next address
    End Sub

    Private Sub btnAutoLogOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAutoLogOut.Click
        funAutoLogOut()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Stops the timer while a check runs so a new tick cannot start another check while
        ' DoEvents pumps messages or a message box waits; it restarts only when funAutoLogOut
        ' returns.
        Timer1.Enabled = False
        funAutoLogOut()
        Timer1.Enabled = True
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        funRefreshIdletime()
    End Sub

    ''' <summary>
    ''' Reads the first userno, computername and sessionid elements from this process's login file;
    ''' if the file is missing, all fields keep their previous values.
    ''' </summary>
    Private Sub funGetLoginInfo()
        Dim xmlDoc As New XmlDocument
        Try
            If System.IO.File.Exists(strAppRes & "\" & LoginInfoFileName) Then
                xmlDoc.Load(strAppRes & "\" & LoginInfoFileName)
                ' A missing element makes Item(0) Nothing, and the resulting exception is rethrown
                ' below.
                UserNo = xmlDoc.GetElementsByTagName("userno").Item(0).InnerXml
                ComputerName = xmlDoc.GetElementsByTagName("computername").Item(0).InnerXml
                SessionId = xmlDoc.GetElementsByTagName("sessionid").Item(0).InnerXml
                If xmlDoc.GetElementsByTagName("logout").Count <> 0 Then
                    If xmlDoc.GetElementsByTagName("logout").Item(0).InnerXml.ToUpper = "TRUE" Then
                        LogOut = True
                    Else
                        LogOut = False
                    End If
                End If
            End If
        Catch ex As Exception
            ' The new exception carries only the message text, so the original exception type and
            ' stack are not passed on.
            Throw New Exception(ex.Message)
        End Try
        xmlDoc = Nothing
    End Sub

    ''' <summary>
    ''' Compares the identity in the login file with what the server has for this computer and
    ''' session; every failure, including web errors, ends in the Catch message.
    ''' </summary>
    Private Sub funAutoLogOut()
        Dim strTraceInformation As String = "AutoLogOut.funAutoLogOut(), Trace Information:{0}"
        Dim dsLoginInfo As New DataSet
        Dim ps As Process()
        Dim i As Integer
        ' Holds exactly one entry, the current process, so the row check below expects one server
        ' row.
        ps = funGetMESSeriesProcess()
        txtMessage.Text = ""
        Try
            If System.IO.File.Exists(strAppRes & "\" & LoginInfoFileName) Then
                Dim loginfo As New System.IO.FileInfo(strAppRes & "\" & LoginInfoFileName)
                ' Rereads the file only when its write time differs from the last one seen.
                If LastUpdateDatetime <> loginfo.LastWriteTime Then
                    funGetLoginInfo()
                    LastUpdateDatetime = loginfo.LastWriteTime
                Else

                End If

                If ps.Length > 0 Then
                    ProcessQuit = False
                    funGetLoginInfo()
                    ' Queries by computer name and session id only; the user number is passed as
                    ' "Null" and is not sent.
                    dsLoginInfo = funLoadLoginInfo(ComputerName, "Null", SessionId)
                    ' When funLoadLoginInfo returns Nothing, reading Tables raises an exception,
                    ' and the Catch below shows it with the host name.
                    If Not IsNothing(dsLoginInfo.Tables(strTableName)) AndAlso Not IsDBNull(dsLoginInfo.Tables(strTableName)) Then
                        ' Zero rows shows the DBNull message, a count other than the process count
                        ' shows nothing, and exactly one row is compared field by field.
                        If dsLoginInfo.Tables(strTableName).Rows.Count = 0 Then
                            iMESMsgBoxShowDialog("系統連線發生異常,請重新登入(DBNull) MESWebServiceHost:" & gMESWebServiceHost, MsgBoxStyle.Exclamation, Nothing)
                        ElseIf dsLoginInfo.Tables(strTableName).Rows.Count <> ps.Length Then
                        Else
                            ' Each string is compared with an Object column value, so Visual Basic
                            ' converts the column value for the comparison.
                            If ComputerName <> dsLoginInfo.Tables(strTableName).Rows(0).Item("COMPUTERNAME") OrElse UserNo <> dsLoginInfo.Tables(strTableName).Rows(0).Item("USERNO") OrElse SessionId <> dsLoginInfo.Tables(strTableName).Rows(0).Item("SESSIONID") Then
                                iMESMsgBoxShowDialog("系統連線發生異常,請重新登入(Error ComputerName, UserNo Or SessionID)", MsgBoxStyle.Exclamation, Nothing)
                            End If
                        End If
                    Else
                        iMESMsgBoxShowDialog("系統連線發生異常,請重新登入(No Row)", MsgBoxStyle.Exclamation, Nothing)
                    End If
                Else
                    '避免程式正常終止時,因登入資訊遺失引起錯誤
                    '清除登入資訊
                    If Mid(strAppBase, 1, 4) = "http" Then
                    Else
                        If Not ProcessQuit Then
                            funGetLoginInfo()
                            funClearLoginInfo(ComputerName, UserNo)
                            ProcessQuit = True
                        End If
                    End If
                End If
            End If
            txtMessage.Text = ""
            txtMessage.Text = "Last detect:" & Now.ToLongDateString & " " & Now.ToLongTimeString
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            iMESMsgBoxShowDialog("系統連線發生異常,請重新登入(" & ex.Message & ") MESWebServiceHost:" & gMESWebServiceHost, MsgBoxStyle.Exclamation, Nothing)
        Finally
            ' Disposes the DataSet returned by funLoadLoginInfo, which is the form's shared
            ' dsLoginInfo field.
            If Not IsNothing(dsLoginInfo) Then dsLoginInfo.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a one-element array holding the current process.
    ''' </summary>
    Private Function funGetMESSeriesProcess() As Process()
        Dim ret(0) As Process
        ret(0) = System.Diagnostics.Process.GetCurrentProcess
        Return ret
    End Function


    ''' <summary>
    ''' Sends LoadLoginInfo, then rebuilds dsLoginInfo from the returned schema and data; it returns
    ''' Nothing when the value is empty or when the service reports failure.
    ''' </summary>
    Private Function funLoadLoginInfo(ByVal tmpComputerName As String, Optional ByVal tmpUserNo As String = "Null", Optional ByVal tmpSessionId As String = "Null") As DataSet
        Dim xmlDoc As New XmlDocument
        ' Drops the table from the previous call so the new schema and rows are not merged into
        ' old ones.
        If Not IsNothing(dsLoginInfo.Tables(strTableName)) Then
            dsLoginInfo.Tables.Remove(strTableName)
        End If
        gComputerName = SystemInformation.ComputerName & "/" & getIpAddress()
        strIdentity = CombineXMLIdentity(gComputerName, "iMES", Now)
        strParameter = CombineXMLParameter("computername", "ComputerName", "String", tmpComputerName, "")
        ' The default "Null" session leaves the session parameter out, so the server filters by
        ' computer name alone.
        If tmpSessionId <> "Null" Then
            strParameter += CombineXMLParameter("sessionid", "SessionID", "String", tmpSessionId, "")
        End If
        InXml = CombineXMLRequest(strIdentity, strParameter)
        Try
            Using wsInvoke As New wsInvoke.wsInvoke
                wsInvoke.Url = LocalizeWebService(wsInvoke.Url.ToString)
                wsInvoke.EnableDecompression = True
                OutXml = wsInvoke.invokeSrv("wsUSR.LoadLoginInfo", InXml)
            End Using
            xmlDoc.LoadXml(OutXml)
            If chkExecutionSuccess(xmlDoc) Then
                ' The table name comes from returnvalue/loadlogininfo/name and is kept in
                ' strTableName for funAutoLogOut and the next removal.
                strTableName = xmlDoc.GetElementsByTagName("returnvalue").Item(0).SelectNodes("loadlogininfo").Item(0).SelectNodes("name").Item(0).InnerXml
                Dim strSchema As String = xmlDoc.DocumentElement.GetElementsByTagName("loadlogininfo").Item(0).SelectNodes("schema").Item(0).InnerXml
                ' The schema is read before the data so the rows are typed by it; an empty schema
                ' leaves the table shape to ReadXml.
                If strSchema <> "" Then
                    Dim xmlSR As New StringReader(strSchema)
                    dsLoginInfo.ReadXmlSchema(xmlSR)
                    xmlSR.Close()
                End If
                Dim strData As String = xmlDoc.DocumentElement.GetElementsByTagName("loadlogininfo").Item(0).SelectNodes("value").Item(0).InnerXml
                If strData <> "" Then
                    Dim xmlSR As New StringReader(strData)
                    dsLoginInfo.ReadXml(xmlSR)
                    xmlSR.Close()
                    Return dsLoginInfo
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            ' As in funGetLoginInfo, only the message text is passed on.
            Throw New Exception(ex.Message)
        End Try
        xmlDoc = Nothing
    End Function

    ''' <summary>
    ''' Sends computer name, user number and session id to SyncLofinInfo; any failure shows a
    ''' message box and is not passed to the caller.
    ''' </summary>
    Private Sub funSyncLoginInfo(ByVal tmpComputerName As String, ByVal tmpUserNo As String, ByVal tmpSessionID As String)
        Dim strTraceInformation As String = "AutoLogOut.funSyncLoginInfo({0},{1},{2}) Trace Information:{3}"
        Cursor.Current = Cursors.WaitCursor
        Dim xmlDoc As New XmlDocument
        Try

            gComputerName = SystemInformation.ComputerName & "/" & getIpAddress()
            strIdentity = CombineXMLIdentity(gComputerName, gUserNo, Now)
            strParameter = CombineXMLParameter("computername", "ComputerName", "String", tmpComputerName, "")
            strParameter += CombineXMLParameter("userno", "UserNo", "String", tmpUserNo, "")
            strParameter += CombineXMLParameter("sessionid", "SessionID", "String", tmpSessionID, "")
            InXml = CombineXMLRequest(strIdentity, strParameter)
            Using wsInvoke As New wsInvoke.wsInvoke
                wsInvoke.Url = LocalizeWebService(wsInvoke.Url.ToString)
                wsInvoke.EnableDecompression = True
                OutXml = wsInvoke.invokeSrv("wsUSR.SyncLofinInfo", InXml)
            End Using
            xmlDoc.LoadXml(OutXml)
            If chkExecutionSuccess(xmlDoc) Then
            Else
                ' On a service failure the trace holds the request XML; this thrown text is then
                ' shown as-is by the Catch, because it has no placeholders left.
                strTraceInformation = String.Format(strTraceInformation, tmpComputerName, tmpUserNo, tmpSessionID, InXml)
                Throw New Exception(strTraceInformation)
            End If
        Catch ex As Exception
            strTraceInformation = String.Format(strTraceInformation, tmpComputerName, tmpUserNo, tmpSessionID, ex.Message)
            MsgBox(strTraceInformation, MsgBoxStyle.OkOnly)
        Finally
            xmlDoc = Nothing
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Asks ClearLofinInfo to remove the record for a computer, and for one session when pSessionID
    ''' is non-empty; errors are shown, not thrown.
    ''' </summary>
    Private Sub funClearLoginInfo(ByVal tmpComputerName As String, ByVal tmpUserNo As String, Optional ByVal pSessionID As String = "")
        Dim strTraceInformation As String = "AutoLogOut.funClearLoginInfo({0},{1}) Trace Information:{2}"
        Cursor.Current = Cursors.WaitCursor
        Dim xmlDoc As New XmlDocument
        Try

            gComputerName = SystemInformation.ComputerName & "/" & getIpAddress()
            ' The identity uses the UserNo field, not tmpUserNo, which only appears in the trace
            ' messages.
            strIdentity = CombineXMLIdentity(tmpComputerName, UserNo, Now)
            strParameter = CombineXMLParameter("computername", "ComputerName", "String", tmpComputerName, "")
            If pSessionID <> "" Then
                strParameter += CombineXMLParameter("sessionid", "SessionID", "String", pSessionID, "")
            End If
            InXml = CombineXMLRequest(strIdentity, strParameter)
            Using wsInvoke As New wsInvoke.wsInvoke
                wsInvoke.Url = LocalizeWebService(wsInvoke.Url.ToString)
                wsInvoke.EnableDecompression = True
                OutXml = wsInvoke.invokeSrv("wsUSR.ClearLofinInfo", InXml)
            End Using
            xmlDoc.LoadXml(OutXml)
            If chkExecutionSuccess(xmlDoc) Then
            Else
                strTraceInformation = String.Format(strTraceInformation, tmpComputerName, tmpUserNo, InXml)
                Throw New Exception(strTraceInformation)
            End If
        Catch ex As Exception
            strTraceInformation = String.Format(strTraceInformation, tmpComputerName, tmpUserNo, ex.Message)
            MsgBox(strTraceInformation)
        Finally
            xmlDoc = Nothing
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first address the host name resolves to; with no addresses the result is
    ''' Nothing.
    ''' </summary>
    Private Function getIpAddress() As String
        Dim ipaddr As String
        Dim host As String = Nothing

        host = System.Net.Dns.GetHostName()

        ' Use current server by default
        Dim hostInfo As IPHostEntry = Dns.Resolve(host)

        Dim address As IPAddress
        For Each address In hostInfo.AddressList
            ipaddr = address.ToString
            Exit For
        Next address
        Return ipaddr
    End Function

    ''' <summary>
    ''' Shows IPv4 and IPv6 support and the standard loopback values, one message box each; any
    ''' exception is ignored.
    ''' </summary>
    Private Shared Sub IPAddressAdditionalInfo()
        Try
            MsgBox(vbCrLf + "SupportsIPv4: " + Socket.SupportsIPv4.ToString())
            MsgBox("SupportsIPv6: " + Socket.SupportsIPv6.ToString())

            ' Display the following additional information only if 
            ' IPv6 is supported:
            If Socket.SupportsIPv6 Then
                ' IPv6LoopBack and IPv6Any addresses:
                MsgBox(vbCrLf + "IPv6Any: " + IPAddress.IPv6Any.ToString())
                MsgBox("IPv6Loopback: " + IPAddress.IPv6Loopback.ToString())
                MsgBox("IPv6None: " + IPAddress.IPv6None.ToString())
                MsgBox("IsLoopback(IPv6Loopback): " + IPAddress.IsLoopback(IPAddress.IPv6Loopback).ToString())
            End If
            MsgBox("IsLoopback(Loopback): " + IPAddress.IsLoopback(IPAddress.Loopback).ToString())
        Catch exp As Exception
        End Try
    End Sub

    ' A sample that displays the Address-Family, Scope-Id(valid only for
    ' IPv6), and IP addresses
    Private Shared Sub IPAddresses(ByVal server As String)
        Try

            Dim encoding As New ASCIIEncoding

            Dim hostInfo As IPHostEntry = Dns.Resolve(server)

            Dim address As IPAddress
            For Each address In hostInfo.AddressList
                MsgBox("AddressFamily: " + address.AddressFamily.ToString())
                ' ScopeId is valid only for IPv6 addresses
                If address.AddressFamily.ToString() = ProtocolFamily.InterNetworkV6.ToString() Then
                    MsgBox("Scope Id: " + address.ScopeId.ToString())
                End If
                MsgBox("Address: " + address.ToString())

                ' Display the address in bytes
                MsgBox("AddressBytes: ")
                Dim bytes As Byte() = address.GetAddressBytes()
                Dim index As Integer
                For index = 0 To bytes.Length - 1 Step 1
                    Console.Write(CType(bytes(index), Integer))
                Next index
                MsgBox(vbCrLf)
            Next address
        Catch exp As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Sends the session id from the login file to RefreshIdleTime, with the file's computer name
    ''' and user as identity; exceptions are swallowed, and only a service-reported failure shows a
    ''' message.
    ''' </summary>
    Private Sub funRefreshIdletime()
        Dim i As Integer
        Dim dsLoginInfo As New DataSet
        Dim xmlDoc As New XmlDocument
        txtMessage.Text = ""
        Try
            If System.IO.File.Exists(strAppRes & "\" & LoginInfoFileName) Then
                Dim loginfo As New System.IO.FileInfo(LoginInfoFileName)
                funGetLoginInfo()

                strIdentity = CombineXMLIdentity(ComputerName, UserNo, Now)
                strParameter = CombineXMLParameter("sessionid", "SessionID", "String", SessionId, "")
                InXml = CombineXMLRequest(strIdentity, strParameter)
                Using wsInvoke As New wsInvoke.wsInvoke
                    wsInvoke.Url = LocalizeWebService(wsInvoke.Url.ToString)
                    wsInvoke.EnableDecompression = True
                    OutXml = wsInvoke.invokeSrv("wsUSR.RefreshIdleTime", InXml)
                End Using
                xmlDoc.LoadXml(OutXml)
                If chkExecutionSuccess(xmlDoc) Then
                Else
                    MsgBox("Unexpected Error. Refresh Login Information Failed!")
                End If
            End If
            txtMessage.Text = ""
            txtMessage.Text = "Timer2 -Last detect:" & Now.ToLongDateString & " " & Now.ToLongTimeString
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
        Finally
            xmlDoc = Nothing
            If Not IsNothing(dsLoginInfo) Then dsLoginInfo.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the value of the last appSettings add element whose key matches, or "" when none
    ''' matches; load errors are rethrown.
    ''' </summary>
    Private Function GetAppSetting( _
        ByVal key As String) As String
        Dim appConfig As String = Path.Combine( _
            System.AppDomain.CurrentDomain.BaseDirectory, _
            "MESSeries.exe.config")
        Dim strAppPath As String = ""

        Try
            ' For network deployments the config is read from the deployment address with
            ' "/ClickOnce/MESSeries.application" removed, using ActivationUri or else
            ' UpdateLocation, and strAppBase is overwritten with that address.
            If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then
                Dim uri As Uri = IIf(System.Deployment.Application.ApplicationDeployment.CurrentDeployment.ActivationUri Is Nothing, _
        System.Deployment.Application.ApplicationDeployment.CurrentDeployment.UpdateLocation, _
        System.Deployment.Application.ApplicationDeployment.CurrentDeployment.ActivationUri)
                strAppBase = uri.ToString().Replace("/ClickOnce/MESSeries.application", "")
                appConfig = strAppBase & "/MESSeries.exe.config"
            End If

            ' Load the config document
            Dim config As New XmlDocument
            config.Load(appConfig)

            ' Retrieve the specified value
            Dim appValue As XmlAttribute
            For Each childNode As XmlNode In config.SelectNodes("//configuration/appSettings/add")
                If Not childNode.Attributes("key") Is Nothing AndAlso _
                    childNode.Attributes("key").Value = key Then

                    appValue = childNode.Attributes("value")
                    If Not appValue Is Nothing Then strAppPath = appValue.Value
                End If
            Next


        Catch
            Throw
        End Try

        Return strAppPath
    End Function
    '檢查前面是否有同名 AP 已啟動
    Function PrevInstance() As Boolean
        ' UBound above zero means at least two processes share this name, this one included.
        If UBound(Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
