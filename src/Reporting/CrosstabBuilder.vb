Namespace Reporting
''' <summary>
''' Procedure 298: propensity score stratification. The rows with a propensity score (cell 1) and
''' a group (cell 2; its treatment rows hold the value of cell 4, else the group's highest value)
''' are cut into as many strata as cell 5 asks (5 where it names no number) at the quantiles of
''' the scores of all rows (list 3 at 0), of the treatment rows (1), or at equal widths (2). Each
''' row's stratum goes into the column of cell 6; the report gives the data summary (12), each
''' stratum's limits and counts (13), its mean scores (14) and the rows of each stratum with the
''' label variable of cell 8 (15), its numbers in the decimals of list 17.
''' </summary>
Friend NotInheritable Class CrosstabBuilder

    ''' <summary>
    ''' The procedure's cells, kept so that Checked can read the report options after BuildCrosstab
    ''' starts.
    ''' </summary>
    Private _cells() As ReportTypes.CellRecord

    ''' <summary>
    ''' Reads score, group and options from cells, assigns each kept row a stratum, writes the
    ''' strata into the store column if one is named, then prints the checked sections between
    ''' BeginReport and EndReport on the panel.
    ''' </summary>
    Friend Sub BuildCrosstab(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim texts() As String = Nothing
        Dim he As ReportTypes.HeType
        Dim rulers() As ReportTypes.RulerType = Nothing
        Try

            _cells = cells
            Dim score As Factors.FactorType = PlotGroups.Column(cells(1).Values(0))
            Dim groups As New PlotGroups(cells(2).Values(0))
            ' A score variable with VarNo 1 or more and a given group variable are both needed
            ' before any row is read.
            If score.Var.VarNo < 1 OrElse Not groups.Given Then
                MsgBox(StringTable.GetString(1119044))
                Exit Sub
            End If
            ' The highest group is the treatment by default; a group whose name equals the trimmed
            ' text of cell 4 replaces it, and if several match, the last one wins.
            Dim treatment As Integer = groups.Count
            For g As Integer = 1 To groups.Count
                If groups.Name(g) = Trim(CStr(If(cells(4).Values(0), ""))) Then treatment = g
            Next
            Dim rows As New List(Of Integer), scores As New List(Of Double), treated As New List(Of Boolean)
            For row As Integer = 1 To CellWriter.GetCount()
                Dim value As Double? = PlotGroups.ValueAt(score, row)
                ' A row is kept only if the filter allows it, it has a score and it belongs to a
                ' group; rows, scores and treated stay aligned by index.
                If Not FilterEngine.IsRowAllowed(row) OrElse value Is Nothing OrElse groups.GroupOf(row) < 1 Then Continue For
                rows.Add(row)
                scores.Add(value.Value)
                treated.Add(groups.GroupOf(row) = treatment)
            Next
            If rows.Count = 0 Then
                MsgBox(StringTable.GetString(1119044))
                Exit Sub
            End If

            ' The cut points: quantiles k / count of the basis scores, or equal widths.
            Dim count As Integer = CInt(Int(MathHelper.ReadDouble(cells(5).Values(0))))
            ' A count below 1 becomes 5.
            If count < 1 Then count = 5
            Dim method As Integer = CInt(MathHelper.ReadDouble(cells(3).Values(0)))
            ' Method 1 takes its quantiles from the treatment rows' scores only, and any other
            ' method from all scores; the next line falls back to all scores when no row is
            ' treated.
            Dim basis As List(Of Double) = If(method = 1, scores.Where(Function(s, i) treated(i)).ToList(), scores).OrderBy(Function(s) s).ToList()
            If basis.Count = 0 Then basis = scores.OrderBy(Function(s) s).ToList()
            ' Index 0 is never set or read, so the cuts are cuts(1) to cuts(count - 1); with count
            ' 1 there are none and every row lands in stratum 1.
            Dim cuts(count - 1) As Double
            For k As Integer = 1 To count - 1
                If method = 2 Then
                    ' Equal widths over the full score range: with scores from 0 to 10 and count
                    ' 5, the cuts are 2, 4, 6 and 8.
                    cuts(k) = scores.Min() + k * (scores.Max() - scores.Min()) / count
                Else
                    ' This is the score at position ceiling(k * n / count) in the sorted basis:
                    ' with 8 scores and count 4, k = 1 picks the 2nd lowest, k = 2 the 4th and k =
                    ' 3 the 6th.
                    cuts(k) = basis(Math.Max(0, CInt(Math.Ceiling(k * basis.Count / count)) - 1))
                End If
            Next
            Dim strata(rows.Count - 1) As Integer
            For i As Integer = 0 To rows.Count - 1
                ' The stratum is 1 plus the number of cuts strictly below the score, so a score
                ' equal to a cut goes to the lower stratum: with cuts 2, 4 and 6, a score of 4
                ' gives stratum 2.
                strata(i) = 1 + cuts.Skip(1).Where(Function(c) c < scores(i)).Count()
            Next

            Dim store As Factors.FactorType = PlotGroups.Column(cells(6).Values(0))
            If store.Var.VarNo > 0 Then
                For row As Integer = 1 To CellWriter.GetCount()
                    ' Every row is first set to missing, so rows that were left out do not keep a
                    ' stratum from an earlier run.
                    CellWriter.SetValue(-1.7E+308, row, store.Var.VarNo)
                Next
                For i As Integer = 0 To rows.Count - 1
                    CellWriter.SetValue(strata(i), rows(i), store.Var.VarNo)
                Next
            End If

            Dim valueFormat As String = ValueFormatter.GetFormat(cells(17).Values(0), 0)
            ValueTools.LoadLabels(procedureId, texts)
            ProcedureSteps.BeginReport(panel, he, rulers)
            If Checked(12) Then
                ProcedureSteps.WriteTitle(texts(1), "Data summary", "", he, rulers)
                ProcedureSteps.WriteHeading(New Object() {"", "Treatment", "Control", "Total"}, he)
                Dim t As Integer = treated.Where(Function(x) x).Count()
                ProcedureSteps.WriteCells(New Object() {"Rows", t, rows.Count - t, rows.Count}, he)
                ' This shows the number of strata asked for, which can include strata that hold no
                ' rows.
                ProcedureSteps.WriteCells(New Object() {"Strata", count}, he)
                ReportPrinter.WriteBlankLine(he)
            End If
            If Checked(13) Then
                ProcedureSteps.WriteTitle(texts(1), "Strata", "", he, rulers)
                ProcedureSteps.WriteHeading(New Object() {"Stratum", "Lowest score", "Highest score", "Treatment rows", "Control rows", "Total"}, he)
                For k As Integer = 1 To count
                    Dim members = Enumerable.Range(0, rows.Count).Where(Function(i) strata(i) = k).ToList()
                    ' Empty strata are left out of the table; the stratum numbers still count up
                    ' from 1.
                    If members.Count = 0 Then Continue For
                    Dim t As Integer = members.Where(Function(i) treated(i)).Count()
                    ProcedureSteps.WriteCells(New Object() {k, ValueFormatter.FormatValue(members.Min(Function(i) scores(i)), valueFormat), ValueFormatter.FormatValue(members.Max(Function(i) scores(i)), valueFormat), t, members.Count - t, members.Count}, he)
                Next
                ReportPrinter.WriteBlankLine(he)
            End If
            If Checked(14) Then
                ProcedureSteps.WriteTitle(texts(1), "Mean scores", "", he, rulers)
                ProcedureSteps.WriteHeading(New Object() {"Stratum", "Treatment mean", "Control mean", "Difference"}, he)
                For k As Integer = 1 To count
                    Dim inTreatment = Enumerable.Range(0, rows.Count).Where(Function(i) strata(i) = k AndAlso treated(i)).Select(Function(i) scores(i)).ToList()
                    Dim inControl = Enumerable.Range(0, rows.Count).Where(Function(i) strata(i) = k AndAlso Not treated(i)).Select(Function(i) scores(i)).ToList()
                    If inTreatment.Count + inControl.Count = 0 Then Continue For
                    ' A side with no rows shows as missing, and the difference is filled in only
                    ' when both sides have rows.
                    Dim a As Double = If(inTreatment.Count > 0, inTreatment.Average(), -1.7E+308)
                    Dim b As Double = If(inControl.Count > 0, inControl.Average(), -1.7E+308)
                    ProcedureSteps.WriteCells(New Object() {k, ValueFormatter.FormatValue(a, valueFormat), ValueFormatter.FormatValue(b, valueFormat),
                        ValueFormatter.FormatValue(If(inTreatment.Count > 0 AndAlso inControl.Count > 0, a - b, -1.7E+308), valueFormat)}, he)
                Next
                ReportPrinter.WriteBlankLine(he)
            End If
            If Checked(15) Then
                Dim labels As Factors.FactorType = PlotGroups.Column(cells(8).Values(0))
                labels.Var.InternalType = FENBEFEN.Enums._InternalType.Text
                ProcedureSteps.WriteTitle(texts(1), "Rows of the strata", "", he, rulers)
                ProcedureSteps.WriteHeading(New Object() {"Stratum", "Row", "Group", "Score"}, he)
                For k As Integer = 1 To count
                    For i As Integer = 0 To rows.Count - 1
                        If strata(i) <> k Then Continue For
                        labels.Var.Row = rows(i)
                        ' Rows appear ordered by stratum and then by row; without a label
                        ' variable, the row number stands in for the label.
                        ProcedureSteps.WriteCells(New Object() {k, If(labels.Var.VarNo > 0, CellWriter.GetValue(labels.Var), rows(i)), groups.Name(groups.GroupOf(rows(i))), ValueFormatter.FormatValue(scores(i), valueFormat)}, he)
                    Next
                Next
                ReportPrinter.WriteBlankLine(he)
            End If
            ProcedureSteps.EndReport(panel, he)
        Catch ex As Exception
            ' On any error, the cursor is restored, the error is shown and the page display is
            ' refreshed, so the report stops partway through.
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            ReportPrinter.RefreshPageDisplay(True)
        End Try
    End Sub

    Private Function Checked(ByVal cell As Integer) As Boolean
        ' A section is on when its cell, read as a number and rounded to an integer, is not 0.
        Return CInt(MathHelper.ReadDouble(_cells(cell).Values(0))) <> 0
    End Function

End Class
End Namespace
