Imports System.Linq
Imports System.Xml
Imports System.IO
Imports System.Windows.Forms
Imports System.Text
Imports System.IO.Path
Imports System.Threading.Thread
Imports System.Reflection
Imports System.Net.Sockets
Imports System.Net.Dns
Imports System.Net
Imports winAutoLogOut

Public Class clsClientHnadler
    ''' <summary>
    ''' Folder where ShellStart looks for "&lt;name&gt;.exe". CheckModuleProcess treats a value
    ''' whose first four characters are "http" as a case where no local process check is done.
    ''' </summary>
    Private _AppBase As String = System.AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' Folder that holds this process's login info file (see GetLoginInfoFileSource). It defaults
    ''' to the application's base directory, the same as AppBase.
    ''' </summary>
    Private _AppRes As String = System.AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' The literal text "Null" marks an unset value here and in the next two fields. SystemQuit and
    ''' AddEventlog compare SessionID against that text, not against Nothing.
    ''' </summary>
    Private _UserNo As String = "Null"
    Private _ComputerName As String = "Null"
    Private _SessionID As String = "Null"
    ''' <summary>
    ''' Both web service calls in this class (the event log and login clearing) are sent to
    ''' MESWebServiceHost, which StartAutoLogout also hands to the auto-logout form.
    ''' </summary>
    Private _MESWebServiceHost As String = "localhost/MESws"
    Private _CUSWebServiceHost As String = "localhost/MESws"
    Private _SFCWebServiceHost As String = "localhost/SFCws"
    Private _ERPWebServiceHost As String = "localhost/ERPws"
    Private _SettingMode As String = "Null"
    Private _EnableSSL As Boolean = False

    Dim oAutoLogout As AutoLogOut
    ''' <summary>
    ''' Scratch fields shared by AddEventlog and ClearLoginInfo, so each call overwrites the request
    ''' and response text left by the previous one.
    ''' </summary>
    Dim strInXml, strOutXml, strIdentity, strParameter, UpdateUrl, strFilePath As String
    Const AUTOLOGOUT As String = "winAutoLogOut"
    ''' <summary>
    ''' Format string for the login info file name, filled with the current process id: process 4312
    ''' gives "logininfo.4312.xml". Each running client instance therefore keeps its own file.
    ''' </summary>
    Private sLoginInfoFile As String = "logininfo.{0}.xml"
    Dim aModuleName() As String = {"winISSUE", "winSYS", "WinUSR", "winENT", _
                                   "winEQP", "winMTL", "winOP", "winPRD", _
                                    "winPRS", "winQC", "winSMD", "winEMS", _
                                    "winINV", "winOE", "winPM", "winRPT", _
                                    "winSPC", "winWIP", "winDT", "winAUT", _
                                    "winMSA", "winIEW"}
    ''' <summary>
    ''' Processes launched by ShellStart. Entries are added but never removed, so exited modules
    ''' stay in the list, and CheckModuleProcess and SystemQuit walk all of them.
    ''' </summary>
    Dim alStartProcess As New System.Collections.ArrayList

    Public Property AppBase() As String
        Get
            Return _AppBase
        End Get
        Set(ByVal value As String)
            _AppBase = value
        End Set
    End Property

    Public Property AppRes() As String
        Get
            Return _AppRes
        End Get
        Set(ByVal value As String)
            _AppRes = value
        End Set
    End Property

    Public Property UserNo() As String
        Get
            Return _UserNo
        End Get
        Set(ByVal value As String)
            _UserNo = value
        End Set
    End Property

    Public Property ComputerName() As String
        Get
            Return _ComputerName
        End Get
        Set(ByVal value As String)
            _ComputerName = value
        End Set
    End Property


    Public Property SessionID() As String
        Get
            Return _SessionID
        End Get
        Set(ByVal value As String)
            _SessionID = value
        End Set
    End Property

    Public Property MESWebServiceHost() As String
        Get
            Return _MESWebServiceHost
        End Get
        Set(ByVal value As String)
            _MESWebServiceHost = value
        End Set
    End Property

    Public Property CUSWebServiceHost() As String
        Get
            Return _CUSWebServiceHost
        End Get
        Set(ByVal value As String)
            _CUSWebServiceHost = value
        End Set
    End Property

    Public Property SFCWebServiceHost() As String
        Get
            Return _SFCWebServiceHost
        End Get
        Set(ByVal value As String)
            _SFCWebServiceHost = value
        End Set
    End Property

    Public Property ERPWebServiceHost() As String
        Get
            Return _ERPWebServiceHost
        End Get
        Set(ByVal value As String)
            _ERPWebServiceHost = value
        End Set
    End Property

    Public Property SettingMode() As String
        Get
            Return _SettingMode
        End Get
        Set(ByVal value As String)
            _SettingMode = value
        End Set
    End Property

    Public Property EnableSSL() As Boolean
        Get
            Return _EnableSSL
        End Get
        Set(ByVal value As Boolean)
            _EnableSSL = value
        End Set
    End Property

    ''' <summary>
    ''' Looks for an OS process named "winAutoLogOut" (matched by process name, without ".exe") and
    ''' returns True when at least one is running.
    ''' </summary>
    Public Function CheckAutoLogout() As Boolean
        Dim plist() As Process
        plist = System.Diagnostics.Process.GetProcessesByName(AUTOLOGOUT)
        If Not plist.Length < 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Creates the auto-logout form inside this process, copies the MES host and SSL flag into it,
    ''' then shows it minimized and hides it. It stays alive without being visible until
    ''' KillAutologout disposes it.
    ''' </summary>
    Public Sub StartAutoLogout()
        oAutoLogout = New AutoLogOut
        oAutoLogout.MESWebServiceHost = MESWebServiceHost
        oAutoLogout.EnableSSL = EnableSSL
        oAutoLogout.WindowState = FormWindowState.Minimized
        oAutoLogout.Show()
        oAutoLogout.Visible = False
    End Sub

    ''' <summary>
    ''' Expects StartAutoLogout to have run first; with no form created, oAutoLogout is Nothing and
    ''' the Dispose call throws.
    ''' </summary>
    Public Sub KillAutologout()
        oAutoLogout.Dispose()
        oAutoLogout = Nothing
    End Sub

    ''' <summary>
    ''' Sends a description to the "wsSYS.AddEventLog" service, tagged with the computer name, user
    ''' number and the current time. If the service reports failure, it throws with the system and
    ''' MES messages joined by a carriage return, and any other error is rethrown to the caller.
    ''' </summary>
    Public Sub AddEventlog(ByVal Description As String, Optional ByVal KeyField As String = "Null", Optional ByVal KeyValue As String = "Null")

        Dim xmlResponse As System.Xml.XmlDocument
        Try
            strIdentity = CombineXMLIdentity(ComputerName, UserNo, Now)
            strParameter = CombineXMLParameter("description", "Description", "String", Description)

            ' The key pair sent is always "SessionID" plus this handler's SessionID, whatever the
            ' caller passed. The pair is left out only when SessionID is still the "Null" marker.
            KeyField = "SessionID"
            If Not KeyField = "Null" Then
                strParameter &= CombineXMLParameter("keyfield", "KeyField", "String", KeyField)
            End If
            KeyValue = SessionID
            If Not KeyValue = "Null" Then
                strParameter &= CombineXMLParameter("keyvalue", "KeyValue", "String", KeyValue)
            End If
            strInXml = CombineXMLRequest(strIdentity, strParameter)
            Using service As New wsInvoke.wsInvoke
                ' The proxy's default URL is rewritten to point at MESWebServiceHost, using https
                ' or not according to EnableSSL, before the call is made.
                service.Url = LocalizeWebService(service.Url.ToString, MESWebServiceHost, EnableSSL)
                service.EnableDecompression = True
                strOutXml = service.invokeSrv("wsSYS.AddEventLog", strInXml)
            End Using
            xmlResponse = New System.Xml.XmlDocument
            xmlResponse.LoadXml(strOutXml)

            If Not chkExecutionSuccess(xmlResponse) Then
                Throw New Exception(GetExceptionSysMsg(xmlResponse) & vbCr & GetExceptionMesMsg(xmlResponse))
            End If

        Catch ex As Exception
            Throw ex

        Finally
            If Not xmlResponse Is Nothing Then
                xmlResponse = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Refuses to quit, with a message box and a False result, while any module started by
    ''' ShellStart is still running.
    ''' </summary>
    Public Function SystemQuit() As Boolean
        Dim bResult As Boolean = True
        If CheckModuleProcess() Then
            MsgBox("You Can't Exit System Before The Other Module be Terminated!")
            bResult = False
        Else
            ' Close only releases this object's handle to each process; it does not end the
            ' process, and by this point none is running.
            For Each tempProcess As Process In alStartProcess
                tempProcess.Close()
            Next
            ' Server-side cleanup is done only for a logged-in session. The steps share one Try
            ' whose errors are ignored, so the first failing step skips the rest, yet the result
            ' stays True. For example, KillAutologout on a never-started form throws, and the
            ' "exit" event is then not logged.
            If Not SessionID = "Null" Then

                Try
                    ClearLoginInfo()
                    DeleteLoginXmlFile()
                    KillAutologout()
                    AddEventlog("exit")
                Catch ex As Exception
                End Try

            End If
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Launches AppBase\ExeFilename.exe with the login context as command-line switches and records
    ''' the process for CheckModuleProcess. It throws before launching anything if the file does not
    ''' exist.
    ''' </summary>
    Public Sub ShellStart(ByVal ExeFilename As String, _
                         ByVal UserLevel As String, _
                         ByVal Password As String, _
                         ByVal UserName As String, _
                         ByVal UserNo As String, _
                         ByVal LanguageMode As String, _
                         ByVal WSHost As String, _
                         Optional ByVal CUSHost As String = "Null", _
                         Optional ByVal Environment As String = "Null", _
                         Optional ByVal SFCHost As String = "Null", _
                         Optional ByVal ERPHost As String = "Null", _
                         Optional ByVal EnableSSL As Boolean = False)
        Dim filename As String, Arguments As String, TimeStampMD5 As String
        Dim start As System.Diagnostics.Process

        filename = AppBase & "\" & ExeFilename & ".exe"

        If Not System.IO.File.Exists(filename) Then
            Throw New Exception("Executing File Not Found!")
        Else
            ' The switches are "/XXX:value" separated by single spaces, with a leading space. /TSM
            ' carries the current time as text, reversed, encoded as ASCII and then Base64. /SSL
            ' receives the Boolean as "True" or "False".
            Arguments = " " & "/LVL:" & UserLevel & " " & _
                        "/PWD:" & Password & " " & _
                        "/UNA:" & UserName & " " & _
                        "/UID:" & UserNo & " " & _
                        "/LAN:" & LanguageMode & " " & _
                        "/TSM:" & Convert.ToBase64String(Encoding.ASCII.GetBytes(StrReverse(Convert.ToString(Now)))) & " " & _
                        "/WSH:" & WSHost & " " & _
                        "/CSH:" & CUSHost & " " & _
                        "/ENV:" & Environment & " " & _
                        "/SSH:" & SFCHost & " " & _
                        "/ESH:" & ERPHost & " " & _
                        "/SSL:" & EnableSSL

            start = New System.Diagnostics.Process
            start.StartInfo.FileName = filename
            start.StartInfo.Arguments = Arguments
            start.Start()

            alStartProcess.Add(start)
        End If

    End Sub

    ''' <summary>
    ''' Asks the MES service to clear the server-side login record for SessionID. An unsuccessful
    ''' response and any exception are both absorbed, so callers cannot tell whether clearing
    ''' worked.
    ''' </summary>
    Public Sub ClearLoginInfo()
        Const ThisMethod As String = "clsClientHandler.ClearLoginInfo(), Trace Information:{0}"
        Dim xmlResponse As XmlDocument
        Dim xmlNode As XmlNode
        Dim oInfoFromXml As String

        xmlResponse = New XmlDocument
        Try
            strIdentity = CombineXMLIdentity(ComputerName, UserNo, Now)

            strParameter = CombineXMLParameter("sessionid", "SessionID", "String", SessionID)

            strInXml = CombineXMLRequest(strIdentity, strParameter)

            Using service As New wsInvoke.wsInvoke
                service.Url = LocalizeWebService(service.Url.ToString, MESWebServiceHost, EnableSSL)

                service.EnableDecompression = True
                strOutXml = service.invokeSrv("wsUSR.ClearLofinInfo", strInXml)
            End Using

            xmlResponse.LoadXml(strOutXml)
            If Not chkExecutionSuccess(xmlResponse) Then
                Exit Sub
            End If

        Catch ex As Exception
        Finally
            If Not xmlResponse Is Nothing Then
                xmlResponse = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Deletes this process's login info file if it exists; it does nothing when there is no file.
    ''' </summary>
    Public Sub RemoveLoginInfo()
        Dim LoginInfoFileSource As String

        LoginInfoFileSource = GetLoginInfoFileSource()
        If System.IO.File.Exists(LoginInfoFileSource) Then
            System.IO.File.Delete(LoginInfoFileSource)
        End If
    End Sub

    ''' <summary>
    ''' Marks the login info file as logged out by appending &lt;logout&gt;true&lt;/logout&gt;. It
    ''' returns silently when the file is missing, and each repeated call appends another logout
    ''' element.
    ''' </summary>
    Public Sub UpdateLoginInfo()
        Dim xmlLoginInfo As System.Xml.XmlDocument
        Dim xmlLoginInfoNode As System.Xml.XmlElement

        Dim newElm As XmlElement
        Dim LoginInfoFileSource As String

        xmlLoginInfo = New System.Xml.XmlDocument

        LoginInfoFileSource = GetLoginInfoFileSource()
        If Not System.IO.File.Exists(LoginInfoFileSource) Then
            Exit Sub
        End If
        xmlLoginInfo.Load(LoginInfoFileSource)

        ' Only the first "logininfo" element gets the new child. WriteLoginInfo creates exactly
        ' one such element as the root.
        xmlLoginInfoNode = xmlLoginInfo.GetElementsByTagName("logininfo").Item(0)

        newElm = xmlLoginInfo.CreateElement("logout")
        newElm.InnerText = "true"
        xmlLoginInfoNode.AppendChild(newElm)

        xmlLoginInfo.Save(LoginInfoFileSource)

        xmlLoginInfo = Nothing
    End Sub

    ''' <summary>
    ''' Logs a "login" event, then replaces the login info file with a fresh document holding
    ''' userno, computername and sessionid under a logininfo root.
    ''' </summary>
    Public Sub WriteLoginInfo()
        Dim xmlLoginInfo As System.Xml.XmlDocument
        Dim newElm As XmlElement
        Dim xmlNode As XmlNode
        Dim LoginInfoFileSource As String
        Try
            ' The event is sent first: if the service call fails, the exception propagates and the
            ' old file is neither removed nor replaced.
            AddEventlog("login")

            ' Removing the old file first means the Save below always writes a new document rather
            ' than one built on previous content.
            RemoveLoginInfo()

            xmlLoginInfo = New System.Xml.XmlDocument

            ' The declaration is inserted while the document is still empty, so it ends up before
            ' the logininfo root appended later.
            xmlNode = xmlLoginInfo.CreateXmlDeclaration("1.0", Nothing, Nothing)
            xmlLoginInfo.InsertBefore(xmlNode, xmlLoginInfo.DocumentElement)

            newElm = xmlLoginInfo.CreateElement("logininfo")

            xmlNode = xmlLoginInfo.CreateElement("userno")
            xmlNode.InnerText = UserNo
            newElm.AppendChild(xmlNode)

            xmlNode = xmlLoginInfo.CreateElement("computername")
            xmlNode.InnerText = ComputerName
            newElm.AppendChild(xmlNode)

            xmlNode = xmlLoginInfo.CreateElement("sessionid")
            xmlNode.InnerText = SessionID
            newElm.AppendChild(xmlNode)

            xmlLoginInfo.AppendChild(newElm)
            xmlLoginInfo.Save(GetLoginInfoFileSource())

        Catch ex As Exception
            Throw ex
        Finally
            If Not xmlLoginInfo Is Nothing Then
                xmlLoginInfo = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Combines AppRes and the per-process file name, e.g. AppRes "C:\App" with process 4312 gives
    ''' "C:\App\logininfo.4312.xml". An empty AppRes leaves a bare file name, which resolves against
    ''' the current directory.
    ''' </summary>
    Private Function GetLoginInfoFileSource() As String
        GetLoginInfoFileSource = String.Format(sLoginInfoFile, Process.GetCurrentProcess.Id)
        If Not AppRes = "" Then
            GetLoginInfoFileSource = AppRes & "\" & GetLoginInfoFileSource
        Else
            GetLoginInfoFileSource = AppRes & GetLoginInfoFileSource
        End If
    End Function

    Public Sub DeleteLoginXmlFile()
        Dim LoginInfoFileSource As String

        LoginInfoFileSource = GetLoginInfoFileSource()
        If System.IO.File.Exists(LoginInfoFileSource) Then
            System.IO.File.Delete(LoginInfoFileSource)
        End If
    End Sub

    Public Function GetProcessSessionID() As Integer
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True as soon as any process started by ShellStart has not exited, and False
    ''' otherwise. When AppBase starts with "http", nothing is checked and the result is False.
    ''' </summary>
    Public Function CheckModuleProcess() As Boolean

        Dim Result As Boolean = False

        If Mid(AppBase, 1, 4) = "http" Then

        Else

            Try
                For Each tempProcess As Process In alStartProcess
                    ' HasExited can throw for a process object that no longer refers to a started
                    ' process. Such errors are wrapped with a message that includes the original
                    ' text.
                    If Not tempProcess.HasExited Then
                        Result = True
                        Exit For
                    End If
                Next
            Catch ex As Exception
                Throw New Exception("Unexpected Error. check module is running or not fail," & ex.Message)
            End Try

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Reports whether the given process has a loaded module named "MESSERIES.EXE", compared in
    ''' upper case. Reading Modules can fail, for instance without rights to the target process, and
    ''' that exception is rethrown.
    ''' </summary>
    Private Function ChkMESSeriesModuleInProcess(ByVal process As Process) As Boolean
        Dim bResult As Boolean = False
        Dim strModuleName As String
        Dim tempModuleCollection As ProcessModuleCollection
        Dim totalModules As Integer
        strModuleName = "MESSERIES.EXE"
        Try
            tempModuleCollection = process.Modules
            For totalModules = 0 To tempModuleCollection.Count - 1
                If tempModuleCollection.Item(totalModules).ModuleName.ToUpper = strModuleName Then
                    bResult = True
                    Exit For
                End If
            Next
            Return bResult
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function PrevInstance() As String
        Return False
    End Function

    Private Function IsPrevInstance_(ByVal ProcessName As String) As Boolean
        Return Nothing
    End Function

    ''' <summary>
    ''' Resolves this machine's host name and returns the text of the first address in the list,
    ''' which may be IPv4 or IPv6 depending on resolver order. It returns Nothing when the list is
    ''' empty.
    ''' </summary>
    Public Function getIpAddress() As String
        Dim host As IPHostEntry = Nothing
        Dim ip As IPAddress
        Dim ipAddress As String = Nothing
        Dim strHostName As String = Nothing
        strHostName = Dns.GetHostName()
        host = Dns.Resolve(strHostName)
        For Each ip In host.AddressList
            ipAddress = ip.ToString
            Exit For
        Next ip
        Return ipAddress
    End Function
End Class
