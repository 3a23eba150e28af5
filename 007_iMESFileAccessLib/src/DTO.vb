' Holds plain records for entries in remote directory listings and builds them from three sources:
' an internal detail record, an SSH.NET SftpFile and a FluentFTP FtpListItem. Each Parse, Parse2
' and Parse3 factory copies the name and full path. The file versions derive the extension from
' the name, while the folder versions leave it empty. Every factory sets Length to zero rather
' than copying a size.
Imports Renci.SshNet.Sftp
Imports FluentFTP

Class _DetailInfo
    Public Directory As String
    Public FullName As String
    Public Name As String
    Public Length As ULong
    Public IsFile As Boolean
    Public PermissionText As String
End Class

Public Class _FileInfo
    Public FullName As String
    Public Name As String
    Public Extension As String
    Public Length As ULong
    Public ReadOnly_Attribute As Boolean
    Public CreateDate As Date
    Public ModifyDate As Date
    Public PermissionText As String
    Friend Shared Function Parse(ByVal detail As _DetailInfo) As _FileInfo
        Dim d As New _FileInfo
        d.Name = detail.Name
        d.FullName = detail.FullName
        ' GetExtension keeps the leading dot, so "report.csv" gives ".csv" and a name without a
        ' dot gives an empty string.
        d.Extension = IO.Path.GetExtension(detail.Name)
        d.Length = 0
        Return d
    End Function
    Friend Shared Function Parse2(ByVal detail As SftpFile) As _FileInfo
        Dim d As New _FileInfo
        d.Name = detail.Name
        ' Kept as listed, so a file listed from an absolute folder keeps its leading "/".
        d.FullName = detail.FullName
        d.Extension = IO.Path.GetExtension(detail.Name)
        d.Length = 0
        ' LastWriteTime is stored as the library returns it, with no time-zone conversion, unlike
        ' Parse3.
        d.ModifyDate = detail.LastWriteTime
        Return d
    End Function
    Friend Shared Function Parse3(ByVal detail As FtpListItem) As _FileInfo
        Dim d As New _FileInfo
        d.Name = detail.Name
        d.FullName = detail.FullName
        d.Extension = IO.Path.GetExtension(detail.Name)
        d.Length = 0
        ' ToLocalTime treats a value of Unspecified kind as UTC and leaves a Local one unchanged.
        d.ModifyDate = detail.Modified.ToLocalTime
        Return d
    End Function
End Class

Public Class _FolderInfo
    Public FullName As String
    Public Name As String
    Public Extension As String
    Public Length As ULong
    Public ReadOnly_Attribute As Boolean
    Public CreateDate As Date
    Public ModifyDate As Date
    Public PermissionText As String
    Friend Shared Function Parse(ByVal detail As _DetailInfo) As _FolderInfo
        Dim d As New _FolderInfo
        d.Name = detail.Name
        d.FullName = detail.FullName
        ' The extension stays empty even when a folder name contains a dot, such as "v1.2".
        d.Extension = ""
        d.Length = 0
        Return d
    End Function
    Friend Shared Function Parse2(ByVal detail As SftpFile) As _FolderInfo
        Dim d As New _FolderInfo
        d.Name = detail.Name
        d.FullName = detail.FullName
        d.Extension = ""
        d.Length =0
        Return d
    End Function
    Friend Shared Function Parse3(ByVal detail As FtpListItem) As _FolderInfo
        Dim d As New _FolderInfo
        d.Name = detail.Name
        d.FullName = detail.FullName
        d.Extension = ""
        d.Length = 0
        Return d
    End Function
End Class
