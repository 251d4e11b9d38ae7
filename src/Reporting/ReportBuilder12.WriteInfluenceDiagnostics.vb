' Writes one diagnostics section of the report, one row per observation, with the model type
' deciding both the section entry and the columns. A first switch sets the output width and
' registers a single-line section range. A loop then fills _rowValues from the observation record
' that frequencies points to, and sets _printsRow to decide whether the row is printed.
' BuildReport is called whenever _linesOnPage is 0, before ReportPrinter.WriteRow. Several fields
' used here (_sortOrder, the block bounds, YFormat, _dfBetaFormat) are read but not assigned in
' this method, so they must be set before it runs.
Imports System.Math

Namespace Reporting

    Partial Friend NotInheritable Class ReportBuilder12

        Private Sub WriteInfluenceDiagnostics()
            Dim FirstLine, LastLine As Integer
            ' Each case sets OutputWidth to 7 plus a count. Types 3 and 6 use Summary.YMissing,
            ' the others Summary.Total; for example, a Total of 120 gives a width of 127.
            ' FirstLine always equals LastLine, so each type registers a one-line range.
            Select Case _dataSet.ModelType
                Case 1
                    ' Only type 1 can return early, before any section entry is added or any row
                    ' written. It checks _columnWidth as it stands on entry, since the loop below
                    ' assigns it later.
                    If _columnWidth > ReportSettings.MaxRows Then
                        Return
                    End If
                    ReportSettings.PageLayout.OutputWidth = 7 + _dataSet.Summary.Total
                    FirstLine = 8
                    LastLine = 8
                    ReportPrinter.AddSectionEntry(FirstLine, LastLine, _sectionCount, _sectionList)
                Case 2
                    ReportSettings.PageLayout.OutputWidth = 7 + _dataSet.Summary.Total
                    FirstLine = 9
                    LastLine = 9
                    ReportPrinter.AddSectionEntry(FirstLine, LastLine, _sectionCount, _sectionList)
                Case 3
                    ReportSettings.PageLayout.OutputWidth = 7 + _dataSet.Summary.YMissing
                    FirstLine = 10
                    LastLine = 10
                    ReportPrinter.AddSectionEntry(FirstLine, LastLine, _sectionCount, _sectionList)
                Case 4
                    ReportSettings.PageLayout.OutputWidth = 7 + _dataSet.Summary.Total
                    FirstLine = 12
                    LastLine = 12
                    ReportPrinter.AddSectionEntry(FirstLine, LastLine, _sectionCount, _sectionList)
                Case 5
                    ReportSettings.PageLayout.OutputWidth = 7 + _dataSet.Summary.Total
                    FirstLine = 13
                    LastLine = 13
                    ReportPrinter.AddSectionEntry(FirstLine, LastLine, _sectionCount, _sectionList)
                Case 6
                    ReportSettings.PageLayout.OutputWidth = 7 + _dataSet.Summary.YMissing
                    FirstLine = 14
                    LastLine = 14
                    ReportPrinter.AddSectionEntry(FirstLine, LastLine, _sectionCount, _sectionList)
                Case 7
                    ReportSettings.PageLayout.OutputWidth = 7 + _dataSet.Summary.Total
                    FirstLine = 15
                    LastLine = 15
                    ReportPrinter.AddSectionEntry(FirstLine, LastLine, _sectionCount, _sectionList)
                Case 8
                    ReportSettings.PageLayout.OutputWidth = 7 + _dataSet.Summary.Total
                    FirstLine = 16
                    LastLine = 16
                    ReportPrinter.AddSectionEntry(FirstLine, LastLine, _sectionCount, _sectionList)
                Case 9
                    ReportSettings.PageLayout.OutputWidth = 7 + _dataSet.Summary.Total
                    FirstLine = 17
                    LastLine = 17
                    ReportPrinter.AddSectionEntry(FirstLine, LastLine, _sectionCount, _sectionList)
                Case 10
                    ReportSettings.PageLayout.OutputWidth = 7 + _dataSet.Summary.Total
                    FirstLine = 18
                    LastLine = 18
                    ReportPrinter.AddSectionEntry(FirstLine, LastLine, _sectionCount, _sectionList)
                ' Types 14, 15 and 16 register the same section line, 15, as type 7.
                Case 14, 15, 16
                    ReportSettings.PageLayout.OutputWidth = 7 + _dataSet.Summary.Total
                    FirstLine = 15
                    LastLine = 15
                    ReportPrinter.AddSectionEntry(FirstLine, LastLine, _sectionCount, _sectionList)
            End Select
            ' Setting _linesOnPage to 0 makes the first printed row trigger BuildReport. A type
            ' missing from the switch registers no entry, and in the print switch below _printsRow
            ' then keeps whatever value it already held.
            _linesOnPage = 0
            _report.FirstSectionTitle = 1
            For _obsIndex = 1 To _dataSet.Summary.Total
                ' Yields through ProgressReporter.DoEvents on observations 50, 100, 150 and so on,
                ' not on every pass.
                If _obsIndex Mod 50 = 0 Then ProgressReporter.DoEvents()
                ' frequencies maps the observation number to an index into _observations. A value
                ' of 0 or less means the observation is skipped entirely, with no row and no page
                ' count.
                _columnWidth = _dataSet.frequencies(_obsIndex)
                If _columnWidth > 0 Then
                    ' ReDim without Preserve clears slots 0 to 8, so nothing carries over from the
                    ' previous row. Slot 0 is never written or printed, and slots a type does not
                    ' fill are passed to WriteRow empty.
                    ReDim _rowValues(8)
                    _rowValues(1) = _obsIndex
                    ' A flag of 0 appends a string-table suffix to the observation number in
                    ' column 1.
                    If _dataSet.flags(_obsIndex) = 0 Then
                        _rowValues(1) &= StringTable.GetString(352845)
                    End If
                    _isMisclassified = 0
                    With _observations(_columnWidth)
                        ' Column 2 gets the observed category label only when CI(0) is positive.
                        If .CI(0) > 0 Then
                            _rowValues(2) = _dataSet.ReportData.Cat(0).C(.CI(0))
                            ' An observed category that differs from the predicted group marks the
                            ' row and sets _isMisclassified. Types 2, 5 and 15 later use _isMisclassified to
                            ' print only these rows.
                            If .CI(0) <> .PredGroup Then
                                _rowValues(1) &= StringTable.GetString(193246)
                                _isMisclassified = 1
                            End If
                        End If
                        ' Columns 3 to 8 are filled only when a predicted group exists. Types 9
                        ' and 10 also require an observed category.
                        If .PredGroup > 0 Then
                            Select Case _dataSet.ModelType
                                Case 1, 2, 3
                                    _rowValues(3) = _dataSet.ReportData.Cat(0).C(.PredGroup)
                                    _rowValues(4) = ValueFormatter.FormatValue(.Pred(.PredGroup).Value, YFormat)
                                    ' The interval bounds fill columns 5 and 6 only for exactly
                                    ' two groups; otherwise those columns stay empty.
                                    If _dataSet.GroupCount = 2 Then
                                        _rowValues(5) = ValueFormatter.FormatValue(.Pred(.PredGroup).Lower, YFormat)
                                        _rowValues(6) = ValueFormatter.FormatValue(.Pred(.PredGroup).Upper, YFormat)
                                    End If
                                Case 4, 5, 6
                                    ' The counter starts at 2 and is incremented before each
                                    ' write, so _firstBlockGroup lands in column 3. A block of
                                    ' groups 1 to 4 fills columns 3 to 6, so a block can span at
                                    ' most six groups to stay within index 8.
                                    _replicateCount = 2
                                    For _rowCount = _firstBlockGroup To _lastBlockGroup
                                        _replicateCount = _replicateCount + 1
                                        _rowValues(_replicateCount) = ValueFormatter.FormatValue(.Pred(_rowCount).Value, YFormat)
                                    Next _rowCount
                                Case 14, 15, 16
                                    _replicateCount = 2
                                    For _rowCount = _firstBlockGroup To _lastBlockGroup
                                        _replicateCount = _replicateCount + 1
                                        ' Writes an indicator minus the predicted value for each
                                        ' group in the block. With observed group 2 and Pred(2) =
                                        ' 0.7, group 2 shows 1 − 0.7 = 0.3; another group with
                                        ' Pred 0.2 shows −0.2.
                                        If .CI(0) = _rowCount Then
                                            _deviance = 1
                                        Else
                                            _deviance = 0
                                        End If
                                        _rowValues(_replicateCount) = ValueFormatter.FormatValue(_deviance - .Pred(_rowCount).Value, YFormat)
                                    Next _rowCount
                                Case 7
                                    _rowValues(3) = ValueFormatter.FormatValue(.ResidP, YFormat)
                                    ' Each bar column is built from the absolute value, the data
                                    ' set's matching MinMax field and a width of 15.
                                    _rowValues(4) = ValueFormatter.FormatBar(Abs(.ResidP), _dataSet.ResidPMinMax, 15)
                                    _rowValues(5) = ValueFormatter.FormatValue(.ResidD, YFormat)
                                    _rowValues(6) = ValueFormatter.FormatBar(Abs(.ResidD), _dataSet.ResidDMinMax, 15)
                                    ' Scale becomes the largest Hat over groups 1 to GroupCount.
                                    ' For example, Hat values 0.1, 0.3 and 0.2 give 0.3. Starting
                                    ' from 0 means that if every value is zero or negative, 0 is
                                    ' printed.
                                    Scale = 0
                                    For _rowCount = 1 To _dataSet.GroupCount
                                        If .Hat(_rowCount) > Scale Then Scale = .Hat(_rowCount)
                                    Next _rowCount
                                    _rowValues(7) = ValueFormatter.FormatValue(Scale, YFormat)
                                    _rowValues(8) = ValueFormatter.FormatBar(Abs(Scale), _dataSet.HatMinMax, 15)
                                Case 8
                                    ' Starting at 1 and stepping by 2 pairs each X with a value
                                    ' column and the bar after it. With _firstBlockX = 4 and
                                    ' _lastBlockX = 6, columns 3/4, 5/6 and 7/8 are filled, so a
                                    ' block can hold at most three X.
                                    _replicateCount = 1
                                    For _rowCount = _firstBlockX To _lastBlockX
                                        _replicateCount = _replicateCount + 2
                                        _rowValues(_replicateCount) = ValueFormatter.FormatValue(.DFBeta(_sortOrder, _rowCount), _dfBetaFormat)
                                        _rowValues(_replicateCount + 1) = ValueFormatter.FormatBar(Abs(.DFBeta(_sortOrder, _rowCount)), _dataSet.DFBetaMinMax(_rowCount), 15)
                                    Next _rowCount
                                Case 9

                                    ' Without an observed category, columns 3 to 8 stay empty, but
                                    ' the row is still printed because type 9 sets _printsRow to
                                    ' 1.
                                    If .CI(0) > 0 Then
                                        _rowValues(3) = ValueFormatter.FormatValue(.Hat(_sortOrder), YFormat)
                                        _rowValues(4) = ValueFormatter.FormatBar(Abs(.Hat(_sortOrder)), _dataSet.HatMinMax, 15)
                                        _rowValues(5) = ValueFormatter.FormatValue(.DFC(_sortOrder), YFormat)
                                        _rowValues(6) = ValueFormatter.FormatBar(Abs(.DFC(_sortOrder)), _dataSet.DFCMinMax, 15)
                                        _rowValues(7) = ValueFormatter.FormatValue(.DFCBar(_sortOrder), YFormat)
                                        _rowValues(8) = ValueFormatter.FormatBar(Abs(.DFCBar(_sortOrder)), _dataSet.DFCBarMinMax, 15)
                                    End If

                                Case 10

                                    If .CI(0) > 0 Then
                                        _rowValues(3) = ValueFormatter.FormatValue(.Hat(_sortOrder), YFormat)
                                        _rowValues(4) = ValueFormatter.FormatBar(Abs(.Hat(_sortOrder)), _dataSet.HatMinMax, 15)
                                        _rowValues(5) = ValueFormatter.FormatValue(.DFDev(_sortOrder), YFormat)
                                        _rowValues(6) = ValueFormatter.FormatBar(Abs(.DFDev(_sortOrder)), _dataSet.DFDevMinMax, 15)
                                        _rowValues(7) = ValueFormatter.FormatValue(.DFChi2(_sortOrder), YFormat)
                                        _rowValues(8) = ValueFormatter.FormatBar(Abs(.DFChi2(_sortOrder)), _dataSet.DFChi2MinMax, 15)
                                    End If
                            End Select
                        End If
                        Select Case _dataSet.ModelType
                            Case 1, 4, 7, 8, 9, 10, 14
                                _printsRow = 1
                            Case 2, 5, 15
                                _printsRow = _isMisclassified
                            Case 3, 6, 16
                                ' Types 3, 6 and 16 print only observations whose YMissing is 1.
                                If .YMissing = 1 Then _printsRow = 1 Else _printsRow = 0
                        End Select
                    End With
                    If _printsRow = 1 Then
                        ' _linesOnPage is 0 before the first printed row and after any page-limit
                        ' reset, so BuildReport runs at those points.
                        If _linesOnPage = 0 Then
                            BuildReport()
                        End If
                        ' Column 1 is followed by DoubleFlag, columns 2 and 3 by 0, and columns 4
                        ' to 8 by DoubleFlag.
                        ReportPrinter.WriteRow(_rowValues(1), DoubleFlag, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), DoubleFlag, _rowValues(5), DoubleFlag, _rowValues(6), DoubleFlag, _rowValues(7), DoubleFlag, _rowValues(8), DoubleFlag, _report)
                        _linesOnPage = _linesOnPage + 1
                        ' Once CurrentPage reaches PageLimit, the counter resets after every row,
                        ' so BuildReport runs before each later row.
                        If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then _linesOnPage = 0
                    End If
                End If
            Next _obsIndex
            ' Section breaks are written once after the loop, even when no row was printed.
            ReportPrinter.WriteSectionBreaks(_report)
        End Sub

    End Class
End Namespace
