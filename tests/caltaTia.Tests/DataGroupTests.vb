Imports caltaTia
Imports Xunit

' Statistics, limits and capability of DataGroup against values worked out by hand.
Public Class DataGroupTests

    Private Shared Function Group(ByVal type As DataGroup.ChartOptionType, ByVal size As Integer) As DataGroup
        Dim g As New DataGroup With {.ChartSet = DataGroup.ChartSetOptionType.XbarR, .ChartType = type, .GroupSize = size}
        Dim c As New caltaTiaControl
        c.AddDataGroup(g)
        Return g
    End Function

    <Fact>
    Public Sub StatisticsSkipExcludedPoints()
        Dim g = Group(DataGroup.ChartOptionType.Trend, 1)
        For Each v In {2, 4, 4, 6, 9} : g.AddDataPoint(New DataPoint With {.YAxisValue = v}) : Next
        g.AddDataPoint(New DataPoint With {.YAxisValue = 100, .Excluded = True})
        g.DataStatistic.EnableSkew = True : g.DataStatistic.EnableKurtosis = True
        g.CalculateStatistic(0, 5)
        With g.DataStatistic
            ' mean 5; squared deviations 9+1+1+1+16 = 28, variance 28/4 = 7
            Assert.Equal(5, .UsableValueCount)
            Assert.Equal({25.0F, 5.0F, 2.0F, 9.0F, 7.0F}, {.Sum, .Mean, .Min, .Max, .Range})
            Assert.Equal(7.0, .Variance, 4)
            Assert.Equal(Math.Sqrt(7), .StdDev, 4)
            ' cubed deviations 36, fourth powers 340, each over 4 * sd^3 and 4 * sd^4
            Assert.Equal(36 / (4 * 7 * Math.Sqrt(7)), .Skew, 4)
            Assert.Equal(340 / (4 * 49.0) - 3, .Kurtosis, 4)
        End With
        ' A boundary point ends the range for every moment: the same figures with two more points after it.
        g.AddDataPoint(New DataPoint With {.YAxisValue = 50, .DataBoundary = True})
        g.AddDataPoint(New DataPoint With {.YAxisValue = 70})
        g.CalculateStatistic(0, 7)
        Assert.Equal(5, g.DataStatistic.UsableValueCount)
        Assert.Equal(36 / (4 * 7 * Math.Sqrt(7)), g.DataStatistic.Skew, 4)
        Assert.Equal(340 / (4 * 49.0) - 3, g.DataStatistic.Kurtosis, 4)
    End Sub

    <Fact>
    Public Sub LimitsFromGivenSigmaAndFromTheRangeChart()
        Dim x = Group(DataGroup.ChartOptionType.Xbar, 4)
        x.CalculateLimit(10, 2, 0)
        ' sigma of a mean of 4 is 2 / 2 = 1
        Assert.Equal({13.0F, 10.0F, 7.0F, 12.0F, 9.0F}, {x.DataLimit.UCL, x.DataLimit.CL, x.DataLimit.LCL, x.DataLimit.UCL2, x.DataLimit.LCL1})

        ' subgroups of 5 with mean range 4.652: within sigma 4.652 / 2.326 = 2
        Dim xb = Group(DataGroup.ChartOptionType.Xbar, 5), r = Group(DataGroup.ChartOptionType.R, 5)
        xb.DataLimit.CalMode = 1 : r.DataLimit.CalMode = 1
        xb.CalculateLimit(20, 0, 4.652D)
        r.CalculateLimit(4.652D, 0, 4.652D)
        Assert.Equal(20 + 3 * 2 / Math.Sqrt(5), xb.DataLimit.UCL, 3)
        Assert.Equal(20 - 3 * 2 / Math.Sqrt(5), xb.DataLimit.LCL, 3)
        ' range chart spread: 4.652 * d3 / d2 = 2 * 0.8641
        Assert.Equal(4.652 + 3 * 2 * 0.8641, r.DataLimit.UCL, 3)
        Assert.Equal(4.652, r.DataLimit.CL, 3)
        Assert.Equal(4.652 + 2 * 0.8641, r.DataLimit.UCL1, 3)
    End Sub

    <Fact>
    Public Sub CapabilityFromOverallAndWithinSigma()
        Dim g = Group(DataGroup.ChartOptionType.Xbar, 5)
        g.DataCapability.EnablePpPpk = True : g.DataCapability.EnableCpCpk = True
        ' US 12, LS 4, mean 8.5, overall sigma 1, mean range 4.652 (within sigma 2)
        g.CalculateCapability(8.5D, 1, 4.652D, "12", "4")
        With g.DataCapability
            Assert.Equal(8 / 6.0, .Pp, 4)
            Assert.Equal(3.5 / 3, .Ppk, 4)
            Assert.Equal(8 / 12.0, .Cp, 4)
            Assert.Equal(3.5 / 6, .Cpk, 4)
            Assert.Equal(4.5 / 6, .CpkLower, 4)
            Assert.Equal(0.125, .Ca, 4)
            Assert.Equal(1.5, .Cr, 4)
            Assert.Equal(2.0, .Sigma, 4)
        End With
    End Sub
End Class
