Namespace Reporting
''' <summary>
''' What the optimal (297, SectionModel) and greedy (299, FrameAnalysis) data matching share, in
''' the cells of their panel: the group variable (2) and the value that marks its treatment rows
''' (8; where no row holds it, the group's highest value), the propensity score variable (1),
''' taken as its logit with check box 10, the matching variables (3), the variables a match must
''' share (4), the label variable (5), the column that gets each matched set's number (6), the
''' distance (list 9: 0 Mahalanobis, 1 Mahalanobis of ranks, 2 Euclidean, 3 Euclidean of ranks,
''' 4 sum of absolute differences, 5 of rank differences) and the largest distance allowed (20).
''' The report: data summary (12), matching summary (14), matched sets (13), unmatched rows (15),
''' its numbers in the decimals of list 16 and standardized differences in those of list 23.
''' </summary>
Friend NotInheritable Class DataMatching

    ''' <summary>The data rows of the treatment rows (1 to TreatedCount) and of the controls.</summary>
    Friend Treated() As Integer
    Friend Controls() As Integer
    Friend TreatedCount As Integer
    Friend ControlCount As Integer
    ''' <summary>Distance of treatment row t and control c; -1.7E+308 where they may not be matched.</summary>
    Friend Distances(,) As Double
    ''' <summary>The treatment row (1 to TreatedCount) each control is matched with, 0 for none.</summary>
    Friend Partner() As Integer
    ''' <summary>The largest distance that may be matched (0 for any).</summary>
    Friend MaxDistance As Double

    Private _cells() As ReportTypes.CellRecord
    Private _values(,) As Double
    Private _names() As String
    Private _count As Integer
    Private _labels As Factors.FactorType

    ''' <summary>
    ''' Reads the panel's rows and variables and works out the distances. False, after the
    ''' program's message, when the panel names no group variable or nothing to match on.
    ''' </summary>
    Function Load(ByVal cells() As ReportTypes.CellRecord) As Boolean
        _cells = cells
        Dim groupVariable As Factors.FactorType = PlotGroups.Column(cells(2).Values(0))
        Dim score As Factors.FactorType = PlotGroups.Column(cells(1).Values(0))
        Dim matching() As Factors.FactorType = Nothing, forced() As Factors.FactorType = Nothing
        Dim matchCount, forcedCount As Integer
        CellWriter.ReadVariables(CStr(If(cells(3).Values(0), "")), 0, 0, matchCount, matching)
        CellWriter.ReadVariables(CStr(If(cells(4).Values(0), "")), 0, 0, forcedCount, forced)
        _labels = PlotGroups.Column(cells(5).Values(0))
        _count = matchCount + If(score.Var.VarNo > 0, 1, 0)
        If groupVariable.Var.VarNo < 1 OrElse _count < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Return False
        End If
        Dim logit As Boolean = CInt(MathHelper.ReadDouble(cells(10).Values(0))) <> 0
        ReDim _names(_count)
        For v As Integer = 1 To matchCount
            _names(v) = ProcedureSteps.VariableName(matching(v).Var.VarNo)
        Next
        If score.Var.VarNo > 0 Then _names(_count) = ProcedureSteps.VariableName(score.Var.VarNo)

        ' The rows with a group and every value; the treatment rows hold the value of cell 8.
        Dim rows As Integer = CellWriter.GetCount()
        Dim groups As New PlotGroups(cells(2).Values(0))
        Dim treatment As Integer = groups.Count
        For g As Integer = 1 To groups.Count
            If groups.Name(g) = Trim(CStr(If(cells(8).Values(0), ""))) Then treatment = g
        Next
        Dim used As New List(Of Integer)
        Dim values As New List(Of Double())
        Dim keys As New List(Of String)
        For row As Integer = 1 To rows
            If Not FilterEngine.IsRowAllowed(row) OrElse groups.GroupOf(row) < 1 Then Continue For
            Dim x(_count) As Double
            Dim complete As Boolean = True
            For v As Integer = 1 To _count
                Dim value As Double? = If(v <= matchCount, PlotGroups.ValueAt(matching(v), row), PlotGroups.ValueAt(score, row))
                If value Is Nothing OrElse (v > matchCount AndAlso logit AndAlso (value <= 0 OrElse value >= 1)) Then complete = False : Exit For
                x(v) = If(v > matchCount AndAlso logit, Math.Log(value.Value / (1 - value.Value)), value.Value)
            Next
            Dim key As String = ""
            For v As Integer = 1 To forcedCount
                forced(v).Var.Row = row
                key &= CStr(CellWriter.GetValue(forced(v).Var)) & vbTab
                If forced(v).Var.IsMissing Then complete = False
            Next
            If Not complete Then Continue For
            used.Add(row)
            values.Add(x)
            keys.Add(key)
        Next
        TreatedCount = used.Where(Function(r) groups.GroupOf(r) = treatment).Count()
        ControlCount = used.Count - TreatedCount
        ReDim Treated(TreatedCount), Controls(ControlCount), Partner(ControlCount)
        ReDim _values(used.Count, _count)
        Dim t, c As Integer
        Dim order(used.Count) As Integer
        For k As Integer = 0 To used.Count - 1
            If groups.GroupOf(used(k)) = treatment Then
                t += 1 : Treated(t) = used(k) : order(t) = k
            Else
                c += 1 : Controls(c) = used(k) : order(TreatedCount + c) = k
            End If
        Next
        For k As Integer = 1 To used.Count
            For v As Integer = 1 To _count
                _values(k, v) = values(order(k))(v)
            Next
        Next

        ' The distances, on ranks of the pooled rows where the method asks for them.
        Dim method As Integer = CInt(MathHelper.ReadDouble(cells(9).Values(0)))
        Dim first(TreatedCount) As StudyData.DataSetRecord, second(ControlCount) As StudyData.DataSetRecord
        For k As Integer = 1 To used.Count
            Dim record As StudyData.DataSetRecord
            ReDim record.Values(_count)
            For v As Integer = 1 To _count
                record.Values(v) = _values(k, v)
            Next
            If k <= TreatedCount Then first(k) = record Else second(k - TreatedCount) = record
        Next
        If method Mod 2 = 1 Then SolverMath.FillTiedRankMatrices(first, second, first, second, TreatedCount, ControlCount, _count)
        Dim weights(_count, _count) As Double
        For v As Integer = 1 To _count
            weights(v, v) = 1
        Next
        If method < 2 AndAlso used.Count > 1 Then
            Dim data(_count, used.Count) As Double, covariance(,) As Double = Nothing, means() As Double = Nothing, counts(_count) As Integer
            For k As Integer = 1 To used.Count
                For v As Integer = 1 To _count
                    data(v, k) = If(k <= TreatedCount, first(k), second(k - TreatedCount)).Values(v)
                Next
            Next
            SolverMath.ComputeRunningCovariance(data, used.Count, _count, covariance, means, counts, Nothing)
            Dim inverse = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.Dense(_count, _count, Function(a, b) covariance(a + 1, b + 1) / (used.Count - 1)).Inverse()
            For a As Integer = 1 To _count
                For b As Integer = 1 To _count
                    weights(a, b) = inverse(a - 1, b - 1)
                Next
            Next
        End If
        MaxDistance = MathHelper.ReadDouble(cells(20).Values(0))
        ReDim Distances(TreatedCount, ControlCount)
        For t = 1 To TreatedCount
            For c = 1 To ControlCount
                Dim d As Double
                If method >= 4 Then
                    d = SolverMath.ManhattanDistance(first(t).Values, second(c).Values, _count)
                Else
                    d = Math.Sqrt(Math.Max(0, SolverMath.QuadraticFormOfDifference(first(t).Values, second(c).Values, weights, _count)))
                End If
                If keys(order(t)) <> keys(order(TreatedCount + c)) OrElse (MaxDistance > 0 AndAlso d > MaxDistance) Then d = -1.7E+308
                Distances(t, c) = d
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Writes the matched sets' numbers (a treatment row's number in the order of the treatment
    ''' rows) into the column of cell 6 and the chosen report sections, under the title given.
    ''' </summary>
    Sub Report(ByVal title As String, ByVal panel As FENBEFEN.PanelFrm)
        Dim he As ReportTypes.HeType
        Dim rulers() As ReportTypes.RulerType = Nothing
        Dim valueFormat As String = ValueFormatter.GetFormat(_cells(16).Values(0), 0)
        Dim differenceFormat As String = ValueFormatter.GetFormat(_cells(23).Values(0), 0)
        Dim sizes(TreatedCount) As Integer
        Dim total As Double = 0, matched As Integer = 0
        For c As Integer = 1 To ControlCount
            If Partner(c) > 0 Then
                sizes(Partner(c)) += 1
                matched += 1
                total += Distances(Partner(c), c)
            End If
        Next
        Dim sets As Integer = sizes.Where(Function(s) s > 0).Count()

        Dim store As Factors.FactorType = PlotGroups.Column(_cells(6).Values(0))
        If store.Var.VarNo > 0 Then
            For row As Integer = 1 To CellWriter.GetCount()
                CellWriter.SetValue(-1.7E+308, row, store.Var.VarNo)
            Next
            For c As Integer = 1 To ControlCount
                If Partner(c) > 0 Then
                    CellWriter.SetValue(Partner(c), Treated(Partner(c)), store.Var.VarNo)
                    CellWriter.SetValue(Partner(c), Controls(c), store.Var.VarNo)
                End If
            Next
        End If

        ProcedureSteps.BeginReport(panel, he, rulers)
        If Checked(12) Then
            ProcedureSteps.WriteTitle(title, "Data summary", "", he, rulers)
            ProcedureSteps.WriteHeading(New Object() {"", "Treatment", "Control", "Total"}, he)
            ProcedureSteps.WriteCells(New Object() {"Rows", TreatedCount, ControlCount, TreatedCount + ControlCount}, he)
            ProcedureSteps.WriteCells(New Object() {"Matched rows", sets, matched, sets + matched}, he)
            ProcedureSteps.WriteCells(New Object() {"Unmatched rows", TreatedCount - sets, ControlCount - matched, TreatedCount - sets + ControlCount - matched}, he)
            ProcedureSteps.WriteCells(New Object() {"Matched sets", sets}, he)
            ProcedureSteps.WriteCells(New Object() {"Sum of distances", ValueFormatter.FormatValue(total, valueFormat)}, he)
            ProcedureSteps.WriteCells(New Object() {"Mean distance", ValueFormatter.FormatValue(If(matched > 0, total / matched, -1.7E+308), valueFormat)}, he)
            ReportPrinter.WriteBlankLine(he)
        End If
        If Checked(14) Then
            ProcedureSteps.WriteTitle(title, "Matching summary", "", he, rulers)
            ProcedureSteps.WriteHeading(New Object() {"Variable", "Treatment mean", "Control mean", "Matched control mean", "Std difference", "Matched std difference"}, he)
            For v As Integer = 1 To _count
                Dim all As New List(Of Double), kept As New List(Of Double), treatedValues As New List(Of Double), keptTreated As New List(Of Double)
                For t As Integer = 1 To TreatedCount
                    treatedValues.Add(_values(t, v))
                    If sizes(t) > 0 Then keptTreated.Add(_values(t, v))
                Next
                For c As Integer = 1 To ControlCount
                    all.Add(_values(TreatedCount + c, v))
                    If Partner(c) > 0 Then kept.Add(_values(TreatedCount + c, v))
                Next
                ProcedureSteps.WriteCells(New Object() {_names(v), ValueFormatter.FormatValue(Mean(treatedValues), valueFormat), ValueFormatter.FormatValue(Mean(all), valueFormat),
                    ValueFormatter.FormatValue(Mean(kept), valueFormat), ValueFormatter.FormatValue(StandardizedDifference(treatedValues, all), differenceFormat),
                    ValueFormatter.FormatValue(StandardizedDifference(keptTreated, kept), differenceFormat)}, he)
            Next
            ReportPrinter.WriteBlankLine(he)
        End If
        If Checked(13) Then
            ProcedureSteps.WriteTitle(title, "Matched sets", "", he, rulers)
            ProcedureSteps.WriteHeading(New Object() {"Set", "Treatment row", "Control row", "Distance"}, he)
            For t As Integer = 1 To TreatedCount
                For c As Integer = 1 To ControlCount
                    If Partner(c) = t Then ProcedureSteps.WriteCells(New Object() {t, Label(Treated(t)), Label(Controls(c)), ValueFormatter.FormatValue(Distances(t, c), valueFormat)}, he)
                Next
            Next
            ReportPrinter.WriteBlankLine(he)
        End If
        If Checked(15) Then
            ProcedureSteps.WriteTitle(title, "Unmatched rows", "", he, rulers)
            ProcedureSteps.WriteHeading(New Object() {"Group", "Row"}, he)
            For t As Integer = 1 To TreatedCount
                If sizes(t) = 0 Then ProcedureSteps.WriteCells(New Object() {"Treatment", Label(Treated(t))}, he)
            Next
            For c As Integer = 1 To ControlCount
                If Partner(c) = 0 Then ProcedureSteps.WriteCells(New Object() {"Control", Label(Controls(c))}, he)
            Next
            ReportPrinter.WriteBlankLine(he)
        End If
        ProcedureSteps.EndReport(panel, he)
    End Sub

    Private Function Checked(ByVal cell As Integer) As Boolean
        Return CInt(MathHelper.ReadDouble(_cells(cell).Values(0))) <> 0
    End Function

    ''' <summary>A row's label: its value of the label variable, else its number.</summary>
    Private Function Label(ByVal row As Integer) As Object
        If _labels.Var.VarNo < 1 Then Return row
        _labels.Var.Row = row
        _labels.Var.InternalType = FENBEFEN.Enums._InternalType.Text
        Return CellWriter.GetValue(_labels.Var)
    End Function

    Private Shared Function Mean(ByVal values As List(Of Double)) As Double
        Return If(values.Count > 0, values.Average(), -1.7E+308)
    End Function

    ''' <summary>The difference of the means over the root of the mean of the two variances.</summary>
    Private Shared Function StandardizedDifference(ByVal first As List(Of Double), ByVal second As List(Of Double)) As Double
        If first.Count < 2 OrElse second.Count < 2 Then Return -1.7E+308
        Dim spread As Double = Math.Sqrt((MathNet.Numerics.Statistics.Statistics.Variance(first) + MathNet.Numerics.Statistics.Statistics.Variance(second)) / 2)
        Return If(spread > 0, (first.Average() - second.Average()) / spread, -1.7E+308)
    End Function

End Class
End Namespace
