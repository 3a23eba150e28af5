Imports System.IO
Imports System.Net
Imports System.Text

''' <summary>
''' The FTP client of clsFTPClientHandler, on FtpWebRequest: one request a call, remote paths
''' taken below the login folder, the host given as "host[:port]" or "ftp://host[:port]".
''' </summary>
Public Class FTPclient

    Public blnLog As Boolean = False

    Private _hostname As String
    Private _username As String
    Private _password As String

    Public Sub New(ByVal Hostname As String, ByVal Username As String, ByVal Password As String)
        Me.Hostname = Hostname
        _username = Username
        _password = Password
    End Sub

    ''' <summary>The server as "ftp://host[:port]".</summary>
    Public Property Hostname() As String
        Get
            Return _hostname
        End Get
        Set(ByVal value As String)
            _hostname = If(value.StartsWith("ftp://"), value, "ftp://" & value).TrimEnd("/"c)
        End Set
    End Property

    ''' <summary>
    ''' A new credential object is built from the constructor's user and password each time a
    ''' request is created.
    ''' </summary>
    Public Function GetCredentials() As ICredentials
        Return New NetworkCredential(_username, _password)
    End Function

    ''' <summary>The names in a remote folder (NLST).</summary>
    Public Function ListDirectory(ByVal directory As String) As List(Of String)
        Dim result As New List(Of String)
        ' NLST names are added as the server sends them, skipping blank lines.
        ' FtpFileExists_ListDirectory compares only the last path segment of each name.
        Using response As FtpWebResponse = GetResponse(directory, WebRequestMethods.Ftp.ListDirectory)
            Using reader As New StreamReader(response.GetResponseStream())
                Do While reader.Peek >= 0
                    Dim line As String = reader.ReadLine()
                    If line <> "" Then result.Add(line)
                Loop
            End Using
        End Using
        Return result
    End Function

    ''' <summary>The entries of a remote folder with their type, size and time (LIST, Unix format).</summary>
    Public Function ListDirectoryDetail(ByVal directory As String) As FTPdirectory
        Dim result As New FTPdirectory
        ' LIST output is parsed by FTPfileInfo, so this method relies on the server sending Unix
        ' "ls -l" lines.
        Using response As FtpWebResponse = GetResponse(directory, WebRequestMethods.Ftp.ListDirectoryDetails)
            Using reader As New StreamReader(response.GetResponseStream())
                Do While reader.Peek >= 0
                    Dim line As String = reader.ReadLine()
                    ' The "total N" header of a Unix listing is skipped. A line with fewer than
                    ' nine fields makes FTPfileInfo throw, and the whole listing fails.
                    If line <> "" AndAlso Not line.StartsWith("total") Then result.Add(New FTPfileInfo(line, directory.TrimEnd("/"c)))
                Loop
            End Using
        End Using
        Return result
    End Function

    Public Function Download(ByVal sourceFilename As String, ByVal localFilename As String, ByVal PermitOverwrite As Boolean) As Boolean
        ' An existing local file is refused before any request is sent, unless PermitOverwrite is
        ' set.
        If File.Exists(localFilename) AndAlso Not PermitOverwrite Then Throw New ApplicationException("Target file already exists: " & localFilename)
        Using response As FtpWebResponse = GetResponse(sourceFilename, WebRequestMethods.Ftp.DownloadFile)
            ' FileMode.Create truncates an existing local file before the remote bytes are
            ' written.
            Using fs As New FileStream(localFilename, FileMode.Create, FileAccess.Write)
                response.GetResponseStream().CopyTo(fs)
            End Using
        End Using
        ' A failed transfer surfaces as an exception such as WebException, so the result is True
        ' whenever the method returns.
        Return True
    End Function

    Public Function Upload(ByVal localFilename As String, ByVal targetFilename As String) As Boolean
        ' The request is only built here. The connection opens at GetRequestStream, after the
        ' local file has been opened, so a missing local file throws before anything is sent.
        Dim request As FtpWebRequest = CreateRequest(targetFilename, WebRequestMethods.Ftp.UploadFile)
        Using fs As New FileStream(localFilename, FileMode.Open, FileAccess.Read)
            request.ContentLength = fs.Length
            Using rs As Stream = request.GetRequestStream()
                fs.CopyTo(rs)
            End Using
        End Using
        ' The upload counts as finished only once the server's response is read. Closing the
        ' response releases the connection.
        request.GetResponse().Close()
        Return True
    End Function

    Public Function FtpDelete(ByVal filename As String) As Boolean
        ' A missing or undeletable file raises a WebException from GetResponse.
        GetResponse(filename, WebRequestMethods.Ftp.DeleteFile).Close()
        Return True
    End Function

    ''' <summary>Renames a remote file; the source must exist (by its size) and the target must not.</summary>
    Public Function FtpRename(ByVal sourceFilename As String, ByVal newName As String) As Boolean
        Return Rename(sourceFilename, newName, AddressOf FtpFileExists)
    End Function

    ''' <summary>As FtpRename, with existence told by the file's time stamp.</summary>
    Public Function FtpRename_GetDateTimestamp(ByVal sourceFilename As String, ByVal newName As String) As Boolean
        Return Rename(sourceFilename, newName, AddressOf FtpFileExists_GetDateTimestamp)
    End Function

    ''' <summary>As FtpRename, with existence told by the folder listing.</summary>
    Public Function FtpRename_ListDirectory(ByVal sourceFilename As String, ByVal newName As String) As Boolean
        Return Rename(sourceFilename, newName, AddressOf FtpFileExists_ListDirectory)
    End Function

    ''' <summary>A file exists when the server gives its size.</summary>
    Public Function FtpFileExists(ByVal filename As String) As Boolean
        Return Answers(filename, WebRequestMethods.Ftp.GetFileSize)
    End Function

    ''' <summary>A file exists when the server gives its time stamp.</summary>
    Public Function FtpFileExists_GetDateTimestamp(ByVal filename As String) As Boolean
        Return Answers(filename, WebRequestMethods.Ftp.GetDateTimestamp)
    End Function

    ''' <summary>A file exists when its folder's listing names it.</summary>
    Public Function FtpFileExists_ListDirectory(ByVal filename As String) As Boolean
        ' Example: "in/a.txt" gives folder "in/" and name "a.txt". For "a.txt", LastIndexOf
        ' returns -1, so the folder is "" (the login folder).
        Dim folder As String = filename.Substring(0, filename.LastIndexOf("/"c) + 1)
        Dim name As String = filename.Substring(folder.Length)
        Try
            Return ListDirectory(folder).Exists(Function(x) Path.GetFileName(x) = name)
        Catch ex As WebException
            ' Any WebException counts as absence, including a missing folder or a login failure.
            ' Answers, by contrast, rethrows everything but status 550.
            Return False
        End Try
    End Function

    Private Function Rename(ByVal sourceFilename As String, ByVal newName As String, ByVal exists As Func(Of String, Boolean)) As Boolean
        ' Example: source "in/a.txt" with newName "b.txt" gives target "in/b.txt". A newName that
        ' contains "/" is taken as the whole target path.
        Dim target As String = If(newName.Contains("/"), newName, sourceFilename.Substring(0, sourceFilename.LastIndexOf("/"c) + 1) & newName)
        If Not exists(sourceFilename) Then Throw New FileNotFoundException("File " & sourceFilename & " not found")
        ' The same existence test is used for the source and the target, so a rename costs up to
        ' three requests.
        If exists(target) Then Throw New ApplicationException("File " & target & " already exists")
        Dim request As FtpWebRequest = CreateRequest(sourceFilename, WebRequestMethods.Ftp.Rename)
        ' Only the file name of the target is sent as RenameTo. The rename therefore stays in the
        ' source's folder, and any folder in newName only affects the existence check above.
        request.RenameTo = Path.GetFileName(target)
        request.GetResponse().Close()
        Return True
    End Function

    Private Function Answers(ByVal filename As String, ByVal method As String) As Boolean
        Try
            GetResponse(filename, method).Close()
            Return True
        Catch ex As WebException
            ' A 550 (file unavailable) reply means absent. Any other failure, such as bad
            ' credentials or a broken connection, propagates.
            If TypeOf ex.Response Is FtpWebResponse AndAlso CType(ex.Response, FtpWebResponse).StatusCode = FtpStatusCode.ActionNotTakenFileUnavailable Then Return False
            Throw
        End Try
    End Function

    Private Function CreateRequest(ByVal remotePath As String, ByVal method As String) As FtpWebRequest
        Dim request As FtpWebRequest = CType(WebRequest.Create(Hostname & "/" & remotePath.Replace("\", "/").TrimStart("/"c)), FtpWebRequest)
        request.Credentials = GetCredentials()
        request.Method = method
        request.UseBinary = True
        request.UsePassive = True
        ' Binary mode, passive data connections, and the control connection closed after each
        ' request. Every call therefore logs on anew.
        request.KeepAlive = False
        If blnLog Then
            Try
                ' The log file is appended in UTF-8. Any error while writing it is swallowed, so
                ' logging never stops the request.
                Using sWriter As New StreamWriter(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ftp_log.log"), True, Encoding.UTF8)
                    sWriter.WriteLine(Now.ToString("yyyy-MM-dd HH:mm:ss"))
                    sWriter.WriteLine("Uri:" + request.RequestUri.ToString)
                    sWriter.WriteLine("Method:" + method)
                    sWriter.WriteLine("")
                End Using
            Catch ex As Exception
            End Try
        End If
        Return request
    End Function

    Private Function GetResponse(ByVal remotePath As String, ByVal method As String) As FtpWebResponse
        ' The caller owns the returned response and must close it; every caller here uses Using or
        ' Close.
        Return CType(CreateRequest(remotePath, method).GetResponse(), FtpWebResponse)
    End Function

End Class

''' <summary>The entries of a remote folder.</summary>
Public Class FTPdirectory
    Inherits List(Of FTPfileInfo)
