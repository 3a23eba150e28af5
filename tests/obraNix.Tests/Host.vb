Imports System.IO
Imports System.Reflection
Imports Infragistics.Win.UltraWinGrid
Imports obraNix

' WinForms under Mono: one test at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A form hosting the grid control as a screen does, and the user's hand on it.</summary>
Public Class Host
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "obraNix.Tests." & Guid.NewGuid().ToString("N"))
    Private ReadOnly _forms As New List(Of Form)
    Private ReadOnly _timers As New List(Of Timer)

    Public Sub New()
        Directory.CreateDirectory(Folder)
    End Sub

    ''' <summary>ItemNo, ItemName, Line (equal in consecutive rows), Qty.</summary>
    Public Shared Function Items() As DataTable
        Dim t As New DataTable("Items")
        t.Columns.Add("ItemNo", GetType(String))
        t.Columns.Add("ItemName", GetType(String))
        t.Columns.Add("Line", GetType(String))
        t.Columns.Add("Qty", GetType(Integer))
        t.Rows.Add("PO1000", "Bolt", "L1", 0)
        t.Rows.Add("PO1001", "Nut", "L1", 3)
        t.Rows.Add("PO1002", "bolt long", "L2", 6)
        t.Rows.Add("PO1003", "Washer", "L2", 9)
        t.Rows.Add("PO1004", "Bolt", "L2", 12)
        t.Rows.Add("PO1005", "BOLT", "L3", 15)
        Return t
    End Function

    ''' <summary>Shows a form (frmObraNixTest unless given) holding the control "ugItems" bound to source (or left to the form's Load).</summary>
    Public Function Show(ByVal source As Object, Optional ByVal userNo As String = "IMES", Optional ByVal hostForm As Form = Nothing) As obraNixControl
        Dim f As Form = If(hostForm, New Form With {.Name = "frmObraNixTest"})
        f.Width = 700
        f.Height = 400
        Dim g As New obraNixControl With {.Name = "ugItems", .Dock = DockStyle.Fill, .LayOutFilePath = Folder, .UserNo = userNo}
        f.Controls.Add(g)
        _forms.Add(f)
        f.Show()
        If source IsNot Nothing Then g.obraNix.DataSource = source
        Application.DoEvents()
        Return g
    End Function

    ''' <summary>A control of the grid control or its Find dialog (Friend WithEvents in their assembly).</summary>
    Public Shared Function Part(Of T)(ByVal owner As Object, ByVal name As String) As T
        Return CType(owner.GetType().GetField("_" & name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(owner), T)
    End Function

    Public Shared Sub Menu(ByVal g As obraNixControl, ByVal item As String)
        Part(Of ToolStripMenuItem)(g, item).PerformClick()
    End Sub

    ''' <summary>A right mouse button press on the header of the column, as the grid reports it.</summary>
    Public Shared Sub RightClickHeader(ByVal g As obraNixControl, ByVal key As String)
        Dim grid As UltraGrid = g.obraNix
        For y = 0 To grid.Height - 1 Step 4
            For x = 0 To grid.Width - 1 Step 8
                Dim el = grid.DisplayLayout.UIElement.ElementFromPoint(New Point(x, y))
                Dim header = If(el Is Nothing, Nothing, TryCast(el.GetContext(GetType(ColumnHeader)), ColumnHeader))
                If header IsNot Nothing AndAlso header.Column.Key = key Then
                    GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance) _
                        .Invoke(grid, New Object() {New MouseEventArgs(MouseButtons.Right, 1, x, y, 0)})
                    Return
                End If
            Next
        Next
        Throw New InvalidOperationException("no header " & key)
    End Sub

    ''' <summary>
    ''' Answers the modal dialogs that open next, in turn: Nothing closes one, a file name is typed into a
    ''' Save dialog and Save pressed. The texts of the dialogs seen are added to the returned list.
    ''' </summary>
    Public Function Answering(ByVal ParamArray answers() As String) As List(Of String)
        Dim seen As New List(Of String)
        Dim queue As New Queue(Of String)(answers)
        Dim t As New Timer With {.Interval = 300}
        _timers.Add(t)
        AddHandler t.Tick, Sub()
                               Dim top As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso f.Modal)
                               If top Is Nothing Then Return
                               Dim answer As String = queue.Dequeue()
                               If queue.Count = 0 Then t.Stop()
                               Dim text = top.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                               seen.Add(top.Text & ": " & If(text Is Nothing, "", CStr(text.GetValue(top))))
                               If answer Is Nothing Then
                                   top.Close()
                               Else
                                   Controls(top).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = answer
                                   Controls(top).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Save").PerformClick()
                               End If
                           End Sub
        t.Start()
        Return seen
    End Function

    Private Shared Iterator Function Controls(ByVal c As Control) As IEnumerable(Of Control)
        For Each x As Control In c.Controls
            Yield x
            For Each y In Controls(x)
                Yield y
            Next
        Next
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each t In _timers
            t.Dispose()
        Next
        For Each f In _forms
            f.Dispose()
        Next
        Directory.Delete(Folder, True)
    End Sub
End Class
