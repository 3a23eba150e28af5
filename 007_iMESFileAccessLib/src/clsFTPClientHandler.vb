' Wraps an FTPclient instance and raw FtpWebRequest calls to give callers single-file download,
' upload, rename, delete, existence checks, listings and folder checks on one FTP host. A
' constructor stores the host, user and password and reads the Log flag. Login must then run to
' build objftp, which most operations call through. funFTPListFiles and funFTPCheckFolder instead
' open their own requests with the stored credentials and a URI supplied by the caller.
' PathFormater normalises paths before they reach FTPclient, and failures surface as rethrown
' exceptions, so the integer results are 0 whenever a call returns.
Imports System.Configuration
Imports System.IO
Imports System.Text


Public Class clsFTPClientHandler
    'all xml
    Dim tmpStringReader As StringReader
    Dim InXml As String
    Dim OutXml As String
    Dim strIdentity As String
    Dim strParameter As String
    Dim XmlData As String
    Dim XmlSchema As String
    Dim _hostname As String
    Dim _username As String
    ''' <summary>
    ''' Holds the result of modDecode.funDeCoding_Base64 applied to the constructor argument, not
    ''' the argument itself; both FTPclient and the direct FtpWebRequest calls send this stored
    ''' value.
    ''' </summary>
    Dim _password As String
    Dim client As System.Net.WebClient
    ''' <summary>
    ''' Stays Nothing until Login runs, so every method that calls through objftp depends on Login
    ''' having been called first.
    ''' </summary>
    Dim objftp As FTPclient
    ''' <summary>
    ''' Stays False unless the Log appSetting parses as a Boolean. When True, request details are
    ''' appended to ftp_log.log, and Login copies the flag into FTPclient.
    ''' </summary>
    Dim blnLog As Boolean = False
    ''' <summary>
    ''' Sets no host or credentials; only the Log flag is read.
    ''' </summary>
    Public Sub New()  ' 21 Nov 2017
        '讀取app.config的參數
        Try
            'Log參數
            Dim config = ConfigurationManager.OpenExeConfiguration(Reflection.Assembly.GetExecutingAssembly().Location)
            Dim appsection As AppSettingsSection = TryCast(config.GetSection("appSettings"), AppSettingsSection)
            Dim settings As KeyValueConfigurationCollection = appsection.Settings
            ' If the Log key is absent, the indexer yields Nothing and .Value throws. That, like
            ' CBool failing on text that is not a Boolean, lands in the empty Catch and leaves
            ' blnLog False.
            Dim LineValue As String = settings("Log").Value

            If Not String.IsNullOrEmpty(LineValue) Then blnLog = CBool(LineValue)
        Catch ex As Exception

        End Try
    End Sub
    Public Sub New(Hostname As String)  ' 21 Nov 2017
        '讀取app.config的參數
        _hostname = Hostname
        Try
            'Log參數
            Dim config = ConfigurationManager.OpenExeConfiguration(Reflection.Assembly.GetExecutingAssembly().Location)
            Dim appsection As AppSettingsSection = TryCast(config.GetSection("appSettings"), AppSettingsSection)
            Dim settings As KeyValueConfigurationCollection = appsection.Settings
            Dim LineValue As String = settings("Log").Value

            If Not String.IsNullOrEmpty(LineValue) Then blnLog = CBool(LineValue)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' This is the only constructor that stores credentials, which Login and the direct
    ''' FtpWebRequest methods need.
    ''' </summary>
    Public Sub New(Hostname As String, Username As String, Password As String)  ' 21 Nov 2017
        '讀取app.config的參數
        _hostname = Hostname
        _username = Username
        _password = modDecode.funDeCoding_Base64(Password)
        Try
            'Log參數
            Dim config = ConfigurationManager.OpenExeConfiguration(Reflection.Assembly.GetExecutingAssembly().Location)
            Dim appsection As AppSettingsSection = TryCast(config.GetSection("appSettings"), AppSettingsSection)
            Dim settings As KeyValueConfigurationCollection = appsection.Settings
            Dim LineValue As String = settings("Log").Value

            If Not String.IsNullOrEmpty(LineValue) Then blnLog = CBool(LineValue)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Builds the FTPclient from the stored host and credentials. A constructor failure is
    ''' rethrown, so the result is True or an exception, never False.
    ''' </summary>
    Public Function Login() As Boolean
        Login = False
        Try
            objftp = New FTPclient(_hostname, _username, _password)
            objftp.blnLog = blnLog
        Catch ex As Exception
            Throw
        End Try
        Login = True
    End Function
    '登出時需清除所有全域參數與釋放記憶體
    Public Sub LogOut()
        ' Blanks the stored host and credentials, and disposes client only when one has been set.
        Try
            _hostname = String.Empty
            _username = String.Empty
            _password = String.Empty

            If Not (client Is Nothing) Then
                client.Dispose()
                client = Nothing
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Reports a working connection only when listing the root through objftp returns at least one
    ''' entry. An empty root, a failed listing, or objftp still Nothing because Login has not run
    ''' all give False instead of an exception.
    ''' </summary>
    Public Function funCheckConnect() As Boolean

        funCheckConnect = False

        Try
            Dim ftplist As List(Of String) = objftp.ListDirectory("/")
            If ftplist.Count = 0 Then
                Exit Function
            End If
        Catch ex As Exception
            Exit Function
        End Try

        funCheckConnect = True
    End Function

    '=========================================================================================
    '*	Function: funFTPDownload
    '	Description: FTP下載單個文件
    '   Parameter: (In)    downloadPath
    '              (In)    ftpDownloadpath
    '              (In)    fileName
    '   Return:    iResult:    0 = 成功
    '                          -1 = 失敗
    '=========================================================================================
    Public Function funFTPDownload(ByVal downloadPath As String, ByVal ftpDownloadpath As String, ByVal fileName As String) As Integer

        ' The -1 start value is overwritten before any return. Failures reach the caller as the
        ' rethrown exception, so a normal return is always 0.
        Dim iResult As Integer = -1

        ' The remote directory gets a leading and a trailing slash, e.g. "in\sub" becomes
        ' "/in/sub/". The trailing slash lets Path.Combine append fileName without inserting a
        ' backslash into the FTP path.
        ftpDownloadpath = PathFormater(ftpDownloadpath, 1, True, True)
        ' The local directory keeps no leading backslash and gets a trailing one, e.g. "C:/data"
        ' becomes "C:\data\".
        downloadPath = PathFormater(downloadPath, 0, False, True)

        Try
            objftp.Download(Path.Combine(ftpDownloadpath, fileName), Path.Combine(downloadPath, fileName), True)

        Catch ex As Exception
            Throw

        Finally
        End Try

        iResult = 0

        Return iResult

    End Function

    '=========================================================================================
    '*	Function: funFTPUpload
    '	Description: FTP上傳單個文件
    '   Parameter: (In)    localPath
    '              (In)    FileName
    '              (In)    ftpPath
    '              (In)    NewFileName
    '   Return:    iResult:    0 = 成功
    '                          -1 = 失敗
    '=========================================================================================
    Public Function funFTPUpload(ByVal localPath As String, ByVal FileName As String, ByVal ftpPath As String, Optional ByVal NewFileName As String = "") As Integer

        ' As in funFTPDownload, the call either returns 0 or throws.
        Dim iResult As Integer = -1
        Try
            'For upload new file(rename).
            Dim str_FileName As String = ""
            Dim str_NewFileName As String = ""
            str_FileName = FileName
            str_NewFileName = NewFileName

            Dim ftpSourcePath As String = ""
            Dim ftpDestPath As String = ""

            ' Both paths are built by concatenation, not Path.Combine. With localPath "D:\in" and
            ' FileName "a.txt" the source is "D:\in\" + "a.txt"; edge separators are stripped from
            ' the name so exactly one separator joins the parts.
            ftpSourcePath = PathFormater(localPath, 0, False, True) + PathFormater(str_FileName, 0, False, False)
            ' An empty NewFileName keeps the local name on the server; otherwise the upload is
            ' stored under NewFileName, e.g. ftpPath "out" and NewFileName "b.txt" give
            ' "/out/b.txt".
            If str_NewFileName = "" Then
                ftpDestPath = PathFormater(ftpPath, 1, True, True) + PathFormater(str_FileName, 1, False, False)
            Else
                ftpDestPath = PathFormater(ftpPath, 1, True, True) + PathFormater(str_NewFileName, 1, False, False)
            End If

            objftp.Upload(ftpSourcePath, ftpDestPath)


        Catch ex As Exception
            Throw
        Finally
        End Try

        iResult = 0


        Return iResult

    End Function

    '=========================================================================================
    '*	Function:	funFTPListFiles
    '	Description: 列出路徑下所有檔案的檔名，最後存在 List 物件 
    '   Parameter: (In)     ftpPath
    '   Return: (Out)    arrFiles
    '=========================================================================================
    Public Function funFTPListFiles(ByVal ftpPath As String) As List(Of String)

        Dim arrfiles As New List(Of String)
        Dim objRequestStream As System.Net.FtpWebRequest = Nothing
        Dim objResponseStream As System.Net.FtpWebResponse = Nothing
        Dim objStreamReader As StreamReader = Nothing
        Dim strLine As String = ""

        Try
            objRequestStream = System.Net.WebRequest.Create(ftpPath)
            With objRequestStream
                .Credentials = New System.Net.NetworkCredential(_username, _password)
                ' ListDirectory returns bare names one per line, which the loop adds in server
                ' order; an empty directory yields an empty list.
                .Method = System.Net.WebRequestMethods.Ftp.ListDirectory
                .KeepAlive = False
                .UsePassive = True
            End With
            objResponseStream = objRequestStream.GetResponse()
            ' Response lines are decoded with the BIG5 code page, so file names are read in that
            ' encoding.
            objStreamReader = New StreamReader(objResponseStream.GetResponseStream(), System.Text.Encoding.GetEncoding("BIG5"))
            If objStreamReader IsNot Nothing Then
                strLine = objStreamReader.ReadLine
            End If


            Do While strLine IsNot Nothing
                arrfiles.Add(strLine)
                strLine = objStreamReader.ReadLine
            Loop

        Catch ex As Exception
            Throw
        Finally
            ' Runs whether the listing succeeded or threw: the response and reader are closed and
            ' the request aborted. With KeepAlive False, the control connection is not held for
            ' reuse.
            If objResponseStream IsNot Nothing Then objResponseStream.Close()
            If objStreamReader IsNot Nothing Then objStreamReader.Close()
            If objRequestStream IsNot Nothing Then
                objRequestStream.Abort()
                objRequestStream = Nothing
            End If
        End Try

        funFTPListFiles = arrfiles
        arrfiles = Nothing
    End Function

    '=========================================================================================
    '*	Function: funFTPRename
    '	Description: FTP改檔名
    '   Parameter: (In)    currentFile
    '              (In)    newFilename
    '   Return:    iResult:    0 = 成功
    '                          -1 = 失敗
    '=========================================================================================
    Public Function funFTPRename(ByVal currentFile As String, ByVal newFilename As String) As Integer

        ' Returns 0 or rethrows. currentFile and newFilename reach FTPclient without passing
        ' through PathFormater.
        Dim iResult As Integer = -1

        Try
            objftp.FtpRename(currentFile, newFilename)
        Catch ex As Exception
            Throw
        Finally
        End Try

        iResult = 0
        Return iResult

    End Function
    ''' <summary>
    ''' Follows the same contract as funFTPRename, routed to FTPclient.FtpRename_GetDateTimestamp.
    ''' </summary>
    Public Function funFTPRename_GetDateTimestamp(ByVal currentFile As String, ByVal newFilename As String) As Integer

        Dim iResult As Integer = -1

        Try
            objftp.FtpRename_GetDateTimestamp(currentFile, newFilename)
        Catch ex As Exception
            Throw
        Finally
        End Try

        iResult = 0
        Return iResult

    End Function
    ''' <summary>
    ''' Follows the same contract as funFTPRename, routed to FTPclient.FtpRename_ListDirectory.
    ''' </summary>
    Public Function funFTPRename_ListDirectory(ByVal currentFile As String, ByVal newFilename As String) As Integer

        Dim iResult As Integer = -1

        Try
            objftp.FtpRename_ListDirectory(currentFile, newFilename)
        Catch ex As Exception
            Throw
        Finally
        End Try

        iResult = 0
        Return iResult

    End Function

    '=========================================================================================
    '*	Function: funFTPDeleteFile
    '	Description: FTP刪除檔案
    '   Parameter: (In)    FilePath
    '              (In)    FileName
    '   Return:    iResult:    0 = 成功
    '                          -1 = 失敗
    '=========================================================================================
    Public Function funFTPDeleteFile(ByVal FilePath As String, ByVal FileName As String) As Integer

        Dim iResult As Integer = -1

        ' The directory takes the "/dir/" form and the name loses edge separators, e.g. "dir" and
        ' "a.txt" give "/dir/a.txt" after Path.Combine, with no backslash inserted.
        FilePath = PathFormater(FilePath, 1, True, True)
        FileName = PathFormater(FileName, 0, False, False)

        Try
            objftp.FtpDelete(Path.Combine(FilePath, FileName))
        Catch ex As Exception
            Throw
        Finally
        End Try

        iResult = 0

        Return iResult

    End Function

    Public Function funCheckIfFtpFileExists(ByVal FtpFilePath As String) As Boolean

        Try
            Dim blnResult As Boolean = False

            blnResult = objftp.FtpFileExists(PathFormater(FtpFilePath, 1, True, False))

            Return blnResult

        Catch ex As Exception
            Throw
        Finally
        End Try


    End Function

    Public Function funCheckIfFtpFileExists_GetDateTimestamp(ByVal FtpFilePath As String) As Boolean

        Try
            Dim blnResult As Boolean = False

            ' Path formatting matches funCheckIfFtpFileExists; only the FTPclient method that
            ' performs the check differs.
            blnResult = objftp.FtpFileExists_GetDateTimestamp(PathFormater(FtpFilePath, 1, True, False))

            Return blnResult

        Catch ex As Exception
            Throw
        Finally
        End Try


    End Function
    Public Function funCheckIfFtpFileExists_ListDirectory(ByVal FtpFilePath As String) As Boolean

        Try
            Dim blnResult As Boolean = False

            ' Path formatting matches funCheckIfFtpFileExists; only the FTPclient method that
            ' performs the check differs.
            blnResult = objftp.FtpFileExists_ListDirectory(PathFormater(FtpFilePath, 1, True, False))

            Return blnResult

        Catch ex As Exception
            Throw
        Finally
        End Try


    End Function

    Function funFTPCheckFolder(ByVal ftpPath As String, Optional ByVal bCreate As Boolean = False) As Boolean
        Dim objRequestStream As System.Net.FtpWebRequest = Nothing
        Dim objResponseStream As System.Net.FtpWebResponse = Nothing
        Dim objStreamReader As StreamReader = Nothing
        Dim strLine As String = ""

        Try
            objRequestStream = System.Net.WebRequest.Create(ftpPath)

            With objRequestStream
                .Credentials = New System.Net.NetworkCredential(_username, _password)
                .Method = System.Net.WebRequestMethods.Ftp.ListDirectory
                .KeepAlive = False
            End With

            ' Logging sits in its own Try with an empty Catch, so a failed log write cannot stop
            ' the request. The password is masked, and the user name is written only when a
            ' credential resolves for the URI.
            Try
                If blnLog = True Then
                    'Write on txt
                    Using sWriter As New StreamWriter(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ftp_log.log"), True, Encoding.UTF8)
                        sWriter.WriteLine(Now.ToString("yyyy-MM-dd HH:mm:ss"))
                        sWriter.WriteLine("Function:funFTPCheckFolder")
                        sWriter.WriteLine("Uri:" + objRequestStream.RequestUri.ToString)
                        sWriter.WriteLine("Method:" + objRequestStream.Method.ToString)
                        sWriter.WriteLine("UseBinary:" + objRequestStream.UseBinary.ToString)
                        sWriter.WriteLine("UsePassive:" + objRequestStream.UsePassive.ToString)
                        sWriter.WriteLine("KeepAlive:" + objRequestStream.KeepAlive.ToString)
                        sWriter.WriteLine("EnableSsl:" + objRequestStream.EnableSsl.ToString)
                        If objRequestStream.Credentials.GetCredential(objRequestStream.RequestUri, "") IsNot Nothing Then
                            sWriter.WriteLine("UserName:" + objRequestStream.Credentials.GetCredential(objRequestStream.RequestUri, "").UserName.ToString)
                            sWriter.WriteLine("Password:********")
                        End If
                        sWriter.WriteLine("")
                    End Using
                End If
            Catch ex As Exception

            End Try

            ' GetResponse throws when the server replies with an error, such as a missing
            ' directory, and that exception is what moves control to the Catch.
            objResponseStream = objRequestStream.GetResponse()
        Catch ex As Exception
            funFTPCheckFolder = False
            If bCreate Then
                ' A new request object is built because a FtpWebRequest cannot be reused after
                ' GetResponse has been called on it.
                objRequestStream = System.Net.WebRequest.Create(ftpPath)
                objRequestStream.Credentials = New System.Net.NetworkCredential(_username, _password)
                objRequestStream.Method = System.Net.WebRequestMethods.Ftp.MakeDirectory
                objRequestStream.UsePassive = True
                Try
                    If blnLog = True Then
                        'Write on txt
                        Using sWriter As New StreamWriter(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ftp_log.log"), True, Encoding.UTF8)
                            sWriter.WriteLine(Now.ToString("yyyy-MM-dd HH:mm:ss"))
                            sWriter.WriteLine("Function:funFTPCheckFolder")
                            sWriter.WriteLine("Uri:" + objRequestStream.RequestUri.ToString)
                            sWriter.WriteLine("Method:" + objRequestStream.Method.ToString)
                            sWriter.WriteLine("UseBinary:" + objRequestStream.UseBinary.ToString)
                            sWriter.WriteLine("UsePassive:" + objRequestStream.UsePassive.ToString)
                            sWriter.WriteLine("KeepAlive:" + objRequestStream.KeepAlive.ToString)
                            sWriter.WriteLine("EnableSsl:" + objRequestStream.EnableSsl.ToString)
                            If objRequestStream.Credentials.GetCredential(objRequestStream.RequestUri, "") IsNot Nothing Then
                                sWriter.WriteLine("UserName:" + objRequestStream.Credentials.GetCredential(objRequestStream.RequestUri, "").UserName.ToString)
                                sWriter.WriteLine("Password:********")
                            End If
                            sWriter.WriteLine("")
                        End Using
                    End If
                Catch ex2 As Exception

                End Try
                objResponseStream = objRequestStream.GetResponse()

                funFTPCheckFolder = True
            End If
            ' Exit Function still runs the Finally block, so the MakeDirectory response is closed
            ' and its request aborted before returning.
            Exit Function
        Finally
            If Not (objResponseStream Is Nothing) Then
                objResponseStream.Close()
                objResponseStream = Nothing
            End If

            If Not (objRequestStream Is Nothing) Then
                objRequestStream.Abort()
            End If
        End Try
        ' This line is reached only when the ListDirectory probe succeeded.
        funFTPCheckFolder = True
    End Function

    Public Function PathFormater(ByVal str_Input As String _
                                , ByVal iMode As Integer _
                                , Optional ByVal StartLine As Boolean = False _
                                , Optional ByVal EndLine As Boolean = False) As String

        '=========================================================================================
        '* Function:     PathFormater
        '* Create Date:  03 Aug 2011
        '* Description:   Change the file path to require format
        '* Parameters: (In)	str_Input: Original file path
        '                  (In)    iMode: Path type
        '                                       0 = local
        '                                       1 = FTP
        '                  (In)    StartLine: Add "/" or ""
        '                                       True,Add "/" or "\"
        '                                       False,Remove "/" or "\" 
        '                  (In)     EndLine: Add "/" or ""
        '                                       True,Add "/" or "\"
        '                                       False,Remove "/" or "\" 
        '* Returns:       New file path
        '=========================================================================================
        Try
            ' Mode 0 turns every "/" into "\". Mode 1 turns every "\" into "/" and removes the
            ' host prefix. A False flag strips one separator at its end, and any other mode
            ' returns the input unchanged. Empty input, and Nothing, which VB compares equal to
            ' "", both return the marker text "0000-[Path Null]".
            If iMode = 0 Then

                If str_Input = "" Then
                    PathFormater = "0000-[Path Null]"
                    Exit Function
                End If

                str_Input = Replace(str_Input, "/", "\")

                If StartLine = True Then
                    ' Chars(0) cannot fail here because empty input has already returned.
                    If str_Input.Chars(0) <> "\" Then
                        str_Input = "\" + str_Input
                    End If
                Else
                    If str_Input.Chars(0) = "\" Then
                        ' Only one leading separator is removed, e.g. "\\share" becomes "\share".
                        str_Input = Mid(str_Input, 2, str_Input.Length - 1)
                    End If
                End If

                If EndLine = True Then

                    If Not (str_Input.EndsWith("\")) Then
                        str_Input = str_Input + "\"
                    End If
                Else
                    If str_Input.EndsWith("\") Then
                        str_Input = Mid(str_Input, 1, str_Input.Length - 1)
                    End If
                End If

            ElseIf iMode = 1 Then

                If str_Input = "" Then
                    PathFormater = "0000-[Path Null]"
                    Exit Function
                End If

                str_Input = Replace(str_Input, "\", "/")

                If str_Input.Contains("ftp://" + _hostname) Then
                    str_Input = Replace(str_Input, "ftp://" + _hostname, "")
                End If

                If StartLine = True Then
                    If Not str_Input.StartsWith("/") Then
                        str_Input = "/" + str_Input
                    End If
                Else
                    If str_Input.StartsWith("/") Then
                        str_Input = Mid(str_Input, 2, str_Input.Length - 1)
                    End If
                End If

                If EndLine = True Then

                    If Not (str_Input.EndsWith("/")) Then
                        str_Input = str_Input + "/"
                    End If
                Else
                    If str_Input.EndsWith("/") Then
                        ' Only one trailing slash is dropped, e.g. "/out//" becomes "/out/".
                        str_Input = Mid(str_Input, 1, str_Input.Length - 1)
                    End If
                End If

            End If

            PathFormater = str_Input
            Exit Function

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function funFTPListFiles_Detail(ByVal directory As String) As FTPdirectory  'Using ftpclient.vb to get data 3 Sep 2013
        Try
            ' clean up the path and make sure it starts with /
            directory = directory.Replace("\", "/")
            If directory.StartsWith("/") = False Then directory = "/" + directory

            Dim d As FTPdirectory = Nothing
            d = objftp.ListDirectoryDetail(directory)


            ' Each entry that is not a directory gets a separate GetDateTimestamp request so its
            ' modification time can be set with SetFileTime. A listing of n files therefore costs
            ' n extra round trips.
            For Each o As FTPfileInfo In d
                If Not (o.FileType = FTPfileInfo.DirectoryEntryTypes.Directory) Then
                    ' The URI is objftp.Hostname, then the entry's path, a slash and its file
                    ' name.
                    Dim objTimeRequest As System.Net.FtpWebRequest = TryCast(System.Net.WebRequest.Create(objftp.Hostname & o.Path & "/" & o.Filename), System.Net.FtpWebRequest)

                    objTimeRequest.Credentials = objftp.GetCredentials '因為產生新的FtpWebRequest，所以要重新給予驗證
                    objTimeRequest.Method = System.Net.WebRequestMethods.Ftp.GetDateTimestamp
                    Try
                        If blnLog = True Then
                            'Write on txt
                            Using sWriter As New StreamWriter(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ftp_log.log"), True, Encoding.UTF8)
                                sWriter.WriteLine(Now.ToString("yyyy-MM-dd HH:mm:ss"))
                                sWriter.WriteLine("Function:funFTPListFiles_Detail")
                                sWriter.WriteLine("Uri:" + objTimeRequest.RequestUri.ToString)
                                sWriter.WriteLine("Method:" + objTimeRequest.Method.ToString)
                                sWriter.WriteLine("UseBinary:" + objTimeRequest.UseBinary.ToString)
                                sWriter.WriteLine("UsePassive:" + objTimeRequest.UsePassive.ToString)
                                sWriter.WriteLine("KeepAlive:" + objTimeRequest.KeepAlive.ToString)
                                sWriter.WriteLine("EnableSsl:" + objTimeRequest.EnableSsl.ToString)
                                If objTimeRequest.Credentials.GetCredential(objTimeRequest.RequestUri, "") IsNot Nothing Then
                                    sWriter.WriteLine("UserName:" + objTimeRequest.Credentials.GetCredential(objTimeRequest.RequestUri, "").UserName.ToString)
                                    sWriter.WriteLine("Password:********")
                                End If
                                sWriter.WriteLine("")
                            End Using
                        End If
                    Catch ex As Exception

                    End Try
                    ' An error on any single timestamp request is not caught here, so it
                    ' propagates out of the loop and the whole listing throws instead of returning
                    ' partial times.
                    Using objTimeRepsonse As System.Net.FtpWebResponse = TryCast(objTimeRequest.GetResponse(), System.Net.FtpWebResponse)
                        o.SetFileTime(objTimeRepsonse.LastModified)
                    End Using
                End If

            Next

            Return d
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
