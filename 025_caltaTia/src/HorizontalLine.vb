''' <summary>
''' Holds the data for one horizontal line: an integer X-axis value, a Single Y-axis value, a
''' visibility flag that starts True, and an index. Anyone can read the index, but only code in the
''' same assembly or a subclass can write it, through SetIndex. HorizontalLines uses SetIndex when
''' it adds or replaces a line.
''' </summary>
Public Class HorizontalLine
#Region "Private Variables"
    Private intIndex As Integer
    Private intXAxisValue As Integer
    Private sngYAxisValue As Single
    Private bolVisible As Boolean = True

#End Region

    Public Sub New()
    End Sub

#Region "Visible Property"
    'Property Declarations
    Public Property Visible() As Boolean
        Get
            Visible = bolVisible
        End Get
        Set(ByVal Value As Boolean)
            bolVisible = Value
        End Set
    End Property
#End Region

#Region "Index Property"
    'Property Declarations
    Public ReadOnly Property Index() As Integer
        Get
            Index = intIndex
        End Get
    End Property

    Protected Friend WriteOnly Property SetIndex() As Integer
        Set(ByVal Value As Integer)
            intIndex = Value
        End Set
    End Property
#End Region

#Region "XAxisValue Property"
    'Property Declarations
    Public Property XAxisValue() As Integer
        Get
            XAxisValue = intXAxisValue
        End Get
        Set(ByVal Value As Integer)
            intXAxisValue = Value
        End Set
    End Property
#End Region

#Region "YAxisValue Property"
    'Property Declarations
    Public Property YAxisValue() As Single
        Get
            YAxisValue = sngYAxisValue
        End Get
        Set(ByVal Value As Single)
            ' Formats the value as text with fifteen decimal places, then implicitly converts that
            ' string back to Single, so the stored value still has only Single precision.
            sngYAxisValue = Format(Value, "#.000000000000000")
        End Set
    End Property
#End Region
End Class
