Namespace Reporting
''' <summary>
''' The design generator (procedure 86, LoadReport). Each array stays Nothing until assigned, so
''' code must check it before indexing, and each count starts at zero.
''' </summary>
Friend NotInheritable Class SampleBuffer

    Private itemCount As Integer

    Private itemIndexes() As Integer

    Private columnCount As Integer

    Private title As String

    Private panel As FENBEFEN.PanelFrm

    Private codeCount As Integer

    Private codes() As Integer

    Private signCount As Integer

    Private errorCount As Integer

    ''' <summary>
    ''' Typed Object, so an entry can hold a value of any type and must be cast when read.
    ''' </summary>
    Private pairs(,) As Object

    Private rowCount As Integer

    Private rowIndex As Integer

    Private variableName As String

    Private sampleCount As Integer

    Private sampleIndex As Integer

    Private sampleTotal As Double

    Private sampleIndexes() As Integer

    Private classCount As Integer

    Private classCounts() As Integer

    Private rowTotal As Integer

    Private iterationCount As Integer

    Private cells() As ReportTypes.CellRecord

    Private sampleMean As Double

    Private objectIndex As Integer

    Private sampleValues() As Double

    Private groupCount As Integer

    Private labels() As String

    Private labelCount As Integer

    Private groupNames() As String

    Private token As String

    Private results(,) As Object

    ''' <summary>
    ''' Design generator (procedure 86): the full factorial of the factors whose fields (cells 1 to
    ''' 8) name their levels, separated by spaces, each run repeated as many times as cell 9 asks,
    ''' in random order where cell 10 is checked; the design goes to the data sheet from the column
    ''' of cell 11 and into the report.
    ''' </summary>
    Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cellItems() As ReportTypes.CellRecord, ByRef panelForm As FENBEFEN.PanelFrm)
        Dim he As ReportTypes.HeType
        Dim rulers() As ReportTypes.RulerType = Nothing
        cells = cellItems
        panel = panelForm
        On Error GoTo Failed
        ValueTools.LoadLabels(procedureId, labels)
        title = labels(1)
        Dim levels(8)() As String
        ReDim classCounts(8), groupNames(8)
        columnCount = 0
        For k As Integer = 1 To 8
            Dim words() As String = CStr(cells(k).Values(0)).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If words.Length > 0 Then
                columnCount += 1
                levels(columnCount) = words
                classCounts(columnCount) = words.Length
                groupNames(columnCount) = ProcedureSteps.FactorLetter(k)
            End If
        Next
        If columnCount = 0 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        sampleCount = Math.Max(1, CInt(MathHelper.ReadDouble(cells(9).Values(0))))
        Dim combos(,) As Integer = ProcedureSteps.FactorialRuns(columnCount, classCounts, itemCount)
        rowCount = itemCount * sampleCount
        ReDim results(rowCount, columnCount)
        For rowIndex = 1 To rowCount
            For k As Integer = 1 To columnCount
                results(rowIndex, k) = levels(k)(combos(k, (rowIndex - 1) \ sampleCount + 1) - 1)
            Next
        Next
        If CInt(cells(10).Values(0)) <> 0 Then ProcedureSteps.ShuffleRuns(results)

        ProcedureSteps.BeginReport(panel, he, rulers)
        ProcedureSteps.WriteTitle(title, "Runs " & rowCount, "Factors " & columnCount, he, rulers)
        ProcedureSteps.WriteDesign(groupNames, results, SpecParser.ReadFirstValue(0, CStr(cells(11).Values(0))), he)
        ProcedureSteps.EndReport(panel, he)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub
End Class
End Namespace
