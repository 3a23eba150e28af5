''' <summary>
''' Shared sentinel defaults, plus g_Key, which LicenseEncoding2 XORs each input character against.
''' </summary>
Module modCoding

    Public Const defString As String = "Null"
    Public Const defInteger As Integer = -999
    Public Const defDateTime As DateTime = #12/31/1900#

    Public g_Key As String = "<ENCODING_KEY>"

End Module
