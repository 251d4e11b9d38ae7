Namespace Reporting
''' <summary>
''' Procedure 260: data merge, the columns of a data file (cell 1: its path; the program's own
''' tab-separated text, the variables' names on its first line) added after the sheet's last
''' column. With a key variable of the sheet (cell 2) a file row goes to the sheet rows whose key
''' the file's key column (cell 3, by name; the key variable's name where none is typed) holds,
''' else file row k goes to sheet row k. The report (check box 4) counts the rows read and placed
''' and the columns added.
''' </summary>
Friend NotInheritable Class OrdinalRegressionReport

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel, id As Integer = procedureId
        PlotTableReport.Run(Sub() Merge(id, settings, owner))
    End Sub

    Private Sub Merge(ByVal procedureId As Integer, ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim path As String = Trim(CStr(If(cells(1).Values(0), "")))
        If Not IO.File.Exists(path) Then
            MsgBox("The data file " & path & " cannot be found.")
            Exit Sub
        End If
        Dim lines() As String = IO.File.ReadAllLines(path).Where(Function(l) l.Trim() <> "").ToArray()
        If lines.Length = 0 Then Exit Sub
        Dim names() As String = lines(0).Split(ControlChars.Tab).Select(Function(n) n.Trim()).ToArray()
        Dim key As Factors.FactorType = PlotGroups.Column(cells(2).Values(0))
        Dim keyName As String = Trim(CStr(If(cells(3).Values(0), "")))
        If keyName = "" AndAlso key.Var.VarNo > 0 Then keyName = ProcedureSteps.VariableName(key.Var.VarNo)
        Dim keyColumn As Integer = If(key.Var.VarNo > 0, Array.IndexOf(names, keyName), -1)
        If key.Var.VarNo > 0 AndAlso keyColumn < 0 Then
            MsgBox("The data file has no column " & keyName & ".")
            Exit Sub
        End If

        ' The sheet rows each file row goes to: those holding its key, or its own number.
        Dim sheetRows As Integer = CellWriter.GetCount()
        Dim keys(sheetRows) As String
        key.Var.InternalType = FENBEFEN.Enums._InternalType.Text
        For row As Integer = 1 To sheetRows
            If key.Var.VarNo < 1 Then Continue For
            key.Var.Row = row
            keys(row) = CStr(CellWriter.GetValue(key.Var))
        Next
        Dim first As Integer = CellWriter.GetSaveCol(0)
        Dim added As Integer = 0, placed As Integer = 0
        For c As Integer = 0 To names.Length - 1
            If c = keyColumn Then Continue For
            CellWriter.WriteVarInfo(names(c), ImportModels.ChartColumnCodes.Name, first + added)
            added += 1
        Next
        For r As Integer = 1 To lines.Length - 1
            Dim fields() As String = lines(r).Split(ControlChars.Tab)
            Dim targets As IEnumerable(Of Integer) = If(keyColumn >= 0,
                Enumerable.Range(1, sheetRows).Where(Function(row) keyColumn < fields.Length AndAlso keys(row) = fields(keyColumn).Trim()),
                {r})
            For Each row As Integer In targets.ToList()
                placed += 1
                Dim column As Integer = first
                For c As Integer = 0 To names.Length - 1
                    If c = keyColumn Then Continue For
                    Dim text As String = If(c < fields.Length, fields(c).Trim(), "")
                    Dim number As Double
                    If text <> "" Then CellWriter.SetValue(If(Double.TryParse(text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number), CObj(number), text), row, column)
                    column += 1
                Next
            Next
        Next
        Dim texts() As String = Nothing
        ValueTools.LoadLabels(procedureId, texts)
        Dim report As New PlotTableReport()
        If CInt(MathHelper.ReadDouble(cells(4).Values(0))) <> 0 Then
            report.WriteTable(texts(1), path, {"", "Count"}, New List(Of Object()) From {
                New Object() {"File rows", lines.Length - 1}, New Object() {"Rows placed", placed}, New Object() {"Columns added", added}})
        End If
        report.Finish(panel)
    End Sub

End Class
End Namespace
