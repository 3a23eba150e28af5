''' <summary>
''' The grid's Find dialog: fills the grid's SearchInfo (text, column, match kind, direction, case)
''' and runs its Search. It is kept by the grid and reused, so closing only hides it.
''' </summary>
Public Class frmSearchInfo

    ''' <summary>
    ''' The same literal is added as the second Look In choice and matched in btnFindNext_Click,
    ''' where it becomes an empty lookIn, so both uses must stay identical.
    ''' </summary>
    Private Const AllColumns As String = "(All Columns)"
    Private m_grid As obraNixControl

    ''' <summary>
    ''' Look In is rebuilt on every call, so index 0 is always the passed column; Match and Search
    ''' get defaults only while unset (-1), keeping the user's last choice; Show(owner) runs only
    ''' when hidden, so later calls just reactivate.
    ''' </summary>
    Public Sub ShowMe(ByVal grid As obraNixControl, ByVal columnKey As String)
        m_grid = grid
        cboLookIn.Items.Clear()
        cboLookIn.Items.Add(columnKey)
        cboLookIn.Items.Add(AllColumns)
        cboLookIn.SelectedIndex = 0
        If cboMatch.SelectedIndex < 0 Then cboMatch.SelectedIndex = obraNixControl.SearchContentEnum.AnyPartOfField
        If cboSearch.SelectedIndex < 0 Then cboSearch.SelectedIndex = obraNixControl.SearchDirectionEnum.All
        If Not Me.Visible Then Me.Show(grid.FindForm)
        Me.Activate()
        txtFind.Focus()
    End Sub

    Private Sub btnFindNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFindNext.Click
        ' Edits the grid's own SearchInfo in place before Search reads it; m_grid is set only by
        ' ShowMe.
        Dim info As obraNixControl.clsSearchInfo = CType(m_grid.SearchInfo, obraNixControl.clsSearchInfo)
        info.searchString = txtFind.Text
        info.lookIn = If(cboLookIn.Text = AllColumns, "", cboLookIn.Text)
        ' Indices are cast straight to the enums, so combo item order must follow enum values.
        info.searchContent = CType(cboMatch.SelectedIndex, obraNixControl.SearchContentEnum)
        info.searchDirection = CType(cboSearch.SelectedIndex, obraNixControl.SearchDirectionEnum)
        info.matchCase = chkMatchCase.Checked
        m_grid.Search()
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        Me.Hide()
    End Sub

    Private Sub frmSearchInfo_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only user closes become a hide; other close reasons still close the form.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

End Class
