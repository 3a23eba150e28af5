''' <summary>
''' Keeps an ordered list of HorizontalLine objects plus the drawing settings shared by the whole
''' group: color, width, line and draw style, title and legend flags. Each added line gets an index
''' that is at least the list size and higher than every index already present. Lookup, replacement
''' and removal all find a line by that index, not by its list position, so positions and indices
''' can drift apart once lines are removed.
''' </summary>
Public Class HorizontalLines

#Region "Private Variables"
    ''' <summary>
    ''' Items are stored as Object, so the .index reads in the loops below are resolved late bound
    ''' at run time.
    ''' </summary>
    Private colHorizontalLine As New ArrayList
    ''' <summary>
    ''' Defaults to lime green, packed by Color.ToArgb with alpha in the high byte, then red, green
    ''' and blue.
    ''' </summary>
    Private intBorderColor As Integer = System.Drawing.Color.LimeGreen.ToArgb
    Private elsDrawStyle As LineDrawStyle = LineDrawStyle.DrawLine
    Private intIndex As Integer
    Private elpLineStyle As Line.LineStyle = Line.LineStyle.DataGroupLineSolid
    Private strName As String
    Private bolVisible As Boolean = True
    Private bolDrawExtended As Boolean = False
    Private strTitle As String
    Private bolTitleVisible As Boolean = False
    Private bolTitleShift As Boolean = False
    ''' <summary>
    ''' A Single here, while Line.Width is an Integer. It starts at 1.0.
    ''' </summary>
    Private sngWidth As Single = 1.0
    Private bolLegendShow As Boolean = True
#End Region

    Public Sub New()
    End Sub

#Region "Index Property"
    Public Property Index() As Integer
        Get
            Index = intIndex
        End Get
        Set(ByVal Value As Integer)
            intIndex = Value
        End Set
    End Property
#End Region

#Region "Legend Show"
    Public Property LegendShow() As Boolean
        Get
            LegendShow = bolLegendShow
        End Get
        Set(ByVal Value As Boolean)
            bolLegendShow = Value
        End Set
    End Property
#End Region

#Region "Add HorizontalLine"
    Public Sub AddHorizontalLine(ByVal Value As HorizontalLine)

        ' The new index is at least the count before adding, so the first line gets 0. Removals do
        ' not renumber, so the new index is also kept above every index still in use.
        Dim i As Integer
        Dim intNext As Integer = colHorizontalLine.Count
        ' Example: indices 0, 1 and 2 with 1 removed leave 0 and 2, with a count of 2. intNext
        ' starts at 2, the line holding 2 raises it to 3, and the new line gets 3.
        For i = 0 To colHorizontalLine.Count - 1
            If colHorizontalLine(i).index >= intNext Then intNext = colHorizontalLine(i).index + 1
        Next i
        ' Overwrites any index the caller set, so the caller's object carries the assigned index
        ' after the call.
        Value.SetIndex = intNext
        colHorizontalLine.Add(Value)
    End Sub
#End Region

#Region "Get All HorizontalLine"
    Public Function GetAllHorzontalLine() As ArrayList
        ' Returns the live list, not a copy, so adding through it skips the numbering done in
        ' AddHorizontalLine.
        GetAllHorzontalLine = colHorizontalLine
    End Function
#End Region

#Region "Get HorizontalLine, Not Index Relate"
    ''' <summary>
    ''' Matches on each line's Index, not its position, and stops at the first match. It returns
    ''' Nothing when no line has that index.
    ''' </summary>
    Public Function GetHorizontalLine(ByVal Index As Integer) As HorizontalLine
        Dim i As Integer

        For i = 0 To colHorizontalLine.Count - 1
            If colHorizontalLine(i).index = Index Then
                GetHorizontalLine = colHorizontalLine(i)
                Exit For
            End If
        Next i
    End Function
#End Region

