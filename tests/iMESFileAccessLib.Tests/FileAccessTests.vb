Imports System.IO
Imports System.Text
Imports iMESFileAccessLib
Imports Xunit

' Mono 6.8 can crash (SIGSEGV in the runtime) when test classes start their first calls on several threads at once: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>FTP, FTPS and SFTP against the servers of .ci/services on 127.0.0.1 (user mesftp).</summary>
Public Class FileManagerTests
    Implements IDisposable

    ''' <summary>
    ''' A temporary local folder and a remote folder under /files, each unique to the test, so runs
    ''' do not meet each other's files.
    ''' </summary>
    Private ReadOnly Local As String = Path.Combine(Path.GetTempPath(), "fa" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Remote As String = "/files/t" & Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' The password is passed Base64-encoded from UTF-8, the form LogOn and clsFTPClientHandler
    ''' receive it in.
    ''' </summary>
    Private Shared ReadOnly PW As String = Convert.ToBase64String(Encoding.UTF8.GetBytes("mesftp"))

    Public Sub New()
        Directory.CreateDirectory(Local)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Local, True)
    End Sub

    ''' <summary>
    ''' Creates the handler for the given type and logs on: SFTP uses port 2222, FTP and FTPS use
    ''' 2121.
    ''' </summary>
    Private Shared Function Connect(handlerType As FileHandlerType, password As String) As IFileManager
        Dim manager As IFileManager = clsFileProvider.CreateHandler(handlerType)
        If handlerType = FileHandlerType.FTPS Then
            ' The server's certificate is self-signed: trusted here, and only it.
            AddHandler CType(manager, clsFTPHandler).ValidateCertificate,
                Sub(sender, e) e.Accept = e.Certificate.Subject = "CN=127.0.0.1"
        End If
        manager.LogOn("127.0.0.1", "mesftp", password, If(handlerType = FileHandlerType.SFTP, 2222, 2121))
        Return manager
    End Function

    <Theory>
    <InlineData(FileHandlerType.FTP)>
    <InlineData(FileHandlerType.FTPS)>
    <InlineData(FileHandlerType.SFTP)>
    Public Sub Files_and_folders_are_managed(handlerType As FileHandlerType)
        Using fm = Connect(handlerType, PW)
            ' Substring(7) strips "/files/" (7 characters), so "/files/t1a2b3c4" becomes the
            ' folder name "t1a2b3c4" inside "/files".
            Assert.True(fm.CreateFolder("/files", Remote.Substring(7)))
            Assert.True(fm.CheckFolderExists(Remote))

            Dim src As String = Path.Combine(Local, "lot_01.csv")
            File.WriteAllText(src, "LOT,QTY" & vbLf & "L1,25")
            File.WriteAllText(Path.Combine(Local, "notes.txt"), "x")
            Assert.True(fm.UpLoadFile(Remote & "/lot_01.csv", src))
            Assert.True(fm.UpLoadFile(Remote & "/lot_2.csv", src))
            Assert.True(fm.UpLoadFile(Remote & "/notes.txt", Path.Combine(Local, "notes.txt")))
            ' Uploading over the existing notes.txt must throw rather than report success.
            Assert.ThrowsAny(Of Exception)(Function() fm.UpLoadFile(Remote & "/notes.txt", src))

            ' Wildcards: digits and "_" match, and the whole name must fit.
            Dim names = fm.GetFiles(Remote, "lot_??.csv").Select(Function(f) f.Name).ToArray()
            ' "lot_2.csv" has one character where "??" needs two, so only lot_01.csv fits.
            Assert.Equal({"lot_01.csv"}, names)
            Assert.Equal(2, fm.GetFiles(Remote, "*.csv").Length)
            ' "ot_*" must match from the start of the name, so "lot_…" files do not fit.
            Assert.Empty(fm.GetFiles(Remote, "ot_*"))
            Dim info = fm.GetFiles(Remote, "notes.txt").Single()
            ' Passes if ModifyDate is within 10 minutes of now, whether it is read as local time
            ' converted to UTC or compared with local now as it stands.
            Assert.True(Math.Abs((info.ModifyDate.ToUniversalTime() - Date.UtcNow).TotalMinutes) < 10 OrElse Math.Abs((info.ModifyDate - Date.Now).TotalMinutes) < 10)

            Dim dst As String = Path.Combine(Local, "back.csv")
            Assert.True(fm.DownloadFile(Remote & "/lot_01.csv", dst))
            Assert.Equal(File.ReadAllText(src), File.ReadAllText(dst))

            ' A move within the same folder renames lot_2.csv to lot_3.csv; the copy then adds
            ' lot_4.csv.
            Assert.True(fm.MoveFile(Remote, Remote, "lot_2.csv", "lot_3.csv"))
            Assert.True(fm.CopyFile(Remote, Remote, "lot_3.csv", "lot_4.csv"))
            Assert.False(fm.CheckFileExists(Remote & "/lot_2.csv"))
            Assert.True(fm.CheckFileExists(Remote & "/lot_4.csv"))
            ' CheckFileExists on a folder path must be False.
            Assert.False(fm.CheckFileExists(Remote))

            Assert.True(fm.CreateFolder(Remote, "sub"))
            Assert.Equal({"sub"}, fm.ListFolders(Remote).Select(Function(f) f.Name).ToArray())
            Assert.True(fm.DeleteFolder(Remote & "/sub"))

            ' GetFiles now returns lot_01.csv, lot_3.csv, lot_4.csv and notes.txt. All of them are
            ' deleted, so the folder is empty before DeleteFolder.
            Assert.True(fm.DeleteFiles(fm.GetFiles(Remote)))
            Assert.Empty(fm.GetFiles(Remote))
            Assert.True(fm.DeleteFolder(Remote))
            Assert.False(fm.CheckFolderExists(Remote))
        End Using
    End Sub

    <Theory>
    <InlineData(FileHandlerType.FTP)>
    <InlineData(FileHandlerType.FTPS)>
    <InlineData(FileHandlerType.SFTP)>
    Public Sub A_wrong_password_is_refused_by_the_server(handlerType As FileHandlerType)
        ' The wrong password is encoded the same way. The message must mention login, permission
        ' denied or authentication, in any case.
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() Connect(handlerType, Convert.ToBase64String(Encoding.UTF8.GetBytes("wrong"))))
        Assert.Matches("(?i)login|permission denied|authentication", ex.Message)
        ' Logged on, a LogOn as another user is that user's, and refused.
        Using fm = Connect(handlerType, PW)
            Assert.ThrowsAny(Of Exception)(Function() fm.LogOn("127.0.0.1", "nobody", PW, If(handlerType = FileHandlerType.SFTP, 2222, 2121)))
        End Using
    End Sub

