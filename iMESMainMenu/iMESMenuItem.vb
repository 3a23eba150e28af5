''' <summary>An item of the MES main menu.</summary>
Public Class iMESMenuItem
    Inherits MenuItem
End Class
