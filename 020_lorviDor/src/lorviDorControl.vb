' Renders statistical charts inside a Windows Forms user control. It draws a vertical bar, Pareto
' or histogram chart with DrawChart, a horizontal bar chart with an optional sideways normal curve
' with DrawBarChart, and a box plot with DrawBaxPlotChart. Callers set the property-backed fields,
' add Bar or Box objects, optionally call sort, then call a draw method. Each draw filters the
' added items into colBars or colBoxes, lays out the chart in pixels, paints it with GDI+ onto a
' bitmap, saves that as JPEG to a memory stream and shows it in picBarChart. DrawChart also lays a
' transparent UltraLabel over every visible bar, so a click reaches ClickedBar, which updates
' selection and raises BarClicked; DrawBarChart and DrawBaxPlotChart need XAxisDisplayRange and
' YAxisDisplayRange set first. Draws write back into shared fields such as ChartWidth, BarWidth,
' BarAreaHeight and the title font, so one draw can change the layout of the next.
Imports System.Drawing.Drawing2D
Imports System.IO
Imports Infragistics.Win.Misc

Partial Public Class lorviDorControl

    ''' <summary>
    ''' InitializeComponent builds the designer part of the control, which must exist before any
    ''' draw method touches picBarChart.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Event Procedure"
    ''' <summary>
    ''' Occurs when the bar has been clicked 
    ''' </summary>
    Public Event BarClicked(ByVal sender As Object, ByVal e As System.EventArgs, _
                 ByVal ClickedBar As Bar)

    ''' <summary>
    ''' Occurs when the chart has been clicked (not including Ultra Label)
    ''' </summary>
    Public Event BarChartClicked(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Occurs when the box has been clicked 
    ''' </summary>
    Public Event BoxClicked(ByVal sender As Object, ByVal e As System.EventArgs, _
                 ByVal ClickedBox As Box)

    ''' <summary>
    ''' Occurs when the box chart has been clicked
    ''' </summary>
    Public Event BoxChartClicked(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region

#Region "Data types"
    ''' <summary>
    ''' Controls click behaviour. SelectNone makes AddLabelsToChart add no click labels,
    ''' SelectUnique clears every other selection before the clicked bar is toggled, and SelectMulti
    ''' toggles only the clicked bar.
    ''' </summary>
    Public Enum SelectionModeDataType As Integer
        SelectNone = 0
        SelectUnique = 1
        SelectMulti = 2
    End Enum

    ''' <summary>
    ''' Read only by sort, which always sorts ascending by SortValue and then reverses the list for
    ''' SortDesc, so SortNone and SortAsc give the same order once sort is called.
    ''' </summary>
    Public Enum SortTypeDataType As Integer
        SortNone = 0
        SortDesc = 1
        SortAsc = 2
    End Enum

    ''' <summary>
    ''' Chooses what DrawChart writes under each bar: the bar Name or TextX, either level in a box
    ''' below the bar or rotated to read upwards; ShowNone writes nothing. The two vertical kinds
    ''' also reserve space under the axis from the length of the longest string.
    ''' </summary>
    Public Enum XAxisLableTypeDataType As Integer
        ShowNone = 0
        ShowBarName = 1
        ShowBarNameVerticle = 2
        ShowBarTextX = 3
        ShowBarTextXVerticle = 4
    End Enum
#End Region

    ''' <summary>
    ''' Sentinel for "no value". Add replaces a SortValue equal to it with the bar value, DrawChart
    ''' prints N/A for statistics equal to it, and the Cp, Cpk, Pp and Ppk strings are compared with
    ''' "-999" in the same way to print ∞.
    ''' </summary>
    Public Const defInteger As Integer = -999

#Region "Histogram Parameter"
    ''' <summary>
    ''' Colors are kept as Win32 integers built by RGB and turned into Color values with
    ''' ColorTranslator.FromWin32 only when DrawChart paints.
    ''' </summary>
    Private intBackColor As Integer = RGB(255, 255, 255)
    Private intBorderColor As Integer = RGB(0, 0, 0)
    ''' <summary>
    ''' Only DrawChart uses this, for its grid lines; the horizontal bar chart and the box plot draw
    ''' light gray grids.
    ''' </summary>
    Private intGridColor As Integer = RGB(204, 204, 204)
    ''' <summary>
    ''' YFrom above zero together with YTo above YFrom makes GetBarsToDisplay and GetBoxesToDisplay
    ''' drop items outside the range. DrawChart also starts its Y axis at YFrom, and it raises the
    ''' axis top to YTo when YTo exceeds the tallest bar.
    ''' </summary>
    Private dblYFrom As Double = 0.0
    Private dblYTo As Double = 0.0
    ''' <summary>
    ''' These are Decimal despite the prefix. dblHMean centres the process normal curve, the Mean
    ''' line and the ±3SD values; decHNormalMean centres the sigma normal curve.
    ''' </summary>
    Private dblHMean, decHNormalMean As Decimal
    ''' <summary>
    ''' Standard deviation of the process curve. A value of zero or less leaves that curve out, and
    ''' defInteger prints N/A for StdDev, +3SD and -3SD.
    ''' </summary>
    Private decHStdDev As Decimal
    Private decHCpkVariance, decHNormalStdDev, decHCa As Decimal
    ''' <summary>
    ''' Held as text and printed as given, so the caller formats them; "-999" is printed as ∞.
    ''' </summary>
    Private decHCpk, decHCp, decHPp, decHPpk As String
    Private decHSkew As Decimal
    Private decHKurtosis As Decimal
    ''' <summary>
    ''' Specification values as text. An empty value means unset, which prints N/A in the header and
    ''' draws no line. A non-empty value must convert to a number, because DrawChart converts it to
    ''' place its dashed line.
    ''' </summary>
    Private strHUS As String = ""
    Private blnHUSVisible As Boolean = True
    Private strHLS As String = ""
    Private blnHLSVisible As Boolean = True
    Private strHTarget As String = ""
    Private blnHTargetVisible As Boolean = True
    ''' <summary>
    ''' Recomputed by every draw as the sum of the visible bar values, scaled by intYRatio in
    ''' DrawChart. It scales the normal curves and divides the out-of-spec count.
    ''' </summary>
    Private decHDataCount As Decimal
    ''' <summary>
    ''' The value range that the histogram bar area spans from left to right. Specification lines,
    ''' the mean line and the normal curves are placed by it, so HistogramMax must differ from
    ''' HistogramMin.
    ''' </summary>
    Private dblHMax As Decimal
    Private dblHMin As Decimal
    ''' <summary>
    ''' Printed only, as the Max, Min and DataRange lines of the statistics column.
    ''' </summary>
    Private decHDataMax As Decimal
    Private decHDataMin As Decimal
    Private decHGroupRange As Decimal
    ''' <summary>
    ''' decHNormalP is printed as the estimated out-of-spec probability. decHPValue is printed as
    ''' one minus its value, with an Accept or NotAccept decision.
    ''' </summary>
    Private decHNormalP As Decimal
    Private decHPValue As Decimal

    ''' <summary>
    ''' Out-of-spec count, which DrawChart prints divided by decHDataCount.
    ''' </summary>
    Private decHP As Decimal
    Private strHQCItem As String
    ''' <summary>
    ''' Names of statistics and curves to hide, matched exactly by ArrayList.Contains, for example
    ''' "Mean", "Cpk", "ProcessNormal" or "SigmaNormal".
    ''' </summary>
    Private arrHParameter As New ArrayList
#End Region

#Region "Chart Parameter"
    Private dblBarFrom As Double
    Private dblBarTo As Double
    ''' <summary>
    ''' DrawChart adds both spaces to the bar area width and shifts the bars right by intLeftSpace.
    ''' DrawBarChart and DrawBaxPlotChart subtract both from the plotting width, and their rotated Y
    ''' title starts at intLeftSpace.
    ''' </summary>
    Private intLeftSpace As Integer = 0, intRightSpace As Integer = 0

    ''' <summary>
    ''' DrawChart draws a vertical grid line after every intBarInterval-th bar through (i + 1) Mod
    ''' intBarInterval, so it must not be zero; a value of 3 puts a line after bars 3, 6, 9 and so
    ''' on.
    ''' </summary>
    Private intBarInterval As Integer = 1
    Private bolShowVerticalLine As Boolean = True, bolShowHorizontalLine As Boolean = True, strXTitle As String, strYTitle As String, strTitle As String
    Private bolShowBarValue As Boolean = True, bolShowBarName As Boolean = True, bolDisplayLegend As Boolean = True, bolLegendUnique As Boolean = True
    Private bolHistogram As Boolean = False, strLegendTitle As String
    Private bolVisible As Boolean
    ''' <summary>
    ''' For DrawChart these are minimum sizes that grow to the computed size. DrawBarChart and
    ''' DrawBaxPlotChart use them as the exact bitmap size.
    ''' </summary>
    Private intHeight As Integer = 350, intWidth As Integer = 400, intLeft As Integer, intTop As Integer, strName As String

    Private intSelectionMode As SelectionModeDataType = SelectionModeDataType.SelectUnique
    ''' <summary>
    ''' intIntervalNumber is the number of Y intervals in DrawChart and divides the axis span, so it
    ''' must be above zero.
    ''' </summary>
    Private intSortType As Integer = 0, bolShowCumulativeCurve As Boolean = False, bolShowCumulativeValue As Boolean = False, intIntervalNumber As Integer = 10
    ''' <summary>
    ''' intBarWidth and intGapBetweenBars set DrawChart's pixel layout, and DrawBaxPlotChart
    ''' overwrites intBarWidth with its box width. intYRatio multiplies every bar value in
    ''' DrawChart, and the Y labels divide it back out.
    ''' </summary>
    Private intGapBetweenBars As Integer = 0, intBarWidth As Integer = 10, intBarAreaHeight As Integer = 200, intYRatio As Integer = 1
    ''' <summary>
    ''' A .NET custom format string for DrawChart's Y labels; "0" rounds the labels to whole
    ''' numbers.
    ''' </summary>
    Private strYFormat As String = "0", strYUnit As String = ""
    Private estSortType As SortTypeDataType, estXAxisLableType As XAxisLableTypeDataType = XAxisLableTypeDataType.ShowBarName
    ''' <summary>
    ''' colActualBars keeps every added bar in added or sorted order. colBars is rebuilt from it by
    ''' GetBarsToDisplay before each draw, and it is the list that DrawChart paints and that
    ''' ClickedBar indexes.
    ''' </summary>
    Private colActualBars As New ArrayList, colBars As New ArrayList
    ''' <summary>
    ''' DrawBarChart and DrawBaxPlotChart set intYLabelWidth and intXLabelHeight to zero when the
    ''' matching value flag is off. They stay zero for later draws until the properties are set
    ''' again.
    ''' </summary>
    Private intYLabelWidth As Integer = 30, intXLabelHeight As Integer = 5, intXVerticleLabelHeight As Integer = 30, intYHorizontalLabelWidth As Integer = 30
    ''' <summary>
    ''' Display ranges for DrawBarChart and DrawBaxPlotChart; their DisplayFrom and DisplayTo bound
    ''' the axes and the interval counts.
    ''' </summary>
    Private dreXAxis, dreYAxis As DisplayRangeBarChart, intNoOfIntervalInYAxis As Integer = 10, intNoOfIntervalInXAxis As Integer = 1
    Private intBottomSpace As Integer = 0, intTopSpace As Integer = 0, intTitleToChartSpace As Integer = 0
    Private bolYAxisValue As Boolean = False, bolXAxisValue As Boolean = False
    ''' <summary>
    ''' intChartAreaRightSpace is empty width at the right of DrawBarChart's plotting area, filled
    ''' with extra grid columns. DrawBarChart sets it to zero when a bar value exceeds the X display
    ''' range.
    ''' </summary>
    Private bolAddCurve As Boolean = True, intChartAreaRightSpace As Integer = 0
    ''' <summary>
    ''' Gradient ends for DrawBarChart's bars and for the upper half of each box plot box.
    ''' </summary>
    Private ColorBarStartColor As System.Drawing.Color = System.Drawing.Color.White, ColorBarEndColor As System.Drawing.Color = System.Drawing.Color.Blue
    Private intXLabeltoChartDistence As Integer = 4, intYLabeltoChartDistence As Integer = 4
    Private ColorCurveColor As System.Drawing.Color = System.Drawing.Color.Blue
    ''' <summary>
    ''' Apply to the horizontal bar chart and the box plot. isXAxisShowVertical rotates the X
    ''' labels, and isXAxisShowFromAndTo writes the range ends at the first and last column.
    ''' </summary>
    Private isXAxisShowVertical As Boolean = False
    Private isXAxisShowFromAndTo As Boolean = False
    ''' <summary>
    ''' When blnXStart is set, DrawChart leaves the Text of bars before index intXStart blank and
    ''' starts the cumulative line only after bar intXStart.
    ''' </summary>
    Private blnXStart As Boolean = False
    Private intXStart As Integer = 0
    ''' <summary>
    ''' Index of the last clicked bar label, read from the label name.
    ''' </summary>
    Private intSelectedButton As Integer

    ' fonts used in the chart
    Dim fontFamilyT As New FontFamily("Arial")
    ''' <summary>
    ''' Every chart font is sized in pixels through GraphicsUnit.Pixel, so its height in the bitmap
    ''' does not depend on display resolution. DrawChart replaces fontTitle when it draws a
    ''' histogram.
    ''' </summary>
    Dim fontTitle As New Font(fontFamilyT, 18, FontStyle.Bold Or FontStyle.Italic Or FontStyle.Underline, GraphicsUnit.Pixel)
    Dim fontTitle12 As New Font(fontFamilyT, 12, FontStyle.Bold, GraphicsUnit.Pixel)
    Dim fontFamilyL As New FontFamily("Verdana")
    Dim fontLegend As New Font(fontFamilyL, 10, FontStyle.Regular, GraphicsUnit.Pixel)
    Dim fontXTitleF As New FontFamily("Verdana")
    Dim fontXTitle As New Font(fontXTitleF, 15, FontStyle.Bold, GraphicsUnit.Pixel)
    Dim fontXTitle12 As New Font(fontXTitleF, 12, FontStyle.Bold, GraphicsUnit.Pixel)
    Dim fontXLabelF As New FontFamily("Arial")
    Dim fontXLabel As New Font(fontXLabelF, 10, FontStyle.Regular, GraphicsUnit.Pixel)
    Dim fontYTitleF As New FontFamily("Verdana")
    Dim fontYTitle As New Font(fontYTitleF, 15, FontStyle.Bold, GraphicsUnit.Pixel)
    Dim fontYTitle12 As New Font(fontYTitleF, 12, FontStyle.Bold, GraphicsUnit.Pixel)
    Dim fontYLabelF As New FontFamily("Arial")
    Dim fontYLabel As New Font(fontYLabelF, 10, FontStyle.Regular, GraphicsUnit.Pixel)
    Dim fontYLabel9 As New Font(fontYLabelF, 9, FontStyle.Regular, GraphicsUnit.Pixel)
    Dim fontYLabelUnitF As New FontFamily("Arial")
    Dim fontYLabelUnit As New Font(fontYLabelUnitF, 10, FontStyle.Regular, GraphicsUnit.Pixel)
    Dim fontPLabelF As New FontFamily("Arial")
    Dim fontPLabel As New Font(fontPLabelF, 8, FontStyle.Regular, GraphicsUnit.Pixel)

    ' box plot
    Private colActualBoxes As New ArrayList, colBoxes As New ArrayList
    ''' <summary>
    ''' The lower part of each box, from Q1 to the median, uses these colors.
    ''' </summary>
    Private ColorBarStartColor2 As System.Drawing.Color = System.Drawing.Color.White, ColorBarEndColor2 As System.Drawing.Color = System.Drawing.Color.Red
    ''' <summary>
    ''' Fractions of one X interval, Double despite the prefix. The whisker caps reach
    ''' intLineLengthRatio intervals either side of the box centre, and the box spans
    ''' intBoxLengthRatio intervals either side.
    ''' </summary>
    Private intLineLengthRatio As Double = 0.7, intBoxLengthRatio As Double = 0.8, boolBoxplotAddPoint As Boolean = False
    ''' <summary>
    ''' DatePointValue holds the raw points of all boxes one after another. intSampleSize holds
    ''' running counts that split those points into boxes when BoxplotAddPoint is set.
    ''' </summary>
    Private DatePointValue As New BoxplotDataPoint(Nothing)
    Private intSampleSize As New BoxplotDataPoint(Nothing)
    ''' <summary>
    ''' Grid switches used only by the box plot.
    ''' </summary>
    Private boolShowXGridLine As Boolean = True
    Private boolShowYGridLine As Boolean = True
#End Region