End Class

''' <summary>One entry of a folder listing (a Unix "ls -l" line).</summary>
Public Class FTPfileInfo

    Public Enum DirectoryEntryTypes
        File
        Directory
    End Enum

    Public ReadOnly Property Filename As String
    ''' <summary>The folder of the entry, starting with "/".</summary>
    Public ReadOnly Property Path As String
    Public ReadOnly Property FileType As DirectoryEntryTypes
    Public ReadOnly Property Size As Long
    Public ReadOnly Property FileDateTime As Date

    Public Sub New(ByVal line As String, ByVal path As String)
        ' permissions links owner group size month day time-or-year name
        Dim parts As String() = line.Split(New Char() {" "c}, 9, StringSplitOptions.RemoveEmptyEntries)
        Me.Path = path
        Filename = parts(8)
        ' Only a leading "d" marks a folder. Links and every other entry type count as File.
        FileType = If(line.StartsWith("d"), DirectoryEntryTypes.Directory, DirectoryEntryTypes.File)
        ' A non-numeric size field makes CLng throw.
        Size = CLng(parts(4))
        ' Recent entries show a time and no year, so parsing assumes the current year. Older ones
        ' show a year, and their time becomes midnight. If parsing fails, FileDateTime is left at
        ' Date.MinValue.
        Date.TryParse(parts(5) & " " & parts(6) & " " & parts(7), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, FileDateTime)
    End Sub

    Public Sub SetFileTime(ByVal value As Date)
        ' The property is read-only, so the backing field is written directly. This lets a caller
        ' replace the parsed time.
        _FileDateTime = value
    End Sub

End Class
