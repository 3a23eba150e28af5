' Holds the drawing state of one box in a box plot: border and two fill colours, a gradient style,
' visibility, selection, five summary values (minimum, first quartile, median, third quartile,
' maximum) and a position and size. Every property reads and writes its backing field directly.
' There is no other behaviour, shared state or required call order, so callers can set properties
' in any sequence and read them back unchanged, apart from the type conversions noted below.
Imports Infragistics.Win
Public Class Box

    Public Const defInteger As Integer = -999

    ''' <summary>
    ''' Colours are Integers packed by RGB with red in the low byte: black gives 0, and each white
    ''' default below gives 255 + 255*256 + 255*65536 = 16777215.
    ''' </summary>
    Private lngBorderColor As Integer = RGB(0, 0, 0)
    Private intFillColor As Integer = RGB(255, 255, 255)
    Private intFillColor2 As Integer = RGB(255, 255, 255)
    Private strBackGradientStyle As Integer
    Private intIndex As Integer = 0
    Private bolVisible As Boolean = True
    ''' <summary>
    ''' Name and Tag both start as "Bar1" but are separate fields, so changing one leaves the other
    ''' as it was.
    ''' </summary>
    Private strName As String = "Bar1"
    Private strTextX As String = ""
    Private bolSelected As Boolean = False
    ''' <summary>
    ''' The five summary values are stored as Decimal while their properties use Double, so every
    ''' get and set converts between the two types.
    ''' </summary>
    Private dblMinValue As Decimal
    Private dblQ1Value As Decimal
    Private dblMedValue As Decimal
    Private dblQ3Value As Decimal
    Private dblMaxValue As Decimal
    ''' <summary>
    ''' The default rectangle is 50 wide by 100 high with its top-left corner at 0,0.
    ''' </summary>
    Private intHeight As Integer = 100
    Private intWidth As Integer = 50
    Private intLeft As Integer = 0
    Private intTop As Integer = 0
    Private strTag As String = "Bar1"

    Public Property FillColor() As Integer
        Get
            Return intFillColor
        End Get
        Set(ByVal Value As Integer)
            intFillColor = Value
        End Set
    End Property

    Public Property FillColor2() As Integer
        Get
            Return intFillColor2
        End Get
        Set(ByVal Value As Integer)
            intFillColor2 = Value
        End Set
    End Property


    ''' <summary>
    ''' The backing field is an Integer, so the get and set convert through the enum's underlying
    ''' value, and an unset style reads back as the member whose value is 0.
    ''' </summary>
    Public Property GradientStyle() As GradientStyle
        Get
            Return strBackGradientStyle
        End Get
        Set(ByVal Value As GradientStyle)
            strBackGradientStyle = Value
        End Set
    End Property

    Public Property Index() As Integer
        Get
            Return intIndex
        End Get
        Set(ByVal Value As Integer)
            intIndex = Value
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return bolVisible
        End Get
        Set(ByVal Value As Boolean)
            bolVisible = Value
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

    Public Property TextX() As String
        Get
            Return strTextX
        End Get
        Set(ByVal Value As String)
            strTextX = Value
        End Set
    End Property

    Public Property Selected() As Boolean
        Get
            Return bolSelected
        End Get
        Set(ByVal Value As Boolean)
            bolSelected = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigning a Double outside the Decimal range, or NaN or infinity, makes the conversion throw
    ''' OverflowException, and the same holds for Q1Value, MedValue, Q3Value and MaxValue. None of
    ''' these setters checks that minimum, Q1, median, Q3 and maximum stay in ascending order.
    ''' </summary>
    Public Property MinValue() As Double
        Get
            Return dblMinValue
        End Get
        Set(ByVal Value As Double)
            dblMinValue = Value
        End Set
    End Property

    Public Property Q1Value() As Double
        Get
            Return dblQ1Value
        End Get
        Set(ByVal Value As Double)
            dblQ1Value = Value
        End Set
    End Property

    Public Property MedValue() As Double
        Get
            Return dblMedValue
        End Get
        Set(ByVal Value As Double)
            dblMedValue = Value
        End Set
    End Property

    Public Property Q3Value() As Double
        Get
            Return dblQ3Value
        End Get
        Set(ByVal Value As Double)
            dblQ3Value = Value
        End Set
    End Property

    Public Property MaxValue() As Double
        Get
            Return dblMaxValue
        End Get
        Set(ByVal Value As Double)
            dblMaxValue = Value
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return intHeight
        End Get
        Set(ByVal Value As Integer)
            intHeight = Value
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return intWidth
        End Get
        Set(ByVal Value As Integer)
            intWidth = Value
        End Set
    End Property

    Public Property Left() As Integer
        Get
            Return intLeft
        End Get
        Set(ByVal Value As Integer)
            intLeft = Value
        End Set
    End Property

    Public Property Top() As Integer
        Get
            Return intTop
        End Get
        Set(ByVal Value As Integer)
            intTop = Value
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
