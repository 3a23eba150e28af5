' Searches grid rows for text. The settings come from a clsSearchInfo held in m_searchInfo: which
' column to look in, how much of a field must match, and whether case counts. funMatchText decides
' which cells of a row to test and passes each cell's text to funMatch, which applies the match
' rule. A hit returns True and stores the matching column in m_oColumn, so m_searchInfo must be
' filled before a call, and m_oColumn is meaningful only after a True result because a miss leaves
' it unchanged. The file also declares delegate types that pair a sender with grid, Excel-export
' or WinForms event-argument types.
Option Strict On

Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Shared

Partial Public Class obraNixControl
    Inherits System.Windows.Forms.UserControl

#Region "Component Objects"
#End Region

#Region "Search Members"
    ''' <summary>
    ''' Holds the settings for one search; funMatchText and funMatch read them through m_searchInfo
    ''' each time they run.
    ''' </summary>
    Public Class clsSearchInfo
        Public searchString As String = ""
        ''' <summary>
        ''' The key of a single column to search; when it names no column of band 0, funMatchText
        ''' tests every visible column instead.
        ''' </summary>
        Public lookIn As String
        ''' <summary>
        ''' Neither matching method reads this, so the direction has no effect on whether a single
        ''' row matches.
        ''' </summary>
        Public searchDirection As SearchDirectionEnum = SearchDirectionEnum.All
        ''' <summary>
        ''' With the default, the whole cell text must equal the search string.
        ''' </summary>
        Public searchContent As SearchContentEnum = SearchContentEnum.WholeField
        ''' <summary>
        ''' When False, both strings are upper-cased before comparing, so "abc" matches "ABC".
        ''' </summary>
        Public matchCase As Boolean = False
    End Class

    Public Enum SearchDirectionEnum
        Down
        Up
        All
    End Enum

    ''' <summary>
    ''' funMatch handles these three values, and any other value gives False.
    ''' </summary>
    Public Enum SearchContentEnum
        AnyPartOfField
        WholeField
        StartOfField
    End Enum

    Public Enum EnterDirectionEnum
        Down
        Right
        ''' <summary>
        ''' Shares the value 1 with Right, so either name compares equal to the other.
        ''' </summary>
        iRigth = Right
    End Enum

    ''' <summary>
    ''' Returns True on the first matching cell in column order and sets m_oColumn to that cell's
    ''' column. It returns False for a Nothing row or when no cell matches, because the function
    ''' result defaults to False.
    ''' </summary>
    Private Function funMatchText(ByVal oRow As UltraGridRow) As Boolean
        'Parameter checking
        If oRow Is Nothing Then Return False

        Dim sSearchColumn As String = m_searchInfo.lookIn
        Dim oColumn As UltraGridColumn
        Dim sWork As String = ""
        Dim bNofAllColumns As Object = True
        ' The column is looked up in band 0 only, so a key that exists only in a child band still
        ' leads to the all-columns search.
        If UltraGrid1.DisplayLayout.Bands(0).Columns.Exists(sSearchColumn) Then
            bNofAllColumns = False
        End If
        ' All-columns mode: walks the row's own band columns, and the loop exits at the first hit
        ' so that m_oColumn points at the leftmost matching column in enumeration order.
        If CBool(bNofAllColumns) Then
            Dim enumColumns As ColumnEnumerator = oRow.Band.Columns.GetEnumerator()
            While enumColumns.MoveNext()
                oColumn = enumColumns.Current
                If Not (oColumn.Hidden) Then
                    ' Cells whose value is Nothing are skipped, not treated as empty text.
                    If oRow.Cells(oColumn.Key).Value Is Nothing Then
                        Continue While
                        ' Do nothing for empty cells
                    End If
                    ' Byte-array values (the inline note says images) cannot be turned into text,
                    ' so they are skipped.
                    If oRow.Cells(oColumn.Key).Value.GetType Is Type.GetType("System.Byte[]") Then
                        Continue While
                        ' Do nothing for byte array cells (images)
                    End If
                    ' A DBNull value becomes "" before the comparison, so such a cell can still
                    ' match an empty search string.
                    If funMatch(m_searchInfo.searchString, CStr(IIf(IsDBNull(oRow.Cells(oColumn.Key).Value), "", oRow.Cells(oColumn.Key).Value))) Then
                        funMatchText = True
                        m_oColumn = oColumn
                        Exit While
                    End If
                End If
            End While
        Else
            ' Single-column mode: the column comes from band 0, but the cell is read from the
            ' row's own band by the same key. The Exists check guards rows from bands that lack
            ' that key.
            oColumn = UltraGrid1.DisplayLayout.Bands(0).Columns(sSearchColumn)
            If Not (oColumn.Hidden) AndAlso oRow.Band.Columns.Exists(oColumn.Key) Then
                ' The empty branches skip Nothing and byte-array values, just as the all-columns
                ' loop does.
                If oRow.Cells(oColumn.Key).Value Is Nothing Then
                ElseIf oRow.Cells(oColumn.Key).Value.GetType Is Type.GetType("System.Byte[]") Then
                Else
                    If funMatch(m_searchInfo.searchString, CStr(IIf(IsDBNull(oRow.Cells(oColumn.Key).Value), "", oRow.Cells(oColumn.Key).Value))) Then
                        funMatchText = True
                        m_oColumn = oColumn
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Compares the user's text with one cell's text using the matchCase and searchContent
    ''' settings. Both arguments are ByVal, so upper-casing them does not change the caller's
    ''' strings.
    ''' </summary>
    Private Function funMatch(ByVal userString As String, ByVal cellValue As String) As Boolean
        If Not m_searchInfo.matchCase Then
            userString = userString.ToUpper
            cellValue = cellValue.ToUpper
        End If

        ' Substring search: a search string longer than the cell can never match, and one of equal
        ' length can only match by plain equality.
        If m_searchInfo.searchContent = SearchContentEnum.AnyPartOfField Then
            If userString.Length > cellValue.Length Then
                Return False
            ElseIf userString.Length = cellValue.Length Then
                If userString = cellValue Then
                    Return True
                Else
                    Return False
                End If
            Else
                ' Slides a window the width of the search string across the cell. Example: "AB" in
                ' "XABY" tests i = 0..2, giving "XA", then "AB", which matches. An empty search
                ' string matches any cell, because Substring(0, 0) equals "".
                For i As Integer = 0 To (cellValue.Length - userString.Length - 0)
                    If (userString = cellValue.Substring(i, userString.Length)) Then
                        Return True
                    End If
                Next
                Return False
            End If

        ElseIf m_searchInfo.searchContent = SearchContentEnum.WholeField Then
            ' Exact comparison only; with matchCase False this is exact after upper-casing.
            If userString = cellValue Then
                Return True
            Else
                Return False
            End If
        ElseIf m_searchInfo.searchContent = SearchContentEnum.StartOfField Then
            ' If the search string is at least as long as the cell, it can only be a prefix by
            ' being equal to it. This branch also keeps the Substring below from reading past the
            ' end of the cell.
            If userString.Length >= cellValue.Length Then
                If userString = cellValue Then
                    Return True
                Else
                    Return False
                End If
            Else
                ' Prefix test. Example: "AB" against "ABC" compares Substring(0, 2) = "AB" and
                ' matches, and an empty search string matches every non-empty cell.
                If cellValue.Substring(0, userString.Length) = userString Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If
    End Function