#Region "remove HorizontalLine"
    Public Sub RemoveHorizontalLine(ByVal Index As Integer)
        Dim i As Integer

        For i = 0 To colHorizontalLine.Count - 1
            If colHorizontalLine(i).index = Index Then
                colHorizontalLine.RemoveAt(i)
                ' Leaving here right after RemoveAt is required. The loop bound was fixed before
                ' the removal, so continuing could read past the end of the shortened list. If no
                ' index matches, the list is left unchanged.
                Exit For
            End If
        Next i
    End Sub
#End Region

#Region "remove all HorizontalLine"
    Public Sub RemoveAllHorizontalLine()
        colHorizontalLine.Clear()
    End Sub
#End Region

#Region "Set Horizontal Line"
    ''' <summary>
    ''' Replaces the matching line at the same list position. When no line has the index,
    ''' InputHorizontalLine is not added and the list stays as it was.
    ''' </summary>
    Public Sub SetHorizontalLine(ByVal index As Integer, ByVal InputHorizontalLine As HorizontalLine)
        Dim i As Integer

        For i = 0 To colHorizontalLine.Count - 1
            If colHorizontalLine(i).index = index Then
                ' The incoming line takes over index, so it is found where the old line was.
                InputHorizontalLine.SetIndex = index
                colHorizontalLine(i) = InputHorizontalLine
                Exit For
            End If
        Next i
    End Sub
#End Region

#Region "number of Horizontal Lines"
    ''' <summary>
    ''' Counts every stored line, visible or not. After removals, this count is not the next index
    ''' AddHorizontalLine will assign.
    ''' </summary>
    Public Function NumberOfHorizontalLine() As Integer
        NumberOfHorizontalLine = colHorizontalLine.Count
    End Function
#End Region

#Region "Width"
    'Property Declarations
    Public Property Width() As Single
        Get
            Width = sngWidth
        End Get
        Set(ByVal Value As Single)
            sngWidth = Value
        End Set
    End Property
#End Region

#Region "BorderColor"
    'Property Declarations
    Public Property BorderColor() As Integer
        Get
            BorderColor = intBorderColor
        End Get
        Set(ByVal Value As Integer)
            intBorderColor = Value
        End Set
    End Property
#End Region

#Region "LineStyle"
    'Property Declarations
    Public Property LineStyle() As Line.LineStyle
        Get
            LineStyle = elpLineStyle
        End Get
        Set(ByVal Value As Line.LineStyle)
            elpLineStyle = Value
        End Set
    End Property
#End Region

#Region "Name"
    'Property Declarations
    Public Property Name() As String
        Get
            Name = strName
        End Get
        Set(ByVal Value As String)
            strName = Value
        End Set
    End Property
#End Region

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

#Region "Title"
    Public Property Title() As String
        Get
            Title = strTitle
        End Get
        Set(ByVal Value As String)
            strTitle = Value
        End Set
    End Property
#End Region

#Region "TitleVisible"
    Public Property TitleVisible() As Boolean
        Get
            TitleVisible = bolTitleVisible
        End Get
        Set(ByVal Value As Boolean)
            bolTitleVisible = Value
        End Set
    End Property
#End Region

#Region "TitleShift"
    Public Property TitleShift() As Boolean
        Get
            TitleShift = bolTitleShift
        End Get
        Set(ByVal Value As Boolean)
            bolTitleShift = Value
        End Set
    End Property
#End Region

#Region "drawstyle"
    ''' <summary>
    ''' Separate from Line.LineDrawStyle, but its first three members have the same numbers, 0 to 2.
    ''' HorizontalLine equals 2, so it compares equal to DrawStairStep.
    ''' </summary>
    Public Enum LineDrawStyle
        DrawLine
        DrawPoint
        DrawStairStep
        ' 005's name: flat limit levels per period, no vertical joins.
        HorizontalLine = DrawStairStep
    End Enum

    Public Property DrawStyle() As LineDrawStyle
        Get
            DrawStyle = elsDrawStyle
        End Get
        Set(ByVal Value As LineDrawStyle)
            elsDrawStyle = Value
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
End Class
