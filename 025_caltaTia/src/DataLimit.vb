''' <summary>
''' Stores the values that DataGroup.CalculateLimit writes: a centre line, upper and lower control
''' limits, and six lines above and six below the centre at whole multiples of the spread. It also
''' holds the mode flag that method reads first. All the values are Single, so Decimal results are
''' rounded to about seven significant digits when stored.
''' </summary>
Public Class DataLimit
    ''' <summary>
    ''' In both modes, UCL and LCL are CL plus and minus three spreads.
    ''' </summary>
    Private sngUCL As Single
    Private sngCL As Single
    Private sngLCL As Single
    Private sngUCL1 As Single
    Private sngUCL2 As Single
    Private sngUCL3 As Single
    Private sngUCL4 As Single
    Private sngUCL5 As Single
    Private sngUCL6 As Single
    Private sngLCL1 As Single
    Private sngLCL2 As Single
    Private sngLCL3 As Single
    Private sngLCL4 As Single
    Private sngLCL5 As Single
    Private sngLCL6 As Single
    ''' <summary>
    ''' 0 makes CalculateLimit use the supplied standard deviation as the spread. Any other value
    ''' makes it derive the spread from a mean and Parent.Parameter entries.
    ''' </summary>
    Private intCalMode As Integer = 0
    Property UCL() As Single
        Get
            Return (sngUCL)
        End Get
        Set(ByVal Value As Single)
            sngUCL = Value
        End Set
    End Property
    Property CalMode() As Integer
        Get
            Return (intCalMode)
        End Get
        Set(ByVal Value As Integer)
            intCalMode = Value
        End Set
    End Property

    Property CL() As Single
        Get
            Return (sngCL)
        End Get
        Set(ByVal Value As Single)
            sngCL = Value
        End Set
    End Property

    Property LCL() As Single
        Get
            Return (sngLCL)
        End Get
        Set(ByVal Value As Single)
            sngLCL = Value
        End Set
    End Property
    ''' <summary>
    ''' UCL1 to UCL6 hold CL plus 1 to 6 spreads, so UCL3 equals UCL after CalculateLimit.
    ''' </summary>
    Property UCL1() As Single
        Get
            Return (sngUCL1)
        End Get
        Set(ByVal Value As Single)
            sngUCL1 = Value
        End Set
    End Property
    Property UCL2() As Single
        Get
            Return (sngUCL2)
        End Get
        Set(ByVal Value As Single)
            sngUCL2 = Value
        End Set
    End Property
    Property UCL3() As Single
        Get
            Return (sngUCL3)
        End Get
        Set(ByVal Value As Single)
            sngUCL3 = Value
        End Set
    End Property
    Property UCL4() As Single
        Get
            Return (sngUCL4)
        End Get
        Set(ByVal Value As Single)
            sngUCL4 = Value
        End Set
    End Property
    Property UCL5() As Single
        Get
            Return (sngUCL5)
        End Get
        Set(ByVal Value As Single)
            sngUCL5 = Value
        End Set
    End Property
    Property UCL6() As Single
        Get
            Return (sngUCL6)
        End Get
        Set(ByVal Value As Single)
            sngUCL6 = Value
        End Set
    End Property
    ''' <summary>
    ''' LCL1 to LCL6 mirror the upper lines below CL. For example, CL 10 and spread 2 give LCL1 8
    ''' and LCL6 -2.
    ''' </summary>
    Property LCL1() As Single
        Get
            Return (sngLCL1)
        End Get
        Set(ByVal Value As Single)
            sngLCL1 = Value
        End Set
    End Property
    Property LCL2() As Single
        Get
            Return (sngLCL2)
        End Get
        Set(ByVal Value As Single)
            sngLCL2 = Value
        End Set
    End Property
    Property LCL3() As Single
        Get
            Return (sngLCL3)
        End Get
        Set(ByVal Value As Single)
            sngLCL3 = Value
        End Set
    End Property
    Property LCL4() As Single
        Get
            Return (sngLCL4)
        End Get
        Set(ByVal Value As Single)
            sngLCL4 = Value
        End Set
    End Property
    Property LCL5() As Single
        Get
            Return (sngLCL5)
        End Get
        Set(ByVal Value As Single)
            sngLCL5 = Value
        End Set
    End Property
    Property LCL6() As Single
        Get
            Return (sngLCL6)
        End Get
        Set(ByVal Value As Single)
            sngLCL6 = Value
        End Set
    End Property
End Class