#Region "General Barchart Properties"

    ''' <summary>
    ''' Gets or sets the background color of the chart.
    ''' </summary>
    Public Property BackGroundColor() As Integer
        Get
            Return intBackColor
        End Get
        Set(ByVal Value As Integer)
            intBackColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or set the border color of bar.
    ''' </summary>
    Public Property BarBorderColor() As Integer
        Get
            Return intBorderColor
        End Get
        Set(ByVal Value As Integer)
            intBorderColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the color of the grid.
    ''' </summary>
    Public Property GridColor() As Long
        Get
            Return intGridColor
        End Get
        Set(ByVal Value As Long)
            ' The Long value is stored in an Integer field, so a value outside the Integer range
            ' raises an OverflowException here.
            intGridColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the value of start point to display
    ''' </summary>
    Public Property YFrom() As Double
        Get
            Return dblYFrom
        End Get
        Set(ByVal Value As Double)
            ' Besides setting the Y axis base, a value above zero switches on range filtering when
            ' YTo is larger.
            dblYFrom = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the value of end point to display
    ''' </summary>
    Public Property YTo() As Double
        Get
            Return dblYTo
        End Get
        Set(ByVal Value As Double)
            ' Matters for filtering only when it exceeds YFrom; DrawChart also uses it as the
            ' lowest allowed axis top.
            dblYTo = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the range of values to evaluate
    ''' </summary>
    ''' <value>Double</value>
    Public Property BarFrom() As Double
        Get
            Return dblBarFrom
        End Get
        Set(ByVal Value As Double)
            dblBarFrom = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the range of values to evaluate
    ''' </summary>
    ''' <value>Double</value>
    Public Property BarTo() As Double
        Get
            Return dblBarTo
        End Get
        Set(ByVal Value As Double)
            dblBarTo = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set number of space to the left before draw chart
    ''' </summary>
    ''' <value>Integer</value>
    Public Property LeftSpace() As Integer
        Get
            Return intLeftSpace
        End Get
        Set(ByVal Value As Integer)
            intLeftSpace = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the number of space to the right after the end of chart
    ''' </summary>
    ''' <value>Integer</value>
    Public Property RightSpace() As Integer
        Get
            Return intRightSpace
        End Get
        Set(ByVal Value As Integer)
            intRightSpace = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the space between the X axis and bottom border
    ''' </summary>
    Public Property BottomSpace() As Integer
        Get
            Return intBottomSpace
        End Get
        Set(ByVal Value As Integer)
            intBottomSpace = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the spaces between the top border and Y axis
    ''' </summary>
    Public Property TopSpace() As Integer
        Get
            Return intTopSpace
        End Get
        Set(ByVal Value As Integer)
            intTopSpace = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the space between title and chart area
    ''' </summary>
    Public Property TitleToChartSpace() As Integer
        Get
            Return intTitleToChartSpace
        End Get
        Set(ByVal Value As Integer)
            intTitleToChartSpace = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the interval of the display vertical line.
    ''' </summary>
    Public Property BarInterval() As Integer
        Get
            Return intBarInterval
        End Get
        Set(ByVal Value As Integer)
            ' A value of zero makes DrawChart's Mod raise a DivideByZeroException when vertical
            ' lines are shown.
            intBarInterval = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the indicator to show the cumulative curve of Pareto chart.
    ''' </summary>
    Public Property ShowCumulativeCurve() As Boolean
        Get
            Return bolShowCumulativeCurve
        End Get
        Set(ByVal Value As Boolean)
            bolShowCumulativeCurve = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the indicator to show the cumulative values of Pareto chart.
    ''' </summary>
    Public Property ShowCumulativeValue() As Boolean
        Get
            Return bolShowCumulativeValue
        End Get
        Set(ByVal Value As Boolean)
            bolShowCumulativeValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the indicator to show vertical lines to the chart
    ''' </summary>
    Public Property ShowVerticalLine() As Boolean
        Get
            Return bolShowVerticalLine
        End Get
        Set(ByVal Value As Boolean)
            bolShowVerticalLine = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the indicator to show horizontal lines to the chart
    ''' </summary>
    Public Property ShowHorizontalLine() As Boolean
        Get
            Return bolShowHorizontalLine
        End Get
        Set(ByVal Value As Boolean)
            bolShowHorizontalLine = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set X axis title
    ''' </summary>
    Public Property XTitle() As String
        Get
            Return strXTitle
        End Get
        Set(ByVal Value As String)
            strXTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set Y axis title
    ''' </summary>
    Public Property YTitle() As String
        Get
            Return strYTitle
        End Get
        Set(ByVal Value As String)
            strYTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set chart title
    ''' </summary>
    Public Property Title() As String
        Get
            Return strTitle
        End Get
        Set(ByVal Value As String)
            strTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the indicator to show the value of bars 
    ''' </summary>
    Public Property ShowBarValue() As Boolean
        Get
            Return bolShowBarValue
        End Get
        Set(ByVal Value As Boolean)
            bolShowBarValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the indicator to show the name of bars
    ''' </summary>
    Public Property ShowBarName() As Boolean
        Get
            Return bolShowBarName
        End Get
        Set(ByVal Value As Boolean)
            bolShowBarName = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the indicator to show the legend
    ''' </summary>
    Public Property DisplayLegend() As Boolean
        Get
            Return bolDisplayLegend
        End Get
        Set(ByVal Value As Boolean)
            bolDisplayLegend = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the indicator to show the unique names in the legend 
    ''' </summary>
    Public Property LegendUnique() As Boolean
        Get
            Return bolLegendUnique
        End Get
        Set(ByVal Value As Boolean)
            bolLegendUnique = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set legend title 
    ''' </summary>
    Public Property LegendTitle() As String
        Get
            Return strLegendTitle
        End Get
        Set(ByVal Value As String)
            strLegendTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the height of the chart
    ''' </summary>
    Public Property ChartHeight() As Integer
        Get
            Return intHeight
        End Get
        Set(ByVal Value As Integer)
            ' DrawChart raises this to its computed height when the content needs more.
            intHeight = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the width of the chart
    ''' </summary>
    Public Property ChartWidth() As Integer
        Get
            Return intWidth
        End Get
        Set(ByVal Value As Integer)
            ' DrawChart raises this to its computed width when the bars, legend and spaces need
            ' more.
            intWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set sort type of bars
    ''' </summary>
    Public Property SortType() As SortTypeDataType
        Get
            Return estSortType
        End Get
        Set(ByVal Value As SortTypeDataType)
            ' Takes effect only when sort is called, not at draw time.
            estSortType = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set indication method of bar on X axis
    ''' </summary>
    Public Property XAxisLableType() As XAxisLableTypeDataType
        Get
            Return estXAxisLableType
        End Get
        Set(ByVal Value As XAxisLableTypeDataType)
            estXAxisLableType = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the width of bar
    ''' </summary>
    Public Property BarWidth() As Integer
        Get
            Return intBarWidth
        End Get
        Set(ByVal Value As Integer)
            intBarWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the distance between bars
    ''' </summary>
    Public Property GapBetweenBars() As Integer
        Get
            Return intGapBetweenBars
        End Get
        Set(ByVal Value As Integer)
            intGapBetweenBars = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set number of intervals in chart area
    ''' </summary>
    Public Property NumberOfIntervals() As Integer
        Get
            Return intIntervalNumber
        End Get
        Set(ByVal Value As Integer)
            ' Divides the Y span in DrawChart, so it must be above zero.
            intIntervalNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the selection mode
    ''' </summary>
    Public Property SelectionMode() As SelectionModeDataType
        Get
            Return intSelectionMode
        End Get
        Set(ByVal Value As SelectionModeDataType)
            intSelectionMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the height of bar area
    ''' </summary>
    Public Property BarAreaHeight() As Integer
        Get
            Return intBarAreaHeight
        End Get
        Set(ByVal Value As Integer)
            ' DrawChart rewrites this when ChartHeight exceeds its computed height, so the next
            ' draw starts from the new value.
            intBarAreaHeight = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set y ratio of histogram
    ''' </summary>
    Public Property YRatio() As Integer
        Get
            Return intYRatio
        End Get
        Set(ByVal Value As Integer)
            ' A ratio of 2 doubles every bar height and the total, while the axis labels are
            ' divided by 2 again.
            intYRatio = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the format value of Y axis
    ''' </summary>
    Public Property YFormat() As String
        Get
            Return strYFormat
        End Get
        Set(ByVal Value As String)
            strYFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the unit of the chart
    ''' </summary>
    Public Property YUnit() As String
        Get
            Return strYUnit
        End Get
        Set(ByVal Value As String)
            strYUnit = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the indicator to show the Histogram chart
    ''' </summary>
    Public Property Histogram() As Boolean
        Get
            Return bolHistogram
        End Get
        Set(ByVal Value As Boolean)
            ' In histogram mode DrawChart rewrites each visible bar name as a four-decimal number,
            ' so the names must convert to Decimal.
            bolHistogram = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the mean of Histogram for dash line
    ''' </summary>
    Public Property HistogramMean() As Decimal
        Get
            Return dblHMean
        End Get
        Set(ByVal Value As Decimal)
            dblHMean = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the standard deviation of Histogram
    ''' </summary>
    Public Property HistogramVariance() As Decimal
        Get
            Return decHStdDev
        End Get
        Set(ByVal Value As Decimal)
            ' defInteger prints N/A for StdDev, +3SD and -3SD, and a value of zero or less hides
            ' the process curve.
            decHStdDev = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the Cpk standard deviation of Histogram
    ''' </summary>
    Public Property HistogramCpkVariance() As Decimal
        Get
            Return decHCpkVariance
        End Get
        Set(ByVal Value As Decimal)
            decHCpkVariance = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the standard deviation of the normal curve of the histogram
    ''' </summary>
    Public Property HistogramNormalVariance() As Decimal
        Get
            Return decHNormalStdDev
        End Get
        Set(ByVal Value As Decimal)
            decHNormalStdDev = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the USL of the histogram
    ''' </summary>
    Public Property HistogramUS() As String
        Get
            Return strHUS
        End Get
        Set(ByVal Value As String)
            ' When not empty, the value must convert to Decimal, because DrawChart turns it into
            ' the position of the US line.
            strHUS = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the LSL of the histogram
    ''' </summary>
    Public Property HistogramLS() As String
        Get
            Return strHLS
        End Get
        Set(ByVal Value As String)
            strHLS = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the target of the histogram for dash line
    ''' </summary>
    Public Property HistogramTarget() As String
        Get
            Return strHTarget
        End Get
        Set(ByVal Value As String)
            strHTarget = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the visibility of the LSL in the histogram header
    ''' </summary>
    Public Property HistogramLSVisible() As Boolean
        Get
            Return blnHLSVisible
        End Get
        Set(ByVal Value As Boolean)
            blnHLSVisible = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the visibility of the USL in the histogram header
    ''' </summary>
    Public Property HistogramUSVisible() As Boolean
        Get
            Return blnHUSVisible
        End Get
        Set(ByVal Value As Boolean)
            blnHUSVisible = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the visibility of the target in the histogram header
    ''' </summary>
    Public Property HistogramTargetVisible() As Boolean
        Get
            Return blnHTargetVisible
        End Get
        Set(ByVal Value As Boolean)
            blnHTargetVisible = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the normal mean of Histogram
    ''' </summary>
    Public Property HistogramNormalMean() As Decimal
        Get
            Return decHNormalMean
        End Get
        Set(ByVal Value As Decimal)
            decHNormalMean = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the max value of the histogram
    ''' </summary>
    Public Property HistogramMax() As Decimal
        Get
            Return dblHMax
        End Get
        Set(ByVal Value As Decimal)
            dblHMax = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the min value of the histogram
    ''' </summary>
    Public Property HistogramMin() As Decimal
        Get
            Return dblHMin
        End Get
        Set(ByVal Value As Decimal)
            dblHMin = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the DataMin range of the histogram
    ''' </summary>
    Public Property HistogramDataMin() As Decimal
        Get
            Return decHDataMin
        End Get
        Set(ByVal Value As Decimal)
            decHDataMin = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the dataMax range of the histogram
    ''' </summary>
    Public Property HistogramDataMax() As Decimal
        Get
            Return decHDataMax
        End Get
        Set(ByVal Value As Decimal)
            decHDataMax = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the group range of the histogram
    ''' </summary>
    Public Property HistogramGroupRange() As Decimal
        Get
            Return decHGroupRange
        End Get
        Set(ByVal Value As Decimal)
            decHGroupRange = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set Cp of the histogram
    ''' </summary>
    Public Property HistogramCp() As String
        Get
            Return decHCp
        End Get
        Set(ByVal Value As String)
            ' The text is printed as given, and "-999" appears as ∞.
            decHCp = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set Cpk of the histogram
    ''' </summary>
    Public Property HistogramCpk() As String
        Get
            Return decHCpk
        End Get
        Set(ByVal Value As String)
            decHCpk = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set Ca of the histogram
    ''' </summary>
    Public Property HistogramCa() As Decimal
        Get
            Return decHCa
        End Get
        Set(ByVal Value As Decimal)
            decHCa = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set Pp of the histogram
    ''' </summary>
    Public Property HistogramPp() As String
        Get
            Return decHPp
        End Get
        Set(ByVal Value As String)
            decHPp = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set Ppk of the histogram
    ''' </summary>
    Public Property HistogramPpk() As String
        Get
            Return decHPpk
        End Get
        Set(ByVal Value As String)
            decHPpk = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the estimated out-of-spec probability of the histogram
    ''' </summary>
    Public Property HistogramNormalP() As Decimal
        Get
            Return decHNormalP
        End Get
        Set(ByVal Value As Decimal)
            decHNormalP = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the out-of-spec count of the histogram
    ''' </summary>
    Public Property HistogramP() As Decimal
        Get
            Return decHP
        End Get
        Set(ByVal Value As Decimal)
            decHP = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the skew of the histogram
    ''' </summary>
    Public Property HistogramSkew() As Decimal
        Get
            Return decHSkew
        End Get
        Set(ByVal Value As Decimal)
            decHSkew = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the kurtosis of the histogram
    ''' </summary>
    Public Property HistogramKurtosis() As Decimal
        Get
            Return decHKurtosis
        End Get
        Set(ByVal Value As Decimal)
            decHKurtosis = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the P-Value of the histogram
    ''' </summary>
    Public Property HistogramPValue() As Decimal
        Get
            Return decHPValue
        End Get
        Set(ByVal Value As Decimal)
            decHPValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the name of the qc item
    ''' </summary>
    Public Property HistogramQCItem() As String
        Get
            Return strHQCItem
        End Get
        Set(ByVal Value As String)
            strHQCItem = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the list of statistic parameters hidden from the chart
    ''' </summary>
    Public Property HistogramParameter() As ArrayList
        Get
            Return arrHParameter
        End Get
        Set(ByVal Value As ArrayList)
            ' The list is kept by reference, so later changes the caller makes to the same
            ' ArrayList apply to the next draw.
            arrHParameter = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set user define x axis display range
    ''' </summary>
    Public Property XAxisDisplayRange() As DisplayRangeBarChart
        Get
            Return dreXAxis
        End Get
        Set(ByVal Value As DisplayRangeBarChart)
            ' DrawBarChart and DrawBaxPlotChart read this range when they are called.
            dreXAxis = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set user define Y axis display range
    ''' </summary>
    Public Property YAxisDisplayRange() As DisplayRangeBarChart
        Get
            Return dreYAxis
        End Get
        Set(ByVal Value As DisplayRangeBarChart)
            dreYAxis = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set value indicator of Y axis
    ''' </summary>
    Public Property YAxisValueSetting() As Boolean
        Get
            Return bolYAxisValue
        End Get
        Set(ByVal Value As Boolean)
            ' When false, DrawBarChart and DrawBaxPlotChart set YLabelWidth to zero.
            bolYAxisValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the indicator to show the value in X axis
    ''' </summary>
    Public Property XAxisValueSetting() As Boolean
        Get
            Return bolXAxisValue
        End Get
        Set(ByVal Value As Boolean)
            bolXAxisValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the number of interval in X axis
    ''' </summary>
    Public Property NumberOfIntervalsInXAxis() As Integer
        Get
            Return intNoOfIntervalInXAxis
        End Get
        Set(ByVal Value As Integer)
            ' DrawBarChart and DrawBaxPlotChart raise this to the X display span minus one and
            ' keep the raised value.
            intNoOfIntervalInXAxis = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the number of interval in Y axis
    ''' </summary>
    Public Property NumberOfIntervalsInYAxis() As Integer
        Get
            Return intNoOfIntervalInYAxis
        End Get
        Set(ByVal Value As Integer)
            intNoOfIntervalInYAxis = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the width of Y label
    ''' </summary>
    Public Property YLabelWidth() As Integer
        Get
            Return intYLabelWidth
        End Get
        Set(ByVal Value As Integer)
            intYLabelWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the height of X label
    ''' </summary>
    Public Property XLabelHeight() As Integer
        Get
            Return intXLabelHeight
        End Get
        Set(ByVal Value As Integer)
            intXLabelHeight = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the width of Y axis title
    ''' </summary>
    Public Property YHorizontalLabelWidth() As Integer
        Get
            Return intYHorizontalLabelWidth
        End Get
        Set(ByVal Value As Integer)
            intYHorizontalLabelWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the height of X axis title
    ''' </summary>
    Public Property XVerticleLabelHeight() As Integer
        Get
            Return intXVerticleLabelHeight
        End Get
        Set(ByVal Value As Integer)
            intXVerticleLabelHeight = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the indicator to show the curve of the distribution chart
    ''' </summary>
    Public Property AddCurve() As Boolean
        Get
            Return bolAddCurve
        End Get
        Set(ByVal Value As Boolean)
            bolAddCurve = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the the right end of chart area
    ''' </summary>
    Public Property ChartAreaRightSpace() As Integer
        Get
            Return intChartAreaRightSpace
        End Get
        Set(ByVal Value As Integer)
            ' DrawBarChart resets this to zero when a bar value exceeds the end of the X display
            ' range.
            intChartAreaRightSpace = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the distance between X label and chart area
    ''' </summary>
    Public Property XLabeltoChartDistence() As Integer
        Get
            Return intXLabeltoChartDistence
        End Get
        Set(ByVal Value As Integer)
            intXLabeltoChartDistence = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the distance between Y label and chart area
    ''' </summary>
    Public Property YLabeltoChartDistence() As Integer
        Get
            Return intYLabeltoChartDistence
        End Get
        Set(ByVal Value As Integer)
            intYLabeltoChartDistence = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the start color of chart area 
    ''' </summary>
    Public Property ColorBarStart() As System.Drawing.Color
        Get
            Return ColorBarStartColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ColorBarStartColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the end color of chart area
    ''' </summary>
    Public Property ColorBarEnd() As System.Drawing.Color
        Get
            Return ColorBarEndColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ColorBarEndColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the color of the curve
    ''' </summary>
    Public Property CurveColor() As System.Drawing.Color
        Get
            Return ColorCurveColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ColorCurveColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the indicator to show X axis vertically
    ''' </summary>
    Public Property boolXAxisShowVertical() As Boolean
        Get
            Return isXAxisShowVertical
        End Get
        Set(ByVal Value As Boolean)
            isXAxisShowVertical = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the indicator to show X axis from beginning to ending
    ''' </summary>
    Public Property boolXAxisShowOnlyFromAndTo() As Boolean
        Get
            Return isXAxisShowFromAndTo
        End Get
        Set(ByVal Value As Boolean)
            isXAxisShowFromAndTo = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the indicator to set X axis start
    ''' </summary>
    Public Property blnSetXStart() As Boolean
        Get
            Return blnXStart
        End Get
        Set(ByVal Value As Boolean)
            ' Affects DrawChart only: bar texts before XLabelStart are left blank, and the
            ' cumulative line starts after that bar.
            blnXStart = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the start number of XLabel
    ''' </summary>
    Public Property XLabelStart() As Integer
        Get
            Return intXStart
        End Get
        Set(ByVal Value As Integer)
            intXStart = Value
        End Set
    End Property
#End Region

#Region "The Add function of Iteminfo"
    ''' <summary>
    ''' The Add function adds a iteminfo to the collection.
    ''' </summary>
    ''' <param name="tmpBar">The item to be added.</param>
    Public Function Add(ByVal tmpBar As Bar)
        ' Index is the list count before adding, so the first bar gets 0. GetBar by number,
        ' replaceBar and DrawChart's write-back find bars by this Index, not by list position.
        tmpBar.Index = colActualBars.Count
        ' A bar whose SortValue was left at defInteger sorts by its Value instead: a bar with
        ' Value 12 and SortValue -999 sorts as 12.
        If tmpBar.SortValue = defInteger Then
            tmpBar.SortValue = tmpBar.Value
        End If

        colActualBars.Add(tmpBar)
    End Function
#End Region

#Region "The Count function of Iteminfo"
    ''' <summary>
    ''' The Count function retrieves the total number of items in the collection.
    ''' </summary>
    Public Function count() As Integer
        ' Counts every added bar, hidden ones included.
        Return colActualBars.Count
    End Function
#End Region

#Region "The Remove function of Iteminfo"
    ''' <summary>
    ''' The Remove function removes the specified item from the collection.
    ''' </summary>
    Public Sub Remove(ByVal strName As String)
        Dim i As Integer
        ' Only the first bar with a matching name is removed. Exit For also stops the loop before
        ' it reaches the end of the now shorter list.
        For i = 0 To colActualBars.Count - 1 Step 1
            If colActualBars.Item(i).name = strName Then
                colActualBars.RemoveAt(i)
                Exit For
            End If
        Next
    End Sub
#End Region

#Region "The Remove All function of Iteminfo"
    ''' <summary>
    ''' The RemoveAll functions removes all the items from the collection
    ''' </summary>
    Public Sub RemoveAll()
        ' Boxes are left in place; Clear removes them as well.
        colActualBars.Clear()
        colBars.Clear()
    End Sub
#End Region

