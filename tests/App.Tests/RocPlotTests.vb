Imports Reporting

''' <summary>
''' The ROC curve points the ROC procedures plot (RocPlot.CurvePoints), against fractions counted
''' by hand.
''' </summary>
Public Class RocPlotTests

    <Fact>
    Public Sub PointsAreTheFractionsAtOrAboveEachCutOff()
        ' Negatives 1, 2, 3; positives 2, 4 (weights 1). Cut-offs 4, 3, 2, 1.
        Dim fpr() As Double = Nothing, tpr() As Double = Nothing
        Dim n = RocPlot.CurvePoints(3, {0, 1, 2, 3}, {0, 1, 1, 1}, 2, {0, 2, 4}, {0, 1, 1}, fpr, tpr)
        Assert.Equal(5, n)
        Assert.Equal({0.0, 0.0, 1 / 3, 2 / 3, 1.0}, fpr.Take(5).ToArray())
        Assert.Equal({0.0, 0.5, 0.5, 1.0, 1.0}, tpr.Take(5).ToArray())
    End Sub

    <Fact>
    Public Sub WeightsCountAsRows()
        ' A negative of weight 3 at 1 and one of weight 1 at 5: the cut-off 5 leaves 1 of 4.
        Dim fpr() As Double = Nothing, tpr() As Double = Nothing
        Dim n = RocPlot.CurvePoints(2, {0, 1, 5}, {0, 3, 1}, 1, {0, 5}, {0, 1}, fpr, tpr)
        Assert.Equal(3, n)
        Assert.Equal(0.25, fpr(1), 10)
        Assert.Equal(1.0, tpr(1), 10)
    End Sub

    <Fact>
    Public Sub NoCurveWithoutBothGroups()
        Dim fpr() As Double = Nothing, tpr() As Double = Nothing
        Assert.Equal(0, RocPlot.CurvePoints(0, {0.0}, {0.0}, 1, {0, 5}, {0, 1}, fpr, tpr))
    End Sub

End Class
