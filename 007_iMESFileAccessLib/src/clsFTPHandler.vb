Imports FluentFTP
Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' The FTP and FTPS (explicit TLS, EnableSsl) file manager that clsFileProvider hands out, over
''' FluentFTP, with the jobs and messages of clsSFTPHandler. Passwords arrive Base64 encoded.
''' </summary>
Public Class clsFTPHandler
    Implements IFileManager

    ''' <summary>
    ''' The client is created by LogOn and cleared by LogOff. Every file operation first requires it
    ''' to be connected (CheckLoggedOn).
    ''' </summary>
    Private FTP As FluentFTP.FtpClient

    ''' <summary>Raised for the server's certificate on an FTPS logon; set Accept to trust it. Without a handler only a certificate with no policy error is trusted.</summary>
    Public Event ValidateCertificate(ByVal sender As Object, ByVal e As FileAccessFtpSslValidationEventArgs)

    Public Property HostName() As String Implements IFileManager.HostName
    Public Property Password() As String Implements IFileManager.Password
    Public Property UserId() As String Implements IFileManager.UserId
    Public Property Port() As Integer = 21 Implements IFileManager.Port
    ''' <summary>
    ''' This is read only when LogOn creates the client. Changing it later affects an existing
    ''' connection only after LogOff or a host, port or user change. funRemovePrefixURL also uses it
    ''' to pick the scheme.
    ''' </summary>
    Public Property EnableSsl As Boolean = False

    Public ReadOnly Property IsConnected() As Boolean
        Get
            ' The client is Nothing before the first LogOn and after LogOff.
            If FTP Is Nothing Then Return False
            Return FTP.IsConnected
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Any error from LogOff is swallowed, so disposing never throws.
        Try
            LogOff()
        Catch ex As Exception

        End Try
    End Sub

    Public Function LogOn() As Boolean Implements IFileManager.LogOn
        ' The shorter overloads fill the missing arguments from the current property values and
        ' then use the four-argument LogOn.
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
    Public Function LogOn(ByVal pHostName As String, ByVal pUserId As String, ByVal pPassword As String, ByVal pPort As Integer) As Boolean Implements IFileManager.LogOn
        ' The values are stored before connecting, so the properties keep the last requested
        ' settings even if Connect throws.
        HostName = pHostName
        UserId = pUserId
        Password = pPassword
        Port = pPort

        ' An existing client is kept only when host, port and user name all match. A changed
        ' password or EnableSsl alone does not rebuild it.
        If FTP IsNot Nothing AndAlso (FTP.Host <> HostName OrElse FTP.Port <> Port OrElse FTP.Credentials.UserName <> UserId) Then LogOff()
        If FTP Is Nothing Then
            ' Password stays encoded in the property. Only the client receives the decoded form
            ' from funDeCoding_Base64.
            FTP = New FluentFTP.FtpClient(HostName, UserId, funDeCoding_Base64(Password), Port)
            If EnableSsl Then
                ' Explicit mode opens a plain control connection and then upgrades it to TLS
                ' before logging in.
                FTP.Config.EncryptionMode = FtpEncryptionMode.Explicit
                ' The handler is attached once for each new client, and LogOff disposes that
                ' client along with it.
                AddHandler FTP.ValidateCertificate, AddressOf OnValidateCertificate
            End If
        End If

        If FTP.IsConnected = False Then
            ' Connecting happens only when needed, so repeated LogOn calls with unchanged settings
            ' reuse the connection. A failure throws, so LogOn never returns False.
            FTP.Connect()
        End If

        Return True
    End Function

    Private Sub OnValidateCertificate(ByVal control As FluentFTP.Client.BaseClient.BaseFtpClient, ByVal e As FtpSslValidationEventArgs)
        ' Accept starts as true only when the certificate has no policy errors. A handler may
        ' change it either way; with no handler, this default is what FluentFTP receives.
        Dim args As New FileAccessFtpSslValidationEventArgs With {.Accept = (e.PolicyErrors = Net.Security.SslPolicyErrors.None), .Certificate = e.Certificate,
            .Chain = e.Chain, .PolicyErrors = e.PolicyErrors, .PolicyErrorMessage = e.PolicyErrorMessage}
        RaiseEvent ValidateCertificate(Me, args)
        e.Accept = args.Accept
    End Sub

    Public Function LogOff() As Boolean Implements IFileManager.LogOff
        If FTP IsNot Nothing Then
            ' Disconnect is called only on a live connection, while Dispose always runs. The field
            ' is cleared so that the next LogOn builds a fresh client.
            If FTP.IsConnected Then FTP.Disconnect()
            FTP.Dispose()
        End If
        FTP = Nothing
        Return True
    End Function

    Public Function CheckFileExists(ByVal pRemoteFilePath As String) As Boolean Implements IFileManager.CheckFileExists
        CheckLoggedOn()
        Return FTP.FileExists(funRemovePrefixURL(pRemoteFilePath))
    End Function
    Public Function CheckFileExists(ByVal pRemoteFilePath As String, ByVal pVirtualFilePath As String) As Boolean Implements IFileManager.CheckFileExists
        ' pVirtualFilePath is ignored.
        Return CheckFileExists(pRemoteFilePath)
    End Function

    Public Function CheckFolderExists(ByVal pRemoteFolderPath As String) As Boolean Implements IFileManager.CheckFolderExists
        CheckLoggedOn()
        Return FTP.DirectoryExists(funRemovePrefixURL(pRemoteFolderPath))
    End Function

    Public Function CreateFolder(ByVal pBaseFolder As String, ByVal pFolderName As String) As Boolean Implements IFileManager.CreateFolder
        ' Example: "/in/" with "sub" gives "/in/sub".
        Return CreateFolder(funPathCombine(pBaseFolder, pFolderName))
    End Function
    Public Function CreateFolder(ByVal pRemoteFolderPath As String) As Boolean Implements IFileManager.CreateFolder
        CheckLoggedOn()
        Return FTP.CreateDirectory(funRemovePrefixURL(pRemoteFolderPath))
    End Function

    Public Function DeleteFile(ByVal pRemoteFilePath As String) As Boolean Implements IFileManager.DeleteFile
        CheckLoggedOn()
        ' FluentFTP throws on failure, so reaching Return means the file was deleted.
        FTP.DeleteFile(funRemovePrefixURL(pRemoteFilePath))
        Return True
    End Function

    Public Function DeleteFiles(ByVal pRemoteFileInfo() As _FileInfo) As Boolean Implements IFileManager.DeleteFiles
        ' The loop stops at the first exception. Files already deleted stay deleted.
        For Each u In pRemoteFileInfo
            DeleteFile(u.FullName)
        Next
        Return True
    End Function

    Public Function DeleteFolder(ByVal pRemoteFolder As String) As Boolean Implements IFileManager.DeleteFolder
        CheckLoggedOn()
        FTP.DeleteDirectory(funRemovePrefixURL(pRemoteFolder))
        Return True
    End Function

    Public Function DownloadFile(ByVal pRemoteFileInfo As _FileInfo, ByVal pLocalFileInfo As _FileInfo, Optional ByVal PermitOverwrite As Boolean = False) As Boolean Implements IFileManager.DownloadFile
        Return DownloadFile(pRemoteFileInfo.FullName, pLocalFileInfo.FullName, PermitOverwrite)
    End Function
    Public Function DownloadFile(ByVal pRemoteFilePath As String, ByVal pLocalFilePath As String, Optional ByVal PermitOverwrite As Boolean = False) As Boolean Implements IFileManager.DownloadFile
        CheckLoggedOn()
        ' The local check comes first, then the remote one. Either failure throws before any
        ' transfer, with the message key and the path joined by a comma.
        If PermitOverwrite = False AndAlso File.Exists(pLocalFilePath) Then
            Throw New Exception(String.Format("{0},{1}", "[%local file already exists%]", pLocalFilePath))
        ElseIf CheckFileExists(pRemoteFilePath) = False Then
            Throw New System.IO.FileNotFoundException(String.Format("{0},{1}", "[%remote file not found%]", pRemoteFilePath))
        End If
        ' Overwrite is passed because the overwrite decision was already made above. Only
        ' FtpStatus.Success gives True; a skipped or failed transfer gives False.
        Return FTP.DownloadFile(pLocalFilePath, funRemovePrefixURL(pRemoteFilePath), FtpLocalExists.Overwrite) = FtpStatus.Success
    End Function

    Public Function DownloadFiles(ByVal pRemoteFileInfo() As _FileInfo, ByVal pLocalDirectoryInfo As DirectoryInfo, Optional ByVal PermitOverwrite As Boolean = False) As Boolean Implements IFileManager.DownloadFiles
        For Each u In pRemoteFileInfo
            ' Each local file takes the remote file's name inside the target folder. The first
            ' failure stops the loop.
            DownloadFile(u.FullName, Path.Combine(pLocalDirectoryInfo.FullName, u.Name), PermitOverwrite)
        Next
        Return True
    End Function

    Public Function UpLoadFile(ByVal pRemoteFileInfo As _FileInfo, ByVal pLocalFileInfo As _FileInfo, Optional ByVal PermitOverwrite As Boolean = False) As Boolean Implements IFileManager.UpLoadFile
        Return UpLoadFile(pRemoteFileInfo.FullName, pLocalFileInfo.FullName, PermitOverwrite)
    End Function
    Public Function UpLoadFile(ByVal pRemoteFilePath As String, ByVal pLocalFilePath As String, Optional ByVal PermitOverwrite As Boolean = False) As Boolean Implements IFileManager.UpLoadFile
        CheckLoggedOn()
        If File.Exists(pLocalFilePath) = False Then
            Throw New FileNotFoundException(String.Format("{0},{1}", "[%local file not found%]", pLocalFilePath))
        End If
        ' The remote file is probed only when overwriting is not allowed.
        If PermitOverwrite = False AndAlso CheckFileExists(pRemoteFilePath) Then
            Throw New Exception(String.Format("{0},{1}", "[%remote file already exists%]", pRemoteFilePath))
        End If
        Return FTP.UploadFile(pLocalFilePath, funRemovePrefixURL(pRemoteFilePath), FtpRemoteExists.Overwrite) = FtpStatus.Success
    End Function

    Public Function GetFiles(ByVal pRemoteFolder As String, Optional ByVal pSearchPattern As String = "", Optional ByVal pSearchAllSubDirectories As Boolean = False) As _FileInfo() Implements IFileManager.GetFiles
        CheckLoggedOn()
        Dim tmp As New List(Of _FileInfo)
        ' Recursive listing happens only when subfolders are requested. Folders, links and other
        ' non-file entries are dropped.
        For Each f In FTP.GetListing(funRemovePrefixURL(pRemoteFolder), If(pSearchAllSubDirectories, FtpListOption.Recursive, FtpListOption.Auto))
            If f.Type = FtpObjectType.File Then tmp.Add(_FileInfo.Parse3(f))
        Next
        If String.IsNullOrEmpty(pSearchPattern) = False Then
            ' The wildcard is converted by funWildcardToRegex and matched case-insensitively
            ' against Name only. Filtering happens after listing, so a recursive listing is
            ' fetched in full first.
            Dim strPattern As String = funWildcardToRegex(pSearchPattern)
            tmp = tmp.FindAll(Function(x) Regex.IsMatch(x.Name, strPattern, RegexOptions.IgnoreCase))
        End If
        Return tmp.ToArray
    End Function

    Public Function ListFolders(ByVal pRemoteFolder As String) As _FolderInfo() Implements IFileManager.ListFolders
        CheckLoggedOn()
        ' Only the folder's own entries are listed (no recursive option), and only directories are
        ' kept.
        Return (From f In FTP.GetListing(funRemovePrefixURL(pRemoteFolder)) Where f.Type = FtpObjectType.Directory Select _FolderInfo.Parse3(f)).ToArray
    End Function

    Public Function CopyFile(ByVal pSourceRemoteFolder As String, ByVal TargetRemoteFolder As String, ByVal pSourceFileName As String, Optional ByVal pTargetFileName As String = "") As Boolean Implements IFileManager.CopyFile
        CheckLoggedOn()
        ' An empty or missing target name keeps the source name.
        If String.IsNullOrEmpty(pTargetFileName) Then pTargetFileName = pSourceFileName
        Dim FileFullPath As String = funRemovePrefixURL(funPathCombine(pSourceRemoteFolder, pSourceFileName))
        Dim TargetFullPath As String = funRemovePrefixURL(funPathCombine(TargetRemoteFolder, pTargetFileName))

        If Not FTP.FileExists(FileFullPath) Then
            Throw New System.IO.FileNotFoundException(String.Format("{0},{1}", "[%remote file not found%]", FileFullPath))
        ElseIf FTP.FileExists(TargetFullPath) Then
            Throw New Exception(String.Format("{0},{1}", "[%remote file already exists%]", TargetFullPath))
        End If

        ' One connection carries one transfer at a time, so the file passes through memory.
        Dim bytes As Byte() = Nothing
        FTP.DownloadBytes(bytes, FileFullPath)
        ' NoCheck skips FluentFTP's own existence test, since the target was shown absent above.
        ' Only FtpStatus.Success gives True.
        Return FTP.UploadBytes(bytes, TargetFullPath, FtpRemoteExists.NoCheck) = FtpStatus.Success
    End Function

    Public Function CopyFiles(ByVal pSourceRemoteFolder As String, ByVal TargetRemoteFolder As String, ByVal pSourceFileName() As String, Optional ByVal pTargetFileName() As String = Nothing) As Boolean Implements IFileManager.CopyFiles
        For I As Integer = 0 To pSourceFileName.Length - 1
            ' When given, pTargetFileName must have at least as many elements as pSourceFileName.
            ' An empty element keeps the source name.
            Me.CopyFile(pSourceRemoteFolder, TargetRemoteFolder, pSourceFileName(I), If(pTargetFileName Is Nothing, "", pTargetFileName(I)))
        Next
        Return True
    End Function

    Public Function MoveFile(ByVal pSourceRemoteFolder As String, ByVal TargetRemoteFolder As String, ByVal pSourceFileName As String, Optional ByVal pTargetFileName As String = "") As Boolean Implements IFileManager.MoveFile
        CheckLoggedOn()
        If String.IsNullOrEmpty(pTargetFileName) Then pTargetFileName = pSourceFileName
        Dim FileFullPath As String = funRemovePrefixURL(funPathCombine(pSourceRemoteFolder, pSourceFileName))
        Dim TargetFullPath As String = funRemovePrefixURL(funPathCombine(TargetRemoteFolder, pTargetFileName))

        ' The comparison is textual after combining and prefix removal. Example: "/in" + "a.txt"
        ' and "/in/" + "a.txt" both give "/in/a.txt" and throw, but "in/a.txt" and "/in/a.txt"
        ' differ.
        If FileFullPath = TargetFullPath Then
            Throw New Exception("[%The source and destination filenames are the same%]")
        ElseIf Not FTP.FileExists(FileFullPath) Then
            Throw New System.IO.FileNotFoundException(String.Format("{0},{1}", "[%remote file not found%]", FileFullPath))
        ElseIf FTP.FileExists(TargetFullPath) Then
            Throw New Exception(String.Format("{0},{1}", "[%remote file already exists%]", TargetFullPath))
        End If

        ' Full paths are passed to the rename, so the file can move between folders on the same
        ' server.
        FTP.Rename(FileFullPath, TargetFullPath)
        Return True
    End Function

    Public Function MoveFiles(ByVal pSourceRemoteFolder As String, ByVal TargetRemoteFolder As String, ByVal pSourceFileName() As String, Optional ByVal pTargetFileName() As String = Nothing) As Boolean Implements IFileManager.MoveFiles
        For I As Integer = 0 To pSourceFileName.Length - 1
            ' The first failure stops the loop. Files already moved stay moved.
            Me.MoveFile(pSourceRemoteFolder, TargetRemoteFolder, pSourceFileName(I), If(pTargetFileName Is Nothing, "", pTargetFileName(I)))
        Next
        Return True
    End Function

    Private Sub CheckLoggedOn()
        ' This is false both before LogOn and after the server drops the connection. Callers must
        ' then LogOn again.
        If Me.IsConnected = False Then
            Throw New Exception("[%must be logged in%]")
        End If
    End Sub

    Private Function funPathCombine(ParamArray pPath() As String) As String
        Dim strPath As String = ""
        For Each u In pPath
            ' Each part loses its surrounding "/" and then its surrounding "\" before being joined
            ' with "/". Example: ("/in\", "\sub", "a.txt") gives "/in/sub/a.txt".
            strPath &= "/" & u.Trim("/"c).Trim("\"c)
        Next
        ' A leading "/" is kept only when the first part had one. Backslashes left inside a part
        ' become "/".
        Return If(pPath(0).StartsWith("/"), "/", "") & strPath.TrimStart("/"c).Replace("\", "/")
    End Function

    Private Function funRemovePrefixURL(ByVal path As String) As String
        Dim strScheme As String = If(EnableSsl, "ftps://", "ftp://")
        Return path.Replace(strScheme & HostName & ":" & Port, "").Replace(strScheme & HostName, "")
    End Function

End Class
