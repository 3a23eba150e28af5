Imports Infragistics.Win
''' <summary>
''' One bar of the bar chart or histogram, written like Box with the members lorviDorControl uses.
''' Colors use the VB RGB layout, read with ColorTranslator.FromWin32.
''' SortValue starts at defInteger, so Add copies Value into it unless the caller set one.
''' </summary>
Public Class Bar

    ''' <summary>
    ''' Integer constant widened to -999D when it initialises decSortValue; as a marker it cannot
    ''' double as a real sort value of -999.
    ''' </summary>
    Public Const defInteger As Integer = -999

    ''' <summary>
    ''' RGB puts red in the low byte, so RGB(255, 0, 0) = 255 and RGB(255, 255, 255) = &amp;HFFFFFF
    ''' = 16777215 (white); FromWin32 reads that layout back.
    ''' </summary>
    Private intFillColor As Integer = RGB(255, 255, 255)
    Private intFillColor2 As Integer = RGB(255, 255, 255)
    ''' <summary>
    ''' Kept as an Integer although exposed as GradientStyle; the property converts both ways
    ''' implicitly, which compiles only with Option Strict off.
    ''' </summary>
    Private intBackGradientStyle As Integer
    Private intIndex As Integer = 0
    Private bolVisible As Boolean = True
    ''' <summary>
    ''' Every new bar starts named "Bar1" until the caller renames it, so names are not unique by
    ''' default.
    ''' </summary>
    Private strName As String = "Bar1"
    Private strText As String = ""
    Private strTextX As String = ""
    Private bolSelected As Boolean = False
    Private decValue As Decimal
    ''' <summary>
    ''' Kept apart from decValue so bars can be ordered by something other than the plotted amount.
    ''' </summary>
    Private decSortValue As Decimal = defInteger
    ''' <summary>
    ''' Height, Left and Top are plain stored numbers; nothing in this class recomputes them from
    ''' Value.
    ''' </summary>
    Private intHeight As Integer = 100
    Private intLeft As Integer = 0
    Private intTop As Integer = 0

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
    ''' The getter returns the stored Integer as the enum and the setter stores the enum's numeric
    ''' value, so any value round-trips unchanged.
    ''' </summary>
    Public Property GradientStyle() As GradientStyle
        Get
            Return intBackGradientStyle
        End Get
        Set(ByVal Value As GradientStyle)
            intBackGradientStyle = Value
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

    Public Property Text() As String
        Get
            Return strText
        End Get
        Set(ByVal Value As String)
            strText = Value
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

    Public Property Value() As Decimal
        Get
            Return decValue
        End Get
        Set(ByVal Value As Decimal)
            decValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds defInteger until set, so a reader must treat -999 as no sort value rather than a real
    ''' one.
    ''' </summary>
    Public Property SortValue() As Decimal
        Get
            Return decSortValue
        End Get
        Set(ByVal Value As Decimal)
            decSortValue = Value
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

End Class
