' Builds a correlation report for a list of analysis variables plus optional control variables.
' GenerateReport reads the variable lists and options from the control records, runs Pearson,
' Spearman or both, and then calls PrintResults to print matrix tables. All state lives in
' module-level fields, so both compute steps must finish before printing, and each one fills
' pairCounts and its own block-indexed correlation matrix for PrintTables to read. When control
' variables are given, each compute step ends by replacing its matrix in place with partial
' correlations, and chosen cells can also be written back to the sheet as stored values.
Namespace Reporting
''' <summary>
''' Every method shares the fields below, and loop counters such as rowIndex, varA and varB are
''' reused across methods, so a call made inside a loop can overwrite the caller's counter.
''' </summary>
Friend NotInheritable Class CorrelationReport2

    'Variables for entire module
    Dim tValue As Double
    Dim probability As Double
    Dim degreesFreedom As Double
    Dim corrValue As Double
    Dim titleIndex As Integer
    Dim denominator As Double
    Dim xzTerm As Double
    Dim partialValue As Double
    Dim rYZ As Double
    Dim rXZ As Double
    Dim rXY As Double
    Dim yzCol As Integer
    Dim yzRow As Integer
    Dim xzCol As Integer
    Dim xzRow As Integer
    Dim bkCol As Integer
    Dim bkRow As Integer
    Dim akCol As Integer
    Dim akRow As Integer
    ''' <summary>
    ''' Highest variable position still adjusted while one control variable is being partialled out;
    ''' it covers every analysis variable and only the control variables listed before the current
    ''' one.
    ''' </summary>
    Dim lastPartialVar As Integer
    ''' <summary>
    ''' Set only when the Pearson pass ends with a nonzero corrSum; otherwise it keeps its previous
    ''' value, and both alphas are printed in the Pearson footer.
    ''' </summary>
    Dim cronbachAlpha As Double
    Dim standardizedAlpha As Double
    Dim itemCount As Double
    Dim pairCorr As Double
    Dim crossProduct As Double
    Dim sumSqProduct As Double
    Dim ySquares As Double
    Dim xSquares As Double
    Dim offDiagonalSum As Double
    Dim diagonalSum As Double
    Dim corrSum As Double
    Dim yDeviation As Double
    ''' <summary>
    ''' Zero means the current row contributes to the current pair; it is driven by the pairwise or
    ''' listwise missing-data option.
    ''' </summary>
    Dim skipPair As Integer
    Dim processedCount As Integer
    Dim yAvgRank As Double
    Dim yPosition As Integer
    Dim xAvgRank As Double
    Dim tieIndex As Integer
    Dim tieCount As Integer
    Dim rankSum As Integer
    Dim sortedIndex As Integer
    Dim meanRank As Double
    Dim sumXY As Double
    Dim sumYY As Double
    Dim sumXX As Double
    Dim varA As Integer
    Dim varB As Integer
    Dim partialSource As Integer
    Dim colIndex As Integer
    Dim rankCorrValue As Double
    Dim yValue As Double
    Dim xValue As Double
    Dim cellCol As Integer
    Dim cellRow As Integer
    Dim pairCount As Integer
    Dim secondVar As Integer
    Dim blockCol As Integer
    Dim blockRow As Integer
    Dim firstVar As Integer
    ''' <summary>
    ''' Set by CellWriter.ReadRecord; nonzero means the record read had a missing value, and
    ''' ComputeSpearmanCorrelations also forces it to -1 for rows the filter rejects.
    ''' </summary>
    Dim missingFlag As Integer
    Dim rowIndex As Integer
    Dim sectionCount As Integer
    Dim notesFlag As Integer
    ''' <summary>
    ''' Selects the table PrintTables builds: 0 is Pearson, 1 is Spearman, and 2 is the Pearson
    ''' minus Spearman difference.
    ''' </summary>
    Dim tableKind As Integer
    ''' <summary>
    ''' Dimensions of the block-indexed storage that MatrixPrinter.MapToBlockIndexChecked returns
    ''' for a totalVars by totalVars matrix; every per-pair array is allocated with these bounds.
    ''' </summary>
    Dim matCols As Integer
    Dim matRows As Integer
    Dim spacing As Integer
    Dim lastRow As Integer
    Dim firstRow As Integer
    Dim rowCount As Integer
    Dim groupCount As Integer
    Dim maxVarNo As Integer
    Dim itemIndex As Integer
    Dim totalVars As Integer
    Dim labelOption As Integer
    Dim numControlVars As Integer
    Dim numVars As Integer
    ''' <summary>
    ''' Document state that is reset, given titles and section entries, and finally handed to the
    ''' panel's settings report.
    ''' </summary>
    Dim report As ReportTypes.HeType

    Dim sectionList(1) As ReportTypes.SectionListType
    Dim varTypes() As DataTypes.ValueType
    Dim pairTypes() As DataTypes.ValueType
    Dim matPrint As MatrixPrinter.MatPrintType
    Dim axisSettings As ReportTypes.AxisSettingsType
    Dim rulers(2) As ReportTypes.RulerType
    Dim titles() As String
    Dim varIndex() As Integer
    Dim workList1() As Integer
    Dim workList2() As Integer
    Dim rowValues() As Object
    Dim bounds() As Double
    ''' <summary>
    ''' Detail table with three rows per analysis variable (coefficient, two-sided probability, pair
    ''' count) and one column per analysis variable.
    ''' </summary>
    Dim detailMatrix(,) As Double
    ''' <summary>
    ''' Block-indexed Pearson matrix; during accumulation a cell holds the cross-product sum, and it
    ''' becomes r only after the conversion loop.
    ''' </summary>
    Dim pearsonCorr(,) As Double
    ''' <summary>
    ''' Block-indexed Spearman matrix, addressed through MapToBlockIndex in the same way as
    ''' pearsonCorr.
    ''' </summary>
    Dim spearmanCorr(,) As Double
    Dim extraValues() As Object
    Dim labels() As String
    Dim labelsByVarNo() As String
    Dim specTexts(4) As String
    Dim controls() As ReportTypes.CellRecord

    Dim panel As FENBEFEN.PanelFrm
    Dim groupCounts() As Integer
    Dim groupRanges(,) As Integer

    Dim tag As Object
    ''' <summary>
    ''' Number of rows used for each pair; each compute method allocates it again, so after both run
    ''' it holds the Spearman counts.
    ''' </summary>
    Dim pairCounts(,) As Integer
    ''' <summary>
    ''' Listwise exclusion status per row for the Spearman pass: 0 keeps the row, and -1 drops it
    ''' from every pair.
    ''' </summary>
    Dim rowStatus() As Integer
    Dim xValues() As Double
    Dim yValues() As Double
    Dim controlCorr(,) As Double
    Dim crossCorr(,) As Double
    ''' <summary>
    ''' Pair positions in ascending order of x and of y, filled by ArraySorter.RankIndices; index 1
    ''' is the smallest value.
    ''' </summary>
    Dim xOrder() As Integer
    Dim yOrder() As Integer
    ''' <summary>
    ''' Inverse of yOrder: yRanks(pair) gives that pair's position in the y ordering, so the y tie
    ''' scan can begin where the pair sits.
    ''' </summary>
    Dim yRanks() As Integer
    ''' <summary>
    ''' Per-pair means; each cell averages only the rows used for that pair, so under pairwise
    ''' deletion one variable can have different means in different cells.
    ''' </summary>
    Dim xMeans(,) As Double
    Dim yMeans(,) As Double
    Dim xSumSquares(,) As Double
    Dim ySumSquares(,) As Double
    Dim varFlags() As Integer
    ''' <summary>
    ''' One flag per variable position for the current row, set to 1 when the value equals the
    ''' -1.7E+308 missing marker; it is allocated again for each row so that flags do not carry
    ''' over.
    ''' </summary>
    Dim missingByVar() As Integer
    Dim detailLabels() As String
    Dim controlList(1) As Integer
    ''' <summary>
    ''' One-based variable numbers: analysis variables first, then control variables starting at
    ''' numVars + 1.
    ''' </summary>
    Dim varList() As Integer
    ''' <summary>
    ''' Progress notes are written whenever a row or variable counter is a multiple of this step.
    ''' </summary>
    Dim progressStep As Integer

    Friend Sub GenerateReport(ByRef procedureNo As Integer, ByRef controlValues() As ReportTypes.CellRecord, ByRef panelForm As FENBEFEN.PanelFrm)

        ' Both are kept in fields because every other method reads controls and writes notes to
        ' the panel.
        controls = controlValues
        panel = panelForm

        ReportPrinter.InitializeRuler(report.TitleRuler)
        Cursor.Current = Cursors.WaitCursor
        ' Any runtime error from here on jumps to L1, which restores the cursor, shows the fatal
        ' error and leaves through L0.
        ReportSettings.RulerCounter = 0

        On Error GoTo L1

        ValueTools.GetStaticTitle(procedureNo, titles)

        ReDim controlList(1)

        ' Mode 1 fills numVars and varList with the analysis variables; the call below uses mode 0
        ' for the control variables.
        SpecParser.ParseIndexList(1, controls(1).ParagraphValues(0), ReportSettings.SheetColumnCount, numVars, varList, False, "")

        SpecParser.ParseIndexList(0, controls(2).ParagraphValues(0), ReportSettings.SheetColumnCount, numControlVars, controlList, False, "")

        ' Label option passed to CellWriter.GetVariableName when building each variable label.
        labelOption = CInt(controls(7).ParagraphValues(0))

        totalVars = numVars + numControlVars
        ' With no variables there is nothing to compute, so the method returns before any output
        ' is built.
        If totalVars < 1 Then
            Exit Sub
        End If
        'check for existence of residual list variables
        If numControlVars > 0 Then
            ' Control variables are appended after the analysis variables, so later code finds
            ' control k at position numVars + k.
            ReDim Preserve varList(totalVars)
            For itemIndex = 1 To numControlVars
                varList(numVars + itemIndex) = controlList(itemIndex)
            Next itemIndex
        End If

        ' labels and varTypes use the same one-based positions as varList, so ReadRecord can fetch
        ' every variable of a row in one call.
        ReDim labels(totalVars)
        ReDim varTypes(totalVars)
        ReDim pairTypes(2)
        maxVarNo = 0

        For itemIndex = 1 To totalVars
            labels(itemIndex) = Trim(CellWriter.GetVariableName(labelOption, 0.0#, 0, varList(itemIndex)))
            varTypes(itemIndex).VarNo = varList(itemIndex)
            ' The largest variable number sizes rowValues and labelsByVarNo, because ReadRecord
            ' places values by variable number, not by list position.
            If maxVarNo < varList(itemIndex) Then
                maxVarNo = varList(itemIndex)
            End If
        Next itemIndex

        ReDim labelsByVarNo(maxVarNo)
        For itemIndex = 1 To totalVars
            labelsByVarNo(varList(itemIndex)) = labels(itemIndex)
        Next itemIndex

        ' Slot 1 holds the Pearson group ranges and slot 2 the Spearman ranges, matching the
        ' second argument of the WriteStorageValue calls.
        groupCount = 2

        ReDim groupCounts(groupCount)
        ReDim groupRanges(groupCount, 1)

        ' Control record 9 sets the Pearson storage columns in slot 1 and record 10 sets the
        ' Spearman columns in slot 2; a count of zero means nothing is written back.
        CellWriter.ParseColumnList(1, controls(9).ParagraphValues(0), groupCounts, groupRanges)
        CellWriter.ParseColumnList(2, controls(10).ParagraphValues(0), groupCounts, groupRanges)
        ' Every sheet row from 1 to the record count is visited; FilterEngine later decides which
        ' ones are used.
        rowCount = CellWriter.GetCount()
        firstRow = 1
        lastRow = rowCount
        spacing = 0
        ' spacing is set to 0 just before this test, so it always ends as 2, and PrintTables
        ' passes it as the matrix Dbl setting.
        If spacing = 1 Then
            spacing = 0
        Else
            spacing = 2
        End If
        ReportPrinter.ResetDocument(report)
        SetupRulers()
        ' Larger variable sets get a smaller step, so progress notes appear more often; for
        ' example, 50 variables give a note every 100 rows.
        If totalVars <= 10 Then
            progressStep = 1000
        ElseIf totalVars <= 100 Then
            progressStep = 100
        ElseIf totalVars <= 200 Then
            progressStep = 20
        Else
            progressStep = 10
        End If
        ' Fixes the storage bounds before either compute method allocates its arrays.
        MatrixPrinter.MapToBlockIndexChecked(totalVars, (totalVars), matRows, matCols)

        ' Record 3 picks the method: 0 is Pearson only, 1 is Spearman only, and any other value
        ' runs Pearson first and then Spearman.
        Select Case controls(3).ParagraphValues(0)
            Case 0
                ComputePearsonCorrelations()
            Case 1
                ComputeSpearmanCorrelations()
            Case Else
                ComputePearsonCorrelations()
                ComputeSpearmanCorrelations()
        End Select

        'print results -----------------------------------------------------
        PrintResults()

        ' Runs after printing, so the section entries that PrintTables added are included.
        ReportPrinter.ReserveSectionSlots(notesFlag, sectionCount, sectionList, titles)

        panel.WriteProcSettingsReport(1, report)

' Shared exit for both normal completion and the error path.
L0:
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub

' Error handler: restores the cursor before the fatal message, then resumes at L0 so the page
' display is refreshed.
L1:     Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        Resume L0
    End Sub

    Private Sub PrintResults()
        'print results --------------------------------------------------
        report.Ptt.Title = titles(1)
        ' The control-variable labels are joined onto Line1b in list order beneath the titles(4)
        ' heading.
        If numControlVars > 0 Then
            report.Ptt.Line1a = titles(4)
            For itemIndex = 1 To numControlVars
                report.Ptt.Line1b = report.Ptt.Line1b & labels(itemIndex + numVars)
            Next itemIndex
        End If
        NoteWriter.AppendText(panel.RichTextBox_Notes, titles(10))

        ' Cleared before the tables so that none of them begins with a forced page break.
        ReportSettings.PageLayout.PageBreakFlag = 0

        Select Case controls(3).ParagraphValues(0)

            Case 0
                tableKind = 0
                PrintTables()
            Case 1
                tableKind = 1
                PrintTables()
            ' Order matters here: the difference table (kind 2) subtracts Spearman from
            ' pearsonCorr in place, so it must be printed after the Pearson table.
            Case Else
                tableKind = 0
                PrintTables()
                tableKind = 1
                PrintTables()
                If controls(8).ParagraphValues(0) <> 0 Then
                    tableKind = 2
                    PrintTables()
                End If
        End Select
    End Sub

    Private Sub ComputeSpearmanCorrelations()
        NoteWriter.AppendText(panel.RichTextBox_Notes, titles(11))
        ' Reallocating pairCounts replaces the counts from an earlier Pearson pass.
        ReDim pairCounts(matRows, matCols)
        ReDim spearmanCorr(matRows, matCols)
        ReDim rowValues(maxVarNo)

        ' Listwise mode: a row is dropped from every pair when the filter rejects it or when any
        ' of the totalVars variables is missing.
        If controls(4).ParagraphValues(0) = 0 Then
            ReDim rowStatus(lastRow)
            For rowIndex = firstRow To lastRow
                If FilterEngine.IsRowAllowed(rowIndex) Then 'is the case usable
                    CellWriter.ReadRecord(rowIndex, totalVars, varTypes, rowValues, missingFlag)
                    If missingFlag <> 0 Then
                        missingFlag = -1
                    End If
                Else
                    missingFlag = -1
                End If
                rowStatus(rowIndex) = missingFlag
            Next rowIndex
        End If

        ' Each pair is read separately with a two-variable record, so in pairwise mode a row only
        ' needs both of its own values present.
        For firstVar = 1 To totalVars
            pairTypes(1).VarNo = varList(firstVar)
            MatrixPrinter.MapToBlockIndex(firstVar, firstVar, blockRow, blockCol)
            ' The diagonal is always 1; the inner loop below does not overwrite it because it
            ' skips firstVar = secondVar.
            spearmanCorr(blockRow, blockCol) = 1.0#
            NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(957898) + CStr(firstVar) + StringTable.GetString(325985) + CStr(totalVars))
            For secondVar = firstVar To totalVars
                pairTypes(2).VarNo = varList(secondVar)
                pairCount = 0
                MatrixPrinter.MapToBlockIndex(firstVar, secondVar, cellRow, cellCol)
                ' Buffers are sized for every row but filled from index 1 up to pairCount, in the
                ' one-based form ComputeRankCorrelation expects.
                ReDim xValues(lastRow)
                ReDim yValues(lastRow)
                For rowIndex = firstRow To lastRow
                    If FilterEngine.IsRowAllowed(rowIndex) Then
                        CellWriter.ReadRecord(rowIndex, 2, pairTypes, rowValues, missingFlag)
                        If missingFlag = 0 Then
                            xValue = rowValues(varList(firstVar))
                            yValue = rowValues(varList(secondVar))
                            ' Marking x as missing sends rows that listwise mode excludes through
                            ' the same rejection test as real missing values.
                            If controls(4).ParagraphValues(0) = 0 AndAlso rowStatus(rowIndex) <> 0 Then
                                xValue = -1.7E+308
                            End If
                            If Not (xValue = -1.7E+308) And Not (yValue = -1.7E+308) Then
                                pairCount = pairCount + 1
                                xValues(pairCount) = xValue
                                yValues(pairCount) = yValue
                            End If
                        End If
                    End If
                Next rowIndex
                pairCounts(cellRow, cellCol) = pairCount
                If firstVar <> secondVar Then
                    ' At least two pairs are needed for any rank spread; with zero or one pair the
                    ' cell is set to 0.
                    If pairCount > 1 Then
                        ' ComputeRankCorrelation overwrites rowIndex, xValue and yValue; this is
                        ' harmless here because the row loop has already finished.
                        ComputeRankCorrelation()
                        spearmanCorr(cellRow, cellCol) = rankCorrValue
                    Else
                        spearmanCorr(cellRow, cellCol) = 0.0#
                    End If
                End If
            Next secondVar
        Next firstVar

        ' controlCorr and crossCorr are filled from the full matrix before
        ' ComputePartialCorrelations rewrites spearmanCorr.
        If numControlVars > 0 Then
            ReDim controlCorr(numControlVars, numControlVars)
            ReDim crossCorr(numVars, numControlVars)
            For itemIndex = 1 To numControlVars
                For colIndex = 1 To numControlVars
                    MatrixPrinter.MapToBlockIndex(itemIndex + numVars, colIndex + numVars, cellRow, cellCol)
                    controlCorr(itemIndex, colIndex) = spearmanCorr(cellRow, cellCol)
                Next colIndex
            Next itemIndex
            For itemIndex = 1 To numVars
                For colIndex = 1 To numControlVars
                    MatrixPrinter.MapToBlockIndex(itemIndex, colIndex + numVars, cellRow, cellCol)
                    crossCorr(itemIndex, colIndex) = spearmanCorr(cellRow, cellCol)
                Next colIndex
            Next itemIndex
            ' Tells ComputePartialCorrelations to read and write spearmanCorr instead of
            ' pearsonCorr.
            partialSource = 2
            ComputePartialCorrelations()
        End If

        If groupCounts(2) > 0 Then
            notesFlag = 1
            ' Only analysis variables are written back, so the requested count is capped at
            ' numVars.
            If numVars < groupCounts(2) Then groupCounts(2) = numVars
            For varB = 1 To groupCounts(2)
                If varB Mod progressStep = 0 Then
                    NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(958011) + CStr(varB) + StringTable.GetString(325985) + CStr(groupCounts(2)))
                End If
                For varA = 1 To groupCounts(2)
                    MatrixPrinter.MapToBlockIndex(varB, varA, cellRow, cellCol)
                    ' Slot 2 makes WriteStorageValue use the Spearman ranges that were parsed from
                    ' control record 10.
                    CellWriter.WriteStorageValue(spearmanCorr(cellRow, cellCol), 2, varA, varB, groupCounts, groupRanges)
                Next varA
            Next varB
        End If
    End Sub

    Private Sub ComputeRankCorrelation()
        ReDim xOrder(pairCount)
        ReDim yOrder(pairCount)
        ReDim yRanks(pairCount)

        ' Both calls produce ascending orderings of pair positions; the third call inverts the y
        ' ordering so each pair's y position can be looked up.
        ArraySorter.RankIndices(pairCount, xValues, xOrder)
        ArraySorter.RankIndices(pairCount, yValues, yOrder)
        ArraySorter.SortIndices(0, pairCount, yOrder, yRanks)

        sumXX = 0.0#
        sumYY = 0.0#
        sumXY = 0.0#
        ' Average rank for n pairs; with 4 pairs it is 2.5, so centred ranks have a zero sum even
        ' when ties are averaged.
        meanRank = (pairCount + 1.0#) / 2.0#

        'compute ranks of responses
        For rowIndex = 1 To pairCount
            ' Pairs are visited in x order, so rowIndex is the x position of sortedIndex and is
            ' the starting point for the x tie scan.
            sortedIndex = xOrder(rowIndex)
            yValue = yValues(sortedIndex)
            xValue = xValues(sortedIndex)
            rankSum = rowIndex
            tieCount = 1
            ' Neighbours with equal x values share the mean of their positions; for sorted x
            ' values 3, 5, 5, 7 the two 5s both get (2 + 3) / 2 = 2.5.
            For tieIndex = rowIndex - 1 To 1 Step -1
                If xValues(xOrder(tieIndex)) <> xValue Then Exit For
                rankSum = rankSum + tieIndex
                tieCount = tieCount + 1
            Next tieIndex
            For tieIndex = rowIndex + 1 To pairCount
                If xValues(xOrder(tieIndex)) <> xValue Then Exit For
                rankSum = rankSum + tieIndex
                tieCount = tieCount + 1
            Next tieIndex
            xAvgRank = rankSum / tieCount

            ' The y position comes from yRanks, not rowIndex, because the y ordering differs from
            ' the x ordering.
            yPosition = yRanks(sortedIndex)
            rankSum = yPosition
            tieCount = 1
            For tieIndex = yPosition - 1 To 1 Step -1
                If yValues(yOrder(tieIndex)) <> yValue Then Exit For
                rankSum = rankSum + tieIndex
                tieCount = tieCount + 1
            Next tieIndex
            For tieIndex = yPosition + 1 To pairCount
                If yValues(yOrder(tieIndex)) <> yValue Then Exit For
                rankSum = rankSum + tieIndex
                tieCount = tieCount + 1
            Next tieIndex
            yAvgRank = rankSum / tieCount

            ' xValue and yValue are reused here as centred ranks; the result is the Pearson
            ' coefficient of the averaged ranks.
            xValue = xAvgRank - meanRank
            yValue = yAvgRank - meanRank
            sumXX = sumXX + xValue * xValue
            sumYY = sumYY + yValue * yValue
            sumXY = sumXY + xValue * yValue
        Next rowIndex

        ' When every x or every y value ties, a sum of squares is zero, and the coefficient is
        ' reported as 0 to avoid dividing by zero.
        If Math.Abs(sumYY * sumXX) >= 0.000001 Then
            rankCorrValue = sumXY / Math.Sqrt(sumXX * sumYY)
        Else
            rankCorrValue = 0.0#
        End If
    End Sub

    Private Sub ComputePearsonCorrelations()
        ReDim pairCounts(matRows, matCols)
        ReDim xMeans(matRows, matCols)
        ReDim yMeans(matRows, matCols)
        ReDim xSumSquares(matRows, matCols)
        ReDim ySumSquares(matRows, matCols)
        ReDim pearsonCorr(matRows, matCols)
        ' Indexed by variable number, which must be ready for ReadRecord to fill.
        ReDim rowValues(maxVarNo)

        NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(958050))
        processedCount = 0
        ReDim varFlags(totalVars)

        ' First of two passes over the data: this one sums each pair's values for the means, and
        ' the second accumulates deviations around those means.
        For rowIndex = firstRow To lastRow
            If rowIndex Mod progressStep = 0 Then
                NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(958075) + CStr(rowIndex) + StringTable.GetString(325985) + CStr(lastRow))
            End If
            If FilterEngine.IsRowAllowed(rowIndex) Then
                CellWriter.ReadRecord(rowIndex, totalVars, varTypes, rowValues, missingFlag)
                ' missingByVar is only filled when ReadRecord reports a missing value, so a
                ' complete row leaves every flag at 0.
                ReDim missingByVar(totalVars)
                If missingFlag <> 0 Then
                    For itemIndex = 1 To totalVars
                        If rowValues(varList(itemIndex)) = -1.7E+308 Then
                            missingByVar(itemIndex) = 1
                        End If
                    Next itemIndex
                End If
                For varA = 1 To totalVars
                    For varB = varA To totalVars
                        skipPair = 1
                        ' Option 1 is pairwise and skips a pair only when one of its own two
                        ' variables is missing; otherwise the row's missingFlag excludes every
                        ' pair at once.
                        If controls(4).ParagraphValues(0) = 1 Then
                            If missingByVar(varA) + missingByVar(varB) = 0 Then
                                skipPair = 0
                            End If
                        Else
                            skipPair = missingFlag
                        End If
                        If skipPair = 0 Then
                            ' Pearson cells are addressed as (larger position, smaller position);
                            ' the later loops and ComputePartialCorrelations use the same order.
                            MatrixPrinter.MapToBlockIndex(varB, varA, cellRow, cellCol)
                            xMeans(cellRow, cellCol) = xMeans(cellRow, cellCol) + rowValues(varList(varA))
                            yMeans(cellRow, cellCol) = yMeans(cellRow, cellCol) + rowValues(varList(varB))
                            pairCounts(cellRow, cellCol) = pairCounts(cellRow, cellCol) + 1
                        End If
                    Next varB
                Next varA
            End If
        Next rowIndex

        NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(958114))
        For varA = 1 To totalVars
            For varB = varA To totalVars
                MatrixPrinter.MapToBlockIndex(varB, varA, cellRow, cellCol)
                ' Cells with no usable rows keep a zero sum, so they are not divided by zero.
                If pairCounts(cellRow, cellCol) > 0 Then
                    xMeans(cellRow, cellCol) = xMeans(cellRow, cellCol) / pairCounts(cellRow, cellCol)
                    yMeans(cellRow, cellCol) = yMeans(cellRow, cellCol) / pairCounts(cellRow, cellCol)
                End If
            Next varB
        Next varA

        NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(958143))
        ' Second pass: the same rows and the same skip rules as the first pass must apply, or the
        ' deviations would not match the means.
        For rowIndex = firstRow To lastRow
            If rowIndex Mod progressStep = 0 Then
                NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(958174) + CStr(rowIndex) + StringTable.GetString(325985) + CStr(lastRow))
            End If
            If FilterEngine.IsRowAllowed(rowIndex) Then
                CellWriter.ReadRecord(rowIndex, totalVars, varTypes, rowValues, missingFlag)
                ReDim missingByVar(totalVars)
                If missingFlag <> 0 Then
                    For itemIndex = 1 To totalVars
                        If rowValues(varList(itemIndex)) = -1.7E+308 Then
                            missingByVar(itemIndex) = 1
                        End If
                    Next itemIndex
                End If
                For varA = 1 To totalVars
                    For varB = varA To totalVars
                        skipPair = 1
                        If controls(4).ParagraphValues(0) = 1 Then
                            If missingByVar(varA) + missingByVar(varB) = 0 Then
                                skipPair = 0
                            End If
                        Else
                            skipPair = missingFlag
                        End If
                        If skipPair = 0 Then
                            MatrixPrinter.MapToBlockIndex(varB, varA, cellRow, cellCol)
                            xValue = rowValues(varList(varA)) - xMeans(cellRow, cellCol)
                            yDeviation = rowValues(varList(varB)) - yMeans(cellRow, cellCol)
                            xSumSquares(cellRow, cellCol) = xSumSquares(cellRow, cellCol) + xValue * xValue
                            ySumSquares(cellRow, cellCol) = ySumSquares(cellRow, cellCol) + yDeviation * yDeviation
                            ' The cross-product sum is built up in pearsonCorr itself and is
                            ' divided into r in the loop below.
                            pearsonCorr(cellRow, cellCol) = pearsonCorr(cellRow, cellCol) + xValue * yDeviation
                        End If
                    Next varB
                Next varA
            End If
        Next rowIndex

        NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(839145))
        corrSum = 0.0#
        diagonalSum = 0.0#
        offDiagonalSum = 0.0#
        For varA = 1 To totalVars
            For varB = varA To totalVars
                MatrixPrinter.MapToBlockIndex(varB, varA, cellRow, cellCol)
                xSquares = xSumSquares(cellRow, cellCol)
                ySquares = ySumSquares(cellRow, cellCol)
                sumSqProduct = xSquares * ySquares
                crossProduct = pearsonCorr(cellRow, cellCol)
                ' A cell whose sums of squares multiply to no more than Epsilon is left holding
                ' its raw cross-product sum and is kept out of corrSum and the alpha sums.
                If sumSqProduct > ReportSettings.Epsilon Then
                    pairCorr = crossProduct / Math.Sqrt(sumSqProduct)
                    ' A diagonal cell's cross product is that variable's sum of squares;
                    ' off-diagonal terms count twice to cover both halves of the symmetric matrix.
                    If varB = varA Then
                        diagonalSum = diagonalSum + crossProduct
                        corrSum = corrSum + pairCorr
                    Else
                        offDiagonalSum = offDiagonalSum + crossProduct + crossProduct
                        corrSum = corrSum + pairCorr + pairCorr
                    End If
                    pearsonCorr(cellRow, cellCol) = pairCorr
                End If
            Next varB
        Next varA
        ProgressReporter.DoEvents()

        ' Cronbach alpha is k/(k-1) times (1 - sum of item variances / variance of the total);
        ' sums of squares are used because the same scaling cancels out.
        itemCount = totalVars
        If corrSum <> 0.0# Then
            ' The standardized form uses the sum of all correlations including the diagonal; with
            ' 3 items and every other r = 0.5, corrSum = 6 and alpha = 1.5 × (1 - 0.5) = 0.75.
            standardizedAlpha = itemCount / (itemCount - 1.0#) * (1.0# - itemCount / corrSum)
            cronbachAlpha = itemCount / (itemCount - 1.0#) * (1.0# - diagonalSum / (diagonalSum + offDiagonalSum))
        End If

        If numControlVars > 0 Then
            NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(958287))
            ReDim controlCorr(numControlVars, numControlVars)
            ReDim crossCorr(numVars, numControlVars)
            For itemIndex = 1 To numControlVars
                For colIndex = 1 To numControlVars
                    MatrixPrinter.MapToBlockIndex(itemIndex + numVars, colIndex + numVars, cellRow, cellCol)
                    controlCorr(itemIndex, colIndex) = pearsonCorr(cellRow, cellCol)
                Next colIndex
            Next itemIndex
            For itemIndex = 1 To numVars
                For colIndex = 1 To numControlVars
                    MatrixPrinter.MapToBlockIndex(numVars, colIndex + numVars, cellRow, cellCol)
                    crossCorr(itemIndex, colIndex) = pearsonCorr(cellRow, cellCol)
                Next colIndex
            Next itemIndex
            ' Tells ComputePartialCorrelations to work on pearsonCorr; the alphas above were
            ' computed before the matrix is changed.
            partialSource = 1
            ComputePartialCorrelations()
        End If

        If groupCounts(1) > 0 Then
            NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(809692))
            notesFlag = 1
            If numVars < groupCounts(1) Then groupCounts(1) = numVars
            For varB = 1 To groupCounts(1)
                If varB Mod progressStep = 0 Then
                    NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(958011) + CStr(varB) + StringTable.GetString(325985) + CStr(groupCounts(1)))
                End If
                For varA = 1 To groupCounts(1)
                    MatrixPrinter.MapToBlockIndex(varB, varA, cellRow, cellCol)
                    ' Slot 1 makes WriteStorageValue use the Pearson ranges that were parsed from
                    ' control record 9.
                    CellWriter.WriteStorageValue(pearsonCorr(cellRow, cellCol), 1, varA, varB, groupCounts, groupRanges)
                Next varA
            Next varB
        End If
    End Sub

    Private Sub ComputePartialCorrelations()
        ' Control variables are removed one at a time from last to first; each pass turns the
        ' remaining cells into partials given one more control, which builds higher-order partials
        ' step by step.
        For rowIndex = numControlVars To 1 Step -1
            ' The range ends just before control rowIndex, so cells that pair a variable with the
            ' current control are read but not changed in this pass, and in-place updates stay
            ' consistent.
            lastPartialVar = numVars + rowIndex - 1
            ProgressReporter.DoEvents()
            For varA = 1 To lastPartialVar
                MatrixPrinter.MapToBlockIndex(varA, rowIndex + numVars, akRow, akCol)
                For varB = varA To lastPartialVar
                    MatrixPrinter.MapToBlockIndex(varB, varA, cellRow, cellCol)
                    MatrixPrinter.MapToBlockIndex(varB, rowIndex + numVars, bkRow, bkCol)
                    ' A cell is adjusted only when the pair itself and both pairs with the control
                    ' have usable rows; other cells keep their current value.
                    If pairCounts(cellRow, cellCol) > 0 Then
                        If pairCounts(bkRow, bkCol) > 0 Then
                            If pairCounts(akRow, akCol) > 0 Then
                                MatrixPrinter.MapToBlockIndex(varB, rowIndex + numVars, xzRow, xzCol)
                                MatrixPrinter.MapToBlockIndex(rowIndex + numVars, varA, yzRow, yzCol)
                                If partialSource = 1 Then
                                    rXY = pearsonCorr(cellRow, cellCol)
                                    rXZ = pearsonCorr(xzRow, xzCol)
                                    rYZ = pearsonCorr(yzRow, yzCol)
                                Else
                                    rXY = spearmanCorr(cellRow, cellCol)
                                    rXZ = spearmanCorr(xzRow, xzCol)
                                    rYZ = spearmanCorr(yzRow, yzCol)
                                End If
                                ' First-order partial r = (rxy - rxz·ryz) / sqrt((1 - rxz²)(1 -
                                ' ryz²)); with rxy = 0.5, rxz = 0.6 and ryz = 0.4 this gives 0.26
                                ' / 0.733 ≈ 0.355.
                                partialValue = rXY - rXZ * rYZ
                                xzTerm = 1.0# - rXZ * rXZ
                                denominator = 1.0# - rYZ * rYZ
                                denominator = xzTerm * denominator
                                ' A control that is almost perfectly correlated with either
                                ' variable makes the denominator vanish, and the partial is then
                                ' set to 0.
                                If denominator > ReportSettings.Epsilon Then
                                    denominator = Math.Sqrt(denominator)
                                    partialValue = partialValue / denominator
                                Else
                                    partialValue = 0.0#
                                End If
                                If partialSource = 1 Then
                                    pearsonCorr(cellRow, cellCol) = partialValue
                                Else
                                    spearmanCorr(cellRow, cellCol) = partialValue
                                End If
                            End If
                        End If
                    End If
                Next varB
            Next varA
        Next rowIndex
    End Sub

    Private Sub PrintTables()
        MatrixPrinter.ResetPrintType(matPrint)
        matPrint.Page = report.Ptt

        ' The title suffix depends on the missing-data option: titles(8) for listwise mode and
        ' titles(6) for pairwise mode.
        If controls(4).ParagraphValues(0) = 0 Then
            titleIndex = 8
        Else
            titleIndex = 6
        End If

        Select Case tableKind
            Case 0
                matPrint.SectionTitle = titles(2) + StringTable.GetString(198178) + titles(titleIndex)
                ReportPrinter.AddSectionEntry(12, 2, sectionCount, sectionList)
            Case 1
                matPrint.SectionTitle = titles(3) + StringTable.GetString(198178) + titles(titleIndex)
                ReportPrinter.AddSectionEntry(13, 3, sectionCount, sectionList)
            Case Else
                matPrint.SectionTitle = titles(5) + StringTable.GetString(198178) + titles(titleIndex)
                ReportPrinter.AddSectionEntry(14, 5, sectionCount, sectionList)
        End Select

        matPrint.Dbl = spacing
        matPrint.NumHeaders = 1
        matPrint.BoldHeaders = 0
        matPrint.UnderlineHeaders = 0
        ' Only the first numVars positions are printed, so control variables never appear in the
        ' tables even though they were used in the computations.
        matPrint.NumColumns = numVars
        matPrint.MaxRows = ReportSettings.PageLayout.PageLimit - 10
        matPrint.MaxColumns = 6
        matPrint.LabelRuler = rulers(1)
        matPrint.DataRuler = rulers(2)

        ' The plain matrix is used when record 6 is 0 or for the difference table, which never
        ' gets the detail layout.
        If controls(6).ParagraphValues(0) = 0 Or tableKind > 1 Then
            ReportSettings.PageLayout.OutputWidth = 4 + numVars
            For itemIndex = 1 To 6
                matPrint.ColFormat(itemIndex) = StringTable.GetString(892374)
            Next itemIndex
            matPrint.MatFormat = 0
            matPrint.NumRows = numVars
            Select Case tableKind
                Case 0
                    matPrint.Footer1 = titles(15) + Format(cronbachAlpha, StringTable.GetString(958328)) + titles(16) + Format(standardizedAlpha, StringTable.GetString(958363))
                    MatrixPrinter.PrintMatrix(0, matPrint, pearsonCorr, labels, labels, labels, report)
                    matPrint.Footer1 = ""
                Case 1
                    MatrixPrinter.PrintMatrix(0, matPrint, spearmanCorr, labels, labels, labels, report)
                Case Else
                    For firstVar = 1 To numVars
                        For secondVar = firstVar To numVars
                            MatrixPrinter.MapToBlockIndex(firstVar, secondVar, blockRow, blockCol)
                            ' Overwrites pearsonCorr with Pearson minus Spearman, so Pearson
                            ' values are gone for any later print.
                            pearsonCorr(blockRow, blockCol) = pearsonCorr(blockRow, blockCol) - spearmanCorr(blockRow, blockCol)
                        Next secondVar
                    Next firstVar
                    MatrixPrinter.PrintMatrix(0, matPrint, pearsonCorr, labels, labels, labels, report)
            End Select
        Else
            ReportSettings.PageLayout.OutputWidth = 4 + numVars * 3
            For itemIndex = 1 To 6
                matPrint.ColFormat(itemIndex) = StringTable.GetString(892374)
            Next itemIndex
            matPrint.MatFormat = 1
            ' Three printed rows per variable: coefficient, probability and pair count.
            matPrint.NumRows = numVars * 3
            ReDim detailMatrix(3 * numVars, numVars)
            ReDim detailLabels(3 * numVars)
            For firstVar = 1 To numVars
                ' Row for the coefficient block of firstVar; variable 2, for example, uses rows 4,
                ' 5 and 6, and only the first of these carries its label.
                varB = (firstVar - 1) * 3 + 1
                detailLabels(varB) = labels(firstVar)
                For secondVar = 1 To numVars
                    MatrixPrinter.MapToBlockIndex(firstVar, secondVar, blockRow, blockCol)
                    If tableKind = 0 Then
                        corrValue = pearsonCorr(blockRow, blockCol)
                    Else
                        corrValue = spearmanCorr(blockRow, blockCol)
                    End If
                    ' Each control variable costs one more degree of freedom; for example, 30
                    ' pairs with one control give df = 27.
                    degreesFreedom = pairCounts(blockRow, blockCol) - 2.0# - numControlVars
                    If degreesFreedom < 1.0# Then
                        probability = 1.0#
                    ElseIf Math.Abs(corrValue) < 0.999999 Then
                        ' t = |r|·sqrt(df / (1 - r²)); r = 0.5 with df = 27 gives t = 3, and the
                        ' probability is two-sided.
                        tValue = Math.Abs(corrValue * Math.Sqrt(degreesFreedom / (1.0# - corrValue * corrValue)))
                        probability = (1.0# - NormalDistribution.TCdf(tValue, degreesFreedom)) * 2.0#
                    Else
                        probability = 0.0#
                    End If
                    detailMatrix(varB, secondVar) = corrValue
                    detailMatrix(varB + 1, secondVar) = probability
                    detailMatrix(varB + 2, secondVar) = pairCounts(blockRow, blockCol)
                Next secondVar
            Next firstVar
            If tableKind = 0 Then
                ' The alpha footer is added only to the Pearson detail table and is cleared after
                ' printing so that it does not carry into the next table.
                matPrint.Footer1 = titles(15) + Format(cronbachAlpha, StringTable.GetString(958328)) + titles(16) + Format(standardizedAlpha, StringTable.GetString(958363))
            End If
            MatrixPrinter.PrintMatrix(0, matPrint, detailMatrix, detailLabels, labels, labels, report)
            matPrint.Footer1 = ""
        End If
    End Sub

    Private Sub SetupRulers()
        ' Both rulers use the same seven tab positions; the label ruler passes 0 for each of its
        ' last six arguments, and the data ruler passes 3.
        ReportPrinter.SetRulerSixTabStops(rulers(1), 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 0, 0, 0, 0, 0, 0)
        ReportPrinter.SetRulerSixTabStops(rulers(2), 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 3, 3, 3, 3, 3, 3)
    End Sub

End Class
End Namespace
