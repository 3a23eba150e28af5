' Hosts an Infragistics grid with a right-click menu and a hidden record-count footer, and stores
' host settings in properties backed by private fields. Opening the menu calls funInitial_Menu,
' and each menu item then acts on the grid. Hidden Column and Find both use the column held in
' m_oColumn. Save Layout and Clear Layout both use the path in strLayoutFile. When the grid
' initializes its layout, it resolves the layout file name, applies display defaults, raises
' obraNix_InitializeLayOut and then calls funInitial_UltraGrid. Row and print initialization are
' passed on to the host through the control's own events.
Option Strict Off
Option Explicit On
Imports iMESExceptionManager
Imports COM_Kit
Partial Public Class obraNixControl

    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Appearance21 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ScrollBarLook1 As Infragistics.Win.UltraWinScrollBar.ScrollBarLook = New Infragistics.Win.UltraWinScrollBar.ScrollBarLook()
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(obraNixControl))
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.UltraGrid1 = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.cmsContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mitCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mitHideGroupHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitEnableFilter = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitEnableFixedColumn = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mitHiddenColumn = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitExpandAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mitFind = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitSaveLayOut = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitClearLayOut = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitPrint = New System.Windows.Forms.ToolStripMenuItem()
        Me.mitIssueStateChange = New System.Windows.Forms.ToolStripMenuItem()
        Me.UltraGridExcelExporter1 = New Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter(Me.components)
        Me.dlgSaveFile = New System.Windows.Forms.SaveFileDialog()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblTOTALRECORDS = New Infragistics.Win.Misc.UltraLabel()
        Me.numRecords = New Infragistics.Win.UltraWinEditors.UltraNumericEditor()
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsContext.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.numRecords, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UltraGrid1
        '
        Me.UltraGrid1.CausesValidation = False
        Me.UltraGrid1.ContextMenuStrip = Me.cmsContext
        Me.UltraGrid1.Cursor = System.Windows.Forms.Cursors.Default
        Appearance21.ForeColor = System.Drawing.Color.Red
        Me.UltraGrid1.DisplayLayout.GroupByBox.PromptAppearance = Appearance21
        Me.UltraGrid1.DisplayLayout.InterBandSpacing = 0
        Me.UltraGrid1.DisplayLayout.MaxColScrollRegions = 1
        Me.UltraGrid1.DisplayLayout.MaxRowScrollRegions = 1
        Me.UltraGrid1.DisplayLayout.Override.GroupByRowPadding = 0
        Appearance13.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Appearance13.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.UltraGrid1.DisplayLayout.Override.HeaderAppearance = Appearance13
        Appearance15.BorderColor = System.Drawing.Color.Navy
        Appearance15.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.UltraGrid1.DisplayLayout.Override.RowAppearance = Appearance15
        Appearance5.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.UltraGrid1.DisplayLayout.Override.RowSelectorAppearance = Appearance5
        Me.UltraGrid1.DisplayLayout.Override.RowSpacingAfter = 0
        Me.UltraGrid1.DisplayLayout.Override.RowSpacingBefore = 0
        Me.UltraGrid1.DisplayLayout.Override.TemplateAddRowSpacingAfter = 0
        Me.UltraGrid1.DisplayLayout.Override.TemplateAddRowSpacingBefore = 0
        Appearance14.Cursor = System.Windows.Forms.Cursors.Hand
        ScrollBarLook1.Appearance = Appearance14
        Me.UltraGrid1.DisplayLayout.ScrollBarLook = ScrollBarLook1
        Me.UltraGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraGrid1.Location = New System.Drawing.Point(0, 0)
        Me.UltraGrid1.Name = "UltraGrid1"
        Me.UltraGrid1.Size = New System.Drawing.Size(283, 155)
        Me.UltraGrid1.TabIndex = 0
        Me.UltraGrid1.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'cmsContext
        '
        Me.cmsContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mitCopy, Me.ToolStripSeparator1, Me.mitHideGroupHead, Me.mitEnableFilter, Me.mitEnableFixedColumn, Me.ToolStripSeparator2, Me.mitHiddenColumn, Me.mitExpandAll, Me.ToolStripSeparator3, Me.mitFind, Me.mitExport, Me.mitSaveLayOut, Me.mitClearLayOut, Me.mitPrint, Me.mitIssueStateChange})
        Me.cmsContext.Name = "cmsContext"
        Me.cmsContext.Size = New System.Drawing.Size(194, 286)
        '
        'mitCopy
        '
        Me.mitCopy.Image = CType(resources.GetObject("mitCopy.Image"), System.Drawing.Image)
        Me.mitCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mitCopy.Name = "mitCopy"
        Me.mitCopy.Size = New System.Drawing.Size(193, 22)
        Me.mitCopy.Text = "Copy"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(190, 6)
        '
        'mitHideGroupHead
        '
        Me.mitHideGroupHead.Name = "mitHideGroupHead"
        Me.mitHideGroupHead.Size = New System.Drawing.Size(193, 22)
        Me.mitHideGroupHead.Text = "Hide Group Box"
        '
        'mitEnableFilter
        '
        Me.mitEnableFilter.Name = "mitEnableFilter"
        Me.mitEnableFilter.Size = New System.Drawing.Size(193, 22)
        Me.mitEnableFilter.Text = "Enable Filter"
        '
        'mitEnableFixedColumn
        '
        Me.mitEnableFixedColumn.Name = "mitEnableFixedColumn"
        Me.mitEnableFixedColumn.Size = New System.Drawing.Size(193, 22)
        Me.mitEnableFixedColumn.Text = "Enable Fixed Column"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(190, 6)
        '
        'mitHiddenColumn
        '
        Me.mitHiddenColumn.Name = "mitHiddenColumn"
        Me.mitHiddenColumn.Size = New System.Drawing.Size(193, 22)
        Me.mitHiddenColumn.Text = "Hidden Column"
        '
        'mitExpandAll
        '
        Me.mitExpandAll.Name = "mitExpandAll"
        Me.mitExpandAll.Size = New System.Drawing.Size(193, 22)
        Me.mitExpandAll.Text = "Expand All"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(190, 6)
        '
        'mitFind
        '
        Me.mitFind.Image = CType(resources.GetObject("mitFind.Image"), System.Drawing.Image)
        Me.mitFind.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mitFind.Name = "mitFind"
        Me.mitFind.Size = New System.Drawing.Size(193, 22)
        Me.mitFind.Text = "Find"
        '
        'mitExport
        '
        Me.mitExport.Image = CType(resources.GetObject("mitExport.Image"), System.Drawing.Image)
        Me.mitExport.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mitExport.Name = "mitExport"
        Me.mitExport.Size = New System.Drawing.Size(193, 22)
        Me.mitExport.Text = "Export"
        '
        'mitSaveLayOut
        '
        Me.mitSaveLayOut.Name = "mitSaveLayOut"
        Me.mitSaveLayOut.Size = New System.Drawing.Size(193, 22)
        Me.mitSaveLayOut.Text = "Save Layout"
        '
        'mitClearLayOut
        '
        Me.mitClearLayOut.Name = "mitClearLayOut"
        Me.mitClearLayOut.Size = New System.Drawing.Size(193, 22)
        Me.mitClearLayOut.Text = "Clear Layout"
        '
        'mitPrint
        '
        Me.mitPrint.Image = CType(resources.GetObject("mitPrint.Image"), System.Drawing.Image)
        Me.mitPrint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mitPrint.Name = "mitPrint"
        Me.mitPrint.Size = New System.Drawing.Size(193, 22)
        Me.mitPrint.Text = "Print"
        '
        'mitIssueStateChange
        '
        Me.mitIssueStateChange.Name = "mitIssueStateChange"
        Me.mitIssueStateChange.Size = New System.Drawing.Size(193, 22)
        Me.mitIssueStateChange.Text = "IssueState Change"
        '
        'UltraGridExcelExporter1
        '
        Me.UltraGridExcelExporter1.ExportValueLists = False
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.lblTOTALRECORDS)
        Me.FlowLayoutPanel1.Controls.Add(Me.numRecords)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 155)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(283, 29)
        Me.FlowLayoutPanel1.TabIndex = 1
        Me.FlowLayoutPanel1.Visible = False
        '
        'lblTOTALRECORDS
        '
        Appearance2.TextHAlignAsString = "Left"
        Appearance2.TextVAlignAsString = "Middle"
        Me.lblTOTALRECORDS.Appearance = Appearance2
        Me.lblTOTALRECORDS.AutoSize = True
        Me.lblTOTALRECORDS.Location = New System.Drawing.Point(3, 6)
        Me.lblTOTALRECORDS.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.lblTOTALRECORDS.Name = "lblTOTALRECORDS"
        Me.lblTOTALRECORDS.Size = New System.Drawing.Size(43, 14)
        Me.lblTOTALRECORDS.TabIndex = 10
        Me.lblTOTALRECORDS.Text = "Records"
        '
        'numRecords
        '
        Appearance1.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Appearance1.BorderAlpha = Infragistics.Win.Alpha.Transparent
        Appearance1.BorderColor = System.Drawing.Color.Transparent
        Appearance1.TextHAlignAsString = "Left"
        Me.numRecords.Appearance = Appearance1
        Me.numRecords.BackColor = System.Drawing.Color.Transparent
        Me.numRecords.Enabled = False
        Me.numRecords.FormatString = "#,##0"
        Me.numRecords.Location = New System.Drawing.Point(52, 3)
        Me.numRecords.Name = "numRecords"
        Me.numRecords.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.numRecords.ReadOnly = True
        Me.numRecords.Size = New System.Drawing.Size(68, 21)
        Me.numRecords.TabIndex = 9
        '
        'obraNixControl
        '
        Me.Controls.Add(Me.UltraGrid1)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Name = "obraNixControl"
        Me.Size = New System.Drawing.Size(283, 184)
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsContext.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        CType(Me.numRecords, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Public Property Identity() As String
        Get
            Identity = _Identity
        End Get
        Set(ByVal Value As String)
            _Identity = Value
        End Set
    End Property

    Public Property IdentityForm() As String
        Get
            IdentityForm = _IdentityForm
        End Get
        Set(ByVal Value As String)
            _IdentityForm = Value
        End Set
    End Property

    Public Property UserNo() As String
        Get
            UserNo = _UserNo
        End Get
        Set(ByVal Value As String)
            _UserNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only view of m_searchInfo, so callers can read the search state but cannot replace it
    ''' through this property.
    ''' </summary>
    Public ReadOnly Property SearchInfo() As Object
        Get
            SearchInfo = m_searchInfo
        End Get
    End Property

    Public Property PrintLandscape() As Boolean
        Get
            PrintLandscape = _PrintLandscape
        End Get
        Set(ByVal value As Boolean)
            _PrintLandscape = value
        End Set
    End Property

    ''' <summary>
    ''' Zoom is the print scale factor.
    ''' </summary>
    Public Property PrintZoom() As Double
        Get
            Return _PrintZoom
        End Get
        Set(ByVal Value As Double)
            ' Any value that is not positive falls back to 1, not to the previous value: 0 or -0.5
            ' becomes 1, while 1.5 is kept. NaN also fails the test and becomes 1.
            If Value > 0 Then
                _PrintZoom = Value
            Else
                _PrintZoom = 1
            End If
        End Set
    End Property

    Public Property PrintPageHeader() As String
        Get
            Return _PrintPageHeader
        End Get
        Set(ByVal Value As String)
            _PrintPageHeader = Value
        End Set

    End Property

    Public Property PrintPageFooter() As String
        Get
            Return _PrintPageFooter
        End Get
        Set(ByVal Value As String)
            _PrintPageFooter = Value
        End Set
    End Property

    Public Property PrintPageHeaderHeight() As Integer
        Get
            Return _PrintPageHeaderHeight
        End Get
        Set(ByVal Value As Integer)
            ' A negative height is ignored and the previous height is kept. Setting -5 after 20
            ' leaves 20, unlike PrintZoom, which resets.
            If Value >= 0 Then

                _PrintPageHeaderHeight = Value
            End If
        End Set
    End Property

    Public Property PrintPageFooterHeight() As Integer
        Get
            Return _PrintPageFooterHeight
        End Get
        Set(ByVal Value As Integer)
            If Value >= 0 Then

                _PrintPageFooterHeight = Value
            End If
        End Set
    End Property

    Public Property PrintFitWidthToPages() As Integer
        Get
            Return _PrintFitWidthToPages
        End Get
        Set(ByVal Value As Integer)
            ' Only counts of one or more are accepted; 0 or a negative value leaves the previous
            ' page count unchanged.
            If Value > 0 Then

                _PrintFitWidthToPages = Value
            End If
        End Set
    End Property

    Public Property PrintPageFooterHAlign() As Infragistics.Win.HAlign
        Get
            Return _PrintPageFooterHAlign
        End Get
        Set(ByVal Value As Infragistics.Win.HAlign)
            _PrintPageFooterHAlign = Value
        End Set
    End Property

    Public Property PrintPageHeaderHAlign() As Infragistics.Win.HAlign
        Get
            Return _PrintPageHeaderHAlign
        End Get
        Set(ByVal Value As Infragistics.Win.HAlign)
            _PrintPageHeaderHAlign = Value
        End Set
    End Property

    Public Property GroupBoxPromptText() As String
        Get
            GroupBoxPromptText = _GroupBoxPromptText
        End Get
        Set(ByVal Value As String)
            _GroupBoxPromptText = Value
        End Set
    End Property

    Public Property GroupBoxTextForeColor() As System.Drawing.Color
        Get
            GroupBoxTextForeColor = _GroupBoxTextForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _GroupBoxTextForeColor = Value
        End Set

    End Property

    Public Property LayOutFilePath() As String
        Get
            Return _LayOutFilePath
        End Get
        Set(ByVal Value As String)
            _LayOutFilePath = Value
        End Set
    End Property

    Public Property EnterDirection() As EnterDirectionEnum
        Get
            EnterDirection = _EnterDirection
        End Get
        Set(ByVal Value As EnterDirectionEnum)
            _EnterDirection = Value
        End Set
    End Property

    ''' <summary>
    ''' This property and the next two can be set but not read; their setters only store the value.
    ''' </summary>
    Public WriteOnly Property IssueStateMenuVisable() As Boolean
        Set(ByVal Value As Boolean)
            _IssueStateMenuVisable = Value
        End Set
    End Property

    Public WriteOnly Property IssueStateMenuEnable() As Boolean
        Set(ByVal Value As Boolean)
            _IssueStateMenuEnable = Value
        End Set
    End Property

    Public WriteOnly Property IssueStateAddXml_Edit() As String
        Set(ByVal Value As String)
            _IssueStateAddXml_Edit = Value
        End Set
    End Property

    Public Property ShowStatusBar() As Boolean
        Get
            Return _ShowStatusBar
        End Get
        Set(ByVal Value As Boolean)
            ' The setter only stores the flag; it does not show or hide FlowLayoutPanel1 here, and
            ' that panel starts hidden.
            _ShowStatusBar = Value
        End Set
    End Property

    Public Property BRFormNotShowStatusBar() As Boolean
        Get
            Return _BRFormNotShowStatusBar
        End Get
        Set(ByVal Value As Boolean)
            _BRFormNotShowStatusBar = Value
        End Set
    End Property

    ''' <summary>
    ''' Multi-cell copy is enabled first so that the Copy action on the next line is allowed. The
    ''' setting stays in effect afterwards and replaces any other multi-cell operations that were
    ''' allowed.
    ''' </summary>
    Private Sub mitCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitCopy.Click
        UltraGrid1.DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Copy
        UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.Copy)
    End Sub

    ''' <summary>
    ''' Resets IssueState through funExeIssueTable for each selected row, using the form name, 0 and
    ''' the row's ID condition. If at least one call succeeds, it reloads the host form by calling
    ''' its "&lt;FormName&gt;_Load" method through reflection.
    ''' </summary>
    Private Sub mitIssueStateChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitIssueStateChange.Click
        Dim bSuccess As Boolean = False
        Dim bSuccessAll As Boolean = False

        Try
            '** 針對多選的行做處理
            If UltraGrid1.ActiveRow IsNot Nothing Then
                '** 沒有選取的行時，執行選取的動作
                If UltraGrid1.ActiveRow.Selected = False Then
                    ' Selecting the active row makes a single right-clicked row count as the
                    ' selection, even when the user selected nothing.
                    UltraGrid1.ActiveRow.Selected = True
                End If

                If UltraGrid1.Selected.Rows.Count = 0 Then Exit Sub

                ' A group-by row has no data cells, so reading IssueState from it would fail.
                If UltraGrid1.Selected.Rows(0).IsGroupByRow Then Exit Sub

                ' Only the first selected row is tested. Other selected rows are processed even if
                ' their IssueState is 0.
                If UltraGrid1.Selected.Rows(0).Cells("IssueState").Value <> 0 Then

                    For Each oCurrRow As Infragistics.Win.UltraWinGrid.UltraGridRow In UltraGrid1.Selected.Rows
                        bSuccess = funExeIssueTable(Me.FindForm.Name, 0, funGetIDConditionForUltragrid(oCurrRow))
                        ' The loop stops at the first failure but keeps earlier successes. With
                        ' rows A, B and C where B fails, A is updated, C is never tried, and
                        ' bSuccessAll is still True, so the reload runs.
                        If bSuccess = True Then
                            bSuccessAll = True
                        Else
                            Exit For
                        End If
                    Next

                    If bSuccessAll = True Then

                        ' These two forms get a three-argument Load call with True as the extra
                        ' argument; every other form gets only sender and e. GetMethod searches
                        ' public and non-public instance members.
                        If Me.FindForm.Name = "frmProductBasis" Or Me.FindForm.Name = "frmProductBasisPKG" Then
                            Dim oMethod As System.Reflection.MethodInfo = Me.ParentForm.GetType.GetMethod(Me.FindForm.Name & "_Load", System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
                            oMethod.Invoke(Me.FindForm, New Object() {sender, e, True})
                        Else
                            Dim oMethod As System.Reflection.MethodInfo = Me.ParentForm.GetType.GetMethod(Me.FindForm.Name & "_Load", System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
                            oMethod.Invoke(Me.FindForm, New Object() {sender, e})
                        End If

                    End If
                Else
                    ExceptionManager.iMESMsgBoxShowDialog(clsKit.ChgTranslateName_Msg("0000-200021", "[%PLEASE CHOOSE ACTIVE OR UNUSED OR PENDING DATA%]"), MsgBoxStyle.Critical, Me.FindForm.Text)
                End If
            End If
        Catch ex As Exception
            ' Any exception in this handler, including one from the reflective reload, shows this
            ' message and closes the host form.
            ExceptionManager.iMESMsgBoxShowDialog(clsKit.ChgTranslateName_Msg("0000-003000", "[%Please reopen the graphical user interface%]"), MsgBoxStyle.Information, Me.FindForm.Text)
            Me.FindForm.Close()
        End Try


    End Sub

    Private Sub mitHideGroupHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitHideGroupHead.Click
        ' Checked means the group-by box is hidden and grouping is disallowed; each click flips
        ' both together.
        If mitHideGroupHead.Checked Then
            mitHideGroupHead.Checked = False
            UltraGrid1.DisplayLayout.GroupByBox.Hidden = False
            UltraGrid1.DisplayLayout.Override.AllowGroupBy = Infragistics.Win.DefaultableBoolean.[True]
        Else
            mitHideGroupHead.Checked = True
            UltraGrid1.DisplayLayout.GroupByBox.Hidden = True
            UltraGrid1.DisplayLayout.Override.AllowGroupBy = Infragistics.Win.DefaultableBoolean.[False]
        End If
    End Sub

    Private Sub mitEnableFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitEnableFilter.Click
        If mitEnableFilter.Checked Then
            mitEnableFilter.Checked = False
            UltraGrid1.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[False]
        Else
            mitEnableFilter.Checked = True
            UltraGrid1.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[True]
        End If
    End Sub

    Private Sub mitEnableFixedColumn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitEnableFixedColumn.Click
        If mitEnableFixedColumn.Checked Then
            mitEnableFixedColumn.Checked = False
        Else
            mitEnableFixedColumn.Checked = True
        End If
        ' The fixed-header setting follows the menu check state after the toggle.
        UltraGrid1.DisplayLayout.UseFixedHeaders = mitEnableFixedColumn.Checked

    End Sub

    Private Sub mitHiddenColumn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitHiddenColumn.Click
        ' The column is cleared after hiding it, so a second click does nothing until m_oColumn is
        ' set again.
        If Not (m_oColumn Is Nothing) Then
            m_oColumn.Hidden = True
            m_oColumn = Nothing
        End If
    End Sub

    Private Sub mitExpandAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitExpandAll.Click
        If mitExpandAll.Checked Then
            mitExpandAll.Checked = False
            ' True applies the collapse or expand to all nested levels. InitializeRow also reads
            ' this check state for rows that load later.
            UltraGrid1.Rows.CollapseAll(True)
        Else
            mitExpandAll.Checked = True
            UltraGrid1.Rows.ExpandAll(True)
        End If
    End Sub

    Private Sub mitFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitFind.Click
        If m_oColumn Is Nothing Then Exit Sub
        ' One frmSearchInfo instance is created on first use and reused on later clicks. It
        ' searches the column under m_oColumn.
        If m_searchForm Is Nothing Then
            m_searchForm = New frmSearchInfo
        End If

        m_searchForm.ShowMe(Me, m_oColumn.Key)
    End Sub

    Private Sub mitExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitExport.Click


        Dim starttime As Date
        starttime = Date.Now
        Dim TmpTime As TimeSpan

        Dim sFile As String
        ' An empty name from funGetFileName means no export and no message.
        sFile = funGetFileName()

        If sFile <> "" Then

            Try
                ' Only a name ending in ".xls" uses the exporter's default format. Every other
                ' name is written as a 2007 workbook. A name shorter than four
                ' characters throws in Substring, and the Catch below reports it.
                If sFile.Substring(sFile.Length - 4, 4).ToLower = ".xls" Then

                    UltraGridExcelExporter1.Export(UltraGrid1, sFile)

                Else
                    UltraGridExcelExporter1.Export(UltraGrid1, sFile, Infragistics.Documents.Excel.WorkbookFormat.Excel2007)
                End If
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                Exit Sub
            End Try

            TmpTime = Date.Now.Subtract(starttime)
            ' TmpTime.Seconds is only the seconds component, not the total. An export taking 65.2
            ' seconds reports "5sec : 200msec".
            MessageBox.Show("Exported " & totalRowNum & " rows in " & TmpTime.Seconds & "sec : " & TmpTime.Milliseconds & "msec" & vbCrLf & vbCrLf & "File: " & sFile)

        End If
    End Sub

    Private Sub mitSaveLayOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitSaveLayOut.Click

        ' A blank or whitespace-only path stops the save with a message, so the layout is never
        ' saved to an empty path.
        If Trim(strLayoutFile) = "" Then

            MsgBox("File Name Doesn't Exist!")

            Exit Sub
        Else
            UltraGrid1.DisplayLayout.Save(strLayoutFile)
        End If

    End Sub

    ''' <summary>
    ''' Deletes the saved layout file only; the layout currently shown in the grid is not reset. A
    ''' blank path is ignored silently, unlike in Save Layout.
    ''' </summary>
    Private Sub mitClearLayOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitClearLayOut.Click
        If Trim(strLayoutFile) = "" Then
            Exit Sub
        End If

        If System.IO.File.Exists(strLayoutFile) Then
            System.IO.File.Delete(strLayoutFile)
        End If

    End Sub

    Private Sub mitPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitPrint.Click
        ' The preview includes all row property categories. UltraGrid1_InitializePrint passes the
        ' print settings to the host first.
        UltraGrid1.PrintPreview(Infragistics.Win.UltraWinGrid.RowPropertyCategories.All)
    End Sub

    Private Sub cmsContext_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsContext.Opening
        ' The menu is rebuilt every time it opens, so item states reflect the current grid.
        funInitial_Menu()
    End Sub


    ''' <summary>
    ''' The layout file name is resolved before anything else. The defaults below are applied before
    ''' the host event fires, so the host's handlers can override them. funInitial_UltraGrid runs
    ''' last, after those handlers.
    ''' </summary>
    Private Sub UltraGrid1_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles UltraGrid1.InitializeLayout

        '*LayOut File Name
        funInitial_LayOut_FileName()

        With e.Layout

            .Bands(0).AutoPreviewEnabled = True
            .ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate

            ' These settings are reapplied on each layout initialization and replace the red
            ' prompt colour set by the designer.
            .GroupByBox.Prompt = GroupBoxPromptText

            .GroupByBox.PromptAppearance.ForeColor = GroupBoxTextForeColor

        End With

        With UltraGrid1.DisplayLayout
            .ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.MultiBand
            .ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
            .Override.RowFilterMode = Infragistics.Win.UltraWinGrid.RowFilterMode.AllRowsInBand
            .Override.FilteredInCellAppearance.BackColor = Color.LightYellow
            .Override.FilteredInCellAppearance.ForeColor = Color.Blue
            .Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
            ' do not accept vbPaste when user press ctrl+v
            .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False

            .Override.FixedHeaderAppearance.BackColor = Color.LightYellow
            .Override.FixedHeaderAppearance.ForeColor = Color.Blue
            .Override.FixedCellAppearance.BackColor = Color.LightYellow
            .Override.FixedCellAppearance.ForeColor = Color.Blue
            .Override.FixedCellSeparatorColor = Color.Blue

            ' @@@DO NOT ALLOW USER TO DELETE ANY ROW END @@@
            .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
            ' @@@DO NOT ALLOW USER TO DELETE ANY ROW END @@@

        End With

        ' The host gets new event arguments built from the same Layout object, so its changes
        ' apply to this grid.
        RaiseEvent obraNix_InitializeLayOut(Me, New Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs(e.Layout))


        funInitial_UltraGrid()

    End Sub

    Private Sub UltraGrid1_InitializePrint(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelablePrintEventArgs) Handles UltraGrid1.InitializePrint
        ' The original arguments are passed through, so a handler can change or cancel the print.
        RaiseEvent obraNix_InitializePrint(Me, e)
    End Sub

    Private Sub UltraGrid1_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles UltraGrid1.InitializeRow
        If mitExpandAll.Checked Then
            ' Only top-band rows are expanded while Expand All is checked; child bands keep their
            ' own state.
            If e.Row.Band.Index = 0 Then
                e.Row.Expanded = True
            End If
        End If
        ' The row and its ReInitialize flag are passed to the host in new arguments after the
        ' expansion is applied.
        RaiseEvent obraNix_InitializeRow(Me, New Infragistics.Win.UltraWinGrid.InitializeRowEventArgs(e.Row, e.ReInitialize))
    End Sub
End Class
