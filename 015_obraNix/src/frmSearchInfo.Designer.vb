<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearchInfo
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblFind = New System.Windows.Forms.Label()
        Me.txtFind = New System.Windows.Forms.TextBox()
        Me.lblLookIn = New System.Windows.Forms.Label()
        Me.cboLookIn = New System.Windows.Forms.ComboBox()
        Me.lblMatch = New System.Windows.Forms.Label()
        Me.cboMatch = New System.Windows.Forms.ComboBox()
        Me.lblSearch = New System.Windows.Forms.Label()
        Me.cboSearch = New System.Windows.Forms.ComboBox()
        Me.chkMatchCase = New System.Windows.Forms.CheckBox()
        Me.btnFindNext = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblFind
        '
        Me.lblFind.Location = New System.Drawing.Point(12, 15)
        Me.lblFind.Name = "lblFind"
        Me.lblFind.Size = New System.Drawing.Size(70, 18)
        Me.lblFind.Text = "Find what:"
        '
        'txtFind
        '
        Me.txtFind.Location = New System.Drawing.Point(88, 12)
        Me.txtFind.Name = "txtFind"
        Me.txtFind.Size = New System.Drawing.Size(200, 21)
        Me.txtFind.TabIndex = 0
        '
        'lblLookIn
        '
        Me.lblLookIn.Location = New System.Drawing.Point(12, 45)
        Me.lblLookIn.Name = "lblLookIn"
        Me.lblLookIn.Size = New System.Drawing.Size(70, 18)
        Me.lblLookIn.Text = "Look in:"
        '
        'cboLookIn
        '
        Me.cboLookIn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLookIn.Location = New System.Drawing.Point(88, 42)
        Me.cboLookIn.Name = "cboLookIn"
        Me.cboLookIn.Size = New System.Drawing.Size(200, 21)
        Me.cboLookIn.TabIndex = 1
        '
        'lblMatch
        '
        Me.lblMatch.Location = New System.Drawing.Point(12, 75)
        Me.lblMatch.Name = "lblMatch"
        Me.lblMatch.Size = New System.Drawing.Size(70, 18)
        Me.lblMatch.Text = "Match:"
        '
        'cboMatch
        '
        Me.cboMatch.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMatch.Items.AddRange(New Object() {"Any Part of Field", "Whole Field", "Start of Field"})
        Me.cboMatch.Location = New System.Drawing.Point(88, 72)
        Me.cboMatch.Name = "cboMatch"
        Me.cboMatch.Size = New System.Drawing.Size(200, 21)
        Me.cboMatch.TabIndex = 2
        '
        'lblSearch
        '
        Me.lblSearch.Location = New System.Drawing.Point(12, 105)
        Me.lblSearch.Name = "lblSearch"
        Me.lblSearch.Size = New System.Drawing.Size(70, 18)
        Me.lblSearch.Text = "Search:"
        '
        'cboSearch
        '
        Me.cboSearch.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSearch.Items.AddRange(New Object() {"Down", "Up", "All"})
        Me.cboSearch.Location = New System.Drawing.Point(88, 102)
        Me.cboSearch.Name = "cboSearch"
        Me.cboSearch.Size = New System.Drawing.Size(200, 21)
        Me.cboSearch.TabIndex = 3
        '
        'chkMatchCase
        '
        Me.chkMatchCase.Location = New System.Drawing.Point(88, 132)
        Me.chkMatchCase.Name = "chkMatchCase"
        Me.chkMatchCase.Size = New System.Drawing.Size(120, 20)
        Me.chkMatchCase.TabIndex = 4
        Me.chkMatchCase.Text = "Match Case"
        '
        'btnFindNext
        '
        Me.btnFindNext.Location = New System.Drawing.Point(300, 10)
        Me.btnFindNext.Name = "btnFindNext"
        Me.btnFindNext.Size = New System.Drawing.Size(80, 25)
        Me.btnFindNext.TabIndex = 5
        Me.btnFindNext.Text = "Find Next"
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(300, 41)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(80, 25)
        Me.btnClose.TabIndex = 6
        Me.btnClose.Text = "Close"
        '
        'frmSearchInfo
        '
        Me.AcceptButton = Me.btnFindNext
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(392, 165)
        Me.Controls.Add(Me.lblFind)
        Me.Controls.Add(Me.txtFind)
        Me.Controls.Add(Me.lblLookIn)
        Me.Controls.Add(Me.cboLookIn)
        Me.Controls.Add(Me.lblMatch)
        Me.Controls.Add(Me.cboMatch)
        Me.Controls.Add(Me.lblSearch)
        Me.Controls.Add(Me.cboSearch)
        Me.Controls.Add(Me.chkMatchCase)
        Me.Controls.Add(Me.btnFindNext)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmSearchInfo"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Find"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblFind As System.Windows.Forms.Label
    Friend WithEvents txtFind As System.Windows.Forms.TextBox
    Friend WithEvents lblLookIn As System.Windows.Forms.Label
    Friend WithEvents cboLookIn As System.Windows.Forms.ComboBox
    Friend WithEvents lblMatch As System.Windows.Forms.Label
    Friend WithEvents cboMatch As System.Windows.Forms.ComboBox
    Friend WithEvents lblSearch As System.Windows.Forms.Label
    Friend WithEvents cboSearch As System.Windows.Forms.ComboBox
    Friend WithEvents chkMatchCase As System.Windows.Forms.CheckBox
    Friend WithEvents btnFindNext As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
