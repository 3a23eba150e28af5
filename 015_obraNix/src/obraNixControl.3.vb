' Declares the public events that code hosting this user control can subscribe to for grid actions
' such as selection, cell activation, row updates, inserts, deletions, and expanding or collapsing
' rows, each typed by its own handler delegate.
Imports obraNix.BaseForm
Imports System.Drawing 
Imports System.Drawing.Printing
Imports Infragistics.Win.UltraWinGrid.ExcelExport

Imports System.Data.SqlClient
Imports Infragistics.Win

Partial Public Class obraNixControl
    Inherits System.Windows.Forms.UserControl

#Region "Grid Events"
    ''' <summary>
    ''' Subscribers must match the signature of the paired delegate type, and their handlers run
    ''' only when code in this class raises the event with RaiseEvent.
    ''' </summary>
    Public Event obraNix_AfterSelectChange As obraNix_AfterSelectChangeEventHandler

    Public Event obraNix_AfterCellActivate As obraNix_AfterCellActivateEventHandler

    Public Event obraNix_AfterRowCancelUpdate As obraNix_AfterRowCancelUpdateEventHandler

    Public Event obraNix_AfterRowUpdate As obraNix_AfterRowUpdateEventHandler

    Public Event obraNix_AfterRowInsert As obraNix_AfterRowInsertEventHandler

    Public Event obraNix_AfterRowsDeleted As obraNix_AfterRowsDeletedEventHandler

    Public Event obraNix_AfterCellCancelUpdate As obraNix_AfterCellCancelUpdateEventHandler
    Public Event obraNix_AfterRowCollapsed As obraNix_AfterRowCollapsedEventHandler

    Public Event obraNix_AfterRowExpanded As obraNix_AfterRowExpandedEventHandler

    ''' <summary>
    ''' Five of these Before events pair with After events above: cell activate, cell cancel update,
    ''' row cancel update, collapse and expand; BeforeCellListDropDown and BeforeRowActivate have no
    ''' After partner.
    ''' </summary>
    Public Event obraNix_BeforeCellActivate As obraNix_BeforeCellActivateEventHandler
    Public Event obraNix_BeforeCellCancelUpdate As obraNix_BeforeCellCancelUpdateEventHandler
    Public Event obraNix_BeforeCellListDropDown As obraNix_BeforeCellListDropDownEventHandler
    Public Event obraNix_BeforeRowActivate As obraNix_BeforeRowActivateEventHandler
    Public Event obraNix_BeforeRowCancelUpdate As obraNix_BeforeRowCancelUpdateEventHandler
    Public Event obraNix_BeforeRowCollapsed As obraNix_BeforeRowCollapsedEventHandler
    Public Event obraNix_BeforeRowExpanded As obraNix_BeforeRowExpandedEventHandler

#End Region

End Class
