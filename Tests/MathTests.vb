''' <summary>Z13: modMathematics.</summary>
Public Class MathTests
    Public Sub New()
        Unlock()
    End Sub

    <Fact>
    Public Sub TrigonometryInDegrees()
        ' Angles are in degrees; the forward functions are checked to 12 places and the inverses
        ' to 10.
        Assert.Equal(0.5, Sine(30), 12)
        Assert.Equal(0.5, Cosine(60), 12)
        Assert.Equal(1.0, Tangent(45), 12)
        Assert.Equal(45.0, ArcTangent(1), 10)
        Assert.Equal(30.0, ArcSine(0.5), 10)
        Assert.Equal(60.0, ArcCosine(0.5), 10)
        Assert.Equal(Math.PI, DegToRad(180), 12)
        Assert.Equal(180.0, RadToDeg(Math.PI), 10)
    End Sub

    <Fact>
    Public Sub FoldingIntoRanges()
        ' A negative value folds up by one period; X0to1 keeps the fraction, so -0.3 gives 0.7.
        Assert.Equal(330.0, Fnw360(-30), 10)
        Assert.Equal(23.0, FNW24(-1), 10)
        Assert.Equal(0.75, Fnw1(-0.25), 12)
        Assert.Equal(0.2, X0to1(1.2), 12)
        Assert.Equal(0.7, X0to1(-0.3), 12)
    End Sub

    <Fact>
    Public Sub ThreePointInterpolation()
        ' y = x² sampled at -1, 0 and 1 is met exactly; angles pass through 360 to 0 either way.
        Assert.Equal(0.25, Yinterpolation(0.5, 1, 0, 1), 12)
        ' The samples 359, 1, 3 act as -1, 1, 3, so half a step past the middle sample gives 2.
        Assert.Equal(2.0, Yinterpolation(0.5, 359, 1, 3), 12)
        Assert.Equal(358.875, Yinterpolation(0.5, 357, 358, 0), 12)
    End Sub
End Class
