Imports System.IO
Imports Xunit

<Collection("MESws")>
Public Class ProgramTests
    Inherits ClientTest

    Public Sub New(service As Service)
        MyBase.New(service)
    End Sub

    <Fact>
    Public Sub The_program_writes_the_login_file_runs_the_auto_log_out_opens_the_screen_from_its_menu_and_clears_the_session_on_exit()
        AddChart("A", 0, 3, {10.5D, 9.5D, 10.3D, 10D, 9.7D}, {Nothing, Nothing, 10.17D, 10D, 9.83D}, {Nothing, Nothing, 0.5D, 0.2D, 0D}, {10D, 10.1D, 9.9D})
        Measure("A", 0, 3, 1, 10D, 10.05D, 9.95D)
        WriteMeasurement()
        ' The auto log-out's own settings: the test host is no second MESSeries, and a short check period.
        File.WriteAllText(Path.Combine(System.Windows.Forms.Application.StartupPath, "winAutoLogOut.dll.config"),
            "<configuration><appSettings><add key=""NoSID"" value=""true""/><add key=""TimeInterval"" value=""300""/></appSettings></configuration>")

        Dim main As New MESSeries.frmMain
        Try
            main.Show()
            Dim session As String = main.Client.SessionID
            Dim login As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "logininfo." & Process.GetCurrentProcess().Id & ".xml")
            Assert.Equal(session, XDocument.Load(login).Root.Element("sessionid").Value)
            Assert.Equal("TMSUSER", XDocument.Load(login).Root.Element("userno").Value)
            Assert.Equal("login", Service.Sql("SELECT Description FROM tblSYSEventLog WHERE KeyValue = @p0 AND Description = 'login'", session))

            ' The auto log-out checks the session on the server; only a licensed login registers it, so it warns.
            Pump(1.5)
            Assert.Contains(Shown, Function(m) m.Contains("(DBNull)"))

            main.mnuOnlineControlChart.PerformClick()
            Dim opened = System.Windows.Forms.Application.OpenForms.OfType(Of MESSeries.frmOnlineControlChart)().Single()
            Assert.Equal({Key & "A", "Pass"}, {opened.Results.Items(0).Text, opened.Results.Items(0).SubItems(1).Text})

            main.Close()
            Assert.False(File.Exists(login))
            Assert.Empty(System.Windows.Forms.Application.OpenForms.OfType(Of winAutoLogOut.AutoLogOut)())
            Assert.Equal("exit", Service.Sql("SELECT Description FROM tblSYSEventLog WHERE KeyValue = @p0 AND Description = 'exit'", session))
        Finally
            If Not main.IsDisposed Then main.Close()
            main.Dispose()
        End Try
    End Sub
End Class