#Region "The Item function of Iteminfo"

    ''' <summary>
    ''' Represents the bar in the Bar collection
    ''' </summary>
    Public Function GetBar(ByVal strNameOfBar As String) As Bar
        Dim i As Integer

        ' Returns the first bar with the given name. Setting i to Count ends the loop after the
        ' match, and with no match the function returns its default value.
        For i = 0 To colActualBars.Count - 1 Step 1
            If colActualBars.Item(i).Name = strNameOfBar Then
                GetBar = colActualBars.Item(i)
                i = colActualBars.Count
            End If
        Next
    End Function

    Public Function GetBar(ByVal strId As Integer) As Bar
        Dim i As Integer

        ' Matches the Index given by Add, which stays with the bar when sort reorders the list, so
        ' the bar found need not sit at that list position.
        For i = 0 To colActualBars.Count - 1 Step 1
            If colActualBars.Item(i).Index = strId Then
                GetBar = colActualBars.Item(i)
                i = colActualBars.Count
            End If
        Next
    End Function
#End Region

#Region "The function to calculate the length of legend"
    ''' <summary>
    ''' This function is to calculate the maximum length of bar name 
    ''' </summary>
    Private Function funGetMaxLengthForLegend1() As Integer
        ' Measures every visible bar name in Verdana 8 and returns the widest in whole pixels,
        ' rounded up: widths of 31.2 and 44.6 give 45. It reads colBars, so GetBarsToDisplay must
        ' have run first; DrawChart uses the result for the legend width and the column spacing.
        Dim decWidthOfLongestLegend As Decimal = 0
        Dim intWidthOfLongestLegend As Integer
        Dim tmpWidth As Decimal
        Dim i As Integer
        Dim drawFont As New System.Drawing.Font("Verdana", 8)
        Dim drawSize As New System.Drawing.SizeF(200, 50)
        Dim tmpSizeF As New SizeF
        ' The bitmap only supplies a Graphics to measure with.
        Dim fBitMap As Bitmap = New Bitmap(20, 50)
        Dim fgraph As Graphics = Graphics.FromImage(fBitMap)
        For i = 0 To colBars.Count - 1
            tmpWidth = 0
            tmpSizeF = fgraph.MeasureString(colBars.Item(i).name.ToString, drawFont)
            tmpWidth = tmpSizeF.Width

            If tmpWidth > decWidthOfLongestLegend Then
                decWidthOfLongestLegend = tmpWidth
            End If
        Next
        intWidthOfLongestLegend = Math.Ceiling(decWidthOfLongestLegend)
        fBitMap.Dispose()
        fBitMap = Nothing
        fgraph.Dispose()
        fgraph = Nothing
        Return intWidthOfLongestLegend
    End Function
