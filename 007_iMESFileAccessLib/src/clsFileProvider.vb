''' <summary>
''' Builds a file-access handler from a handler type given either as the enum or as a raw integer,
''' both routed to one shared factory. 0 gives an FTP handler, 1 an SFTP handler and 2 an FTP
''' handler with EnableSsl set. Any other value throws NotImplementedException, which the catch
''' rethrows unchanged.
''' </summary>
Public Class clsFileProvider
    Public Shared Function CreateHandler(ByVal handlerType As FileHandlerType) As IFileManager
        Return funCreateHandler(handlerType)
    End Function
    Public Shared Function CreateHandler(ByVal handlerType As Integer) As IFileManager
        Return funCreateHandler(handlerType)
    End Function
    Private Shared Function funCreateHandler(ByVal handlerType As Integer) As IFileManager
        Try
            If handlerType = 0 Then
                Return New clsFTPHandler
            ElseIf handlerType = 1 Then
                Return New clsSFTPHandler
            ElseIf handlerType = 2 Then
                Return New clsFTPHandler With {.EnableSsl = True}
            Else
                Throw New NotImplementedException("[%Unsupported FileHandlerType%]")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
