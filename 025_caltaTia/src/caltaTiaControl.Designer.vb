Partial Class caltaTiaControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)

        If Not IsNothing(arlDataGroup) Then arlDataGroup.Clear()
        If Not IsNothing(arlFigures) Then arlFigures.Clear()
        If Not IsNothing(arlSeparateLines) Then arlSeparateLines.Clear()
        If Not IsNothing(arlHorizontalLines) Then arlHorizontalLines.Clear()
        If Not IsNothing(arlClickedDataPoints) Then arlClickedDataPoints.Clear()
        If Not IsNothing(arlPictureBox) Then arlPictureBox.Clear()

        dreXAxis = Nothing
        dreYAxis = Nothing

        arlDataGroup = Nothing
        arlFigures = Nothing
        arlSeparateLines = Nothing
        arlHorizontalLines = Nothing
        arlClickedDataPoints = Nothing
        arlPictureBox = Nothing

        If Not IsNothing(objBitmap) Then
            objBitmap.Dispose()
        End If

        If Not IsNothing(objGraphics) Then
            objGraphics.Dispose()
        End If
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents picLineChart As System.Windows.Forms.PictureBox
    Friend WithEvents POPMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuDisplayRange As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.picLineChart = New System.Windows.Forms.PictureBox()
        Me.POPMenu = New System.Windows.Forms.ContextMenu()
        Me.mnuDisplayRange = New System.Windows.Forms.MenuItem()
        Me.SuspendLayout()
        '
        'picLineChart
        '
        Me.picLineChart.ContextMenu = Me.POPMenu
        Me.picLineChart.Location = New System.Drawing.Point(7, 7)
        Me.picLineChart.Name = "picLineChart"
        Me.picLineChart.Size = New System.Drawing.Size(417, 113)
        Me.picLineChart.TabIndex = 1
        Me.picLineChart.TabStop = False
        '
        'POPMenu
        '
        Me.POPMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuDisplayRange})
        '
        'mnuDisplayRange
        '
        Me.mnuDisplayRange.Index = 0
        Me.mnuDisplayRange.Text = "座標設定"
        '
        'ZenvotoLineChartControl
        '
        Me.AutoScroll = True
        Me.Controls.Add(Me.picLineChart)
        Me.Name = "ZenvotoLineChartControl"
        Me.Size = New System.Drawing.Size(424, 232)
        Me.ResumeLayout(False)

    End Sub
End Class
