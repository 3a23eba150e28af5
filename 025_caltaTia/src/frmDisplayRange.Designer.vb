Partial Public Class frmDisplayRange
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtXAxisFrom As System.Windows.Forms.TextBox
    Friend WithEvents txtXAxisTo As System.Windows.Forms.TextBox
    Friend WithEvents txtYAxisTo As System.Windows.Forms.TextBox
    Friend WithEvents txtYAxisFrom As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtXAxisFrom = New System.Windows.Forms.TextBox
        Me.txtXAxisTo = New System.Windows.Forms.TextBox
        Me.txtYAxisTo = New System.Windows.Forms.TextBox
        Me.txtYAxisFrom = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "X Axis :"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(152, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 23)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "TO"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(80, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 23)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "FROM"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(8, 64)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 23)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Y Axis :"
        '
        'txtXAxisFrom
        '
        Me.txtXAxisFrom.Location = New System.Drawing.Point(72, 32)
        Me.txtXAxisFrom.Name = "txtXAxisFrom"
        Me.txtXAxisFrom.Size = New System.Drawing.Size(56, 22)
        Me.txtXAxisFrom.TabIndex = 4
        Me.txtXAxisFrom.Text = ""
        Me.txtXAxisFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtXAxisTo
        '
        Me.txtXAxisTo.Location = New System.Drawing.Point(136, 32)
        Me.txtXAxisTo.Name = "txtXAxisTo"
        Me.txtXAxisTo.Size = New System.Drawing.Size(56, 22)
        Me.txtXAxisTo.TabIndex = 5
        Me.txtXAxisTo.Text = ""
        Me.txtXAxisTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtYAxisTo
        '
        Me.txtYAxisTo.Location = New System.Drawing.Point(136, 64)
        Me.txtYAxisTo.Name = "txtYAxisTo"
        Me.txtYAxisTo.Size = New System.Drawing.Size(56, 22)
        Me.txtYAxisTo.TabIndex = 7
        Me.txtYAxisTo.Text = ""
        Me.txtYAxisTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtYAxisFrom
        '
        Me.txtYAxisFrom.Location = New System.Drawing.Point(72, 64)
        Me.txtYAxisFrom.Name = "txtYAxisFrom"
        Me.txtYAxisFrom.Size = New System.Drawing.Size(56, 22)
        Me.txtYAxisFrom.TabIndex = 6
        Me.txtYAxisFrom.Text = ""
        Me.txtYAxisFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'frmDisplayRange
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 15)
        Me.ClientSize = New System.Drawing.Size(208, 101)
        Me.Controls.Add(Me.txtYAxisTo)
        Me.Controls.Add(Me.txtYAxisFrom)
        Me.Controls.Add(Me.txtXAxisTo)
        Me.Controls.Add(Me.txtXAxisFrom)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDisplayRange"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Axis Display Range Setting"
        Me.ResumeLayout(False)

    End Sub

End Class
