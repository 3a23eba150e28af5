Imports System.IO
Imports COM_Kit
Imports Npgsql
Imports obraNix
Imports Xunit

''' <summary>A screen whose grid shows a table the IssueState change works on; reloaded by the control after a change.</summary>
Public Class frmObraNixIssue
    Inherits Form

    ''' <summary>
    ''' Set by the test after Show returns. During the first Load it is still Nothing, so the
    ''' handler finds the control among the form's controls.
    ''' </summary>
    Public Grid As obraNixControl
    Public TableName As String
    ''' <summary>
    ''' Counts Load runs: the first Show is one, and each reload by the control after a change adds
    ''' one.
    ''' </summary>
    Public Loads As Integer

    Private Sub frmObraNixIssue_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Loads += 1
        If Grid Is Nothing Then Grid = Controls.OfType(Of obraNixControl)().First()
        ' Ordering by ItemNo keeps grid rows 0, 1 and 2 as PO1, PO2 and PO3 on every load.
        Grid.obraNix.DataSource = IssueStateTests.Rows("Select ItemNo, Qty, IssueState From " & TableName & " Order By ItemNo")
    End Sub
End Class

Public Class IssueStateTests
    Implements IDisposable

    Private Const Conn As String = "Host=127.0.0.1;Port=5432;Database=mes;Username=mes;Password=mes"
    Private ReadOnly h As New Host()
    ''' <summary>
    ''' A per-test tag used as the table suffix, the user number and the parameter type, so that
    ''' cleanup removes only this test's rows.
    ''' </summary>
    Private ReadOnly key As String = "obn" & Guid.NewGuid().ToString("N").Substring(0, 10)

    Public Sub Dispose() Implements IDisposable.Dispose
        h.Dispose()
    End Sub

    ''' <summary>
    ''' Opens a fresh connection per call and binds values to $1, $2 and so on in the order given.
    ''' Statements that return no rows are run through it too.
    ''' </summary>
    Public Shared Function Rows(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
        Using cn As New NpgsqlConnection(Conn)
            cn.Open()
            Using cmd As New NpgsqlCommand(sql, cn)
                For Each v In values
                    cmd.Parameters.Add(New NpgsqlParameter With {.Value = v})
                Next
                Dim dt As New DataTable()
                Using r = cmd.ExecuteReader()
                    dt.Load(r)
                End Using
                Return dt
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The context menu is opened before the item's Available is read, so the result is the state a
    ''' user would meet, and it is closed again afterwards.
    ''' </summary>
    Private Shared Function Visible(ByVal g As obraNixControl) As Boolean
        Dim menu = g.obraNix.ContextMenuStrip
        menu.Show(g.obraNix, New Point(5, 5))
        Dim shown = Host.Part(Of ToolStripMenuItem)(g, "mitIssueStateChange").Available
        menu.Close()
        Return shown
    End Function

    <Fact>
    Public Sub MenuOfADataTableWithoutAnIssueStateColumnStaysHidden()
        ' Host.Items has no IssueState column.
        Assert.False(Visible(h.Show(Host.Items())))
    End Sub

    <Fact>
    Public Sub GotFocusReachesTheHost()
        Dim g = h.Show(Host.Items())
        Dim got As EventArgs = Nothing
        AddHandler g.obraNix_GotFocus, Sub(s As Object, e As EventArgs) got = e
        ' Raises GotFocus on the inner grid; the host should receive the very same EventArgs
        ' instance.
        GetType(Control).GetMethod("OnGotFocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g.obraNix, New Object() {EventArgs.Empty})
        Assert.Same(EventArgs.Empty, got)
    End Sub

    <Fact>
    Public Sub IssueStateChangeGoesToTheServiceForTheSelectedRowsOfAnAllowedUser()
        Dim service As New Service()
        ' LocalizeWebService reads the host from MESSeries.exe.config beside the program
        Dim config = Path.Combine(Application.StartupPath, "MESSeries.exe.config")
        Dim table = "t_" & key
        Try
            ' Points the configuration at the service's host name.
            File.WriteAllText(config, "<configuration><Environment><Production MesWebServiceHost=""" & service.HostName & """ /></Environment></configuration>")
            ' PO1 and PO2 start with IssueState 2, PO3 with 1. The form row links frmObraNixIssue
            ' to this table, and the group row makes the user key an issue-state editor.
            Rows("Create Table " & table & " (ItemNo varchar(50), Qty integer, IssueState integer)")
            Rows("Insert Into " & table & " Values ('PO1', 5, 2), ('PO2', 6, 2), ('PO3', 7, 1)")
            Rows("Delete From tblSYSIssueStateForm Where FormName = 'frmObraNixIssue'")
            Rows("Insert Into tblSYSIssueStateForm (FormName, TableName) Values ('frmObraNixIssue', $1)", table)
            Rows("Insert Into tblUSRUserGroup (UserNo, GroupNo, GroupType) Values ($1, 'ISSUESTATEEDITORS', 0)", key)
            ' The parameter is added only if it is missing, tagged with the key so that the
            ' Finally block removes only a row this test added.
            If Rows("Select * From tblSYSParameter Where ParameterNo = 'UltraGridIssueControl'").Rows.Count = 0 Then
                Rows("Insert Into tblSYSParameter (ParameterType, ParameterNo, ParameterValue) Values ($1, 'UltraGridIssueControl', '1')", key)
            End If
            clsGlobalVariables.gComputerName = "TWS-PC"

            ' The user key plus "X" is in no group, so the item stays hidden even though the table
            ' has IssueState.
            Dim other = h.Show(Rows("Select ItemNo, Qty, IssueState From " & table), key & "X")
            Assert.False(Visible(other))

            Dim f As New frmObraNixIssue With {.Name = "frmObraNixIssue", .TableName = table}
            ' No source is given, so the form's Load binds the table; the form's name matches the
            ' registered form row.
            f.Grid = h.Show(Nothing, key, f)
            Dim g = f.Grid
            Assert.True(Visible(g))
            ' Active row PO1 plus selected row PO2: both go from 2 to 0, while PO3 keeps 1.
            g.obraNix.ActiveRow = g.obraNix.Rows(0)
            g.obraNix.Rows(1).Selected = True
            Host.Menu(g, "mitIssueStateChange")

            Assert.Equal({"PO1:0", "PO2:0", "PO3:1"}, Rows("Select ItemNo, IssueState From " & table & " Order By ItemNo").Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString() & ":" & r(1).ToString()).ToArray())
            ' Two loads means the control reloaded the form once after the change, and the grid
            ' now shows 0 for PO2.
            Assert.Equal(2, f.Loads)
            Assert.Equal(0, g.obraNix.Rows(1).Cells("IssueState").Value)
        Finally
            ' Removes the config file, the table and every row tagged with this test's key, then
            ' disposes the service, whether or not the test passed.
            File.Delete(config)
            Rows("Drop Table If Exists " & table)
            Rows("Delete From tblSYSIssueStateForm Where FormName = 'frmObraNixIssue'")
            Rows("Delete From tblUSRUserGroup Where UserNo = $1", key)
            Rows("Delete From tblSYSParameter Where ParameterType = $1", key)
            service.Dispose()
        End Try
    End Sub
End Class
