' Builds an item reliability report from a set of numeric item variables and an optional
' frequency-weight variable. GenerateReport reads the option cells into flags and variable lists
' and limits rows to the shortest variable. It then calls ComputeStatistics, whose two passes over
' the filtered rows leave weighted means, sorted distinct values, value counts, sample
' covariances, both alphas and per-item variance inflation in class fields. PrintReports runs each
' enabled section in a fixed order, reading only those fields, and every section printer shares
' the page header state in he and the rulers built by SetRulers. All working values, loop counters
' included, are class-level fields, so the routines depend on being called in this sequence.
Namespace Reporting
    Friend NotInheritable Class CorrelationReport
        Private barLength As Integer 'Length of histogram bar in item detail report.
        Private percentValue As Double
        Private cumulativeCount As Double
        Private valueIndex As Integer
        Private headerIndex As Integer
        Private rowIndex As Integer
        Private blockEnd As Integer 'Last value printed in the current block of columns.
        Private blockStart As Integer 'First value printed in the current block of columns.
        Private blockSize As Integer 'Number of value columns per block.
        Private stdAlphaOut As Double
        Private reducedItems As Double
        Private tempValue As Double
        Private zeroValue As Object
        Private itemIndex As Integer
        Private zeroVarianceFlag As Integer
        Private needHeader As Integer 'Print headings before next row? 1=Yes
        ''' <summary>
        ''' Sample variance of the per-row total score, set by PrintReliabilityReport as
        ''' (sumVariance + sumCovariance) / (totalWeight - 1).
        ''' </summary>
        Private totalVariance As Double
        Private runningTotal As Double
        Private rowCount As Integer
        Private scaleFactor As Double
        Private cronbachAlpha As Double
        Private standardizedAlpha As Double
        Private correlation As Double
        Private covariance As Double
        Private variance2 As Double
        Private colIndex As Integer
        Private variance1 As Double
        Private itemRow As Integer
        Private itemCountD As Double
        ''' <summary>
        ''' Twice the sum of the raw off-diagonal cross-product sums, so sumVariance + sumCovariance
        ''' is the raw sum of every covariance cell before division by totalWeight - 1. Only pairs
        ''' whose raw variance product exceeds zeroTolerance contribute.
        ''' </summary>
        Private sumCovariance As Double
        ''' <summary>
        ''' Sum of the raw diagonal sums of squares, not yet divided by totalWeight - 1. It covers
        ''' only items whose squared raw sum exceeds zeroTolerance.
        ''' </summary>
        Private sumVariance As Double
        ''' <summary>
        ''' Sum of every cell of the correlation matrix: 1 for each item with nonzero variance, plus
        ''' twice each off-diagonal correlation. It feeds standardized alpha.
        ''' </summary>
        Private sumCorrelation As Double
        Private deviationJ As Double
        Private innerIndex As Integer
        Private weightedDeviation As Double
        Private outerIndex As Integer
        ''' <summary>
        ''' Sum of the item means, which equals the weighted mean of each row's total score.
        ''' </summary>
        Private totalMean As Double
        Private valueLoop As Integer
        Private isNewValue As Integer
        Private currentValue As Double
        Private itemLoop As Integer
        Private weight As Double 'Frequency weight of the current row.
        Private rowMissing As Integer
        Private counter As Integer
        ''' <summary>
        ''' Total weight of filtered rows dropped for missing data. A row dropped for a nonpositive
        ''' weight counts as 1.
        ''' </summary>
        Private missingCount As Double
        ''' <summary>
        ''' Sum of the weights of complete rows; with no frequency variable it is the number of
        ''' complete rows. It must reach 2 or ComputeStatistics stops, which keeps every totalWeight
        ''' - 1 divisor at least 1.
        ''' </summary>
        Private totalWeight As Double
        Private unusedCount As Integer
        Private uniqueCount As Integer 'Number of unique values found in the items.
        Private valueCapacity As Integer
        Private sectionCount As Integer
        Private sectionStart As Integer
        Private matrixType As Integer '1=correlation matrix, 2=covariance matrix
        Private tableType As Integer '1=count table, 2=percent table
        Private tempIndex As Integer
        ''' <summary>
        ''' Smallest observation count over all report variables, capped at the data row count. Both
        ''' passes read rows 1 to rowLimit.
        ''' </summary>
        Private rowLimit As Integer
        Private maxVarNo As Integer
        Private totalRows As Integer
        Private loopIndex As Integer
        ''' <summary>
        ''' Number of variables read per row: the items, plus one when a frequency variable is
        ''' given.
        ''' </summary>
        Private varCount As Integer
        Private freqCount As Integer
        Private freqVariable As Integer 'Frequency variable. 0 if none.
        Private errorMessage As String
        Private numItems As Integer 'Number of items.
        ''' <summary>
        ''' Threshold at or under which variance products, eigenvalues and scale factors are treated
        ''' as zero.
        ''' </summary>
        Private zeroTolerance As Double
        ''' <summary>
        ''' Either 0 or 2, passed with each numeric cell to the row writers.
        ''' </summary>
        Private decimalFormat As Integer
        Private labelFormat As Integer
        Private showMatrix As Integer
        Private showCovariance As Integer
        Private showCorrelation As Integer
        Private showItemDetail As Integer
        Private showPercentTable As Integer
        Private showCountTable As Integer
        Private showReliability As Integer
        Private he As ReportTypes.HeType
        Private cellValues() As Object
        Private sectionList(1) As ReportTypes.SectionListType
        Private itemFactors() As Factors.FactorType
        Private freqFactors() As Factors.FactorType
        ''' <summary>
        ''' Items sit in positions 1 to numItems and the frequency variable, when present, at
        ''' varCount; index 0 is unused.
        ''' </summary>
        Private allFactors() As Factors.FactorType
        Private itemLabels() As String
        Private variables() As DataTypes.ValueType
        Private matPrint As MatrixPrinter.MatPrintType
        Private rulers(10) As ReportTypes.RulerType
        Private Title() As String
        ''' <summary>
        ''' Row values indexed by variable number, so the array is sized to the largest VarNo among
        ''' the report variables. GetRowWeight indexes it directly with freqVariable.
        ''' </summary>
        Private rawValues() As Object
        ''' <summary>
        ''' Weighted item means, first accumulated as weighted sums and divided by totalWeight after
        ''' pass one.
        ''' </summary>
        Private means() As Double
        ''' <summary>
        ''' During pass two this holds raw weighted cross-product sums. ComputeStatistics then
        ''' divides every cell by totalWeight - 1, so after it returns this is the symmetric sample
        ''' covariance matrix the printers read.
        ''' </summary>
        Private covariances(,) As Double
        Private valueList() As Double
        Private rowData() As Double
        Private options() As ReportTypes.CellRecord
        Private panel As FENBEFEN.PanelFrm
        ''' <summary>
        ''' Distinct values found in any item, sorted by ArraySorter and 1-based. Their order sets
        ''' the column order of the value tables and the row order of the item details.
        ''' </summary>
        Private uniqueValues() As Double
        ''' <summary>
        ''' Weighted counts indexed by (item, value position). Row 0 totals each value over all
        ''' items, column 0 totals each item over all values, and (0, 0) is the grand total, equal
        ''' to totalWeight times numItems.
        ''' </summary>
        Private valueCounts(,) As Double
        Private eigenValues() As Double
        Private eigenVectors(,) As Double
        Private printMatrix(,) As Double
        ''' <summary>
        ''' For each item, its variance times the matching diagonal cell of the covariance inverse
        ''' built from the eigen decomposition. The R-squared of the item on the others is 1 - 1 /
        ''' vif.
        ''' </summary>
        Private vif() As Double

        ''' <summary>
        ''' Entry point: reads options, builds the variable list, computes, then prints. Runtime
        ''' errors after On Error go to ErrorHandler, which restores the cursor, reports through
        ''' ShowFatalError and resumes at NormalReturn to refresh the page display. Input problems
        ''' instead set errorMessage and jump to FatalError, which shows the message and ends
        ''' without that refresh.
        ''' </summary>
        Friend Sub GenerateReport(ByRef iRow As Integer, ByRef Label() As ReportTypes.CellRecord, ByRef ReportPanel As FENBEFEN.PanelFrm)
            options = Label
            panel = ReportPanel
            ReportPrinter.InitializeRuler(he.TitleRuler)
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ReportSettings.RulerCounter = 0
            On Error GoTo ErrorHandler
            'Label Descriptions... read back labels
            ValueTools.LoadTitles(iRow, Title)
            ' Option cells 6 to 11 are section switches; PrintReports treats any nonzero value as
            ' on.
            showReliability = CInt(options(6).Values(0))
            showCountTable = CInt(options(7).Values(0))
            showPercentTable = CInt(options(8).Values(0))
            showItemDetail = CInt(options(9).Values(0))
            showCorrelation = CInt(options(10).Values(0))
            showCovariance = CInt(options(11).Values(0))
            ' -1 is the Visual Basic value of True.
            If showCovariance + showCorrelation <> 0 Then
                showMatrix = -1
            Else
                showMatrix = 0
            End If
            labelFormat = CInt(options(4).Values(0))
            decimalFormat = CInt(options(5).Values(0))
            ' Option value 1 selects 0 decimal places; any other value selects 2.
            If decimalFormat = 1 Then
                decimalFormat = 0
            Else
                decimalFormat = 2
            End If
            zeroTolerance = MathHelper.ReadDouble(options(3).Values(0))
            'Obtain item variables
            CellWriter.ReadVariables(options(1).Values(0), 0, 0, numItems, itemFactors)
            If numItems < 1 Then
                errorMessage = Title(2)
                GoTo FatalError
            End If
            ProgressReporter.DoEvents()
            'Obtain frequency variable
            freqVariable = SpecParser.ReadFirstValue(0, options(2).Values(0))
            CellWriter.ReadVariables(options(2).Values(0), 0, 0, freqCount, freqFactors)
            If freqVariable > 0 Then
                varCount = numItems + 1
            Else
                varCount = numItems
            End If
            ' Keeping the frequency variable last lets SetPageTitles find its label at
            ' itemLabels(numItems + 1).
            ReDim allFactors(varCount)
            For loopIndex = 1 To numItems
                allFactors(loopIndex) = itemFactors(loopIndex)
            Next
            If freqVariable > 0 Then
                allFactors(varCount) = freqFactors(1)
            End If
            freqFactors = Nothing
            itemFactors = Nothing
            ReDim itemLabels(varCount)
            ReDim variables(varCount)
            ' rowLimit starts at the data row count and shrinks to the smallest observation count
            ' among the variables. Example: 500 rows with variables holding 480 and 450
            ' observations gives rowLimit 450.
            totalRows = CellWriter.GetCount()
            maxVarNo = 0
            rowLimit = totalRows
            For loopIndex = 1 To varCount
                itemLabels(loopIndex) = ColumnWriter.FormatFactor(allFactors(loopIndex), labelFormat, 0)
                variables(loopIndex) = allFactors(loopIndex).Var
                If maxVarNo < allFactors(loopIndex).Var.VarNo Then
                    maxVarNo = allFactors(loopIndex).Var.VarNo
                End If
                tempIndex = CellWriter.CountObservations(allFactors(loopIndex).Var.VarNo, rowLimit)
                If tempIndex < rowLimit Then
                    rowLimit = tempIndex
                End If
            Next
            ReDim rawValues(maxVarNo)
            ReportPrinter.ResetDocument(he)
            SetRulers()
            SetPageTitles()
            ProgressReporter.DoEvents()
            ' ComputeStatistics reports failure only through errorMessage, so a nonempty message
            ' skips all printing.
            ComputeStatistics()
            If Len(errorMessage) > 0 Then
                GoTo FatalError
            End If
            PrintReports()
            ' Uses the sectionStart and sectionCount built up by the AddSectionEntry calls in each
            ' section printer.
            ReportPrinter.ReserveSectionSlots(sectionStart, sectionCount, sectionList, Title)
            panel.WriteProcSettingsReport(1, he)
