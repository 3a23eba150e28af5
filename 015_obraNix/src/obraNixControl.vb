' Declares the shared state of a Windows Forms user control built around an Infragistics
' UltraGrid. This part holds a public grid reference, three public events raised through their own
' handler delegate types, and private strings for a layout file path, XML input and output,
' identity, parameter, data and schema.
Imports Infragistics.Win.UltraWinGrid
Imports iConnection.DataBaseAccess
Imports System.Drawing.Printing
Imports Infragistics.Win
Imports System.IO
Imports System.Xml
Imports Infragistics.Win.UltraWinGrid.ExcelExport
Imports Infragistics.Documents.Excel
Imports Infragistics.Win.UltraWinToolTip
Imports iExceptionManager.iExcepHandler
Imports Infragistics.Win.UltraWinListView
Imports Infragistics.Win.UltraWinEditors
Imports MESDataObject
Imports MESDataObject.Module.Notification.Search
Imports MESDataObject.Module.Notification.Search.DataType

Partial Public Class obraNixControl
    Inherits System.Windows.Forms.UserControl

    '默认操作员
    Public Const defMESUserNo As String = "IMES"

    ''' <summary>
    ''' Public field, so code outside the control can reach the grid directly; it stays Nothing
    ''' until assigned.
    ''' </summary>
    Public obraNix As Infragistics.Win.UltraWinGrid.UltraGrid

#Region "自定义事件类型"
    Public Event obraNix_InitializeLayOut As obraNix_InitializeLayOutEventHandler
    Public Event obraNix_InitializePrint As obraNix_InitializePrintEventHandler
    Public Event obraNix_InitializeRow As obraNix_InitializeRowEventHandler
#End Region

    ' 搜索信息 2013-3-4
    Private m_searchForm As frmSearchInfo

    ''' <summary>
    ''' Dim at class level makes this field private; it starts at zero.
    ''' </summary>
    Dim totalRowNum As Integer


    Private m_oColumn As Infragistics.Win.UltraWinGrid.UltraGridColumn 'Callback时用到



#Region "内部变量"




#End Region

    Private strLayoutFile As String

    Private blnUG_BeforeCellUpdate As Boolean


    Private tmpStringReader As StringReader    'Xml
    Private InXml As String
    Private OutXml As String
    Private strIdentity As String   'Identity
    Private strParameter As String  '参数

    Private XmlData As String
    Private XmlSchema As String

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

End Class
