''' <summary>
''' Wraps one ArrayList of Y values by reference: the constructor and SetDataPointValue store the
''' caller's list, and GetValue returns that same list.
''' </summary>
Public Class BoxplotDataPoint
    Private YValue As ArrayList = New ArrayList()

    Public Sub New(Optional ByVal arYValue As ArrayList = Nothing)
        YValue = arYValue
    End Sub

    Public Function GetValue() As ArrayList
        Return YValue
    End Function

    Public Function SetDataPointValue(ByVal arYValue As ArrayList)
        YValue = arYValue
    End Function
End Class