End Class

''' <summary>The older FTP client over FtpWebRequest.</summary>
Public Class FTPClientHandlerTests

    <Fact>
    Public Sub Files_are_uploaded_listed_with_size_and_date_renamed_and_deleted()
        ' Local folders are given relative to the current folder: the client writes them in Windows form.
        Dim folder As String = "files/c" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' A relative folder name, created in the current folder.
        Dim local As String = "fa" & Guid.NewGuid().ToString("N")
        Directory.CreateDirectory(local)
        File.WriteAllText(Path.Combine(local, "up.txt"), "12345")
        ' The host is given as "address:port" and the password Base64-encoded.
        Dim ftp As New clsFTPClientHandler("127.0.0.1:2121", "mesftp", Convert.ToBase64String(Encoding.UTF8.GetBytes("mesftp")))
        Try
            Assert.True(ftp.Login())
            ' The first check passes True; the second, without it, must then find the folder as
            ' well.
            Assert.True(ftp.funFTPCheckFolder("ftp://127.0.0.1:2121/" & folder & "/", True))
            Assert.True(ftp.funFTPCheckFolder("ftp://127.0.0.1:2121/" & folder & "/"))

            ' A return value of 0 means success for upload, rename, download and delete alike.
            Assert.Equal(0, ftp.funFTPUpload(local, "up.txt", folder, "a.txt"))
            ' The listing may return paths, so only file names are compared.
            Assert.Equal({"a.txt"}, ftp.funFTPListFiles("ftp://127.0.0.1:2121/" & folder & "/").Select(Function(n) Path.GetFileName(n)).ToArray())
            Dim entry As FTPfileInfo = ftp.funFTPListFiles_Detail(folder).Single()
            ' "12345" is 5 bytes.
            Assert.Equal(5, entry.Size)
            Assert.True(Math.Abs((entry.FileDateTime - Date.Now).TotalMinutes) < 10)

            ' The old path starts at the server root with "/", while the new name is bare.
            Assert.Equal(0, ftp.funFTPRename("/" & folder & "/a.txt", "b.txt"))
            Assert.False(ftp.funCheckIfFtpFileExists("/" & folder & "/a.txt"))
            Assert.True(ftp.funCheckIfFtpFileExists_ListDirectory("/" & folder & "/b.txt"))
            Assert.True(ftp.funCheckIfFtpFileExists_GetDateTimestamp("/" & folder & "/b.txt"))
            ' Renaming the a.txt that no longer exists must throw.
            Assert.ThrowsAny(Of Exception)(Function() ftp.funFTPRename("/" & folder & "/a.txt", "c.txt"))

            Assert.Equal(0, ftp.funFTPDownload(local, folder, "b.txt"))
            Assert.Equal("12345", File.ReadAllText(Path.Combine(local, "b.txt")))
            Assert.Equal(0, ftp.funFTPDeleteFile(folder, "b.txt"))
            ' The server's root given as its address, with no "/" after it.
            Assert.Equal(0, ftp.funFTPUpload(local, "up.txt", "ftp://127.0.0.1:2121", folder & "/c.txt"))
            Assert.Equal(0, ftp.funFTPDeleteFile(folder, "c.txt"))
            ' After c.txt is deleted, b.txt, downloaded and deleted earlier, must be absent as
            ' well.
            Assert.False(ftp.funCheckIfFtpFileExists("/" & folder & "/b.txt"))
        Finally
            ' Only the local folder is removed here, whether or not the asserts passed.
            Directory.Delete(local, True)
        End Try
    End Sub

End Class