#End Region

#Region "Event Delegates"
    ''' <summary>
    ''' Each delegate gives a handler signature of an Object sender plus the argument type of one
    ''' grid or control event. Cancelable argument types let a handler stop the action before it
    ''' happens.
    ''' </summary>
    Public Delegate Sub obraNix_AfterCellActivateEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub obraNix_AfterCellCancelUpdateEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs)
    Public Delegate Sub obraNix_AfterCellUpdateEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs)
    Public Delegate Sub obraNix_AfterRowActivateEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub obraNix_AfterRowCancelUpdateEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs)
    Public Delegate Sub obraNix_AfterRowCollapsedEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs)
    Public Delegate Sub obraNix_AfterRowExpandedEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs)
    Public Delegate Sub obraNix_AfterRowInsertEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs)
    Public Delegate Sub obraNix_AfterRowUpdateEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs)
    Public Delegate Sub obraNix_AfterRowsDeletedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub obraNix_AfterSelectChangeEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs)
    Public Delegate Sub obraNix_BeforeCellActivateEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs)
    Public Delegate Sub obraNix_BeforeCellCancelUpdateEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs)
    Public Delegate Sub obraNix_BeforeCellListDropDownEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs)
    Public Delegate Sub obraNix_BeforeCellUpdateEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeCellUpdateEventArgs)
    Public Delegate Sub obraNix_BeforeRowActivateEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs)
    Public Delegate Sub obraNix_BeforeRowCancelUpdateEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs)
    Public Delegate Sub obraNix_BeforeRowCollapsedEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs)
    Public Delegate Sub obraNix_BeforeRowExpandedEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs)
    Public Delegate Sub obraNix_BeforeRowInsertEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowInsertEventArgs)
    Public Delegate Sub obraNix_BeforeRowUpdateEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs)
    Public Delegate Sub obraNix_BeforeRowsDeletedEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowsDeletedEventArgs)
    Public Delegate Sub obraNix_BeforeSelectChangeEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeSelectChangeEventArgs)
    Public Delegate Sub obraNix_CellChangeEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs)
    Public Delegate Sub obraNix_ClickCellButtonEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs)
    Public Delegate Sub obraNix_ClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub obraNix_DoubleClickCellEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs)
    Public Delegate Sub obraNix_DoubleClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub obraNix_DoubleClickHeaderEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickHeaderEventArgs)
    Public Delegate Sub obraNix_DoubleClickRowEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickRowEventArgs)
    Public Delegate Sub obraNix_EnterEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' These three take the argument types of the Infragistics Excel exporter rather than those of
    ''' the grid itself.
    ''' </summary>
    Public Delegate Sub obraNix_ExcelExporter1_EndExportEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ExcelExport.EndExportEventArgs)
    Public Delegate Sub obraNix_ExcelExporter1_InitializeColumnEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ExcelExport.InitializeColumnEventArgs)
    Public Delegate Sub obraNix_ExcelExporter_InitializeRowEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ExcelExport.ExcelExportInitializeRowEventArgs)
    Public Delegate Sub obraNix_GotFocusEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub obraNix_InitializeGroupByRowEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeGroupByRowEventArgs)
    Public Delegate Sub obraNix_InitializeLayOutEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs)
    Public Delegate Sub obraNix_InitializeLogicalPrintPageEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableLogicalPrintPageEventArgs)
    Public Delegate Sub obraNix_InitializePrintEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelablePrintEventArgs)
    Public Delegate Sub obraNix_InitializePrintPreviewEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelablePrintPreviewEventArgs)
    Public Delegate Sub obraNix_InitializeRowEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs)
    Public Delegate Sub obraNix_InitializeTemplateAddRowEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeTemplateAddRowEventArgs)
    ''' <summary>
    ''' The keyboard handlers use the standard WinForms KeyEventArgs and KeyPressEventArgs, not grid
    ''' types.
    ''' </summary>
    Public Delegate Sub obraNix_KeyDownEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Delegate Sub obraNix_KeyPressEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
    Public Delegate Sub obraNix_MouseEnterElementEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UIElementEventArgs)
    Public Delegate Sub obraNix_MouseLeaveElementEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UIElementEventArgs)
    Public Delegate Sub obraNix_TabStopChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub obraNix_VisibleChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region

End Class
