''' <summary>
''' Holds a display range as two Singles, plus an optional ArrayList of x-axis marks kept by
''' reference. The parameterised constructor rounds each bound by formatting it with fifteen
''' decimals and parsing it back. It then requires From to be below To. If the rounded bounds come
''' out equal but the raw bounds are ordered, it keeps the raw values. Otherwise, for example From 2
''' and To 1, or From 1 and To 1, it throws. The property setters and the parameterless constructor
''' do not make this check.
''' </summary>
Public Class DisplayRangeBarChart
    Private XAxisMark As ArrayList = New ArrayList()
    Private sngFrom As Single = 0.0
    Private sngTo As Single = 0.0

    Public Property DisplayFrom() As Single
        Get
            Return sngFrom
        End Get
        Set(ByVal Value As Single)
            sngFrom = Value
        End Set
    End Property

    Public Property DisplayTo() As Single
        Get
            Return sngTo
        End Get
        Set(ByVal Value As Single)
            sngTo = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(FromValue As Single, ToValue As Single, Optional ByVal arXAxisMark As ArrayList = Nothing)
        sngFrom = CSng(Format$(FromValue, "#.000000000000000"))
        sngTo = CSng(Format$(ToValue, "#.000000000000000"))
        XAxisMark = arXAxisMark
        If sngFrom >= sngTo Then
            If sngFrom = sngTo AndAlso FromValue < ToValue Then
                sngFrom = FromValue
                sngTo = ToValue
            Else
                Throw New Exception("BarChart.DLL:Set DisplayRange Error!")
            End If
        End If
    End Sub


    Public Function GetXAxisMark() As ArrayList
        Return XAxisMark
    End Function

    Public Function SetXAxisMark(ByVal arXAxisMark As ArrayList)
        XAxisMark = arXAxisMark
    End Function
End Class
