Imports iMESMainMenu

''' <summary>
''' The main window. Its menu (iMESMenuItem) opens the online control chart. While it is open the client session
''' lives through 010: the login file written and the auto log-out started at load, the session cleared on exit.
''' </summary>
Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' A single client handler holds the session for the whole life of the window.
    ''' </summary>
    Public ReadOnly Client As New iMESClientHandler.clsClientHnadler
    Public WithEvents mnuOnlineControlChart As New iMESMenuItem With {.Text = "Online Control Chart"}
    Public WithEvents mnuExit As New iMESMenuItem With {.Text = "Exit"}

    Public Sub New()
        Text = "MESSeries"
        ClientSize = New Size(640, 120)
        Dim mnuFile As New iMESMenuItem With {.Text = "File"}
        mnuFile.MenuItems.Add(mnuExit)
        Dim mnuSPC As New iMESMenuItem With {.Text = "SPC"}
        mnuSPC.MenuItems.Add(mnuOnlineControlChart)
        Menu = New MainMenu(New MenuItem() {mnuFile, mnuSPC})
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The dialog language is set first so that every later message box is translated.
        iMESExceptionManager.ExceptionManager.LanguageMode = LanguageMode
        Client.UserNo = UserNo
        Client.ComputerName = SystemInformation.ComputerName & "/" & Client.getIpAddress()
        ' The "N" format gives 32 hex digits without hyphens.
        Client.SessionID = Guid.NewGuid().ToString("N")
        Client.MESWebServiceHost = MESWebServiceHost
        Client.WriteLoginInfo()
        Client.StartAutoLogout()
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' The window stays open when SystemQuit returns False.
        If Not Client.SystemQuit() Then e.Cancel = True
    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuExit.Click
        ' Close raises FormClosing, so leaving through the menu also goes through SystemQuit.
        Close()
    End Sub

    Private Sub mnuOnlineControlChart_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuOnlineControlChart.Click
        ' A file that was not named or no longer exists only gives a message, and no screen is
        ' opened.
        If InputFile Is Nothing OrElse Not IO.File.Exists(InputFile) Then
            iMESExceptionManager.ExceptionManager.iMESMsgBoxShowDialog("Measurement file not found: " & InputFile, MsgBoxStyle.Exclamation, Text)
            Return
        End If
        Dim screen As New frmOnlineControlChart
        ' The screen is shown, owned by the main window, before Open reads the file and fills the
        ' chart.
        screen.Show(Me)
        screen.Open(InputFile, Client.ComputerName)
    End Sub
End Class
