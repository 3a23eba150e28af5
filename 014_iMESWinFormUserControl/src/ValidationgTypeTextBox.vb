''' <summary>
''' A text box wrapped in a user control that filters keystrokes by ValueType, limits length, and
''' checks the entry when focus leaves. KeyPress turns each key into a character code and sets it to
''' 0 to reject the key. Enter sets FocusColor and Leave sets BlurColor. Leave checks the Mandatory,
''' AutoToUpper and MinValue/MaxValue rules, raises ValidationFailed and pulls focus back when a
''' check fails. The Text and appearance properties of the control are copied to the inner MyTextBox
''' at Load and again whenever they change.
''' </summary>
Public Class ValidationgTypeTextBox

#Region " 變數宣告 "
    Private _mandatory As Boolean
    Private _FocusColor As System.Drawing.Color
    Private _BlurColor As System.Drawing.Color

    ''' <summary>
    ''' No initializer, so this starts as AlphaNum (0), which has no character filter.
    ''' </summary>
    Dim _valuetype As ValMode
    ''' <summary>
    ''' Kept as text and converted with CSng only in Leave. An empty or blank string means no bound.
    ''' </summary>
    Dim _minvalue As String = ""
    Dim _maxvalue As String = ""
    ''' <summary>
    ''' In the mandatory check, ValidationFailed is raised only while this is non-empty. The range
    ''' checks raise the event regardless.
    ''' </summary>
    Dim _errmsg As String = "Mandatory Field"
    Dim _author As String = "Alex Sample"
    Private _readonly As Boolean = False
    Dim _autotoupper As Boolean = False

    Dim _maxlength As Integer = 32767


    Public Event ValidationFailed(ByVal sender As Object, ByVal e As EventArgs)

#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

#Region " 屬性列表 "

    Public Property ValueType() As ValMode
        Get
            Return _valuetype
        End Get
        Set(ByVal Value As ValMode)
            _valuetype = Value
        End Set
    End Property


    Public Property FocusColor() As System.Drawing.Color
        Get
            Return _FocusColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _FocusColor = Value
        End Set
    End Property

    Public Property BlurColor() As System.Drawing.Color
        Get
            Return _BlurColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _BlurColor = Value
        End Set
    End Property

    Public Property Mandatory() As Boolean
        Get
            Return _mandatory
        End Get
        Set(ByVal Value As Boolean)
            _mandatory = Value
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            Return _errmsg
        End Get
        Set(ByVal Value As String)
            _errmsg = Value
        End Set
    End Property

    Public ReadOnly Property Author() As String
        Get
            Return _author
        End Get
    End Property

    Public Property MinValue() As String
        Get
            Return _minvalue
        End Get
        Set(ByVal Value As String)
            _minvalue = Value
        End Set
    End Property
    Public Property MaxValue() As String
        Get
            Return _maxvalue
        End Get
        Set(ByVal Value As String)
            _maxvalue = Value
        End Set
    End Property
    Public Property BrowseOnly() As Boolean
        Get
            Return _readonly
        End Get
        Set(ByVal Value As Boolean)
            _readonly = Value
            ' Applied to the inner box at once, unlike MaxLength, which is enforced only by the
            ' KeyPress check.
            MyTextBox.ReadOnly = _readonly
        End Set
    End Property

    Public Property AutoToUpper() As Boolean
        Get
            Return _autotoupper
        End Get
        Set(ByVal Value As Boolean)
            _autotoupper = Value
        End Set
    End Property

    ''' <summary>
    ''' Checked only in KeyPress against the current text length.
    ''' </summary>
    Public Property MaxLength() As Integer
        Get
            Return _maxlength
        End Get
        Set(ByVal Value As Integer)
            _maxlength = Value
        End Set
    End Property

#End Region

#Region " 物件 KeyPress 事件 "

    Private Sub MyTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyTextBox.KeyPress
        Dim cc As Integer

        ' From here on, cc = 0 means "reject this key"; any other value lets the key through.
        cc = Asc(e.KeyChar)

        ' Once the text holds _maxlength characters, only Backspace (8) and Enter (13) pass. For
        ' example, with MaxLength 5 and text "12345", Len is 5 and 5 > 4, so a sixth digit is
        ' dropped.
        If Len(MyTextBox.Text) > _maxlength - 1 Then
            Select Case cc
                Case 8, 13
                Case Else : cc = 0
            End Select
        End If

        If ValueType = ValMode.Num Then
            Select Case cc
                ' Digits, Backspace and Enter pass unchanged.
                Case 48 To 57, 8, 13
                Case 45 '負號
                    If InStr(MyTextBox.Text, "-") <> 0 Then cc = 0
                    ' A minus is accepted only when none is present and the caret is at position
                    ' 0. Typing "-" after "12" is refused.
                    If MyTextBox.SelectionStart <> 0 Then cc = 0 '負號不是第一個字元喔
                Case 46 '含小數點
                    ' Only one decimal point is allowed, wherever the caret is.
                    If InStr(MyTextBox.Text, ".") <> 0 Then cc = 0
                Case Else
                    cc = 0
            End Select
        ElseIf ValueType = ValMode.Alpha Then
            Select Case cc
                ' Alpha allows only ASCII letters plus Backspace and Enter. Digits, spaces and
                ' punctuation are refused.
                Case Asc("A") To Asc("Z"), Asc("a") To Asc("z"), 8, 13
                Case Else
                    cc = 0
            End Select
        End If

        If cc = 0 Then
            ' Setting Handled stops the character from reaching the text.
            e.Handled = True
            Exit Sub
        Else
            ' Enter is allowed through and also sends a Tab, so pressing Enter moves focus to the
            ' next control.
            If e.KeyChar = Chr(13) Then SendKeys.Send("{TAB}")
            e.Handled = False
        End If
    End Sub

#End Region

#Region " 物件 Leave事件 "

    Private Sub MyTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        MyTextBox.BackColor = BlurColor
        ' A mandatory field that is blank or whitespace fails before any conversion, and focus is
        ' returned so the user must fill it.
        If Trim(MyTextBox.Text).Length = 0 And _mandatory = True Then
            If _errmsg <> "" Then
                RaiseEvent ValidationFailed(Me, New EventArgs())
            End If
            MyTextBox.Focus()
            Exit Sub
        End If
        ' The text is also trimmed here, so "  ab " becomes "AB".
        If MyTextBox.Text.Length > 0 And _autotoupper Then MyTextBox.Text = MyTextBox.Text.Trim.ToUpper
        If ValueType = ValMode.Num Then
            If MyTextBox.Text <> "" Then
                ' A lone "-" or ".", or "-." together, passes the key filter but is not a number,
                ' so it is rejected here before the CSng conversions below.
                If (MyTextBox.Text.Length = 1 And (InStr(MyTextBox.Text, ".") <> 0 Or InStr(MyTextBox.Text, "-") <> 0)) Or MyTextBox.Text = "-." Then
                    RaiseEvent ValidationFailed(Me, New EventArgs())
                    MyTextBox.Focus()
                    Exit Sub
                End If
                Dim valerr As Boolean = False
                ' The bounds are compared as Single values. With MinValue "0", MaxValue "100" and
                ' text "150", the result is 150 > 100, so valerr is set.
                If _minvalue.Trim <> "" Then
                    If CSng(MyTextBox.Text) < CSng(_minvalue) Then
                        valerr = True
                    End If
                End If
                If _maxvalue.Trim <> "" Then
                    If CSng(MyTextBox.Text) > CSng(_maxvalue) Then
                        valerr = True
                    End If
                End If
                ' Both bounds are checked before acting, so a single event is raised even if both
                ' fail.
                If valerr Then
                    RaiseEvent ValidationFailed(Me, New EventArgs())
                    MyTextBox.Focus()
                    Exit Sub
                End If
            End If
        End If


    End Sub

#End Region

#Region " 物件 Get Focus 事件 "

    ''' <summary>
    ''' Selecting all text on entry means the first keystroke replaces the old value.
    ''' </summary>
    Private Sub ValidationgTypeTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        MyTextBox.SelectAll()
        MyTextBox.BackColor = FocusColor
    End Sub

