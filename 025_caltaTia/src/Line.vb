''' <summary>
''' Describes how a data line is drawn: an integer color, an integer width, a dash pattern, a draw
''' style and an edge-extension flag. Only constructors with parameters are declared, so New Line()
''' does not compile. Each constructor sets the fields it receives, and the rest keep their declared
''' defaults: black, width 1, solid pattern and DrawLine.
''' </summary>
Public Class Line
#Region "Private Variables"
    Private elpLinePattern As LineStyle = LineStyle.DataGroupLineSolid
    ''' <summary>
    ''' VB's RGB packs red into the low byte, then green, with blue in the third byte and no alpha.
    ''' </summary>
    Private intColor As Integer = RGB(0, 0, 0)
    Private intWidth As Integer = 1
    Private elsDrawStyle As LineDrawStyle = LineDrawStyle.DrawLine
    Private bolDrawExtended As Boolean = False
#End Region

#Region "LinePattern Property"
    'Property Declarations
    Public Property LinePattern() As LineStyle
        Get
            LinePattern = elpLinePattern
        End Get
        Set(ByVal value As LineStyle)
            elpLinePattern = value
        End Set
    End Property
#End Region

#Region "Color Property"
    'Property Declarations
    Public Property Color() As Integer
        Get
            Color = intColor
        End Get
        Set(ByVal value As Integer)
            intColor = value
        End Set
    End Property
#End Region

#Region "width Property"
    'Property Declarations
    Public Property Width() As Integer
        Get
            Width = intWidth
        End Get
        Set(ByVal value As Integer)
            intWidth = value
        End Set
    End Property
#End Region

#Region "Drawstyle"
    ''' <summary>
    ''' Values 0 to 2 match HorizontalLines.LineDrawStyle. DrawPChartControl and DrawStairStepMid
    ''' exist only in this enum.
    ''' </summary>
    Public Enum LineDrawStyle
        DrawLine
        DrawPoint
        DrawStairStep
        DrawPChartControl
        DrawStairStepMid
    End Enum

    Public Property DrawStyle() As LineDrawStyle
        Get
            DrawStyle = elsDrawStyle
        End Get
        Set(ByVal value As LineDrawStyle)
            elsDrawStyle = value
        End Set
    End Property
#End Region

    Public Property DrawExtendedToEdge() As Boolean
        Get
            DrawExtendedToEdge = bolDrawExtended
        End Get
        Set(ByVal value As Boolean)
            bolDrawExtended = value
        End Set
    End Property

#Region "LineStyle"
    ''' <summary>
    ''' The aliases share numeric values, so Solid = DataGroupLineSolid is True, and ToString on
    ''' such a value may return either name. DataGroupLineDot has no alias.
    ''' </summary>
    Public Enum LineStyle
        DataGroupLineSolid
        DataGroupLineDash
        DataGroupLineDot
        ' Names 005 uses for the same styles.
        Solid = DataGroupLineSolid
        Dashed = DataGroupLineDash
    End Enum
#End Region

    Public Sub New(ByVal Color As Integer)
        intColor = Color
    End Sub

    ''' <summary>
    ''' For example, New Line(c, 2) gives color c and width 2, with a solid pattern and DrawLine
    ''' style.
    ''' </summary>
    Public Sub New(ByVal Color As Integer, ByVal Width As Integer)
        intColor = Color
        intWidth = Width
    End Sub

    Public Sub New(ByVal Color As Integer, ByVal DataGroupLineStyle As LineStyle)
        intColor = Color
        elpLinePattern = DataGroupLineStyle
    End Sub

    Public Sub New(ByVal DataGroupLineStyle As LineStyle, ByVal Width As Integer)
        elpLinePattern = DataGroupLineStyle
        intWidth = Width
    End Sub

    Public Sub New(ByVal Color As Integer, ByVal DataGroupLineStyle As LineStyle, ByVal Width As Integer)
        intColor = Color
        elpLinePattern = DataGroupLineStyle
        intWidth = Width
    End Sub
End Class
