' Builds per-variable summary statistics over the filtered rows of a sample. It also loads cell
' values from a binary temporary file and runs the report steps chosen by flags.
' BuildSampleStatistics walks each allowed row and tallies several things: pairwise co-presence
' counts, marker counts, min, max and mean, and a capped table of distinct values with their
' frequencies. It then gives each row a dense rank based on its pattern of marked values.
' RecordValueOccurrence shares RowIndex, Measure45, ValueMatrix and RankMatrix with that loop
' through class fields, so it is only meaningful when called from inside it. The value -1.7E+308
' serves as a marker that is counted apart from the statistics.
Namespace Reporting
    Partial Friend NotInheritable Class SampleStatistics

        ''' <summary>
        ''' Set to 1 by RecordValueOccurrence while the current value has not been found in the
        ''' row's distinct-value table.
        ''' </summary>
        Private Setting20 As Integer
        ''' <summary>
        ''' Filled by CellWriter.ReadRecord for each row and indexed by variable number, not by
        ''' factor position.
        ''' </summary>
        Private _rawValues As Object()

        ''' <summary>
        ''' Runs only when Setting34 is nonzero. It reads Measure49 records sequentially, each made
        ''' of three fields, and hands each record to CellWriter.WriteNumber. The file is deleted
        ''' afterwards, so it can be read only once.
        ''' </summary>
        Private Sub LoadDataFile()
            If Setting34 <> 0 Then
                _fileNumber = FreeFile()
                FileOpen(_fileNumber, Note02, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, 16000)
                Dim NextPos As Long = 1
                For Measure50 = 1 To Measure49
                    FileGet(_fileNumber, Configuration.VarIndex)
                    NextPos = NextPos + 4
                    FileGet(_fileNumber, Configuration.ItemIndex)
                    NextPos = NextPos + 4
                    FileGet(_fileNumber, Configuration.Value)
                    NextPos = NextPos + 8
                    CellWriter.WriteNumber(Configuration.Value, Configuration.ItemIndex, Configuration.VarIndex)
                Next
                FileClose(_fileNumber)
                FileHelper.DeleteFile(Note02)
            End If
        End Sub

        ''' <summary>
        ''' Steps run in a fixed order, each gated by its own flag except WriteSampleRows, which
        ''' always runs. FillReportTable runs twice when both flags are set, with Setting45 telling
        ''' it which pass it is in.
        ''' </summary>
        Private Sub RunProcessingSteps()
            ReportSettings.PageLayout.PageBreakFlag = 0
            If Setting42 <> 0 Then
                WriteDataRows()
            End If
            If Setting41 <> 0 Then
                WriteOutputTable()
            End If
            If Setting40 <> 0 Then
                Setting45 = 1
                FillReportTable()
            End If
            If Setting39 <> 0 Then
                Setting45 = 2
                FillReportTable()
            End If
            If Setting38 <> 0 Then
                WriteCellRows()
            End If
            WriteSampleRows()
            If Setting37 <> 0 Then
                PrintSelectedTable()
            End If
            If Setting36 <> 0 Then
                ProcessSections()
            End If
        End Sub

        Private Sub BuildSampleStatistics()
            MatchCount = RowLimit
            ReDim SortedValues(MatchCount)
            ReDim WorkValues(_itemCount)
            Dim TempVect() As Integer
            ' Gives each variable a random weight; a row's score is the sum of the weights of its
            ' marked variables, so rows with the same set of marked variables get the same score.
            For VarIndex = 1 To _itemCount
                WorkValues(VarIndex) = RandomSource.NextRandom()
            Next
            ReDim CountMatrix(_itemCount, _itemCount)
            ReDim SumByRow(_itemCount)
            ReDim MinByRow(_itemCount)
            ReDim MaxByRow(_itemCount)
            ReDim ValueMatrix(_itemCount, PageCount)
            ReDim RankMatrix(_itemCount, PageCount)
            ' Starting at the opposite extremes lets the first present value replace both the
            ' minimum and the maximum.
            For RowIndex = 1 To _itemCount
                MinByRow(RowIndex) = 1.7E+308
                MaxByRow(RowIndex) = -1.7E+308
            Next
            Measure48 = 0
            MinimumValue = 0
            Measure47 = 0
            ' After this loop SortedValues holds -1 for a filtered-out row, 0 for a row with no
            ' markers, and otherwise the sum of the weights of its marked variables.
            For ItemIndex = 1 To MatchCount
                If ItemIndex Mod 1000 = 0 Then
                    NoteWriter.AppendText(ReportPanel.RichTextBox_Notes, _labels(6) & ItemIndex)
                    ProgressReporter.DoEvents()
                End If
                If FilterEngine.IsRowAllowed(ItemIndex) Then
                    CellWriter.ReadRecord(ItemIndex, _itemCount, Values, _rawValues, HasError)
                    MinimumValue = MinimumValue + 1
                    Setting25 = 0
                    Measure46 = 0
                    For RowIndex = 1 To _itemCount
                        ' A variable takes part only for rows up to its VarNoIndex entry.
                        If ItemIndex <= VarNoIndex(Factors(RowIndex).Var.VarNo) Then
                            Measure45 = CDbl(_rawValues(Factors(RowIndex).Var.VarNo))
                            For ColumnIndex = 1 To _itemCount
                                ' CountMatrix(r, c) counts rows where both variables are present;
                                ' row 0 and column 0 hold per-variable marker and present counts
                                ' instead.
                                If _rawValues(Factors(ColumnIndex).Var.VarNo) <> -1.7E+308 And Measure45 <> -1.7E+308 And ItemIndex <= VarNoIndex(Factors(ColumnIndex).Var.VarNo) Then
                                    CountMatrix(RowIndex, ColumnIndex) = CountMatrix(RowIndex, ColumnIndex) + 1
                                End If
                            Next
                            If Measure45 = -1.7E+308 Then
                                CountMatrix(0, RowIndex) = CountMatrix(0, RowIndex) + 1
                                Measure48 = Measure48 + 1
                                Setting25 = Setting25 + 1
                                Measure46 = Measure46 + WorkValues(RowIndex)
                            Else
                                Measure47 = Measure47 + 1
                                CountMatrix(RowIndex, 0) = CountMatrix(RowIndex, 0) + 1
                                SumByRow(RowIndex) = SumByRow(RowIndex) + Measure45
                                If MinByRow(RowIndex) > Measure45 Then
                                    MinByRow(RowIndex) = Measure45
                                End If
                                If MaxByRow(RowIndex) < Measure45 Then
                                    MaxByRow(RowIndex) = Measure45
                                End If
                                ' RankMatrix(r, 0) is the number of distinct values stored; once
                                ' it exceeds PageCount, the variable's table is no longer updated.
                                If RankMatrix(RowIndex, 0) <= PageCount Then
                                    RecordValueOccurrence()
                                End If
                            End If
                        End If
                    Next
                    If Setting25 > 0 Then
                        SortedValues(ItemIndex) = Measure46
                    Else
                        SortedValues(ItemIndex) = 0
                    End If
                Else
                    SortedValues(ItemIndex) = -1
                End If
            Next
            ProgressReporter.DoEvents()

            ReDim RowMeans(_itemCount)
            For RowIndex = 1 To _itemCount
                ' A variable with no present value reports the marker as its minimum as well as
                ' its maximum.
                If MinByRow(RowIndex) = 1.7E+308 Then
                    MinByRow(RowIndex) = -1.7E+308
                End If
                If CountMatrix(RowIndex, 0) > 0 Then
                    ' Turns the running sum into a mean; with a zero count the sum stays 0 and
                    ' serves as the mean.
                    SumByRow(RowIndex) = SumByRow(RowIndex) / CountMatrix(RowIndex, 0)
                End If
                RowMeans(RowIndex) = SumByRow(RowIndex)
            Next

            ' With no marked values anywhere, the marker-related output is switched off, including
            ' the flag that LoadDataFile checks.
            If Measure48 = 0 Then
                TitleStyle = 0
                SectionCount = 0
                Setting34 = 0
            End If
            ' No present value in any allowed row leaves nothing to summarise, so the ranking and
            ' the table sort are skipped.
            If Measure47 = 0 Then
                ErrorMessage = _labels(7)
                Exit Sub
            End If

            ReDim IndexVector04(MatchCount)
            ReDim WorkValues(0)
            ArraySorter.RankIndices(MatchCount, SortedValues, IndexVector04)
            ProgressReporter.DoEvents()

            ReDim RowRanks(MatchCount)
            Setting23 = 0
            Measure44 = -2
            ' Measure44 starts at -2, which no score equals, so the first row always opens a
            ' group. Setting23 counts groups, including those with scores of 0 or -1. Scores that
            ' are not positive keep their own value as the rank. Example: the visit order -1, 0,
            ' 0.3, 0.3, 0.8 gives ranks -1, 0, 3, 3, 4.
            For Setting22 = 1 To MatchCount
                If Setting22 Mod 1000 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(ReportPanel.RichTextBox_Notes, StringTable.GetString(570922) & Setting22)
                End If
                ItemIndex = IndexVector04(Setting22)
                If Measure44 <> SortedValues(ItemIndex) Then
                    Setting23 = Setting23 + 1
                    Measure44 = SortedValues(ItemIndex)
                End If
                If Measure44 > 0 Then
                    RowRanks(ItemIndex) = Setting23
                Else
                    RowRanks(ItemIndex) = CInt(SortedValues(ItemIndex))
                End If
            Next

            ' SortedValues is reused here as scratch space for one variable's frequencies.
            ReDim SortedValues(PageCount)
            ReDim Vector13(PageCount)
            ReDim SortIndex(PageCount)
            ReDim TempVect(PageCount)
            For RowIndex = 1 To _itemCount
                If RankMatrix(RowIndex, 0) <= PageCount Then
                    Setting21 = RankMatrix(RowIndex, 0)
                    For ColumnIndex = 1 To Setting21
                        SortedValues(ColumnIndex) = RankMatrix(RowIndex, ColumnIndex)
                        Vector13(ColumnIndex) = ValueMatrix(RowIndex, ColumnIndex)
                    Next
                    ' SortIndex receives the sorted order of the distinct values, and the
                    ' frequencies are permuted with the same index so each stays beside its value.
                    ColumnWriter.SortWithIndex(Setting21, Vector13, SortIndex, Values(RowIndex))
                    For ColumnIndex = 1 To Setting21
                        ValueMatrix(RowIndex, ColumnIndex) = Vector13(SortIndex(ColumnIndex))
                        RankMatrix(RowIndex, ColumnIndex) = CInt(SortedValues(SortIndex(ColumnIndex)))
                    Next
                    ' RankMatrix(0, 0) counts the variables whose tables stayed within PageCount;
                    ' an overflowed table is emptied by setting its count to 0.
                    RankMatrix(0, 0) = RankMatrix(0, 0) + 1
                Else
                    RankMatrix(RowIndex, 0) = 0
                End If
            Next
            ProgressReporter.DoEvents()

            ' Shrinks the scratch arrays once their contents are no longer needed.
            ReDim SortedValues(0)
            ReDim Vector13(0)
            ReDim SortIndex(0)
        End Sub

        ''' <summary>
        ''' Does a linear search of the row's table for Measure45. A match increments its frequency;
        ''' a new value is appended while there is room. Otherwise the count is set to PageCount +
        ''' 1, which stops further calls. Example with PageCount 2: the values 5, 7, 5, 9 give {5:2,
        ''' 7:1}, and then 9 causes the overflow.
        ''' </summary>
        Private Sub RecordValueOccurrence()
            Setting20 = 1
            For _columnIndex = 1 To RankMatrix(RowIndex, 0)
                If Measure45 = ValueMatrix(RowIndex, _columnIndex) Then
                    Setting20 = 0
                    RankMatrix(RowIndex, _columnIndex) = RankMatrix(RowIndex, _columnIndex) + 1
                End If
            Next
            If Setting20 = 1 And RankMatrix(RowIndex, 0) < PageCount Then
                RankMatrix(RowIndex, 0) = RankMatrix(RowIndex, 0) + 1
                _columnIndex = RankMatrix(RowIndex, 0)
                RankMatrix(RowIndex, _columnIndex) = 1
                ValueMatrix(RowIndex, _columnIndex) = Measure45
            ElseIf Setting20 = 1 Then
                RankMatrix(RowIndex, 0) = PageCount + 1
            End If
        End Sub

    End Class
End Namespace
