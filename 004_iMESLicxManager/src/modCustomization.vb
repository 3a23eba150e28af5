''' <summary>
''' A default user number, an encoded password constant and two Boolean flags that start False.
''' </summary>
Module modCustomization

    Public Const defUserNo As String = "IMES"
    Public Const defPassword As String = "<DEFAULT_PASSWORD_ENCODED>"

    Public blnSupportLongType As Boolean = False
    Public blnSplit1to1 As Boolean = False

End Module
