' Declares the shared state of a Windows Forms user control: connection and user settings, QC item
' and factor data, chart data groups, value arrays, a bitmap and a GDI BitBlt import. The
' constructor builds the designer layout and then exposes the iugQCItem control through a public
' field. Dispose releases the designer's component container before the base control cleans up.
Imports System.Data
Imports System.Math
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinExplorerBar
Imports Infragistics.Win.Misc
Imports iMESWinFormUserControl
Imports caltaTia
Imports iMESException
Imports obraNix

Imports System.Runtime.InteropServices
Imports System.Drawing.Printing

Partial Public Class iMESOnlineControlChartControl
    Inherits System.Windows.Forms.UserControl

#Region "The Type of IMESOnlineControlChartControl."
    Public gMESWebServiceHost As String
    Public gCUSWebServiceHost As String
    Public gComputerName As String
    Public gUserNo As String
    Public gLanguageMode_Dll As String

    Public dvQCItem As DataView = Nothing
    Public dtFactor As DataTable = Nothing
    Public colTestValue As Collection = Nothing
    ''' <summary>
    ''' Starts as the literal text "Null", not Nothing, so a test for Nothing will not treat it as
    ''' unset.
    ''' </summary>
    Public LotNo As String = "Null"
    Public RuleAction() As String
    Public RuleMsg() As String
    Public blnNewData As Boolean
    Public blnShowChart As Boolean = True
    Public blnViewChart As Boolean = False
    Public blncolTestValue As Boolean = True
    Public SPCSerial() As String
    Public Var_Measure As Object
    Public Var_InlineMeasure As Object

    Public DefMode As Integer

    Public dtViolation As DataTable
    Public blnDtQCItemClear As Boolean = False
    Public iugQCItemInControl As obraNixControl

    Private dsSPC As DataSet = New DataSet
    Private dvTemp As DataView
    Private strQCChartBasis As String
    Private strQCChartDetailLog As String
    Private strFactorOnLine As String
    Private strDetailOnLine As String
    Private drSpec() As DataRow
    Private drSelA() As DataRow
    Private drFactor() As DataRow
    Private tmpClickDataPoint As DataPoint
    Private strMessage As String
    Private intSampleSize As Integer
    Private intColCount As Integer
    Private strQCItemNo As String
    Private strQCItemName As String
    Private tmpTrendDataGroup As DataGroup
    Private tmpXBarDataGroup As DataGroup
    Private tmpRangeDataGroup As DataGroup
    Private tmpDataPointName As String
    Private tmpChartType As Integer
    ''' <summary>
    ''' Created with the table name "QCItem" when the control is built, so it is not Nothing unless
    ''' reassigned.
    ''' </summary>
    Private dtQCItem As DataTable = New DataTable("QCItem")
    Private ugrRow As UltraGridRow

    Private dblTValue() As Decimal
    Private dblXValue() As Decimal
    Private dblRValue() As Decimal
    Private intRealValue() As Integer
    Private strRuleMsg As String
    ''' <summary>
    ''' Starts as the text "Cancel" rather than empty.
    ''' </summary>
    Private strRuleAction As String = "Cancel"
    Private CompIdx As Integer
#End Region

    Private memoryImage As System.Drawing.Bitmap
    Private Const intChartWidth As Integer = 400

    ''' <summary>
    ''' The gdi32 BitBlt call copies a rectangle of pixels from the source device context to the
    ''' destination; dwRop picks the raster operation, and the result is True on success.
    ''' </summary>
    Private Declare Function BitBlt Lib "gdi32.dll" (ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As Integer) As Boolean

    Public Sub New()
        InitializeComponent()
        ' This has to follow InitializeComponent, because iugQCItem is only created there and
        ' would be Nothing before it.
        iugQCItemInControl = iugQCItem
    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit Dispose; components may be Nothing
        ' when the designer added none.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

End Class