NormalReturn:
            ReportPrinter.RefreshPageDisplay(True)
            Cursor.Current = System.Windows.Forms.Cursors.Default
            Exit Sub
ErrorHandler:
            Cursor.Current = System.Windows.Forms.Cursors.Default
            StringSplitter.ShowFatalError()
            Resume NormalReturn
FatalError:
            Cursor.Current = System.Windows.Forms.Cursors.Default
            MsgBox(errorMessage, MsgBoxStyle.OkOnly)
        End Sub

        ''' <summary>
        ''' Two passes are needed because the cross products in pass two use the final means from
        ''' pass one. Both passes apply the same row filter and missing-data test, so the same rows
        ''' and weights reach each pass. Afterwards the raw sums become sample covariances, and the
        ''' reliability and multicollinearity figures are derived from them.
        ''' </summary>
        Private Sub ComputeStatistics()
            ReDim rowData(numItems)
            ReDim means(numItems)
            ' The value list starts with 1000 slots and grows 100 at a time. Once growth would
            ' pass 8000, the run stops with an error, so at most 8000 distinct values across all
            ' items are allowed.
            valueCapacity = 1000
            ReDim valueList(valueCapacity)
            uniqueCount = 0
            unusedCount = 0
            totalWeight = 0
            missingCount = 0
            'First pass: means and list of unique values.
            For counter = 1 To rowLimit
                If counter Mod 100 = 0 Then
                    ProgressReporter.DoEvents()
                End If
                If FilterEngine.IsRowAllowed(counter) Then
                    CellWriter.ReadRecord(counter, varCount, variables, rawValues, rowMissing)
                    ' GetRowWeight must follow ReadRecord because it reads this row's rawValues
                    ' and can set rowMissing. Rows with rowMissing set are left out of every
                    ' statistic.
                    GetRowWeight()
                    If rowMissing = 0 Then
                        For itemLoop = 1 To numItems
                            rowData(itemLoop) = CDbl(rawValues(variables(itemLoop).VarNo))
                        Next
                        totalWeight += weight
                        For itemLoop = 1 To numItems
                            means(itemLoop) = means(itemLoop) + rowData(itemLoop) * weight
                            currentValue = rowData(itemLoop)
                            isNewValue = 1
                            ' Linear search through the values found so far. A new value is
                            ' appended unsorted, and the list is sorted once after the pass.
                            For valueLoop = 1 To uniqueCount
                                If currentValue = valueList(valueLoop) Then
                                    isNewValue = 0
                                    Exit For
                                End If
                            Next
                            If isNewValue = 1 Then
                                If uniqueCount >= valueCapacity Then
                                    valueCapacity = valueCapacity + 100
                                    If valueCapacity > 8000 Then
                                        errorMessage = Title(3) & CStr(valueCapacity) & StringTable.GetString(50054) & Title(4)
                                        Exit Sub
                                    End If
                                    ReDim Preserve valueList(valueCapacity)
                                End If
                                uniqueCount = uniqueCount + 1
                                valueList(uniqueCount) = currentValue
                            End If
                        Next
                    Else
                        missingCount += weight
                    End If
                End If
            Next
            ' A total weight under 2 stops the run here, before any division by totalWeight - 1.
            If totalWeight < 2 Then
                errorMessage = Title(5)
                Exit Sub
            End If
            totalMean = 0
            For itemLoop = 1 To numItems
                means(itemLoop) = means(itemLoop) / totalWeight
                totalMean += means(itemLoop)
            Next
            ArraySorter.SortValues(uniqueCount, valueList)
            ProgressReporter.DoEvents()
            ReDim uniqueValues(uniqueCount)
            For valueLoop = 1 To uniqueCount
                uniqueValues(valueLoop) = valueList(valueLoop)
            Next
            valueList = Nothing
            ReDim valueCounts(numItems, uniqueCount)
            ReDim covariances(numItems, numItems)
            'Second pass: sums of squares and cross products, value counts.
            For counter = 1 To rowLimit
                If counter Mod 50 = 0 Then
                    ProgressReporter.DoEvents()
                End If
                If FilterEngine.IsRowAllowed(counter) Then
                    CellWriter.ReadRecord(counter, varCount, variables, rawValues, rowMissing)
                    GetRowWeight()
                    If rowMissing = 0 Then
                        For itemLoop = 1 To numItems
                            rowData(itemLoop) = CDbl(rawValues(variables(itemLoop).VarNo))
                        Next
                        For outerIndex = 1 To numItems
                            weightedDeviation = (rowData(outerIndex) - means(outerIndex)) * weight
                            ' Only cells on or right of the diagonal are computed, and each is
                            ' mirrored. Each cell adds weight times both deviations; for example,
                            ' weight 2 with deviations 1 and -3 adds -6.
                            For innerIndex = outerIndex To numItems
                                deviationJ = rowData(innerIndex) - means(innerIndex)
                                covariances(outerIndex, innerIndex) = covariances(outerIndex, innerIndex) + weightedDeviation * deviationJ
                                covariances(innerIndex, outerIndex) = covariances(outerIndex, innerIndex)
                            Next
                            If outerIndex <= numItems Then
                                currentValue = rowData(outerIndex)
                                ' Pass one recorded every value of these same rows, so the search
                                ' stops on a match and leaves valueLoop at that value's position.
                                For valueLoop = 1 To uniqueCount
                                    If currentValue = uniqueValues(valueLoop) Then
                                        Exit For
                                    End If
                                Next
                                ' One weight is added to the cell and to its row, column and
                                ' grand-total margins.
                                valueCounts(outerIndex, valueLoop) = valueCounts(outerIndex, valueLoop) + weight
                                valueCounts(outerIndex, 0) = valueCounts(outerIndex, 0) + weight
                                valueCounts(0, valueLoop) = valueCounts(0, valueLoop) + weight
                                valueCounts(0, 0) = valueCounts(0, 0) + weight
                            End If
                        Next
                    End If
                End If
            Next
            sumCorrelation = 0
            sumVariance = 0
            sumCovariance = 0
            itemCountD = numItems
            ' covariances still holds raw sums here. variance1 is read before the first inner step
            ' overwrites the diagonal cell, and each later diagonal cell is still raw because it
            ' is scaled only when its own row is reached. Every read in this loop therefore sees
            ' raw sums.
            For itemRow = 1 To numItems
                variance1 = covariances(itemRow, itemRow)
                For colIndex = itemRow To numItems
                    variance2 = covariances(colIndex, colIndex)
                    covariance = covariances(itemRow, colIndex)
                    ' The tolerance test uses raw sums. Pairs failing it add nothing to the alpha
                    ' sums but are still scaled below.
                    If variance1 * variance2 > zeroTolerance Then
                        correlation = covariance / Math.Sqrt(variance1 * variance2)
                        If itemRow = colIndex Then
                            sumVariance += covariance
                            sumCorrelation += correlation
                        Else
                            sumCovariance = sumCovariance + covariance + covariance
                            sumCorrelation = sumCorrelation + correlation + correlation
                        End If
                    End If
                    ' Dividing by totalWeight - 1 turns the sums into sample covariances, and the
                    ' mirror keeps the matrix symmetric.
                    covariances(itemRow, colIndex) = covariance / (totalWeight - 1)
                    covariances(colIndex, itemRow) = covariances(itemRow, colIndex)
                Next
            Next
            ProgressReporter.DoEvents()
            'Standardized and Cronbach's alpha
            standardizedAlpha = itemCountD / (itemCountD - 1) * (1 - itemCountD / sumCorrelation)
            cronbachAlpha = itemCountD / (itemCountD - 1) * (1 - sumVariance / (sumVariance + sumCovariance))
            ReDim eigenValues(numItems)
            ReDim eigenVectors(numItems, numItems)
            ' Decomposes the sample covariance matrix. The loop below reads column k of
            ' eigenVectors as the eigenvector of eigenValues(k).
            MatrixPrinter.ComputeEigenDecomposition(numItems, 1, covariances, eigenValues, eigenVectors)
            ReDim vif(numItems)
            ' The sum over k of v(i,k)² / λk is the i-th diagonal cell of the inverse covariance
            ' matrix, with eigenvalues at or under zeroTolerance skipped. Multiplying by the item
            ' variance gives the variance inflation factor. Example: inverse diagonal 0.5 and
            ' variance 4 give vif 2, so R-squared 0.5 in the reliability report.
            For loopIndex = 1 To numItems
                For counter = 1 To numItems
                    If eigenValues(counter) > zeroTolerance Then
                        vif(loopIndex) = vif(loopIndex) + eigenVectors(loopIndex, counter) * eigenVectors(loopIndex, counter) / eigenValues(counter)
                    End If
                Next
                vif(loopIndex) = vif(loopIndex) * covariances(loopIndex, loopIndex)
            Next
            ProgressReporter.DoEvents()
            Array.Clear(eigenVectors, 0, eigenVectors.Length)
        End Sub

        ''' <summary>
        ''' A zero or negative weight marks the row missing and resets weight to 1, so missingCount
        ''' grows by 1 for it. Without a frequency variable every row weighs 1.
        ''' </summary>
        Private Sub GetRowWeight()
            If freqVariable > 0 Then
                weight = CDbl(rawValues(freqVariable))
                If weight <= 0 Then
                    rowMissing = 1
                    weight = 1
                End If
            Else
                weight = 1
            End If
        End Sub

        ''' <summary>
        ''' Prints covariances as a correlation matrix when matrixType is 1, or unchanged when it is
        ''' 2. It prints in column blocks of at most 6, using the shared matPrint settings and a
        ''' footer carrying both alphas.
        ''' </summary>
        Private Sub PrintMatrixReport()
            MatrixPrinter.ResetPrintType(matPrint)
            ProgressReporter.DoEvents()
            matPrint.Page = he.Ptt
            If matrixType = 1 Then
                ReportPrinter.AddSectionEntry(7, 7, sectionCount, sectionList)
                matPrint.SectionTitle = Title(7)
                matPrint.LabelRuler = rulers(5)
                matPrint.DataRuler = rulers(5)
                For loopIndex = 1 To 6
                    matPrint.ColFormat(loopIndex) = StringTable.GetString(892374)
                Next
            Else
                ReportPrinter.AddSectionEntry(8, 8, sectionCount, sectionList)
                matPrint.SectionTitle = Title(8)
                matPrint.LabelRuler = rulers(6)
                matPrint.DataRuler = rulers(6)
            End If
            matPrint.Dbl = decimalFormat
            matPrint.NumHeaders = 1
            matPrint.BoldHeaders = 0
            matPrint.UnderlineHeaders = 0
            matPrint.NumColumns = numItems
            matPrint.MaxRows = ReportSettings.PageLayout.PageLimit
            matPrint.MaxColumns = 6
            ReportSettings.PageLayout.OutputWidth = 4 + numItems
            matPrint.MatFormat = 1
            matPrint.NumRows = numItems
            ReDim printMatrix(numItems, numItems)
            For loopIndex = 1 To numItems
                For tempIndex = 1 To numItems
                    If matrixType = 1 Then
                        ' Correlation is covariance / sqrt(var i × var j). Example: covariance 3
                        ' with variances 4 and 9 gives 3/6 = 0.5, and each diagonal cell with
                        ' variance above tolerance gives 1. Scale factors at or under tolerance
                        ' print 0.
                        scaleFactor = Math.Sqrt(Math.Abs(covariances(loopIndex, loopIndex) * covariances(tempIndex, tempIndex)))
                        If scaleFactor > zeroTolerance Then
                            printMatrix(loopIndex, tempIndex) = covariances(loopIndex, tempIndex) / scaleFactor
                        Else
                            printMatrix(loopIndex, tempIndex) = 0
                        End If
                    Else
                        printMatrix(loopIndex, tempIndex) = covariances(loopIndex, tempIndex)
                    End If
                Next
            Next
            matPrint.Footer1 = Title(11) & StringTable.GetString(50054) & Format(cronbachAlpha, StringTable.GetString(958328)) & Title(12) & StringTable.GetString(50054) & Format(standardizedAlpha, StringTable.GetString(958363))
            MatrixPrinter.PrintMatrix(0, matPrint, printMatrix, itemLabels, itemLabels, itemLabels, he)
            ' Cleared so the footer does not carry into later use of matPrint.
            matPrint.Footer1 = ""
        End Sub

        ''' <summary>
        ''' Prints one row per item plus a total row. Each item row shows its mean, its SD, the mean
        ''' and SD of the total without it, alpha without it, its correlation with the other items'
        ''' total, and its R-squared on the other items. Headings are written before the first row
        ''' and again after any row that reaches the page limit.
        ''' </summary>
        Private Sub PrintReliabilityReport()
            ProgressReporter.DoEvents()
            ReportPrinter.AddSectionEntry(13, 13, sectionCount, sectionList)
            ReportSettings.PageLayout.OutputWidth = numItems + 3
            rowCount = numItems + 1
            runningTotal = 0
            ' The raw sum of all covariance cells divided by totalWeight - 1 is the sample
            ' variance of the row total.
            totalVariance = (sumVariance + sumCovariance) / (totalWeight - 1)
            needHeader = 1
            zeroVarianceFlag = 0
            he.FirstSectionTitle = 1
            For itemIndex = 1 To rowCount
                If needHeader = 1 Then
                    ProgressReporter.DoEvents()
                    he.TitleRuler = rulers(4)
                    ReportPrinter.WriteTitleBlock(he)
                    ReportPrinter.ApplyTabStops(rulers(1), he)
                    ReportPrinter.ApplyFormatting(he, 1, 1)
                    ReportPrinter.WriteSectionTitle(Title(13), 0, he)
                    ReportPrinter.ApplyTabStops(rulers(3), he)
                    ReportPrinter.WriteCells("", 0, Title(14), 0, Title(15), 0, Title(16), 0, he)
                    ReportPrinter.ApplyTabStops(rulers(4), he)
                    ReportPrinter.WriteRow("", 0, "", 0, Title(18), 0, Title(9), 0, Title(9), 0, Title(21), 0, Title(22), 0, Title(26), 0, he)
                    ReportPrinter.WriteRow(Title(20), 0, Title(17), 0, Title(19), 0, Title(17), 0, Title(23), 0, Title(24), 0, Title(9), 0, Title(25), 0, he)
                    ReportPrinter.ApplyFormatting(he, 0, 0)
                    needHeader = 0
                End If
                ' A fresh array for each row, so cells left unfilled print empty: alpha when there
                ' are too few items, and the unused total-row columns.
                ReDim cellValues(8)
                If itemIndex <= numItems Then
                    cellValues(1) = itemLabels(itemIndex)
                Else
                    cellValues(1) = Title(9)
                End If
                If itemIndex <= numItems Then
                    cellValues(2) = means(itemIndex)
                    cellValues(3) = Math.Sqrt(Math.Abs(covariances(itemIndex, itemIndex)))
                    If cellValues(3) = zeroValue Then
                        zeroVarianceFlag = 1
                    End If
                    cellValues(4) = totalMean - means(itemIndex)
                    'Standard deviation of the total with this item removed
                    tempValue = totalVariance
                    For loopIndex = 1 To numItems
                        variance1 = covariances(loopIndex, itemIndex)
                        If loopIndex <> itemIndex Then
                            tempValue = tempValue - variance1 - variance1
                        Else
                            tempValue -= variance1
                        End If
                    Next
                    cellValues(5) = Math.Sqrt(Math.Abs(tempValue))
                    'Alpha with this item removed
                    If itemCountD > 2 Then
                        reducedItems = itemCountD - 1
                        variance1 = sumVariance - covariances(itemIndex, itemIndex) * (totalWeight - 1)
                        variance2 = sumCovariance
                        For loopIndex = 1 To numItems
                            If loopIndex <> itemIndex Then
                                variance2 -= 2 * covariances(loopIndex, itemIndex) * (totalWeight - 1)
                            End If
                        Next
                        cellValues(6) = ValueFormatter.FormatValue(reducedItems / (reducedItems - 1) * (1 - variance1 / (variance1 + variance2)), StringTable.GetString(894553))
                    End If
                    'Correlation of this item with the total of the rest
                    variance1 = covariances(itemIndex, itemIndex)
                    variance2 = 0
                    For loopIndex = 1 To numItems
                        If loopIndex <> itemIndex Then
                            variance2 += covariances(loopIndex, itemIndex)
                        End If
                    Next
                    If variance1 = 0 Then
                        tempValue = -1.7E+308
                    Else
                        tempValue = Math.Abs(variance1 * (totalVariance - variance2 - variance2 - variance1))
                        If tempValue > zeroTolerance Then
                            tempValue = variance2 / Math.Sqrt(tempValue)
                        Else
                            tempValue = 0
                        End If
                    End If
                    cellValues(7) = ValueFormatter.FormatValue(tempValue, StringTable.GetString(894553))
                    'R-squared of this item on the other items
                    If CInt(totalWeight) <= numItems Then
                        tempValue = -1.7E+308
                    ElseIf vif(itemIndex) > zeroTolerance Then
                        tempValue = 1 - 1 / vif(itemIndex)
                    Else
                        tempValue = -1.7E+308
                    End If
                    cellValues(8) = ValueFormatter.FormatValue(tempValue, StringTable.GetString(894553))
                Else
                    ' Total row: the mean and SD of the row total, plus alpha computed as for
                    ' cronbachAlpha when there is more than one item.
                    cellValues(4) = totalMean
                    cellValues(5) = Math.Sqrt(Math.Abs(totalVariance))
                    If itemCountD > 1 Then
                        cellValues(6) = ValueFormatter.FormatValue(itemCountD / (itemCountD - 1) * (1 - sumVariance / (sumVariance + sumCovariance)), StringTable.GetString(894553))
                    End If
                End If
                ReportPrinter.WriteRow(cellValues(1), decimalFormat, cellValues(2), decimalFormat, cellValues(3), decimalFormat, cellValues(4), decimalFormat, cellValues(5), decimalFormat, cellValues(6), decimalFormat, cellValues(7), decimalFormat, cellValues(8), decimalFormat, he)
                ' Reaching the page limit makes the next row start with a fresh title block and
                ' headings.
                If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                    needHeader = 1
                End If
            Next
            ReportPrinter.WriteBlankLine(he)
            ' If any item was flagged with zero SD, standardized alpha is replaced by the
            ' -1.7E+308 marker; Cronbach's alpha prints regardless.
            If zeroVarianceFlag = 0 Then
                stdAlphaOut = standardizedAlpha
            Else
                stdAlphaOut = -1.7E+308
            End If
            ReportPrinter.WriteCells(Title(11) & StringTable.GetString(50054) & ValueFormatter.FormatValue(cronbachAlpha, StringTable.GetString(958328)) & StringTable.GetString(1083824) & ValueFormatter.FormatValue(stdAlphaOut, StringTable.GetString(958363)), 0, he)
            ReportPrinter.WriteBlankLine(he)
        End Sub

        ''' <summary>
        ''' Values are printed six per block. Example: 14 values give blocks 1–6, 7–12 and 13–14,
        ''' each starting with its own headings. tableType 1 prints weighted counts; 2 prints each
        ''' count as a percent of its row's total weight.
        ''' </summary>
        Private Sub PrintValueTable()
            If tableType = 1 Then
                ReportPrinter.AddSectionEntry(27, 27, sectionCount, sectionList)
            Else
                ReportPrinter.AddSectionEntry(28, 28, sectionCount, sectionList)
            End If
            blockSize = 6
            he.FirstSectionTitle = 1
            For valueLoop = 1 To uniqueCount Step blockSize
                needHeader = 1
                blockStart = valueLoop
                blockEnd = blockStart + blockSize - 1
                If blockEnd > uniqueCount Then
                    blockEnd = uniqueCount
                End If
                For rowIndex = 1 To numItems + 1
                    If needHeader = 1 Then
                        ReportSettings.PageLayout.OutputWidth = 20
                        he.TitleRuler = rulers(4)
                        ProgressReporter.DoEvents()
                        ReportPrinter.WriteTitleBlock(he)
                        ReportPrinter.ApplyTabStops(rulers(1), he)
                        ReportPrinter.ApplyFormatting(he, 1, 1)
                        If tableType = 1 Then
                            ReportPrinter.WriteSectionTitle(Title(27), 0, he)
                        Else
                            ReportPrinter.WriteSectionTitle(Title(28), 0, he)
                        End If
                        ReportPrinter.ApplyTabStops(rulers(5), he)
                        ReDim cellValues(7)
                        cellValues(1) = Title(20)
                        counter = 1
                        ' Header row: a label cell, then one formatted value per column. Cells
                        ' past blockEnd stay empty in a short block.
                        For headerIndex = blockStart To blockEnd
                            counter = counter + 1
                            cellValues(counter) = Format(uniqueValues(headerIndex), StringTable.GetString(920134))
                        Next
                        ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), 0, cellValues(3), 0, cellValues(4), 0, cellValues(5), 0, cellValues(6), 0, cellValues(7), 0, he)
                        ReportPrinter.ApplyFormatting(he, 0, 0)
                        needHeader = 0
                    End If
                    ReDim cellValues(7)
                    If rowIndex <= numItems Then
                        cellValues(1) = itemLabels(rowIndex)
                        loopIndex = rowIndex
                    Else
                        cellValues(1) = Title(9)
                        ' Index 0 selects the margin row of valueCounts, so the total row reads
                        ' sums over all items.
                        loopIndex = 0
                    End If
                    counter = 1
                    For valueIndex = blockStart To blockEnd
                        counter = counter + 1
                        If tableType = 1 Then
                            If loopIndex <= numItems Then
                                cellValues(counter) = ValueFormatter.FormatValue(valueCounts(loopIndex, valueIndex), StringTable.GetString(920134))
                            Else
                                cellValues(counter) = ValueFormatter.FormatValue(valueCounts(0, valueIndex), StringTable.GetString(920134))
                            End If
                        ElseIf loopIndex <= numItems Then
                            ' The percent is of the item's own total weight; for example, a count
                            ' of 10 out of 40 prints 25. A zero total leaves the cell empty.
                            If valueCounts(loopIndex, 0) > 0 Then
                                cellValues(counter) = ValueFormatter.FormatValue(100 * valueCounts(loopIndex, valueIndex) / valueCounts(loopIndex, 0), StringTable.GetString(894086))
                            End If
                        ElseIf valueCounts(0, 0) > 0 Then
                            cellValues(counter) = ValueFormatter.FormatValue(100 * valueCounts(0, valueIndex) / valueCounts(0, 0), StringTable.GetString(894086))
                        End If
                    Next
                    ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), decimalFormat, cellValues(3), decimalFormat, cellValues(4), decimalFormat, cellValues(5), decimalFormat, cellValues(6), decimalFormat, cellValues(7), decimalFormat, he)
                    If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                        needHeader = 1
                    End If
                Next
                ReportPrinter.WriteBlankLine(he)
            Next
        End Sub

        ''' <summary>
        ''' For each item, prints one row per distinct value, including values that item never
        ''' takes, followed by a total line. Each row shows the count, percent, cumulative percent
        ''' and a text bar. Cumulative counts restart for each item.
        ''' </summary>
        Private Sub PrintItemDetail()
            ReportPrinter.AddSectionEntry(29, 29, sectionCount, sectionList)
            ProgressReporter.DoEvents()
            For loopIndex = 1 To numItems
                needHeader = 1
                cumulativeCount = 0
                he.FirstSectionTitle = 1
                For valueLoop = 1 To uniqueCount
                    If needHeader = 1 Then
                        ReportSettings.PageLayout.OutputWidth = uniqueCount + 3
                        he.TitleRuler = rulers(4)
                        ReportPrinter.WriteTitleBlock(he)
                        ReportPrinter.ApplyTabStops(rulers(1), he)
                        ReportPrinter.ApplyFormatting(he, 1, 1)
                        ReportPrinter.WriteSectionTitle(Title(29) & StringTable.GetString(50054) & itemLabels(loopIndex), 0, he)
                        ReportPrinter.ApplyTabStops(rulers(7), he)
                        ReportPrinter.WriteRow("", 0, "", 0, Title(33), 0, Title(34), 0, Title(32), 0, he)
                        ReportPrinter.WriteRow(Title(30), 0, Title(31), 0, Title(32), 0, Title(32), 0, Title(35), 0, he)
                        ReportPrinter.ApplyFormatting(he, 0, 0)
                        needHeader = 0
                    End If
                    ReDim cellValues(5)
                    cellValues(1) = ValueFormatter.FormatValue(uniqueValues(valueLoop), StringTable.GetString(920134))
                    cellValues(2) = ValueFormatter.FormatValue(valueCounts(loopIndex, valueLoop), StringTable.GetString(920134))
                    cumulativeCount += valueCounts(loopIndex, valueLoop)
                    If valueCounts(loopIndex, 0) > 0 Then
                        percentValue = 100 * valueCounts(loopIndex, valueLoop) / valueCounts(loopIndex, 0)
                        cellValues(3) = ValueFormatter.FormatValue(percentValue, StringTable.GetString(894086))
                        cellValues(4) = ValueFormatter.FormatValue(100 * cumulativeCount / valueCounts(loopIndex, 0), StringTable.GetString(894086))
                    Else
                        percentValue = 0
                    End If
                    'Histogram bar
                    barLength = CInt(percentValue / 1.5)
                    If barLength > 0 Then
                        cellValues(5) = StringTable.GetString(233995) & New String("I"c, barLength)
                    Else
                        cellValues(5) = StringTable.GetString(233995)
                    End If
                    ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), decimalFormat, cellValues(3), decimalFormat, cellValues(4), decimalFormat, cellValues(5), 0, he)
                    If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                        needHeader = 1
                    End If
                Next
                ReportPrinter.WriteCells(Title(9), 0, ValueFormatter.FormatValue(valueCounts(loopIndex, 0), StringTable.GetString(920134)), 0, he)
                ReportPrinter.WriteBlankLine(he)
            Next
            ProgressReporter.DoEvents()
        End Sub

        ''' <summary>
        ''' Sections print in a fixed order. tableType and matrixType must be set before each shared
        ''' printer call because those routines branch on them.
        ''' </summary>
        Private Sub PrintReports()
            he.Ptt.Title = Title(1)
            NoteWriter.AppendText(panel.RichTextBox_Notes, Title(10))
            ReportSettings.PageLayout.PageBreakFlag = 0
            If showReliability <> 0 Then
                PrintReliabilityReport()
            End If
            If showCountTable <> 0 Then
                tableType = 1
                PrintValueTable()
            End If
            If showPercentTable <> 0 Then
                tableType = 2
                PrintValueTable()
            End If
            If showItemDetail <> 0 Then
                PrintItemDetail()
            End If
            If showCorrelation <> 0 Then
                matrixType = 1
                PrintMatrixReport()
            End If
            If showCovariance <> 0 Then
                matrixType = 2
                PrintMatrixReport()
            End If
        End Sub

        ''' <summary>
        ''' When a frequency variable is used, its label goes on the first header line.
        ''' </summary>
        Private Sub SetPageTitles()
            ReportSettings.PageLayout.CurrentPage = 0
            he.Ptt.Title = Title(1)
            If freqVariable > 0 Then
                he.Ptt.Line1a = Title(6)
                he.Ptt.Line1b = itemLabels(numItems + 1)
            End If
            he.Ptt.Line2a = ""
            he.Ptt.Line2b = ""
            he.Ptt.Line3a = ""
            he.Ptt.Line3b = ""
        End Sub

        ''' <summary>
        ''' In each call the second argument equals the number of nonzero tab positions that follow
        ''' it. Ruler 1 serves section titles, 3 the reliability group heading, 4 the title blocks
        ''' and reliability columns, 5 the value tables and correlation matrix, 6 the covariance
        ''' matrix, and 7 the item detail.
        ''' </summary>
        Private Sub SetRulers()
            ReportPrinter.SetRulerSixTabStops(rulers(1), 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 0, 0, 0, 0, 0, 0)
            ReportPrinter.SetRulerSixTabStops(rulers(3), 4, 0.5, 1.5, 3.5, 7, 0, 0, 0, 0, 0, 0, 1, 0, 0, 0)
            ReportPrinter.SetRulerSevenTabStops(rulers(4), 8, 0.5, 1.5, 2.5, 3.5, 4.5, 6, 6.5, 7, 0, 0, 0, 0, 0, 1, 1, 1)
            ReportPrinter.SetRulerSixTabStops(rulers(5), 7, 0.5, 2.5, 3.25, 4, 4.75, 5.5, 6.25, 0, 1, 1, 1, 1, 1, 1)
            ReportPrinter.SetRulerSixTabStops(rulers(6), 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 0, 0, 0, 0, 0, 0)
            ReportPrinter.SetRulerSixTabStops(rulers(7), 5, 0.5, 1.75, 2.5, 3.25, 3.5, 0, 0, 0, 1, 1, 1, 0, 0, 0)
        End Sub
    End Class
End Namespace
