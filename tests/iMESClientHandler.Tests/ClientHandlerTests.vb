Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Xunit

<Collection("MESws")>
Public Class ClientHandlerTests
    Implements IDisposable

    Private ReadOnly Service As Service
    Private ReadOnly Handler As iMESClientHandler.clsClientHnadler
    ''' <summary>
    ''' Texts of the message boxes Watch_Tick has closed, in the order they were seen.
    ''' </summary>
    Private ReadOnly Shown As New List(Of String)
    ''' <summary>
    ''' A WinForms timer: it ticks only while a message loop runs on this thread, as in Pump or a
    ''' modal dialog.
    ''' </summary>
    Private WithEvents Watch As New System.Windows.Forms.Timer With {.Interval = 100}

    Public Sub New(service As Service)
        Me.Service = service
        ' A new GUID per test supplies the session id and a computer name of "PC-" plus its first
        ' 6 characters, so the rows in the shared database stay apart.
        Dim session As String = Guid.NewGuid().ToString("N")
        Handler = New iMESClientHandler.clsClientHnadler With {.UserNo = "U010", .ComputerName = "PC-" & session.Substring(0, 6),
            .SessionID = session, .MESWebServiceHost = service.HostName}
        ' The auto log-out's own settings: a second test host is no second instance, and a short check period.
        File.WriteAllText(Path.Combine(System.Windows.Forms.Application.StartupPath, "winAutoLogOut.dll.config"),
            "<configuration><appSettings><add key=""NoSID"" value=""true""/><add key=""TimeInterval"" value=""200""/></appSettings></configuration>")
        Watch.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Watch.Dispose()
        ' Removes the login XML file this handler wrote, even after a failed test.
        Handler.DeleteLoginXmlFile()
    End Sub

    ''' <summary>Notes the text of each message box and closes it, as a user would.</summary>
    Private Sub Watch_Tick(sender As Object, e As EventArgs) Handles Watch.Tick
        ' ToList takes a snapshot, so forms that close during the loop do not change the
        ' collection being walked.
        For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList()
            If f.Modal Then
                ' Every modal form open at a tick must have a private msgbox_text field.
                Shown.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                ' Setting DialogResult ends the modal form's ShowDialog, just as pressing OK
                ' would.
                f.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs the message loop for the given time, so this thread's timers fire: Watch and the auto
    ''' log-out's own.
    ''' </summary>
    Private Sub Pump(seconds As Double)
        Dim until As Date = Date.Now.AddSeconds(seconds)
        Do While Date.Now < until
            System.Windows.Forms.Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    Private Sub AddSession(computerName As String)
        ' The idle time is set one hour in the past, so a later value within one minute of now
        ' shows that the auto log-out refreshed it.
        Service.Sql("INSERT INTO tblLoginInfo (SessionID, UserNo, ComputerName, LoginTime, R_IdleTime) VALUES (@p0, @p1, @p2, now(), now() - interval '1 hour')",
                    Handler.SessionID, Handler.UserNo, computerName)
    End Sub

    <Fact>
    Public Sub The_login_file_is_written_updated_and_removed_and_the_login_logged()
        Handler.WriteLoginInfo()
        ' The file name carries this process's id and lies in the test output folder.
        Dim file As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "logininfo." & Process.GetCurrentProcess().Id & ".xml")
        Dim doc = XDocument.Load(file)
        Assert.Equal(Handler.SessionID, doc.Root.Element("sessionid").Value)
        Assert.Equal("U010", doc.Root.Element("userno").Value)
        Assert.Equal("login", Service.Sql("SELECT Description FROM tblSYSEventLog WHERE KeyField = 'SessionID' AND KeyValue = @p0", Handler.SessionID))

        Handler.UpdateLoginInfo()
        ' After UpdateLoginInfo, the file's logout element must read "true".
        Assert.Equal("true", XDocument.Load(file).Root.Element("logout").Value)
        Handler.RemoveLoginInfo()
        Assert.False(IO.File.Exists(file))
    End Sub

    <Fact>
    Public Sub The_auto_log_out_stays_quiet_for_its_session_refreshes_the_idle_time_and_warns_when_it_is_lost()
        AddSession(Handler.ComputerName)
        Handler.WriteLoginInfo()
        ' 009 reads the login file in the program's folder (Application.StartupPath), where 010 writes it for MESSeries;
        ' the test host's program folder is another, so the file is put there too.
        Dim name As String = "logininfo." & Process.GetCurrentProcess().Id & ".xml"
        Dim readByAutoLogOut As String = Path.Combine(System.Windows.Forms.Application.StartupPath, name)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), readByAutoLogOut, True)
        Handler.StartAutoLogout()
        Dim form = System.Windows.Forms.Application.OpenForms.OfType(Of winAutoLogOut.AutoLogOut)().Single()
        ' The idle-time refresh runs every five minutes; here sooner.
        CType(form.GetType().GetProperty("Timer2", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), System.Windows.Forms.Timer).Interval = 300
        Pump(2)
        Assert.Empty(Shown)
        ' True only if the one-hour-old idle time has been moved to within the last minute.
        Assert.True(CBool(Service.Sql("SELECT R_IdleTime > now() - interval '1 minute' FROM tblLoginInfo WHERE SessionID = @p0", Handler.SessionID)))

        ' Another computer takes the session over.
        Service.Sql("UPDATE tblLoginInfo SET UserNo = 'OTHER' WHERE SessionID = @p0", Handler.SessionID)
        ' Once UserNo no longer matches, the next check within 1.5 s must show the mismatch
        ' message.
        Pump(1.5)
        Assert.Contains(Shown, Function(m) m.Contains("Error ComputerName, UserNo Or SessionID"))

        ' The session is deleted on the server.
        Service.Sql("DELETE FROM tblLoginInfo WHERE SessionID = @p0", Handler.SessionID)
        ' Cleared here, so only messages that follow the deletion are counted.
        Shown.Clear()
        Pump(1.5)
        Assert.NotEmpty(Shown)

        Handler.KillAutologout()
        Assert.Empty(System.Windows.Forms.Application.OpenForms.OfType(Of winAutoLogOut.AutoLogOut)())
        File.Delete(readByAutoLogOut)
    End Sub

    <Fact>
    Public Sub A_module_starts_with_its_arguments_and_quitting_waits_for_it_then_clears_the_session()
        ' A module program that records its arguments and runs for two seconds.
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "winTST.exe")
        Dim args As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "winTST.args")
        ' Compiles, at test time, a small program that writes its arguments joined by "|" to
        ' winTST.args and then sleeps 2 s.
        Dim result = New Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromSource(
            New CodeDom.Compiler.CompilerParameters With {.GenerateExecutable = True, .OutputAssembly = exe},
            "class P { static void Main(string[] a) { System.IO.File.WriteAllText(@""" & args & """, string.Join(""|"", a)); System.Threading.Thread.Sleep(2000); } }")
        Assert.Empty(result.Errors)
        AddSession(Handler.ComputerName)
        Handler.WriteLoginInfo()
        Handler.StartAutoLogout()

        ' The arguments map in order onto /LVL, /PWD, /UNA, /UID and /LAN in the check below; the
        ' /TSM value is not compared.
        Handler.ShellStart("winTST", "9", "pw", "Tester", "U010", "en", Service.HostName)
        Pump(1)
        ' One second in, the module is still running, so quitting must be refused with a message
        ' about it.
        Assert.False(Handler.SystemQuit())
        Assert.Contains(Shown, Function(m) m.Contains("Other Module"))
        ' After 2.5 s more, the 2 s module has ended and written its arguments.
        Pump(2.5)
        Assert.StartsWith("/LVL:9|/PWD:pw|/UNA:Tester|/UID:U010|/LAN:en|/TSM:", IO.File.ReadAllText(args))

        Assert.True(Handler.SystemQuit())
        ' A successful quit must delete the session row, close the auto log-out form and log
        ' "exit".
        Assert.Equal(0L, Service.Sql("SELECT count(*) FROM tblLoginInfo WHERE SessionID = @p0", Handler.SessionID))
        Assert.Empty(System.Windows.Forms.Application.OpenForms.OfType(Of winAutoLogOut.AutoLogOut)())
        Assert.Equal("exit", Service.Sql("SELECT Description FROM tblSYSEventLog WHERE KeyValue = @p0 AND Description = 'exit'", Handler.SessionID))
        IO.File.Delete(exe)
        IO.File.Delete(args)
    End Sub

End Class
