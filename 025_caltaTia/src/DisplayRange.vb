''' <summary>
''' Holds the visible span of an axis as a From and To pair, plus an optional list of axis marks.
''' Only the parameterised constructor checks the span; the default constructor leaves both ends at
''' 0, and the property setters accept any values.
''' </summary>
Public Class DisplayRange
    Private XAxisMark As New ArrayList
    Private sngFrom As Single = 0
	Private sngTo As Single = 0

    Public Property DisplayFrom() As Single                                         '20130515 	Modified
        Get
            Return sngFrom
        End Get
        Set(ByVal Value As Single)
            sngFrom = Value
        End Set
    End Property

    Public Property DisplayTo() As Single                                           '20130515 	Modified
        Get
            Return sngTo
        End Get
        Set(ByVal Value As Single)
            sngTo = Value
        End Set
    End Property

    Public Sub New()                                                            '20130515 	Added
    End Sub


    Public Sub New(ByVal FromValue As Single, ByVal ToValue As Single, Optional ByVal arXAxisMark As ArrayList = Nothing)                    '20130515 	Modified
        sngFrom = Format(FromValue, "#.000000000000000")                        '20130515 	Modified
        sngTo = Format(ToValue, "#.000000000000000")                            '20130515 	Modified
        XAxisMark = arXAxisMark
        ' The check uses the values after 15-decimal formatting: it throws when From is above To
        ' or both are equal, unless they only became equal through formatting while the raw From
        ' was still smaller, in which case the raw values are kept.
        If sngFrom >= sngTo Then
            If (sngFrom = sngTo) AndAlso (FromValue < ToValue) Then
                sngFrom = FromValue
                sngTo = ToValue
            Else
                Throw New System.Exception("LineChart.DLL:Set DisplayRange Error!")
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
