''' <summary>
''' Declares the contract for a remote file store client, with the host, user ID, password and port
''' held as properties and LogOn overloads that accept them in different combinations. Folders and
''' files are named by remote path strings or by _FileInfo and _FolderInfo values, and the
''' operations cover listing, existence checks, creation, download, upload, deletion, copy and move,
''' each batch form taking arrays. Copy and move take source and target folders plus file names,
''' with the target names optional. Every function except ListFolders and GetFiles returns a
''' Boolean, and each transfer defaults to not permitting overwrite. Because it inherits
''' IDisposable, callers should dispose each instance.
''' </summary>
Public Interface IFileManager
    Inherits IDisposable
    Property HostName As String
    Property UserId As String
    Property Password As String
    Property Port As Integer
    Function LogOn() As Boolean
    Function LogOn(pHostName As String) As Boolean
    Function LogOn(pHostName As String, pPort As Integer) As Boolean
    Function LogOn(pHostName As String, pUserId As String, pPassword As String) As Boolean
    Function LogOn(pHostName As String, pUserId As String, pPassword As String, pPort As Integer) As Boolean
    Function LogOff() As Boolean
    Function ListFolders(pRemoteFolder As String) As _FolderInfo()
    Function GetFiles(pRemoteFolder As String, Optional pSearchPattern As String = "", Optional pSearchAllSubDirectories As Boolean = False) As _FileInfo()
    Function CheckFolderExists(pRemoteFolderPath As String) As Boolean
    Function CheckFileExists(pRemoteFilePath As String) As Boolean
    Function CheckFileExists(pRemoteFilePath As String, pVirtualFilePath As String) As Boolean
    Function CreateFolder(pBaseFolder As String, pFolderName As String) As Boolean
    Function CreateFolder(pRemoteFolderPath As String) As Boolean
    Function DownloadFile(pRemoteFilePath As String, pLocalFilePath As String, Optional PermitOverwrite As Boolean = False) As Boolean
    Function DownloadFile(pRemoteFileInfo As _FileInfo, pLocalFileInfo As _FileInfo, Optional PermitOverwrite As Boolean = False) As Boolean
    Function DownloadFiles(pRemoteFileInfo() As _FileInfo, pLocalDirectoryInfo As IO.DirectoryInfo, Optional PermitOverwrite As Boolean = False) As Boolean
    Function UpLoadFile(pRemoteFilePath As String, pLocalFilePath As String, Optional PermitOverwrite As Boolean = False) As Boolean
    Function UpLoadFile(pRemoteFileInfo As _FileInfo, pLocalFileInfo As _FileInfo, Optional PermitOverwrite As Boolean = False) As Boolean
    Function DeleteFile(pRemoteFilePath As String) As Boolean
    Function DeleteFiles(pRemoteFileInfo As _FileInfo()) As Boolean
    Function DeleteFolder(pRemoteFolder As String) As Boolean
    Function CopyFile(pSourceRemoteFolder As String, TargetRemoteFolder As String, pSourceFileName As String, Optional pTargetFileName As String = "") As Boolean
    Function CopyFiles(pSourceRemoteFolder As String, TargetRemoteFolder As String, pSourceFileName() As String, Optional pTargetFileName() As String = Nothing) As Boolean
    Function MoveFile(pSourceRemoteFolder As String, TargetRemoteFolder As String, pSourceFileName As String, Optional pTargetFileName As String = "") As Boolean
    Function MoveFiles(pSourceRemoteFolder As String, TargetRemoteFolder As String, pSourceFileName() As String, Optional pTargetFileName() As String = Nothing) As Boolean
End Interface
