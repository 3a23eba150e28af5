''' <summary>
''' A text box that carries the format its value is checked against; 005 tells it apart from other
''' input controls and checks values by its ValidatingFormatEnum (modWIN.CheckDataType).
''' </summary>
Public Class ValidatingFormatTextBox
    Inherits System.Windows.Forms.TextBox

    Public Enum ValidatingFormatEnum
        Int = 0
        [String] = 1
        Percent = 2
        [DateTime] = 3
        [Boolean] = 4
    End Enum

End Class
