Namespace Reporting
Partial Friend NotInheritable Class ContourGridBuilder

    ''' <summary>The rulers the report's tables use (slots 1 to 13; WriteHeader sets 13 again).</summary>
    Private Sub InitializeRulers()
        ReportPrinter.SetStandardRulers(Rulers, 13)
    End Sub

    ''' <summary>
    ''' The powers of the first and second factor of an interaction term that code 1 to 9 of
    ''' BuildGrid stands for: 1 AB, 2 AB², 3 A²B, 4 A²B², 5 AB³, 6 A³B, 7 A²B³, 8 A³B², 9 A³B³
    ''' (each allowing the lower ones); any other code stands for none.
    ''' </summary>
    Private Sub MapSectionIndex(ByVal code As Integer, ByRef firstPower As Integer, ByRef secondPower As Integer)
        Dim first() As Integer = {0, 1, 1, 2, 2, 1, 3, 2, 3, 3}
        Dim second() As Integer = {0, 1, 2, 1, 2, 3, 1, 3, 2, 3}
        If code < 1 OrElse code > 9 Then code = 0
        firstPower = first(code)
        secondPower = second(code)
    End Sub

    ''' <summary>
    ''' The label of a term named as BuildHints names them, made as ParseRowCode makes the label of
    ''' the term at Channel: names(k) is factor k's name and names(OffsetEnd + k) covariate k's.
    ''' </summary>
    Private Sub ParseSectionCode(ByVal code As String, ByRef label As String, ByVal names() As String)
        Dim factor As Integer = CInt(Val(Left(code, 1)))
        If Left(code, 1) = StringTable.GetString(352848) Then
            label = names(OffsetEnd + CInt(Val(Mid(code, 2))))
            Exit Sub
        ElseIf Mid(code, 2, 3) = StringTable.GetString(5768) Then
            label = names(factor)
            Exit Sub
        ElseIf Mid(code, 2, 3) = StringTable.GetString(5819) Then
            label = names(factor) & StringTable.GetString(1283709)
        ElseIf Mid(code, 2, 3) = StringTable.GetString(5839) Then
            label = names(factor) & StringTable.GetString(1283714)
        Else
            Dim first As String = names(factor), second As String = names(CInt(Val(Mid(code, 3, 1))))
            If Mid(code, 2, 1) <> StringTable.GetString(28070) Then first &= StringTable.GetString(432388) & Mid(code, 2, 1)
            If Mid(code, 4, 1) <> StringTable.GetString(28070) Then second &= StringTable.GetString(432388) & Mid(code, 4, 1)
            label = first & StringTable.GetString(193246) & second
        End If
        ValueFormatter.TrimText(label, StringTable.GetString(50054))
    End Sub

    ''' <summary>
    ''' A row of the analysis of variance tables: source, degrees of freedom, share of the total sum
    ''' of squares, sum of squares, mean square, and its F test against the mean square
    ''' errorMeanSquare on errorDF degrees of freedom (left blank when errorDF is negative).
    ''' digits is the number format of ReportPrinter.
    ''' </summary>
    Private Sub WriteSectionRow(ByVal label As String, ByVal sumOfSquares As Double, ByVal df As Double, ByVal errorMeanSquare As Double, ByVal errorDF As Double, ByVal totalSS As Double, ByRef he As ReportTypes.HeType, ByVal digits As Integer)
        Dim share As Double = -1.7E+308, meanSquare As Double = -1.7E+308, f As Double = -1.7E+308, p As Double = -1.7E+308
        If totalSS > 0 Then share = sumOfSquares / totalSS
        If df > 0 Then meanSquare = sumOfSquares / df
        If df > 0 AndAlso errorDF > 0 AndAlso errorMeanSquare > 0 Then
            f = meanSquare / errorMeanSquare
            p = 1 - NormalDistribution.ComputeRatio(f, df, errorDF)
        End If
        ReportPrinter.WriteRow(label, 0, df, digits, share, digits, sumOfSquares, digits, meanSquare, digits, f, digits, p, digits, he)
    End Sub

    ''' <summary>
    ''' A row of the regression coefficients table: term, its single degree of freedom, the
    ''' coefficient in the number format coefficientFormat, the term's share of the total sum of
    ''' squares, its sum of squares and its F test as in WriteSectionRow (blank for the intercept,
    ''' which passes a negative errorDF).
    ''' </summary>
    Private Sub WriteSectionRowWithRoot(ByVal label As String, ByVal coefficient As Double, ByVal sumOfSquares As Double, ByVal errorMeanSquare As Double, ByVal errorDF As Double, ByVal totalSS As Double, ByVal coefficientFormat As String, ByRef he As ReportTypes.HeType, ByVal digits As Integer)
        Dim share As Double = -1.7E+308, f As Double = -1.7E+308, p As Double = -1.7E+308
        If totalSS > 0 Then share = sumOfSquares / totalSS
        If errorDF > 0 AndAlso errorMeanSquare > 0 Then
            f = sumOfSquares / errorMeanSquare
            p = 1 - NormalDistribution.ComputeRatio(f, 1, errorDF)
        End If
        ReportPrinter.WriteRow(label, 0, 1, digits, ValueFormatter.FormatValue(coefficient, coefficientFormat), 0, share, digits, sumOfSquares, digits, "", 0, f, digits, p, digits, he)
    End Sub

    ''' <summary>
    ''' The first section: each variable of the model (factors, covariates, response) with the
    ''' number of rows read, its mean, minimum and maximum as RunAnalysis found them.
    ''' </summary>
    Private Sub BuildSections()
        ReportSettings.PageLayout.OutputWidth = 6 + Path
        HeSeriesData.TitleRuler = Rulers(6)
        ReportPrinter.WriteTitleBlock(HeSeriesData)
        ReportPrinter.ApplyTabStops(Rulers(1), HeSeriesData)
        ReportPrinter.ApplyFormatting(HeSeriesData, 1, 1)
        HeSeriesData.FirstSectionTitle = 1
        ReportPrinter.WriteTitle2(_messages(2), 0, HeSeriesData)
        ReportPrinter.ApplyTabStops(Rulers(7), HeSeriesData)
        ReportPrinter.Invoke("", 0, "N", 0, "Mean", 0, "Min", 0, "Max", 0, HeSeriesData)
        ReportPrinter.ApplyFormatting(HeSeriesData, 0, 0)
        ReportPrinter.ApplyTabStops(Rulers(8), HeSeriesData)
        For Bank = 1 To Path
            ReportPrinter.Invoke(ColumnLabels(Bank), 0, UpperBounds2(0), Attempts, UpperBounds2(Bank), Attempts, ExpectedValues(Bank), Attempts, ObservedValues(Bank), Attempts, HeSeriesData)
        Next
        ReportPrinter.WriteBlankLine(HeSeriesData)
    End Sub

End Class
End Namespace
