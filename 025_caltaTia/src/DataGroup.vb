' Keeps one named series of chart data points and turns them into summary statistics, capability
' values and control limits. Points live in colDataPoint, and each gets a unique Index when added.
' Lookups and removals go by that Index, while CalculateStatistic walks list positions.
' CalculateStatistic fills DataStatistic, and CalculateCapability and CalculateLimit fill
' DataCapability and DataLimit from a mean and spread that the caller passes in. ChartType and
' ChartSet pick the formulas those two methods use, and setting either one creates or discards
' DataCapability, so both should be set before capability is calculated.
Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Math

Public Class DataGroup
    
    Private strDataGroupName As String = Nothing
    Private intIndex As Int32
    ''' <summary>
    ''' Defaults to a black line in the DataGroupLineSolid style until DataGroupLine is assigned.
    ''' </summary>
    Private lneDataGroup As caltaTia.Line = New caltaTia.Line(System.Drawing.Color.Black.ToArgb(), Line.LineStyle.DataGroupLineSolid, 1)
    Private strFigureName As String
    ''' <summary>
    ''' Public ArrayList of DataPoint objects in insertion order. Once a point is removed, a point's
    ''' position in this list and its Index no longer match, so code here must not treat the two as
    ''' the same.
    ''' </summary>
    Public colDataPoint As System.Collections.ArrayList = New System.Collections.ArrayList
    Private bolVisible As Boolean = True
    Private bolDrawExtendedToEdge As Boolean = False
    ''' <summary>
    ''' Filled by CalculateStatistic. Its EnableSkew and EnableKurtosis flags decide whether that
    ''' method computes the two higher moments.
    ''' </summary>
    Public DataStatistic As DataStatistic = New DataStatistic()
    ''' <summary>
    ''' Stays Nothing until ChartType or ChartSet is assigned, and funSetCapabilityObj may set it
    ''' back to Nothing. CalculateCapability does nothing while it is Nothing.
    ''' </summary>
    Public DataCapability As DataCapability
    ''' <summary>
    ''' Receives the results of CalculateLimit. Its CalMode chooses which of the two ways that
    ''' method uses to derive the spread.
    ''' </summary>
    Public DataLimit As DataLimit = New DataLimit
    Private objParent As caltaTiaControl
    Private typeChartType As ChartOptionType
    Private typeChartSet As ChartSetOptionType
    ''' <summary>
    ''' Subgroup size. It is passed to the Parent.Parameter tables and, for Xbar limits, used as n
    ''' in the square root of n.
    ''' </summary>
    Private lngGroupSize As Int64
    Public Enum ChartOptionType
        Trend = 0
        Xbar = 1
        R = 2
        S = 3
        MR = 4
    End Enum

    Public Enum ChartSetOptionType
        XbarR = 0
        XbarS = 1
        XRm = 2
    End Enum

    Property GroupSize() As Int64
        Get
            Return lngGroupSize
        End Get
        Set(ByVal Value As Int64)
            lngGroupSize = Value
        End Set
    End Property

    Property Parent() As caltaTiaControl
        Get
            Return objParent
        End Get
        Set(ByVal Value As caltaTiaControl)
            objParent = Value
        End Set
    End Property
    Property ChartType() As ChartOptionType
        Get
            Return typeChartType
        End Get
        Set(ByVal Value As ChartOptionType)
            typeChartType = Value
            ' Re-run so DataCapability matches the new chart type. The outcome depends on both
            ' ChartType and ChartSet, so whichever is set last settles it.
            funSetCapabilityObj()
        End Set
    End Property
    Property ChartSet() As ChartSetOptionType
        Get
            Return typeChartSet
        End Get
        Set(ByVal Value As ChartSetOptionType)
            typeChartSet = Value
            funSetCapabilityObj()
        End Set
    End Property
    Property DataGroupName() As String
        Get
            Return (strDataGroupName)
        End Get
        Set(ByVal Value As String)
            strDataGroupName = Value
        End Set
    End Property

    Property DataGroupLine() As caltaTia.Line
        Get
            Return (lneDataGroup)
        End Get
        Set(ByVal Value As caltaTia.Line)
            lneDataGroup = Value
        End Set
    End Property

    ReadOnly Property Index() As Int32
        Get
            Return (intIndex)
        End Get
    End Property
    ''' <summary>
    ''' Index is read-only to outside code. This setter lets the assembly or a subclass assign it.
    ''' </summary>
    Protected Friend WriteOnly Property SetIndex() As Int32
        Set(ByVal Value As Int32)
            intIndex = Value
        End Set
    End Property
    Property FigureName() As String
        Get
            Return strFigureName
        End Get
        Set(ByVal Value As String)
            strFigureName = Value
        End Set
    End Property

    Property Visible() As Boolean
        Get
            Return (bolVisible)
        End Get
        Set(ByVal Value As Boolean)
            bolVisible = Value
        End Set
    End Property

    Property DrawExtendedToEdge() As Boolean
        Get
            Return (bolDrawExtendedToEdge)
        End Get
        Set(ByVal Value As Boolean)
            bolDrawExtendedToEdge = Value
        End Set
    End Property
    Public Structure SetDataPointStructure
        Dim index As Int32
        Dim InputDataPoint As DataPoint
    End Structure


    ''' <summary>
    ''' Numbers points 0, 1, 2 and so on in the order they are added. Removals do not renumber, so
    ''' the new index is kept above every index still in use.
    ''' </summary>
    Public Sub AddDataPoint(ByVal InputDataPoint As DataPoint)
        ' Example: indexes 0, 1 and 2 with 1 removed leave Count at 2. The scan finds Index 2 and
        ' raises intNext to 3, so the new point gets 3 and 2 is never reused.
        Dim intNext As Integer = colDataPoint.Count()
        For Each DataPointTemp As DataPoint In colDataPoint
            If DataPointTemp.Index >= intNext Then intNext = DataPointTemp.Index + 1
        Next
        InputDataPoint.SetIndex = intNext
        colDataPoint.Add(InputDataPoint)
    End Sub
    ''' <summary>
    ''' Returns the live list, not a copy, so changes the caller makes to it show up in this group.
    ''' </summary>
    Public Function GetAllDataPoints() As ArrayList
        Return (colDataPoint)
    End Function
    ''' <summary>
    ''' Searches by each point's Index value, not by list position, and returns Nothing when no
    ''' point carries that Index.
    ''' </summary>
    Public Function GetDataPoint(ByVal Index As Integer) As DataPoint
        Dim intCnt As Integer
        Dim DataPointTemp As DataPoint
        For intCnt = 0 To colDataPoint.Count - 1 Step 1

            If colDataPoint.Item(intCnt).index = Index Then
                DataPointTemp = colDataPoint.Item(intCnt)
                Exit For
            End If
        Next
        Return (DataPointTemp)
    End Function
    ''' <summary>
    ''' Removes the first point whose Index matches, and an unknown Index leaves the list unchanged.
    ''' Later points keep their Index values, so a gap remains.
    ''' </summary>
    Public Sub RemoveDataPoint(ByVal Index As Integer)
        Dim DataPointTemp As DataPoint
        Dim intCnt As Integer
        For intCnt = 0 To colDataPoint.Count - 1 Step 1

            If colDataPoint.Item(intCnt).index = Index Then
                colDataPoint.RemoveAt(intCnt)
                Exit For
            End If
        Next
    End Sub
    Public Sub RemoveAllDataPoints()
        colDataPoint.Clear()
    End Sub
    ''' <summary>
    ''' Replaces the point whose Index equals index. index must also be a valid list position,
    ''' because the first check reads colDataPoint(index) directly. The replacement keeps whatever
    ''' Index it already carries, and a failed match shows a message box instead of throwing.
    ''' </summary>
    Public Sub SetDataPoint(ByVal index As Integer, ByVal InputDataPoint As DataPoint)
        Dim i As Int32
        Dim bolAction As Boolean = False
        ' Positions and Index values coincide until something is removed, so the point at position
        ' index is tried first.
        If colDataPoint(index).index = index Then
            colDataPoint(index) = InputDataPoint
            bolAction = True
        ElseIf colDataPoint(index).index > index Then
            For i = index - 1 To 0 Step -1
                If colDataPoint(i).index = index Then
                    colDataPoint(i) = InputDataPoint
                    bolAction = True
                    Exit For
                End If
            Next i
        ElseIf colDataPoint(index).index < index Then
            For i = index + 1 To colDataPoint.Count - 1
                If colDataPoint(i).index = index Then
                    colDataPoint(i) = InputDataPoint
                    bolAction = True
                    Exit For
                End If
            Next i
        End If
        If bolAction = False Then
            MsgBox("SetDataPoint Failed!")
        End If
    End Sub

    Public Function NumberOfDataPoints() As Integer
        Return (colDataPoint.Count)
    End Function

    ''' <summary>
    ''' DataFrom and DataTo are inclusive list positions, not Index values. The pass stops at the
    ''' first point flagged DataBoundary without counting it, and it skips points flagged Excluded,
    ''' Isolated or NotWorking.
    ''' </summary>
    Public Sub CalculateStatistic(ByVal DataFrom As Integer, ByVal DataTo As Integer)
        Dim lngCnt As Long
        Dim DataPointTemp As DataPoint
        Dim decValueTemp As Decimal
        Dim decSum As Decimal
        Dim decSqrSum As Double
        Dim decSumCubedDev As Double
        Dim decSumFourthPowerDev As Double
        Dim decMax As Decimal
        Dim decMin As Decimal
        Dim decRng As Decimal
        Dim decAvg As Decimal
        Dim decValueCnt As Long = 0
        Dim decVariance As Decimal
        Dim decStandarDev As Decimal
        Dim decSkew As Decimal
        Dim decKurtosis As Decimal
        Try
            For lngCnt = DataFrom To DataTo Step 1
                DataPointTemp = colDataPoint.Item(lngCnt)
                If DataPointTemp.DataBoundary = True Then
                    Exit For
                End If
                If DataPointTemp.Excluded = False And DataPointTemp.Isolated = False And DataPointTemp.NotWorking = False Then
                    decValueTemp = DataPointTemp.YAxisValue
                    decValueCnt = decValueCnt + 1
                    decSum = decSum + decValueTemp
                    decSqrSum = decSqrSum + Math.Pow(decValueTemp, 2)
                    ' The first usable value seeds both extremes. With no usable values, Min, Max
                    ' and Mean all stay 0.
                    If decValueCnt = 1 Then
                        decMin = decValueTemp
                        decMax = decValueTemp
                    Else
                        decMax = Math.Max(decValueTemp, decMax)
                        decMin = Math.Min(decValueTemp, decMin)
                    End If
                End If
            Next lngCnt
            If decValueCnt > 0 Then
                decAvg = decSum / decValueCnt
            End If
            decRng = decMax - decMin
            ' With a single usable value, Variance and StdDev stay 0.
            If decValueCnt > 1 Then
                ' Uses the n - 1 form: sum of squares minus n times the mean squared. Example: 2,
                ' 4 and 6 give 56 - 3 * 16 = 8, and dividing by 2 gives 4, so StdDev is 2 and
                ' Range is 4. Abs keeps rounding from yielding a negative variance.
                decVariance = Math.Abs(decSqrSum - decValueCnt * decAvg * decAvg) / (decValueCnt - 1)
                ' A variance this close to zero counts as no spread. That zero StdDev then keeps
                ' the skew and kurtosis pass from running.
                If decVariance < 0.0000000001 Then
                    decStandarDev = 0
                Else
                    decStandarDev = Math.Sqrt(decVariance)
                End If
                'calculate skew and kurtosis
            End If
            ' A second pass is needed because the deviations depend on the mean from the first
            ' pass. Skew and kurtosis stay 0 when disabled or when StdDev is 0.
            If DataStatistic.EnableKurtosis Or DataStatistic.EnableSkew Then
                If decValueCnt > 0 And decStandarDev <> 0 Then
                    For lngCnt = DataFrom To DataTo Step 1
                        DataPointTemp = colDataPoint.Item(lngCnt)
                        ' Stops at the same boundary point as the first pass.
                        If DataPointTemp.DataBoundary = True Then Exit For
                        If DataPointTemp.Excluded = False And DataPointTemp.Isolated = False And DataPointTemp.NotWorking = False Then
                            decValueTemp = DataPointTemp.YAxisValue
                            decSumCubedDev = decSumCubedDev + Math.Pow(decValueTemp - decAvg, 3)
                            decSumFourthPowerDev = decSumFourthPowerDev + Math.Pow(decValueTemp - decAvg, 4)
                        End If
                    Next lngCnt
                    If DataStatistic.EnableSkew Then decSkew = decSumCubedDev / ((decValueCnt - 1) * (Math.Pow(decStandarDev, 3)))
                    ' Divides by (n - 1) times StdDev to the fourth and subtracts 3. For 2, 4 and
                    ' 6 the fourth-power deviations sum to 32, and 32 over 2 * 16 is 1, so
                    ' Kurtosis is -2. The cubed deviations sum to 0, so Skew is 0.
                    If DataStatistic.EnableKurtosis Then decKurtosis = decSumFourthPowerDev / ((decValueCnt - 1) * (Math.Pow(decStandarDev, 4))) - 3
                End If
            End If
            With DataStatistic
                .Mean = decAvg
                .Sum = decSum
                .Max = decMax
                .Min = decMin
                .Range = decRng
                .StdDev = decStandarDev
                .Variance = decVariance
                .Skew = decSkew
                .Kurtosis = decKurtosis
                .UsableValueCount = decValueCnt
            End With
        Catch ex As Exception
            ' Any failure, such as a position past the end of the list, surfaces as this one
            ' message without the inner exception.
            Throw New System.Exception("LineChart.DLL:Calculate Statistic Process Error!")
        End Try
    End Sub
    ''' <summary>
    ''' sngMean and sngTrendStdDev feed the Pp and Ppk values. sngGraphMean, divided by a
    ''' Parent.Parameter entry chosen by ChartSet, gives the sigma used for Cp and Cpk. US, LS and
    ''' CS are text converted with CDec, so a non-numeric limit throws. A block whose DataCapability
    ''' flag is off is skipped, and its fields are then written as 0.
    ''' </summary>
    Public Sub CalculateCapability(ByVal sngMean As Decimal, ByVal sngTrendStdDev As Decimal, ByVal sngGraphMean As Decimal, Optional ByVal US As String = "", Optional ByVal LS As String = "", Optional ByVal CS As String = "")
        Dim decOverAllSigma As Decimal
        Dim decWithinSigma As Decimal
        Dim decCpkUpper As Decimal
        Dim decCpkLower As Decimal
        Dim decCpk As Decimal
        Dim decCp As Decimal
        Dim decCa As Decimal
        Dim decCr As Decimal
        Dim decPp As Decimal
        Dim decPpk As Decimal
        Dim decPpkUpper As Decimal
        Dim decPpkLower As Decimal
        Try
            ' Leaves DataCapability untouched when no limit is given, when the standard deviation
            ' is 0, or when the chart type has no capability object.
            If US = "" And LS = "" Then Exit Sub
            If sngTrendStdDev = 0 Then Exit Sub
            If DataCapability Is Nothing Then Exit Sub
            ' Example: US 10, LS 4, mean 7.5 and sigma 0.5 give an upper value of 2.5 / 1.5 =
            ' 1.667 and a lower value of 3.5 / 1.5 = 2.333, so Ppk is 1.667. Pp is 6 / 3 = 2, and
            ' Cr is 0.5.
            If DataCapability.EnablePpPpk = True And sngTrendStdDev <> 0 Then
                decOverAllSigma = sngTrendStdDev
                If US <> "" Then
                    decPpkUpper = (CDec(US) - sngMean) / (decOverAllSigma * 3)
                    decPpk = decPpkUpper
                End If
                If LS <> "" Then
                    decPpkLower = (sngMean - CDec(LS)) / (decOverAllSigma * 3)
                    decPpk = decPpkLower
                End If
                ' Ca is the mean's offset from CS, or from the midpoint of US and LS, in
                ' half-widths of the tolerance. For the example above it is (7.5 - 7) / 3 = 0.167.
                If US <> "" And LS <> "" Then
                    decPpk = Min(decPpkUpper, decPpkLower)
                    If CS <> "" Then
                        decCa = (sngMean - CDec(CS)) / ((CDec(US) - CDec(LS)) / 2)
                    Else
                        decCa = (sngMean - ((CDec(US) + CDec(LS)) / 2)) / ((CDec(US) - CDec(LS)) / 2)
                    End If
                    decPp = (CDec(US) - CDec(LS)) / (6 * decOverAllSigma)
                    decCr = 1 / decPp
                Else
                    ' With only one limit, Pp falls back to the one-sided Ppk.
                    decPp = decPpk
                End If
            End If
            If DataCapability.EnableCpCpk Then
                Select Case ChartSet
                    Case ChartSetOptionType.XbarR
                        ' Parent must be set here, because the XbarR and XbarS cases read
                        ' Parent.Parameter with GroupSize.
                        decWithinSigma = sngGraphMean / Parent.Parameter.d2(GroupSize)
                    Case ChartSetOptionType.XbarS
                        decWithinSigma = sngGraphMean / Parent.Parameter.C4(GroupSize)
                    Case ChartSetOptionType.XRm
                        decWithinSigma = sngGraphMean / 1.128
                End Select
                If US <> "" Then
                    ' A zero or negative sigma leaves the Cpk values at 0.
                    If decWithinSigma > 0 Then
                        decCpkUpper = (CDec(US) - sngMean) / (decWithinSigma * 3)
                        decCpk = decCpkUpper
                    End If
                End If
                If LS <> "" Then
                    If decWithinSigma > 0 Then
                        decCpkLower = (sngMean - CDec(LS)) / (decWithinSigma * 3)
                        decCpk = decCpkLower
                    End If
                End If
                If US <> "" And LS <> "" Then
                    ' When both blocks run, Ca is computed again here, and this value is the one
                    ' stored.
                    decCpk = Min(decCpkUpper, decCpkLower)
                    If CS <> "" Then
                        decCa = (sngMean - CDec(CS)) / ((CDec(US) - CDec(LS)) / 2)
                    Else
                        decCa = Abs((sngMean - ((CDec(US) + CDec(LS)) / 2)) / ((CDec(US) - CDec(LS)) / 2))
                        decCa = (sngMean - ((CDec(US) + CDec(LS)) / 2)) / ((CDec(US) - CDec(LS)) / 2)
                    End If
                    If decWithinSigma > 0 Then
                        decCp = (CDec(US) - CDec(LS)) / (6 * decWithinSigma)
                    End If
                    decCr = 1 / decCp
                Else
                    ' With only one limit, Cp falls back to the one-sided Cpk.
                    decCp = decCpk
                End If
            End If
            With DataCapability
                .Cp = decCp
                .Cpk = decCpk
                .CpkUpper = decCpkUpper
                .CpkLower = decCpkLower
                .Ca = decCa
                .Cr = decCr
                .Pp = decPp
                .Ppk = decPpk
                .PpkUpper = decPpkUpper
                .PpkLower = decPpkLower
                ' Sigma stores the within-group sigma, which is 0 when the Cp and Cpk block is
                ' off.
                .Sigma = decWithinSigma
            End With
        Catch ex As Exception
            Throw New System.Exception("LineChart.DLL:Calculate Capability Process Error!" & vbNewLine & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the centre line, the 3-spread limits and six zone lines on each side into DataLimit.
    ''' When CalMode is 0, the spread comes from sngTrendStdDev. Otherwise it is derived from
    ''' sngGraphMean or sngMean through Parent.Parameter entries. Parent must be set for every case
    ''' that reads Parent.Parameter.
    ''' </summary>
    Public Sub CalculateLimit(ByVal sngMean As Decimal, ByVal sngTrendStdDev As Decimal, ByVal sngGraphMean As Decimal)
        Dim decUCL As Decimal
        Dim decCL As Decimal
        Dim decLCL As Decimal
        Dim decStdDev As Decimal
        Try
            If DataLimit.CalMode = 0 Then
                Select Case ChartType
                    Case ChartOptionType.Trend
                        decStdDev = sngTrendStdDev
                        decCL = sngMean
                        decUCL = sngMean + 3 * decStdDev
                        decLCL = sngMean - 3 * decStdDev

                    Case ChartOptionType.Xbar
                        ' Example: sngTrendStdDev 2 and GroupSize 4 give 2 / 2 = 1, so the limits
                        ' are the mean plus or minus 3.
                        decStdDev = sngTrendStdDev / CDec(GroupSize ^ 0.5)
                        decCL = sngMean
                        decUCL = sngMean + 3 * decStdDev
                        decLCL = sngMean - 3 * decStdDev

                    Case ChartOptionType.R
                        ' For R and S, both the centre line and the spread are scaled from
                        ' sngTrendStdDev instead of being taken from sngMean, so the limits sit
                        ' around that scaled centre.
                        decStdDev = CDec(Parent.Parameter.d3(GroupSize) * sngTrendStdDev)
                        decCL = CDec(Parent.Parameter.d2(CInt(GroupSize)) * sngTrendStdDev)
                        decUCL = decCL + 3 * decStdDev
                        decLCL = decCL - 3 * decStdDev

                    Case ChartOptionType.S
                        decStdDev = CDec((1 - Parent.Parameter.C4(CInt(GroupSize)) ^ 2) ^ 0.5) * sngTrendStdDev
                        decCL = CDec(Parent.Parameter.C4(CInt(GroupSize)) * sngTrendStdDev)
                        decUCL = decCL + 3 * decStdDev
                        decLCL = decCL - 3 * decStdDev
                    Case ChartOptionType.MR
                        ' MR always uses group size 2, whatever GroupSize holds.
                        decStdDev = CDec(Parent.Parameter.d3(2) * sngTrendStdDev)
                        decCL = CDec(Parent.Parameter.d2(2) * sngTrendStdDev)
                        decUCL = decCL + 3 * decStdDev
                        decLCL = decCL - 3 * decStdDev
                End Select
            Else
                Select Case ChartType
                    Case ChartOptionType.Trend
                        ' If ChartSet matches none of these, decStdDev stays 0.
                        If ChartSet = ChartSetOptionType.XRm Then
                            decStdDev = CDec(sngGraphMean / 1.128)
                        ElseIf ChartSet = ChartSetOptionType.XbarR Then
                            decStdDev = CDec(sngGraphMean / Parent.Parameter.d2(GroupSize))
                        ElseIf ChartSet = ChartSetOptionType.XbarS Then
                            decStdDev = CDec(sngGraphMean / Parent.Parameter.C4(GroupSize))
                        End If
                    Case ChartOptionType.Xbar
                        ' Xbar has no XRm branch, so that pair leaves decStdDev at 0 and every
                        ' limit equals sngMean.
                        If ChartSet = ChartSetOptionType.XbarR Then
                            decStdDev = CDec(sngGraphMean / (Parent.Parameter.d2(GroupSize) * GroupSize ^ 0.5))
                        ElseIf ChartSet = ChartSetOptionType.XbarS Then
                            decStdDev = CDec(sngGraphMean / (Parent.Parameter.C4(CInt(GroupSize)) * GroupSize ^ 0.5))
                        End If
                    Case ChartOptionType.R
                        decStdDev = CDec(sngMean * (Parent.Parameter.d3(GroupSize) / Parent.Parameter.d2(CInt(GroupSize))))
                    Case ChartOptionType.S
                        decStdDev = sngMean / Parent.Parameter.C4(CInt(GroupSize)) * CDec((1 - Parent.Parameter.C4(CInt(GroupSize)) ^ 2) ^ 0.5)

                    Case ChartOptionType.MR
                        decStdDev = CDec(sngMean * (Parent.Parameter.d3(2) / Parent.Parameter.d2(2)))
                End Select
                ' In this mode the centre line is always sngMean, for every chart type.
                decUCL = sngMean + 3 * decStdDev
                decCL = sngMean
                decLCL = sngMean - 3 * decStdDev

            End If
            With DataLimit
                .UCL = decUCL
                .CL = decCL
                .LCL = decLCL
                ' Zone lines sit at whole multiples of decStdDev from CL, so UCL3 and LCL3 repeat
                ' UCL and LCL. The Decimal results are narrowed to the Single properties of
                ' DataLimit.
                .UCL1 = decCL + decStdDev
                .UCL2 = decCL + 2 * decStdDev
                .UCL3 = decCL + 3 * decStdDev
                .UCL4 = decCL + 4 * decStdDev
                .UCL5 = decCL + 5 * decStdDev
                .UCL6 = decCL + 6 * decStdDev
                .LCL1 = decCL - decStdDev
                .LCL2 = decCL - 2 * decStdDev
                .LCL3 = decCL - 3 * decStdDev
                .LCL4 = decCL - 4 * decStdDev
                .LCL5 = decCL - 5 * decStdDev
                .LCL6 = decCL - 6 * decStdDev
            End With
        Catch ex As Exception
            ' As in CalculateStatistic, the inner exception's message is not carried into this
            ' one.
            Throw New System.Exception("LineChart.DLL:Calculate Limit Process Error!")
        End Try
    End Sub
    Private Sub funSetCapabilityObj()
        ' Only Trend with XRm, or Xbar with any ChartSet, keeps a capability object. An existing
        ' object is reused, so its Enable flags carry over. Any other combination discards it
        ' along with its results.
        If (ChartType = ChartOptionType.Trend And ChartSet = ChartSetOptionType.XRm) Or ChartType = ChartOptionType.Xbar Then
            If DataCapability Is Nothing Then
                DataCapability = New DataCapability
            End If
        Else
            DataCapability = Nothing
        End If
    End Sub
End Class
