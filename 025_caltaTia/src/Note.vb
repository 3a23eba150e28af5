''' <summary>
''' Holds one note as a plain data record: an integer index plus name, description and tag strings.
''' Each property reads or writes its own private field with no checks, so the strings start as
''' Nothing and the index as 0 until they are set.
''' </summary>
Public Class Note
    Private intIndex As Integer
    Private strDesc As String
    Private strName As String
    Private strTag As String

    Public Property Index() As Integer
        Get
            Return intIndex
        End Get
        Set(ByVal Value As Integer)
            intIndex = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return strDesc
        End Get
        Set(ByVal Value As String)
            strDesc = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return strName
        End Get
        Set(ByVal Value As String)
            strName = Value
        End Set
    End Property

    Public Property Tag() As String
        Get
            Return strTag
        End Get
        Set(ByVal Value As String)
            strTag = Value
        End Set
    End Property
End Class
