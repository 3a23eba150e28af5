Partial Class obraNixControl
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents UltraGridExcelExporter1 As Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter
    Friend WithEvents dlgSaveFile As System.Windows.Forms.SaveFileDialog
    Friend WithEvents cmsContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mitCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mitHideGroupHead As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitEnableFilter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitEnableFixedColumn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mitHiddenColumn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitExpandAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mitFind As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitSaveLayOut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitClearLayOut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitPrint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mitIssueStateChange As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents lblTOTALRECORDS As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents numRecords As Infragistics.Win.UltraWinEditors.UltraNumericEditor
End Class
