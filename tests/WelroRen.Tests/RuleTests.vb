
''' <summary>The rounding rules that the rate and the machining values rest on (mKosa).</summary>
Public Class RuleTests

    <Fact>
    Public Sub DimValKirisageRoundsHalfUpAtNineDecimalsOfAMillimetre()
        ' 10 mm, -0.05/+0.05 at 50 %: mid-band.
        Assert.Equal(0.01, DimValKirisage(0.01, -0.00005, 0.00005, 8, 0.5, 2, 1, 1), 15)
        ' 1 mm + 0.0000000028 mm * 25 % = 1.0000000007 mm: rounded up, not truncated.
        Assert.Equal(0.001000000001, DimValKirisage(0.001, 0, 0.0000000000028, 8, 0.25, 2, 1, 1), 15)
        ' An angle in degrees is rounded the same way.
        Assert.Equal(0.523598775598, DimValKirisage(0.5235987755982988, 0, 0, 8, 0.5, 3, 0, 0), 15)
    End Sub

    <Fact>
    Public Sub DimValKirisageKeepsTheDigitsOfAnAngleInDegreeMinuteSecondUnits()
        ' Dimension units 2, or document units 2 with -1 on the dimension: no rounding at 12 decimals.
        Assert.Equal(0.5235987755983, DimValKirisage(0.5235987755982988, 0, 0, 8, 0.5, 3, 0, 2), 13)
        Assert.Equal(0.5235987755983, DimValKirisage(0.5235987755982988, 0, 0, 8, 0.5, 3, 2, -1), 13)
    End Sub

    <Fact>
    Public Sub AngleConversionsRoundHalfUpAtKetaPlusOneDecimals()
        Assert.Equal(57.3, ChangeAglDim(1, 1), 10)
        Assert.Equal(30.0, ChangeAglDim(Math.PI / 6, 2), 10)
        Assert.Equal(0.52, ChangeDimAgl(30, 1), 10)
        Assert.Equal(0.5236, ChangeDimAgl(30, 3), 10)
    End Sub

End Class
