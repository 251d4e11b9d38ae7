Imports System.Reflection
Imports Reporting

''' <summary>
''' The appraisal ratio study (procedure 370, AnalysisState2.BuildRatioReport) from its panel's cells
''' and the data sheet, against statistics worked by hand.
''' </summary>
Public Class RatioStudyTests

    <Fact>
    Public Sub MedianCodAndPrdOfTheSales()
        ' Appraised 80 90 95 210 240 over prices 100 100 100 200 200: ratios 0.8 0.9 0.95 1.05 1.2,
        ' median 0.95, absolute deviations 0.15 0.05 0 0.1 0.25 (COD 100 * 0.11 / 0.95), mean 0.98,
        ' weighted mean 715 / 700 (PRD 0.98 * 700 / 715).
        Dim study = Run({80, 90, 95, 210, 240}, {100, 100, 100, 200, 200})
        Dim n As Integer = Field(Of Integer())(study, "ColumnIndices")(0)
        Dim median As Double = Field(Of Double())(study, "_totals")(0)
        Dim mean As Double = Field(Of Double())(study, "_numerators")(0) / n
        Assert.Equal(5, n)
        Assert.Equal(0.95, median, 10)
        ' As WriteRatioReport prints them: COD 100 / median * PercentValues / n, PRD (in percent)
        ' 100 * (100 / mean * |_deviations / n|), the weighted mean DataY / DataZ.
        Assert.Equal(100 * 0.11 / 0.95, 100 / median * Field(Of Double())(study, "PercentValues")(0) / n, 10)
        Assert.Equal(98.0 * 700 / 715, 100 * (100 / mean * Math.Abs(Field(Of Double())(study, "_deviations")(0) / n)), 10)
        Assert.Equal(715 / 700.0, Field(Of Double())(study, "DataY")(0) / Field(Of Double())(study, "DataZ")(0), 10)
        ' The table was written: its LoadFactors counted the one cell.
        Assert.Equal(1, Field(Of Integer)(study, "_sampleCount"))
    End Sub

    <Fact>
    Public Sub LevelsAndExcludedSales()
        ' Level 1: ratios 0.8 0.9 1.0, level 2: 1.1 1.2 and 3.0, which the maximum ratio 2 sets
        ' aside. Medians 0.9 and 1.15; about the grand mean 1.0 the levels' sum of squares is
        ' 3 * 0.1^2 + 2 * 0.15^2, within them 0.02 + 0.005 on 5 - 2 = 3 df.
        Dim study = Run({80, 90, 100, 110, 120, 300}, {100, 100, 100, 100, 100, 100}, {1, 1, 1, 2, 2, 2})
        Assert.Equal(1, Field(Of Integer)(study, "RightOffset"))
        Assert.Equal(6, Field(Of Factors.RemovedValueType())(study, "RemovedValues")(1).Row)
        Assert.Equal(0.9, Field(Of Double())(study, "_totals")(1), 10)
        Assert.Equal(1.15, Field(Of Double())(study, "_totals")(2), 10)
        Assert.Equal(0.075, Field(Of Double())(study, "Highs")(1), 10)
        Assert.Equal(0.025 / 3, Field(Of Double)(study, "BetaValue"), 10)
        Assert.Equal(2, Field(Of Integer)(study, "_sampleCount"))
    End Sub

    ''' <summary>
    ''' Runs the study of appraised values (column 1) over sale prices (column 2), no groups, with the
    ''' ratio statistics table on, and returns the study.
    ''' </summary>
    Private Shared Function Run(ByVal apps() As Double, ByVal sales() As Double, Optional ByVal groups() As Double = Nothing) As AnalysisState2
        AppContext.ActiveDocument.MainForm.Show()
        Dim sheet = AppContext.ActiveDocument.Grid.DataSheet
        sheet.ClearRange(-1, -1, -1, -1, False)
        For r As Integer = 0 To apps.Length - 1
            sheet.SetValue(r, 0, apps(r))
            sheet.SetValue(r, 1, sales(r))
            If groups IsNot Nothing Then sheet.SetValue(r, 2, groups(r))
        Next
        Dim cells(200) As ReportTypes.CellRecord
        For k As Integer = 0 To 200
            ReDim cells(k).Values(0)
        Next
        cells(15).Values(0) = 1
        cells(5).Values(0) = 0
        cells(2).Values(0) = "1"
        cells(3).Values(0) = "2"
        If groups IsNot Nothing Then
            cells(12).Values(0) = "3"
            cells(128).Values(0) = 1
            cells(10).Values(0) = "2"
        End If
        For Each section In {21, 23, 25, 27, 28, 31, 32, 35, 66, 68, 70, 76, 141, 147, 154}
            cells(section).Values(0) = 1
        Next
        For Each level In {29, 33}
            cells(level).Values(0) = 95
        Next
        For Each alpha In {30, 67, 69, 71, 77, 142, 148}
            cells(alpha).Values(0) = 0.05
        Next
        cells(132).Values(0) = 10
        cells(134).Values(0) = 10
        Dim study As New AnalysisState2
        Using panel As New FENBEFEN.PanelFrm
            study.BuildRatioReport(370, cells, panel)
        End Using
        Return study
    End Function

    Private Shared Function Field(Of T)(ByVal study As AnalysisState2, ByVal name As String) As T
        Return CType(GetType(AnalysisState2).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(study), T)
    End Function

End Class
