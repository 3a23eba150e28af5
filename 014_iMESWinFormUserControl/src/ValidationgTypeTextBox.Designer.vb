Partial Class ValidationgTypeTextBox
    Inherits System.Windows.Forms.UserControl

    'UserControl 覆寫 Dispose 以清除元件清單。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows Form 設計工具需要使用到這個程序
    Private components As System.ComponentModel.IContainer

    Friend WithEvents MyTextBox As System.Windows.Forms.TextBox

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.MyTextBox = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'MyTextBox
        '
        Me.MyTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyTextBox.Name = "MyTextBox"
        Me.MyTextBox.TabIndex = 0
        Me.MyTextBox.Text = ""
        '
        'ValidationgTypeTextBox
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.MyTextBox})
        Me.Name = "ValidationgTypeTextBox"
        Me.Size = New System.Drawing.Size(100, 21)
        Me.ResumeLayout(False)

    End Sub

End Class
