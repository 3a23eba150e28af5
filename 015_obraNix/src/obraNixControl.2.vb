' Declares the public events of obraNixControl, a UserControl, which host code can subscribe to
' with AddHandler or WithEvents and Handles. Each event takes its signature from its named
' delegate type, and only code in obraNixControl, in any partial part, can raise it with
' RaiseEvent.
Imports System.Data.OleDb

Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Shared
Imports iMES
Imports Infragistics.Excel
Imports Infragistics.Win.UltraWinGrid.ExcelExport

Partial Public Class obraNixControl
    Inherits System.Windows.Forms.UserControl

    Public Event obraNix_InitializePrintPreview As obraNix_InitializePrintPreviewEventHandler
    Public Event obraNix_InitializeGroupByRow As obraNix_InitializeGroupByRowEventHandler
    Public Event obraNix_InitializeLogicalPrintPage As obraNix_InitializeLogicalPrintPageEventHandler
    Public Event obraNix_InitializeTemplateAddRow As obraNix_InitializeTemplateAddRowEventHandler
    ''' <summary>
    ''' ExcelExporter and ExcelExporter1 name separate events, so a handler attached to one is not
    ''' called for the other.
    ''' </summary>
    Public Event obraNix_ExcelExporter_InitializeRow As obraNix_ExcelExporter_InitializeRowEventHandler

    Public Event obraNix_ExcelExporter1_EndExport As obraNix_ExcelExporter1_EndExportEventHandler
    Public Event obraNix_ExcelExporter1_InitializeColumn As obraNix_ExcelExporter1_InitializeColumnEventHandler
    Public Event obraNix_AfterRowActivate As obraNix_AfterRowActivateEventHandler
    Public Event obraNix_DoubleClick As obraNix_DoubleClickEventHandler
    Public Event obraNix_AfterCellUpdate As obraNix_AfterCellUpdateEventHandler

    Public Event obraNix_BeforeCellUpdate As obraNix_BeforeCellUpdateEventHandler

    ''' <summary>
    ''' These are distinct from the inherited GotFocus, KeyPress and KeyDown events of Control, so
    ''' subscribing to one does not subscribe to the other.
    ''' </summary>
    Public Event obraNix_GotFocus As obraNix_GotFocusEventHandler
    Public Event obraNix_KeyPress As obraNix_KeyPressEventHandler
    Public Event obraNix_KeyDown As obraNix_KeyDownEventHandler
    Public Event obraNix_MouseLeaveElement As obraNix_MouseLeaveElementEventHandler
    Public Event obraNix_MouseEnterElement As obraNix_MouseEnterElementEventHandler
End Class
