Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports Npgsql
Imports Xunit

''' <summary>
''' The web service started as README says, on a free 127.0.0.1 port, for the tests of the assemblies that take this
''' file (MESSeries.Tests, iMESClientHandler.Tests, obraNix.Tests).
''' </summary>
Public NotInheritable Class Service
    Implements IDisposable

    ''' <summary>
    ''' The mono process running AspNetHost.exe; Dispose kills it if it is still running.
    ''' </summary>
    Private ReadOnly Host As Process
    Public ReadOnly HostName As String
    ''' <summary>
    ''' Full paths of the .resources copies made in the constructor, so that Dispose can delete
    ''' exactly those files.
    ''' </summary>
    Private ReadOnly Translations As New List(Of String)

    Public Sub New()
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the test output folder, one parent at a time, until it finds a folder
        ' holding MESws/wsInvoke.asmx; that folder becomes the host's working directory.
        Do Until File.Exists(Path.Combine(dir, "MESws", "wsInvoke.asmx"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        Loop
        ' 005 reads its translation files beside the program (here the test host): MESSeries' own, removed at the end.
        For Each f As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.resources")
            Translations.Add(Path.Combine(System.Windows.Forms.Application.StartupPath, Path.GetFileName(f)))
            File.Copy(f, Translations.Last(), True)
        Next
        ' Port 0 lets the system pick a free loopback port. The listener is stopped straight away
        ' so that the host can bind the same port.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AspNetHost.exe") & """ MESws " & port) With {
            .WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardOutput = True}
        ' MONO_IOMAP=all tells Mono to match file paths without regard to case or separator style.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Host = Process.Start(psi)
        ' Blocks until the host writes its first output line, and only then starts polling.
        Host.StandardOutput.ReadLine()
        HostName = "127.0.0.1:" & port & "/MESws"
        ' Polls the WSDL page up to 61 times, 500 ms apart (about 30 s), until it answers; a
        ' WebException while the host is still starting only leads to another try.
        For i As Integer = 0 To 60
            Try
                Using wc As New WebClient()
                    wc.DownloadString("http://" & HostName & "/wsInvoke.asmx?WSDL")
                End Using
                Exit For
            Catch ex As WebException
                Thread.Sleep(500)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Host.HasExited Then Host.Kill()
        ' Waits at most 10 s for the process to end before the translation copies are deleted.
        Host.WaitForExit(10000)
        For Each f As String In Translations
            File.Delete(f)
        Next
    End Sub

    Public Shared Function Sql(ByVal text As String, ParamArray values() As Object) As Object
        Using cn As New NpgsqlConnection("Host=127.0.0.1;Port=5432;Database=mes;Username=mes;Password=mes")
            cn.Open()
            Using cmd As New NpgsqlCommand(text, cn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function
End Class

''' <summary>
''' xUnit builds one Service for all classes marked Collection("MESws") and disposes it after the
''' last of them has run.
''' </summary>
<CollectionDefinition("MESws")>
Public Class ServiceCollection
    Implements ICollectionFixture(Of Service)
End Class
