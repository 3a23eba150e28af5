' Renders a line chart in a Windows Forms user control by painting axes, grid, titles, reference
' lines, data series, point markers and an optional legend onto an off-screen Bitmap, then showing
' it as JPEG in picLineChart's background. Callers fill the data group, figure, separate-line and
' horizontal-line lists, set both display ranges and call DrawChart, which lays out the plot and
' stores each drawn point's top-left pixel Location back in its group. RefreshChart, DrawPoint,
' ChangeDataPointFigure, UnSelectAll and click handling reuse the bitmap DrawChart built and those
' Locations, so DrawChart must run first. A click goes through MouseDown, then the Click hit test,
' then DataPointClicked or ChartClicked.
#Region " Imports "

Imports System.Drawing
Imports System.IO
Imports System.Drawing.Imaging
Imports system.Drawing.Graphics
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

#End Region

''' <summary>
''' Keeps all chart state in fields shared by the drawing methods; the collections persist between
''' draws, so anything added stays until it is removed or Clear is called.
''' </summary>
Public Class caltaTiaControl

#Region " Events Declarations "
    'Declare the Delegate
    Public Event DataPointClicked(ByVal sender As Object, ByVal e As EventArgs, ByVal ClickedDataPoints As ArrayList)
    ''' <summary>
    ''' Raised by a click in any mode other than NoneMode when no stored point Location lies under
    ''' the mouse-down position.
    ''' </summary>
    Public Event ChartClicked(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Raised after the display-range dialog closes and DrawChart has redrawn, passing the axis
    ''' range fields as they stand at that moment.
    ''' </summary>
    Public Event FinishAxisSetting(ByVal sender As Object, ByVal e As EventArgs, ByVal dreXAxis As DisplayRange, ByVal dreYAxis As DisplayRange)
    ''' <summary>
    ''' Raised from picLineChart's LocationChanged handler on every move of the picture box,
    ''' including moves made through ChartLocation, with the new top-left coordinates.
    ''' </summary>
    Public Event ChartScroll(ByVal sender As Object, ByVal e As EventArgs, ByVal LocationX As Integer, ByVal LocationY As Integer)
#End Region

#Region " Declaration and Types "
    ''' <summary>
    ''' Controls click handling: NoneMode makes the click handler return at once, SingleSelectMode
    ''' clears earlier selections through UnSelectAll before each hit test, and MultiSelectMode
    ''' keeps adding hits to the clicked list. The click code compares only against
    ''' SingleSelectMode, so any alias with the same value behaves identically.
    ''' </summary>
    Public Enum SelectedModeOptionType As Integer
        NoneMode = 0
        SingleSelectMode = 1
        MultiSelectMode = 2
        ' Names 005 uses: both select one point at a time.
        [Single] = SingleSelectMode
        Line = SingleSelectMode
    End Enum

    ''' <summary>
    ''' Chooses how DrawChart lays out X labels when XAxisValueSetting is True: ShowMark centres
    ''' horizontal text under each grid line, ShowMarkVerticle draws each label rotated on its own
    ''' Graphics. With XAxisValueSetting False the mark type only changes the text alignment of the
    ''' first and last labels.
    ''' </summary>
    Public Enum XAxisMarkTypeDataType As Integer
        ShowMark = 1
        ShowMarkVerticle = 2
        ' 005's name for horizontal labels.
        [String] = ShowMark
    End Enum

    ''' <summary>
    ''' Chart canvas created anew by each DrawChart and sized to the chart plus any legend;
    ''' RefreshChart, the point-redraw methods and the click handler draw straight into it and
    ''' re-encode it, so it must already exist when they run.
    ''' </summary>
    Dim objBitmap As Bitmap
    ''' <summary>
    ''' Drawing surface bound to objBitmap, replaced together with it in DrawChart, and the Graphics
    ''' that all later partial redraws paint on.
    ''' </summary>
    Dim objGraphics As Graphics
    ''' <summary>
    ''' Public field behind the SelectionMode property; either can change the mode, and it starts at
    ''' NoneMode, so clicks are ignored by default.
    ''' </summary>
    Public intSelectionMode As SelectedModeOptionType = SelectedModeOptionType.NoneMode
    Private estXAxisMarkType As XAxisMarkTypeDataType = XAxisMarkTypeDataType.ShowMark
    ''' <summary>
    ''' Status marker painted over a point whose Selected flag is set; before each use its
    ''' FigureSize is overwritten with the size of that point's own figure, so this shared object
    ''' ends up sized like the last point drawn. Its name lets FixedFigureLegend add it to the
    ''' legend.
    ''' </summary>
    Public SelectedFigure As Figure = New Figure("Selected", Color.YellowGreen.ToArgb, Color.Teal.ToArgb, 1, Figure.FigureShape.ShapeSquare)
    Public AnnotatedFigure As Figure = New Figure("Annotated", Color.Green.ToArgb, Color.Black.ToArgb, 1, Figure.FigureShape.ShapeSquare)
    ''' <summary>
    ''' Overlay for Excluded points; like the other status figures it is resized per point and can
    ''' join arlFigures through FixedFigureLegend under its name.
    ''' </summary>
    Public ExcludedFigure As Figure = New Figure("Excluded", Color.Transparent.ToArgb, Color.Blue.ToArgb, 1, Figure.FigureShape.ShapeSquare)
    Public IsolatedFigure As Figure = New Figure("Isolated", Color.Transparent.ToArgb, Color.Red.ToArgb, 1, Figure.FigureShape.ShapeSquare)
    ''' <summary>
    ''' Overlay for Flagged points, the one built-in status figure created with the circle shape.
    ''' </summary>
    Public FlaggedFigure As Figure = New Figure("Flagged", Color.Yellow.ToArgb, Color.Teal.ToArgb, 1, Figure.FigureShape.ShapeCircle)
    Public NotWorkingFigure As Figure = New Figure("NotWorking", Color.Transparent.ToArgb, Color.Magenta.ToArgb, 1, Figure.FigureShape.ShapeSquare)
    ''' <summary>
    ''' Pen settings for the vertical line drawn through the full plot height at each placed point
    ''' whose DataBoundary flag is set; funGetPen maps its dotted style to a dash-dot-dot pattern.
    ''' </summary>
    Public DataBoundaryLine As Line = New Line(Color.Blue.ToArgb, Line.LineStyle.DataGroupLineDot, 1)
    Public Parameter As Parameter = New Parameter
#End Region

#Region " Local Variable "
    ''' <summary>
    ''' Data groups in insertion order, which is also drawing order, so later groups paint over
    ''' earlier ones. Each group's Index comes from the list count when it was added and is not
    ''' renumbered on removal; GetDataGroup(Integer) searches by that Index, while DrawPoint and
    ''' ChangeDataPointFigure index this list by position.
    ''' </summary>
    Private arlDataGroup As ArrayList = New ArrayList
    ''' <summary>
    ''' Bitmap width in pixels; zero or less makes DrawChart take the control width minus 10 and
    ''' store it here, so the derived width sticks for later draws until the property is reset.
    ''' </summary>
    Private intChartWidth As Integer
    ''' <summary>
    ''' Bitmap height, defaulted like the width from the control height minus 10.
    ''' </summary>
    Private intChartHeight As Integer
    Private strXAxisTitle As String
    Private strYAxisTitle As String
    Private strTitle As String
    ''' <summary>
    ''' Left margin for Y labels; the plot's left edge sits 5 pixels to the right of it, and the Y
    ''' title occupies a 20-pixel strip at the start of this margin.
    ''' </summary>
    Private intYLabelWidth As Integer = 30
    ''' <summary>
    ''' Height taken from the bottom of the bitmap for X labels when the plot height is computed.
    ''' </summary>
    Private intXLabelHeight As Integer = 5
    ''' <summary>
    ''' Extra height reserved below the plot for rotated X labels; DrawChart and RefreshChart
    ''' subtract it from the plot height, SetPointLocation does not, and rotated labels start this
    ''' many pixels plus 16 below the axis.
    ''' </summary>
    Private intXVerticleLabelHeight As Integer = 0
    ''' <summary>
    ''' Right margin kept free for horizontal-line titles; it is subtracted from the plot width and
    ''' is the width of each title box.
    ''' </summary>
    Private intLimitLabelWidth As Integer = 70
    ''' <summary>
    ''' Together with bolShowYAxisValue, True labels every Y grid line; False with bolShowYAxisValue
    ''' True labels only the bottom and top lines.
    ''' </summary>
    Private bolYAxisValue As Boolean = False
    ''' <summary>
    ''' False suppresses every Y label above the bottom one; the DisplayFrom label at the bottom is
    ''' drawn either way.
    ''' </summary>
    Private bolShowYAxisValue As Boolean = True
    ''' <summary>
    ''' True labels every X grid line, from the range's mark list when it has one or with numbers;
    ''' False labels only the first and last grid lines.
    ''' </summary>
    Private bolXAxisValue As Boolean = False
    Private intBackColor As Integer = RGB(255, 255, 255)
    ''' <summary>
    ''' Grid colour kept in the Win32 layout produced by RGB, which is why drawing converts it with
    ''' ColorTranslator.FromWin32 rather than Color.FromArgb.
    ''' </summary>
    Private intGridColor As Integer = RGB(235, 235, 235)
    ''' <summary>
    ''' X range mapped onto the plot width; every X pixel calculation divides by DisplayTo minus
    ''' DisplayFrom, so it has to be set before DrawChart.
    ''' </summary>
    Private dreXAxis As DisplayRange
    Private dreYAxis As DisplayRange
    ''' <summary>
    ''' Number of Y grid bands; the value step and the pixel step per band are the Y range and the
    ''' plot height divided by it.
    ''' </summary>
    Private intNoOfIntervalInYAxis As Integer = 10
    ''' <summary>
    ''' Number of X grid columns. DrawChart overwrites it with the X range width rounded to an
    ''' integer, or 1 for an empty range, so a value set by the caller only reaches RefreshChart if
    ''' no DrawChart runs in between.
    ''' </summary>
    Private intNoOfIntervalInXAxis As Integer = 10
    ''' <summary>
    ''' Named marker figures that points and groups refer to by name; DrawChart may append the
    ''' built-in status figures here for the legend, and they then stay in the list across draws.
    ''' </summary>
    Private arlFigures As ArrayList = New ArrayList
    ''' <summary>
    ''' Vertical separator lines, sorted in place by X value before each draw; their Index is
    ''' 1-based, taken from the count at insertion, and stays with the object after sorting.
    ''' </summary>
    Private arlSeparateLines As ArrayList = New ArrayList
    ''' <summary>
    ''' Horizontal reference line sets, drawn and listed in the legend in insertion order; like
    ''' separators they get a 1-based Index at insertion.
    ''' </summary>
    Private arlHorizontalLines As ArrayList = New ArrayList
    ''' <summary>
    ''' Extra pixels right of the plot area that grid lines, the border, extended series and
    ''' extended horizontal lines still cover; the plot's data width shrinks by the same amount.
    ''' </summary>
    Private intRightSpace As Integer
    Private intClickedChartIdx As Integer
    ''' <summary>
    ''' When False, DrawChart disposes POPMenu on every call before drawing.
    ''' </summary>
    Private bolShowMenu As Boolean = False
    ''' <summary>
    ''' Mouse position captured on MouseDown; the Click handler runs after it and hit-tests against
    ''' this stored position rather than reading the cursor again.
    ''' </summary>
    Private intMousePosX As Integer
    Private intMousePosY As Integer
    ''' <summary>
    ''' Size of the figure handled last by DrawChart, RefreshChart or SetPointLocation. RefreshChart
    ''' adds half of it to stored top-left Locations to find line endpoints, so those endpoints are
    ''' exact centres only when a group's figures share the size of the last one used.
    ''' </summary>
    Private intFigureWidth As Integer = 6
    Private intFigureHeight As Integer = 6
    ''' <summary>
    ''' Points hit by clicks since the last UnSelectAll; the same list object is handed out in
    ''' DataPointClicked, and UnSelectAll is what empties it.
    ''' </summary>
    Private arlClickedDataPoints As ArrayList = New ArrayList
    Private arlPictureBox As ArrayList = New ArrayList
    Private fontFamilyT As New System.Drawing.FontFamily("Arial")
    ''' <summary>
    ''' Fonts are created in pixel units so their Height values feed the layout directly; the title
    ''' font's height sets the title band.
    ''' </summary>
    Private fontTitle As New System.Drawing.Font(fontFamilyT, 12, FontStyle.Bold, GraphicsUnit.Pixel)
    Private fontFamilyL As New System.Drawing.FontFamily("Verdana")
    ''' <summary>
    ''' Legend text font; its height is the minimum legend row height, and column widths are
    ''' measured with it.
    ''' </summary>
    Private fontLegend As New System.Drawing.Font(fontFamilyL, 10, FontStyle.Regular, GraphicsUnit.Pixel)
    Private fontXTitleF As New System.Drawing.FontFamily("Verdana")
    Private fontXTitle As New System.Drawing.Font(fontXTitleF, 12, FontStyle.Bold, GraphicsUnit.Pixel)
    Private fontXLabelF As New System.Drawing.FontFamily("Arial")
    Private fontXLabel As New System.Drawing.Font(fontXLabelF, 10, FontStyle.Regular, GraphicsUnit.Pixel)
    Private fontYTitleF As New System.Drawing.FontFamily("Verdana")
    Private fontYTitle As New System.Drawing.Font(fontYTitleF, 12, FontStyle.Bold, GraphicsUnit.Pixel)
    Private fontYLabelF As New System.Drawing.FontFamily("Arial")
    ''' <summary>
    ''' Smaller font used for Y labels and horizontal-line titles.
    ''' </summary>
    Private fontYLabel As New System.Drawing.Font(fontYLabelF, 9, FontStyle.Regular, GraphicsUnit.Pixel)
    ''' <summary>
    ''' Total legend width, computed by DrawChart from the column width and the number of legend
    ''' columns.
    ''' </summary>
    Private intLegendWidth As Integer = 0
    ''' <summary>
    ''' Count of legend entries with LegendShow set, recounted by funGetMaxLengthForLegend on each
    ''' legend draw.
    ''' </summary>
    Private intLegendCount As Integer
    ''' <summary>
    ''' Comma-separated status names; each one matching Selected, Annotated, Excluded, Isolated,
    ''' Flagged or NotWorking adds that built-in figure to arlFigures once, so it appears in the
    ''' legend. Other names are ignored.
    ''' </summary>
    Private strFixedFigureLegend As String
    ''' <summary>
    ''' Turns on the legend to the right of the chart, which widens both the bitmap and the picture
    ''' box.
    ''' </summary>
    Private bolShowLegend As Boolean = False
    ''' <summary>
    ''' Width of one legend column. Zero or less makes DrawChart measure it once and store it, so
    ''' later draws reuse that width even after entries change unless LegendMaxLength is reset.
    ''' </summary>
    Private intMaxLenForLegend As Integer
    ''' <summary>
    ''' When True, DrawChart pins Y values above or below the display range to the nearest edge for
    ''' the points placed on its regular series path.
    ''' </summary>
    Private blnYAxisBound As Boolean = False
#End Region

#Region "Constructors"
    ''' <summary>
    ''' No chart state is built here; fields keep their declared defaults and nothing is drawn until
    ''' DrawChart runs.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
#End Region

#Region " Property "
    Public Property LimitLabelWidth() As Integer
        Get
            Return intLimitLabelWidth
        End Get
        Set(ByVal Value As Integer)
            intLimitLabelWidth = Value
        End Set
    End Property

    Public Property YLabelWidth() As Integer
        Get
            Return intYLabelWidth
        End Get
        Set(ByVal Value As Integer)
            intYLabelWidth = Value
        End Set
    End Property

    Public Property XLabelHeight() As Integer
        Get
            Return intXLabelHeight
        End Get
        Set(ByVal Value As Integer)
            intXLabelHeight = Value
        End Set
    End Property

    Public Property XVerticleLabelHeight() As Integer
        Get
            Return intXVerticleLabelHeight
        End Get
        Set(ByVal Value As Integer)
            intXVerticleLabelHeight = Value
        End Set
    End Property

    Public Property SelectionMode As SelectedModeOptionType
        Get
            Return intSelectionMode
        End Get
        Set(ByVal Value As SelectedModeOptionType)
            intSelectionMode = Value
        End Set
    End Property

    Public Property Title As String
        Get
            Return strTitle
        End Get
        Set(ByVal Value As String)
            strTitle = Value
        End Set
    End Property

    Public Property XAxisTitle As String
        Get
            Return strXAxisTitle
        End Get
        Set(ByVal Value As String)
            strXAxisTitle = Value
        End Set
    End Property

    Public Property YAxisTitle As String
        Get
            Return strYAxisTitle
        End Get
        Set(ByVal Value As String)
            strYAxisTitle = Value
        End Set
    End Property

    Public Property ChartBackColor As Integer
        Get
            Return intBackColor
        End Get
        Set(ByVal Value As Integer)
            intBackColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting zero or less lets the next DrawChart size the chart from the control again.
    ''' </summary>
    Public Property ChartWidth As Integer
        Get
            Return intChartWidth
        End Get
        Set(ByVal Value As Integer)
            intChartWidth = Value
        End Set
    End Property

    Public Property ChartHeight As Integer
        Get
            Return intChartHeight
        End Get
        Set(ByVal Value As Integer)
            intChartHeight = Value
        End Set
    End Property

    ''' <summary>
    ''' The range object is used directly for all X mapping; Clear resets it to Nothing, so set it
    ''' again before drawing.
    ''' </summary>
    Public Property XAxisDisplayRange As DisplayRange
        Get
            Return dreXAxis
        End Get
        Set(ByVal Value As DisplayRange)
            dreXAxis = Value
        End Set
    End Property

    Public Property YAxisDisplayRange As DisplayRange
        Get
            Return dreYAxis
        End Get
        Set(ByVal Value As DisplayRange)
            dreYAxis = Value
        End Set
    End Property

    ''' <summary>
    ''' DrawChart replaces this value with the X range width, so reading it after a draw returns
    ''' that width.
    ''' </summary>
    Public Property NumberOfIntervalsInXAxis As Integer
        Get
            Return intNoOfIntervalInXAxis
        End Get
        Set(ByVal Value As Integer)
            intNoOfIntervalInXAxis = Value
        End Set
    End Property

    Public Property NumberOfIntervalsInYAxis As Integer
        Get
            Return intNoOfIntervalInYAxis
        End Get
        Set(ByVal Value As Integer)
            intNoOfIntervalInYAxis = Value
        End Set
    End Property

    Public Property RightSpace As Integer
        Get
            Return intRightSpace
        End Get
        Set(ByVal Value As Integer)
            intRightSpace = Value
        End Set
    End Property

    Public Property ShowYAxisValue As Boolean
        Get
            Return bolShowYAxisValue
        End Get
        Set(ByVal Value As Boolean)
            bolShowYAxisValue = Value
        End Set
    End Property

    Public Property YAxisValueSetting As Boolean
        Get
            Return bolYAxisValue
        End Get
        Set(ByVal Value As Boolean)
            bolYAxisValue = Value
        End Set
    End Property

    Public Property XAxisValueSetting As Boolean
        Get
            Return bolXAxisValue
        End Get
        Set(ByVal Value As Boolean)
            bolXAxisValue = Value
        End Set
    End Property

    Public Property XAxisMarkType As XAxisMarkTypeDataType
        Get
            Return estXAxisMarkType
        End Get
        Set(ByVal Value As XAxisMarkTypeDataType)
            estXAxisMarkType = Value
        End Set
    End Property

    Public Property ClickedChartIdx As Integer
        Get
            Return intClickedChartIdx
        End Get
        Set(ByVal Value As Integer)
            intClickedChartIdx = Value
        End Set
    End Property

    Public Property ShowMenu As Boolean
        Get
            Return bolShowMenu
        End Get
        Set(ByVal Value As Boolean)
            bolShowMenu = Value
        End Set
    End Property

    ''' <summary>
    ''' Zero or less asks DrawChart to measure the column width itself.
    ''' </summary>
    Public Property LegendMaxLength As Integer
        Get
            Return intMaxLenForLegend
        End Get
        Set(ByVal Value As Integer)
            intMaxLenForLegend = Value
        End Set
    End Property

    Public Property FixedFigureLegend As String
        Get
            Return strFixedFigureLegend
        End Get
        Set(ByVal Value As String)
            strFixedFigureLegend = Value
        End Set
    End Property

    Public Property ShowLegend As Boolean
        Get
            Return bolShowLegend
        End Get
        Set(ByVal Value As Boolean)
            bolShowLegend = Value
        End Set
    End Property

    '报表MaxMin时，需要隐藏YAxis需要外面操作
    Public Property YAxisBound As Boolean
        Get
            Return blnYAxisBound
        End Get
        Set(ByVal Value As Boolean)
            blnYAxisBound = Value
        End Set
    End Property


#End Region


#Region " DataGroupMethod "
    '--- Datagroup Collection ---
    Public Sub AddDataGroup(ByVal dtgTemp As DataGroup)
        ' Index comes from the current count, so the first group gets 0; after a removal a new
        ' group can repeat an Index still in use, and lookups by Index then return the earlier
        ' group. A missing name defaults to DataGroup followed by the Index, and Parent links the
        ' group back to this control.
        dtgTemp.SetIndex = arlDataGroup.Count
        If dtgTemp.DataGroupName Is Nothing Then dtgTemp.DataGroupName = "DataGroup" & dtgTemp.Index
        dtgTemp.Parent = Me
        arlDataGroup.Add(dtgTemp)
    End Sub

    ''' <summary>
    ''' Linear search on each group's Index, not its list position; returns Nothing when no group
    ''' matches and the first match when Indexes repeat.
    ''' </summary>
    Public Function GetDataGroup(ByVal intIndex As Integer) As DataGroup
        Dim intCounter As Integer
        Dim dtgTemp As DataGroup
        For intCounter = 0 To arlDataGroup.Count - 1
            If arlDataGroup.Item(intCounter).index = intIndex Then
                dtgTemp = arlDataGroup.Item(intCounter)
                Exit For
            End If
        Next
        Return dtgTemp
    End Function

    ''' <summary>
    ''' Returns the first group whose name equals strName, or Nothing when there is none.
    ''' </summary>
    Public Function GetDataGroup(ByVal strName As String) As DataGroup
        Dim intCounter As Integer
        Dim dtgTemp As DataGroup
        For intCounter = 0 To arlDataGroup.Count - 1
            If arlDataGroup.Item(intCounter).DataGroupName = strName Then
                dtgTemp = arlDataGroup.Item(intCounter)
                Exit For
            End If
        Next
        Return dtgTemp
    End Function

    Public Function GetDataGroupCount() As Integer
        Return arlDataGroup.Count
    End Function

    ''' <summary>
    ''' Looks the group up by Index and removes it, returning False when none matches. Remaining
    ''' groups keep their Index values, so Indexes and list positions drift apart.
    ''' </summary>
    Public Function RemoveDataGoup(ByVal Index As Integer) As Boolean
        Dim dtdTemp As DataGroup = GetDataGroup(Index)
        If dtdTemp Is Nothing Then
            Return False
        Else
            arlDataGroup.Remove(dtdTemp)
            Return True
        End If
    End Function

    Public Function RemoveDataGoup(ByVal GroupName As String) As Boolean
        Dim dtdTemp As DataGroup = GetDataGroup(GroupName)
        If dtdTemp Is Nothing Then
            Return False
        Else
            arlDataGroup.Remove(dtdTemp)
            Return True
        End If
    End Function

#End Region

#Region " Figure Method "
    ''' <summary>
    ''' No duplicate check: a second figure with an existing name is added, but GetFigure and
    ''' RemoveFigure only reach the first.
    ''' </summary>
    Public Sub AddFigure(ByVal InputFigure As Figure)
        arlFigures.Add(InputFigure)
    End Sub

    Public Function GetFigureCount() As Integer
        Return arlFigures.Count
    End Function

    ''' <summary>
    ''' Removes just the first figure with the given name and returns at once, so the loop never
    ''' continues over shifted items; False when no figure matches.
    ''' </summary>
    Public Function RemoveFigure(ByVal Name As String) As Boolean
        Dim intCounter As Integer
        Dim TmpFigure As Figure
        For intCounter = 0 To arlFigures.Count - 1
            TmpFigure = arlFigures.Item(intCounter)
            If TmpFigure.Name = Name Then
                arlFigures.RemoveAt(intCounter)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Linear search by name, run for every point on every draw; returns Nothing for an unknown
    ''' name, which funGetFigureForDataPoint replaces with a default figure.
    ''' </summary>
    Public Function GetFigure(ByVal Name As String) As Figure
        Dim intCounter As Integer
        Dim TmpFigure As Figure
        For intCounter = 0 To arlFigures.Count - 1
            TmpFigure = arlFigures.Item(intCounter)
            If TmpFigure.Name = Name Then
                Return TmpFigure
            End If
        Next
        Return Nothing
    End Function

    Public Sub RemoveAllFigures()
        arlFigures.Clear()
    End Sub

#End Region

#Region " Common Method "
    ''' <summary>
    ''' Empties all four collections and forgets both display ranges, so both must be set again
    ''' before the next DrawChart. The clicked-point list, the bitmap and the stored legend column
    ''' width stay as they are.
    ''' </summary>
    Public Sub Clear()
        arlDataGroup.Clear()
        arlFigures.Clear()
        arlSeparateLines.Clear()
        arlHorizontalLines.Clear()
        dreXAxis = Nothing
        dreYAxis = Nothing
    End Sub

#End Region

#Region " SeparatelinesMethod "
    ''' <summary>
    ''' Index is the count plus one, making indexes 1-based; removals do not renumber, so an Index
    ''' can repeat after a removal and lookups then return the first match in the current sorted
    ''' order.
    ''' </summary>
    Public Sub AddSeparateLines(ByVal SeparateLine As SeparateLines)
        SeparateLine.Index = arlSeparateLines.Count + 1
        arlSeparateLines.Add(SeparateLine)
    End Sub

    Public Function GetSeparateLineCount() As Integer
        Return arlSeparateLines.Count
    End Function

    ''' <summary>
    ''' Searches by the Index assigned at insertion; funSort reorders the list but leaves these
    ''' indexes alone.
    ''' </summary>
    Public Function GetSeparateLine(ByVal Index As Integer) As SeparateLines
        Dim intCounter As Integer
        Dim TmpSeparateLine As SeparateLines
        For intCounter = 0 To arlSeparateLines.Count - 1
            TmpSeparateLine = arlSeparateLines.Item(intCounter)
            If TmpSeparateLine.Index = Index Then
                Return TmpSeparateLine
            End If
        Next
        Return Nothing
    End Function

    Public Function GetSeparateLine(ByVal Name As String) As SeparateLines
        Dim intCounter As Integer
        Dim TmpSeparateLine As SeparateLines
        For intCounter = 0 To arlSeparateLines.Count - 1
            TmpSeparateLine = arlSeparateLines.Item(intCounter)
            If TmpSeparateLine.Name = Name Then
                Return TmpSeparateLine
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Removes the first line with the given name; False when none is found.
    ''' </summary>
    Public Function RemoveSeparateLine(ByVal strName As String) As Boolean
        Dim Separatelines As Separatelines
        Separatelines = GetSeparateLine(strName)
        If Separatelines Is Nothing Then
            Return False
        Else
            arlSeparateLines.Remove(Separatelines)
            Return True
        End If
    End Function

    Public Function RemoveSeparateLine(ByVal Index As Integer) As Boolean
        Dim Separatelines As Separatelines
        Separatelines = GetSeparateLine(Index)
        If Separatelines Is Nothing Then
            Return False
        Else
            arlSeparateLines.Remove(Separatelines)
            Return True
        End If
    End Function
#End Region

#Region " HorizontalLinesMethod "
    ''' <summary>
    ''' Same 1-based indexing as separate lines; the order of this list also fixes the legend order
    ''' of horizontal sets.
    ''' </summary>
    Public Sub AddHorizontalLines(ByVal HorizontalLines As HorizontalLines)
        HorizontalLines.Index = arlHorizontalLines.Count + 1
        arlHorizontalLines.Add(HorizontalLines)
    End Sub

    Public Function GetHorizontalLineCount() As Integer
        Return arlHorizontalLines.Count
    End Function

    Public Function GetHorizontalLines(ByVal Index As Integer) As HorizontalLines
        Dim intCounter As Integer
        Dim TmpHorizontalLines As HorizontalLines
        For intCounter = 0 To arlHorizontalLines.Count - 1
            TmpHorizontalLines = arlHorizontalLines.Item(intCounter)
            If TmpHorizontalLines.Index = Index Then
                Return TmpHorizontalLines
            End If
        Next
        Return Nothing
    End Function

    Public Function GetHorizontalLines(ByVal Name As String) As HorizontalLines
        Dim intCounter As Integer
        Dim TmpHorizontalLines As HorizontalLines
        For intCounter = 0 To arlHorizontalLines.Count - 1
            TmpHorizontalLines = arlHorizontalLines.Item(intCounter)
            If TmpHorizontalLines.Name = Name Then
                Return TmpHorizontalLines
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Removes the first set with the given name; False when none is found.
    ''' </summary>
    Public Function RemoveHorizontalLines(ByVal strName As String) As Boolean
        Dim HItem As HorizontalLines
        HItem = GetHorizontalLines(strName)
        If HItem Is Nothing Then
            Return False
        Else
            arlHorizontalLines.Remove(HItem)
            Return True
        End If
    End Function

    Public Function RemoveHorizontalLines(ByVal Index As Integer) As Boolean
        Dim HItem As HorizontalLines
        HItem = GetHorizontalLines(Index)
        If HItem Is Nothing Then
            Return False
        Else
            arlHorizontalLines.Remove(HItem)
            Return True
        End If
    End Function

#End Region


#Region "Width Method"
    ''' <summary>
    ''' Moving the picture box inside the control fires LocationChanged, which raises ChartScroll
    ''' with the new position.
    ''' </summary>
    Public Sub ChartLocation(ByVal LocationX As Integer, ByVal LocationY As Integer)
        picLineChart.Location = New System.Drawing.Point(LocationX, LocationY)
    End Sub

    ''' <summary>
    ''' Measures legend text to find the widest entry and, as a side effect, sets intLegendCount to
    ''' the number of horizontal sets and figures with LegendShow set. DrawChart relies on that
    ''' count even when it already has a column width, which is why it may call this and discard the
    ''' result. A small scratch bitmap and Graphics in local variables shadow the fields, so the
    ''' chart canvas is untouched.
    ''' </summary>
    Private Function funGetMaxLengthForLegend() As Integer
        Dim intReturnLength As Integer
        Dim intMax As Decimal
        intMax = 0
        Dim intCounter As Integer = 0
        Dim objBitmap As Bitmap
        Dim objGraphics As Graphics
        Dim SizeTemp As SizeF
        Dim TestSizeTemp As SizeF = New SizeF(200, 50)
        SizeTemp = New SizeF(0, 0)
        objBitmap = New Bitmap(20, 50)
        objGraphics = System.Drawing.Graphics.FromImage(objBitmap)

        ' The width of this fixed string is the floor of the result, so the column is never
        ' narrower than it even with no legend entries.
        SizeTemp = objGraphics.MeasureString("Selecteded", fontLegend)
        '默认的selected标签长度
        intMax = CDec(SizeTemp.Width)
        intLegendCount = 0
        '求最长的HorizontalLine标签长度
        For intCounter = 0 To arlHorizontalLines.Count - 1
            If arlHorizontalLines(intCounter).LegendShow = True Then
                Dim intTemp As Decimal = 0
                SizeTemp = objGraphics.MeasureString(arlHorizontalLines(intCounter).name.ToString(), fontLegend)
                intTemp = CDec(SizeTemp.Width)
                If intTemp > intMax Then intMax = intTemp
                intLegendCount = intLegendCount + 1
            End If
        Next
        '求最长的Figure标签长度
        For intCounter = 0 To arlFigures.Count - 1
            If arlFigures(intCounter).LegendShow = True Then
                Dim intTemp As Decimal = 0
                SizeTemp = objGraphics.MeasureString(arlFigures(intCounter).name.ToString(), fontLegend)
                intTemp = CDec(SizeTemp.Width)
                If intTemp > intMax Then intMax = intTemp
                intLegendCount = intLegendCount + 1
            End If
        Next

        ' Rounds the widest measurement up to whole pixels, e.g. 57.2 becomes 58.
        intReturnLength = Convert.ToInt32(Math.Ceiling(intMax))

        ' Releases the scratch objects before returning.
        objBitmap.Dispose()
        objBitmap = Nothing
        objGraphics.Dispose()
        objGraphics = Nothing

        Return intReturnLength

    End Function

    ''' <summary>
    ''' Full redraw: computes margins and the plot rectangle, creates a fresh bitmap, draws title,
    ''' axis titles, Y labels and grid, X labels and grid, separators, border, horizontal sets, each
    ''' data group and the legend, then publishes the bitmap to picLineChart. Point Locations are
    ''' stored as markers are placed, which the later partial redraws and click handling depend on.
    ''' Any exception ends the draw with a message box.
    ''' </summary>
    Public Sub DrawChart()
        Dim tmpDataPoint As DataPoint
        Dim tmpDataGroup As DataGroup
        Dim intFigureSizeW As Integer

        Dim SolidBrushBLACK As New SolidBrush(Color.Black)
        Dim SolidBrushBLUE As New SolidBrush(Color.Blue)
        Dim ListDeviceBrush As StringFormat = New StringFormat()

        Dim intCounter, intCounterNext As Integer
        Dim intTitleHeight As Integer
        Dim intXAxisLabelHeight As Integer
        Dim intYAxisWidth As Integer
        Dim intYAxisHeight As Integer

        Dim intXAxisX, intXAxisY As Single
        Dim intYAxisX, intYAxisY As Integer

        Dim XAxisUnitGap As Double
        Dim XAxisValueCounter, XAxisValueCount As Single
        Dim YAxisValueCount As Double
        Dim ItemRectangleF As RectangleF
        Dim XAxisLabelRectangle As RectangleF
        Dim YAxisLabelRectangle As RectangleF
        Dim intXAxisWidth As Single = 0
        Dim intXAxisHeight As Single = 0
        Dim intXLabelPosX, intXLabelPosY As Integer
        Dim intYAxisHeight1 As Integer

        Dim iMaxFigureCount As Integer = 0
        Dim intChartAreaHeight As Integer = 0
        Dim intChartAreaWidth As Integer = 0
        Dim tmpoldpointX, tmpoldpointY As Single
        Dim dataX1, dataY1, dataX2, dataY2 As Single
        Dim p As Pen

        Try


            ' With the menu turned off, POPMenu is disposed on each draw.
            If bolShowMenu = False Then
                POPMenu.Dispose()
            End If
            ' Default sizes come from the control and are written back into the fields.
            If intChartWidth <= 0 Then
                intChartWidth = Me.Width - 10
            End If
            If intChartHeight <= 0 Then
                intChartHeight = Me.Height() - 10
            End If
            ' A zero or negative size after defaulting exits without drawing or touching the
            ' picture box.
            If intChartWidth <= 0 Or intChartHeight <= 0 Then
                Exit Sub
            End If
            intTitleHeight = fontTitle.Height
            ' Plot height is what remains after the X labels, the title, a fixed 25 pixels and
            ' room for rotated labels. A 300-pixel chart with 5-pixel labels, a 14-pixel title and
            ' no rotated labels gives 300 - 5 - 14 - 25 = 256.
            intChartAreaHeight = intChartHeight - intXLabelHeight - intTitleHeight - 25 - intXVerticleLabelHeight
            intYAxisWidth = intYLabelWidth + 5
            intYAxisHeight = intTitleHeight + 15
            ' Plot origin: the left edge at YLabelWidth + 5 and the top at title height + 15, so
            ' with the numbers above the top is 29 and the bottom axis sits at 29 + 256 = 285.
            intYAxisX = intYLabelWidth + 5
            intYAxisY = intYAxisHeight + intChartAreaHeight


            ' Legend layout: rows are as tall as the legend font or the tallest figure, and
            ' columns as wide as the widest name plus a symbol strip.
            If bolShowLegend Then
                'Get Maximum Size for height---start
                intXAxisLabelHeight = fontLegend.Height
                If Not IsNothing(strFixedFigureLegend) Then
                    If Not strFixedFigureLegend = "" Then
                        Dim strArrFigureLegend() As String
                        Dim intUpper As Integer
                        Dim strLegend As String = ""
                        ' Each recognised status name adds its built-in figure to the shared
                        ' figure list, and IndexOf stops repeated draws from adding it twice;
                        ' unknown names fall through to Case Else.
                        strArrFigureLegend = Split(strFixedFigureLegend, ",")
                        intUpper = UBound(strArrFigureLegend)
                        For intCounter = 0 To intUpper
                            strLegend = strArrFigureLegend(intCounter)
                            Select Case strLegend
                                Case "Selected"
                                    If arlFigures.IndexOf(SelectedFigure) = -1 Then
                                        arlFigures.Add(SelectedFigure)
                                    End If
                                Case "Annotated"
                                    If arlFigures.IndexOf(AnnotatedFigure) = -1 Then
                                        arlFigures.Add(AnnotatedFigure)
                                    End If
                                Case "Excluded"
                                    If arlFigures.IndexOf(ExcludedFigure) = -1 Then
                                        arlFigures.Add(ExcludedFigure)
                                    End If
                                Case "Isolated"
                                    If arlFigures.IndexOf(IsolatedFigure) = -1 Then
                                        arlFigures.Add(IsolatedFigure)
                                    End If
                                Case "Flagged"
                                    If arlFigures.IndexOf(FlaggedFigure) = -1 Then
                                        arlFigures.Add(FlaggedFigure)
                                    End If
                                Case "NotWorking"
                                    If arlFigures.IndexOf(NotWorkingFigure) = -1 Then
                                        arlFigures.Add(NotWorkingFigure)
                                    End If
                                Case Else
                            End Select
                        Next
                    End If
                End If

                ' Scans every figure, shown in the legend or not, for the greatest height and
                ' width.
                For intCounter = 0 To arlFigures.Count - 1
                    If arlFigures.Item(intCounter).FigureSize.Height > intXAxisLabelHeight Then
                        intXAxisLabelHeight = arlFigures.Item(intCounter).FigureSize.Height
                    End If

                    If arlFigures.Item(intCounter).FigureSize.width > intFigureSizeW Then
                        intFigureSizeW = arlFigures.Item(intCounter).FigureSize.Width
                    End If
                Next
                ' Symbol strip width: 30 pixels when every figure is narrower than 20, otherwise
                ' the widest figure plus 10. A widest figure of 6 gives 30; one of 24 gives 34.
                If intFigureSizeW < 20 Then
                    intFigureSizeW = 30
                Else
                    intFigureSizeW = intFigureSizeW + 10
                End If
                'Get Maximum Size for height---end

                '---Get First Legend Row Count--- Start
                iMaxFigureCount = CInt(Math.Floor(intChartAreaHeight / intXAxisLabelHeight))
                '---Get First Legend Row Count--- End

                '---Calculate Legend Position--- Start
                If iMaxFigureCount > 0 Then
                    ' iMaxFigureCount is how many legend rows fit in the plot height, e.g.
                    ' floor(256 / 14) = 18, and only when it is positive are the legend width and
                    ' bitmap set up here. A preset column width still needs
                    ' funGetMaxLengthForLegend for its entry count; otherwise the measured width
                    ' plus the symbol strip becomes the stored column width.
                    If intMaxLenForLegend <= 0 Then
                        intMaxLenForLegend = funGetMaxLengthForLegend() + intFigureSizeW
                    Else
                        funGetMaxLengthForLegend()
                    End If
                    ' Columns needed are entries divided by rows, rounded up; with 25 entries, 18
                    ' rows and a 100-pixel column the legend is 100 * 2 + 10 = 210 pixels wide.
                    intLegendWidth = intMaxLenForLegend * Math.Ceiling(intLegendCount / iMaxFigureCount) + 10
                    intYAxisHeight1 = intChartAreaHeight
                    intXLabelPosY = intYAxisHeight
                    ' Bitmap widths are kept within Short.MaxValue: if chart, legend and their 30
                    ' pixels of gaps exceed it, the chart width is cut to Short.MaxValue - legend
                    ' - 30, making the total exactly Short.MaxValue. The reduced width is stored
                    ' in the field.
                    If intChartWidth + 10 + intLegendWidth + 20 > Short.MaxValue Then
                        intChartWidth = Short.MaxValue - intLegendWidth - 30
                    End If
                    ' The legend box starts 10 pixels right of the chart at the plot's top edge
                    ' and is as tall as the plot.
                    intXLabelPosX = intChartWidth + 10

                    ' Data width of the plot: chart width minus the left label margin, the right
                    ' title margin and RightSpace; 600 - 30 - 70 - 0 = 500 with the default
                    ' margins.
                    intChartAreaWidth = intChartWidth - intYLabelWidth - intLimitLabelWidth - intRightSpace

                    ' The bitmap spans the chart, a 10-pixel gap, the legend and 20 more pixels,
                    ' and starts out white.
                    objBitmap = New Bitmap(intChartWidth + 10 + intLegendWidth + 20, intChartHeight)
                    objGraphics = System.Drawing.Graphics.FromImage(objBitmap)
                    objGraphics.FillRectangle(New SolidBrush(Color.White), 0, 0, intChartWidth + 10 + intLegendWidth + 20, intChartHeight)
                    '---Calculate Legend Position--- End
                End If
            Else
                ' Without a legend only the chart width has to fit within Short.MaxValue.
                If intChartWidth > Short.MaxValue Then
                    intChartWidth = Short.MaxValue
                End If
                intChartAreaWidth = intChartWidth - intYLabelWidth - intLimitLabelWidth - intRightSpace

                objBitmap = New Bitmap(intChartWidth, intChartHeight)
                objGraphics = System.Drawing.Graphics.FromImage(objBitmap)
                objGraphics.FillRectangle(New SolidBrush(Color.White), 0, 0, intChartWidth, intChartHeight)
            End If


            ' XAxisValueCount holds the Y value step per grid band and YAxisValueCount the pixel
            ' step: a 0 to 100 range in 10 bands on a 256-pixel plot gives 10 per band and 25.6
            ' pixels per band.
            XAxisValueCount = CSng(dreYAxis.DisplayTo - dreYAxis.DisplayFrom) / CSng(intNoOfIntervalInYAxis)
            YAxisValueCount = intChartAreaHeight / intNoOfIntervalInYAxis
            ' X gets one grid column per unit of the X range, so a range from 1 to 21 gives 20
            ' columns; an empty range gets a single column, and CInt rounds a fractional width.
            If dreXAxis.DisplayTo = dreXAxis.DisplayFrom Then
                intNoOfIntervalInXAxis = 1
            Else
                intNoOfIntervalInXAxis = CInt(dreXAxis.DisplayTo - dreXAxis.DisplayFrom)
            End If

            ' Numeric X labels step by 1 per column, and this 1 is passed to the line helpers as
            ' the X value per column, so their pixels-per-unit factor equals XAxisUnitGap; 500
            ' pixels over 20 columns gives 25.
            XAxisValueCounter = 1
            XAxisUnitGap = intChartAreaWidth / intNoOfIntervalInXAxis

            'Draw Chart Title
            ItemRectangleF = New RectangleF(intYAxisX, 0, intChartAreaWidth, intTitleHeight)
            ' The title is centred over the plot's data width, starting at the plot's left edge.
            ListDeviceBrush.Alignment = StringAlignment.Center
            ListDeviceBrush.LineAlignment = StringAlignment.Center
            objGraphics.DrawString(strTitle, fontTitle, SolidBrushBLUE, ItemRectangleF, ListDeviceBrush)

            '1 Draw Y Axis Title
            ListDeviceBrush.Alignment = StringAlignment.Center
            ListDeviceBrush.LineAlignment = StringAlignment.Center
            ' The vertical-text flag makes the Y title run down the 20-pixel strip at the left
            ' margin; it is cleared again before the X title.
            ListDeviceBrush.FormatFlags = StringFormatFlags.DirectionVertical
            YAxisLabelRectangle = New RectangleF(intYAxisX - intYLabelWidth, intYAxisY - intChartAreaHeight, 20, intChartAreaHeight)
            objGraphics.DrawString(strYAxisTitle, fontYTitle, SolidBrushBLACK, YAxisLabelRectangle, ListDeviceBrush)

            '-----------
            'Draw X Axis Title
            ListDeviceBrush.FormatFlags = CType(0, StringFormatFlags)
            YAxisLabelRectangle = New RectangleF(intYAxisX, intYAxisY + 5, intChartAreaWidth, 20)
            objGraphics.DrawString(strXAxisTitle, fontYTitle, SolidBrushBLACK, YAxisLabelRectangle, ListDeviceBrush)

            '2 Draw Y Axis Label, the matain axis value obtain from Y Axis Display Range property
            ListDeviceBrush.Alignment = StringAlignment.Far
            ListDeviceBrush.LineAlignment = StringAlignment.Far
            ListDeviceBrush.FormatFlags = CType(0, StringFormatFlags)
            ' The label box ends 5 pixels left of the axis and text is aligned to its far corner,
            ' so labels sit right-aligned just left of the axis. The 0.#### format keeps up to
            ' four decimals and drops trailing zeros, so 12.50 prints as 12.5.
            YAxisLabelRectangle = New RectangleF(intyaxisx - 55, intyaxisy - 15, 50, 20)
            'Show Max,Min Value only, unless YAxisValueSetting property = true
            objGraphics.DrawString(Format(dreYAxis.DisplayFrom, "0.####"), fontYLabel, SolidBrushBLACK, YAxisLabelRectangle, ListDeviceBrush)

            ' For band i the label value is DisplayFrom + step * i and the grid line is
            ' YAxisValueCount * i pixels above the bottom, rounded by CInt; in the example, band 3
            ' reads 30 at 76.8 pixels up. Grid lines run across the data width plus RightSpace.
            For intCounter = 1 To intNoOfIntervalInYAxis
                'Only Show first & last unless showyaxisvalue & yaxisvalue set to true
                If bolShowYAxisValue = True Then 'Include YAxisValue Label
                    If bolYAxisValue = True Then
                        YAxisLabelRectangle = New RectangleF(intyaxisx - 55, intyaxisy - YAxisValueCount * intCounter - 15, 55, 20)
                        objGraphics.DrawString(Format(dreYAxis.DisplayFrom + XAxisValueCount * intCounter, "0.####"), fontYLabel, SolidBrushBLACK, YAxisLabelRectangle, ListDeviceBrush)
                    Else
                        If intCounter = intNoOfIntervalInYAxis Then
                            YAxisLabelRectangle = New RectangleF(intyaxisx - 55, intyaxisy - YAxisValueCount * intCounter - 15, 55, 20)
                            'Show Max,Min Value only, unless YAxisValueSetting property = true
                            objGraphics.DrawString(Format(dreYAxis.DisplayFrom + XAxisValueCount * intCounter, "0.####"), fontYLabel, SolidBrushBLACK, YAxisLabelRectangle, ListDeviceBrush)
                        End If
                    End If
                End If
                objGraphics.DrawLine(New Pen(ColorTranslator.FromWin32(intGridColor)), intYAxisX, CInt(intYAxisY - YAxisValueCount * intCounter), intYAxisX + intChartAreaWidth + intRightSpace, CInt(intYAxisY - YAxisValueCount * intCounter))
            Next

            'Draw X Label & Line
            ListDeviceBrush.Alignment = StringAlignment.Center
            ' Rotated labels are laid out from their start, so they use Near alignment instead of
            ' centring.
            If estXAxisMarkType = XAxisMarkTypeDataType.ShowMarkVerticle Then
                ListDeviceBrush.Alignment = StringAlignment.Near
            End If

            ListDeviceBrush.LineAlignment = StringAlignment.Near
            ListDeviceBrush.FormatFlags = CType(0, StringFormatFlags)
            ' Separators are sorted by X in place before they are drawn.
            funSort()
            Dim arlXLabel As ArrayList = New ArrayList
            If Not IsNothing(dreXAxis.GetXAxisMark()) And bolXAxisValue = True Then
                Dim arlX As ArrayList
                arlX = New ArrayList
                arlX = dreXAxis.GetXAxisMark()

                If dreXAxis.DisplayFrom > 0 Then
                    arlXLabel.Add(arlX.Item(dreXAxis.DisplayFrom - 1))
                Else
                    arlXLabel.Add("")
                End If

                For intCounter = 1 To CInt(Math.Min(intNoOfIntervalInXAxis, (arlX.Count - dreXAxis.DisplayFrom)))
                    arlXLabel.Add(arlX.Item(dreXAxis.DisplayFrom + intCounter - 1))
                Next
                For intCounter = CInt(Math.Min(intNoOfIntervalInXAxis, (arlX.Count - dreXAxis.DisplayFrom)) + 1) To intNoOfIntervalInXAxis
                    arlXLabel.Add("")
                Next
            Else
                ' Numeric labels: an empty range shows a blank on the left and the value at the
                ' right edge, where its first placed point is drawn; otherwise line k shows
                ' DisplayFrom + k.
                If dreXAxis.DisplayFrom = dreXAxis.DisplayTo Then
                    arlXLabel.Add("")
                    arlXLabel.Add(dreXAxis.DisplayFrom)
                Else
                    For intCounter = 0 To intNoOfIntervalInXAxis
                        arlXLabel.Add(dreXAxis.DisplayFrom + XAxisValueCounter * intCounter)
                    Next
                End If
            End If

            ' One pass per grid line including both plot edges, so there are columns + 1 labels
            ' and lines.
            For intCounter = 0 To intNoOfIntervalInXAxis
                intXAxisWidth = intYAxisX + intCounter * XAxisUnitGap
                intXAxisHeight = intYAxisY + 10
                If bolXAxisValue = True Then
                    Select Case estXAxisMarkType
                        Case XAxisMarkTypeDataType.ShowMark

                            ' The horizontal label box is two columns wide and centred on the grid
                            ' line, 2 pixels below the axis and 10 pixels high.
                            XAxisLabelRectangle = New RectangleF(intXAxisWidth - XAxisUnitGap, intYAxisY + 2, XAxisUnitGap * 2, 10)
                            objGraphics.DrawString(arlXLabel.Item(intCounter), fontXLabel, SolidBrushBLACK, XAxisLabelRectangle, ListDeviceBrush)

                        Case XAxisMarkTypeDataType.ShowMarkVerticle
                            ' Rotated labels get their own Graphics on the same bitmap: the origin
                            ' moves to intXVerticleLabelHeight + 16 pixels below the axis and
                            ' turns 270 degrees, so the box's vertical offset becomes the
                            ' horizontal grid position shifted 4 pixels left, and text reads
                            ' upward from that baseline. Text longer than that offset reaches into
                            ' the plot; 220 pixels caps the length. Disposing it leaves
                            ' objGraphics unchanged.
                            Dim grpVertical As Graphics = Graphics.FromImage(objBitmap)
                            grpVertical.TranslateTransform(0, intYAxisY + intXVerticleLabelHeight + 16)
                            grpVertical.RotateTransform(270)
                            XAxisLabelRectangle = New RectangleF(0, intXAxisWidth - 4, 220, fontXLabel.Height)
                            grpVertical.DrawString(arlXLabel.Item(intCounter), fontXLabel, SolidBrushBLACK, XAxisLabelRectangle, ListDeviceBrush)
                            grpVertical.Dispose()
                    End Select
                Else
                    ' Without value labels only the first and last grid lines get text; when the
                    ' text is wider than two columns the box takes the measured width, still
                    ' starting one column left of the line.
                    If intCounter = 0 Or intCounter = intNoOfIntervalInXAxis Then
                        If objGraphics.MeasureString(arlXLabel.Item(intCounter), fontXLabel).Width > XAxisUnitGap * 2 Then
                            XAxisLabelRectangle = New RectangleF(intXAxisWidth - XAxisUnitGap, intYAxisY + 2, objGraphics.MeasureString(arlXLabel.Item(intCounter), fontXLabel).Width, 10)
                        Else
                            XAxisLabelRectangle = New RectangleF(intXAxisWidth - XAxisUnitGap, intYAxisY + 2, XAxisUnitGap * 2, 10)
                        End If
                        objGraphics.DrawString(arlXLabel.Item(intCounter), fontXLabel, SolidBrushBLACK, XAxisLabelRectangle, ListDeviceBrush)
                    End If
                End If
                ' Vertical grid line from the bottom axis to the top of the plot.
                objGraphics.DrawLine(New Pen(ColorTranslator.FromWin32(intGridColor)), intXAxisWidth, intYAxisY, intXAxisWidth, intYAxisY - intChartAreaHeight)
            Next

            '3 Draw X - Y Axis Label
            funDrawSeparateLines(intYAxisX, intYAxisY, intChartAreaHeight, XAxisValueCounter, XAxisUnitGap, XAxisValueCount, YAxisValueCount)
            'Draw Y & X Axis Line
            'Left Line
            objGraphics.DrawLine(New Pen(Color.Black, 2), intYAxisWidth, intYAxisHeight, intYAxisX, intYAxisY)
            'Bottom Line
            objGraphics.DrawLine(New Pen(Color.Black, 2), intYAxisX, intYAxisY, intYAxisX + intChartAreaWidth + intRightSpace, intYAxisY)
            'Right Line
            objGraphics.DrawLine(New Pen(Color.Black, 2), intYAxisX + intChartAreaWidth + intRightSpace, intYAxisY, intYAxisX + intChartAreaWidth + intRightSpace, intyaxisheight)
            'Top Line
            objGraphics.DrawLine(New Pen(Color.Black, 2), intYAxisWidth, intYAxisHeight, intYAxisWidth + intChartAreaWidth + intRightSpace, intYAxisHeight)
            ' Horizontal sets are drawn after grid, separators and border but before the series,
            ' so data lines and markers paint over them. The X arguments are 1 value per column
            ' and the column width; the Y arguments are the value and pixel steps per band.
            funDrawHorizontalLines(intYAxisX, intYAxisY, intChartAreaWidth, intChartAreaHeight, XAxisValueCounter, XAxisUnitGap, XAxisValueCount, YAxisValueCount)

            '4 Draw Chart Data Point---------------------------
            Dim tmpFigure As Figure
            Dim tmpLineChart As Line = Nothing


            ' Groups are drawn in list order, each with a pen from its Line settings or a default
            ' solid black pen when it has no Line.
            For Each tmpDataGroup In arlDataGroup
                ' DrawPChartControl groups are drawn as a stepped outline without markers or
                ' stored Locations, and this path checks only the X range, not group or point
                ' visibility. Each point owns the cell from X - 0.5 to X + 0.5, and the outline
                ' changes level at the left edge of the next point's cell.
                If tmpDataGroup.DataGroupLine.DrawStyle = Line.LineDrawStyle.DrawPChartControl Then

                    '画PChartControl中的LineChart
                    Dim arlAllDataPoint As ArrayList
                    Dim tmpDataPoint_UCL As DataPoint
                    Dim tmpDataPoint_UCL_Next As DataPoint

                    tmpLineChart = tmpDataGroup.DataGroupLine
                    arlAllDataPoint = tmpDataGroup.GetAllDataPoints()

                    If tmpLineChart Is Nothing Then
                        p = funGetPen()
                    Else
                        p = funGetPen(tmpLineChart.LinePattern, tmpLineChart.Color, tmpLineChart.Width)
                    End If

                    For intCounter = 0 To arlAllDataPoint.Count - 1
                        tmpDataPoint_UCL = arlAllDataPoint.Item(intCounter)


                        ' Points outside the X range, inclusive at both ends, are skipped.
                        If tmpDataPoint_UCL.XAxisValue >= dreXAxis.DisplayFrom And tmpDataPoint_UCL.XAxisValue <= dreXAxis.DisplayTo Then

                            ' The last point, or one exactly at DisplayTo, has no successor to
                            ' step to: it draws across its own cell, or to the plot's right edge
                            ' including RightSpace when it sits at DisplayTo. With a 0 to 10 range
                            ' on 500 pixels, X = 3 spans 125 to 175 pixels right of the axis.
                            If intCounter = arlAllDataPoint.Count - 1 Or tmpDataPoint_UCL.XAxisValue = dreXAxis.DisplayTo Then

                                dataX1 = tmpDataPoint_UCL.XAxisValue
                                dataY1 = tmpDataPoint_UCL.YAxisValue
                                dataX1 = intYAxisX + ((dataX1 - 0.5 - dreXAxis.DisplayFrom) / (dreXAxis.DisplayTo - dreXAxis.DisplayFrom)) * intChartAreaWidth
                                dataX2 = intYAxisX + ((tmpDataPoint_UCL.XAxisValue + 0.5 - dreXAxis.DisplayFrom) / (dreXAxis.DisplayTo - dreXAxis.DisplayFrom)) * intChartAreaWidth

                                dataY1 = intyaxisy - (dataY1 - dreYAxis.DisplayFrom) / (dreYAxis.DisplayTo - dreYAxis.DisplayFrom) * intChartAreaHeight
                                If tmpDataPoint_UCL.XAxisValue = dreXAxis.DisplayTo Then
                                    objGraphics.DrawLine(p, dataX1, dataY1, intYAxisX + intChartAreaWidth + intRightSpace, dataY1)
                                Else
                                    objGraphics.DrawLine(p, dataX1, dataY1, dataX2, dataY1)
                                End If

                            Else
                                tmpDataPoint_UCL_Next = arlAllDataPoint.Item(intCounter + 1)


                                dataX1 = tmpDataPoint_UCL.XAxisValue
                                dataY1 = tmpDataPoint_UCL.YAxisValue
                                ' A point exactly at DisplayFrom starts at the axis instead of
                                ' half a unit to its left, which would fall outside the plot.
                                If tmpDataPoint_UCL.XAxisValue = dreXAxis.DisplayFrom Then
                                    dataX1 = intYAxisX + ((dataX1 - dreXAxis.DisplayFrom) / (dreXAxis.DisplayTo - dreXAxis.DisplayFrom)) * intChartAreaWidth

                                Else
                                    dataX1 = intYAxisX + ((dataX1 - 0.5 - dreXAxis.DisplayFrom) / (dreXAxis.DisplayTo - dreXAxis.DisplayFrom)) * intChartAreaWidth


                                End If


                                dataY1 = intyaxisy - (dataY1 - dreYAxis.DisplayFrom) / (dreYAxis.DisplayTo - dreYAxis.DisplayFrom) * intChartAreaHeight
                                dataX2 = tmpDataPoint_UCL_Next.XAxisValue
                                dataY2 = tmpDataPoint_UCL_Next.YAxisValue
                                dataX2 = intYAxisX + ((dataX2 - 0.5 - dreXAxis.DisplayFrom) / (dreXAxis.DisplayTo - dreXAxis.DisplayFrom)) * intChartAreaWidth
                                dataY2 = intyaxisy - (dataY2 - dreYAxis.DisplayFrom) / (dreYAxis.DisplayTo - dreYAxis.DisplayFrom) * intChartAreaHeight
                                ' Flat at this point's level up to the next cell's left edge, then
                                ' vertical to the next point's level.
                                objGraphics.DrawLine(p, dataX1, dataY1, dataX2, dataY1)
                                objGraphics.DrawLine(p, dataX2, dataY1, dataX2, dataY2)

                            End If
                        End If
                    Next
                Else
                    ' Regular series path: points are placed in list order, each joined to the
                    ' point before it and marked with its figure.
                    intXAxisX = intYAxisX
                    intXAxisY = intYAxisHeight
                    ' -1 marks that no point of this group has been placed yet.
                    tmpoldpointX = -1
                    tmpoldpointY = -1

                    ' blnFirst stays False throughout, so the extend-to-edge check after the loop
                    ' depends only on intXAxisX.
                    Dim blnFirst As Boolean = False
                    tmpLineChart = tmpDataGroup.DataGroupLine
                    If tmpLineChart Is Nothing Then
                        p = funGetPen()
                    Else
                        p = funGetPen(tmpLineChart.LinePattern, tmpLineChart.Color, tmpLineChart.Width)
                    End If
                    ' Hidden groups get no drawing and keep whatever Locations they had.
                    If tmpDataGroup.Visible Then
                        Dim arlAllDataPoint As ArrayList
                        arlAllDataPoint = tmpDataGroup.GetAllDataPoints()
                        ' Reset to 0 so that, after the loop, a value of 0 tells the
                        ' extend-to-edge code that no point was placed.
                        intXAxisX = 0
                        intXAxisY = 0

                        For intCounter = 0 To arlAllDataPoint.Count - 1
                            tmpDataPoint = arlAllDataPoint.Item(intCounter)
                            ' Out-of-range points have their Location reset to Nothing rather than
                            ' keeping a position from an earlier range.
                            If funCheckForDisplayRange(tmpDataPoint) = False Then
                                arlAllDataPoint.Item(intCounter).location = Nothing
                            End If
                            ' Only visible points inside the X range are placed; a hidden point
                            ' means the next visible point gets no line from the one before it.
                            If tmpDataPoint.Visible And funCheckForDisplayRange(tmpDataPoint) = True Then
                                If tmpoldpointX <> -1 Then
                                    intXAxisX = tmpDataPoint.XAxisValue
                                    intXAxisY = tmpDataPoint.YAxisValue
                                    ' With YAxisBound the Y value is pinned to the display range:
                                    ' in a 0 to 100 range a value of 130 plots at 100, on the top
                                    ' edge.
                                    If YAxisBound Then
                                        If tmpDataPoint.YAxisValue > dreYAxis.DisplayTo Then
                                            intXAxisY = dreYAxis.DisplayTo
                                        ElseIf tmpDataPoint.YAxisValue < dreYAxis.DisplayFrom Then
                                            intXAxisY = dreYAxis.DisplayFrom
                                        End If
                                    End If
                                    ' Data-to-pixel mapping: X = left + (x - from) / (to - from) *
                                    ' width and Y = bottom - (y - from) / (to - from) * height.
                                    ' With X from 1 to 21 over 500 pixels, x = 6 lands 125 pixels
                                    ' right of the axis; with Y from 0 to 100 over 256 pixels, y =
                                    ' 25 lands 64 pixels above the bottom.
                                    intXAxisX = intYAxisX + ((intXAxisX - dreXAxis.DisplayFrom) / (dreXAxis.DisplayTo - dreXAxis.DisplayFrom)) * intChartAreaWidth
                                    intXAxisY = intYAxisY - ((intXAxisY - dreYAxis.DisplayFrom) / (dreYAxis.DisplayTo - dreYAxis.DisplayFrom)) * intChartAreaHeight

                                    'draw the line
                                    If arlAllDataPoint.Item(intCounter - 1).visible = True Then
                                        ' A point marked DataBoundary gets no line from its
                                        ' predecessor, so the series breaks there, and a vertical
                                        ' boundary line is drawn at it along with its marker.
                                        If tmpDataPoint.DataBoundary = False Then

                                            If tmpLineChart.DrawStyle = Line.LineDrawStyle.DrawLine Then
                                                objGraphics.DrawLine(p, tmpoldpointX, tmpoldpointY, intXAxisX, intXAxisY)
                                            ElseIf tmpLineChart.DrawStyle = Line.LineDrawStyle.DrawStairStep Then


                                                ' Stair step: flat at the old level to the midpoint,
                                                ' vertical, then flat at the new level. From
                                                ' (100,200) to (150,180) that is
                                                ' (100,200)-(125,200), (125,200)-(125,180) and
                                                ' (125,180)-(150,180).
                                                dataX1 = tmpoldpointX
                                                dataY1 = tmpoldpointY
                                                dataX2 = tmpoldpointX + ((intXAxisX - tmpoldpointX) / 2)
                                                dataY2 = tmpoldpointY
                                                objGraphics.DrawLine(p, dataX1, dataY1, dataX2, dataY2)


                                                dataX1 = dataX2
                                                dataY1 = dataY2
                                                dataY2 = intXAxisY
                                                objGraphics.DrawLine(p, dataX1, dataY1, dataX2, dataY2)


                                                dataY1 = dataY2
                                                dataX2 = intXAxisX
                                                dataY2 = intXAxisY
                                                objGraphics.DrawLine(p, dataX1, dataY1, dataX2, dataY2)
                                            ElseIf tmpLineChart.DrawStyle = Line.LineDrawStyle.DrawStairStepMid Then
                                                ' Mid stair step moves the current point half a unit
                                                ' left, to its cell's left edge, recomputed from the
                                                ' raw Y value; the level changes there, and the last
                                                ' point in the list also gets a flat segment across
                                                ' its own cell to X + 0.5.
                                                intXAxisX = tmpDataPoint.XAxisValue
                                                intXAxisY = tmpDataPoint.YAxisValue
                                                intXAxisX = intYAxisX + ((intXAxisX - 0.5 - dreXAxis.DisplayFrom) / (dreXAxis.DisplayTo - dreXAxis.DisplayFrom)) * intChartAreaWidth
                                                intXAxisY = intyaxisy - ((intXAxisY - dreYAxis.DisplayFrom) / (dreYAxis.DisplayTo - dreYAxis.DisplayFrom)) * intChartAreaHeight

                                                objGraphics.DrawLine(p, tmpoldpointX, tmpoldpointY, intXAxisX, tmpoldpointY)
                                                objGraphics.DrawLine(p, intXAxisX, tmpoldpointY, intXAxisX, intXAxisY)

                                                If intCounter = arlAllDataPoint.Count - 1 Then

                                                    dataX2 = intYAxisX + ((tmpDataPoint.XAxisValue + 0.5 - dreXAxis.DisplayFrom) / (dreXAxis.DisplayTo - dreXAxis.DisplayFrom)) * intChartAreaWidth

                                                    objGraphics.DrawLine(p, intXAxisX, intXAxisY, dataX2, intXAxisY)

                                                End If
                                            End If
                                        End If
                                        'draw the point
                                        tmpFigure = funGetFigureForDataPoint(tmpDataGroup, CType(arlAllDataPoint.Item(intCounter - 1), DataPoint))
                                        intFigureWidth = tmpFigure.FigureSize.Width
                                        intFigureHeight = tmpFigure.FigureSize.Height
                                        ' Markers are positioned by their top-left corner: centre
                                        ' minus half the figure size, so a 6-pixel figure centred
                                        ' at (125,221) is drawn at (122,218).
                                        tmpoldpointX = tmpoldpointX - intFigureWidth / 2
                                        tmpoldpointY = tmpoldpointY - intFigureHeight / 2

                                        ' Previous point: marker first, then status overlays, then
                                        ' its label text, then its boundary line if it has one.
                                        tmpFigure.DrawFigure(objGraphics, CInt(tmpoldpointX), CInt(tmpoldpointY), 0)
                                        funCheckForAnnotatedExcludedFlagged(arlAllDataPoint.Item(intCounter - 1), objGraphics, CInt(tmpoldpointX), CInt(tmpoldpointY), tmpFigure)
                                        funWriteString(objGraphics, CInt(tmpoldpointX), CInt(tmpoldpointY), arlAllDataPoint.Item(intCounter - 1))
                                        If arlAllDataPoint.Item(intCounter - 1).DataBoundary = True Then
                                            funDrawLine(objGraphics, DataBoundaryLine, CInt(tmpoldpointX), intYAxisY, CInt(tmpoldpointX), intYAxisY - intChartAreaHeight)
                                        End If
                                        ' Stores the marker's top-left corner as Location and
                                        ' writes the point back into the group by its Index; hit
                                        ' testing and RefreshChart read these stored corners.
                                        arlAllDataPoint.Item(intCounter - 1).Location = New Point(tmpoldpointX, tmpoldpointY)
                                        tmpDataGroup.SetDataPoint(arlAllDataPoint.Item(intCounter - 1).Index, arlAllDataPoint.Item(intCounter - 1))
                                    End If


                                    ' The current point's centre becomes the start of the next
                                    ' segment before it is turned into a top-left corner.
                                    tmpoldpointX = intXAxisX
                                    tmpoldpointY = intXAxisY
                                    tmpFigure = funGetFigureForDataPoint(tmpDataGroup, tmpDataPoint)
                                    intFigureWidth = tmpFigure.FigureSize.Width
                                    intFigureHeight = tmpFigure.FigureSize.Height
                                    intXAxisX = intXAxisX - intFigureWidth / 2
                                    intXAxisY = intXAxisY - intFigureHeight / 2
                                    ' Location is stored now even when drawing the marker is left
                                    ' to the next iteration.
                                    tmpDataPoint.Location = New Point(intXAxisX, intXAxisY)
                                    tmpDataGroup.SetDataPoint(tmpDataPoint.Index, tmpDataPoint)
                                    ' The current point's figure is drawn here only when no
                                    ' later iteration will draw it: it is the last point in
                                    ' the list, it sits at DisplayTo, or the next point is
                                    ' hidden. Otherwise the next in-range point draws it after
                                    ' its connecting line.
                                    If intCounter = arlAllDataPoint.Count - 1 OrElse tmpDataPoint.XAxisValue = dreXAxis.DisplayTo OrElse arlAllDataPoint.Item(intCounter + 1).Visible = False Then

                                        tmpFigure.DrawFigure(objGraphics, CInt(intXAxisX), CInt(intXAxisY), 0)
                                        funCheckForAnnotatedExcludedFlagged(tmpDataPoint, objGraphics, CInt(intXAxisX), CInt(intXAxisY), tmpFigure)
                                        funWriteString(objGraphics, CInt(intXAxisX), CInt(intXAxisY), tmpDataPoint)

                                        If tmpDataPoint.DataBoundary = True Then
                                            funDrawLine(objGraphics, DataBoundaryLine, CInt(intXAxisX), CInt(intYAxisY), CInt(intXAxisX), intYAxisY - intChartAreaHeight)
                                        End If

                                    End If
                                Else


                                    ' First placed point of the group: it has no incoming line, so
                                    ' its marker is drawn straight away. If the next item is
                                    ' visible and in range, the next iteration draws this marker
                                    ' again over the connecting line.
                                    intXAxisX = tmpDataPoint.XAxisValue
                                    intXAxisY = tmpDataPoint.YAxisValue
                                    If YAxisBound Then
                                        If tmpDataPoint.YAxisValue > dreYAxis.DisplayTo Then
                                            intXAxisY = dreYAxis.DisplayTo
                                        ElseIf tmpDataPoint.YAxisValue < dreYAxis.DisplayFrom Then
                                            intXAxisY = dreYAxis.DisplayFrom
                                        End If
                                    End If

                                    '20050701 Add Sync SPC Chart Tick Mark 
                                    If tmpLineChart.DrawStyle = Line.LineDrawStyle.DrawStairStepMid Then
                                        intXAxisX = intYAxisX + ((intXAxisX - 0.5 - dreXAxis.DisplayFrom) / (dreXAxis.DisplayTo - dreXAxis.DisplayFrom)) * intChartAreaWidth
                                        intXAxisY = intyaxisy - ((intXAxisY - dreYAxis.DisplayFrom) / (dreYAxis.DisplayTo - dreYAxis.DisplayFrom)) * intChartAreaHeight
                                        If arlAllDataPoint.Count = 1 Then
                                            dataX2 = intYAxisX + ((tmpDataPoint.XAxisValue + 0.5 - dreXAxis.DisplayFrom) / (dreXAxis.DisplayTo - dreXAxis.DisplayFrom)) * intChartAreaWidth
                                            objGraphics.DrawLine(p, intXAxisX, intXAxisY, dataX2, intXAxisY)
                                        End If
                                    Else
                                        ' With an empty X range the lone column's point goes to
                                        ' the right edge, where the numeric label for that value
                                        ' is drawn.
                                        If dreXAxis.DisplayFrom = dreXAxis.DisplayTo Then
                                            intXAxisX = intYAxisX + intChartAreaWidth
                                        Else
                                            intXAxisX = intYAxisX + ((intXAxisX - dreXAxis.DisplayFrom) / (dreXAxis.DisplayTo - dreXAxis.DisplayFrom)) * intChartAreaWidth
                                        End If
                                        intXAxisY = intyaxisy - ((intXAxisY - dreYAxis.DisplayFrom) / (dreYAxis.DisplayTo - dreYAxis.DisplayFrom)) * intChartAreaHeight
                                    End If

                                    tmpoldpointX = intXAxisX
                                    tmpoldpointY = intXAxisY
                                    tmpFigure = funGetFigureForDataPoint(tmpDataGroup, tmpDataPoint)

                                    intFigureWidth = tmpFigure.FigureSize.Width
                                    intFigureHeight = tmpFigure.FigureSize.Height


                                    intXAxisX = intXAxisX - intFigureWidth / 2
                                    intXAxisY = intXAxisY - intFigureHeight / 2

                                    tmpFigure.DrawFigure(objGraphics, CInt(intXAxisX), CInt(intXAxisY), 0)

                                    funCheckForAnnotatedExcludedFlagged(tmpDataPoint, objGraphics, CInt(intXAxisX), CInt(intXAxisY), tmpFigure)

                                    funWriteString(objGraphics, CInt(intXAxisX), CInt(intXAxisY), tmpDataPoint)

                                    If tmpDataPoint.DataBoundary = True Then
                                        funDrawLine(objGraphics, DataBoundaryLine, CInt(intXAxisX), intYAxisY, CInt(intXAxisX), intYAxisY - intChartAreaHeight)
                                    End If
                                    tmpDataPoint.Location = New Point(intXAxisX, intXAxisY)
                                    tmpDataGroup.SetDataPoint(tmpDataPoint.Index, tmpDataPoint)
                                End If
                            End If
                        Next

                        ' DrawExtendedToEdge: a flat line from the last placed marker's right
                        ' edge, at its centre height, to the plot's right edge including
                        ' RightSpace; a 6-pixel marker at (497,218) extends from (503,221). If no
                        ' point was placed, the line runs across the whole plot at the last list
                        ' point's Y value.
                        If tmpDataGroup.DrawExtendedToEdge = True Then
                            If intXAxisX = 0 And blnFirst = False Then
                                If arlAllDataPoint.Count > 0 Then
                                    tmpDataPoint = arlAllDataPoint(arlAllDataPoint.Count - 1)
                                    intXAxisX = intYAxisX
                                    intXAxisY = tmpDataPoint.YAxisValue
                                    intXAxisY = intyaxisy - ((intXAxisY - dreYAxis.DisplayFrom) / (dreYAxis.DisplayTo - dreYAxis.DisplayFrom)) * intChartAreaHeight

                                End If
                            Else
                                intXAxisX = intXAxisX + intFigureWidth
                                intXAxisY = intXAxisY + intFigureHeight / 2
                            End If
                            objGraphics.DrawLine(p, intXAxisX, intXAxisY, intYAxisX + intChartAreaWidth + intRightSpace, intXAxisY)
                        End If
                    End If
                End If
            Next

            ' Legend: a blue frame as tall as the plot, then horizontal-set entries followed by
            ' figure entries, sharing one running counter.
            If bolShowLegend Then
                Dim LegendBrush As SolidBrush = New SolidBrush(Color.Black)
                objGraphics.DrawRectangle(New Pen(Color.Blue, 1), intXLabelPosX, intXLabelPosY, intLegendWidth, intYAxisHeight1)
                intXAxisX = intXLabelPosX
                intXAxisY = intXLabelPosY
                intCounter = 0

                '5 Draw Figure Label----------------------------
                If iMaxFigureCount > 0 Then
                    ' Entries fill a column top to bottom; every iMaxFigureCount entries start a
                    ' new column one column width further right, so with 18 rows the 19th entry
                    ' (counter 18) begins the second column.
                    For intCounterNext = 0 To arlHorizontalLines.Count - 1
                        If arlHorizontalLines(intCounterNext).LegendShow = True Then
                            If iMaxFigureCount > 0 Then
                                If intCounter Mod iMaxFigureCount = 0 Then
                                    intXAxisX = intXLabelPosX + intMaxLenForLegend * (intCounter / iMaxFigureCount)
                                    intXAxisY = intXLabelPosY
                                End If
                                ' The line sample runs from 10 pixels into the column to the end
                                ' of the symbol strip, at the row middle: top + row height * (row
                                ' + 0.5).
                                objGraphics.DrawLine(funGetPen(arlHorizontalLines(intCounterNext).LineStyle, arlHorizontalLines(intCounterNext).BorderColor, arlHorizontalLines(intCounterNext).Width), CSng(intXAxisX + 10), CSng(intXAxisY + intXAxisLabelHeight * (intCounter Mod iMaxFigureCount + 0.5)), CSng(intXAxisX + intFigureSizeW), CSng(intXAxisY + intXAxisLabelHeight * (intCounter Mod iMaxFigureCount + 0.5)))
                                objGraphics.DrawString(arlHorizontalLines(intCounterNext).Name, fontLegend, LegendBrush, intXAxisX + intFigureSizeW, intXAxisY + intXAxisLabelHeight * (intCounter Mod iMaxFigureCount + 0.5) - 0.5 * fontLegend.Height)
                                intCounter = intCounter + 1
                            End If
                        End If
                    Next
                    For intCounterNext = 0 To arlFigures.Count - 1
                        If arlFigures(intCounterNext).LegendShow = True Then
                            If intCounter Mod iMaxFigureCount = 0 Then
                                intXAxisX = intXLabelPosX + intMaxLenForLegend * (intCounter / iMaxFigureCount)
                                intXAxisY = intXLabelPosY
                            End If
                            ' The figure sample is centred in the symbol strip between 10 pixels
                            ' and intFigureSizeW, using its height for both offsets, and the name
                            ' follows at the strip's end.
                            arlFigures(intCounterNext).DrawFigure(objGraphics, intXAxisX + 10 + (0.5 * (intFigureSizeW - 10)) - 0.5 * arlFigures(intCounterNext).figuresize.height, intXAxisY + intXAxisLabelHeight * (intCounter Mod iMaxFigureCount + 0.5) - 0.5 * arlFigures(intCounterNext).figuresize.height)
                            objGraphics.DrawString(arlFigures(intCounterNext).Name, fontLegend, LegendBrush, intXAxisX + intFigureSizeW, intXAxisY + intXAxisLabelHeight * (intCounter Mod iMaxFigureCount + 0.5) - 0.5 * fontLegend.Height)
                            intCounter = intCounter + 1
                        End If
                    Next
                End If
            End If

            '3---Write MemoryStream To Image and to PictureBox.Image
            Dim stmChartData As New System.IO.MemoryStream
            ' The bitmap is encoded as JPEG into a memory stream and decoded back as the picture's
            ' background; the picture box is then sized to the whole bitmap, legend included.
            objBitmap.Save(stmChartData, ImageFormat.Jpeg)
            picLineChart.BackgroundImage = Image.FromStream(stmChartData)
            If bolShowLegend Then
                picLineChart.Width = intChartWidth + 10 + intLegendWidth + 20
            Else
                picLineChart.Width = intChartWidth
            End If
            picLineChart.Height = intChartHeight
            stmChartData = Nothing
        Catch ex As Exception
            ' Any exception raised while drawing ends here with a message box, and the rest of the
            ' draw is skipped.
            MsgBox("Draw Chart Error！")
        End Try
    End Sub

    ''' <summary>
    ''' Repaints the existing bitmap from the Locations stored by the last DrawChart instead of
    ''' recomputing positions, so markers stay where that draw put them even if values or ranges
    ''' changed; DrawChart must have run first. Unlike DrawChart it centres the title across the
    ''' full width, labels only the Y extremes and the first and last X lines, draws no legend,
    ''' joins points only for the straight and stair-step styles, and clears and shows only the
    ''' chart width.
    ''' </summary>
    Public Sub RefreshChart()
        Dim tmpDataPoint As DataPoint
        Dim tmpDataGroup As DataGroup
        Dim tmpLineChart As Line
        Dim tmpFigure As Figure
        Dim p As Pen

        Dim intCounter As Integer
        Dim intTitleHeight As Integer
        Dim intYAxisWidth As Integer
        Dim intYAxisHeight As Integer
        Dim dataX, dataY, dataX1, dataY1 As Single
        Dim intXAxisX, intXAxisY As Single
        Dim intYAxisX, intYAxisY As Integer
        Dim intXAxisWidth As Single = 0
        Dim intXAxisHeight As Single = 0
        Dim tmpoldpointX, tmpoldpointY As Single
        Dim XAxisUnitGap As Double
        Dim XAxisValueCount As Single
        Dim YAxisValueCounter As Single
        Dim YAxisValueCount As Double
        Dim ItemRectangleF As RectangleF
        Dim XAxisLabelRectangle, YAxisLabelRectangle As RectangleF
        Dim SolidBrushBLUE As New SolidBrush(Color.Blue)
        Dim SolidBrushBLACK As New SolidBrush(Color.Black)
        Dim ListDeviceBrush As StringFormat = New StringFormat()
        Dim intChartAreaHeight As Integer = 0
        Dim intChartAreaWidth As Integer = 0
        Dim stmChartData As MemoryStream

        '1 Draw X & Y Axis Line
        Try
            'Draw Background
            objGraphics.FillRectangle(New SolidBrush(Color.White), 0, 0, intChartWidth, intChartHeight)
            intTitleHeight = fontTitle.Height
            intChartAreaHeight = intChartHeight - intXLabelHeight - intTitleHeight - 25 - intXVerticleLabelHeight
            intChartAreaWidth = intChartWidth - intYLabelWidth - intLimitLabelWidth - intRightSpace

            intYAxisWidth = intYLabelWidth + 5
            intYAxisHeight = intTitleHeight + 15
            intYAxisX = intYLabelWidth + 5
            intYAxisY = intYAxisHeight + intChartAreaHeight
            ' Y value step per band; the top label here uses two fixed decimals and the bottom one
            ' the plain DisplayFrom text.
            YAxisValueCounter = CSng(CSng(dreYAxis.DisplayTo - dreYAxis.DisplayFrom) / CSng(intNoOfIntervalInYAxis))

            YAxisValueCount = intChartAreaHeight / intNoOfIntervalInYAxis

            ' X value step per column, rounded by CInt; after a DrawChart the column count equals
            ' the range width, so this is normally 1.
            XAxisValueCount = CInt((dreXAxis.DisplayTo - dreXAxis.DisplayFrom) / intNoOfIntervalInXAxis)


            XAxisUnitGap = intChartAreaWidth / intNoOfIntervalInXAxis
            ' The title box spans the full chart width here, not just the plot.
            ItemRectangleF = New RectangleF(0, 0, intChartWidth, intTitleHeight)

            'Draw Chart Title
            ListDeviceBrush.Alignment = StringAlignment.Center
            ListDeviceBrush.LineAlignment = StringAlignment.Center
            objGraphics.DrawString(strTitle, fontTitle, SolidBrushBLUE, ItemRectangleF, ListDeviceBrush)

            '1 Draw Y Axis Title
            ListDeviceBrush.Alignment = StringAlignment.Center
            ListDeviceBrush.LineAlignment = StringAlignment.Center
            ListDeviceBrush.FormatFlags = StringFormatFlags.DirectionVertical
            YAxisLabelRectangle = New RectangleF(intYAxisX - intYLabelWidth, intYAxisY - intChartAreaHeight, 20, intChartAreaHeight)
            objGraphics.DrawString(strYAxisTitle, fontYTitle, SolidBrushBLACK, YAxisLabelRectangle, ListDeviceBrush)

            '-----------
            'Draw X Axis Title
            ListDeviceBrush.FormatFlags = CType(0, StringFormatFlags)
            YAxisLabelRectangle = New RectangleF(intYAxisX, intYAxisY + 5, intChartAreaWidth, 20)
            objGraphics.DrawString(strXAxisTitle, fontYTitle, SolidBrushBLACK, YAxisLabelRectangle, ListDeviceBrush)


            '2 Draw Y Axis Label, the matain axis value obtain from Y Axis Display Range property
            ListDeviceBrush.Alignment = StringAlignment.Far
            ListDeviceBrush.LineAlignment = StringAlignment.Far
            ListDeviceBrush.FormatFlags = CType(0, StringFormatFlags)
            YAxisLabelRectangle = New RectangleF(intyaxisx - 55, intyaxisy - 15, 50, 20)
            objGraphics.DrawString(dreYAxis.DisplayFrom, fontYLabel, SolidBrushBLACK, YAxisLabelRectangle, ListDeviceBrush)

            ' Y labels here show only the extremes, whatever ShowYAxisValue and YAxisValueSetting
            ' say.
            For intCounter = 1 To intNoOfIntervalInYAxis
                If intCounter = intNoOfIntervalInYAxis Then
                    YAxisLabelRectangle = New RectangleF(intyaxisx - 55, intyaxisy - YAxisValueCount * intCounter - 15, 50, 20)
                    objGraphics.DrawString(Format(dreYAxis.DisplayFrom + YAxisValueCounter * intCounter, "0.00"), fontYLabel, SolidBrushBLACK, YAxisLabelRectangle, ListDeviceBrush)
                End If
                objGraphics.DrawLine(New Pen(ColorTranslator.FromWin32(intGridColor)), intYAxisX, CInt(intYAxisY - YAxisValueCount * intCounter), intYAxisX + intChartAreaWidth + intRightSpace, CInt(intYAxisY - YAxisValueCount * intCounter))
            Next


            '3 Draw X - Y Axis Label
            ListDeviceBrush.Alignment = StringAlignment.Near
            ListDeviceBrush.LineAlignment = StringAlignment.Near
            ListDeviceBrush.FormatFlags = CType(0, StringFormatFlags)
            funSort()

            For intCounter = 0 To intNoOfIntervalInXAxis
                intXAxisWidth = intYAxisX + intCounter * XAxisUnitGap
                intXAxisHeight = intYAxisY + 10
                If intCounter = 0 Or intCounter = intNoOfIntervalInXAxis Then
                    ' X labels here start at the grid line in a 40-pixel box, left-aligned,
                    ' instead of being centred on it.
                    XAxisLabelRectangle = New RectangleF(intXAxisWidth, intYAxisY + 2, 40, 10)
                    objGraphics.DrawString(dreXAxis.DisplayFrom + XAxisValueCount * intCounter, fontXLabel, SolidBrushBLACK, XAxisLabelRectangle, ListDeviceBrush)
                End If
                objGraphics.DrawLine(New Pen(ColorTranslator.FromWin32(intGridColor)), intXAxisWidth, intYAxisY, intXAxisWidth, intYAxisY - intChartAreaHeight)
            Next
            '4 Draw X - Y Axis Label
            funDrawSeparateLines(intYAxisX, intYAxisY, intChartAreaHeight, XAxisValueCount, XAxisUnitGap, YAxisValueCounter, YAxisValueCount)
            'Draw Y & X Axis Line
            'Left Line
            objGraphics.DrawLine(New Pen(Color.Black, 2), intYAxisWidth, intYAxisHeight, intYAxisX, intYAxisY)
            'Bottom Line
            objGraphics.DrawLine(New Pen(Color.Black, 2), intYAxisX, intYAxisY, intYAxisX + intChartAreaWidth + intRightSpace, intYAxisY)
            'Right Line
            objGraphics.DrawLine(New Pen(Color.Black, 2), intYAxisX + intChartAreaWidth + intRightSpace, intYAxisY, intYAxisX + intChartAreaWidth + intRightSpace, intYAxisHeight)
            'Top Line
            objGraphics.DrawLine(New Pen(Color.Black, 2), intYAxisWidth, intYAxisHeight, intYAxisWidth + intChartAreaWidth + intRightSpace, intYAxisHeight)
            ' Separators and horizontal sets get the same drawing order as in DrawChart, with the
            ' X step taken from XAxisValueCount.
            funDrawHorizontalLines(intYAxisX, intYAxisY, intChartAreaWidth, intChartAreaHeight, XAxisValueCount, XAxisUnitGap, YAxisValueCounter, YAxisValueCount)

            '4 Draw Chart Data Point
            tmpLineChart = Nothing
            ' Every group takes the regular path here; only the DrawLine and DrawStairStep styles
            ' get connecting lines.
            For Each tmpDataGroup In arlDataGroup
                intXAxisX = intYAxisX
                intXAxisY = intYAxisHeight
                tmpoldpointX = -1
                tmpoldpointY = -1
                Dim blnFirst As Boolean = False
                tmpLineChart = tmpDataGroup.DataGroupLine
                If tmpLineChart Is Nothing Then
                    p = funGetPen()
                Else
                    p = funGetPen(tmpLineChart.LinePattern, tmpLineChart.Color, tmpLineChart.Width)
                End If
                If tmpDataGroup.Visible Then
                    Dim arlAllDataPoint As ArrayList
                    arlAllDataPoint = tmpDataGroup.GetAllDataPoints()
                    intXAxisX = 0
                    intXAxisY = 0
                    For intCounter = 0 To arlAllDataPoint.Count - 1
                        tmpDataPoint = arlAllDataPoint.Item(intCounter)
                        If tmpDataPoint.Visible And funCheckForDisplayRange(tmpDataPoint) = True Then
                            'continue drawing
                            If tmpoldpointX <> -1 Then
                                'prepare current position
                                intXAxisX = tmpDataPoint.Location.X + intFigureWidth / 2
                                ' Line endpoints come from stored top-left corners plus half of
                                ' intFigureWidth and intFigureHeight, which hold the size of the
                                ' figure handled last rather than this point's own.
                                intXAxisY = tmpDataPoint.Location.Y + intFigureHeight / 2

                                'draw the line
                                'don't draw line if there's no databoundary in between

                                If arlAllDataPoint.Item(intCounter - 1).visible = True Then

                                    If tmpDataPoint.DataBoundary = False Then

                                        If tmpLineChart.DrawStyle = Line.LineDrawStyle.DrawLine Then
                                            objGraphics.DrawLine(p, tmpoldpointX, tmpoldpointY, intXAxisX, intXAxisY)
                                        ElseIf tmpLineChart.DrawStyle = Line.LineDrawStyle.DrawStairStep Then
                                            'draw stair step line 2005/08/26
                                            dataX = tmpoldpointX
                                            dataY = tmpoldpointY
                                            dataX1 = tmpoldpointX + ((intXAxisX - tmpoldpointX) / 2)
                                            dataY1 = tmpoldpointY
                                            objGraphics.DrawLine(p, dataX, dataY, dataX1, dataY1)
                                            dataX = dataX1
                                            dataY = dataY1
                                            dataY1 = intXAxisY
                                            objGraphics.DrawLine(p, dataX, dataY, dataX1, dataY1)
                                            dataY = dataY1
                                            dataX1 = intXAxisX
                                            dataY1 = intXAxisY
                                            objGraphics.DrawLine(p, dataX, dataY, dataX1, dataY1)
                                        End If


                                    End If

                                    'draw the point
                                    'we didn't draw point before if we didn't draw line
                                    tmpFigure = funGetFigureForDataPoint(tmpDataGroup, CType(arlAllDataPoint.Item(intCounter - 1), DataPoint))
                                    intFigureWidth = tmpFigure.FigureSize.Width
                                    intFigureHeight = tmpFigure.FigureSize.Height
                                    ' The previous marker is redrawn at its stored corner, over
                                    ' the line just drawn.
                                    tmpoldpointX = arlAllDataPoint.Item(intCounter - 1).Location.X
                                    tmpoldpointY = arlAllDataPoint.Item(intCounter - 1).Location.Y

                                    tmpFigure.DrawFigure(objGraphics, tmpoldpointX, tmpoldpointY, 0)
                                    funCheckForAnnotatedExcludedFlagged(arlAllDataPoint.Item(intCounter - 1), objGraphics, tmpoldpointX, tmpoldpointY, tmpFigure)
                                    funWriteString(objGraphics, tmpoldpointX, tmpoldpointY, arlAllDataPoint.Item(intCounter - 1))
                                    If arlAllDataPoint.Item(intCounter - 1).DataBoundary = True Then
                                        funDrawLine(objGraphics, DataBoundaryLine, tmpoldpointX, intYAxisY, tmpoldpointX, intYAxisY - intChartAreaHeight)

                                    End If
                                End If

                                'prepare for next drawing
                                tmpoldpointX = intXAxisX
                                tmpoldpointY = intXAxisY

                                'draw current point on screen
                                'use for drawing current line with different color
                                tmpFigure = funGetFigureForDataPoint(tmpDataGroup, tmpDataPoint)
                                intFigureWidth = tmpFigure.FigureSize.Width
                                intFigureHeight = tmpFigure.FigureSize.Height
                                intXAxisX = tmpDataPoint.Location.X
                                intXAxisY = tmpDataPoint.Location.Y
                                ' As in DrawChart, the current marker is drawn now only when no
                                ' later iteration will redraw it.
                                If intCounter = arlAllDataPoint.Count - 1 OrElse tmpDataPoint.XAxisValue = dreXAxis.DisplayTo OrElse arlAllDataPoint.Item(intCounter + 1).Visible = False Then

                                    tmpFigure.DrawFigure(objGraphics, intXAxisX, intXAxisY, 0)
                                    funCheckForAnnotatedExcludedFlagged(tmpDataPoint, objGraphics, intXAxisX, intXAxisY, tmpFigure)
                                    funWriteString(objGraphics, intXAxisX, intXAxisY, tmpDataPoint)

                                    If tmpDataPoint.DataBoundary = True Then
                                        funDrawLine(objGraphics, DataBoundaryLine, intXAxisX, intYAxisY, intXAxisX, intYAxisY - intChartAreaHeight)

                                    End If

                                End If
                            Else
                                ' The first placed point of the group is only remembered as
                                ' the start of the next line. It is drawn now only if no
                                ' point follows it or the next one is hidden.
                                intXAxisX = tmpDataPoint.Location.X + intFigureWidth / 2
                                intXAxisY = tmpDataPoint.Location.Y + intFigureHeight / 2
                                tmpoldpointX = intXAxisX
                                tmpoldpointY = intXAxisY
                                ' OrElse stops the look-ahead from reading past the end of the
                                ' list.
                                If intCounter = arlAllDataPoint.Count - 1 OrElse arlAllDataPoint.Item(intCounter + 1).Visible = False Then
                                    tmpFigure = funGetFigureForDataPoint(tmpDataGroup, tmpDataPoint)
                                    intFigureWidth = tmpFigure.FigureSize.Width
                                    intFigureHeight = tmpFigure.FigureSize.Height
                                    intXAxisX = tmpDataPoint.Location.X
                                    intXAxisY = tmpDataPoint.Location.Y

                                    tmpFigure.DrawFigure(objGraphics, intXAxisX, intXAxisY, 0)
                                    funCheckForAnnotatedExcludedFlagged(tmpDataPoint, objGraphics, intXAxisX, intXAxisY, tmpFigure)
                                    funWriteString(objGraphics, intXAxisX, intXAxisY, tmpDataPoint)

                                    If tmpDataPoint.DataBoundary = True Then
                                        funDrawLine(objGraphics, DataBoundaryLine, intXAxisX, intYAxisY, intXAxisX, intYAxisY - intChartAreaHeight)

                                    End If
                                End If

                            End If
                        End If
                    Next

                    ' Extends to the right edge as DrawChart does, starting from the last marker's
                    ' stored corner.
                    If tmpDataGroup.DrawExtendedToEdge = True Then
                        If intXAxisX = 0 And blnFirst = False Then
                            If arlAllDataPoint.Count > 0 Then
                                tmpDataPoint = arlAllDataPoint(arlAllDataPoint.Count - 1)
                                intXAxisX = intYAxisX
                                intXAxisY = tmpDataPoint.YAxisValue
                                intXAxisY = intYAxisY - ((intXAxisY - dreYAxis.DisplayFrom) / (dreYAxis.DisplayTo - dreYAxis.DisplayFrom)) * intChartAreaHeight
                            End If
                        Else
                            intXAxisX = intXAxisX + intFigureWidth
                            intXAxisY = intXAxisY + intFigureHeight / 2
                        End If
                        objGraphics.DrawLine(p, intXAxisX, intXAxisY, intYAxisX + intChartAreaWidth + intRightSpace, intXAxisY)
                    End If

                End If
            Next


            '3---Write MemoryStream To Image and to PictureBox.Image
            stmChartData = New MemoryStream
            objBitmap.Save(stmChartData, ImageFormat.Jpeg)
            picLineChart.BackgroundImage = Image.FromStream(stmChartData)
            ' Only the chart width is shown, so any legend DrawChart painted is cut off by the
            ' picture box.
            picLineChart.Width = intChartWidth
            picLineChart.Height = intChartHeight
            stmChartData = Nothing
        Catch ex As Exception
            MsgBox("Refresh Chart Error！")
        End Try
    End Sub

    ''' <summary>
    ''' Computes and stores marker Locations with DrawChart's mapping but draws nothing. Positions
    ''' are held in Integer variables, so each pixel value is rounded on assignment. It leaves
    ''' intXVerticleLabelHeight out of the plot height and applies neither YAxisBound nor the
    ''' mid-step offset; a first point gets a Location here only in a one-point group, otherwise
    ''' when the next placed point treats it as the previous one.
    ''' </summary>
    Private Sub SetPointLocation()
        Dim tmpDataPoint As DataPoint
        Dim tmpDataGroup As DataGroup
        Dim tmpLineChart As Line = Nothing
        Dim tmpFigure As Figure
        Dim intCounter As Integer
        Dim intTitleHeight As Integer
        Dim intYAxisWidth As Integer
        Dim intYAxisHeight As Integer
        Dim intXAxisX, intXAxisY, intYAxisX, intYAxisY As Integer
        Dim tmpoldpointX, tmpoldpointY As Integer
        Dim intChartAreaHeight As Integer = 0
        Dim intChartAreaWidth As Integer = 0

        Try
            intTitleHeight = fontTitle.Height
            intChartAreaHeight = intChartHeight - intXLabelHeight - intTitleHeight - 25
            intChartAreaWidth = intChartWidth - intYLabelWidth - intLimitLabelWidth - intRightSpace
            intYAxisWidth = intYLabelWidth + 5
            intYAxisHeight = intTitleHeight + 15
            intYAxisX = intYLabelWidth + 5
            intYAxisY = intYAxisHeight + intChartAreaHeight

            '4 Draw Chart Data Point
            For Each tmpDataGroup In arlDataGroup
                intXAxisX = intYAxisX
                intXAxisY = intYAxisHeight
                tmpoldpointX = -1
                tmpoldpointY = -1
                Dim blnFirst As Boolean = False
                tmpLineChart = tmpDataGroup.DataGroupLine
                If tmpDataGroup.Visible Then
                    Dim arlAllDataPoint As ArrayList
                    arlAllDataPoint = tmpDataGroup.GetAllDataPoints()
                    intXAxisX = 0
                    intXAxisY = 0
                    For intCounter = 0 To arlAllDataPoint.Count - 1
                        tmpDataPoint = arlAllDataPoint.Item(intCounter)
                        If tmpDataPoint.Visible And funCheckForDisplayRange(tmpDataPoint) = True Then
                            'continue drawing
                            If tmpoldpointX <> -1 Then
                                intXAxisX = tmpDataPoint.XAxisValue
                                intXAxisY = tmpDataPoint.YAxisValue


                                intXAxisX = intYAxisX + ((intXAxisX - dreXAxis.DisplayFrom) / (dreXAxis.DisplayTo - dreXAxis.DisplayFrom)) * intChartAreaWidth
                                intXAxisY = intyaxisy - ((intXAxisY - dreYAxis.DisplayFrom) / (dreYAxis.DisplayTo - dreYAxis.DisplayFrom)) * intChartAreaHeight
                                'draw the point
                                'we didn't draw point before if we didn't draw line
                                If arlAllDataPoint.Item(intCounter - 1).visible = True Then


                                    tmpFigure = funGetFigureForDataPoint(tmpDataGroup, CType(arlAllDataPoint.Item(intCounter - 1), DataPoint))
                                    intFigureWidth = tmpFigure.FigureSize.Width
                                    intFigureHeight = tmpFigure.FigureSize.Height
                                    ' The previous point's centre becomes its top-left corner
                                    ' using its own figure size, as in DrawChart.
                                    tmpoldpointX = tmpoldpointX - intFigureWidth / 2
                                    tmpoldpointY = tmpoldpointY - intFigureHeight / 2
                                    arlAllDataPoint.Item(intCounter - 1).Location = New Point(tmpoldpointX, tmpoldpointY)
                                    tmpDataGroup.SetDataPoint(arlAllDataPoint.Item(intCounter - 1).Index, arlAllDataPoint.Item(intCounter - 1))


                                End If

                                'prepare for next drawing
                                tmpoldpointX = intXAxisX
                                tmpoldpointY = intXAxisY

                                'draw current point on screen
                                'use for drawing current line with different color
                                tmpFigure = funGetFigureForDataPoint(tmpDataGroup, tmpDataPoint)
                                intFigureWidth = tmpFigure.FigureSize.Width
                                intFigureHeight = tmpFigure.FigureSize.Height
                                intXAxisX = intXAxisX - intFigureWidth / 2
                                intXAxisY = intXAxisY - intFigureHeight / 2
                                tmpDataPoint.Location = New Point(intXAxisX, intXAxisY)
                                tmpDataGroup.SetDataPoint(tmpDataPoint.Index, tmpDataPoint)

                            Else
                                intXAxisX = tmpDataPoint.XAxisValue

                                intXAxisY = tmpDataPoint.YAxisValue
                                intXAxisX = intYAxisX + ((intXAxisX - dreXAxis.DisplayFrom) / (dreXAxis.DisplayTo - dreXAxis.DisplayFrom)) * intChartAreaWidth
                                intXAxisY = intyaxisy - ((intXAxisY - dreYAxis.DisplayFrom) / (dreYAxis.DisplayTo - dreYAxis.DisplayFrom)) * intChartAreaHeight

                                tmpoldpointX = intXAxisX
                                tmpoldpointY = intXAxisY
                                If arlAllDataPoint.Count = 1 Then
                                    tmpFigure = funGetFigureForDataPoint(tmpDataGroup, tmpDataPoint)
                                    intFigureWidth = tmpFigure.FigureSize.Width
                                    intFigureHeight = tmpFigure.FigureSize.Height
                                    intXAxisX = intXAxisX - intFigureWidth / 2
                                    intXAxisY = intXAxisY - intFigureHeight / 2
                                    tmpDataPoint.Location = New Point(intXAxisX, intXAxisY)
                                    tmpDataGroup.SetDataPoint(tmpDataPoint.Index, tmpDataPoint)
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            MsgBox("Set Point Location Error！")
        End Try
    End Sub

    ''' <summary>
    ''' Clears every clicked point: a white figure with SelectedFigure's shape and the point's size
    ''' is painted over it to hide the selection marker, then the point's own figure and remaining
    ''' overlays are redrawn with Selected already False. Anything else under the white figure, such
    ''' as line segments, is covered too. The bitmap is not re-encoded here, so the picture changes
    ''' only when a caller such as the click handler publishes it.
    ''' </summary>
    Public Sub UnSelectAll()
        Dim tmpDataPoint As DataPoint
        Dim tmpDataGroup As DataGroup
        Dim tmpDataPointLocation As DataPoint
        Dim tmpFigure As Figure
        Dim intxaxisx, intxaxisy As Integer
        Dim tmpFigure2 As New Figure(Color.White.ToArgb, Color.White.ToArgb, 2, SelectedFigure.Shape)

        ' Needs at least one group when a point is selected. Figures are looked up through the
        ' first group, so a point without its own FigureName gets that group's figure.
        If arlClickedDataPoints.Count = 0 Then Exit Sub
        tmpDataGroup = arlDataGroup(0)
        For Each tmpDataPoint In arlClickedDataPoints
            tmpDataPointLocation = tmpDataPoint
            intXAxisX = tmpDataPointLocation.Location.X
            intxaxisy = tmpDataPointLocation.Location.Y
            tmpFigure = funGetFigureForDataPoint(tmpDataGroup, tmpDataPointLocation)
            If tmpDataPointLocation.Selected = True Then
                ' The white figure takes the point's own figure size so it covers the selection
                ' marker, which was drawn at that same size.
                tmpFigure2.FigureSize = New Size(tmpFigure.FigureSize.Width, tmpFigure.FigureSize.Height)
                tmpFigure2.DrawFigure(objGraphics, intXAxisX, intxaxisy, 0)
                tmpFigure.DrawFigure(objGraphics, intXAxisX, intxaxisy, 0)
                tmpDataPoint.Selected = False
                funCheckForAnnotatedExcludedFlagged(tmpDataPointLocation, objGraphics, intXAxisX, intxaxisy, tmpFigure)
            End If
            tmpFigure = Nothing
        Next
        arlClickedDataPoints.Clear()
        tmpFigure2 = Nothing
    End Sub

    ''' <summary>
    ''' DataGroupIndex is a position in the group list, not a group Index, and DataPointIndex goes
    ''' to the group's GetDataPoint. Status overlays are drawn first and ApplyFigure last, so the
    ''' new figure covers them; the point's FigureName is not changed, so the next DrawChart or
    ''' RefreshChart shows its usual figure again. The result is published to the picture box at
    ''' once.
    ''' </summary>
    Public Sub ChangeDataPointFigure(ByVal DataGroupIndex As Integer, ByVal DataPointIndex As Integer, ByVal ApplyFigure As Figure)
        Dim tmpDataGroup As DataGroup
        Dim tmpDataPoint As DataPoint
        Dim tmpDataPointLocation As DataPoint
        Dim tmpFigure As Figure
        Dim intxaxisx, intxaxisy As Integer

        tmpDataGroup = arlDataGroup(DataGroupIndex)
        tmpDataPoint = tmpDataGroup.GetDataPoint(DataPointIndex)

        tmpDataPointLocation = tmpDataPoint
        intXAxisX = tmpDataPointLocation.Location.X
        intxaxisy = tmpDataPointLocation.Location.Y
        tmpFigure = funGetFigureForDataPoint(tmpDataGroup, tmpDataPointLocation)

        funCheckForAnnotatedExcludedFlagged(tmpDataPointLocation, objGraphics, intXAxisX, intxaxisy, tmpFigure)

        ApplyFigure.DrawFigure(objGraphics, intXAxisX, intxaxisy, 0)

        '写ＰＩＣ到ＢＭＰ
        Dim stmChartData As New System.IO.MemoryStream
        objBitmap.Save(stmChartData, ImageFormat.Jpeg)
        '内存流到图片
        picLineChart.BackgroundImage = Image.FromStream(stmChartData)
        stmChartData = Nothing

    End Sub

    ''' <summary>
    ''' Repaints one point's own figure and overlays at its stored Location and publishes the
    ''' bitmap; DataGroupIndex is a list position, as in ChangeDataPointFigure.
    ''' </summary>
    Public Sub DrawPoint(ByVal DataGroupIndex As Integer, ByVal DataPointIndex As Integer)
        Dim tmpDataGroup As DataGroup
        Dim tmpDataPoint As DataPoint
        Dim tmpDataPointLocation As DataPoint
        Dim tmpFigure As Figure
        Dim intxaxisx, intxaxisy As Integer

        tmpDataGroup = arlDataGroup(DataGroupIndex)
        tmpDataPoint = tmpDataGroup.GetDataPoint(DataPointIndex)

        tmpDataPointLocation = tmpDataPoint
        intXAxisX = tmpDataPointLocation.Location.X
        intxaxisy = tmpDataPointLocation.Location.Y
        tmpFigure = funGetFigureForDataPoint(tmpDataGroup, tmpDataPointLocation)
        tmpFigure.DrawFigure(objGraphics, intXAxisX, intxaxisy, 0)

        funCheckForAnnotatedExcludedFlagged(tmpDataPointLocation, objGraphics, intXAxisX, intxaxisy, tmpFigure)

        '写ＰＩＣ到ＢＭＰ
        Dim stmChartData As New System.IO.MemoryStream
        objBitmap.Save(stmChartData, ImageFormat.Jpeg)
        '内存流到图片
        picLineChart.BackgroundImage = Image.FromStream(stmChartData)
        stmChartData = Nothing
    End Sub

#End Region

#Region " Private Function "
    ''' <summary>
    ''' Builds a range over all visible groups for X or Y, chosen by the strings X and Y. The range
    ''' starts at 0 to 0 and only widens, so it always contains 0, and values pass through an
    ''' Integer, so they are rounded.
    ''' </summary>
    Private Function funSetDisplayRange(ByVal strTemp As String) As Object
        Dim tmpDataPoint As DataPoint
        Dim tmpDataGroup As DataGroup
        Dim dreDisplayRange As New DisplayRange
        Dim intValue As Integer
        dreDisplayRange.DisplayFrom = 0
        dreDisplayRange.DisplayTo = 0
        For Each tmpDataGroup In arlDataGroup
            If tmpDataGroup.Visible Then
                For Each tmpDataPoint In tmpDataGroup.GetAllDataPoints
                    If tmpDataPoint.Visible Then
                        If strTemp.Equals("Y") Then intValue = tmpDataPoint.YAxisValue
                        If strTemp.Equals("X") Then intValue = tmpDataPoint.XAxisValue
                    End If
                    If dreDisplayRange.DisplayFrom > intValue Then dreDisplayRange.DisplayFrom = intValue
                    If dreDisplayRange.DisplayTo < intValue Then dreDisplayRange.DisplayTo = intValue
                Next
            End If
        Next
        Return dreDisplayRange
    End Function

    ''' <summary>
    ''' Inclusive test on X only; a Y value outside the Y range still counts as in range.
    ''' </summary>
    Private Function funCheckForDisplayRange(ByVal dptTemp As DataPoint) As Boolean
        If dptTemp.XAxisValue >= dreXAxis.DisplayFrom And dptTemp.XAxisValue <= dreXAxis.DisplayTo Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Draws a point's trimmed FigureString starting at the marker corner's X, raised by the font's
    ''' Size plus 2 pixels; blank or whitespace-only text draws nothing.
    ''' </summary>
    Private Sub funWriteString(ByRef objGraphics As Graphics, ByVal intX As Integer, ByVal intY As Integer, ByVal dptTemp As DataPoint)
        Dim SolidBrushBLACK As New SolidBrush(Color.Black)
        If Trim(dptTemp.FigureString) <> "" Then
            objGraphics.DrawString(Trim(dptTemp.FigureString), dptTemp.FontForFigureString, SolidBrushBLACK, intX, intY - dptTemp.FontForFigureString.Size - 2)
        End If
    End Sub

    ''' <summary>
    ''' Builds a pen from the Line settings through funGetPen and draws one segment with it.
    ''' </summary>
    Private Sub funDrawLine(ByRef objGraphics As Graphics, ByVal InputLine As Line, ByVal intStartX As Integer, ByVal intStartY As Integer, ByVal intEndX As Integer, ByVal intEndY As Integer)
        Dim p As Pen
        p = funGetPen(InputLine.LinePattern, InputLine.Color, InputLine.Width)
        objGraphics.DrawLine(p, intStartX, intStartY, intEndX, intEndY)
    End Sub

    ''' <summary>
    ''' Status overlays are painted in a fixed order, Annotated, Flagged, Excluded, Isolated,
    ''' Selected, NotWorking, so later ones cover earlier ones at the same spot. Each shared status
    ''' figure is first resized to the point's own figure; since the legend is drawn after the
    ''' series, legend samples of these figures show the size last set here.
    ''' </summary>
    Private Sub funCheckForAnnotatedExcludedFlagged(ByVal dptTemp As DataPoint, ByRef objGraphics As Graphics, ByVal intX As Integer, ByVal intY As Integer, ByVal tmpFigure As Figure)
        If dptTemp.Annotated = True Then
            AnnotatedFigure.FigureSize = New Size(tmpFigure.FigureSize.Width, tmpFigure.FigureSize.Height)
            AnnotatedFigure.DrawFigure(objGraphics, intX, intY, 0)
        End If
        If dptTemp.Flagged = True Then
            FlaggedFigure.FigureSize = New Size(tmpFigure.FigureSize.Width, tmpFigure.FigureSize.Height)
            FlaggedFigure.DrawFigure(objGraphics, intX, intY, 0)
        End If
        If dptTemp.Excluded = True Then
            ExcludedFigure.FigureSize = New Size(tmpFigure.FigureSize.Width, tmpFigure.FigureSize.Height)
            ExcludedFigure.DrawFigure(objGraphics, intX, intY, 0)
        End If
        If dptTemp.Isolated = True Then
            IsolatedFigure.FigureSize = New Size(tmpFigure.FigureSize.Width, tmpFigure.FigureSize.Height)
            IsolatedFigure.DrawFigure(objGraphics, intX, intY, 0)
        End If

        'Add Selected Checking
        If dptTemp.Selected = True Then
            SelectedFigure.FigureSize = New Size(tmpFigure.FigureSize.Width, tmpFigure.FigureSize.Height)
            SelectedFigure.DrawFigure(objGraphics, intX, intY, 0)
        End If
        'Add NotWorking Checking
        If dptTemp.NotWorking = True Then
            NotWorkingFigure.FigureSize = New Size(tmpFigure.FigureSize.Width, tmpFigure.FigureSize.Height)
            NotWorkingFigure.DrawFigure(objGraphics, intX, intY, 0)
        End If
    End Sub

    ''' <summary>
    ''' Expects a sender whose Name has at least three underscore-separated parts, the second a
    ''' group Index and the third a point index; parts that are not numbers make the conversion
    ''' throw. It shows the point's values and stored Location in a message box.
    ''' </summary>
    Protected Sub ClickedDataPoint(ByVal objSender As Object, ByVal e As EventArgs)
        Dim intDataGroupIdx, intDataPointIdx As Integer
        Dim tmpDataGroup As DataGroup
        Dim tmpDataPoint As DataPoint
        Dim strTmp() As String
        strTmp = Split(objSender.Name, "_")
        intDataGroupIdx = strTmp(1)
        intDataPointIdx = strTmp(2)
        tmpDataGroup = GetDataGroup(intDataGroupIdx)
        tmpDataPoint = tmpDataGroup.GetDataPoint(intDataPointIdx)
        MsgBox(" DataGroup = " & tmpDataGroup.DataGroupName & ";  X Axis = " & tmpDataPoint.XAxisValue & " ; YAxis = " & tmpDataPoint.YAxisValue & " x = " & tmpDataPoint.Location.X & " y = " & tmpDataPoint.Location.Y)
    End Sub

    ''' <summary>
    ''' Color.FromArgb reads the color as a packed ARGB integer, so its top byte is the alpha.
    ''' Values from Color.ToArgb carry full opacity, and 0 (no colour set) draws opaque black.
    ''' </summary>
    Private Function funGetPen(Optional ByVal lineStyle As Line.LineStyle = Line.LineStyle.DataGroupLineSolid, Optional ByVal intColor As Integer = 0, Optional ByVal intWidth As Single = 1) As Pen
        Dim p As Pen
        If intColor = 0 Then
            intColor = Color.Black.ToArgb
        End If

        p = New Pen(Color.FromArgb(1 * intColor))
        p.Width = intWidth

        ' Only the dash and dot styles are special: dot maps to DashDotDot and every other style
        ' to a solid line.
        If lineStyle = Line.LineStyle.DataGroupLineDash Then
            p.DashStyle = Drawing2D.DashStyle.Dash
        ElseIf lineStyle = Line.LineStyle.DataGroupLineDot Then
            p.DashStyle = Drawing2D.DashStyle.DashDotDot
        Else
            p.DashStyle = Drawing2D.DashStyle.Solid
        End If
        Return p
    End Function

    ''' <summary>
    ''' A point's own FigureName wins over its group's; an empty name compares equal to Nothing in
    ''' VB string comparison, so it also falls back. An unregistered name yields a new default
    ''' Figure, created fresh on each call.
    ''' </summary>
    Private Function funGetFigureForDataPoint(ByVal dtgTemp As DataGroup, ByVal dptTemp As DataPoint) As Object
        Dim tmpFigure As Figure
        Dim strFigureName As String
        If dptTemp.FigureName = Nothing Then
            strFigureName = dtgTemp.FigureName
        Else
            strFigureName = dptTemp.FigureName
        End If
        tmpFigure = GetFigure(strFigureName)
        If tmpFigure Is Nothing Then tmpFigure = New Figure
        Return tmpFigure
    End Function

    ''' <summary>
    ''' Only records the position; the Click event that follows uses it for hit testing.
    ''' </summary>
    Private Sub picLineChart_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLineChart.MouseDown
        intMousePosX = e.X
        intMousePosY = e.Y
    End Sub

    ''' <summary>
    ''' In NoneMode clicks do nothing. Otherwise the hit test may paint the selection marker into
    ''' the bitmap, which is republished whether or not anything was hit. funCheckForDataPointClick
    ''' returns Nothing when nothing is hit, and Nothing &lt;&gt; "" is False in VB, so that case
    ''' raises ChartClicked.
    ''' </summary>
    Private Sub picLineChart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picLineChart.Click
        If intSelectionMode = SelectedModeOptionType.NoneMode Then
            Exit Sub
        End If
        Dim strTmp As String
        strTmp = funCheckForDataPointClick()
        Dim stmChartData As New System.IO.MemoryStream
        objBitmap.Save(stmChartData, ImageFormat.Jpeg)
        picLineChart.BackgroundImage = Image.FromStream(stmChartData)
        stmChartData = Nothing
        If strTmp <> "" Then
            RaiseEvent DataPointClicked(sender, e, arlClickedDataPoints)
        Else
            RaiseEvent ChartClicked(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Hit test over every group and point in list order, hidden ones included, against their
    ''' stored Locations. The box is the figure rectangle widened by 1 pixel left and right and 3
    ''' pixels up and down: a 6-pixel figure at (122,218) is hit for X 121 to 129 and Y 215 to 227.
    ''' The first hit is selected, marked and returned, so overlapping points give one selection per
    ''' click.
    ''' </summary>
    Private Function funCheckForDataPointClick() As String
        Dim tmpDataPoint As DataPoint
        Dim tmpDataGroup As DataGroup
        Dim tmpDataPointPosition As Point
        Dim strDisplay As String = ""
        Dim tmpFigure As Figure
        ' Single-select mode clears earlier selections before testing, which also empties
        ' arlClickedDataPoints.
        If intSelectionMode = SelectedModeOptionType.SingleSelectMode Then
            UnSelectAll()
        End If
        For Each tmpDataGroup In arlDataGroup
            For Each tmpDataPoint In tmpDataGroup.GetAllDataPoints
                tmpDataPointPosition = tmpDataPoint.Location
                tmpFigure = funGetFigureForDataPoint(tmpDataGroup, tmpDataPoint)
                If (tmpDataPointPosition.X <= (intMousePosX + 1)) And (tmpDataPointPosition.X + tmpFigure.FigureSize.Width >= intMousePosX - 1) And (tmpDataPointPosition.Y <= (intMousePosY + 3)) And (tmpDataPointPosition.Y + tmpFigure.FigureSize.Height >= intMousePosY - 3) Then
                    If strDisplay <> "" Then strDisplay = strDisplay & Chr(13)
                    strDisplay = strDisplay & "DataPoint : " & tmpDataGroup.DataGroupName & "; XAxis Value = " & tmpDataPoint.XAxisValue & " YAxis Value = " & tmpDataPoint.YAxisValue
                    ' The same list that DataPointClicked hands out; in multi-select mode it keeps
                    ' growing until UnSelectAll.
                    arlClickedDataPoints.Add(tmpDataPoint)
                    SelectedFigure.FigureSize = New Size(tmpFigure.FigureSize.Width, tmpFigure.FigureSize.Height)
                    SelectedFigure.DrawFigure(objGraphics, tmpDataPointPosition.X, tmpDataPointPosition.Y, 0)
                    ' Selected makes later redraws paint the selection marker through the status
                    ' overlay routine.
                    tmpDataPoint.Selected = True
                    tmpFigure = Nothing
                    Return strDisplay
                End If
            Next
        Next
    End Function

    ''' <summary>
    ''' Registers four default-styled figures named Annotated, Flagged, Excluded and Isolated;
    ''' AddFigure does not check names, so running this twice adds duplicates and lookups keep the
    ''' first.
    ''' </summary>
    Private Sub funAddDefaultFigureObjects()
        Dim tmpFigure As Figure

        tmpFigure = New Figure
        tmpFigure.Name = "Annotated"
        AddFigure(tmpFigure)
        tmpFigure = Nothing

        tmpFigure = New Figure
        tmpFigure.Name = "Flagged"
        AddFigure(tmpFigure)
        tmpFigure = Nothing

        tmpFigure = New Figure
        tmpFigure.Name = "Excluded"
        AddFigure(tmpFigure)
        tmpFigure = Nothing

        tmpFigure = New Figure
        tmpFigure.Name = "Isolated"
        AddFigure(tmpFigure)
        tmpFigure = Nothing
    End Sub

    Private Sub funSwapObjects(ByVal intStart As Integer, ByVal intEnd As Integer)
        Dim tmptObject As SeparateLines
        tmptObject = arlSeparateLines(intStart)
        arlSeparateLines(intStart) = arlSeparateLines(intEnd)
        arlSeparateLines(intEnd) = tmptObject
    End Sub

    ''' <summary>
    ''' Partition step of the separator quicksort: the first element is the pivot, each later
    ''' element with a smaller X is swapped into the growing left block, and the pivot is swapped to
    ''' the block's end, whose position is returned. X values [5,2,8,1] become [1,2,5,8] with the
    ''' pivot at position 2. The pivot X is held in an Integer, so fractional X values are compared
    ''' against a rounded pivot.
    ''' </summary>
    Private Function funPartition(ByVal intLow As Integer, ByVal inthigh As Integer) As Integer
        Dim intIndex As Integer
        Dim i As Integer
        intIndex = intLow
        Dim tmpSeparateLine As SeparateLines
        tmpSeparateLine = arlSeparateLines.Item(intLow)
        Dim intStartValue As Integer
        intStartValue = tmpSeparateLine.XAxisValue
        For i = intLow To inthigh
            If arlSeparateLines.Item(i).XAxisValue < intStartValue Then
                intIndex = intIndex + 1
                funSwapObjects(intIndex, i)
            End If
        Next
        funSwapObjects(intLow, intIndex)
        Return intIndex
    End Function

    ''' <summary>
    ''' Recursive quicksort over positions intLow to inthigh; ranges of one element or less,
    ''' including an empty list's 0 to -1, return at once.
    ''' </summary>
    Private Sub funQuickSort(ByVal intLow As Integer, ByVal inthigh As Integer)
        Dim intIndex As Integer
        If intLow < inthigh Then
            intIndex = funPartition(intLow, inthigh)
            funQuickSort(intLow, intIndex - 1)
            funQuickSort(intIndex + 1, inthigh)
        End If
    End Sub

    ''' <summary>
    ''' Sorts all separators ascending by X; called for its effect alone.
    ''' </summary>
    Private Function funSort()
        funQuickSort(0, arlSeparateLines.Count - 1)
    End Function

    ''' <summary>
    ''' Hands the current range objects to frmDisplayRange, waits for the modal dialog to close,
    ''' redraws the whole chart and then raises FinishAxisSetting with the range fields.
    ''' </summary>
    Public Sub mnuDisplayRange_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuDisplayRange.Click
        Dim frmTemp As New frmDisplayRange
        frmTemp.dreXAxis = dreXAxis
        frmTemp.dreYAxis = dreYAxis
        frmTemp.ShowDialog()
        frmTemp.Dispose()
        DrawChart()
        RaiseEvent FinishAxisSetting(sender, e, dreXAxis, dreYAxis)
    End Sub

    ''' <summary>
    ''' Draws each visible horizontal set as a polyline or stair line between its points, which must
    ''' be in ascending X order for the start and end search to work; values map to pixels as (value
    ''' - from) times pixels per value step. It finds the first point at or after DisplayFrom and
    ''' the last at or before DisplayTo, covers ranges lying wholly before, after or between points
    ''' with one flat line, then draws segments and the end title. An exception stops all remaining
    ''' sets.
    ''' </summary>
    Private Sub funDrawHorizontalLines(ByVal intXAxisX As Integer, ByVal intXAxisY As Integer, ByVal intChartAreaWidth As Integer, ByVal intChartAreaHeight As Integer, ByVal intXAxisIntervalValue As Single, ByVal intXAxisIntervalWidth As Single, ByVal intYAxisIntervalValue As Single, ByVal intYAxisIntervalHeight As Single)
        Dim i, j As Integer
        Dim intCount As Single
        Dim tmpHLs As HorizontalLines
        Dim tmpTotal As Integer
        Dim tmpHL As HorizontalLine
        Dim p As Pen
        Dim intStart, intEnd As Integer
        Dim VLineX, VLineY As Single
        Dim VLinePreX As Single = 0
        Dim VLinePreY As Single = 0
        Dim SolidBrushBLUE As New SolidBrush(Color.Blue)
        Dim ListDeviceBrush As StringFormat = New StringFormat()
        Dim XAxisLabelRectangle As RectangleF
        Dim X1, Y1, x2, y2 As Single
        Try

            ListDeviceBrush.Alignment = StringAlignment.Near
            ListDeviceBrush.LineAlignment = StringAlignment.Near
            ListDeviceBrush.FormatFlags = CType(0, StringFormatFlags)
            For i = 0 To arlHorizontalLines.Count - 1
                'Draw Horizontal Line if exist
                tmpHLs = arlHorizontalLines(i)
                tmpTotal = tmpHLs.NumberOfHorizontalLine
                p = funGetPen(tmpHLs.LineStyle, tmpHLs.BorderColor, tmpHLs.Width)
                ' Sets that are hidden or have no points are skipped.
                If tmpHLs.Visible = True And tmpTotal > 0 Then
                    intStart = -1
                    intEnd = -1
                    For j = 0 To tmpTotal - 1
                        'check start & end point
                        tmpHL = tmpHLs.GetHorizontalLine(j)
                        ' Start search: a point exactly at DisplayFrom, or the first point past it
                        ' if that point is still within DisplayTo, becomes the start.
                        If tmpHL.XAxisValue = dreXAxis.DisplayFrom Then
                            intStart = j
                            Exit For
                        ElseIf tmpHL.XAxisValue > dreXAxis.DisplayFrom Then
                            ' The first point past DisplayFrom is also past DisplayTo, so the
                            ' visible range lies before the first point or between two points; one
                            ' flat line across the plot is drawn at the level in force, the first
                            ' point's when it is first and the set extends to the edge, otherwise
                            ' the previous point's, and the set is finished.
                            If tmpHL.XAxisValue > dreXAxis.DisplayTo Then
                                'Line Chart Draw Width Set
                                If j = 0 Then
                                    'start point not exist in left area
                                    If tmpHLs.DrawExtendedToEdge = True And tmpHL.Visible = True Then
                                        VLinePreY = (tmpHLs.GetHorizontalLine(j).YAxisValue - dreYAxis.DisplayFrom) * (intYAxisIntervalHeight / intYAxisIntervalValue)
                                        objGraphics.DrawLine(p, intXAxisX, intXAxisY - VLinePreY, intXAxisX + intChartAreaWidth + intRightSpace, intXAxisY - VLinePreY)
                                    End If
                                ElseIf tmpHLs.DrawStyle = HorizontalLines.LineDrawStyle.DrawLine Then
                                    If tmpHLs.GetHorizontalLine(j - 1).Visible = True And tmpHLs.Visible = True Then
                                        VLineX = (tmpHLs.GetHorizontalLine(j - 1).YAxisValue - dreYAxis.DisplayFrom) * (intYAxisIntervalHeight / intYAxisIntervalValue)
                                        VLinePreY = (tmpHL.YAxisValue - dreYAxis.DisplayFrom) * (intYAxisIntervalHeight / intYAxisIntervalValue)
                                        objGraphics.DrawLine(p, intXAxisX, intXAxisY - VLineX, intXAxisX + intChartAreaWidth + intRightSpace, intXAxisY - VLineX)
                                    End If
                                ElseIf tmpHLs.DrawStyle = HorizontalLines.LineDrawStyle.DrawStairStep Then
                                    If tmpHLs.GetHorizontalLine(j - 1).Visible = True Then
                                        VLinePreY = (tmpHLs.GetHorizontalLine(j - 1).YAxisValue - dreYAxis.DisplayFrom) * (intYAxisIntervalHeight / intYAxisIntervalValue)
                                        objGraphics.DrawLine(p, intXAxisX, intXAxisY - VLinePreY, intXAxisX + intChartAreaWidth + intRightSpace, intXAxisY - VLinePreY)
                                    End If
                                End If

                                GoTo GOCONTINUE
                            Else
                                intStart = j
                                Exit For
                            End If
                        ElseIf j = tmpTotal - 1 Then
                            'start point only at last point
                            If tmpHLs.DrawExtendedToEdge = True And tmpHL.Visible = True Then
                                ' Every point lies before DisplayFrom: the last level is drawn
                                ' across the plot when the set extends to the edge, and the set is
                                ' finished.
                                VLinePreY = (tmpHL.YAxisValue - dreYAxis.DisplayFrom) * (intYAxisIntervalHeight / intYAxisIntervalValue)
                                objGraphics.DrawLine(p, intXAxisX, intXAxisY - VLinePreY, intXAxisX + intChartAreaWidth + intRightSpace, intXAxisY - VLinePreY)

                            End If
                            GoTo GOCONTINUE
                        End If
                    Next
                    If intStart <> -1 Then

                        tmpHL = tmpHLs.GetHorizontalLine(tmpTotal - 1)
                        ' An end search is needed only when the last point lies past DisplayTo:
                        ' the end is the point at DisplayTo, or else the one just before the first
                        ' point past it; otherwise the last point is the end.
                        If tmpHL.XAxisValue > dreXAxis.DisplayTo Then
                            For j = 0 To tmpTotal - 1
                                'check start & end point
                                tmpHL = tmpHLs.GetHorizontalLine(j)
                                If tmpHL.XAxisValue = dreXAxis.DisplayTo Then
                                    intEnd = j
                                ElseIf tmpHL.XAxisValue > dreXAxis.DisplayTo Then
                                    If j = 0 Then
                                        GoTo GOCONTINUE
                                    Else
                                        intEnd = j - 1
                                        Exit For

                                    End If
                                End If
                            Next
                        Else 'last horizontal line < display range
                            intEnd = tmpTotal - 1
                        End If
                    End If
                    ' A missing start or end throws, which the outer handler turns into a message
                    ' box, also stopping the remaining sets.
                    If intStart = -1 Or intEnd = -1 Then
                        Throw New System.Exception("LineChart.DLL:DrawChart Error!")
                    End If
                    VLineX = -1
                    VLineY = -1
                    ' intCount is pixels per X unit, and stair-step level changes happen half a
                    ' unit before each point. With 25 pixels per unit, DisplayFrom 1 and a point
                    ' at X 6, the point sits 125 pixels right of the axis and its level starts at
                    ' 112.5.
                    intCount = intXAxisIntervalWidth / intXAxisIntervalValue
                    For j = intStart To intEnd
                        tmpHL = tmpHLs.GetHorizontalLine(j)
                        VLinePreX = (tmpHL.XAxisValue - dreXAxis.DisplayFrom) * (intXAxisIntervalWidth / intXAxisIntervalValue)
                        VLinePreY = (tmpHL.YAxisValue - dreYAxis.DisplayFrom) * (intYAxisIntervalHeight / intYAxisIntervalValue)
                        ' The set's first point never has a predecessor, so an extended set draws
                        ' a flat lead-in from the left axis to it at its own level.
                        If j = 0 Then
                            If tmpHL.Visible = True And tmpHLs.DrawExtendedToEdge = True Then
                                objGraphics.DrawLine(p, intXAxisX, intXAxisY - VLinePreY, intXAxisX + VLinePreX, intXAxisY - VLinePreY)
                            End If
                        ElseIf j = intStart Then

                            ' A later start point follows a point left of DisplayFrom: the stair
                            ' style draws that point's level from the axis to half a unit before
                            ' the start, then the start's level up to the start; the straight
                            ' style draws a slanted line from the axis at the earlier level to the
                            ' start point. Nothing is drawn when the start sits exactly at
                            ' DisplayFrom.
                            If tmpHLs.DrawStyle = HorizontalLines.LineDrawStyle.DrawStairStep Then
                                If tmpHL.XAxisValue > dreXAxis.DisplayFrom Then
                                    If tmpHLs.GetHorizontalLine(j - 1).Visible = True Then
                                        X1 = intXAxisX
                                        Y1 = intXAxisY - (tmpHLs.GetHorizontalLine(j - 1).YAxisValue - dreYAxis.DisplayFrom) * (intYAxisIntervalHeight / intYAxisIntervalValue)
                                        x2 = intXAxisX + VLinePreX - (intCount / 2)
                                        y2 = Y1
                                        objGraphics.DrawLine(p, X1, Y1, x2, y2) ' 太早,要画一部分
                                    End If
                                    If tmpHL.Visible = True Then
                                        X1 = intXAxisX + VLinePreX - (intCount / 2)
                                        Y1 = intXAxisY - VLinePreY
                                        x2 = intXAxisX + VLinePreX
                                        y2 = Y1
                                        objGraphics.DrawLine(p, X1, Y1, x2, y2)
                                    End If
                                End If
                            ElseIf tmpHLs.DrawStyle = HorizontalLines.LineDrawStyle.DrawLine Then
                                If tmpHL.Visible = True And tmpHL.XAxisValue > dreXAxis.DisplayFrom Then
                                    X1 = intXAxisX
                                    Y1 = intXAxisY - (tmpHLs.GetHorizontalLine(j - 1).YAxisValue - dreYAxis.DisplayFrom) * (intYAxisIntervalHeight / intYAxisIntervalValue)
                                    objGraphics.DrawLine(p, X1, Y1, intXAxisX + VLinePreX, intXAxisY - VLinePreY)
                                End If
                            End If

                        Else
                            'Check & Draw Stair Step Line
                            If tmpHLs.DrawStyle = HorizontalLines.LineDrawStyle.DrawStairStep Then
                                ' The stair style draws only horizontal pieces: the previous level
                                ' up to half a unit before this point and this point's level from
                                ' there to the point, with no vertical connector.
                                If tmpHLs.GetHorizontalLine(j - 1).Visible = True Then
                                    X1 = intXAxisX + VLineX
                                    Y1 = intXAxisY - VLineY

                                    x2 = intXAxisX + VLinePreX - (intCount / 2)
                                    y2 = Y1
                                    objGraphics.DrawLine(p, X1, Y1, x2, y2)
                                End If
                                If tmpHL.Visible = True Then
                                    X1 = intXAxisX + VLinePreX - (intCount / 2)
                                    Y1 = intXAxisY - VLinePreY
                                    x2 = intXAxisX + VLinePreX
                                    y2 = Y1
                                    objGraphics.DrawLine(p, X1, Y1, x2, y2)
                                End If
                            ElseIf tmpHLs.DrawStyle = HorizontalLines.LineDrawStyle.DrawLine Then
                                If tmpHL.Visible = True Then
                                    If j = intStart Then
                                        X1 = intXAxisX
                                        Y1 = intXAxisY - (tmpHLs.GetHorizontalLine(j - 1).YAxisValue - dreYAxis.DisplayFrom) * (intYAxisIntervalHeight / intYAxisIntervalValue)
                                        objGraphics.DrawLine(p, X1, Y1, intXAxisX + VLinePreX, intXAxisY - VLinePreY)
                                    Else
                                        objGraphics.DrawLine(p, intXAxisX + VLineX, intXAxisY - VLineY, intXAxisX + VLinePreX, intXAxisY - VLinePreY)
                                    End If
                                End If
                            End If

                        End If
                        ' At the end point an extended set runs flat to the right edge with its
                        ' title in the right margin, 40 pixels further right when TitleShift is
                        ' set; otherwise the title sits just right of the point. The title shows
                        ' the set's Title plus the end Y value with up to four decimals.
                        If j = intEnd And tmpHL.Visible = True Then
                            If tmpHLs.DrawExtendedToEdge = True Then
                                objGraphics.DrawLine(p, intXAxisX + VLinePreX, intXAxisY - VLinePreY, intXAxisX + intChartAreaWidth + intRightSpace, intXAxisY - VLinePreY)
                                XAxisLabelRectangle = New RectangleF(intXAxisX + intChartAreaWidth + intRightSpace + 5, intXAxisY - VLinePreY - 5, intLimitLabelWidth, 20)
                                If tmpHLs.TitleShift = True Then XAxisLabelRectangle = New RectangleF(intXAxisX + intChartAreaWidth + intRightSpace + 45, intXAxisY - VLinePreY - 5, intLimitLabelWidth, 20) Else XAxisLabelRectangle = New RectangleF(intXAxisX + intChartAreaWidth + intRightSpace + 5, intXAxisY - VLinePreY - 5, intLimitLabelWidth, 20)
                            Else
                                XAxisLabelRectangle = New RectangleF(intXAxisX + VLinePreX + 5, intXAxisY - VLinePreY - 5, intLimitLabelWidth, 20)
                            End If
                            If tmpHLs.TitleVisible = True Then objGraphics.DrawString(tmpHLs.Title & " " & Format(tmpHL.YAxisValue, "0.####"), fontYLabel, SolidBrushBLUE, XAxisLabelRectangle, ListDeviceBrush)
                        End If
                        ' The current point becomes the previous one for the next segment.
                        VLineX = VLinePreX
                        VLineY = VLinePreY
                    Next
                End If
' GoTo jumps land here to move on to the next set.
GOCONTINUE:
            Next
        Catch exp As Exception
            MsgBox("LineChart.DLL:Draw Horizontal Lines Error!")
        End Try
    End Sub

    ''' <summary>
    ''' Draws a vertical separator for each line with DisplayFrom &lt; X &lt;= DisplayTo, half a
    ''' column left of its X, midway between the positions of X - 1 and X. With 25 pixels per unit
    ''' and DisplayFrom 1, X = 5 falls 87.5 pixels right of the axis. A separator exactly at
    ''' DisplayFrom is not drawn, and an exception stops the rest.
    ''' </summary>
    Private Sub funDrawSeparateLines(ByVal intXAxisX As Integer, ByVal intXAxisY As Integer, ByVal intChartAreaHeight As Integer, ByVal intXAxisIntervalValue As Single, ByVal intXAxisIntervalWidth As Single, ByVal intYAxisIntervalValue As Single, ByVal intYAxisIntervalHeight As Single)
        Dim i As Integer
        Dim tmpSeparateLines As SeparateLines
        Dim p As Pen
        Dim intcurrentpos As Single = 0
        Try
            For i = 0 To arlSeparateLines.Count - 1
                tmpSeparateLines = arlSeparateLines.Item(i)
                If tmpSeparateLines.XAxisValue > dreXAxis.DisplayFrom And tmpSeparateLines.XAxisValue <= dreXAxis.DisplayTo Then
                    p = funGetPen(tmpSeparateLines.LineStyle, tmpSeparateLines.BorderColor, tmpSeparateLines.Width)
                    intcurrentpos = (tmpSeparateLines.XAxisValue - dreXAxis.DisplayFrom) * (intXAxisIntervalWidth / intXAxisIntervalValue)
                    intcurrentpos = intcurrentpos - intXAxisIntervalWidth / intXAxisIntervalValue / 2
                    objGraphics.DrawLine(p, intXAxisX + intcurrentpos, intXAxisY, intXAxisX + intcurrentpos, intXAxisY - intChartAreaHeight)
                End If

            Next
        Catch exp As Exception
            MsgBox("LineChart.DLL:Draw Separate Lines Error!")
        End Try
    End Sub
#End Region

#Region " Updated Event "

    ''' <summary>
    ''' Resizing does not redraw; since DrawChart stored the derived width and height, a later
    ''' DrawChart keeps the old size unless ChartWidth and ChartHeight are reset to zero.
    ''' </summary>
    Private Sub ZenvotoLineChartControl_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged

    End Sub

    Private Sub ZenvotoLineChartControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

#End Region

    Private Sub picLineChart_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles picLineChart.LocationChanged

        ' Passes the picture box's new position out, which lets a host follow scrolling done
        ' through ChartLocation.
        RaiseEvent ChartScroll(sender, e, picLineChart.Location.X, picLineChart.Location.Y)
    End Sub
End Class
