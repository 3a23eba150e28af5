''' <summary>
''' Holds the results of a statistics pass over a set of values: extremes, mean, range, spread, sum,
''' kurtosis, skew and the number of usable values. Nothing here computes or checks these values;
''' each property stores and returns what it is given, so no relation between them, such as Range
''' against Max and Min, is enforced. The two Enable flags start False and are only stored, and
''' Kurtosis and Skew keep whatever was assigned no matter how the flags are set.
''' </summary>
Public Class DataStatistic

    Private bolEnableKurtosis As Boolean = False
    Private bolEnableSkew As Boolean = False
    ''' <summary>
    ''' All Single statistics start at 0 until they are set.
    ''' </summary>
    Private sngMax As Single
    Private sngMean As Single
    Private sngMin As Single
    Private sngRange As Single
    Private sngStdDev As Single
    Private sngVariance As Single
    Private sngSum As Single
    Private sngKurtosis As Single
    Private sngSkew As Single
    ''' <summary>
    ''' A Long rather than a Single like the statistics, so the count stays an exact whole number;
    ''' it starts at 0.
    ''' </summary>
    Private lngUsableValueCount As Long
 
    Public Property EnableKurtosis() As Boolean
        Get
            Return bolEnableKurtosis
        End Get
        Set(ByVal Value As Boolean)
            bolEnableKurtosis = Value
        End Set
    End Property

    Public Property EnableSkew() As Boolean
        Get
            Return bolEnableSkew
        End Get
        Set(ByVal Value As Boolean)
            bolEnableSkew = Value
        End Set
    End Property

    Public Property Max() As Single
        Get
            Return sngMax
        End Get
        Set(ByVal Value As Single)
            sngMax = Value
        End Set
    End Property

    Public Property Min() As Single
        Get
            Return sngMin
        End Get
        Set(ByVal Value As Single)
            sngMin = Value
        End Set
    End Property
    
    Public Property Mean() As Single
        Get
            Return sngMean
        End Get
        Set(ByVal Value As Single)
            sngMean = Value
        End Set
    End Property

    Public Property Range() As Single
        Get
            Return sngRange
        End Get
        Set(ByVal Value As Single)
            sngRange = Value
        End Set
    End Property

    Public Property StdDev() As Single
        Get
            Return sngStdDev
        End Get
        Set(ByVal Value As Single)
            sngStdDev = Value
        End Set
    End Property

    Public Property Variance() As Single
        Get
            Return sngVariance
        End Get
        Set(ByVal Value As Single)
            sngVariance = Value
        End Set
    End Property

    Public Property Sum() As Single
        Get
            Return sngSum
        End Get
        Set(ByVal Value As Single)
            sngSum = Value
        End Set
    End Property

    Public Property Kurtosis() As Single
        Get
            Return sngKurtosis
        End Get
        Set(ByVal Value As Single)
            sngKurtosis = Value
        End Set
    End Property

    Public Property Skew() As Single
        Get
            Return sngSkew
        End Get
        Set(ByVal Value As Single)
            sngSkew = Value
        End Set
    End Property

    Public Property UsableValueCount() As Long
        Get
            Return lngUsableValueCount
        End Get
        Set(ByVal Value As Long)
            lngUsableValueCount = Value
        End Set
    End Property

End Class
