''' <summary>
''' Capability indices that DataGroup.CalculateCapability fills in (the holder DataGroup names).
''' The two switches start off, like DataStatistic's.
''' </summary>
Public Class DataCapability
    ''' <summary>
    ''' The class never reads either switch; they only record which index families the filler
    ''' computed or the caller wants.
    ''' </summary>
    Private bolEnablePpPpk As Boolean = False
    Private bolEnableCpCpk As Boolean = False
    ''' <summary>
    ''' Single fields start at 0, so an index never computed reads as 0 and cannot be told apart
    ''' from a computed zero.
    ''' </summary>
    Private sngCp As Single
    ''' <summary>
    ''' Cpk, CpkUpper and CpkLower are stored independently; setting one does not update the others,
    ''' so the filler must keep them consistent.
    ''' </summary>
    Private sngCpk As Single
    Private sngCpkUpper As Single
    Private sngCpkLower As Single
    Private sngCa As Single
    Private sngCr As Single
    ''' <summary>
    ''' The Pp fields mirror the Cp group field for field, with no link between the two groups.
    ''' </summary>
    Private sngPp As Single
    Private sngPpk As Single
    Private sngPpkUpper As Single
    Private sngPpkLower As Single
    ''' <summary>
    ''' One Sigma is shared by both groups; nothing here ties it to Cp or Pp.
    ''' </summary>
    Private sngSigma As Single
    ''' <summary>
    ''' Setters take any value, including negatives and NaN, with no range check.
    ''' </summary>
    Public Property EnablePpPpk() As Boolean
        Get
            Return bolEnablePpPpk
        End Get
        Set(ByVal Value As Boolean)
            bolEnablePpPpk = Value
        End Set
    End Property
    Public Property EnableCpCpk() As Boolean
        Get
            Return bolEnableCpCpk
        End Get
        Set(ByVal Value As Boolean)
            bolEnableCpCpk = Value
        End Set
    End Property
    Public Property Cp() As Single
        Get
            Return sngCp
        End Get
        Set(ByVal Value As Single)
            sngCp = Value
        End Set
    End Property
    Public Property Cpk() As Single
        Get
            Return sngCpk
        End Get
        Set(ByVal Value As Single)
            sngCpk = Value
        End Set
    End Property
    Public Property CpkUpper() As Single
        Get
            Return sngCpkUpper
        End Get
        Set(ByVal Value As Single)
            sngCpkUpper = Value
        End Set
    End Property
    Public Property CpkLower() As Single
        Get
            Return sngCpkLower
        End Get
        Set(ByVal Value As Single)
            sngCpkLower = Value
        End Set
    End Property
    Public Property Ca() As Single
        Get
            Return sngCa
        End Get
        Set(ByVal Value As Single)
            sngCa = Value
        End Set
    End Property
    Public Property Cr() As Single
        Get
            Return sngCr
        End Get
        Set(ByVal Value As Single)
            sngCr = Value
        End Set
    End Property
    Public Property Pp() As Single
        Get
            Return sngPp
        End Get
        Set(ByVal Value As Single)
            sngPp = Value
        End Set
    End Property
    Public Property Ppk() As Single
        Get
            Return sngPpk
        End Get
        Set(ByVal Value As Single)
            sngPpk = Value
        End Set
    End Property
    Public Property PpkUpper() As Single
        Get
            Return sngPpkUpper
        End Get
        Set(ByVal Value As Single)
            sngPpkUpper = Value
        End Set
    End Property
    Public Property PpkLower() As Single
        Get
            Return sngPpkLower
        End Get
        Set(ByVal Value As Single)
            sngPpkLower = Value
        End Set
    End Property
    Public Property Sigma() As Single
        Get
            Return sngSigma
        End Get
        Set(ByVal Value As Single)
            sngSigma = Value
        End Set
    End Property
End Class
