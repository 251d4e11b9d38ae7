Namespace Reporting

''' <summary>
''' Box-Cox transformation of one-way data (procedure 301): the values of cell 1 about the means of
''' the groups of cell 12, by BoxCoxReport.Analyze.
''' </summary>
Friend NotInheritable Class BoxCoxAnalysis

    ''' <summary>
    ''' Reads the measured variable from cell 1 and the grouping variable from cell 12. If either is
    ''' not a valid variable number, it shows the entry error and stops before any rows are read.
    ''' </summary>
    Friend Sub RunAnalysis(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim value, group As DataTypes.ValueType
        value.VarNo = SpecParser.ReadFirstValue(0, CStr(cells(1).Values(0)))
        group.VarNo = SpecParser.ReadFirstValue(0, CStr(cells(12).Values(0)))
        If value.VarNo < 1 OrElse group.VarNo < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        ' The group column is read as text, so groups are matched by their label string rather
        ' than by a number.
        group.InternalType = FENBEFEN.Enums._InternalType.Text
        Dim y As New List(Of Double), rows As New List(Of Integer), groups As New List(Of String)
        For row As Integer = 1 To CellWriter.GetCount()
            value.Row = row
            group.Row = row
            Dim x As Double = CDbl(CellWriter.GetValue(value))
            Dim name As String = CStr(CellWriter.GetValue(group))
            ' Both values are read before the missing flags and the filter are tested. A row is
            ' added only when all three checks pass, so y, rows and groups stay aligned index by
            ' index.
            If value.IsMissing OrElse group.IsMissing OrElse Not FilterEngine.IsRowAllowed(row) Then Continue For
            y.Add(x)
            rows.Add(row)
            groups.Add(name)
        Next
        ' The residual sum of squares takes each transformed value about the mean of the values
        ' that share its group label. For example, A:1, A:3, B:5 gives A mean 2, so the sum is
        ' 1+1+0=2.
        BoxCoxReport.Analyze(procedureId, cells, panel, ProcedureSteps.VariableName(group.VarNo), value.VarNo, y.ToArray(), rows.ToArray(),
            Function(z) z.Select(Function(v, i) (v - Enumerable.Range(0, z.Length).Where(Function(j) groups(j) = groups(i)).Average(Function(j) z(j))) ^ 2).Sum())
    End Sub

End Class

End Namespace