#End Region

    ''' <summary>
    ''' Counts characters rather than pixels: the names "A" and "Beta" give 4.
    ''' </summary>
    Private Function funGetMaxLengthForLegend() As Integer
        Dim decWidthOfLongestLegend As Integer = 0
        Dim i As Integer
        For i = 0 To colBars.Count - 1
            If Len(colBars.Item(i).name) > decWidthOfLongestLegend Then
                decWidthOfLongestLegend = Len(colBars.Item(i).name)
            End If
        Next
        Return decWidthOfLongestLegend
    End Function

    Private Sub GetBarsToDisplay()
        Dim i As Integer
        ' Rebuilds the list from scratch on every call, so hidden or out-of-range bars from a
        ' previous draw do not linger.
        colBars.Clear()

        For i = 0 To colActualBars.Count - 1
            If colActualBars(i).visible = True Then
                ' Filtering is on only when YFrom is above zero and YTo is above YFrom. With YFrom
                ' 5 and YTo 20, bars of value 3 and 21 are dropped and bars of 5 and 20 are kept;
                ' a YFrom of 0 never filters.
                If YFrom > 0 AndAlso YTo > YFrom Then
                    ' if Y range is allowed, only display bar within range
                    If colActualBars(i).value >= YFrom AndAlso colActualBars(i).value <= YTo Then
                        colBars.Add(colActualBars(i))
                    End If
                Else
                    ' if there are no range specified display everything
                    colBars.Add(colActualBars(i))
                End If
            End If
        Next i
    End Sub

#Region "Draw chart"
    ''' <summary>
    ''' The drawChart function draws horizontal and vertical lines, bars and curve.
    ''' </summary>
    ''' <param name="image">Receives the drawn chart.</param>
    Public Sub DrawChart(Optional ByRef image As Bitmap = Nothing)
        ' Parallel to colBars: entry i is the fill color of bar i, reused for its legend swatch.
        Dim arrColors As New ArrayList
        Dim intMaxDigitOfYAxisValue As Integer, i As Integer, index As Integer
        Dim tmpBar As Bar
        Dim decHeightOfTallestBar As Long = 0, longSizeOfLongestBarName As Long = 0
        Dim decTotalValue As Decimal = 0, decProportionOfCumulativeValue As Decimal = 0
        Dim intTopBarAreaSpace, intHeightOfLegend, intWidthOfLegend, intHeightOfBarArea, intBarAreaWidth, intHeightOfChart, intWidthOfChart As Integer
        Dim intLeftOfLegend, intTopOfLegend, intYAxisMarkX, intYAxisMarkY, intChartLeft, intChartBottom As Integer
        ' Fixed margins in pixels: 60 to the left of the bar area for the Y labels and title, and
        ' 50 added below the title area. The bottom space is derived later from the label length.
        Dim intLeftSpaceOfChart As Integer = 60, intTopSpaceOfChart As Integer = 50, intBottomSpaceOfChart As Integer = 0
        Dim brushXLabel As SolidBrush, brush5 As Brush, brushT As SolidBrush, brushF As SolidBrush, brush3 As SolidBrush, brush1 As SolidBrush
        Dim brushTitleText As SolidBrush = New SolidBrush(Color.Black)
        Dim brushLegendText As SolidBrush = New SolidBrush(Color.Black)
        Dim intYAxisValue As Decimal, intMark As Integer, intYAxisValueSpacing As Decimal, intYAxisValueInterval As Integer
        Dim SF As New StringFormat, rectangle1 As RectangleF, bm2 As System.Drawing.Bitmap, graphic2 As Graphics
        Dim msMemoryStreamforBarChart As New MemoryStream
        Dim s1 As New StringFormat
        Dim rectangle4 As RectangleF
        Dim intGapBetweenTwoBars As Integer, intBarPixelHeight As Integer, intCumulative As Integer, intGapBetweenTwoBars2 As Integer, intCumulative2 As Integer
        Dim SF1 As New StringFormat, s2 As New StringFormat
        Dim intLegendItemX As Integer = 0, intLegendItemY As Integer = 0
        Dim intNoOfPointNormalCurve As Integer, intNoOfPointNormalCurveNormal As Integer
        ' Extra width on the right for the percentage axis of the cumulative curve; it drops to
        ' zero when no cumulative curve is drawn.
        Dim NumberOfPointAdded As Integer = 50
        Dim intCumulativeStep As Integer
        Dim arrActualBarName As New ArrayList

        If bolShowCumulativeCurve = False Then NumberOfPointAdded = 0
        ' get how many bars to display
        GetBarsToDisplay()

        Dim arrNormal(), arrSigmaNormalCurve() As Double

        ' In histogram mode each bar name is rewritten as a four-decimal number, so "1.5" becomes
        ' "1.5000". The rewrite stays on the bar, and a name that is not a number raises a
        ' conversion error.
        For i = 0 To colBars.Count - 1
            tmpBar = CType(colBars(i), Bar)
            arrColors.Add(ColorTranslator.FromWin32(tmpBar.FillColor))
            If Histogram Then
                tmpBar.Name = Format(CType(tmpBar.Name, Decimal), "0.0000")
            End If
        Next

        For i = 0 To colBars.Count - 1
            tmpBar = CType(colBars(i), Bar)
            ' The tallest bar is rounded up after scaling, so a value of 7.2 with a ratio of 1
            ' counts as 8. decTotalValue sums the scaled values for the cumulative curve, and the
            ' longest Name or TextX, in characters, later sizes the space under the axis for
            ' vertical labels.
            decHeightOfTallestBar = Math.Max(decHeightOfTallestBar, CLng(Math.Ceiling(tmpBar.Value * intYRatio)))
            decTotalValue = decTotalValue + CDec(tmpBar.Value * intYRatio)
            If estXAxisLableType = XAxisLableTypeDataType.ShowBarNameVerticle Then
                longSizeOfLongestBarName = Math.Max(longSizeOfLongestBarName, Len(tmpBar.Name))
            ElseIf estXAxisLableType = XAxisLableTypeDataType.ShowBarTextXVerticle Then
                longSizeOfLongestBarName = Math.Max(longSizeOfLongestBarName, Len(tmpBar.TextX))
            End If
        Next

        ' The same sum as decTotalValue, kept in the shared field so the normal curves and the
        ' DataQty line can use it.
        decHDataCount = 0
        For i = 0 To colBars.Count - 1
            tmpBar = CType(colBars(i), Bar)
            decHDataCount += tmpBar.Value * intYRatio
        Next

        Dim a As Double, dblStep As Double, x As Double
        Dim maxX As Double, minX As Double
        ' points of the process normal curve
        If bolHistogram = True Then
            If decHStdDev > 0 Then
                If Not arrHParameter.Contains("ProcessNormal") Then
                    ' The curve spans the histogram range in standard units: with mean 10,
                    ' deviation 2, HistogramMin 4 and HistogramMax 16 it runs from -3 to 3.
                    maxX = (dblHMax - dblHMean) / decHStdDev
                    minX = (dblHMin - dblHMean) / decHStdDev

                    ' Twenty points per standard unit of span, with at least 200 and at most
                    ' 10000. The span of 6 above gives 120, so the curve gets 200 points with a
                    ' step of 0.03.
                    If 20 * CInt(maxX - minX) < 200 Then
                        intNoOfPointNormalCurve = 200
                    Else
                        intNoOfPointNormalCurve = 20 * CInt(maxX - minX)
                    End If
                    If intNoOfPointNormalCurve > 10000 Then
                        intNoOfPointNormalCurve = 10000
                    End If
                    dblStep = (maxX - minX) / intNoOfPointNormalCurve
                    ' ReDim gives n + 1 slots, indexes 0 to n, so both ends of the range get a
                    ' point.
                    ReDim arrNormal(intNoOfPointNormalCurve)

                    For i = 0 To intNoOfPointNormalCurve Step 1
                        x = minX + dblStep * i
                        ' Each point is the standard normal density times the data count, and it
                        ' can raise the axis top. At z = 0 with 100 values the height is about
                        ' 39.9, which is stored in the Long maximum after rounding to 40.
                        a = Math.Exp(-0.5 * (x ^ 2))
                        arrNormal(i) = 1 / Math.Sqrt(2 * Math.PI) * a
                        arrNormal(i) *= CType(decHDataCount, Double)
                        decHeightOfTallestBar = Math.Max(decHeightOfTallestBar, arrNormal(i))
                    Next
                End If
            End If
        End If

        ' points of the sigma normal curve
        Dim maxXNormal As Double, minXNormal As Double
        If bolHistogram = True Then
            If decHNormalStdDev > 0 Then
                If Not arrHParameter.Contains("SigmaNormal") Then
                    ' Built the same way as the process curve, but centred on the normal mean,
                    ' scaled by the normal standard deviation and hidden by "SigmaNormal".
                    maxXNormal = (dblHMax - decHNormalMean) / decHNormalStdDev
                    minXNormal = (dblHMin - decHNormalMean) / decHNormalStdDev

                    If 20 * CInt(maxXNormal - minXNormal) < 200 Then
                        intNoOfPointNormalCurveNormal = 200
                    Else
                        intNoOfPointNormalCurveNormal = 20 * CInt(maxXNormal - minXNormal)
                    End If

                    If intNoOfPointNormalCurveNormal > 10000 Then
                        intNoOfPointNormalCurveNormal = 10000
                    End If
                    dblStep = (maxXNormal - minXNormal) / intNoOfPointNormalCurveNormal
                    ReDim arrSigmaNormalCurve(intNoOfPointNormalCurveNormal)

                    For i = 0 To intNoOfPointNormalCurveNormal Step 1
                        x = minXNormal + dblStep * i
                        a = Math.Exp(-0.5 * (x ^ 2))
                        arrSigmaNormalCurve(i) = 1 / Math.Sqrt(2 * Math.PI) * a
                        arrSigmaNormalCurve(i) *= CType(decHDataCount, Double)
                        decHeightOfTallestBar = Math.Max(decHeightOfTallestBar, arrSigmaNormalCurve(i))
                    Next
                End If
            End If
        End If
        ' A YTo above every bar and curve point becomes the axis top, so the axis can be set
        ' higher than the data but never lower.
        If dblYTo > decHeightOfTallestBar Then
            decHeightOfTallestBar = dblYTo
        End If

        ' set default for the space below the X axis
        If intBottomSpaceOfChart = 0 Then
            ' Only the vertical label kinds give a non-zero length here. Histograms reserve 2
            ' pixels per character plus one label line and other charts 4 pixels per character, so
            ' a 9-character name reserves 36 pixels on a non-histogram chart.
            If longSizeOfLongestBarName > 0 Then
                If Histogram = True Then
                    intBottomSpaceOfChart = longSizeOfLongestBarName * 2 + fontXLabel.Height
                Else
                    intBottomSpaceOfChart = longSizeOfLongestBarName * 4
                End If
            End If
        End If

        ' calculate width and height of bar area
        intTopBarAreaSpace = fontTitle.Height + 25
        ' The bar area height is BarAreaHeight minus the space reserved for vertical labels.
        intHeightOfBarArea = intBarAreaHeight - intBottomSpaceOfChart
        ' Room for n bars and n + 1 gaps: 5 bars of 10 pixels with gaps of 4 give 74 pixels.
        intBarAreaWidth = intBarWidth * colBars.Count + intGapBetweenBars * (colBars.Count + 1)

        ' With a cumulative curve the axis must reach the total of all bars, since the last
        ' cumulative point equals it. Otherwise the tallest bar or curve point sets the span.
        If bolShowCumulativeCurve Then
            intYAxisValueSpacing = (decTotalValue - YFrom) / intIntervalNumber
            ' The spacing gets one extra unit when the Decimal division does not come back exact.
            ' A span of 100 over 3 intervals gives 33.33…, which times 3 falls just below 100, so
            ' the spacing becomes 34.33… and the axis top about 103.
            If (decTotalValue - YFrom) > intYAxisValueSpacing * intIntervalNumber Then
                intYAxisValueSpacing += 1
            End If
        Else
            intYAxisValueSpacing = (decHeightOfTallestBar - YFrom) / intIntervalNumber
            If (decHeightOfTallestBar - YFrom) > intYAxisValueSpacing * intIntervalNumber Then
                intYAxisValueSpacing += 1
            End If
        End If

        ' intYAxisValue is the value at the axis top, intervals times spacing: for example 10 ×
        ' 9.5 = 95.
        intMark = intIntervalNumber
        intYAxisValue = intMark * intYAxisValueSpacing

        If (bolShowCumulativeCurve = True) Then
            If intYAxisValue > 0 Then
                ' The percentage step per interval on the right axis, rounded to a whole number by
                ' the Integer conversion. With YFrom 0 and 10 intervals it is 10; with 3
                ' intervals, 33.33 becomes 33.
                intCumulativeStep = Format((100 - YFrom / intYAxisValue * 100) / intIntervalNumber, "0.00")
            Else
                intCumulativeStep = 0
            End If
        End If

        ' Whole pixels per interval: 200 pixels over 3 intervals gives 67. The bar area is then
        ' reset to 3 × 67 = 201, so the top tick falls exactly on the frame.
        intYAxisValueInterval = intHeightOfBarArea / intMark

        intHeightOfBarArea = intMark * intYAxisValueInterval
        ' Holds the widest legend name in pixels here, not a digit count.
        intMaxDigitOfYAxisValue = funGetMaxLengthForLegend1()

        ' calculate legend
        If bolDisplayLegend Then
            ' The legend sits to the right of the bar area, the side spaces, a 30-pixel gap and
            ' the percentage axis, a third of the way down.
            intLeftOfLegend = intLeftSpaceOfChart + intBarAreaWidth + intLeftSpace + intRightSpace + 30 + NumberOfPointAdded
            intTopOfLegend = (intTopBarAreaSpace + intHeightOfBarArea) / 3

            intYAxisMarkX = intLeftSpaceOfChart + 5
            intYAxisMarkY = intTopBarAreaSpace + 20
            intChartLeft = intLeftSpaceOfChart + 5
            intChartBottom = intYAxisMarkY + intHeightOfBarArea

            ' The width is 15 for the swatch, plus the widest name, plus 7. Beyond ten bars, one
            ' more column of that width is added per full ten, so 25 bars give two extra columns.
            intWidthOfLegend = 15 + intMaxDigitOfYAxisValue
            If colBars.Count > 10 Then
                intWidthOfLegend = intWidthOfLegend + intWidthOfLegend * Math.Floor(colBars.Count / 10) + 7
            Else
                intWidthOfLegend = intWidthOfLegend + 7
            End If
            ' Eleven rows of legend text: ten entries per column plus a margin.
            intHeightOfLegend = fontLegend.Height * 11
            ' Total height: title area, bar area, the 50-pixel top margin and 40 pixels for the
            ' labels below.
            intHeightOfChart = intTopBarAreaSpace + intHeightOfBarArea + intTopSpaceOfChart + 40
            intWidthOfChart = intLeftSpaceOfChart + intBarAreaWidth + intWidthOfLegend + 50 + NumberOfPointAdded + intLeftSpace + intRightSpace
        Else
            ' The same layout without a legend; the axis corner is computed the same way in both
            ' branches.
            intHeightOfChart = intHeightOfBarArea + intTopBarAreaSpace + intTopSpaceOfChart + 40
            intWidthOfChart = intLeftSpaceOfChart + intBarAreaWidth + 50 + intLeftSpace + intRightSpace

            intYAxisMarkX = intLeftSpaceOfChart + 5
            intYAxisMarkY = intTopBarAreaSpace + 20
            intChartLeft = intLeftSpaceOfChart + 5
            intChartBottom = intYAxisMarkY + intHeightOfBarArea
        End If

        ' From here on, the frame and grid width includes the left and right spaces.
        intBarAreaWidth = intBarAreaWidth + intLeftSpace + intRightSpace
        ' set width of bar chart
        If intWidth <= intWidthOfChart Then
            ' A computed width larger than ChartWidth is written back into it, so ChartWidth acts
            ' as a minimum.
            intWidth = intWidthOfChart
        Else
            ' A larger ChartWidth is kept. Non-histogram charts stretch the frame and grid to fill
            ' the bitmap and move the legend, while the bar positions stay as laid out.
            intWidthOfChart = intWidth

            If bolHistogram = True Then
                ' A histogram keeps its bar width and adds the side spaces a second time.
                intBarAreaWidth = intBarAreaWidth + intLeftSpace + intRightSpace
            Else
                intBarAreaWidth = intWidthOfChart - (intLeftSpaceOfChart + intWidthOfLegend + 50 + NumberOfPointAdded + intLeftSpace + intRightSpace)
            End If
            intLeftOfLegend = intLeftSpaceOfChart + intBarAreaWidth + intLeftSpace + intRightSpace + 30 + NumberOfPointAdded
        End If
        ' The same rule for height. The recomputed BarAreaHeight affects the next draw and this
        ' draw's statistics column, not the bars already sized above.
        If intHeight < intHeightOfChart Then
            intHeight = intHeightOfChart
        Else
            intHeightOfChart = intHeight

            intBarAreaHeight = intHeightOfChart - (intTopBarAreaSpace + intTopSpaceOfChart + 40)
            intTopOfLegend = (intTopBarAreaSpace + intHeightOfBarArea) / 3
        End If

        ' create the bitmap of the chart
        bm2 = New System.Drawing.Bitmap(intWidthOfChart, intHeightOfChart)
        ' All drawing below goes onto this bitmap, which is disposed at the end whether or not the
        ' save succeeds.
        graphic2 = System.Drawing.Graphics.FromImage(bm2)
        ' The background is filled from the Win32 color.
        graphic2.FillRectangle(New SolidBrush(ColorTranslator.FromWin32(intBackColor)), 0, 0, intWidthOfChart, intHeightOfChart)

        brush1 = New SolidBrush(Color.Blue)
        ' a histogram shows the qc item and the specification in the title,
        ' other charts show only the chart title
        Dim strTmp As String
        ' A histogram title has two centred lines: the QC item in 15-pixel bold, then the
        ' specification values in 15-pixel bold italic underline.
        If Histogram Then
            rectangle4 = New RectangleF(intYAxisMarkX, 0, intBarAreaWidth, fontTitle.Height)
            ' fontTitle is a field, so after a histogram draw it stays at 15 pixels for every
            ' later draw.
            fontTitle = New Font(fontFamilyT, 15, FontStyle.Bold, GraphicsUnit.Pixel)
            brush1 = New SolidBrush(Color.Black)
            s1.Alignment = StringAlignment.Center
            s1.LineAlignment = StringAlignment.Center
            graphic2.DrawString(strHQCItem, fontTitle, brush1, rectangle4, s1)
            fontTitle = New Font(fontFamilyT, 15, FontStyle.Bold Or FontStyle.Italic Or FontStyle.Underline, GraphicsUnit.Pixel)
            rectangle4 = New RectangleF(intYAxisMarkX, fontTitle.Height, intBarAreaWidth, fontTitle.Height)
            s1.Alignment = StringAlignment.Center
            s1.LineAlignment = StringAlignment.Center

            ' Each visible part is appended in the order US, Target, LS, with N/A for an empty
            ' value. US "10.5", an empty Target and LS "9.5" give "US : 10.5    Target : N/A    LS
            ' : 9.5".
            If HistogramUSVisible Then
                If strHUS <> "" Then
                    strTmp = "US : " + strHUS
                Else
                    strTmp = "US : N/A"
                End If
            End If

            If HistogramTargetVisible Then
                If strHTarget <> "" Then
                    strTmp = strTmp + "    Target : " + strHTarget
                Else
                    strTmp += "    Target : N/A"
                End If
            End If

            If HistogramLSVisible Then
                If strHLS <> "" Then
                    strTmp = strTmp + "    LS : " + strHLS
                Else
                    strTmp += "    LS : N/A"
                End If
            End If

            graphic2.DrawString(strTmp, fontTitle, brushTitleText, rectangle4, s1)
        Else
            ' Other charts put the chart title and the QC item on two lines centred over the full
            ' width.
            rectangle4 = New RectangleF(0, 10, intWidthOfChart, intTopBarAreaSpace)
            brush1 = New SolidBrush(Color.Blue)
            s1.Alignment = StringAlignment.Center
            s1.LineAlignment = StringAlignment.Center
            graphic2.DrawString(strTitle + vbNewLine + strHQCItem, fontTitle, brush1, rectangle4, s1)
        End If

        ' draw left Y axis marks
        i = 0
        brush5 = New SolidBrush(Color.Blue)
        SF.Alignment = StringAlignment.Far
        SF.LineAlignment = StringAlignment.Far
        ' The bottom label, YFrom, is right-aligned in a box to the left of the axis.
        rectangle1 = New RectangleF(intChartLeft - 55, intChartBottom - 15, 50, 20)

        graphic2.DrawString(YFrom, fontYLabel, brush5, rectangle1, SF)
        If bolShowCumulativeCurve Then
            ' The right axis starts at YFrom as a percentage of the axis top, or at 0.00 % when
            ' the top is zero.
            rectangle1 = New RectangleF(intChartLeft + intBarAreaWidth + 2, intChartBottom - 15, 50, 20)
            If intYAxisValue > 0 Then
                graphic2.DrawString(Format(YFrom / intYAxisValue * 100, "0.00") & " %", fontYLabel, brush5, rectangle1, SF)
            Else
                graphic2.DrawString("0.00" & " %", fontYLabel, brush5, rectangle1, SF)
            End If
        End If
        ' One tick, label and optional grid line per interval. The labels are divided by intYRatio
        ' so they show unscaled values: spacing 10, ratio 2 and YFrom 0 give 5, 10, 15 and so on.
        For i = 1 To intMark
            rectangle1 = New RectangleF(intChartLeft - 65, intChartBottom - intYAxisValueInterval * i - 15, 60, 20)
            graphic2.DrawString(Format(YFrom + intYAxisValueSpacing * i / intYRatio, strYFormat), fontYLabel, brush5, rectangle1, SF)
            graphic2.DrawLine(New Pen(Color.Black), intChartLeft - 2, intChartBottom - intYAxisValueInterval * i, intChartLeft, intChartBottom - intYAxisValueInterval * i)

            If bolShowCumulativeCurve Then
                rectangle1 = New RectangleF(intChartLeft + intBarAreaWidth + 2, intChartBottom - intYAxisValueInterval * i - 15, 50, 20)
                If intYAxisValue > 0 Then
                    ' Each right-axis label adds the whole-number step per interval to the
                    ' starting percentage.
                    graphic2.DrawString(Format(YFrom / intYAxisValue * 100 + intCumulativeStep * i, "0.00") & " %", fontYLabel, brush5, rectangle1, SF)
                Else
                    graphic2.DrawString(Format(0 + intCumulativeStep * i, "0.00") & " %", fontYLabel, brush5, rectangle1, SF)
                End If
                graphic2.DrawLine(New Pen(Color.Black), intChartLeft + intBarAreaWidth, intChartBottom - intYAxisValueInterval * i, intChartLeft + intBarAreaWidth + 2, intChartBottom - intYAxisValueInterval * i)
            End If
            If ShowHorizontalLine Then
                graphic2.DrawLine(New Pen(ColorTranslator.FromWin32(intGridColor)), intChartLeft, intChartBottom - intYAxisValueInterval * i, intChartLeft + intBarAreaWidth, intChartBottom - intYAxisValueInterval * i)
            End If
        Next

        ' display bar value and bar name 
        brushXLabel = New SolidBrush(Color.Blue)
        SF.Alignment = StringAlignment.Near
        SF.LineAlignment = StringAlignment.Near
        SF1.Alignment = StringAlignment.Center
        SF1.LineAlignment = StringAlignment.Center
        s2.Alignment = StringAlignment.Center
        s2.LineAlignment = StringAlignment.Near

        ' frame of the chart area
        graphic2.DrawLine(New Pen(Color.Black, 2), intYAxisMarkX, intYAxisMarkY, intChartLeft, intChartBottom)
        ' With the left side drawn above, these 2-pixel black lines frame the bar area: the X
        ' axis, the right side and the top.
        graphic2.DrawLine(New Pen(Color.Black, 2), intChartLeft, intChartBottom, intChartLeft + intBarAreaWidth, intChartBottom)
        graphic2.DrawLine(New Pen(Color.Black, 2), intChartLeft + intBarAreaWidth, intChartBottom, intChartLeft + intBarAreaWidth, intYAxisMarkY)
        graphic2.DrawLine(New Pen(Color.Black, 2), intYAxisMarkX, intYAxisMarkY, intYAxisMarkX + intBarAreaWidth, intYAxisMarkY)
        ' The Y unit text sits just above the top left corner.
        rectangle1 = New RectangleF(intChartLeft - 10, intYAxisMarkY - 25, 60, 20)
        graphic2.DrawString(strYUnit, fontYLabel, brush5, rectangle1, SF)
        i = 0
        ' Bars start LeftSpace pixels inside the frame, which was drawn before this shift.
        If intLeftSpace <> 0 Then
            intChartLeft = intChartLeft + intLeftSpace
        End If

        intMaxDigitOfYAxisValue = 0
        Dim penTick As Pen
        ' With no bar to label, the labels of the last draw are cleared here.
        If colBars.Count = 0 Then picBarChart.Controls.Clear()
        For i = 0 To colBars.Count - 1

            tmpBar = CType(colBars(i), Bar)
            ' Running total of scaled values for the cumulative curve.
            decProportionOfCumulativeValue = decProportionOfCumulativeValue + tmpBar.Value * intYRatio
            ' Left edge of bar i: the gaps before it plus the widths of earlier bars. With gap 4
            ' and width 10, bar 0 starts 4 pixels in and bar 2 starts at 32.
            intGapBetweenTwoBars = intChartLeft + intGapBetweenBars * (i + 1) + intBarWidth * i

            ' A zero axis top leaves every bar and cumulative point at height 0 instead of
            ' dividing by zero.
            If intYAxisValue = 0 Then
                intBarPixelHeight = 0
                intCumulative = 0
            Else
                ' The pixel height scales the value minus YFrom against the axis span: value 30,
                ' ratio 1, YFrom 0, a top of 100 and a 200-pixel area give 60 pixels.
                intBarPixelHeight = (tmpBar.Value * intYRatio - YFrom) / (intYAxisValue - YFrom) * intHeightOfBarArea
                ' The cumulative point maps the running percentage onto the right axis, which
                ' starts at YFrom as a percentage of the axis top. With YFrom 0, a running
                ' total of 60% of decTotalValue lands at 0.6 × 200 = 120 pixels. Bars that
                ' are all zero have no running percentage, and the point stays at 0.
                If decTotalValue <> 0 Then intCumulative = ((decProportionOfCumulativeValue / decTotalValue * 100 - YFrom / intYAxisValue * 100) / (100 - YFrom / intYAxisValue * 100)) * intHeightOfBarArea
            End If
            ' The fill stops one pixel short, so it ends just above the X axis line.
            graphic2.FillRectangle(New SolidBrush(arrColors(i)), intGapBetweenTwoBars, intChartBottom - intBarPixelHeight, intBarWidth, intBarPixelHeight - 1)

            If Histogram Then
                penTick = New Pen(Color.Black, 1)
                ' Histograms mark each bar centre with a 5-pixel tick on the X axis.
                graphic2.DrawLine(penTick, intGapBetweenTwoBars + CInt(0.5 * intBarWidth), intChartBottom, intGapBetweenTwoBars + CInt(0.5 * intBarWidth), intChartBottom - 5)
                penTick = Nothing
            End If

            ' set top of bar for mouse click
            tmpBar.Top = intChartBottom - intBarPixelHeight

            ' set height of bar for mouse click
            If intBarPixelHeight - 1 <= 0 Then
                ' A bar of zero or one pixel still gets a label 1 pixel high.
                tmpBar.Height = 1
            Else
                tmpBar.Height = intBarPixelHeight - 1
            End If

            ' set left of bar for mouse click
            tmpBar.Left = intGapBetweenTwoBars

            ' Adds the transparent click label over the rectangle just stored on the bar.
            AddLabelsToChart(tmpBar, i)

            ' display vertical grid line
            If bolShowVerticalLine Then
                If ((i + 1) Mod intBarInterval = 0) Then
                    ' The line runs along the right edge of the bar, from its top to the top of
                    ' the frame, so it never crosses the bar.
                    graphic2.DrawLine(New Pen(ColorTranslator.FromWin32(intGridColor), 1), intGapBetweenTwoBars + intBarWidth, intChartBottom - intBarPixelHeight, intGapBetweenTwoBars + intBarWidth, intYAxisMarkY)
                End If
            End If

            If bolShowBarValue Then
                ' The value text sits 15 pixels above the bar top.
                rectangle1 = New RectangleF(intGapBetweenTwoBars - 3, intChartBottom - intBarPixelHeight - 15, intBarWidth + 5, 10)
                graphic2.DrawString(tmpBar.Value, fontYLabel, brush5, rectangle1, SF1)
            End If

            ' The bar Text is drawn in red 20 pixels above the bar; with blnSetXStart, bars before
            ' intXStart get an empty string.
            brush3 = New SolidBrush(Color.Red)
            rectangle1 = New RectangleF(intGapBetweenTwoBars - 3, intChartBottom - intBarPixelHeight - 20, intBarWidth + 5, 10)

            If blnSetXStart And i < intXStart Then
                graphic2.DrawString("", fontYLabel, brush3, rectangle1, SF1)
            Else
                graphic2.DrawString(tmpBar.Text, fontYLabel, brush3, rectangle1, SF1)
            End If

            If bolShowCumulativeCurve Then
                ' The cumulative point is a 4-pixel red square at the bar centre.
                graphic2.FillRectangle(New SolidBrush(Color.Red), intGapBetweenTwoBars + CInt(intBarWidth / 2) - 2, intChartBottom - intCumulative - 2, 4, 4)

                If bolShowCumulativeValue Then
                    rectangle1 = New RectangleF(intGapBetweenTwoBars - 3, intChartBottom - intCumulative - 10, intBarWidth + 5, 10)
                    ' The last bar prints exactly 100. Others are formatted with "###.##", so
                    ' 66.666 becomes 66.67 and 0.5 becomes .5.
                    If decProportionOfCumulativeValue = decTotalValue Then
                        graphic2.DrawString(100, fontYLabel, brush5, rectangle1, SF1)
                    Else
                        graphic2.DrawString(Format(decProportionOfCumulativeValue / decTotalValue * 100, "###.##"), fontYLabel, brush5, rectangle1, SF1)
                    End If
                End If

                ' Joins this point to the previous bar's point, held in intGapBetweenTwoBars2 and
                ' intCumulative2. With blnSetXStart the line starts only at the bar after
                ' intXStart; otherwise it starts at the second bar.
                If blnSetXStart Then
                    If i > intXStart Then
                        graphic2.DrawLine(New Pen(Color.Blue, 1), intGapBetweenTwoBars2 + CInt(intBarWidth / 2), intChartBottom - intCumulative2, intGapBetweenTwoBars + CInt(intBarWidth / 2), intChartBottom - intCumulative)
                    End If
                Else
                    If i > 0 Then
                        graphic2.DrawLine(New Pen(Color.Blue, 1), intGapBetweenTwoBars2 + CInt(intBarWidth / 2), intChartBottom - intCumulative2, intGapBetweenTwoBars + CInt(intBarWidth / 2), intChartBottom - intCumulative)
                    End If
                End If
            End If
            s2.Alignment = StringAlignment.Center
            s2.LineAlignment = StringAlignment.Center
            ' Horizontal labels go in a box 70 pixels high and as wide as the bar, 10 pixels under
            ' the axis.
            rectangle1 = New RectangleF(intGapBetweenTwoBars, intChartBottom + 10, intBarWidth, 70)

            Select Case estXAxisLableType
                Case XAxisLableTypeDataType.ShowBarName
                    rectangle1 = New RectangleF(intGapBetweenTwoBars, intChartBottom + 10, intBarWidth, 70)
                    graphic2.DrawString(tmpBar.Name, fontXLabel, brushXLabel, rectangle1, s2)
                Case XAxisLableTypeDataType.ShowBarNameVerticle
                    ' A separate Graphics on the same bitmap is translated to the label baseline
                    ' and rotated 270 degrees, so the text reads upwards. After the rotation, the
                    ' Y argument of DrawString becomes the horizontal position: the bar's left
                    ' edge plus 10.
                    Dim newGraphic2 As Graphics = System.Drawing.Graphics.FromImage(bm2)
                    If Histogram Then
                        ' Histogram labels are raised by half the longest name length and one
                        ' label line, to match the smaller bottom space reserved for them.
                        newGraphic2.TranslateTransform(CInt(0.5 * (intBarWidth - 45)), intChartBottom + 40 + intBottomSpaceOfChart - (0.5 * longSizeOfLongestBarName) - fontXLabel.Height)
                    Else
                        newGraphic2.TranslateTransform(CInt(0.5 * (intBarWidth - 45)), intChartBottom + 40 + intBottomSpaceOfChart)
                    End If
                    newGraphic2.RotateTransform(270)
                    newGraphic2.DrawString(tmpBar.Name, fontXLabel, brushXLabel, 0, intGapBetweenTwoBars + 10)
                    newGraphic2.Dispose()
                Case XAxisLableTypeDataType.ShowBarTextX
                    graphic2.DrawString(tmpBar.TextX, fontXLabel, brushXLabel, rectangle1, s2)
                Case XAxisLableTypeDataType.ShowBarTextXVerticle
                    Dim newGraphic3 As Graphics = System.Drawing.Graphics.FromImage(bm2)
                    ' The same rotation for TextX, without the offset from the bar width.
                    newGraphic3.TranslateTransform(0, intChartBottom + 40 + intBottomSpaceOfChart)
                    newGraphic3.RotateTransform(270)
                    newGraphic3.DrawString(tmpBar.TextX, fontXLabel, brushXLabel, 0, intGapBetweenTwoBars + 10)
                    newGraphic3.Dispose()
            End Select

            ' Writes the bar back into colBars and, through its Index, into colActualBars, so the
            ' Top, Left and Height set above are held in both lists.
            colBars(i) = tmpBar
            replaceBar(CType(colBars(i).index, Integer), tmpBar)
            If (Len(tmpBar.Name) > intMaxDigitOfYAxisValue) Then
                intMaxDigitOfYAxisValue = Len(tmpBar.Name)
            End If
            ' Keeps this bar's point for the next segment of the cumulative line.
            intGapBetweenTwoBars2 = intGapBetweenTwoBars
            intCumulative2 = intCumulative
        Next

        ' draw the specification lines of the histogram chart
        Dim myPen As Pen
        Dim intPosisitonX As Integer, intDimForDash As Integer
        If Histogram Then

            myPen = New Pen(Color.Red, 2)
            myPen.DashStyle = DashStyle.Dot

            intDimForDash = 0
            s1.LineAlignment = StringAlignment.Far
            s1.Alignment = StringAlignment.Far
            ' Pixel width of all bars and gaps. A value v sits at width / (HistogramMax −
            ' HistogramMin) × (v − HistogramMin) from the bars' left edge, so with a width of 240,
            ' a range of 0 to 12 and US 9, the US line is 180 pixels in.
            intPosisitonX = intGapBetweenBars * (colBars.Count + 1) + intBarWidth * colBars.Count

            ' Draws the US line and a red dotted legend sample above the frame; each legend entry
            ' pushes the next one 40 pixels to the right.
            If strHUS <> "" Then
                intGapBetweenTwoBars = (intPosisitonX / (dblHMax - dblHMin)) * (CType(strHUS, Decimal) - dblHMin)

                ' draw y line
                graphic2.DrawLine(myPen, intChartLeft + intGapBetweenTwoBars, intChartBottom, intChartLeft + intGapBetweenTwoBars, intYAxisMarkY)
                ' draw legend
                graphic2.DrawLine(myPen, intChartLeft, intYAxisMarkY - fontYLabel.Height * 2 + 10, intChartLeft + 20, intYAxisMarkY - fontYLabel.Height * 2 + 10)
                graphic2.DrawString("US", fontLegend, brushLegendText, intChartLeft + 20, intYAxisMarkY - fontYLabel.Height * 2)
                intDimForDash += 40
            End If
            If strHLS <> "" Then
                intGapBetweenTwoBars = (intPosisitonX / (dblHMax - dblHMin)) * CDec(CType(strHLS, Double) - dblHMin)
                ' draw y line
                graphic2.DrawLine(myPen, intChartLeft + intGapBetweenTwoBars, intChartBottom, intChartLeft + intGapBetweenTwoBars, intYAxisMarkY)

                ' When US already has a legend entry, LS only adds "& LS" next to it, since both
                ' lines use the same red dotted pen.
                If intDimForDash > 0 Then
                    graphic2.DrawString("& LS", fontLegend, brushLegendText, intChartLeft + intDimForDash, intYAxisMarkY - fontYLabel.Height * 2)
                    intDimForDash += 30
                Else
                    ' draw legend
                    graphic2.DrawLine(myPen, intChartLeft, intYAxisMarkY - fontYLabel.Height * 2 + 10, intChartLeft + 20, intYAxisMarkY - fontYLabel.Height * 2 + 10)
                    graphic2.DrawString("LS", fontLegend, brushLegendText, intChartLeft + 20, intYAxisMarkY - fontYLabel.Height * 2)
                    intDimForDash += 40
                End If
            End If
            ' Target uses a dark green dashed pen, and its legend entry follows the earlier ones.
            myPen = New Pen(Color.DarkGreen, 2)
            myPen.DashStyle = DashStyle.Dash
            If strHTarget <> "" Then
                intGapBetweenTwoBars = (intPosisitonX / (dblHMax - dblHMin)) * CDec(CType(strHTarget, Double) - dblHMin)
                ' draw y line
                graphic2.DrawLine(myPen, intChartLeft + intGapBetweenTwoBars, intChartBottom, intChartLeft + intGapBetweenTwoBars, intYAxisMarkY)
                ' draw legend
                graphic2.DrawLine(myPen, intChartLeft + intDimForDash, intYAxisMarkY - fontYLabel.Height * 2 + 10, intChartLeft + intDimForDash + 20, intYAxisMarkY - fontYLabel.Height * 2 + 10)
                graphic2.DrawString("Target", fontLegend, brushLegendText, intChartLeft + intDimForDash + 20, intYAxisMarkY - fontYLabel.Height * 2)
                intDimForDash += 59
            End If

            ' The mean line is drawn in every histogram, in dark blue, with the last legend entry.
            myPen = New Pen(Color.DarkBlue, 2)
            myPen.DashStyle = DashStyle.Dash
            intGapBetweenTwoBars = (intPosisitonX / (dblHMax - dblHMin)) * (dblHMean - dblHMin)
            ' draw y line
            graphic2.DrawLine(myPen, intChartLeft + intGapBetweenTwoBars, intChartBottom, intChartLeft + intGapBetweenTwoBars, intYAxisMarkY)
            ' draw legend
            graphic2.DrawLine(myPen, intChartLeft + intDimForDash, intYAxisMarkY - fontYLabel.Height * 2 + 10, intChartLeft + intDimForDash + 20, intYAxisMarkY - fontYLabel.Height * 2 + 10)
            graphic2.DrawString("Mean", fontLegend, brushLegendText, intChartLeft + intDimForDash + 20, intYAxisMarkY - fontYLabel.Height * 2)
            myPen = Nothing
        End If

        ' draw the normal curves of the histogram chart
        Dim intCurveWidth As Integer
        Dim tempValue As Integer, AreaOfPoint As Integer
        Dim tempValue2 As Integer, AreaOfPoint2 As Integer
        If bolHistogram = True Then

            If decHNormalStdDev > 0 Then
                ' the sigma normal curve is hidden when SigmaNormal is listed
                If Not arrHParameter.Contains("SigmaNormal") Then
                    ' The curve spans the same pixel width as the bars, so its ends line up with
                    ' HistogramMin and HistogramMax like the specification lines; the point
                    ' heights use the bar scale.
                    intCurveWidth = intGapBetweenBars * (colBars.Count + 1) + intBarWidth * colBars.Count
                    ' The previous height starts at 0, so the first segment rises from the X axis
                    ' at the left edge.
                    For i = 1 To intNoOfPointNormalCurveNormal
                        tempValue = ((arrSigmaNormalCurve(i) - YFrom) / (intYAxisValue - YFrom)) * intHeightOfBarArea
                        graphic2.DrawLine(New Pen(Color.Brown, 1), intChartLeft + CInt(intCurveWidth / intNoOfPointNormalCurveNormal * (i - 1)), intChartBottom - AreaOfPoint, intChartLeft + CInt(intCurveWidth / intNoOfPointNormalCurveNormal * i), intChartBottom - tempValue)
                        AreaOfPoint = tempValue
                    Next
                End If
            End If

            ' display process normal curve
            If decHStdDev > 0 Then
                ' The process curve is drawn the same way in black and is hidden by
                ' "ProcessNormal".
                If Not arrHParameter.Contains("ProcessNormal") Then
                    intCurveWidth = intGapBetweenBars * (colBars.Count + 1) + intBarWidth * colBars.Count
                    For i = 1 To intNoOfPointNormalCurve
                        tempValue2 = ((arrNormal(i) - YFrom) / (intYAxisValue - YFrom)) * intHeightOfBarArea
                        graphic2.DrawLine(New Pen(Color.Black, 1), intChartLeft + CInt(intCurveWidth / intNoOfPointNormalCurve * (i - 1)), intChartBottom - AreaOfPoint2, intChartLeft + CInt(intCurveWidth / intNoOfPointNormalCurve * i), intChartBottom - tempValue2)
                        AreaOfPoint2 = tempValue2
                    Next
                End If
            End If
        End If

        ' draw text for histogram
        brushT = New SolidBrush(Color.Black)
        brushF = New SolidBrush(Color.Black)
        SF.Alignment = StringAlignment.Center
        SF.LineAlignment = StringAlignment.Center
        Dim leftTmp As String, rightTmp As String

        ' Builds two parallel multi-line strings, names on the left and values on the right, with
        ' one line per statistic not listed in arrHParameter, in a fixed order. Both start as
        ' Nothing, which VB compares equal to "", so the first line added takes the first branch
        ' of each IIf.
        If Histogram Then
            If arrHParameter.Contains("DataQty") = False Then
                leftTmp = "DataQty" & " :" & vbNewLine
                ' The data count is printed with four decimals, like every other number in this
                ' column.
                rightTmp = Format(decHDataCount, "0.0000") & vbNewLine
            End If
            If arrHParameter.Contains("Mean") = False Then
                leftTmp = IIf(leftTmp = "", "Mean" & " :" & vbNewLine, leftTmp + "Mean" & " :" & vbNewLine)
                rightTmp = IIf(rightTmp = "", Format(dblHMean, "0.0000") & vbNewLine, rightTmp + Format(dblHMean, "0.0000") & vbNewLine)
            End If
            If arrHParameter.Contains("StdDev") = False Then
                leftTmp = IIf(leftTmp = "", "StdDev" & " :" & vbNewLine, leftTmp + "StdDev" & " :" & vbNewLine)
                If decHStdDev = defInteger Then
                    rightTmp = IIf(rightTmp = "", "N/A" & vbNewLine, rightTmp + "N/A" & vbNewLine)
                Else
                    rightTmp = IIf(rightTmp = "", Format(decHStdDev, "0.0000") & vbNewLine, rightTmp + Format(decHStdDev, "0.0000") & vbNewLine)
                End If
            End If
            If arrHParameter.Contains("Max") = False Then
                leftTmp = IIf(leftTmp = "", "Max" & " :" & vbNewLine, leftTmp + "Max" & " :" & vbNewLine)
                rightTmp = IIf(rightTmp = "", Format(decHDataMax, "0.0000") & vbNewLine, rightTmp + Format(decHDataMax, "0.0000") & vbNewLine)
            End If
            If arrHParameter.Contains("Min") = False Then
                leftTmp = IIf(leftTmp = "", "Min" & " :" & vbNewLine, leftTmp + "Min" & " :" & vbNewLine)
                rightTmp = IIf(rightTmp = "", Format(decHDataMin, "0.0000") & vbNewLine, rightTmp + Format(decHDataMin, "0.0000") & vbNewLine)
            End If
            If arrHParameter.Contains("DataRange") = False Then
                leftTmp = IIf(leftTmp = "", "DataRange" & " :" & vbNewLine, leftTmp + "DataRange" & " :" & vbNewLine)
                rightTmp = IIf(rightTmp = "", Format(decHDataMax - decHDataMin, "0.0000") & vbNewLine, rightTmp + Format(decHDataMax - decHDataMin, "0.0000") & vbNewLine)
            End If
            If arrHParameter.Contains("GroupQty") = False Then
                leftTmp = IIf(leftTmp = "", "GroupQty" & " :" & vbNewLine, leftTmp + "GroupQty" & " :" & vbNewLine)
                ' GroupQty counts every added bar, including hidden ones.
                rightTmp = IIf(rightTmp = "", Format(colActualBars.Count, "0.0000") & vbNewLine, rightTmp + Format(colActualBars.Count, "0.0000") & vbNewLine)
            End If
            If arrHParameter.Contains("GroupRange") = False Then
                leftTmp = IIf(leftTmp = "", "GroupRange" & " :" & vbNewLine, leftTmp + "GroupRange" & " :" & vbNewLine)
                rightTmp = IIf(rightTmp = "", Format(decHGroupRange, "0.0000") & vbNewLine, rightTmp + Format(decHGroupRange, "0.0000") & vbNewLine)
            End If
            If arrHParameter.Contains("CpkStdDev") = False Then
                leftTmp = IIf(leftTmp = "", "CpkStdDev" & " :" & vbNewLine, leftTmp + "CpkStdDev" & " :" & vbNewLine)
                If decHCpkVariance = defInteger Then
                    rightTmp = IIf(rightTmp = "", "N/A" & vbNewLine, rightTmp + "N/A" & vbNewLine)
                Else
                    rightTmp = IIf(rightTmp = "", Format(decHCpkVariance, "0.0000") & vbNewLine, rightTmp + Format(decHCpkVariance, "0.0000") & vbNewLine)
                End If
            End If

            ' values of +3SD and -3SD
            If arrHParameter.Contains("+3SD") = False Then
                leftTmp = IIf(leftTmp = "", "+3SD" & " :" & vbNewLine, leftTmp + "+3SD" & " :" & vbNewLine)
                If decHStdDev = defInteger Then
                    rightTmp = IIf(rightTmp = "", "N/A" & vbNewLine, rightTmp + "N/A" & vbNewLine)
                Else
                    ' Mean plus or minus three standard deviations: a mean of 10 and a deviation
                    ' of 0.5 give 11.5000 and 8.5000.
                    rightTmp = IIf(rightTmp = "", Format(dblHMean + 3 * decHStdDev, "0.0000") & vbNewLine, rightTmp + Format(dblHMean + 3 * decHStdDev, "0.0000") & vbNewLine)
                End If
            End If
            If arrHParameter.Contains("-3SD") = False Then
                leftTmp = IIf(leftTmp = "", "-3SD" & " :" & vbNewLine, leftTmp + "-3SD" & " :" & vbNewLine)
                If decHStdDev = defInteger Then
                    rightTmp = IIf(rightTmp = "", "N/A" & vbNewLine, rightTmp + "N/A" & vbNewLine)
                Else
                    rightTmp = IIf(rightTmp = "", Format(dblHMean - 3 * decHStdDev, "0.0000") & vbNewLine, rightTmp + Format(dblHMean - 3 * decHStdDev, "0.0000") & vbNewLine)
                End If
            End If
            If arrHParameter.Contains("Skew") = False Then
                leftTmp = IIf(leftTmp = "", "Skew" & " :" & vbNewLine, leftTmp + "Skew" & " :" & vbNewLine)
                If decHSkew = defInteger Then
                    rightTmp = IIf(rightTmp = "", "N/A" & vbNewLine, rightTmp + "N/A" & vbNewLine)
                Else
                    rightTmp = IIf(rightTmp = "", Format(decHSkew, "0.0000") & vbNewLine, rightTmp + Format(decHSkew, "0.0000") & vbNewLine)
                End If
            End If
            If arrHParameter.Contains("Kurtosis") = False Then
                leftTmp = IIf(leftTmp = "", "Kurtosis" & " :" & vbNewLine, leftTmp + "Kurtosis" & " :" & vbNewLine)
                If decHKurtosis = defInteger Then
                    rightTmp = IIf(rightTmp = "", "N/A" & vbNewLine, rightTmp + "N/A" & vbNewLine)
                Else
                    rightTmp = IIf(rightTmp = "", Format(decHKurtosis, "0.0000") & vbNewLine, rightTmp + Format(decHKurtosis, "0.0000") & vbNewLine)
                End If
            End If
            If arrHParameter.Contains("Ca") = False Then
                leftTmp = IIf(leftTmp = "", "Ca" & " :" & vbNewLine, leftTmp + "Ca" & " :" & vbNewLine)
                If decHCa = defInteger Then
                    rightTmp = IIf(rightTmp = "", "N/A" & vbNewLine, rightTmp + "N/A" & vbNewLine)
                Else
                    rightTmp = IIf(rightTmp = "", Format(decHCa, "0.0000") & vbNewLine, rightTmp + Format(decHCa, "0.0000") & vbNewLine)
                End If
            End If
            If arrHParameter.Contains("Cp") = False Then
                leftTmp = IIf(leftTmp = "", "Cp" & " :" & vbNewLine, leftTmp + "Cp" & " :" & vbNewLine)
                ' Compared as text, so only the exact string "-999" prints ∞.
                If decHCp = "-999" Then
                    rightTmp = IIf(rightTmp = "", "∞" & vbNewLine, rightTmp + "∞" & vbNewLine)
                Else
                    rightTmp = IIf(rightTmp = "", decHCp & vbNewLine, rightTmp + decHCp & vbNewLine)
                End If
            End If
            If arrHParameter.Contains("Cpk") = False Then
                leftTmp = IIf(leftTmp = "", "Cpk" & " :" & vbNewLine, leftTmp + "Cpk" & " :" & vbNewLine)
                If decHCpk = "-999" Then
                    rightTmp = IIf(rightTmp = "", "∞" & vbNewLine, rightTmp + "∞" & vbNewLine)
                Else
                    rightTmp = IIf(rightTmp = "", decHCpk & vbNewLine, rightTmp + decHCpk & vbNewLine)
                End If
            End If
            If arrHParameter.Contains("Pp") = False Then
                leftTmp = IIf(leftTmp = "", "Pp" & " :" & vbNewLine, leftTmp + "Pp" & " :" & vbNewLine)
                If decHPp = "-999" Then
                    rightTmp = IIf(rightTmp = "", "∞" & vbNewLine, rightTmp + "∞" & vbNewLine)
                Else
                    rightTmp = IIf(rightTmp = "", decHPp & vbNewLine, rightTmp + decHPp & vbNewLine)
                End If
            End If
            If arrHParameter.Contains("Ppk") = False Then
                leftTmp = IIf(leftTmp = "", "Ppk" & " :" & vbNewLine, leftTmp + "Ppk" & " :" & vbNewLine)
                If decHPpk = "-999" Then
                    rightTmp = IIf(rightTmp = "", "∞" & vbNewLine, rightTmp + "∞" & vbNewLine)
                Else
                    rightTmp = IIf(rightTmp = "", decHPpk & vbNewLine, rightTmp + decHPpk & vbNewLine)
                End If
            End If
            If arrHParameter.Contains("P") = False Then
                leftTmp = IIf(leftTmp = "", "OOS Probability :" & vbNewLine, leftTmp + "OOS Probability :" & vbNewLine)
                ' Prints N/A when neither limit is set. Otherwise it prints the out-of-spec count
                ' over the data count, so 3 out of 150 prints 0.0200.
                If strHLS = "" AndAlso strHUS = "" Then
                    rightTmp = IIf(rightTmp = "", "N/A" & vbNewLine, rightTmp + "N/A" & vbNewLine)
                Else
                    rightTmp = IIf(rightTmp = "", Format(decHP / decHDataCount, "0.0000") & vbNewLine, rightTmp + Format(decHP / decHDataCount, "0.0000") & vbNewLine)
                End If
            End If
            If arrHParameter.Contains("NormalP") = False Then
                leftTmp = IIf(leftTmp = "", "Estimated OOS Probability :" & vbNewLine, leftTmp + "Estimated OOS Probability :" & vbNewLine)
                If decHNormalP = defInteger Then
                    rightTmp = IIf(rightTmp = "", "N/A" & vbNewLine, rightTmp + "N/A" & vbNewLine)
                Else
                    rightTmp = IIf(rightTmp = "", Format(decHNormalP, "0.0000") & vbNewLine, rightTmp + Format(decHNormalP, "0.0000") & vbNewLine)
                End If
            End If
            If arrHParameter.Contains("PValue") = False Then
                leftTmp = IIf(leftTmp = "", "P-Value" & " :" & vbNewLine, leftTmp + "P-Value" & " :" & vbNewLine)
                If decHPValue = defInteger Then
                    rightTmp = IIf(rightTmp = "", "N/A" & vbNewLine, rightTmp + "N/A" & vbNewLine)
                Else
                    Dim strDecision As String
                    ' Prints one minus the stored value with a decision: Accept when one minus the
                    ' value rounded to four decimals exceeds 0.05. A stored 0.80 prints
                    ' 0.2000(Accept), and 0.97 prints 0.0300(NotAccept).
                    If 1.0 - CType(Format(decHPValue, "0.0000"), Double) > 0.05 Then
                        strDecision = "Accept"
                    Else
                        strDecision = "NotAccept"
                    End If

                    rightTmp = IIf(rightTmp = "", Format(1 - decHPValue, "0.0000") & "(" & strDecision & ")" & vbNewLine, rightTmp + Format(1 - decHPValue, "0.0000") & "(" & strDecision & ")" & vbNewLine)
                End If
            End If
            SF.Alignment = StringAlignment.Far
            SF.LineAlignment = StringAlignment.Near
            ' The statistics sit to the right of the frame, with the names in the left two thirds
            ' of the leftover width and the values right-aligned in the last third, both as tall
            ' as BarAreaHeight.
            rectangle1 = New RectangleF(intChartLeft + intBarAreaWidth, intYAxisMarkY, (intWidthOfChart - (intLeftSpaceOfChart + intWidthOfLegend + 25 + intBarAreaWidth)) * 2 / 3, intBarAreaHeight)
            graphic2.DrawString(leftTmp, fontXLabel, brushT, rectangle1, SF)
            SF.Alignment = StringAlignment.Far
            SF.LineAlignment = StringAlignment.Near
            rectangle1 = New RectangleF(intChartLeft + intBarAreaWidth + (intWidthOfChart - (intLeftSpaceOfChart + intWidthOfLegend + 25 + intBarAreaWidth)) * 2 / 3, intYAxisMarkY, (intWidthOfChart - (intLeftSpaceOfChart + intWidthOfLegend + 25 + intBarAreaWidth)) / 3, intBarAreaHeight)
            graphic2.DrawString(rightTmp, fontXLabel, brushT, rectangle1, SF)
            ' The X title goes under the label space.
            rectangle1 = New RectangleF(intChartLeft, intChartBottom + intTopSpaceOfChart + intBottomSpaceOfChart, intBarAreaWidth, 20)

            SF.Alignment = StringAlignment.Center
            graphic2.DrawString(strXTitle, fontXTitle, brushT, rectangle1, SF)
        Else
            rectangle1 = New RectangleF(intChartLeft, intChartBottom + intTopSpaceOfChart + intBottomSpaceOfChart, intBarAreaWidth, 20)
            graphic2.DrawString(strXTitle, fontXTitle, brushT, rectangle1, SF)
        End If

        ' draw Y axis title
        SF.FormatFlags = StringFormatFlags.DirectionVertical
        ' The Y title is vertical text in a 20-pixel strip at the chart's left edge.
        rectangle1 = New RectangleF(intChartLeft - intLeftSpaceOfChart - intLeftSpace, intChartBottom - intHeightOfBarArea, 20, intHeightOfBarArea)
        SF.Alignment = StringAlignment.Center
        graphic2.DrawString(strYTitle, fontYTitle, brushF, rectangle1, SF)

        ' draw legend
        If bolDisplayLegend = True Then
            ' The legend is a bordered box with entries in columns of ten; each new column starts
            ' 15 plus the widest name pixels to the right.
            graphic2.DrawRectangle(New Pen(Color.Black, 1), intLeftOfLegend, intTopOfLegend, intWidthOfLegend, intHeightOfLegend)
            intLegendItemX = intLeftOfLegend
            intLegendItemY = intTopOfLegend
            intMaxDigitOfYAxisValue = funGetMaxLengthForLegend1()

            index = 0
            For i = 0 To colBars.Count - 1

                tmpBar = CType(colBars(i), Bar)
                ' With LegendUnique, a name already listed is skipped, and index counts only the
                ' entries drawn, so the columns fill without gaps.
                If (bolLegendUnique = False) OrElse (arrActualBarName.Contains(tmpBar.Name) = False) Then
                    If (index Mod 10 = 0) Then
                        intLegendItemX = intLeftOfLegend + (15 + intMaxDigitOfYAxisValue) * (index / 10)
                        intLegendItemY = intTopOfLegend
                    End If

                    graphic2.FillRectangle(New SolidBrush(arrColors(i)), intLegendItemX + 7, intLegendItemY + fontLegend.Height * (index Mod 10) + 7, 10, 10)
                    graphic2.DrawString(tmpBar.Name, fontLegend, brushLegendText, intLegendItemX + 17, intLegendItemY + fontLegend.Height * (index Mod 10) + 7)
                    index = index + 1
                    arrActualBarName.Add(tmpBar.Name)
                End If
            Next
        End If

        ' The chart passes through a JPEG in memory: one Bitmap read from the stream is handed
        ' back to the caller, and another image from it is shown in picBarChart. The stream is
        ' left open, because GDI+ images created from a stream read from it for their whole life.
        Try
            bm2.Save(msMemoryStreamforBarChart, Imaging.ImageFormat.Jpeg)
            Dim bm As New Bitmap(msMemoryStreamforBarChart)
            image = bm
            ' show the chart in the picture box
            picBarChart.Image = System.Drawing.Image.FromStream(msMemoryStreamforBarChart)
            picBarChart.Width = intWidthOfChart
            picBarChart.Height = intHeightOfChart

            ' When the chart is larger than the control in either direction, the picture box fills
            ' the control and auto-scrolling covers the overflow.
            If intWidthOfChart > Me.Width AndAlso intHeightOfChart > Me.Height Then
                picBarChart.Dock = DockStyle.Fill
                Me.AutoScroll = True
                Me.AutoScrollMargin = New Size(intWidthOfChart - Me.Width, intHeightOfChart - Me.Height)
                Me.AutoScrollMinSize = New Size(Me.Width, Me.Height)
            ElseIf intWidthOfChart > Me.Width Then
                picBarChart.Dock = DockStyle.Fill
                Me.AutoScroll = True
                Me.AutoScrollMargin = New Size(intWidthOfChart - Me.Width, 0)
                Me.AutoScrollMinSize = New Size(Me.Width, 0)
            ElseIf intHeightOfChart > Me.Height Then
                picBarChart.Dock = DockStyle.Fill
                Me.AutoScroll = True
                Me.AutoScrollMargin = New Size(0, intHeightOfChart - Me.Height)
                Me.AutoScrollMinSize = New Size(0, Me.Height)
            End If
        Catch ex As Exception
            ' Any error in this block ends the draw without reaching the caller. Finally frees the
            ' drawing surface and bitmap either way, and the JPEG copies no longer depend on them.
            Exit Sub
        Finally
            graphic2.Dispose()
            bm2.Dispose()
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Standard normal cumulative probability P(Z ≤ z) by trapezoid integration from -7 to z, with
    ''' 200 points per rounded unit of span and at least 200; z above 7 returns 1. For z = 0 the
    ''' span is 7, giving 1400 points with a step of 0.005 and a result close to 0.5.
    ''' </summary>
    Private Function funOOSCapability(ByVal decZValue As Decimal)
        Dim arrNormal() As Double
        Dim i As Integer, intNoOfPoint As Integer
        Dim a As Double, dblStep As Double, x As Double, dblProbability As Double
        If decZValue > 7 Then
            dblProbability = 1
            Return dblProbability
        Else
            dblStep = decZValue - (-7)
            If Math.Round(dblStep) > 0 Then
                intNoOfPoint = 200 * CInt(Math.Round(dblStep))
            Else
                intNoOfPoint = 200
            End If
            ReDim arrNormal(intNoOfPoint)
            dblStep = dblStep / intNoOfPoint
            For i = 0 To intNoOfPoint
                x = -7 + dblStep * i
                a = Math.Exp(-0.5 * (x ^ 2))
                arrNormal(i) = 1 / Math.Sqrt(2 * Math.PI) * a
            Next
            ' integrate the normal density with the trapezoid rule
            For i = 1 To intNoOfPoint
                ' Each slot is overwritten by the trapezoid area between points i − 1 and i, and
                ' the areas are summed.
                arrNormal(i - 1) = (arrNormal(i - 1) + arrNormal(i)) * dblStep / 2
                dblProbability += arrNormal(i - 1)
            Next
            Return dblProbability
        End If
    End Function

