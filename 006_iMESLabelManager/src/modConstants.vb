''' <summary>
''' Holds defString, the text sentinel that PrintLabel uses as its default printer name.
''' </summary>
Module modConstants
    Public Const defString As String = "Null"
End Module
