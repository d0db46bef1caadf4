Public Class MainTests
    <Fact>
    Public Sub RegressFitsTheLineAndItsRSquared()
        ' y = 1.9 x fits 2, 4, 5, 8 at x = 1 to 4; r = 38 / Sqrt(20 * 75)
        Dim dblA, dblB, dblSD, dblR2, dblCOV As Double
        Regress({1, 2, 3, 4}, {2, 4, 5, 8}, 4, dblA, dblB, dblSD, dblR2, dblCOV)
        Assert.Equal(0, dblA, 9)
        Assert.Equal(1.9, dblB, 9)
        Assert.Equal(1444 / 1500, dblR2, 9)
    End Sub
End Class
