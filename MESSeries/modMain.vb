Imports System.Configuration
Imports System.Xml

''' <summary>
''' The client program's start: its settings from MESSeries.exe.config (the web service host where 005, 009 and 015
''' read it, Environment/Production/@MesWebServiceHost; LanguageMode; UserNo), the measurement file named on the
''' command line, and the main form.
''' </summary>
Public Module modMain
    Public MESWebServiceHost As String
    Public LanguageMode As String
    Public UserNo As String
    Public InputFile As String

    Public Sub Main(ByVal args() As String)
        Dim config As New XmlDocument
        config.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        MESWebServiceHost = CType(config.SelectSingleNode("configuration/Environment/Production"), XmlElement).GetAttribute("MesWebServiceHost")
        LanguageMode = ConfigurationManager.AppSettings("LanguageMode")
        UserNo = ConfigurationManager.AppSettings("UserNo")
        If args.Length > 0 Then InputFile = IO.Path.GetFullPath(args(0))

        Application.EnableVisualStyles()
        Application.Run(New frmMain)
    End Sub
End Module
