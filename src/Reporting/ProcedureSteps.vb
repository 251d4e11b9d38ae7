Namespace Reporting
''' <summary>
''' The steps that the procedures written after their siblings (tests of means, proportions and
''' agreement, descriptive and frequency tables) take around their own computation, as the
''' siblings' entries take them: the report started, a numeric column read into a sample, a
''' title block, the report closed with the panel's settings page.
''' </summary>
Module ProcedureSteps

    ''' <summary>Wait cursor, the run note, the cleared report and the standard rulers (1 title, 2 on tables).</summary>
    Sub BeginReport(ByVal panel As FENBEFEN.PanelFrm, ByRef he As ReportTypes.HeType, ByRef rulers() As ReportTypes.RulerType)
        Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        ReportPrinter.InitializeRuler(he.TitleRuler)
        ReportPrinter.SetStandardRulers(rulers, 12)
        NoteWriter.AppendText(panel.RichTextBox_Notes, ReportSettings.MessageTexts(65))
        ReportPrinter.ResetDocument(he)
        ReportSettings.PageLayout.OutputWidth = 7
    End Sub

    ''' <summary>The panel's settings page, the report shown, the cursor back.</summary>
    Sub EndReport(ByVal panel As FENBEFEN.PanelFrm, ByRef he As ReportTypes.HeType)
        panel.WriteProcSettingsReport(1, he)
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>A page break before every report but the first.</summary>
    Sub NextPage(ByVal index As Integer, ByRef he As ReportTypes.HeType)
        If index > 1 Then
            ReportSettings.PageLayout.PageBreakFlag = -1
            ReportPrinter.InsertPageBreakIfNeeded(he)
            ReportSettings.PageLayout.CurrentPage = 0
        End If
    End Sub

    ''' <summary>The title block: the title and up to two lines naming what the table is of.</summary>
    Sub WriteTitle(ByVal title As String, ByVal line1 As String, ByVal line2 As String, ByRef he As ReportTypes.HeType, ByRef rulers() As ReportTypes.RulerType)
        he.Ptt.Title = title
        he.Ptt.Line1a = line1
        he.Ptt.Line1b = line2
        he.FirstSectionTitle = 1
        he.TitleRuler = rulers(1)
        ReportPrinter.WriteTitleBlock(he)
        ReportPrinter.ApplyTabStops(rulers(2), he)
    End Sub

    ''' <summary>A table's heading row, in the bold underlined style of the siblings' headings.</summary>
    Sub WriteHeading(ByVal cells() As Object, ByRef he As ReportTypes.HeType)
        ReportPrinter.ApplyFormatting(he, 1, 1)
        WriteCells(cells, he)
        ReportPrinter.ApplyFormatting(he, 0, 0)
    End Sub

    ''' <summary>One row of up to nine cells (StemLeafPlot.WriteFormattedArguments).</summary>
    Sub WriteCells(ByVal cells() As Object, ByRef he As ReportTypes.HeType)
        Dim args(cells.Length) As Object
        Array.Copy(cells, 0, args, 1, cells.Length)
        StemLeafPlot.WriteFormattedArguments(cells.Length, args, he)
    End Sub

    ''' <summary>
    ''' The numeric values of column varNo in the rows the filter allows, missing cells left out,
    ''' into values(1..n); rows(k) is the data row of values(k). Returns n.
    ''' </summary>
    Function ReadSample(ByVal varNo As Integer, ByRef values() As Double, Optional ByRef rows() As Integer = Nothing) As Integer
        Dim count As Integer = CellWriter.GetCount()
        Dim cell As DataTypes.ValueType
        cell.VarNo = varNo
        cell.InternalType = FENBEFEN.Enums._InternalType.Numeric
        ReDim values(count)
        ReDim rows(count)
        Dim n As Integer = 0
        For row As Integer = 1 To count
            If FilterEngine.IsRowAllowed(row) Then
                cell.Row = row
                Dim value As Object = CellWriter.GetValue(cell)
                If Not cell.IsMissing AndAlso IsNumeric(value) Then
                    n += 1
                    values(n) = CDbl(value)
                    rows(n) = row
                End If
            End If
        Next
        ReDim Preserve values(n)
        ReDim Preserve rows(n)
        Return n
    End Function

    ''' <summary>
    ''' The rows the filter allows where both columns hold a number: x(1..n) from column varX and
    ''' y(1..n) from column varY of the same rows. Returns n.
    ''' </summary>
    Function ReadPairs(ByVal varX As Integer, ByVal varY As Integer, ByRef x() As Double, ByRef y() As Double) As Integer
        Dim count As Integer = CellWriter.GetCount()
        Dim first, second As DataTypes.ValueType
        first.VarNo = varX
        second.VarNo = varY
        first.InternalType = FENBEFEN.Enums._InternalType.Numeric
        second.InternalType = FENBEFEN.Enums._InternalType.Numeric
        ReDim x(count)
        ReDim y(count)
        Dim n As Integer = 0
        For row As Integer = 1 To count
            If FilterEngine.IsRowAllowed(row) Then
                first.Row = row
                second.Row = row
                Dim a As Object = CellWriter.GetValue(first)
                Dim b As Object = CellWriter.GetValue(second)
                If Not first.IsMissing AndAlso Not second.IsMissing AndAlso IsNumeric(a) AndAlso IsNumeric(b) Then
                    n += 1
                    x(n) = CDbl(a)
                    y(n) = CDbl(b)
                End If
            End If
        Next
        ReDim Preserve x(n)
        ReDim Preserve y(n)
        Return n
    End Function

    ''' <summary>The name of a variable as the panel's variable lists show it.</summary>
    Function VariableName(ByVal varNo As Integer) As String
        If ReportSettings.Columns Is Nothing OrElse varNo < 1 OrElse varNo > ReportSettings.Columns.GetUpperBound(0) Then CellWriter.RefreshNames()
        If varNo < 1 OrElse varNo > ReportSettings.Columns.GetUpperBound(0) Then Return ""
        Return ReportSettings.Columns(varNo)
    End Function

    ''' <summary>
    ''' A generated design: its runs (rows 1 to n of runs, one column a factor) written into the data
    ''' sheet from column firstColumn on when one is named (each column headed by its factor's name
    ''' and emptied below the last run), and listed in the report, eight factors a table. With
    ''' blocks the last column is the block, written to the column blockColumn (where it is 0, not
    ''' written). Where list is False the report does not list it.
    ''' </summary>
    Sub WriteDesign(ByVal names() As String, ByVal runs(,) As Object, ByVal firstColumn As Integer, ByRef he As ReportTypes.HeType, Optional ByVal blocks As Boolean = False, Optional ByVal blockColumn As Integer = 0, Optional ByVal list As Boolean = True)
        Dim n As Integer = runs.GetUpperBound(0)
        Dim factors As Integer = runs.GetUpperBound(1)
        Dim last As Integer = Math.Max(n, CellWriter.GetCount())
        For j As Integer = 1 To factors
            Dim column As Integer = If(blocks AndAlso j = factors, blockColumn, If(firstColumn > 0, firstColumn + j - 1, 0))
            If column > 0 Then
                CellWriter.SetColumnName(column, True, False, names(j), True)
                For row As Integer = 1 To last
                    CellWriter.SetValue(If(row <= n, runs(row, j), Nothing), row, column)
                Next
            End If
        Next
        If Not list Then Exit Sub
        For first As Integer = 1 To factors Step 8
            Dim width As Integer = Math.Min(8, factors - first + 1)
            Dim cells(width) As Object
            cells(0) = "Run"
            For j As Integer = 1 To width
                cells(j) = names(first + j - 1)
            Next
            WriteHeading(cells, he)
            For row As Integer = 1 To n
                cells(0) = row
                For j As Integer = 1 To width
                    cells(j) = runs(row, first + j - 1)
                Next
                WriteCells(cells, he)
            Next
            ReportPrinter.WriteBlankLine(he)
        Next
    End Sub

    ''' <summary>
    ''' The runs (rows 1 to n of runs, or first to last) put in a random order, the stream seeded
    ''' from the clock.
    ''' </summary>
    Sub ShuffleRuns(ByRef runs(,) As Object, Optional ByVal first As Integer = 1, Optional ByVal last As Integer = 0)
        If last = 0 Then last = runs.GetUpperBound(0)
        Dim order() As Integer = RandomOrder(last - first + 1)
        Dim copy As Object(,) = CType(runs.Clone(), Object(,))
        For row As Integer = first To last
            For j As Integer = 1 To runs.GetUpperBound(1)
                runs(row, j) = copy(first + order(row - first), j)
            Next
        Next
    End Sub

    ''' <summary>The numbers 0 to n - 1 in a random order, the stream seeded from the clock.</summary>
    Function RandomOrder(ByVal n As Integer) As Integer()
        Dim seed As Integer
        RandomSource.SeedFrom("", seed)
        Dim order(n - 1) As Integer
        For k As Integer = 0 To n - 1
            order(k) = k
        Next
        For k As Integer = n - 1 To 1 Step -1
            Dim other As Integer = CInt(Math.Floor(RandomSource.NextRandom() * (k + 1)))
            Dim value As Integer = order(k)
            order(k) = order(other)
            order(other) = value
        Next
        Return order
    End Function

    ''' <summary>
    ''' The two-level factors of a design whose fields (cells first to last) are filled: factor f's
    ''' low and high values, levels(f, 1) and levels(f, 2), are the first two words of its field
    ''' (-1 and 1 where it holds fewer). Returns the number of factors.
    ''' </summary>
    Function ReadTwoLevelFactors(ByVal cells() As ReportTypes.CellRecord, ByVal first As Integer, ByVal last As Integer, ByRef levels(,) As String) As Integer
        ReDim levels(last - first + 1, 2)
        Dim factors As Integer = 0
        For cell As Integer = first To last
            Dim words() As String = CStr(cells(cell).Values(0)).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If words.Length > 0 Then
                factors += 1
                levels(factors, 1) = If(words.Length > 1, words(0), "-1")
                levels(factors, 2) = If(words.Length > 1, words(1), "1")
            End If
        Next
        Return factors
    End Function

    ''' <summary>The name of a design's factor j: the letters A to Z, then X27, X28, ...</summary>
    Function FactorLetter(ByVal j As Integer) As String
        Return If(j <= 26, Chr(64 + j), "X" & j)
    End Function

    ''' <summary>
    ''' Every combination of the levels 1 to sizes(f) of the factors 1 to count, as
    ''' combos(factor, run) for the runs 1 to total, the last factor changing fastest
    ''' (Algorithms.EnumerateCombinations).
    ''' </summary>
    Function FactorialRuns(ByVal count As Integer, ByVal sizes() As Integer, ByRef total As Integer) As Integer(,)
        Dim combos(,) As Integer = Nothing
        Dim current(count) As Integer
        Algorithms.EnumerateCombinations(0, count, current, sizes, combos, total)
        Return combos
    End Function

    ''' <summary>
    ''' A titled matrix, eight columns a block: its column names, then a row per row name.
    ''' </summary>
    Sub WriteMatrix(ByVal title As String, ByVal rowNames() As String, ByVal columnNames() As String, ByVal values(,) As Double, ByRef he As ReportTypes.HeType, ByRef rulers() As ReportTypes.RulerType)
        WriteTitle(title, "", "", he, rulers)
        For first As Integer = 1 To columnNames.Length - 1 Step 8
            Dim last As Integer = Math.Min(first + 7, columnNames.Length - 1)
            Dim heading As New List(Of Object) From {""}
            For j As Integer = first To last
                heading.Add(columnNames(j))
            Next j
            WriteHeading(heading.ToArray(), he)
            For i As Integer = 1 To rowNames.Length - 1
                Dim row As New List(Of Object) From {rowNames(i)}
                For j As Integer = first To last
                    row.Add(values(i, j))
                Next j
                WriteCells(row.ToArray(), he)
            Next i
        Next first
        ReportPrinter.WriteBlankLine(he)
    End Sub

    ''' <summary>
    ''' The rows the filter allows where every column of varNos holds a number and, when groupVarNo
    ''' is not 0, that column a value: each row's numbers (0-based, in the order of varNos) into
    ''' cases, its group value into groups and, when a list is given, its row into rowNumbers.
    ''' Returns the count.
    ''' </summary>
    Function ReadCases(ByVal varNos() As Integer, ByVal groupVarNo As Integer, ByRef cases As List(Of Double()), ByRef groups As List(Of Object), Optional ByVal rowNumbers As List(Of Integer) = Nothing) As Integer
        cases = New List(Of Double())
        groups = New List(Of Object)
        Dim cell As DataTypes.ValueType
        cell.InternalType = FENBEFEN.Enums._InternalType.Numeric
        Dim group As DataTypes.ValueType
        group.VarNo = groupVarNo
        group.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
        If groupVarNo > 0 Then CellWriter.PrepareVariable(group)
        For row As Integer = 1 To CellWriter.GetCount()
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            Dim values(varNos.Length - 1) As Double
            Dim complete As Boolean = True
            For k As Integer = 0 To varNos.Length - 1
                cell.VarNo = varNos(k)
                cell.Row = row
                Dim value As Object = CellWriter.GetValue(cell)
                If cell.IsMissing OrElse Not IsNumeric(value) Then complete = False : Exit For
                values(k) = CDbl(value)
            Next k
            Dim level As Object = Nothing
            If complete AndAlso groupVarNo > 0 Then
                group.Row = row
                level = CellWriter.GetValue(group)
                complete = Not group.IsMissing
            End If
            If complete Then
                cases.Add(values)
                groups.Add(level)
                If rowNumbers IsNot Nothing Then rowNumbers.Add(row)
            End If
        Next row
        Return cases.Count
    End Function

    ''' <summary>The means of the cases and their sums of squares and cross-products about them.</summary>
    Function CrossProducts(ByVal cases As IEnumerable(Of Double()), ByVal size As Integer, ByRef means() As Double) As MathNet.Numerics.LinearAlgebra.Matrix(Of Double)
        ReDim means(size - 1)
        Dim n As Integer = 0
        For Each values As Double() In cases
            n += 1
            For k As Integer = 0 To size - 1
                means(k) += values(k)
            Next k
        Next values
        For k As Integer = 0 To size - 1
            means(k) /= Math.Max(n, 1)
        Next k
        Dim result = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.Dense(size, size)
        For Each values As Double() In cases
            For i As Integer = 0 To size - 1
                For j As Integer = 0 To size - 1
                    result(i, j) += (values(i) - means(i)) * (values(j) - means(j))
                Next j
            Next i
        Next values
        Return result
    End Function

    ''' <summary>The matrix with a row and a column 0 in front, as WriteMatrix counts from 1.</summary>
    Function OneBased(ByVal matrix As MathNet.Numerics.LinearAlgebra.Matrix(Of Double)) As Double(,)
        Dim result(matrix.RowCount, matrix.ColumnCount) As Double
        For i As Integer = 0 To matrix.RowCount - 1
            For j As Integer = 0 To matrix.ColumnCount - 1
                result(i + 1, j + 1) = matrix(i, j)
            Next j
        Next i
        Return result
    End Function


    ''' <summary>
    ''' Wilks' lambda, Pillai's trace, the Hotelling-Lawley trace and Roy's largest root of an
    ''' effect's hypothesis matrix h on q degrees of freedom against the error matrix e on errorDf,
    ''' each with its F approximation, a row each under the effect's name.
    ''' </summary>
    Sub WriteMultivariateTests(ByVal effect As String, ByVal h As MathNet.Numerics.LinearAlgebra.Matrix(Of Double), ByVal e As MathNet.Numerics.LinearAlgebra.Matrix(Of Double), ByVal q As Integer, ByVal errorDf As Integer, ByVal valueFormat As String, ByRef he As ReportTypes.HeType)
        Dim p As Integer = h.RowCount
        Dim roots() As Double = e.Solve(h).Evd().EigenValues.Select(Function(z) z.Real).OrderByDescending(Function(z) z).ToArray()
        Dim s As Integer = Math.Min(p, q)
        Dim m As Double = (Math.Abs(p - q) - 1) / 2.0#, n As Double = (errorDf - p - 1) / 2.0#
        Dim wilks As Double = e.Determinant() / (e + h).Determinant()
        Dim pillai As Double = roots.Sum(Function(z) z / (1 + z))
        Dim lawley As Double = roots.Sum()
        Dim t As Double = If(p * p + q * q - 5 > 0, Math.Sqrt((p * p * q * q - 4) / (p * p + q * q - 5.0#)), 1.0#)
        Dim raoDf2 As Double = (errorDf + q - (p + q + 1) / 2.0#) * t - (p * q - 2) / 2.0#
        Dim r As Integer = Math.Max(p, q)
        Dim rows(,) As Object = {{"Wilks' lambda", wilks, (1 - wilks ^ (1 / t)) / wilks ^ (1 / t) * raoDf2 / (p * q), p * q, raoDf2},
            {"Pillai's trace", pillai, (2 * n + s + 1) / (2 * m + s + 1) * pillai / (s - pillai), s * (2 * m + s + 1), s * (2 * n + s + 1)},
            {"Hotelling-Lawley trace", lawley, 2 * (s * n + 1) * lawley / (s * s * (2 * m + s + 1)), s * (2 * m + s + 1), 2 * (s * n + 1)},
            {"Roy's largest root", roots(0), roots(0) * (errorDf - r + q) / r, r, errorDf - r + q}}
        For k As Integer = 0 To 3
            WriteCells(New Object() {If(k = 0, effect, ""), rows(k, 0), ValueFormatter.FormatValue(CDbl(rows(k, 1)), valueFormat), ValueFormatter.FormatValue(CDbl(rows(k, 2)), valueFormat), rows(k, 3), rows(k, 4),
                ValueFormatter.FormatValue(1 - NormalDistribution.FCdf(CDbl(rows(k, 2)), CDbl(rows(k, 3)), CDbl(rows(k, 4))), valueFormat)}, he)
        Next k
    End Sub

End Module
End Namespace
