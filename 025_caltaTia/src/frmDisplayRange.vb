' Edits the X and Y display ranges held by two DisplayRange objects that the caller supplies. Load
' copies their bounds into four text boxes, and Enter in any box closes the form. The Closing
' handler validates the entries and cancels the close on an error, then writes them back, widening
' X to whole sample blocks when a sample size is set.
Imports System.ComponentModel

Partial Public Class frmDisplayRange

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Both must be assigned before the form loads, since Load reads their bounds directly.
    ''' </summary>
    Public dreXAxis As DisplayRange
    Public dreYAxis As DisplayRange
    Public intSampleSize As Integer = 0
    Public intXAxisStart As Integer = 1

    Private Sub frmDisplayRange_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        ' Any empty or non-numeric box keeps the form open so the user can correct it.
        If txtXAxisFrom.Text = "" Or (Not IsNumeric(txtXAxisFrom.Text)) Or txtXAxisTo.Text = "" Or (Not IsNumeric(txtXAxisTo.Text)) Or txtYAxisFrom.Text = "" Or (Not IsNumeric(txtYAxisFrom.Text)) Or txtYAxisTo.Text = "" Or (Not IsNumeric(txtYAxisTo.Text)) Then
            MsgBox("Setting Error!")
            e.Cancel = True
            Exit Sub
        End If
        ' X bounds compare as integers and Y bounds as singles, and equal bounds count as an
        ' error.
        If CInt(txtXAxisFrom.Text) >= CInt(txtXAxisTo.Text) Or CSng(txtYAxisFrom.Text) >= CSng(txtYAxisTo.Text) Then
            MsgBox("Setting Error!")
            e.Cancel = True
            Exit Sub
        End If
        If intSampleSize <> 0 Then
            intXAxisStart -= 1
            ' With sample size 10 and start 1 (offset 0), From 25 gives remainder 5 and becomes
            ' 21. From 30 gives remainder 0 and also becomes 21, the first index of its block.
            Dim intNotPassX As Integer = (CDbl(txtXAxisFrom.Text) - intXAxisStart) Mod intSampleSize
            If CDbl(txtXAxisFrom.Text) <= 0 Then
                dreXAxis.DisplayFrom = CInt(txtXAxisFrom.Text)
            ElseIf intNotPassX <> 0 Then
                dreXAxis.DisplayFrom = CDbl(txtXAxisFrom.Text) - intNotPassX + 1
            ElseIf intNotPassX = 0 Then
                dreXAxis.DisplayFrom = CDbl(txtXAxisFrom.Text) - (intSampleSize - 1)
            End If

            ' To snaps to the end of its block: 25 gives remainder 5 and becomes 30, and 30 stays
            ' 30. Non-positive values are kept as entered.
            intNotPassX = (CDbl(txtXAxisTo.Text) - intXAxisStart) Mod intSampleSize
            If CDbl(txtXAxisTo.Text) <= 0 Or intNotPassX = 0 Then
                dreXAxis.DisplayTo = CInt(txtXAxisTo.Text)
            ElseIf intNotPassX <> 0 Then
                dreXAxis.DisplayTo = CDbl(txtXAxisTo.Text) + intSampleSize - intNotPassX
            End If
        Else
            dreXAxis.DisplayFrom = CInt(txtXAxisFrom.Text)
            dreXAxis.DisplayTo = CInt(txtXAxisTo.Text)
        End If

        dreYAxis.DisplayFrom = CSng(txtYAxisFrom.Text)
        dreYAxis.DisplayTo = CSng(txtYAxisTo.Text)
    End Sub

    Private Sub frmDisplayRange_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        txtXAxisFrom.Text = dreXAxis.DisplayFrom
        txtXAxisTo.Text = dreXAxis.DisplayTo
        txtYAxisFrom.Text = dreYAxis.DisplayFrom
        txtYAxisTo.Text = dreYAxis.DisplayTo

    End Sub

    ''' <summary>
    ''' Closing through Enter still runs the Closing validation, so bad input keeps the form open.
    ''' </summary>
    Private Sub txtXAxisTo_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtXAxisTo.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then Me.Close()
    End Sub

    Private Sub txtXAxisFrom_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtXAxisFrom.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then Me.Close()
    End Sub

    Private Sub txtYAxisTo_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtYAxisTo.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then Me.Close()
    End Sub

    Private Sub txtYAxisFrom_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtYAxisFrom.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then Me.Close()
    End Sub
End Class
