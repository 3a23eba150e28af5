Partial Class lorviDorControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
                colActualBars.Clear()
                colBars.Clear()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Required by the Control Designer
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    Friend WithEvents picBarChart As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.picBarChart = New System.Windows.Forms.PictureBox
        CType(Me.picBarChart, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picBarChart
        '
        Me.picBarChart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picBarChart.Location = New System.Drawing.Point(0, 0)
        Me.picBarChart.Name = "picBarChart"
        Me.picBarChart.Size = New System.Drawing.Size(150, 150)
        Me.picBarChart.TabIndex = 0
        Me.picBarChart.TabStop = False
        '
        'ZenvotoBarChart
        '
        Me.Controls.Add(Me.picBarChart)
        Me.Name = "ZenvotoBarChart"
        CType(Me.picBarChart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
