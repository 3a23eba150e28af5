''' <summary>
''' Holds the settings of one line tied to a position on the X axis (a Long) and how it is drawn: an
''' integer border color, a width, a Line.LineStyle value and visibility, plus an index and a name.
''' Each property stores or returns one private field with no validation. New instances start
''' visible, with width 1 and Line.LineStyle.DataGroupLineSolid. The position, color and index start
''' at 0 and the name at Nothing. Some getters assign to the property name instead of using Return,
''' which has the same effect.
''' </summary>
Public Class SeparateLines
    Private intBorderColor As Integer
    Private lngXValue As Long
    Private intIndex As Integer
    Private elpLineStyle As Line.LineStyle = caltaTia.Line.LineStyle.DataGroupLineSolid
    Private strName As String
    Private bolVisible As Boolean = True
    Private sngWidth As Single = 1

    Public Property Width() As Single
        Get
            Return sngWidth
        End Get
        Set(ByVal Value As Single)
            sngWidth = Value
        End Set
    End Property

    Public Property BorderColor() As Integer
        Get
            BorderColor = intBorderColor
        End Get
        Set(ByVal Value As Integer)
            intBorderColor = Value
        End Set
    End Property

    Public Property XAxisValue() As Long
        Get
            XAxisValue = lngXValue
        End Get
        Set(ByVal Value As Long)
            lngXValue = Value
        End Set
    End Property

    Public Property Index() As Integer
        Get
            Index = intIndex
        End Get
        Set(ByVal Value As Integer)
            intIndex = Value
        End Set
    End Property

    Public Property LineStyle() As Line.LineStyle
        Get
            LineStyle = elpLineStyle
        End Get
        Set(ByVal Value As Line.LineStyle)
            elpLineStyle = Value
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

    Public Property Visible() As Boolean
        Get
            Return bolVisible
        End Get
        Set(ByVal Value As Boolean)
            bolVisible = Value
        End Set
    End Property
End Class
