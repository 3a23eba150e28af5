Imports System.Reflection
Imports Xunit
Imports iMESWinFormUserControl

' WinForms: run under xvfb-run -a. The control sits on a shown form next to a plain TextBox; moving the
' focus between them gives the control its Enter and Leave as a user's Tab or click would.
Public Class ValidationgTypeTextBoxTests
    Implements IDisposable

    Private ReadOnly form As New Form With {.ShowInTaskbar = False}
    Private ReadOnly box As New ValidationgTypeTextBox With {.Location = New Point(10, 10)}
    Private ReadOnly other As New TextBox With {.Location = New Point(10, 40)}
    Private failures As Integer

    Public Sub New()
        form.Controls.Add(box)
        form.Controls.Add(other)
        AddHandler box.ValidationFailed, Sub(s, e) failures += 1
        form.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
        form.Dispose()
    End Sub

    Private ReadOnly Property Inner As TextBox
        Get
            Return CType(box.Controls(0), TextBox)
        End Get
    End Property

    ' A key typed into the inner box; True when the control lets it through.
    Private Function Typed(c As Char) As Boolean
        Dim e As New KeyPressEventArgs(c)
        GetType(Control).GetMethod("OnKeyPress", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Inner, New Object() {e})
        If Not e.Handled AndAlso c <> ChrW(8) Then
            Dim at = Inner.SelectionStart
            Inner.Text = Inner.Text.Insert(at, c)
            Inner.SelectionStart = at + 1
        End If
        Return Not e.Handled
    End Function

    ' Enters the control with the given text and leaves it for the other box; returns the failures raised.
    Private Function LeaveWith(text As String) As Integer
        failures = 0
        box.Text = text
        box.Focus()
        Application.DoEvents()
        other.Focus()
        Application.DoEvents()
        Return failures
    End Function

    <Fact>
    Public Sub Keys_are_filtered_by_value_type_and_length()
        box.ValueType = ValMode.Num
        Assert.True(Typed("-"c))
        Assert.False(Typed("-"c))      ' one minus only
        Assert.True(Typed("1"c))
        Assert.False(Typed("a"c))
        Assert.True(Typed("."c))
        Assert.False(Typed("."c))      ' one point only
        Assert.True(Typed("5"c))
        Assert.Equal("-1.5", box.Text)
        box.Text = "12"
        Inner.SelectionStart = 1
        Assert.False(Typed("-"c))      ' minus only in front

        box.Text = ""
        box.ValueType = ValMode.Alpha
        box.MaxLength = 3
        Assert.True(Typed("a"c))
        Assert.False(Typed("1"c))
        Assert.True(Typed("B"c))
        Assert.True(Typed("c"c))
        Assert.False(Typed("d"c))      ' full
        Assert.True(Typed(ChrW(8)))    ' backspace still goes through
        Assert.Equal("aBc", box.Text)

        box.ValueType = ValMode.AlphaNum
        box.MaxLength = 10
        Assert.True(Typed("-"c))
    End Sub

    <Fact>
    Public Sub Leaving_checks_mandatory_and_range_and_raises_ValidationFailed()
        box.Mandatory = True
        Assert.Equal(1, LeaveWith("   "))
        box.ErrorMessage = ""
        Assert.Equal(0, LeaveWith(""))   ' no message, no event

        box.Mandatory = False
        box.ValueType = ValMode.Num
        box.MinValue = "0"
        box.MaxValue = "100"
        Assert.Equal(0, LeaveWith("100"))
        Assert.Equal(1, LeaveWith("100.5"))
        Assert.Equal(1, LeaveWith("-1"))
        Assert.Equal(1, LeaveWith("-"))
        Assert.Equal(1, LeaveWith("-."))
        Assert.Equal(0, LeaveWith(""))

        box.ValueType = ValMode.AlphaNum
        box.AutoToUpper = True
        Assert.Equal(0, LeaveWith(" lot01 "))
        Assert.Equal("LOT01", box.Text)
    End Sub

End Class
