''' <summary>
''' Describes a point marker by its shape, size, border and fill colours, pen width and fill switch,
''' and draws it with DrawFigure onto a Graphics, using a given point as the top-left corner.
''' Colours are stored as ARGB integers and become Color values only while drawing. DrawFigure
''' chooses the branch for the shape, creates a pen and brush for that call only, derives every
''' coordinate from the FigureSize box, and releases both before returning; funDrawX adds the
''' crossing diagonals for the X variants.
''' </summary>
Public Class Figure
    Public Enum FigureShape
        ShapeNone = 0
        ShapeBullet = 1
        ShapeCircle = 2
        ShapeCircleX = 3
        ShapeDash = 4
        ShapeDiamond = 5
        ShapeDot = 6
        ShapeFlag = 7
        ShapePlus = 8
        ShapeSquare = 9
        ShapeSquareX = 10
        ShapeTriangle = 11
        ShapeX = 12
        ' Names 005 uses for the same shapes.
        ffsCircle = ShapeCircle
        ''' <summary>
        ''' Because it has the same value as ShapeSquare, DrawFigure draws it as a square, and
        ''' ffsCircle likewise draws as a circle.
        ''' </summary>
        ffsBarNone = ShapeSquare
    End Enum

    Private intBorderColor As Integer = System.Drawing.Color.Black.ToArgb
    Private intFillColor As Integer = System.Drawing.Color.White.ToArgb							'20130111 	Modified
    Private efsShape As FigureShape = FigureShape.ShapeSquare
    Private strName As String
    ''' <summary>
    ''' The marker box defaults to 6 by 6 pixels, and every shape's coordinates are worked out from
    ''' it.
    ''' </summary>
    Private sizFigure As Size = New Size(6, 6)
    Private bolFilled As Boolean = True
    Private strTag As String
    ''' <summary>
    ''' Pen width for outlines and lines, 1 by default.
    ''' </summary>
    Private sngWidth As Single = 1									'20130425	Added
    Private bolLegendShow As Boolean = True					'20130614	Added

    Public Property Width() As Single
        Get
            Return sngWidth
        End Get
        Set(ByVal Value As Single)
            sngWidth = Value
        End Set
    End Property

    Public Property BorderColor() As Integer               '20130111 	Modified
        Get
            Return intBorderColor
        End Get
        Set(ByVal Value As Integer)
            intBorderColor = Value
        End Set
    End Property

    Public Property FillColor() As Integer                 '20130111 	Modified
        Get
            Return intFillColor
        End Get
        Set(ByVal Value As Integer)
            intFillColor = Value
        End Set
    End Property

    Public Property Shape() As FigureShape
        Get
            Return efsShape
        End Get
        Set(ByVal Value As FigureShape)
            efsShape = Value
        End Set
    End Property

    Public Property Name() As String                                   '20130111 	Modified
        Get
            Return strName
        End Get
        Set(ByVal value As String)
            strName = value
        End Set
    End Property

    Public Property FigureSize() As Size
        Get
            Return sizFigure
        End Get
        Set(ByVal Value As Size)
            sizFigure = Value
        End Set
    End Property

    Public Property Tag() As String                                   '20130111 	Added
        Get
            Return strTag
        End Get
        Set(ByVal value As String)
            strTag = value
        End Set
    End Property

    Public Property Filled() As Boolean                   '20130111 	Added
        Get
            Return bolFilled
        End Get
        Set(ByVal value As Boolean)
            bolFilled = value
        End Set
    End Property

    Public Property LegendShow() As Boolean  '20130614	Added
        Get
            Return bolLegendShow
        End Get
        Set(ByVal value As Boolean)
            bolLegendShow = value
        End Set
    End Property

    Public Sub New()																'20130111 	Modified
    End Sub

    ''' <summary>
    ''' Leaves Width at 1, the size at 6 by 6 and Name unset.
    ''' </summary>
    Public Sub New(ByVal FillColor As Integer, ByVal BorderColor As Integer, ByVal Shape As FigureShape)
        intFillColor = FillColor
        intBorderColor = BorderColor
        efsShape = Shape
    End Sub

    Public Sub New(ByVal FillColor As Integer, ByVal BorderColor As Integer, ByVal Width As Single, ByVal Shape As FigureShape)		'20130425 	Modified
        intFillColor = FillColor
        intBorderColor = BorderColor
        Me.Width = Width																													'20130425 	Modified
        efsShape = Shape
    End Sub

    Public Sub New(ByVal Name As String, ByVal FillColor As Integer, ByVal BorderColor As Integer, ByVal Width As Single, ByVal Shape As FigureShape)		'20130425 	Modified
        strName = Name
        intFillColor = FillColor
        intBorderColor = BorderColor
        Me.Width = Width																													'20130425 	Modified
        efsShape = Shape
    End Sub

    Public Sub DrawFigure(ByRef objTempGraphics As Graphics, ByVal intX As Integer, ByVal intY As Integer, Optional ByVal FillColor As Integer = 0)       '20130426	Modified
        Dim objFigure As Figure = Me
        If objFigure Is Nothing Then objFigure = New Figure()
        Dim intHeight As Integer = objFigure.FigureSize.Height
        Dim intWidth As Integer = objFigure.FigureSize.Width
        Dim objTempPen As New Pen(System.Drawing.Color.FromArgb(objFigure.BorderColor), objFigure.Width)					'20130425 	Modified
        Dim objTempBrush As Brush
        Dim polygonPoints() As Point

        ' A FillColor of 0 means "use the figure's own fill", so a caller cannot override with the
        ' ARGB value 0; any other value replaces the fill for this call only.
        If FillColor = 0 Then                                                           '20130426	Modified
            objTempBrush = New SolidBrush(System.Drawing.Color.FromArgb(objFigure.FillColor))  '20130426	Modified
        Else                                                                            '20130426	Modified
            objTempBrush = New SolidBrush(System.Drawing.Color.FromArgb(FillColor))     '20130426	Modified
        End If                                                                           '20130426	Modified

        ' Circle variants draw the ellipse inscribed in the box at (intX, intY); the fill comes
        ' before the outline so the border stays on top.
        If (objFigure.Shape = FigureShape.ShapeCircle) Or (objFigure.Shape = FigureShape.ShapeCircleX) Then
            If objFigure.Filled Then
                objTempGraphics.FillEllipse(objTempBrush, intX, intY, intWidth, intHeight)
            End If
            objTempGraphics.DrawEllipse(objTempPen, intX, intY, intWidth, intHeight)
            If objFigure.Shape = FigureShape.ShapeCircleX Then             'draw X
                funDrawX(objTempGraphics, objTempPen, intX, intY, intWidth, intHeight)
            End If

        ElseIf (objFigure.Shape = FigureShape.ShapeSquare) Or (objFigure.Shape = FigureShape.ShapeSquareX) Then                               '20131218	Modified
            If objFigure.Filled Then
                objTempGraphics.FillRectangle(objTempBrush, intX, intY, intWidth, intHeight)
            End If
            objTempGraphics.DrawRectangle(objTempPen, intX, intY, intWidth, intHeight)

            If objFigure.Shape = FigureShape.ShapeSquareX Then             'draw X
                funDrawX(objTempGraphics, objTempPen, intX, intY, intWidth, intHeight)
            End If

        ElseIf (objFigure.Shape = FigureShape.ShapeTriangle) Or (objFigure.Shape = FigureShape.ShapeX) Then
            ' ReDim (3) gives four points, and the last repeats the first to close the outline.
            ' intY moves to the bottom edge, so for the default 6 by 6 box at (10, 20) the points
            ' are (10, 26), (16, 26) and apex (13, 20); intWidth / 2 is floating division, rounded
            ' back to Integer for the Point.
            ReDim polygonPoints(3)
            intY = intY + intHeight
            polygonPoints(0) = New System.Drawing.Point(intX, intY)
            polygonPoints(1) = New System.Drawing.Point(intX + intWidth, intY)
            polygonPoints(2) = New System.Drawing.Point((intX + intWidth / 2), (intY - intHeight))
            polygonPoints(3) = New System.Drawing.Point(intX, intY)
            If objFigure.Filled Then
                objTempGraphics.FillPolygon(objTempBrush, polygonPoints)
            End If
            objTempGraphics.DrawPolygon(objTempPen, polygonPoints)
            ' ShapeX draws the same triangle and then the X; intY - intHeight brings back the top
            ' edge so the X spans the whole box.
            If objFigure.Shape = FigureShape.ShapeX Then                   'draw x
                Call funDrawX(objTempGraphics, objTempPen, intX, intY - intHeight, intWidth, intHeight)
            End If

        ElseIf (objFigure.Shape = FigureShape.ShapeBullet) Then            '20130609 	Modified
            If objFigure.Filled Then
                objTempGraphics.FillEllipse(objTempBrush, intX, intY, intWidth, intHeight)

            End If
            objTempGraphics.DrawEllipse(objTempPen, intX, intY, intWidth, intHeight)
            ' The inner ring is half size and centred; the / results round to even when stored as
            ' Integer, so for 6 by 6 at (10, 20) the inner ellipse is 3 by 3 at (12, 22).
            intHeight = intHeight / 2
            intWidth = intWidth / 2
            intX = intX + intWidth / 2
            intY = intY + intHeight / 2
            objTempGraphics.DrawEllipse(objTempPen, intX, intY, intWidth, intHeight)
        ElseIf (objFigure.Shape = FigureShape.ShapeDash) Then      '20130609 	Modified
            ' Starts at the box centre and runs one full width to the right, so for 6 by 6 at (10,
            ' 20) the line goes from (13, 23) to (19, 23), past the box's right edge; the brush
            ' and Filled play no part here.
            intX = intX + intWidth / 2
            intY = intY + intHeight / 2
            objTempGraphics.DrawLine(objTempPen, intX, intY, intX + intWidth, intY)


        ElseIf (objFigure.Shape = FigureShape.ShapeDiamond) Then
            ' Five points, the last repeating the first; the corners are the midpoints of the box
            ' edges, taken top, left, bottom, right.
            ReDim polygonPoints(4)
            polygonPoints(0) = New System.Drawing.Point(intX + intWidth / 2, intY)
            polygonPoints(1) = New System.Drawing.Point(intX, intY + intHeight / 2)
            polygonPoints(2) = New System.Drawing.Point(intX + intWidth / 2, intY + intHeight)
            polygonPoints(3) = New System.Drawing.Point(intX + intWidth, intY + intHeight / 2)
            polygonPoints(4) = New System.Drawing.Point(intX + intWidth / 2, intY)
            If objFigure.Filled Then
                objTempGraphics.FillPolygon(objTempBrush, polygonPoints)
            End If
            objTempGraphics.DrawPolygon(objTempPen, polygonPoints)

        ElseIf (objFigure.Shape = FigureShape.ShapeDot) Then              '20130609 	Modified
            ' A quarter of the size serves as both offset and radius: for 6 by 6, 6 / 4 is 1.5,
            ' which rounds to 2, giving a 4 by 4 ellipse at (intX + 2, intY + 2).
            intHeight = intHeight / 4
            intWidth = intWidth / 4
            If objFigure.Filled Then
                objTempGraphics.FillEllipse(objTempBrush, intX + intWidth, intY + intHeight, intWidth * 2, intHeight * 2)
            End If
            objTempGraphics.DrawEllipse(objTempPen, intX + intWidth, intY + intHeight, intWidth * 2, intHeight * 2)

        ElseIf (objFigure.Shape = FigureShape.ShapeFlag) Then          '20130727 	Modified
            ' Four lines drawn with \, which truncates: a base along the bottom, a pole at the
            ' middle, a diagonal from the pole top to the left middle, and a bar at half height.
            ' For 6 by 6 at (10, 20) the pole is at x = 13 and the bar at y = 23; only the pen is
            ' used.
            objTempGraphics.DrawLine(objTempPen, intX, intY + intHeight, intX + intWidth, intY + intHeight)
            objTempGraphics.DrawLine(objTempPen, intX + intWidth \ 2, intY, intX + intWidth \ 2, intY + intHeight)
            objTempGraphics.DrawLine(objTempPen, intX + intWidth \ 2, intY, intX, intY + intHeight \ 2)
            objTempGraphics.DrawLine(objTempPen, intX, intY + intHeight \ 2, intX + intWidth, intY + intHeight \ 2)

        End If

        ' ShapeNone, and any value that matches no branch, draws nothing but still reaches this
        ' disposal.
        objTempPen.Dispose()
        objTempBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Draws the two corner-to-corner diagonals of the given box; it returns no value, and its
    ''' callers use it only for the drawing.
    ''' </summary>
    Private Function funDrawX(ByRef objTempGraphics As Graphics, ByVal objTempPen As Pen, _
                              ByVal intX As Integer, ByVal intY As Integer, ByVal intWidth As Integer, ByVal intHeight As Integer)

        objTempGraphics.DrawLine(objTempPen, intX, intY, intX + intWidth, intY + intHeight)
        objTempGraphics.DrawLine(objTempPen, intX, intY + intHeight, intX + intWidth, intY)
    End Function
End Class