#Region "The Sort function "

    ''' <summary>
    ''' Swaps list positions only; each bar keeps its Index.
    ''' </summary>
    Private Sub swapBars(ByVal intStart As Integer, ByVal intDest As Integer)
        Dim tmpBar As Bar
        tmpBar = colActualBars.Item(intStart)
        colActualBars.Item(intStart) = colActualBars.Item(intDest)
        colActualBars.Item(intDest) = tmpBar
    End Sub

    ''' <summary>
    ''' Hoare partition around the SortValue of the first element. Scanning inward, a value at least
    ''' the pivot on the left is swapped with one at most the pivot on the right until the scans
    ''' cross; then the pivot moves to its final slot, whose position is returned through the
    ''' function name. For sort values 5, 2, 8, 1, the 8 and 1 swap, the scans cross, and the pivot
    ''' moves to position 2, giving 1, 2, 5, 8.
    ''' </summary>
    Private Function funPartition(ByVal intLow As Integer, ByVal intHigh As Integer) As Integer
        Dim intCenter As Integer, decPivot As Double
        intCenter = intLow
        funPartition = intHigh + 1
        decPivot = colActualBars.Item(intLow).sortValue

        Do
            Do
                intCenter = intCenter + 1
            Loop Until intCenter > intHigh OrElse colActualBars.Item(intCenter).sortValue >= decPivot
            Do
                funPartition = funPartition - 1
            Loop Until funPartition <= intLow OrElse colActualBars.Item(funPartition).sortvalue <= decPivot
            If intCenter < funPartition Then
                Call swapBars(intCenter, funPartition)
            End If
        Loop Until intCenter >= funPartition 'if pointers cross

        ' move the pivot to its final place
        If intLow <> funPartition Then
            Call swapBars(intLow, funPartition)
        End If
    End Function

    ''' <summary>
    ''' Recursive quicksort, ascending by SortValue. The slot returned by funPartition is already
    ''' final, so both halves leave it out.
    ''' </summary>
    Private Sub funQuickSort(ByVal intLow As Integer, ByVal intHigh As Integer)
        Dim intDivide As Integer
        If intLow < intHigh Then 'if lower bound less than upper bound
            intDivide = funPartition(intLow, intHigh)
            funQuickSort(intLow, intDivide - 1)
            funQuickSort(intDivide + 1, intHigh)
        End If
    End Sub

    ''' <summary>
    ''' Swaps pairs from both ends toward the middle: with 5 bars it swaps 0 with 4 and 1 with 3 and
    ''' leaves 2 in place.
    ''' </summary>
    Private Sub funReverseBars()
        Dim intLooper As Integer
        For intLooper = 0 To (colActualBars.Count \ 2) - 1
            Call swapBars(intLooper, colActualBars.Count - intLooper - 1)
        Next
    End Sub

    ''' <summary>
    ''' The sort function sorts items in the collection in the specified order.
    ''' </summary>
    Public Function sort()
        ' Sorts only the full list; colBars takes the new order at the next draw. Bars with equal
        ' SortValue may change their relative order.
        Call funQuickSort(0, colActualBars.Count - 1)
        If estSortType = SortTypeDataType.SortDesc Then
            Call funReverseBars()
        End If
    End Function
#End Region

#Region "add Ultra Label to Chart"
    Public Function GetBars() As ArrayList
        ' Returns the live list, so changes made to it change the control's bars.
        Return colActualBars
    End Function

    Public Function AddLabelsToChart(ByVal tmpBar As Bar, ByVal i As Integer)
        ' Labels from the previous draw are dropped when the first bar of a new pass arrives.
        If i = 0 Then
            picBarChart.Controls.Clear()
        End If
        Select Case SelectionMode
            Case SelectionModeDataType.SelectNone
            Case Else

                ' Create an UltraLabel over the bar
                Dim myLabel As New UltraLabel()
                ' The label covers exactly the rectangle that DrawChart stored on the bar, in
                ' bitmap pixels.
                myLabel.Height = tmpBar.Height
                myLabel.Width = intBarWidth
                myLabel.BackColor = Color.Transparent
                myLabel.Appearance.BackColor2 = System.Drawing.ColorTranslator.FromWin32(tmpBar.FillColor2)
                myLabel.Appearance.BackGradientStyle = tmpBar.GradientStyle
                myLabel.Location = New System.Drawing.Point(tmpBar.Left, tmpBar.Top)
                ' The name carries the bar's position in colBars, which ClickedBar reads back: bar
                ' 12 becomes "Bar12".
                myLabel.Name = "Bar" & i
                myLabel.BorderStyleOuter = Infragistics.Win.UIElementBorderStyle.Default

                ' add the event handler for clicked
                AddHandler myLabel.Click, AddressOf Me.ClickedBar

                picBarChart.Controls.Add(myLabel)
        End Select
    End Function

    ''' <summary>
    ''' Raises the BarChartClicked event
    ''' </summary>
    Protected Overridable Sub ChartClicked(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RaiseEvent BarChartClicked(sender, e)
    End Sub

    ''' <summary>
    ''' Toggles the selection of the clicked bar and raises the BarClicked event
    ''' </summary>
    Protected Overridable Sub ClickedBar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim bolSelected As Boolean = True
        ' The number after "Bar" is the position in colBars, so "Bar12" selects colBars(12). It
        ' matches only while colBars is in the order of the last DrawChart.
        intSelectedButton = CInt(Mid(sender.name, 4))
        Dim tmpBar As Bar
        tmpBar = colBars(CInt(Mid(sender.name, 4)))
        Select Case intSelectionMode
            Case SelectionModeDataType.SelectNone

            ' In unique mode every selection is cleared first, so the toggle below always selects
            ' the clicked bar, even one that was already selected.
            Case SelectionModeDataType.SelectUnique
                ' only one bar can be selected at once
                ' unselect all first
                UnSelectAll()
            Case SelectionModeDataType.SelectMulti
                ' selection is all that counts
        End Select
        ' toggle selection
        tmpBar.Selected = tmpBar.Selected Xor bolSelected

        ' A selected bar gets an inset border with one pixel of padding; a deselected bar loses
        ' both borders.
        If tmpBar.Selected = True Then
            sender.BorderStyleInner = Infragistics.Win.UIElementBorderStyle.Inset
            sender.BorderStyleOuter = Infragistics.Win.UIElementBorderStyle.Inset
            sender.InnerBorderPadding = New Size(1, 1)
        Else
            sender.BorderStyleInner = Infragistics.Win.UIElementBorderStyle.None
            sender.BorderStyleOuter = Infragistics.Win.UIElementBorderStyle.None
        End If

        ' Raised after the selection and border are updated, and passes the bar object itself.
        RaiseEvent BarClicked(sender, e, tmpBar)
    End Sub

    ''' <summary>
    ''' Resets the borders of every UltraLabel on the picture box and clears Selected on the visible
    ''' bars in colBars; other bars are not touched.
    ''' </summary>
    Public Sub UnSelectAll()
        Dim i As Integer
        Dim mycontrol As Control
        Dim mylabel As UltraLabel
        Dim tmpbar As Bar
        ' reset the border of every bar label
        For i = 0 To picBarChart.Controls.Count - 1
            mycontrol = picBarChart.Controls.Item(i)
            If mycontrol.GetType() Is GetType(UltraLabel) Then
                mylabel = CType(mycontrol, UltraLabel)
                mylabel.BorderStyleInner = Infragistics.Win.UIElementBorderStyle.None
                mylabel.BorderStyleOuter = Infragistics.Win.UIElementBorderStyle.None
            End If
        Next
        For i = 0 To colBars.Count - 1
            tmpbar = CType(colBars.Item(i), Bar)
            tmpbar.Selected = False
        Next
    End Sub

    Public Function GetDisplayedBars() As ArrayList
        ' Refreshes the visible list only when both lists already hold bars, so before the first
        ' draw the result is the empty list. The returned list is the live one.
        If colBars.Count > 0 AndAlso colActualBars.Count > 0 Then
            GetBarsToDisplay()
        End If
        Return colBars
    End Function

    ''' <summary>
    ''' Puts the bar into the slot of the first bar with the same Index.
    ''' </summary>
    Private Sub replaceBar(ByVal intIndex As Integer, ByVal tmpBar As Bar)
        Dim intCountLooper As Integer
        For intCountLooper = 0 To colActualBars.Count - 1
            If colActualBars.Item(intCountLooper).index = intIndex Then
                colActualBars.Item(intCountLooper) = tmpBar
                Exit For
            End If
        Next
    End Sub
#End Region

    ''' <summary>
    ''' The clear function delete all the items in the collection.
    ''' </summary>
    Public Sub Clear()
        ' Unlike RemoveAll, this also empties both box lists.
        colBars.Clear()
        colActualBars.Clear()
        colBoxes.Clear()
        colActualBoxes.Clear()
    End Sub

    Private Sub ZenvotoBarChart_BackgroundImageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.BackgroundImageChanged

    End Sub

    ''' <summary>
    ''' A click on the picture box outside the bar labels raises BarChartClicked.
    ''' </summary>
    Private Sub picBarChart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picBarChart.Click
        RaiseEvent BarChartClicked(sender, e)
    End Sub

#Region "normal density"
    ''' <summary>
    ''' Normal density at x: at x equal to the mean with a deviation of 2 it is 1 / (√(2π) × 2) ≈
    ''' 0.1995. Sd must not be zero.
    ''' </summary>
    Private Function fundNorm(ByVal x As Decimal, ByVal Mean As Decimal, ByVal Sd As Decimal) As Decimal
        fundNorm = Math.E ^ (-0.5 * ((x - Mean) / Sd) ^ 2) / (Math.Sqrt(2 * Math.PI) * Sd)
    End Function
#End Region

#Region "new draw function "

    ''' <summary>
    ''' Draw the Bar Chart
    ''' </summary>
    Public Sub DrawBarChart()
        ' the initial for draw the barchart
        Dim intStartX, intStartY, intYAxisMarkX, intYAxisMarkY As Integer
        ' Title height, reserved above the plotting area.
        Dim fontHeightT As Integer = fontTitle12.Height
        Dim intWidthOfChartArea As Integer = 0
        Dim intHeightOfChartArea As Integer = 0
        Dim decIntervalXAxis, decIntervalYAxis As Decimal
        Dim XRatio, YRatio As Single
        Dim rectangle1, rectangle2 As RectangleF
        Dim SF As New StringFormat
        Dim sngLabelX As Single = 0
        Dim sngLabelY As Single = 0
        Dim i As Integer
        Dim arrvalue, arrXAxisMark As ArrayList
        Dim bmBarChart As Bitmap
        Dim grapBarChart As Graphics

        Dim bshBarName As New SolidBrush(Color.Black)
        Dim bshTitle As New SolidBrush(Color.Blue)
        Dim intMaxValue As Integer
        Dim intDisplayedBarSize As Integer
        ' Copies of ChartWidth and ChartHeight; this chart is always exactly that size.
        Dim intChartWidth As Integer = ChartWidth
        Dim intChartHeight As Integer = ChartHeight

        Dim msMemoryStreamBarChart As New MemoryStream
        ' create place for the bar chart
        bmBarChart = New System.Drawing.Bitmap(intChartWidth, intChartHeight)
        grapBarChart = System.Drawing.Graphics.FromImage(bmBarChart)
        grapBarChart.FillRectangle(New SolidBrush(Color.White), 0, 0, intChartWidth, intChartHeight)

        ' The zeroed widths stay in the fields for later draws.
        If bolYAxisValue = False Then
            intYLabelWidth = 0
        End If

        If bolXAxisValue = False Then
            intXLabelHeight = 0
        End If

        ' The plotting area is what remains after labels, titles and spaces: a 400-pixel chart
        ' with 30-pixel Y labels, a 30-pixel Y title and no side spaces leaves 340 pixels.
        intWidthOfChartArea = intChartWidth - intYLabelWidth - intYHorizontalLabelWidth - intRightSpace - intLeftSpace
        intHeightOfChartArea = intChartHeight - intXLabelHeight - fontHeightT - intXVerticleLabelHeight - intTopSpace - intBottomSpace - intTitleToChartSpace - intXLabeltoChartDistence

        ' Top left corner of the plotting area; intYAxisMarkY below is its bottom, which also
        ' includes the X label distance.
        intStartX = intLeftSpace + intYLabelWidth + intYHorizontalLabelWidth
        intStartY = intTopSpace + fontHeightT + intTitleToChartSpace

        ' find the origin of the axes
        intYAxisMarkX = intStartX
        intYAxisMarkY = intStartY + intHeightOfChartArea + intXLabeltoChartDistence

        ' draw chart title
        rectangle1 = New RectangleF(intStartX, intTopSpace, intWidthOfChartArea, fontHeightT)
        SF.Alignment = StringAlignment.Center
        SF.LineAlignment = StringAlignment.Center

        grapBarChart.DrawString(strTitle, fontTitle12, bshTitle, rectangle1, SF)
        GetBarsToDisplay()

        ' The sum of unscaled values for the curve, and the largest value rounded to an Integer.
        decHDataCount = 0
        Dim decInterval As Decimal
        Dim tmpBar As Bar
        Dim grapBarChart2 As Graphics
        For i = 0 To colBars.Count - 1
            tmpBar = CType(colBars(i), Bar)
            decHDataCount += tmpBar.Value
            intMaxValue = Math.Max(intMaxValue, tmpBar.Value)
        Next

        ' calculate number of interval in x axis
        If intMaxValue > dreXAxis.DisplayTo Then
            ' When a bar is longer than the display range, the right-side extra columns are
            ' dropped, and the field stays zero for later draws.
            intChartAreaRightSpace = 0
        End If

        ' The range span minus one, for example 9 for a range of 0 to 10.
        intDisplayedBarSize = dreXAxis.DisplayTo - dreXAxis.DisplayFrom - 1
        ' set x interval value
        SF.Alignment = StringAlignment.Center
        SF.LineAlignment = StringAlignment.Center

        ' Equal range ends reset the count to 1 before the maximum below, which then keeps 1
        ' because the span minus one is negative.
        If dreXAxis.DisplayTo = dreXAxis.DisplayFrom Then
            intNoOfIntervalInXAxis = 1
        End If

        ' The count only grows: it is the larger of the span minus one and the stored count, and
        ' it is stored back. A range of 0 to 10 with a stored 1 gives 9 intervals.
        intNoOfIntervalInXAxis = Math.Max(intDisplayedBarSize, intNoOfIntervalInXAxis)
        ' Value per X interval and pixels per X interval: 10 over 9 intervals is about 1.11, and
        ' 340 pixels over 9 intervals is about 37.8.
        XRatio = (dreXAxis.DisplayTo - dreXAxis.DisplayFrom) / intNoOfIntervalInXAxis
        decIntervalXAxis = (intWidthOfChartArea - intChartAreaRightSpace) / intNoOfIntervalInXAxis

        ' draw X axis title
        rectangle2 = New RectangleF(intYAxisMarkX, intYAxisMarkY + intXLabelHeight, intWidthOfChartArea, intXVerticleLabelHeight)
        grapBarChart.DrawString(strXTitle, fontXTitle12, bshBarName, rectangle2, SF)

        ' draw y axis marks and value
        If dreYAxis.DisplayTo = dreYAxis.DisplayFrom Then
            ' The same reset for the Y axis.
            intNoOfIntervalInYAxis = 1
        End If

        ' YRatio is the value per Y interval and decIntervalYAxis its pixel height. Each bar takes
        ' one Y interval as its row, bar i in row i counted from the bottom.
        YRatio = (dreYAxis.DisplayTo - dreYAxis.DisplayFrom) / intNoOfIntervalInYAxis
        decIntervalYAxis = intHeightOfChartArea / intNoOfIntervalInYAxis

        ' Rotated 270 degrees at the bottom left, so the Y title reads upwards along the plotting
        ' height.
        grapBarChart2 = System.Drawing.Graphics.FromImage(bmBarChart)
        grapBarChart2.TranslateTransform(intLeftSpace, intYAxisMarkY)
        grapBarChart2.RotateTransform(270)

        rectangle2 = New RectangleF(0, 0, intHeightOfChartArea, intYLabelWidth)
        grapBarChart2.DrawString(strYTitle, fontYTitle12, bshBarName, rectangle2, SF)
        SF.Alignment = StringAlignment.Far
        SF.LineAlignment = StringAlignment.Far
        SF.FormatFlags = 0

        ' Draws n + 1 labels and grid lines, from DisplayFrom at the bottom to DisplayTo at the
        ' top, formatted with "0.####": 2.5 prints 2.5 and 3 prints 3.
        For i = 0 To intNoOfIntervalInYAxis
            sngLabelX = intYAxisMarkX - intYLabelWidth - intYLabeltoChartDistence
            sngLabelY = intYAxisMarkY - decIntervalYAxis * i - 0.5 * fontYLabel9.Height
            If bolYAxisValue Then
                rectangle2 = New RectangleF(sngLabelX, sngLabelY, intYLabelWidth, fontYLabel9.Height)
                grapBarChart.DrawString(Format(dreYAxis.DisplayFrom + YRatio * i, "0.####"), fontYLabel9, bshBarName, rectangle2, SF)
            End If
            grapBarChart.DrawLine(New Pen(Color.LightGray), intYAxisMarkX, CInt(intYAxisMarkY - decIntervalYAxis * i), intYAxisMarkX + intWidthOfChartArea, CInt(intYAxisMarkY - decIntervalYAxis * i))
        Next

        ' collect the labels of the X axis within the display range
        arrvalue = New ArrayList

        ' With custom marks and X values shown, the labels are a blank for the origin, then the
        ' marks from DisplayFrom up to the smaller of DisplayTo and the mark count, then blanks up
        ' to the interval count. Marks A, B, C, D with a range of 1 to 3 give blank, B, C; the
        ' padding loop continues i from where the first loop stopped.
        If Not IsNothing(dreXAxis.GetXAxisMark()) AndAlso bolXAxisValue = True Then

            arrXAxisMark = New ArrayList
            arrXAxisMark = dreXAxis.GetXAxisMark()
            arrvalue.Add(" ")
            For i = dreXAxis.DisplayFrom To Math.Min(dreXAxis.DisplayTo, arrXAxisMark.Count) - 1
                arrvalue.Add(arrXAxisMark.Item(i))
            Next

            For i = i To intNoOfIntervalInXAxis - 1
                arrvalue.Add(" ")
            Next
        Else
            ' Otherwise the labels are the numbers XRatio × i for each i from DisplayFrom to
            ' DisplayTo; equal ends give an empty label followed by DisplayFrom.
            If dreXAxis.DisplayFrom = dreXAxis.DisplayTo Then
                arrvalue.Add("")
                arrvalue.Add(dreXAxis.DisplayFrom)
            Else
                For i = dreXAxis.DisplayFrom To dreXAxis.DisplayTo
                    arrvalue.Add(XRatio * i)
                Next
            End If
        End If

        ' Extra labels for the right-side space, one per interval while space remains: 50 pixels
        ' of space with 20-pixel intervals adds 2.
        decInterval = intChartAreaRightSpace - decIntervalXAxis
        While decInterval > 0
            If Not IsNothing(dreXAxis.GetXAxisMark()) AndAlso bolXAxisValue = True Then
                arrvalue.Add(" ")
            Else
                arrvalue.Add(XRatio * i)
            End If
            decInterval = decInterval - decIntervalXAxis
            i += 1
        End While

        ' Vertical labels are aligned to the far end, so they end next to the axis.
        If isXAxisShowVertical Then
            SF.Alignment = StringAlignment.Far
            SF.LineAlignment = StringAlignment.Far
        Else
            SF.Alignment = StringAlignment.Near
            SF.LineAlignment = StringAlignment.Near
        End If

        SF.FormatFlags = 0
        ' One label and one vertical grid line per integer step of the range, starting at the
        ' origin. Label i is arrvalue(i), so in the custom-mark case the origin gets the leading
        ' blank.
        For i = 0 To dreXAxis.DisplayTo - dreXAxis.DisplayFrom Step 1
            ' Each label is shifted left by half the font height so that it sits near its grid
            ' line.
            sngLabelX = intYAxisMarkX + i * decIntervalXAxis - fontXLabel.Height * 0.5
            sngLabelY = intYAxisMarkY + intXLabeltoChartDistence
            If bolXAxisValue Then
                grapBarChart2 = System.Drawing.Graphics.FromImage(bmBarChart)
                ' For vertical labels the Graphics is rotated at the bottom of the label strip,
                ' and the rectangle's Y becomes the horizontal position.
                If isXAxisShowVertical Then
                    grapBarChart2.TranslateTransform(0, intYAxisMarkY + intXVerticleLabelHeight)
                    grapBarChart2.RotateTransform(270)
                    rectangle2 = New RectangleF(0, sngLabelX, intXVerticleLabelHeight, fontXLabel.Height)
                    grapBarChart2.DrawString(arrvalue(i), fontXLabel, bshBarName, rectangle2, SF)
                Else
                    rectangle2 = New RectangleF(sngLabelX, sngLabelY, decIntervalXAxis, fontXLabel.Height)
                    grapBarChart2.DrawString(arrvalue(i), fontXLabel, bshBarName, rectangle2, SF)
                End If
                grapBarChart2.Dispose()
            End If
            grapBarChart.DrawLine(New Pen(Color.LightGray), intYAxisMarkX + i * decIntervalXAxis, intYAxisMarkY, intYAxisMarkX + i * decIntervalXAxis, intYAxisMarkY - intHeightOfChartArea)
        Next

        ' Draws the extra right-side columns, continuing the label index and x position from the
        ' previous loop.
        decInterval = intChartAreaRightSpace - decIntervalXAxis
        While decInterval > 0
            sngLabelX = intYAxisMarkX + i * decIntervalXAxis - fontXLabel.Height * 0.5
            sngLabelY = intYAxisMarkY - intXLabeltoChartDistence
            If bolXAxisValue Then
                grapBarChart2 = System.Drawing.Graphics.FromImage(bmBarChart)
                If isXAxisShowVertical Then
                    grapBarChart2.TranslateTransform(0, intYAxisMarkY + intXVerticleLabelHeight)
                    grapBarChart2.RotateTransform(270)
                    rectangle2 = New RectangleF(0, sngLabelX, intXVerticleLabelHeight, fontXLabel.Height)
                    grapBarChart2.DrawString(arrvalue(i), fontXLabel, bshBarName, rectangle2, SF)
                Else
                    rectangle2 = New RectangleF(sngLabelX, sngLabelY, CSng(decIntervalXAxis), fontXLabel.Height)
                    grapBarChart2.DrawString(arrvalue(i), fontXLabel, bshBarName, rectangle2, SF)
                End If
                grapBarChart2.Dispose()
            End If
            grapBarChart.DrawLine(New Pen(Color.LightGray), CSng(intYAxisMarkX + i * decIntervalXAxis), intYAxisMarkY, CSng(intYAxisMarkX + i * decIntervalXAxis), intYAxisMarkY - intHeightOfChartArea)
            decInterval = decInterval - decIntervalXAxis
            i += 1
        End While

        SF.Alignment = StringAlignment.Near
        SF.LineAlignment = StringAlignment.Near

        ' Writes DisplayFrom at the first column and DisplayTo at the last drawn column.
        If isXAxisShowFromAndTo Then
            rectangle2 = New RectangleF(intYAxisMarkX - fontXLabel.Height * 0.5, intYAxisMarkY - intXLabeltoChartDistence, 40, fontXLabel.Height)
            grapBarChart.DrawString(dreXAxis.DisplayFrom, fontXLabel, bshBarName, rectangle2, SF)

            rectangle2 = New RectangleF(intYAxisMarkX + (i - 1) * decIntervalXAxis - fontXLabel.Height * 0.5, intYAxisMarkY - intXLabeltoChartDistence, 40, fontXLabel.Height)
            grapBarChart.DrawString(dreXAxis.DisplayTo, fontXLabel, bshBarName, rectangle2, SF)
        End If

        ' draw bar value
        SF.Alignment = StringAlignment.Near
        SF.LineAlignment = StringAlignment.Near
        SF.FormatFlags = 0

        For i = 0 To colBars.Count - 1
            tmpBar = CType(colBars(i), Bar)
            ' Only positive values beyond DisplayFrom get a bar. Its length is (the smaller of the
            ' value and DisplayTo, minus DisplayFrom) × pixels per X interval, so with DisplayFrom
            ' 0, 30-pixel intervals and a value of 4 the bar is 120 pixels long.
            If tmpBar.Value > 0 Then
                If tmpBar.Value - dreXAxis.DisplayFrom > 0 Then
                    rectangle2 = New RectangleF(CSng(intYAxisMarkX), CSng(intYAxisMarkY - decIntervalYAxis - i * decIntervalYAxis), CSng(CDec(Math.Min(tmpBar.Value, dreXAxis.DisplayTo) - dreXAxis.DisplayFrom) * decIntervalXAxis), CSng(decIntervalYAxis))

                    ' The gradient runs across each bar's own rectangle, from the start color to
                    ' the end color.
                    Dim linearGradientBrush1 As New LinearGradientBrush(rectangle2, ColorBarStartColor, ColorBarEndColor, LinearGradientMode.ForwardDiagonal)

                    grapBarChart.FillRectangle(linearGradientBrush1, rectangle2)
                End If
            End If

            ' The value is written at the bar's end, 10 pixels back and centred in its row; a bar
            ' with no length gets its value at the origin.
            If bolShowBarValue Then
                If tmpBar.Value - dreXAxis.DisplayFrom > 0 Then
                    rectangle2 = New RectangleF(CSng(intYAxisMarkX + CDec(Math.Min(tmpBar.Value, dreXAxis.DisplayTo) - dreXAxis.DisplayFrom) * decIntervalXAxis - 10), CSng(intYAxisMarkY - (i + 0.5) * decIntervalYAxis - fontYLabel9.Height * 0.5), 20, fontYLabel9.Height)
                    grapBarChart.DrawString(tmpBar.Value, fontYLabel9, Brushes.Black, rectangle2, SF)
                Else
                    rectangle2 = New RectangleF(intYAxisMarkX, CSng(intYAxisMarkY - (i + 0.5) * decIntervalYAxis - fontYLabel9.Height * 0.5), 20, fontYLabel9.Height)
                    grapBarChart.DrawString(tmpBar.Value, fontYLabel9, Brushes.Black, rectangle2, SF)
                End If
            End If
        Next

        ' Draws the normal curve sideways against the Y axis. For y rising from DisplayFrom one
        ' pixel row at a time, the x offset is the normal density at y (HistogramMean,
        ' HistogramVariance) times a scale built from plotting width, data count and Y span; it is
        ' moved left by DisplayFrom columns and clamped inside the plotting area.
        ' HistogramVariance must not be zero.
        If bolAddCurve Then
            Dim intCurveX2, intCurveX, intCurveY2, intCurveY As Decimal
            Dim decYCurveInterval As Decimal = New Decimal(dreYAxis.DisplayFrom)
            ' One curve step per pixel row: the Y span over the plotting height.
            Dim decYValueInterval As Decimal = New Decimal((dreYAxis.DisplayTo - dreYAxis.DisplayFrom) / intHeightOfChartArea)
            ' Pixels per Y unit, used to turn each y back into a row.
            Dim decXCurveInterval As Decimal = New Decimal((intYAxisMarkY - intStartY) / (dreYAxis.DisplayTo - dreYAxis.DisplayFrom))
            Dim decXValueInterval As Decimal = New Decimal(CSng((intWidthOfChartArea - intChartAreaRightSpace) * decHDataCount) * (dreYAxis.DisplayTo - dreYAxis.DisplayFrom) / (intNoOfIntervalInXAxis * intNoOfIntervalInYAxis))
            Dim intGapBetweenIntervalXAxis As Decimal = New Decimal((intWidthOfChartArea - intChartAreaRightSpace) / (dreXAxis.DisplayTo - dreXAxis.DisplayFrom))

            ' A plotting width no wider than the right-side space leaves the curve out.
            If intGapBetweenIntervalXAxis > 0 Then
                While CSng(decYCurveInterval) < dreYAxis.DisplayTo
                    intCurveY2 = New Decimal(intYAxisMarkY - (CSng(decYCurveInterval) - dreYAxis.DisplayFrom) * CSng(decXCurveInterval))
                    intCurveX2 = New Decimal(Math.Min(Math.Max(CSng(intStartX + fundNorm(decYCurveInterval, dblHMean, decHStdDev) * decXValueInterval) - dreXAxis.DisplayFrom * CSng(intGapBetweenIntervalXAxis), intStartX), intStartX + intWidthOfChartArea))
                    decYCurveInterval += decYValueInterval
                    intCurveY = New Decimal(intYAxisMarkY - (CSng(decYCurveInterval) - dreYAxis.DisplayFrom) * CSng(decXCurveInterval))
                    intCurveX = New Decimal(Math.Min(Math.Max(CSng(intStartX + fundNorm(decYCurveInterval, dblHMean, decHStdDev) * decXValueInterval) - dreXAxis.DisplayFrom * CSng(intGapBetweenIntervalXAxis), intStartX), intStartX + intWidthOfChartArea))

                    grapBarChart.DrawLine(New Pen(ColorCurveColor), CSng(intCurveX2), CSng(intCurveY2), CSng(intCurveX), CSng(intCurveY))
                End While
            End If
        End If

        ' The frame is four 2-pixel lines: top, left, bottom and right edges.
        grapBarChart.DrawLine(New Pen(Color.Black, 2), intStartX, intStartY, intStartX + intWidthOfChartArea, intStartY)
        grapBarChart.DrawLine(New Pen(Color.Black, 2), intStartX, intStartY, intYAxisMarkX, intYAxisMarkY)
        grapBarChart.DrawLine(New Pen(Color.Black, 2), intYAxisMarkX, intYAxisMarkY, intYAxisMarkX + intWidthOfChartArea, intYAxisMarkY)
        grapBarChart.DrawLine(New Pen(Color.Black, 2), intStartX + intWidthOfChartArea, intStartY, intYAxisMarkX + intWidthOfChartArea, intYAxisMarkY)

        ' draw y unit
        SF.Alignment = StringAlignment.Near
        SF.LineAlignment = StringAlignment.Near
        ' The unit is written in parentheses above the top left corner, for example "(mm)".
        If strYUnit <> "" Then
            rectangle2 = New RectangleF(intLeftSpace + intYLabelWidth + intYHorizontalLabelWidth - 10, intStartY - fontYLabelUnit.Height - 5, 60, fontYLabelUnit.Height)
            grapBarChart.DrawString("(" & strYUnit & ")", fontYLabelUnit, bshTitle, rectangle2, SF)
        End If

        ' Shown through a JPEG in memory, as in DrawChart; no click labels are created for this
        ' chart.
        bmBarChart.Save(msMemoryStreamBarChart, Imaging.ImageFormat.Jpeg)
        ' show the chart in the picture box
        picBarChart.Image = System.Drawing.Image.FromStream(msMemoryStreamBarChart)
        picBarChart.Width = intChartWidth
        picBarChart.Height = intChartHeight

    End Sub

    ''' <summary>
    ''' Get or set the start color of Box chart area
    ''' </summary>
    Public Property ColorBarStart2() As System.Drawing.Color
        Get
            Return ColorBarStartColor2
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ColorBarStartColor2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the end color of Box chart area
    ''' </summary>
    Public Property ColorBarEnd2() As System.Drawing.Color
        Get
            Return ColorBarEndColor2
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ColorBarEndColor2 = Value
        End Set
    End Property

    ''' <summary>
    ''' The Add function adds a box to the collection.
    ''' </summary>
    ''' <param name="tmpBox">The item to be added.</param>
    Public Function Add(ByVal tmpBox As Box)
        ' Index is the count before adding; boxes have no sort key.
        tmpBox.Index = colActualBoxes.Count
        colActualBoxes.Add(tmpBox)
    End Function

    ''' <summary>
    ''' Applies the same visibility and YFrom–YTo filter as GetBarsToDisplay to each box's value.
    ''' </summary>
    Private Sub GetBoxesToDisplay()
        Dim i As Integer
        colBoxes.Clear()
        For i = 0 To colActualBoxes.Count - 1
            If colActualBoxes(i).visible = True Then
                If YFrom > 0 AndAlso YTo > YFrom Then
                    ' if Y range is allowed, only display box within range
                    If colActualBoxes(i).value >= YFrom AndAlso colActualBoxes(i).value <= YTo Then
                        colBoxes.Add(colActualBoxes(i))
                    End If
                Else
                    ' if there are no range specified display everything
                    colBoxes.Add(colActualBoxes(i))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Get or set the data points of the box plot.
    ''' </summary>
    Public Property DataPointValue() As BoxplotDataPoint
        Get
            Return DatePointValue
        End Get
        Set(ByVal Value As BoxplotDataPoint)
            DatePointValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the cumulative sample sizes of the boxes.
    ''' </summary>
    Public Property ChangePointValue() As BoxplotDataPoint
        Get
            Return intSampleSize
        End Get
        Set(ByVal Value As BoxplotDataPoint)
            ' Running totals per box: with 5 points in the first box and 7 in the second, it holds
            ' 5 and 12.
            intSampleSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the length ratio of the whisker lines
    ''' </summary>
    Public Property LineLengthRatio() As Double
        Get
            Return intLineLengthRatio
        End Get
        Set(ByVal Value As Double)
            intLineLengthRatio = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the width ratio of Box
    ''' </summary>
    Public Property BoxLengthRatio() As Double
        Get
            Return intBoxLengthRatio
        End Get
        Set(ByVal Value As Double)
            intBoxLengthRatio = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set to decide if the side point should be added 
    ''' </summary>
    Public Property BoxplotAddPoint() As Boolean
        Get
            Return boolBoxplotAddPoint
        End Get
        Set(ByVal Value As Boolean)
            ' When set, DataPointValue and ChangePointValue must hold entries for every box drawn.
            boolBoxplotAddPoint = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the indicator vertical grid line of the chart
    ''' </summary>
    Public Property ShowXGridLine() As Boolean
        Get
            Return boolShowXGridLine
        End Get
        Set(ByVal Value As Boolean)
            boolShowXGridLine = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the indicator horizontal grid line of the chart 
    ''' </summary>
    Public Property ShowYGridLine() As Boolean
        Get
            Return boolShowYGridLine
        End Get
        Set(ByVal Value As Boolean)
            boolShowYGridLine = Value
        End Set
    End Property

    ''' <summary>
    ''' Draw the Box Plot Chart
    ''' </summary>
    Public Sub DrawBaxPlotChart()
        ' the initial for draw the box plot
        Dim intStartX, intStartY, intYAxisMarkX, intYAxisMarkY As Integer
        Dim fontHeightT As Integer = fontTitle12.Height
        Dim intWidthOfChartArea As Integer = 0
        Dim intHeightOfChartArea As Integer = 0
        Dim decIntervalXAxis, decIntervalYAxis As Decimal
        Dim XRatio, YRatio As Single
        Dim rectangle1, rectangle2 As RectangleF
        Dim SF As New StringFormat
        Dim sngLabelX As Single = 0
        Dim sngLabelY As Single = 0
        Dim i, j As Integer
        Dim arrvalue, arrXAxisMark As ArrayList
        Dim bmBarChart As Bitmap
        Dim grapBarChart As Graphics

        Dim bshBarName As New SolidBrush(Color.Black)
        Dim bshTitle As New SolidBrush(Color.Blue)
        Dim intDisplayedBarSize As Integer
        ' The exact chart size, as in DrawBarChart.
        Dim intChartWidth As Integer = ChartWidth
        Dim intChartHeight As Integer = ChartHeight

        Dim msMemoryStreamBarChart As New MemoryStream
        ' create place for the chart
        bmBarChart = New System.Drawing.Bitmap(intChartWidth, intChartHeight)
        grapBarChart = System.Drawing.Graphics.FromImage(bmBarChart)
        grapBarChart.FillRectangle(New SolidBrush(Color.White), 0, 0, intChartWidth, intChartHeight)

        ' As in DrawBarChart, the zeroed widths stay in the fields for later draws.
        If bolYAxisValue = False Then
            intYLabelWidth = 0
        End If

        If bolXAxisValue = False Then
            intXLabelHeight = 0
        End If

        ' The same plotting-area layout as DrawBarChart.
        intWidthOfChartArea = intChartWidth - intYLabelWidth - intYHorizontalLabelWidth - intRightSpace - intLeftSpace
        intHeightOfChartArea = intChartHeight - intXLabelHeight - fontHeightT - intXVerticleLabelHeight - intTopSpace - intBottomSpace - intTitleToChartSpace - intXLabeltoChartDistence

        intStartX = intLeftSpace + intYLabelWidth + intYHorizontalLabelWidth
        intStartY = intTopSpace + fontHeightT + intTitleToChartSpace

        ' find the origin of the axes
        intYAxisMarkX = intStartX
        intYAxisMarkY = intStartY + intHeightOfChartArea + intXLabeltoChartDistence

        ' draw chart title
        rectangle1 = New RectangleF(intStartX, intTopSpace, intWidthOfChartArea, fontHeightT)
        SF.Alignment = StringAlignment.Center
        SF.LineAlignment = StringAlignment.Center

        grapBarChart.DrawString(strTitle, fontTitle12, bshTitle, rectangle1, SF)
        GetBoxesToDisplay()
        ' Without both display ranges the method returns here, after the title but before anything
        ' is shown, so picBarChart keeps its previous image.
        If dreXAxis Is Nothing OrElse dreYAxis Is Nothing Then Exit Sub

        intDisplayedBarSize = dreXAxis.DisplayTo - dreXAxis.DisplayFrom - 1
        ' set x interval value
        SF.Alignment = StringAlignment.Center
        SF.LineAlignment = StringAlignment.Center

        If dreXAxis.DisplayTo = dreXAxis.DisplayFrom Then
            intNoOfIntervalInXAxis = 1
        End If

        ' The same interval rules as DrawBarChart, including the stored count that only grows.
        intNoOfIntervalInXAxis = Math.Max(intDisplayedBarSize, intNoOfIntervalInXAxis)
        XRatio = (dreXAxis.DisplayTo - dreXAxis.DisplayFrom) / intNoOfIntervalInXAxis
        decIntervalXAxis = (intWidthOfChartArea - intChartAreaRightSpace) / intNoOfIntervalInXAxis

        ' draw X axis title
        rectangle2 = New RectangleF(intYAxisMarkX, intYAxisMarkY + intXLabelHeight, intWidthOfChartArea, intXVerticleLabelHeight)
        grapBarChart.DrawString(strXTitle, fontXTitle12, bshBarName, rectangle2, SF)

        ' draw y axis marks and value
        If dreYAxis.DisplayTo = dreYAxis.DisplayFrom Then
            intNoOfIntervalInYAxis = 1
        End If

        ' Value and pixel height per Y interval; box values are mapped through both below.
        YRatio = (dreYAxis.DisplayTo - dreYAxis.DisplayFrom) / intNoOfIntervalInYAxis
        decIntervalYAxis = intHeightOfChartArea / intNoOfIntervalInYAxis

        Dim decInterval As Decimal
        Dim grapBarChart2 As Graphics = System.Drawing.Graphics.FromImage(bmBarChart)
        grapBarChart2.TranslateTransform(intLeftSpace, intYAxisMarkY)
        grapBarChart2.RotateTransform(270)

        rectangle2 = New RectangleF(0, 0, intHeightOfChartArea, intYLabelWidth)
        grapBarChart2.DrawString(strYTitle, fontYTitle12, bshBarName, rectangle2, SF)
        SF.Alignment = StringAlignment.Far
        SF.LineAlignment = StringAlignment.Far
        SF.FormatFlags = 0

        Dim tmpBox As Box
        Dim linearGradientBrush1 As LinearGradientBrush
        Dim SampleSizeGap As Integer

        ' Y labels as in DrawBarChart, with the grid lines following ShowYGridLine.
        For i = 0 To intNoOfIntervalInYAxis
            sngLabelX = intYAxisMarkX - intYLabelWidth - intYLabeltoChartDistence
            sngLabelY = intYAxisMarkY - decIntervalYAxis * i - 0.5 * fontYLabel9.Height
            If bolYAxisValue Then
                rectangle2 = New RectangleF(sngLabelX, sngLabelY, intYLabelWidth, fontYLabel9.Height)
                grapBarChart.DrawString(Format(dreYAxis.DisplayFrom + YRatio * i, "0.####"), fontYLabel9, bshBarName, rectangle2, SF)
            End If
            If boolShowYGridLine Then
                grapBarChart.DrawLine(New Pen(Color.LightGray), intYAxisMarkX, CInt(intYAxisMarkY - decIntervalYAxis * i), intYAxisMarkX + intWidthOfChartArea, CInt(intYAxisMarkY - decIntervalYAxis * i))
            End If
        Next

        ' collect the labels of the X axis within the display range
        arrvalue = New ArrayList

        ' The X labels are collected as in DrawBarChart.
        If Not IsNothing(dreXAxis.GetXAxisMark()) AndAlso bolXAxisValue = True Then

            arrXAxisMark = New ArrayList
            arrXAxisMark = dreXAxis.GetXAxisMark()
            arrvalue.Add(" ")
            For i = dreXAxis.DisplayFrom To Math.Min(dreXAxis.DisplayTo, arrXAxisMark.Count) - 1
                arrvalue.Add(arrXAxisMark.Item(i))
            Next

            For i = i To intNoOfIntervalInXAxis - 1
                arrvalue.Add(" ")
            Next
        Else
            If dreXAxis.DisplayFrom = dreXAxis.DisplayTo Then
                arrvalue.Add("")
                arrvalue.Add(dreXAxis.DisplayFrom)
            Else
                For i = dreXAxis.DisplayFrom To dreXAxis.DisplayTo
                    arrvalue.Add(XRatio * i)
                Next
            End If
        End If

        decInterval = intChartAreaRightSpace - decIntervalXAxis
        While decInterval > 0
            If Not IsNothing(dreXAxis.GetXAxisMark()) AndAlso bolXAxisValue = True Then
                arrvalue.Add(" ")
            Else
                arrvalue.Add(XRatio * i)
            End If
            decInterval = decInterval - decIntervalXAxis
            i += 1
        End While

        If isXAxisShowVertical Then
            SF.Alignment = StringAlignment.Far
            SF.LineAlignment = StringAlignment.Far
        Else
            SF.Alignment = StringAlignment.Near
            SF.LineAlignment = StringAlignment.Near
        End If

        SF.FormatFlags = 0
        For i = 0 To dreXAxis.DisplayTo - dreXAxis.DisplayFrom Step 1
            sngLabelX = intYAxisMarkX + i * decIntervalXAxis - fontXLabel.Height * 0.5
            sngLabelY = intYAxisMarkY + intXLabeltoChartDistence
            If bolXAxisValue Then
                grapBarChart2 = System.Drawing.Graphics.FromImage(bmBarChart)
                If isXAxisShowVertical Then
                    grapBarChart2.TranslateTransform(0, intYAxisMarkY + intXVerticleLabelHeight)
                    grapBarChart2.RotateTransform(270)
                    rectangle2 = New RectangleF(0, sngLabelX, intXVerticleLabelHeight, fontXLabel.Height)
                    grapBarChart2.DrawString(arrvalue(i), fontXLabel, bshBarName, rectangle2, SF)
                Else
                    rectangle2 = New RectangleF(sngLabelX, sngLabelY, decIntervalXAxis, fontXLabel.Height)
                    grapBarChart2.DrawString(arrvalue(i), fontXLabel, bshBarName, rectangle2, SF)
                End If
                grapBarChart2.Dispose()
            End If
            ' Vertical grid lines follow ShowXGridLine and also run up through the label distance
            ' to the top of the frame.
            If boolShowXGridLine Then
                grapBarChart.DrawLine(New Pen(Color.LightGray), intYAxisMarkX + i * decIntervalXAxis, intYAxisMarkY, intYAxisMarkX + i * decIntervalXAxis, intYAxisMarkY - intHeightOfChartArea - intXLabeltoChartDistence)
            End If
        Next

        ' The extra right-side columns, as in DrawBarChart.
        decInterval = intChartAreaRightSpace - decIntervalXAxis
        While decInterval > 0
            sngLabelX = intYAxisMarkX + i * decIntervalXAxis - fontXLabel.Height * 0.5
            sngLabelY = intYAxisMarkY - intXLabeltoChartDistence
            If bolXAxisValue Then
                grapBarChart2 = System.Drawing.Graphics.FromImage(bmBarChart)
                If isXAxisShowVertical Then
                    grapBarChart2.TranslateTransform(0, intYAxisMarkY + intXVerticleLabelHeight)
                    grapBarChart2.RotateTransform(270)
                    rectangle2 = New RectangleF(0, sngLabelX, intXVerticleLabelHeight, fontXLabel.Height)
                    grapBarChart2.DrawString(arrvalue(i), fontXLabel, bshBarName, rectangle2, SF)
                Else
                    rectangle2 = New RectangleF(sngLabelX, sngLabelY, CSng(decIntervalXAxis), fontXLabel.Height)
                    grapBarChart2.DrawString(arrvalue(i), fontXLabel, bshBarName, rectangle2, SF)
                End If
                grapBarChart2.Dispose()
            End If
            grapBarChart.DrawLine(New Pen(Color.LightGray), CSng(intYAxisMarkX + i * decIntervalXAxis), intYAxisMarkY, CSng(intYAxisMarkX + i * decIntervalXAxis), intYAxisMarkY - intHeightOfChartArea)
            decInterval = decInterval - decIntervalXAxis
            i += 1
        End While

        SF.Alignment = StringAlignment.Near
        SF.LineAlignment = StringAlignment.Near

        If isXAxisShowFromAndTo Then
            rectangle2 = New RectangleF(intYAxisMarkX - fontXLabel.Height * 0.5, intYAxisMarkY - intXLabeltoChartDistence, 40, fontXLabel.Height)
            grapBarChart.DrawString(dreXAxis.DisplayFrom, fontXLabel, bshBarName, rectangle2, SF)

            rectangle2 = New RectangleF(intYAxisMarkX + (i - 1) * decIntervalXAxis - fontXLabel.Height * 0.5, intYAxisMarkY - intXLabeltoChartDistence, 40, fontXLabel.Height)
            grapBarChart.DrawString(dreXAxis.DisplayTo, fontXLabel, bshBarName, rectangle2, SF)
        End If

        ' draw the boxes
        SF.Alignment = StringAlignment.Near
        SF.LineAlignment = StringAlignment.Near
        SF.FormatFlags = 0

        ' Resets the running offset into the data points for this draw.
        SampleSizeGap = 0
        ' Box width in pixels is twice BoxLengthRatio times one X interval, so 40-pixel intervals
        ' with 0.8 give 64. This overwrites the shared BarWidth, so a later DrawChart uses it.
        intBarWidth = CInt(decIntervalXAxis * intBoxLengthRatio * 2)

        ' Box i is centred on grid line i + 1, which leaves the origin column empty.
        For i = 0 To colBoxes.Count - 1
            tmpBox = CType(colBoxes(i), Box)
            ' draw the whiskers
            grapBarChart.DrawLine(New Pen(Color.Black, 1), CSng(intYAxisMarkX + decIntervalXAxis * (i + 1 - intLineLengthRatio)), CSng(intYAxisMarkY - (tmpBox.MaxValue - dreYAxis.DisplayFrom) * decIntervalYAxis / YRatio), CSng(intYAxisMarkX + decIntervalXAxis * (i + 1 + intLineLengthRatio)), CSng(intYAxisMarkY - (tmpBox.MaxValue - dreYAxis.DisplayFrom) * decIntervalYAxis / YRatio))
            grapBarChart.DrawLine(New Pen(Color.Black, 1), CSng(intYAxisMarkX + decIntervalXAxis * (i + 1 - intLineLengthRatio)), CSng(intYAxisMarkY - (tmpBox.MinValue - dreYAxis.DisplayFrom) * decIntervalYAxis / YRatio), CSng(intYAxisMarkX + decIntervalXAxis * (i + 1 + intLineLengthRatio)), CSng(intYAxisMarkY - (tmpBox.MinValue - dreYAxis.DisplayFrom) * decIntervalYAxis / YRatio))
            ' The vertical whisker runs from MinValue to MaxValue through the centre.
            grapBarChart.DrawLine(New Pen(Color.Black, 1), CSng(intYAxisMarkX + decIntervalXAxis * (i + 1)), CSng(intYAxisMarkY - (tmpBox.MinValue - dreYAxis.DisplayFrom) * decIntervalYAxis / YRatio), CSng(intYAxisMarkX + decIntervalXAxis * (i + 1)), CSng(intYAxisMarkY - (tmpBox.MaxValue - dreYAxis.DisplayFrom) * decIntervalYAxis / YRatio))

            ' The upper part, median to Q3, uses the main gradient and is skipped when it has no
            ' height.
            If tmpBox.Q3Value - tmpBox.MedValue > 0 Then
                rectangle2 = New RectangleF(CSng(intYAxisMarkX + decIntervalXAxis * (i + 1 - intBoxLengthRatio)), CSng(intYAxisMarkY - (tmpBox.Q3Value - dreYAxis.DisplayFrom) * decIntervalYAxis / YRatio), intBarWidth, CSng((tmpBox.Q3Value - tmpBox.MedValue) * decIntervalYAxis / YRatio))
                linearGradientBrush1 = New LinearGradientBrush(rectangle2, ColorBarStartColor, ColorBarEndColor, LinearGradientMode.ForwardDiagonal)
                grapBarChart.FillRectangle(linearGradientBrush1, rectangle2)
            End If

            ' The lower part, Q1 to median, uses the second gradient. A failure while filling it
            ' is ignored, and the box is drawn without it.
            If tmpBox.MedValue - tmpBox.Q1Value > 0 Then
                rectangle2 = New RectangleF(CSng(intYAxisMarkX + decIntervalXAxis * (i + 1 - intBoxLengthRatio)), CSng(intYAxisMarkY - (tmpBox.MedValue - dreYAxis.DisplayFrom) * decIntervalYAxis / YRatio), intBarWidth, CSng((tmpBox.MedValue - tmpBox.Q1Value) * decIntervalYAxis / YRatio))
                linearGradientBrush1 = New LinearGradientBrush(rectangle2, ColorBarStartColor2, ColorBarEndColor2, LinearGradientMode.ForwardDiagonal)
                Try
                    grapBarChart.FillRectangle(linearGradientBrush1, rectangle2)
                Catch ex As Exception

                End Try
            End If
            ' draw the median line
            grapBarChart.DrawLine(New Pen(Color.Black, 1), CSng(intYAxisMarkX + decIntervalXAxis * (i + 1 - intBoxLengthRatio)), CSng(intYAxisMarkY - (tmpBox.MedValue - dreYAxis.DisplayFrom) * decIntervalYAxis / YRatio), CSng(intYAxisMarkX + decIntervalXAxis * (i + 1 + intBoxLengthRatio)), CSng(intYAxisMarkY - (tmpBox.MedValue - dreYAxis.DisplayFrom) * decIntervalYAxis / YRatio))

            If boolBoxplotAddPoint Then
                ' Box i's points are the DataPointValue entries from the previous running total up
                ' to its own total minus one: totals of 5 and 12 give points 0 to 4 for box 0 and
                ' 5 to 11 for box 1. Each point is drawn as a small blue "+" just right of the
                ' box.
                If i > 0 Then
                    SampleSizeGap = ChangePointValue.GetValue()(i - 1)
                End If
                For j = 0 To ChangePointValue.GetValue()(i) - SampleSizeGap - 1
                    rectangle2 = New RectangleF(CSng(intYAxisMarkX + decIntervalXAxis * (i + 1 + intBoxLengthRatio)), intYAxisMarkY - (DatePointValue.GetValue()(SampleSizeGap + j) - dreYAxis.DisplayFrom) * decIntervalYAxis / YRatio - 5, 8, 8)
                    grapBarChart.DrawString("+", fontPLabel, Brushes.Blue, rectangle2, SF)
                Next
            End If
        Next

        ' Frame edges drawn last so they sit over the boxes and grid.
        grapBarChart.DrawLine(New Pen(Color.Black, 2), intStartX, intStartY, intStartX + intWidthOfChartArea, intStartY)
        grapBarChart.DrawLine(New Pen(Color.Black, 2), intStartX, intStartY, intYAxisMarkX, intYAxisMarkY)
        grapBarChart.DrawLine(New Pen(Color.Black, 2), intYAxisMarkX, intYAxisMarkY, intYAxisMarkX + intWidthOfChartArea, intYAxisMarkY)
        grapBarChart.DrawLine(New Pen(Color.Black, 2), intStartX + intWidthOfChartArea, intStartY, intYAxisMarkX + intWidthOfChartArea, intYAxisMarkY)

        ' draw y unit
        SF.Alignment = StringAlignment.Near
        SF.LineAlignment = StringAlignment.Near
        If strYUnit <> "" Then
            rectangle2 = New RectangleF(intLeftSpace + intYLabelWidth + intYHorizontalLabelWidth - 10, intStartY - fontYLabelUnit.Height - 5, 60, fontYLabelUnit.Height)
            grapBarChart.DrawString("(" & strYUnit & ")", fontYLabelUnit, bshTitle, rectangle2, SF)
        End If

        ' Shown through a JPEG in memory, as in DrawBarChart.
        bmBarChart.Save(msMemoryStreamBarChart, Imaging.ImageFormat.Jpeg)
        ' show the chart in the picture box
        picBarChart.Image = System.Drawing.Image.FromStream(msMemoryStreamBarChart)
        picBarChart.Width = intChartWidth
        picBarChart.Height = intChartHeight

    End Sub
#End Region

End Class
