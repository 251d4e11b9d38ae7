Namespace Reporting
Partial Friend NotInheritable Class BoxPlotReport

    ''' <summary>The report of the pair just compared (HypothesisTests.WriteTwoSampleReport).</summary>
    Private Sub ISSRWT()
        ' Standard rulers are loaded into _rulers with 12 before the call below, which receives
        ' _rulers among its arguments.
        ReportPrinter.SetStandardRulers(_rulers, 12)
        ' The t-test, equal-variance, Mann-Whitney and normality results passed here are the ones
        ' BuildReport sets up, so this report shows whatever those fields hold when it is called.
        HypothesisTests.WriteTwoSampleReport(_columnHeaders(1), _firstSampleLabel, _secondSampleLabel, _meanOption, _secondMeanOption,
            _ttest, _equalVarianceOption, _mannWhitneyOption, _normalityTestOne, _normalityTestTwo,
            _lowerQuartile, _medianValue, _upperQuartile, _modeValue,
            _firstLabel, _outputFilePath, _columnIndex, _labels, _breakIndex, _columnHeaders, _rulers, _sectionList, _document, _testType)
    End Sub

End Class
End Namespace
