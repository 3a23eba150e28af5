' Declares the events this grid user control exposes, the search state each instance holds, and
' private defaults for identity, printing, the group-by prompt, layout, the status bar and the web
' service host. The constructor must build the designer components first. It then publishes
' UltraGrid1 through obraNix and tags the total-records label. The upper-case defaults are
' computed once from the identity fields while the instance is being initialized. Dispose releases
' the designer component container before the base control.
Imports COM_Kit.clsUIBase

Partial Public Class obraNixControl
    Inherits System.Windows.Forms.UserControl

    '為 Windows Form 設計工具的必要項

#Region "事件"
    'Before Insert
    Public Event obraNix_BeforeRowInsert As obraNix_BeforeRowInsertEventHandler
    'Before Delete
    Public Event obraNix_BeforeRowsDeleted As obraNix_BeforeRowsDeletedEventHandler
    'Before Update
    Public Event obraNix_BeforeRowUpdate As obraNix_BeforeRowUpdateEventHandler
    Public Event obraNix_BeforeSelectChange As obraNix_BeforeSelectChangeEventHandler
    Public Event obraNix_CellChange As obraNix_CellChangeEventHandler
    Public Event obraNix_ClickCellButton As obraNix_ClickCellButtonEventHandler
    Public Event obraNix_Click As obraNix_ClickEventHandler
    Public Event obraNix_Enter As obraNix_EnterEventHandler
    Public Event obraNix_TabStopChanged As obraNix_TabStopChangedEventHandler
    Public Event obraNix_VisibleChanged As obraNix_VisibleChangedEventHandler
#End Region

#Region "[ClickHead] Field"
    Public Event obraNix_DoubleClickCell As obraNix_DoubleClickCellEventHandler
    Public Event obraNix_DoubleClickHeader As obraNix_DoubleClickHeaderEventHandler
    Public Event obraNix_DoubleClickRow As obraNix_DoubleClickRowEventHandler
#End Region

#Region "Search"
    ''' <summary>
    ''' Each control instance creates its own search-state object, so separate grids never share
    ''' search settings.
    ''' </summary>
    Private m_searchInfo As New obraNixControl.clsSearchInfo
#End Region
#Region "[Condition Properties]"

    ' -----------------------------------------
    ' Method :Identity
    ' Usage  :以operation Identity呼叫此畫面(同Identity有許多畫面UI不同)
    '         Identity=form name,UI作業html之Identity屬性
    ' -----------------------------------------
    Dim _Identity As String = "iMES"
    Dim _UserNo As String = "iMES"
    Dim _IdentityForm As String = ""

    '[Print] ---------------------------------------------------
    Dim _PrintLandscape As Boolean = True
    Dim _PrintZoom As Double = 1.0
    Dim _PrintPageHeader As String = ""
    Dim _PrintPageFooter As String = ""
    Dim _PrintPageHeaderHeight As Integer = 20
    Dim _PrintPageFooterHeight As Integer = 20
    Dim _PrintPageHeaderHAlign As Infragistics.Win.HAlign = Infragistics.Win.HAlign.Default
    Dim _PrintPageFooterHAlign As Infragistics.Win.HAlign = Infragistics.Win.HAlign.Default
    Dim _PrintFitWidthToPages As Integer = 0

    '[Html Display] -------------------------------------------------
    Dim _GroupBoxPromptText As String = "Drag a column header here to group by that column."
    Dim _GroupBoxTextForeColor As Color = Drawing.Color.Red
    Dim _LayOutFilePath As String = ""
    Dim _EnterDirection As Integer = 0
    Dim _IssueStateMenuVisable As Boolean = True
    Dim _IssueStateMenuEnable As Boolean = True
    Dim _IssueStateAddXml_Edit As String = ""

    '[Parent Forms] ----------------------------------------------------
    Dim _ParentFormName As String = ""

    '[Show Status Bar] ----------------------------------------------------
    Dim _ShowStatusBar As Boolean = True
    Dim _BRFormNotShowStatusBar As Boolean = True

    'MES Webservice 
    Dim MESWebServiceHost As String = "localhost/MESws"
    Dim EnableSSL As Boolean = False
#End Region

#Region "預設值設定:同Forms頁面設定"
    ''' <summary>
    ''' Field initializers run in declaration order, so _UserNo and _Identity already hold "iMES"
    ''' here and both defaults become "IMES". Later changes to those fields do not update these
    ''' copies.
    ''' </summary>
    Dim defUserNo As String = _UserNo.ToUpper
    Dim defIdentity As String = _Identity.ToUpper

#End Region

    ''' <summary>
    ''' InitializeComponent must run first because it creates UltraGrid1; assigning obraNix
    ''' earlier would store Nothing.
    ''' </summary>
    Public Sub New()
        ' 這項呼叫為 Windows Form 設計工具的必要項。
        InitializeComponent()
        'Set Web Service
        Me.obraNix = UltraGrid1

        'Control Tag Information
        Dim oUltraGridControlTag As New COM_Kit.TagInformation.clsControlTag
        ' The tag object goes on the label, not the grid. Online help is switched off on it after
        ' it is attached.
        lblTOTALRECORDS.Tag = oUltraGridControlTag
        oUltraGridControlTag.UseOnlineHelp = False
    End Sub

    'UserControl 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit Dispose call, not when disposing is
        ' False on the finalizer path. The Nothing check covers a container that was never
        ' created.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base control is disposed on both paths, so its own resources are released even from
        ' the finalizer.
        MyBase.Dispose(disposing)
    End Sub

End Class
