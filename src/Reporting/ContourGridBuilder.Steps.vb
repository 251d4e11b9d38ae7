Namespace Reporting
Partial Friend NotInheritable Class ContourGridBuilder

    ''' <summary>The rulers the report's tables use (slots 1 to 13).</summary>
    Private Sub InitializeRulers()
        ReportPrinter.SetStandardRulers(Rulers, 13)
    End Sub

    ''' <summary>
    ''' One source row of a sum of squares table: degrees of freedom, sum of squares, mean square,
    ''' F against the error mean square errorMS on errorDF degrees of freedom with its probability
    ''' (left out when errorMS is negative, the error and total rows), and the share of total.
    ''' </summary>
    Private Sub WriteSectionRow(ByVal label As String, ByVal sumSquares As Double, ByVal df As Double, ByVal errorMS As Double, ByVal errorDF As Double, ByVal total As Double, ByRef he As ReportTypes.HeType, ByVal digits As Integer)
        Dim meanSquare As Object = ""
        Dim ratio As Object = ""
        Dim probability As Object = ""
        Dim share As Object = ""
        If df > 0 Then meanSquare = sumSquares / df
        If df > 0 AndAlso errorMS > 0 AndAlso errorDF > 0 Then
            ratio = CDbl(meanSquare) / errorMS
            probability = 1.0# - NormalDistribution.FCdf(CDbl(ratio), df, errorDF)
        End If
        If total > 0 Then share = sumSquares / total
        ReportPrinter.WriteRow(label, 0, df, 0, sumSquares, digits, meanSquare, digits, ratio, digits, probability, digits, share, digits, he)
    End Sub

    ''' <summary>
    ''' One term row of the estimates: the coefficient, its one-degree-of-freedom sum of squares,
    ''' the t value (signed square root of F against errorMS) with its probability on errorDF
    ''' degrees of freedom, and the share of total.
    ''' </summary>
    Private Sub WriteSectionRowWithRoot(ByVal label As String, ByVal coefficient As Double, ByVal sumSquares As Double, ByVal errorMS As Double, ByVal errorDF As Double, ByVal total As Double, ByVal source As String, ByRef he As ReportTypes.HeType, ByVal digits As Integer)
        Dim t As Object = ""
        Dim probability As Object = ""
        Dim share As Object = ""
        If errorMS > 0 AndAlso errorDF > 0 Then
            t = Math.Sign(coefficient) * Math.Sqrt(Math.Abs(sumSquares) / errorMS)
            probability = 1.0# - NormalDistribution.FCdf(CDbl(t) * CDbl(t), 1.0#, errorDF)
        End If
        If total > 0 Then share = sumSquares / total
        ReportPrinter.WriteRow(label, 0, 1, 0, coefficient, digits, sumSquares, digits, t, digits, probability, digits, share, digits, he)
    End Sub

    ''' <summary>
    ''' The highest powers of the first and second factor that a cross-product choice allows,
    ''' numbered in the order BuildHints lists the terms: 1 (1, 1), 2 (1, 2), 3 (2, 1), 4 (2, 2),
    ''' 5 (1, 3), 6 (3, 1), 7 (2, 3), 8 (3, 2), 9 (3, 3); any other code allows none.
    ''' </summary>
    Private Sub MapSectionIndex(ByVal code As Integer, ByRef firstPower As Integer, ByRef secondPower As Integer)
        Select Case code
            Case 1 : firstPower = 1 : secondPower = 1
            Case 2 : firstPower = 1 : secondPower = 2
            Case 3 : firstPower = 2 : secondPower = 1
            Case 4 : firstPower = 2 : secondPower = 2
            Case 5 : firstPower = 1 : secondPower = 3
            Case 6 : firstPower = 3 : secondPower = 1
            Case 7 : firstPower = 2 : secondPower = 3
            Case 8 : firstPower = 3 : secondPower = 2
            Case 9 : firstPower = 3 : secondPower = 3
            Case Else : firstPower = 0 : secondPower = 0
        End Select
    End Sub

    ''' <summary>
    ''' The readable name of a term code: each factor digit replaced by that factor's column label,
    ''' the power marks kept.
    ''' </summary>
    Private Sub ParseSectionCode(ByVal code As String, ByRef name As String, ByRef labels() As String)
        name = ""
        For Each ch As Char In If(code, "")
            Dim factor As Integer = AscW(ch) - 48
            If factor >= 1 AndAlso factor <= 9 AndAlso labels IsNot Nothing AndAlso factor <= labels.GetUpperBound(0) Then
                name &= labels(factor)
            Else
                name &= ch
            End If
        Next ch
    End Sub

    ''' <summary>Count, mean, standard deviation, minimum and maximum of each variable of the analysis over the sheet's rows.</summary>
    Private Sub BuildSections()
        Dim count As Double, sum As Double, squares As Double, low As Double, high As Double
        HeSeriesData.TitleRuler = Rulers(6)
        ReportPrinter.WriteTitleBlock(HeSeriesData)
        ReportPrinter.ApplyTabStops(Rulers(2), HeSeriesData)
        ReportPrinter.ApplyFormatting(HeSeriesData, 1, 1)
        ReportPrinter.WriteRow("", 0, "N", 0, "Mean", 0, "Std Dev", 0, "Minimum", 0, "Maximum", 0, "", 0, HeSeriesData)
        ReportPrinter.ApplyFormatting(HeSeriesData, 0, 0)
        For Bank = 1 To Path
            count = 0 : sum = 0 : squares = 0 : low = 1.7E+308 : high = -1.7E+308
            For row As Integer = 1 To IsHidden
                If Not FilterEngine.IsRowAllowed(row) Then Continue For
                ValueEntries(Bank).Row = row
                Dim entry As Object = CellWriter.GetValue(ValueEntries(Bank))
                If ValueEntries(Bank).IsMissing OrElse Not IsNumeric(entry) Then Continue For
                Dim x As Double = CDbl(entry)
                count += 1 : sum += x : squares += x * x
                If x < low Then low = x
                If x > high Then high = x
            Next row
            If count = 0 Then Continue For
            Dim mean As Double = sum / count
            Dim deviation As Object = ""
            If count > 1 Then deviation = Math.Sqrt(Math.Max(0, (squares - count * mean * mean) / (count - 1)))
            ReportPrinter.WriteRow(ColumnLabels(Bank), 0, count, 0, mean, Attempts, deviation, Attempts, low, Attempts, high, Attempts, "", 0, HeSeriesData)
        Next Bank
        ReportPrinter.WriteBlankLine(HeSeriesData)
    End Sub

End Class
End Namespace