#End Region

#Region " 物件 TextChanged 事件 "

    ''' <summary>
    ''' Together with MyTextBox_TextChanged, this mirrors Text in both directions. Setting the
    ''' control's Text fills the inner box, and typing updates the control's Text.
    ''' </summary>
    Private Sub ValidationgTypeTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.TextChanged
        MyTextBox.Text = MyBase.Text
    End Sub

    Private Sub MyTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyTextBox.TextChanged
        MyBase.Text = MyTextBox.Text
    End Sub

#End Region

#Region " 使用者控制項啟動載入事件 "

    ''' <summary>
    ''' Copies the design-time appearance to the inner box once. The *Changed handlers below keep it
    ''' in step afterwards.
    ''' </summary>
    Private Sub ValidationgTypeTextBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MyTextBox.Font = Me.Font
        MyTextBox.AccessibleDescription = Me.AccessibleDescription
        MyTextBox.AccessibleName = Me.AccessibleName
        MyTextBox.AccessibleRole = Me.AccessibleRole
        MyTextBox.AllowDrop = Me.AllowDrop
        MyTextBox.Anchor = Me.Anchor
        MyTextBox.BackColor = Me.BackColor
        MyTextBox.BackgroundImage = Me.BackgroundImage
        MyTextBox.Cursor = Me.Cursor
        MyTextBox.Enabled = Me.Enabled
        MyTextBox.ForeColor = Me.ForeColor
        MyTextBox.Tag = Me.Tag
        MyTextBox.CausesValidation = Me.CausesValidation

    End Sub

    ''' <summary>
    ''' Keeps the inner box's back colour in step with the control's, so a change overrides the
    ''' Focus/Blur colour until the next Enter or Leave.
    ''' </summary>
    Private Sub ValidationgTypeTextBox_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.BackColorChanged
        MyTextBox.BackColor = MyBase.BackColor
    End Sub

    Private Sub ValidationgTypeTextBox_BackgroundImageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.BackgroundImageChanged
        MyTextBox.BackgroundImage = Me.BackgroundImage
    End Sub

    Private Sub ValidationgTypeTextBox_CursorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.CursorChanged
        MyTextBox.Cursor = Me.Cursor
    End Sub

    Private Sub ValidationgTypeTextBox_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.EnabledChanged
        MyTextBox.Enabled = Me.Enabled
    End Sub

    Private Sub ValidationgTypeTextBox_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.FontChanged
        MyTextBox.Font = Me.Font
    End Sub

    Private Sub ValidationgTypeTextBox_ForeColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ForeColorChanged
        MyTextBox.ForeColor = Me.ForeColor
    End Sub

    Private Sub ValidationgTypeTextBox_CausesValidationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.CausesValidationChanged
        MyTextBox.CausesValidation = Me.CausesValidation
    End Sub

    Private Sub ValidationgTypeTextBox_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        MyTextBox.Visible = Me.Visible
    End Sub

#End Region

End Class

#Region " 列拳型態 "

''' <summary>
''' Selects the KeyPress filter. Num also turns on the range check in Leave, while AlphaNum is
''' limited only by length.
''' </summary>
Public Enum ValMode
    AlphaNum = 0
    Num = 1
    Alpha = 2
End Enum

#End Region
