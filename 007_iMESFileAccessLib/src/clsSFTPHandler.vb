Imports Renci.SshNet
Imports System.Configuration
Imports System.IO
Imports System.Text.RegularExpressions

Public Class clsSFTPHandler
    Implements IFileManager

    ''' <summary>
    ''' The one client used by every method. It is Nothing before LogOn and after LogOff, and
    ''' IsConnected reports False in that state rather than failing.
    ''' </summary>
    Private SFTP As SftpClient

    Public Property HostName() As String Implements IFileManager.HostName
    Public Property Password() As String Implements IFileManager.Password
    Public Property UserId() As String Implements IFileManager.UserId
    Public ReadOnly Property IsConnected() As Boolean
        Get
            If SFTP Is Nothing Then Return False
            Return SFTP.IsConnected
        End Get
    End Property

    ''' <summary>
    ''' Defaults to 22, the standard SSH port. LogOn overloads that take no port use the current
    ''' value.
    ''' </summary>
    Private _Port As Integer = 22

    Public Property Port() As Integer Implements IFileManager.Port
        Get
            Return _Port
        End Get
        Set(ByVal value As Integer)
            _Port = value
        End Set
    End Property

    ''' <summary>
    ''' Stays False unless the constructor reads a valid "Log" setting.
    ''' </summary>
    Dim blnLog As Boolean = False

    ''' <summary>
    ''' Opens the .config file that belongs to the assembly containing this class, found from its
    ''' location, rather than the config of the host executable. Any failure, such as a missing file
    ''' or a missing appSettings section, is swallowed and leaves logging off.
    ''' </summary>
    Public Sub New()

        Try
            Dim objconfig As Configuration = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Reflection.Assembly.GetExecutingAssembly.Location)
            Dim ConfAppsetting As AppSettingsSection = TryCast(objconfig.GetSection("appSettings"), AppSettingsSection)
            Dim objKey As System.Configuration.KeyValueConfigurationCollection = ConfAppsetting.Settings
            Dim objAdd As System.Configuration.KeyValueConfigurationElement = objKey("Log")
            Dim Str As String = ""

            If objAdd IsNot Nothing Then
                Str = objAdd.Value
            End If

            ' Only "true" or "false", in any letter case, reach CBool, so a value such as "yes"
            ' cannot make it throw and simply leaves the default.
            If Not String.IsNullOrEmpty(Str) AndAlso (Str.ToUpper = "TRUE" OrElse Str.ToUpper = "FALSE") Then
                blnLog = CBool(Str)
            End If

        Catch ex As Exception

        End Try

    End Sub

    Public Sub Finalize()

        Try
            Dispose()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Disconnects before disposing, and swallows errors so disposal never throws. Unlike LogOff,
    ''' it leaves the field set to the disposed client.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try

            If SFTP IsNot Nothing Then
                If SFTP.IsConnected Then
                    SFTP.Disconnect()
                End If
                SFTP.Dispose()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Passing True makes funCheckExists return False when the path names a directory.
    ''' </summary>
    Public Function CheckFileExists(ByVal pRemoteFilePath As String) As Boolean Implements IFileManager.CheckFileExists
        Return funCheckExists(pRemoteFilePath, True)
    End Function
    Public Function CheckFileExists(ByVal pRemoteFilePath As String, ByVal pVirtualFilePath As String) As Boolean Implements IFileManager.CheckFileExists
        Return funCheckExists(pRemoteFilePath, True)
    End Function

    ''' <summary>
    ''' Passing False makes funCheckExists return False when the path names a file.
    ''' </summary>
    Public Function CheckFolderExists(ByVal pRemoteFolderPath As String) As Boolean Implements IFileManager.CheckFolderExists
        Return funCheckExists(pRemoteFolderPath, False)
    End Function

    ''' <summary>
    ''' Copies a file on the server by reading it through this client and writing it back, so the
    ''' data travels through the local process. An empty target name reuses the source name. The
    ''' copy is refused when the source is missing or the target already exists.
    ''' </summary>
    Public Function CopyFile(ByVal pSourceRemoteFolder As String, ByVal TargetRemoteFolder As String, ByVal pSourceFileName As String, Optional ByVal pTargetFileName As String = "") As Boolean Implements IFileManager.CopyFile

        CopyFile = False

        Try

            If Me.IsConnected = False Then
                Throw New Exception("[%must be logged in%]")
            End If

            If String.IsNullOrEmpty(pTargetFileName) Then
                pTargetFileName = pSourceFileName
            End If

            Dim FileFullPath As String
            Dim TargetFullPath As String

            FileFullPath = funRemovePrefixURL(funPathCombine(pSourceRemoteFolder, pSourceFileName))
            TargetFullPath = funRemovePrefixURL(funPathCombine(TargetRemoteFolder, pTargetFileName))

            If Not SFTP.Exists(FileFullPath) Then
                Throw New System.IO.FileNotFoundException(String.Format("{0},{1}", "[%remote file not found%]", FileFullPath))
            ElseIf SFTP.Exists(TargetFullPath) Then
                Throw New Exception(String.Format("{0},{1}", "[%remote file already exists%]", TargetFullPath))
            End If

            Using f1 = SFTP.OpenRead(FileFullPath)
                Using f2 = SFTP.OpenWrite(TargetFullPath)
                    ' Copies one byte at a time. ReadByte returns -1 at end of stream, which ends
                    ' the loop; a 3-byte file gives three writes and then the exit.
                    Do While True
                        Dim b1 As Integer = f1.ReadByte
                        If b1 = -1 Then Exit Do
                        f2.WriteByte(CByte(b1))
                    Loop
                    f2.Flush()
                    f2.Close()
                End Using
                f1.Close()
            End Using

            CopyFile = True

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Source and target names are paired by index, so a supplied pTargetFileName must be at least
    ''' as long as pSourceFileName. Files copied before a failure stay copied.
    ''' </summary>
    Public Function CopyFiles(ByVal pSourceRemoteFolder As String, ByVal TargetRemoteFolder As String, ByVal pSourceFileName() As String, Optional ByVal pTargetFileName() As String = Nothing) As Boolean Implements IFileManager.CopyFiles

        CopyFiles = False

        Try

            For I As Integer = 0 To pSourceFileName.Length - 1
                Me.CopyFile(pSourceRemoteFolder, TargetRemoteFolder, pSourceFileName(I), If(pTargetFileName Is Nothing, "", pTargetFileName(I)))
            Next

            CopyFiles = True

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function CreateFolder(ByVal pBaseFolder As String, ByVal pFolderName As String) As Boolean Implements IFileManager.CreateFolder
        ' The combined path starts with "/" only when pBaseFolder does.
        Return CreateFolder(funPathCombine(pBaseFolder, pFolderName))
    End Function
    ''' <summary>
    ''' Creates a single directory at the given path once any URL prefix has been stripped.
    ''' </summary>
    Public Function CreateFolder(ByVal pRemoteFolderPath As String) As Boolean Implements IFileManager.CreateFolder
        CreateFolder = False

        Try

            If Me.IsConnected = False Then
                Throw New Exception("[%must be logged in%]")
            End If

            SFTP.CreateDirectory(funRemovePrefixURL(pRemoteFolderPath))

            CreateFolder = True
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function DeleteFile(ByVal pRemoteFilePath As String) As Boolean Implements IFileManager.DeleteFile
        DeleteFile = False

        Try

            If Me.IsConnected = False Then
                Throw New Exception("[%must be logged in%]")
            End If

            SFTP.DeleteFile(funRemovePrefixURL(pRemoteFilePath))

            DeleteFile = True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Deletes each item by its FullName, in array order. The first failure stops the loop, and
    ''' earlier deletions stay done.
    ''' </summary>
    Public Function DeleteFiles(ByVal pRemoteFileInfo() As _FileInfo) As Boolean Implements IFileManager.DeleteFiles
        DeleteFiles = False

        Try
            For Each u In pRemoteFileInfo
                DeleteFile(u.FullName)
            Next

            DeleteFiles = True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Hands the stripped path straight to the client's DeleteDirectory.
    ''' </summary>
    Public Function DeleteFolder(ByVal pRemoteFolder As String) As Boolean Implements IFileManager.DeleteFolder
        DeleteFolder = False

        Try
            If Me.IsConnected = False Then
                Throw New Exception("[%must be logged in%]")
            End If

            SFTP.DeleteDirectory(funRemovePrefixURL(pRemoteFolder))

            DeleteFolder = True
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function DownloadFile(ByVal pRemoteFileInfo As _FileInfo, ByVal pLocalFileInfo As _FileInfo, Optional ByVal PermitOverwrite As Boolean = False) As Boolean Implements IFileManager.DownloadFile
        Return DownloadFile(pRemoteFileInfo.FullName, pLocalFileInfo.FullName, PermitOverwrite)
    End Function
    ''' <summary>
    ''' Checks the local target first and the remote source second; the remote check also fails when
    ''' the path is a directory. With PermitOverwrite True, FileMode.Create truncates any existing
    ''' local file before the download writes into it.
    ''' </summary>
    Public Function DownloadFile(ByVal pRemoteFilePath As String, ByVal pLocalFilePath As String, Optional ByVal PermitOverwrite As Boolean = False) As Boolean Implements IFileManager.DownloadFile

        DownloadFile = False

        Try

            If Me.IsConnected = False Then
                Throw New Exception("[%must be logged in%]")
            End If

            If PermitOverwrite = False AndAlso File.Exists(pLocalFilePath) Then
                Throw New Exception(String.Format("{0},{1}", "[%local file already exists%]", pLocalFilePath))
            ElseIf funCheckExists(pRemoteFilePath, True) = False Then
                Throw New System.IO.FileNotFoundException(String.Format("{0},{1}", "[%remote file not found%]", pRemoteFilePath))
            End If

            Using IO As New FileStream(pLocalFilePath, FileMode.Create, FileAccess.Write)
                SFTP.DownloadFile(funRemovePrefixURL(pRemoteFilePath), IO)
            End Using

            DownloadFile = True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Each file is saved under the local directory with its remote Name. For example, remote
    ''' "/in/a.txt" into "C:\tmp" becomes "C:\tmp\a.txt".
    ''' </summary>
    Public Function DownloadFiles(ByVal pRemoteFileInfo() As _FileInfo, ByVal pLocalDirectoryInfo As DirectoryInfo, Optional ByVal PermitOverwrite As Boolean = False) As Boolean Implements IFileManager.DownloadFiles

        DownloadFiles = False

        Try

            For Each u In pRemoteFileInfo
                DownloadFile(u.FullName, Path.Combine(pLocalDirectoryInfo.FullName, u.Name), PermitOverwrite)
            Next

            DownloadFiles = True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Collects entries from the folder, and from its subfolders when asked. It keeps only
    ''' non-directories, converts each with _FileInfo.Parse2, and then filters by name. For example,
    ''' "*.csv" matches "Data.CSV" because the match ignores case, but not "data.csv.bak" because
    ''' the regex is anchored at both ends.
    ''' </summary>
    Public Function GetFiles(ByVal pRemoteFolder As String, Optional ByVal pSearchPattern As String = "", Optional ByVal pSearchAllSubDirectories As Boolean = False) As _FileInfo() Implements IFileManager.GetFiles

        Dim tmp As New List(Of _FileInfo)
        Dim coll As New List(Of Renci.SshNet.Sftp.SftpFile)

        Try
            If Me.IsConnected = False Then
                Throw New Exception("[%must be logged in%]")
            End If

            funGetDirectoryDetail(coll, pRemoteFolder, pSearchAllSubDirectories)

            Dim query = From f As Renci.SshNet.Sftp.SftpFile In coll
                        Where f.IsDirectory = False
                        Select f
            For Each f As Renci.SshNet.Sftp.SftpFile In query
                tmp.Add(_FileInfo.Parse2(f))
            Next

            ' An empty pattern returns every file found.
            If String.IsNullOrEmpty(pSearchPattern) = False Then

                ' Turn the wildcard pattern into a regular expression.
                pSearchPattern = funWildcardToRegex(pSearchPattern)

                tmp = tmp.FindAll(Function(x) Regex.IsMatch(x.Name, pSearchPattern, RegexOptions.IgnoreCase)).ToList
            End If

        Catch ex As Exception
            Throw
        End Try

        GetFiles = tmp.ToArray

    End Function

    ''' <summary>
    ''' Lists only the immediate subfolders, because funGetDirectoryDetail is called without the
    ''' recursion flag.
    ''' </summary>
    Public Function ListFolders(ByVal pRemoteFolder As String) As _FolderInfo() Implements IFileManager.ListFolders

        Dim tmp As New List(Of _FolderInfo)
        Dim coll As New List(Of Renci.SshNet.Sftp.SftpFile)

        Try

            If Me.IsConnected = False Then
                Throw New Exception("[%must be logged in%]")
            End If

            funGetDirectoryDetail(coll, pRemoteFolder)

            Dim query = From f As Renci.SshNet.Sftp.SftpFile In coll
                        Where f.IsDirectory = True
                        Select f
            For Each f As Renci.SshNet.Sftp.SftpFile In query
                tmp.Add(_FolderInfo.Parse2(f))
            Next

        Catch ex As Exception
            Throw
        End Try

        ListFolders = tmp.ToArray

    End Function

    ''' <summary>
    ''' Disconnects, disposes and clears the client, so the next LogOn builds a new one. When no
    ''' client exists, it just returns True.
    ''' </summary>
    Public Function LogOff() As Boolean Implements IFileManager.LogOff
        LogOff = False

        Try
            If SFTP IsNot Nothing AndAlso SFTP.IsConnected Then
                SFTP.Disconnect()
            End If
            If SFTP IsNot Nothing Then
                SFTP.Dispose()
            End If
            SFTP = Nothing

            LogOff = True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Each shorter overload fills the missing values from the current properties and ends in the
    ''' four-argument version.
    ''' </summary>
    Public Function LogOn() As Boolean Implements IFileManager.LogOn
        Return LogOn(HostName, UserId, Password, Port)
    End Function
    Public Function LogOn(ByVal pHostName As String) As Boolean Implements IFileManager.LogOn
        Return LogOn(pHostName, UserId, Password, Port)
    End Function
    Public Function LogOn(ByVal pHostName As String, ByVal pPort As Integer) As Boolean Implements IFileManager.LogOn
        Return LogOn(pHostName, UserId, Password, pPort)
    End Function
    Public Function LogOn(ByVal pHostName As String, ByVal pUserId As String, ByVal pPassword As String) As Boolean Implements IFileManager.LogOn
        Return LogOn(pHostName, pUserId, pPassword, Port)
    End Function
    ''' <summary>
    ''' The arguments are stored in the properties before anything can fail, so they persist even
    ''' when the connection attempt throws.
    ''' </summary>
    Public Function LogOn(ByVal pHostName As String, ByVal pUserId As String, ByVal pPassword As String, ByVal pPort As Integer) As Boolean Implements IFileManager.LogOn

        HostName = pHostName
        UserId = pUserId
        Password = pPassword
        Port = pPort

        LogOn = False

        Try

            ' Check that a User Name is supplied.
            If String.IsNullOrEmpty(UserId) OrElse String.IsNullOrEmpty(Password) Then
                Throw New NotSupportedException("SFTP does not support anonymous login")
            End If

            ' A client for another host, port or user is let go, so a new one is built below.
            If SFTP IsNot Nothing AndAlso (SFTP.ConnectionInfo.Host <> HostName OrElse SFTP.ConnectionInfo.Port <> Port OrElse SFTP.ConnectionInfo.Username <> UserId) Then LogOff()
            If SFTP Is Nothing Then
                ' The client is built only when none exists. Password holds Base64 text and is
                ' decoded only here.
                SFTP = New SftpClient(HostName, Port, UserId, funDeCoding_Base64(Password))
            End If

            ' A client that is still connected is reused. Because only host, port and user are
            ' compared above, a changed password alone does not rebuild the client.
            If SFTP.IsConnected = False Then
                SFTP.Connect()
            End If

            LogOn = True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Renames or moves a file on the server through SftpFile.MoveTo. An empty target name reuses
    ''' the source name.
    ''' </summary>
    Public Function MoveFile(ByVal pSourceRemoteFolder As String, ByVal TargetRemoteFolder As String, ByVal pSourceFileName As String, Optional ByVal pTargetFileName As String = "") As Boolean Implements IFileManager.MoveFile
        MoveFile = False

        Try

            If Me.IsConnected = False Then
                Throw New Exception("[%must be logged in%]")
            End If

            If String.IsNullOrEmpty(pTargetFileName) Then
                pTargetFileName = pSourceFileName
            End If

            Dim FileFullPath As String
            Dim TargetFullPath As String

            FileFullPath = funRemovePrefixURL(funPathCombine(pSourceRemoteFolder, pSourceFileName))
            TargetFullPath = funRemovePrefixURL(funPathCombine(TargetRemoteFolder, pTargetFileName))

            If FileFullPath = TargetFullPath Then
                Throw New Exception("[%The source and destination filenames are the same%]")
            ElseIf Not SFTP.Exists(FileFullPath) Then
                Throw New System.IO.FileNotFoundException(String.Format("{0},{1}", "[%remote file not found%]", FileFullPath))
            ElseIf SFTP.Exists(TargetFullPath) Then
                Throw New Exception(String.Format("{0},{1}", "[%remote file already exists%]", TargetFullPath))
            End If

            Dim u As Renci.SshNet.Sftp.SftpFile = SFTP.Get(FileFullPath)
            u.MoveTo(TargetFullPath)

            MoveFile = True

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Pairs names by index as CopyFiles does, and a failure leaves earlier moves in place.
    ''' </summary>
    Public Function MoveFiles(ByVal pSourceRemoteFolder As String, ByVal TargetRemoteFolder As String, ByVal pSourceFileName() As String, Optional ByVal pTargetFileName() As String = Nothing) As Boolean Implements IFileManager.MoveFiles
        MoveFiles = False

        Try
            For I As Integer = 0 To pSourceFileName.Length - 1
                Me.MoveFile(pSourceRemoteFolder, TargetRemoteFolder, pSourceFileName(I), If(pTargetFileName Is Nothing, "", pTargetFileName(I)))
            Next

            MoveFiles = True
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function UpLoadFile(ByVal pRemoteFileInfo As _FileInfo, ByVal pLocalFileInfo As _FileInfo, Optional ByVal PermitOverwrite As Boolean = False) As Boolean Implements IFileManager.UpLoadFile
        Return UpLoadFile(pRemoteFileInfo.FullName, pLocalFileInfo.FullName, PermitOverwrite)
    End Function
    ''' <summary>
    ''' The local file must exist. PermitOverwrite is enforced here and is also passed to the
    ''' client's UploadFile.
    ''' </summary>
    Public Function UpLoadFile(ByVal pRemoteFilePath As String, ByVal pLocalFilePath As String, Optional ByVal PermitOverwrite As Boolean = False) As Boolean Implements IFileManager.UpLoadFile
        UpLoadFile = False

        Try

            If Me.IsConnected = False Then
                Throw New Exception("[%must be logged in%]")
            End If

            If File.Exists(pLocalFilePath) = False Then
                Throw New FileNotFoundException(String.Format("{0},{1}", "[%local file not found%]", pLocalFilePath))
            End If

            If PermitOverwrite = False Then
                ' The True flag means only an existing remote file blocks the upload; a directory
                ' at that path does not trigger this check.
                If funCheckExists(funRemovePrefixURL(pRemoteFilePath), True) Then
                    Throw New Exception(String.Format("{0},{1}", "[%remote file already exists%]", pRemoteFilePath))
                End If
            End If

            Using Io As New FileStream(pLocalFilePath, FileMode.Open, FileAccess.Read)
                SFTP.UploadFile(Io, funRemovePrefixURL(pRemoteFilePath), PermitOverwrite)
            End Using

            UpLoadFile = True
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Sub funWriteLog()
        If blnLog Then

        End If
    End Sub

    ''' <summary>
    ''' At least one part is needed, because pPath(0) is read after the loop and an empty array
    ''' throws there.
    ''' </summary>
    Private Function funPathCombine(ParamArray pPath() As String) As String
        funPathCombine = ""

        Try
            For Each u In pPath
                ' Each part is stripped of outer slashes and backslashes and joined with "/".
                ' Inner backslashes are turned into "/" afterwards. For example, ("/root/",
                ' "sub\dir") gives "/root/sub/dir". The result starts with "/" only when the first
                ' part does, so an absolute folder stays absolute. A Nothing element throws.
                funPathCombine &= "/" & u.Trim("/"c).Trim("\"c)
            Next

            funPathCombine = If(pPath(0).StartsWith("/"), "/", "") & funPathCombine.TrimStart("/"c).Replace("\", "/")

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Exists reports any entry at the path, so a second Get reads the entry's kind. The result is
    ''' True only when that kind matches blnIsFile.
    ''' </summary>
    Private Function funCheckExists(ByVal pRemotePath As String, ByVal blnIsFile As Boolean) As Boolean
        funCheckExists = False

        Try

            If Me.IsConnected = False Then
                Throw New Exception("[%must be logged in%]")
            End If

            funCheckExists = SFTP.Exists(funRemovePrefixURL(pRemotePath))
            If funCheckExists Then
                Dim u As Renci.SshNet.Sftp.SftpFile = SFTP.Get(funRemovePrefixURL(pRemotePath))
                ' True when the requested kind and the actual kind differ. For example, blnIsFile
                ' True and a directory at the path yields False overall.
                If Not blnIsFile = Not u.IsDirectory Then
                    funCheckExists = False
                End If
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Appends into the caller's list and recurses depth first, so a folder's own entries come
    ''' before those of its subfolders. Skipping "." and ".." keeps the recursion from re-entering
    ''' the same folder or its parent without end.
    ''' </summary>
    Private Sub funGetDirectoryDetail(ByRef details As List(Of Renci.SshNet.Sftp.SftpFile), ByVal pRemoteFolder As String, Optional ByVal pSearchAllSubDirectories As Boolean = False)
        Try

            If Me.IsConnected = False Then
                Throw New Exception("[%must be logged in%]")
            End If

            Dim items As List(Of Renci.SshNet.Sftp.SftpFile) = SFTP.ListDirectory(funRemovePrefixURL(pRemoteFolder))

            For Each u In (From x As Renci.SshNet.Sftp.SftpFile In items
                Where x.Name <> "." AndAlso x.Name <> ".."
                Select x)
                details.Add(u)
            Next


            If pSearchAllSubDirectories Then
                For Each u In (From x As Renci.SshNet.Sftp.SftpFile In items
                    Where x.IsDirectory AndAlso x.Name <> "." AndAlso x.Name <> ".."
                    Select x)

                    funGetDirectoryDetail(details, u.FullName, pSearchAllSubDirectories)
                Next
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

    Private Function funRemovePrefixURL(ByVal path As String) As String

        funRemovePrefixURL = path.Replace("sftp://" & HostName & ":" & Port, "")
        funRemovePrefixURL = funRemovePrefixURL.Replace("sftp://" & HostName, "")

    End Function

End Class
