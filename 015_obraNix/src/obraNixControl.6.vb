' Connects the embedded UltraGrid and its Excel exporter to the control's own obraNix_ events, so
' a host handles this control rather than the inner grid. Most handlers re-raise a grid event
' unchanged. A few add behaviour first: a right-click records the column under the pointer in
' m_oColumn, the print preview is filled from the control's print settings, the Excel export
' merges worksheet cells for merged grid cells, and the arrow and Enter keys are remapped to cell
' navigation. KeyDown and BeforeCellUpdate share blnUG_BeforeCellUpdate. KeyDown clears it and
' then leaves edit mode, which runs BeforeCellUpdate and stores the host's Cancel. KeyDown moves
' to another cell only if the flag is still False.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms


Partial Public Class obraNixControl
    Inherits System.Windows.Forms.UserControl

#Region "事件宣告"

    ''' <summary>
    ''' Acts on the right button only. It resolves the grid element under the pointer to a column:
    ''' for a cell it records the column and activates that cell, and for a column header it records
    ''' the header's column. Callers read the result from m_oColumn.
    ''' </summary>
    Private Sub UltraGrid1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseDown
        If e.Button <> System.Windows.Forms.MouseButtons.Right Then
            Return
        End If

        Dim point As New System.Drawing.Point(e.X, e.Y)
        ' Cleared before any lookup, so an early return (empty area, no cell, or a header that is
        ' not a column header) leaves Nothing rather than the column from an earlier right-click.
        m_oColumn = Nothing

        ' ElementFromPoint gets the innermost element at the client point, which may be a text or
        ' border element inside a cell or header.
        Dim ui As Infragistics.Win.UIElement = Me.UltraGrid1.DisplayLayout.UIElement.ElementFromPoint(point)
        If ui Is Nothing Then
            Return
        End If

        Dim HeaderElem As Infragistics.Win.UltraWinGrid.HeaderUIElement
        Dim HeaderUIElem As Infragistics.Win.UIElement
        ' Walks up from the hit element to the enclosing header element, if there is one. Nothing
        ' means the pointer is not over any header, so the click is treated as a cell click.
        HeaderUIElem = ui.GetAncestor(GetType(Infragistics.Win.UltraWinGrid.HeaderUIElement))
        If HeaderUIElem Is Nothing Then
            'Cell
            Dim cell As Infragistics.Win.UltraWinGrid.UltraGridCell = CType(ui.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)), Infragistics.Win.UltraWinGrid.UltraGridCell)
            If cell Is Nothing Then
                Return
            End If
            m_oColumn = cell.Column

            ' Activating the cell means a right-click moves the grid's active cell, so later code
            ' working on ActiveCell targets the clicked cell.
            Me.UltraGrid1.ActiveCell = cell
            Return
        ElseIf HeaderUIElem.GetType Is GetType(Infragistics.Win.UltraWinGrid.HeaderUIElement) Then
            'Column Header
            HeaderElem = CType(HeaderUIElem, Infragistics.Win.UltraWinGrid.HeaderUIElement)
            Dim header As Infragistics.Win.UltraWinGrid.ColumnHeader = Nothing

            ' Only a column header yields a column. Any other kind of header leaves m_oColumn as
            ' Nothing.
            If TypeOf HeaderElem.SelectableItem Is Infragistics.Win.UltraWinGrid.ColumnHeader Then
                header = CType(HeaderElem.SelectableItem, Infragistics.Win.UltraWinGrid.ColumnHeader)
                m_oColumn = header.Column
                If m_oColumn Is Nothing Then
                    Return
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Passes the grid's own args on, so any change the host makes to e, including Cancel, applies
    ''' to the page being printed.
    ''' </summary>
    Private Sub UltraGrid1_InitializeLogicalPrintPage(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableLogicalPrintPageEventArgs) Handles UltraGrid1.InitializeLogicalPrintPage
        RaiseEvent obraNix_InitializeLogicalPrintPage(Me, e)
    End Sub
    ''' <summary>
    ''' Sizes the preview dialog to the primary screen's working area, which excludes the taskbar.
    ''' It then applies the control's stored print settings before the host sees the event.
    ''' </summary>
    Private Sub UltraGrid1_InitializePrintPreview(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelablePrintPreviewEventArgs) Handles UltraGrid1.InitializePrintPreview

        e.PrintPreviewSettings.DialogHeight = System.Windows.Forms.SystemInformation.WorkingArea.Height
        e.PrintPreviewSettings.DialogWidth = System.Windows.Forms.SystemInformation.WorkingArea.Width
        e.PrintPreviewSettings.DialogLeft = System.Windows.Forms.SystemInformation.WorkingArea.X
        e.PrintPreviewSettings.DialogTop = System.Windows.Forms.SystemInformation.WorkingArea.Y
        e.PrintPreviewSettings.Zoom = Me._PrintZoom
        ' Applied only when positive. Zero or a negative value leaves the grid's default width
        ' fitting. For example, 2 fits the printed width onto two pages.
        If Me._PrintFitWidthToPages > 0 Then
            e.DefaultLogicalPageLayoutInfo.FitWidthToPages = Me._PrintFitWidthToPages
        End If

        e.DefaultLogicalPageLayoutInfo.PageHeader = Me._PrintPageHeader
        e.DefaultLogicalPageLayoutInfo.PageFooter = Me._PrintPageFooter
        e.DefaultLogicalPageLayoutInfo.PageHeaderHeight = Me._PrintPageHeaderHeight
        e.DefaultLogicalPageLayoutInfo.PageFooterHeight = Me._PrintPageFooterHeight
        e.DefaultLogicalPageLayoutInfo.PageHeaderAppearance.TextHAlign = Me._PrintPageHeaderHAlign
        e.DefaultLogicalPageLayoutInfo.PageFooterAppearance.TextHAlign = Me._PrintPageFooterHAlign
        ' Orientation is set on the print document's default page settings, so it also holds for
        ' the pages of the print run started from the preview.
        e.PrintDocument.DefaultPageSettings.Landscape = Me._PrintLandscape
        ' The host is notified only after the control's settings are applied. It receives e
        ' itself, so a Cancel it sets stops the preview.
        RaiseEvent obraNix_InitializePrintPreview(Me, e)
    End Sub
    Private Sub UltraGrid1_InitializeTemplateAddRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeTemplateAddRowEventArgs) Handles UltraGrid1.InitializeTemplateAddRow
        ' The host receives a new args object built around the same template add row, not the
        ' grid's own e.
        RaiseEvent obraNix_InitializeTemplateAddRow(Me, New Infragistics.Win.UltraWinGrid.InitializeTemplateAddRowEventArgs(e.TemplateAddRow))
    End Sub
    Private Sub UltraGridExcelExporter1_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ExcelExport.ExcelExportInitializeRowEventArgs) Handles UltraGridExcelExporter1.InitializeRow
        RaiseEvent obraNix_ExcelExporter_InitializeRow(Me, e)
    End Sub
    Private Sub UltraGridExcelExporter1_EndExport(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ExcelExport.EndExportEventArgs) Handles UltraGridExcelExporter1.EndExport
        ' Keeps the exporter's current row index at the end of the export, so it can be read after
        ' the export finishes.
        Me.totalRowNum = e.CurrentRowIndex
        RaiseEvent obraNix_ExcelExporter1_EndExport(Me, e)
    End Sub
    ''' <summary>
    ''' Rebuilds grid cell merging in the worksheet. Nothing is added until the lowest cell of a
    ''' merged group is exported. At that point one region is added in the same column, running up
    ''' mergedCells.Length - 1 rows. Example: three merged cells exported to worksheet rows 10, 11
    ''' and 12 give no region at rows 10 and 11, and at row 12 a region from 12 - (3 - 1) = 10 to
    ''' 12. The start row is computed rather than looked up, so the region is right only when the
    ''' merged rows are written to consecutive worksheet rows.
    ''' </summary>
    Private Sub UltraGridExcelExporter1_CellExported1(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.ExcelExport.CellExportedEventArgs) Handles UltraGridExcelExporter1.CellExported
        Dim aCell As Infragistics.Win.UltraWinGrid.UltraGridCell = e.GridRow.Cells.Item(e.GridColumn)
        Dim mergedCells() As Infragistics.Win.UltraWinGrid.UltraGridCell = aCell.GetMergedCells

        ' When there is no merged group, the cell is exported as it is.
        If Not mergedCells Is Nothing Then
            Dim isLastMergedCell As Boolean = True


            ' Any cell of the group that lies below this one means a later export call will add
            ' the region. Stopping at the first such cell avoids adding one region per cell.
            For Each mCell As Infragistics.Win.UltraWinGrid.UltraGridCell In mergedCells
                If aCell.Row.Index < mCell.Row.Index Then
                    isLastMergedCell = False
                    Exit For

                End If
            Next
            If isLastMergedCell Then
                Dim rowIndex As Integer = e.CurrentRowIndex
                Dim colIndex As Integer = e.CurrentColumnIndex
                e.CurrentWorksheet.MergedCellsRegions.Add(rowIndex - (mergedCells.Length - 1), colIndex, rowIndex, colIndex)
            End If
        End If
    End Sub

    Private Sub UltraGridExcelExporter1_InitializeColumn(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.ExcelExport.InitializeColumnEventArgs) Handles UltraGridExcelExporter1.InitializeColumn
        ' Copies only this exact date-time pattern into the Excel format, so these columns keep
        ' both date and time. Every other column keeps the exporter's own format mapping. The host
        ' event runs afterwards and can still change ExcelExportFormatStr.
        If e.FrameworkFormatStr = "yyyy/MM/dd HH:mm:ss" Then
            e.ExcelFormatStr = e.FrameworkFormatStr
        End If
        RaiseEvent obraNix_ExcelExporter1_InitializeColumn(Me, e)
    End Sub

    Private Sub UltraGrid1_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
        RaiseEvent obraNix_AfterRowActivate(Me, e)
    End Sub
    Private Sub UltraGrid1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.DoubleClick
        RaiseEvent obraNix_DoubleClick(Me, e)
    End Sub
    Private Sub UltraGrid1_AfterCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        RaiseEvent obraNix_AfterCellUpdate(Me, e)
    End Sub
    ''' <summary>
    ''' The Cancel value is read after the host's handlers have run. This lets KeyDown learn whether
    ''' the edit it committed was rejected.
    ''' </summary>
    Private Sub UltraGrid1_BeforeCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeCellUpdateEventArgs) Handles UltraGrid1.BeforeCellUpdate
        RaiseEvent obraNix_BeforeCellUpdate(Me, e)
        blnUG_BeforeCellUpdate = e.Cancel
    End Sub
    Private Sub UltraGrid1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.GotFocus
        RaiseEvent obraNix_GotFocus(Me, e)
    End Sub
    Private Sub UltraGrid1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles UltraGrid1.KeyPress
        RaiseEvent obraNix_KeyPress(Me, e)
    End Sub
    ''' <summary>
    ''' Remaps the navigation keys. Setting e.Handled keeps the grid from also applying its default
    ''' action for keys the control has handled. obraNix_KeyDown is raised at the end for every key,
    ''' after this handling, so the host sees Handled already set.
    ''' </summary>
    Private Sub UltraGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyDown
        If e.KeyValue = System.Windows.Forms.Keys.Up Then
            If Not Me.UltraGrid1.ActiveCell Is Nothing AndAlso Me.UltraGrid1.ActiveCell.IsInEditMode Then
                ' Reset before leaving edit mode, because ExitEditMode raises BeforeCellUpdate,
                ' which sets the flag when the host cancels the new value.
                blnUG_BeforeCellUpdate = False
                Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
                If Not blnUG_BeforeCellUpdate Then
                    Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.AboveCell)
                End If
                ' Runs whether or not the move took place. The user goes on editing in the cell
                ' above, or stays in the same cell when the update was cancelled.
                Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.EnterEditMode)
            Else
                Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.AboveCell)
            End If

            e.Handled = True
        ElseIf e.KeyValue = System.Windows.Forms.Keys.Down Then
            If Not Me.UltraGrid1.ActiveCell Is Nothing AndAlso Me.UltraGrid1.ActiveCell.IsInEditMode Then
                blnUG_BeforeCellUpdate = False
                Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
                If Not blnUG_BeforeCellUpdate Then
                    Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.BelowCell)
                End If
                ' As with Up, editing resumes either in the cell below or, after a cancel, in the
                ' original cell.
                Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.EnterEditMode)
            Else
                Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.BelowCell)
            End If

            e.Handled = True
        ElseIf e.KeyValue = System.Windows.Forms.Keys.Right Then
            ' In edit mode Right is left alone and e.Handled stays False, so the key moves the
            ' caret inside the editor instead of changing cells.
            If Not Me.UltraGrid1.ActiveCell Is Nothing AndAlso Me.UltraGrid1.ActiveCell.IsInEditMode Then

            Else
                Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.NextCellByTab)
                e.Handled = True
            End If
        ElseIf e.KeyValue = System.Windows.Forms.Keys.Left Then
            ' Same as Right: while editing, Left stays with the editor. Otherwise it moves to the
            ' previous cell in tab order.
            If Not Me.UltraGrid1.ActiveCell Is Nothing AndAlso Me.UltraGrid1.ActiveCell.IsInEditMode Then

            Else
                Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.PrevCellByTab)
                e.Handled = True
            End If

        ElseIf e.KeyValue = System.Windows.Forms.Keys.Enter Then
            ' For a multi-line column, Enter pressed while editing is not handled, so it reaches
            ' the grid's editor. Only when the cell is not being edited does Enter move to another
            ' cell.
            If Not Me.UltraGrid1.ActiveCell Is Nothing AndAlso Me.UltraGrid1.ActiveCell.Column.CellMultiLine = Infragistics.Win.DefaultableBoolean.True Then
                If Not Me.UltraGrid1.ActiveCell Is Nothing AndAlso Not Me.UltraGrid1.ActiveCell.IsInEditMode Then
                    ' An _EnterDirection of 1 moves to the next cell in tab order. Any other value
                    ' moves to the cell below.
                    If _EnterDirection = 1 Then
                        Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.NextCellByTab)
                    Else
                        Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.BelowCell)
                    End If
                    e.Handled = True
                End If
            Else
                ' For single-line columns, Enter while editing commits in the same way as Up and
                ' Down. It leaves edit mode, moves only if the host did not cancel, and then
                ' re-enters edit mode.
                If Not Me.UltraGrid1.ActiveCell Is Nothing AndAlso Me.UltraGrid1.ActiveCell.IsInEditMode Then
                    blnUG_BeforeCellUpdate = False
                    Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
                    If Not blnUG_BeforeCellUpdate Then
                        If _EnterDirection = 1 Then
                            Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.NextCellByTab)
                        Else
                            Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.BelowCell)
                        End If
                    End If
                    Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.EnterEditMode)
                Else
                    If _EnterDirection = 1 Then
                        Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.NextCellByTab)
                    Else
                        Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.BelowCell)
                    End If
                End If
                e.Handled = True
            End If
        End If
        RaiseEvent obraNix_KeyDown(Me, e)
    End Sub
    ''' <summary>
    ''' This handler and the rest through VisibleChanged pass the grid's sender on rather than Me.
    ''' Host code that casts sender will get the UltraGrid from these events but this control from
    ''' the others.
    ''' </summary>
    Private Sub UltraGrid1_MouseLeaveElement(ByVal sender As Object, ByVal e As Infragistics.Win.UIElementEventArgs) Handles UltraGrid1.MouseLeaveElement
        RaiseEvent obraNix_MouseLeaveElement(sender, e)
    End Sub
    Private Sub UltraGrid1_MouseEnterElement(ByVal sender As Object, ByVal e As Infragistics.Win.UIElementEventArgs) Handles UltraGrid1.MouseEnterElement
        RaiseEvent obraNix_MouseEnterElement(sender, e)
    End Sub
    Private Sub UltraGrid1_AfterCellActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterCellActivate
        RaiseEvent obraNix_AfterCellActivate(sender, e)
    End Sub
    Private Sub UltraGrid1_AfterCellCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellCancelUpdate
        RaiseEvent obraNix_AfterCellCancelUpdate(sender, e)
    End Sub
    Private Sub UltraGrid1_AfterRowCollapsed(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowCollapsed
        RaiseEvent obraNix_AfterRowCollapsed(sender, e)
    End Sub
    Private Sub UltraGrid1_AfterRowCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowCancelUpdate
        RaiseEvent obraNix_AfterRowCancelUpdate(sender, e)
    End Sub
    Private Sub UltraGrid1_AfterRowExpanded(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowExpanded
        RaiseEvent obraNix_AfterRowExpanded(sender, e)
    End Sub
    Private Sub UltraGrid1_AfterRowInsert(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowInsert
        RaiseEvent obraNix_AfterRowInsert(sender, e)
    End Sub
    Private Sub UltraGrid1_AfterRowsDeleted(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowsDeleted
        RaiseEvent obraNix_AfterRowsDeleted(sender, e)
    End Sub
    Private Sub UltraGrid1_AfterRowUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowUpdate
        RaiseEvent obraNix_AfterRowUpdate(sender, e)
    End Sub
    Private Sub UltraGrid1_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        RaiseEvent obraNix_AfterSelectChange(sender, e)
    End Sub
    Private Sub UltraGrid1_BeforeCellActivate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs) Handles UltraGrid1.BeforeCellActivate
        RaiseEvent obraNix_BeforeCellActivate(sender, e)
    End Sub
    Private Sub UltraGrid1_BeforeCellCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs) Handles UltraGrid1.BeforeCellCancelUpdate
        RaiseEvent obraNix_BeforeCellCancelUpdate(sender, e)
    End Sub
    Private Sub UltraGrid1_BeforeCellListDropDown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs) Handles UltraGrid1.BeforeCellListDropDown
        RaiseEvent obraNix_BeforeCellListDropDown(sender, e)
    End Sub
    Private Sub UltraGrid1_BeforeRowActivate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.BeforeRowActivate
        RaiseEvent obraNix_BeforeRowActivate(sender, e)
    End Sub
    Private Sub UltraGrid1_BeforeRowCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs) Handles UltraGrid1.BeforeRowCancelUpdate
        RaiseEvent obraNix_BeforeRowCancelUpdate(sender, e)
    End Sub
    Private Sub UltraGrid1_BeforeRowCollapsed(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs) Handles UltraGrid1.BeforeRowCollapsed
        RaiseEvent obraNix_BeforeRowCollapsed(sender, e)
    End Sub
    Private Sub UltraGrid1_BeforeRowExpanded(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs) Handles UltraGrid1.BeforeRowExpanded
        RaiseEvent obraNix_BeforeRowExpanded(sender, e)
    End Sub
    Private Sub UltraGrid1_BeforeRowInsert(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowInsertEventArgs) Handles UltraGrid1.BeforeRowInsert
        RaiseEvent obraNix_BeforeRowInsert(sender, e)
    End Sub
    Private Sub UltraGrid1_BeforeRowsDeleted(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowsDeletedEventArgs) Handles UltraGrid1.BeforeRowsDeleted
        RaiseEvent obraNix_BeforeRowsDeleted(sender, e)
    End Sub
    Private Sub UltraGrid1_BeforeRowUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs) Handles UltraGrid1.BeforeRowUpdate
        RaiseEvent obraNix_BeforeRowUpdate(sender, e)
    End Sub
    Private Sub UltraGrid1_BeforeSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeSelectChangeEventArgs) Handles UltraGrid1.BeforeSelectChange
        RaiseEvent obraNix_BeforeSelectChange(sender, e)
    End Sub
    Private Sub UltraGrid1_CellChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.CellChange
        RaiseEvent obraNix_CellChange(sender, e)
    End Sub


    Private Sub UltraGrid1_ClickCellButton(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.ClickCellButton
        RaiseEvent obraNix_ClickCellButton(sender, e)
    End Sub
    Private Sub UltraGrid1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.Click
        RaiseEvent obraNix_Click(sender, e)
    End Sub
    Private Sub UltraGrid1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.Enter
        RaiseEvent obraNix_Enter(sender, e)
    End Sub
    Private Sub UltraGrid1_TabStopChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.TabStopChanged
        RaiseEvent obraNix_TabStopChanged(sender, e)
    End Sub
    Private Sub UltraGrid1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.VisibleChanged
        RaiseEvent obraNix_VisibleChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Like the earlier handlers, and unlike those just above, the three double-click events report
    ''' this control as the sender.
    ''' </summary>
    Private Sub UltraGrid1_DoubleClickCell(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles UltraGrid1.DoubleClickCell
        RaiseEvent obraNix_DoubleClickCell(Me, e)
    End Sub
    Private Sub UltraGrid1_DoubleClickHeader(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickHeaderEventArgs) Handles UltraGrid1.DoubleClickHeader
        RaiseEvent obraNix_DoubleClickHeader(Me, e)
    End Sub
    Private Sub UltraGrid1_DoubleClickRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickRowEventArgs) Handles UltraGrid1.DoubleClickRow
        RaiseEvent obraNix_DoubleClickRow(Me, e)
    End Sub

#End Region

End Class
