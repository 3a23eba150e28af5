Imports System.IO
Imports Xunit

<Collection("MESws")>
Public Class ProgramTests
    Inherits ClientTest

    ''' <summary>
    ''' The Service instance is the one shared by every class in the "MESws" collection, and it is
    ''' passed on unchanged to ClientTest.
    ''' </summary>
    Public Sub New(service As Service)
        MyBase.New(service)
    End Sub

    <Fact>
    Public Sub The_menu_opens_the_screen_from_the_measurement_file_or_says_it_is_missing_and_File_Exit_closes_the_program()
        AddChart("A", 0, 3, {10.5D, 9.5D, 10.3D, 10D, 9.7D}, {Nothing, Nothing, 10.17D, 10D, 9.83D}, {Nothing, Nothing, 0.5D, 0.2D, 0D}, {10D, 10.1D, 9.9D})
        Measure("A", 0, 3, 1, 10D, 10.05D, 9.95D)
        WriteMeasurement()
        ' The auto log-out's own settings: the test host is no second MESSeries, and a short check period.
        File.WriteAllText(Path.Combine(System.Windows.Forms.Application.StartupPath, "winAutoLogOut.dll.config"),
            "<configuration><appSettings><add key=""NoSID"" value=""true""/><add key=""TimeInterval"" value=""300""/></appSettings></configuration>")

        Dim main As New MESSeries.frmMain
        Try
            main.Show()
            ' Pointing InputFile at a name with ".missing" appended makes the menu click fail
            ' first. The test expects a shown message that names that file and no chart form
            ' opened.
            MESSeries.modMain.InputFile = InputFile & ".missing"
            main.mnuOnlineControlChart.PerformClick()
            Assert.Contains(Shown, Function(m) m.Contains(".missing"))
            Assert.Empty(System.Windows.Forms.Application.OpenForms.OfType(Of MESSeries.frmOnlineControlChart)())

            ' With InputFile restored, the same click must open exactly one chart form, whose
            ' first result row reads Key & "A" with "Pass".
            MESSeries.modMain.InputFile = InputFile
            main.mnuOnlineControlChart.PerformClick()
            Dim opened = System.Windows.Forms.Application.OpenForms.OfType(Of MESSeries.frmOnlineControlChart)().Single()
            Assert.Equal({Key & "A", "Pass"}, {opened.Results.Items(0).Text, opened.Results.Items(0).SubItems(1).Text})

            ' File > Exit must dispose the main form and also leave no AutoLogOut form open.
            main.mnuExit.PerformClick()
            Assert.True(main.IsDisposed)
            Assert.Empty(System.Windows.Forms.Application.OpenForms.OfType(Of winAutoLogOut.AutoLogOut)())
        Finally
            ' Close runs only if Exit did not already dispose the form, so a failed assertion
            ' still leaves no window open for the next test.
            If Not main.IsDisposed Then main.Close()
            main.Dispose()
        End Try
    End Sub
End Class
