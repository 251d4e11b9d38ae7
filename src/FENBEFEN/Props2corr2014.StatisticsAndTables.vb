' Computes and validates the per-group sample counts and two proportions for a two-group
' comparison, then renders the results as report matrices. ComputeStatistics must run first: it
' fills _calcState, or sets _crossTab.ErrorFlag and stops at the first failed check.
' BuildPrimaryTable and BuildTableSection then read those _calcState values into
' MatrixPrinter.MatrixSource objects and print them to _document. Both table builders add the same
' sample-size footer whenever AliasDefn is positive.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class Props2corr2014

    ''' <summary>
    ''' Reads the four cell counts from InputRecord and adjusts them by AliasDefn. It copies them
    ''' into Summary, checks them, then reads and checks the two proportions from _dataRows. Any
    ''' failed check sets a message and ErrorFlag = 1 and returns early, so later fields keep their
    ''' previous values.
    ''' </summary>
    Private Sub ComputeStatistics()
        _calcState.vSampleFreq1 = _calcState.InputRecord.Count11
        _calcState.vSampleFreq2 = _calcState.InputRecord.Count21
        _calcState.vSampleProp1 = _calcState.InputRecord.Count12
        _calcState.vSampleProp2 = _calcState.InputRecord.Count22
        ' AliasDefn 1 puts vSamplesize only into zero cells. AliasDefn 2 adds vSamplesize to every
        ' cell. Example with vSamplesize = 0.5 and counts 0 and 3: case 1 gives 0.5 and 3, while
        ' case 2 gives 0.5 and 3.5. Any other value leaves the counts unchanged.
        Select Case _calcState.AliasDefn
            Case 1
                If _calcState.vSampleFreq1 = 0 Then _calcState.vSampleFreq1 = _calcState.vSamplesize
                If _calcState.vSampleProp1 = 0 Then _calcState.vSampleProp1 = _calcState.vSamplesize
                If _calcState.vSampleFreq2 = 0 Then _calcState.vSampleFreq2 = _calcState.vSamplesize
                If _calcState.vSampleProp2 = 0 Then _calcState.vSampleProp2 = _calcState.vSamplesize
            Case 2
                _calcState.vSampleFreq1 = _calcState.vSampleFreq1 + _calcState.vSamplesize
                _calcState.vSampleProp1 = _calcState.vSampleProp1 + _calcState.vSamplesize
                _calcState.vSampleFreq2 = _calcState.vSampleFreq2 + _calcState.vSamplesize
                _calcState.vSampleProp2 = _calcState.vSampleProp2 + _calcState.vSamplesize
        End Select

        ' Summary gets the adjusted counts before validation, so it holds them even when a check
        ' below rejects the input.
        With _calcState.Summary
            .vSampleFreq1 = _calcState.vSampleFreq1
            .vSampleProp1 = _calcState.vSampleProp1
            .vSampleFreq2 = _calcState.vSampleFreq2
            .vSampleProp2 = _calcState.vSampleProp2
        End With

        If _calcState.vSampleFreq1 < 0 Or _calcState.vSampleFreq2 < 0 Or _calcState.vSampleProp1 < 0 Or _calcState.vSampleProp2 < 0 Then
            _crossTab.FormError = StringTable.GetString(844589)
            _crossTab.ErrorFlag = 1
            Exit Sub
        End If
        ' Each group needs a combined count of at least 1. For example, Freq1 = 0 and Prop1 = 0
        ' fail here even though neither count is negative.
        If _calcState.vSampleFreq1 + _calcState.vSampleProp1 < 1 Or _calcState.vSampleFreq2 + _calcState.vSampleProp2 < 1 Then
            _crossTab.FormError = StringTable.GetString(1186751)
            _crossTab.ErrorFlag = 1
            Exit Sub
        End If
        With _calcState.Summary
            ' The row 5 entry is read as a percentage and turned into its complement. For example,
            ' 95 gives 1 - 0.95 = 0.05. This value is stored on Summary, while the row 6 value
            ' below stays on _calcState.
            .vSampleMean1 = 1 - MathHelper.XVal(_dataRows(5).ParagraphValues(0)) / 100
        End With

        _calcState.vSampleMean2 = MathHelper.XVal(_dataRows(6).ParagraphValues(0))

        ' Both proportions must lie strictly between 0 and 1. Values of exactly 0 or 1 are
        ' rejected along with anything outside that range.
        If (_calcState.Summary.vSampleMean1 <= 0 Or _calcState.Summary.vSampleMean1 >= 1) Or (_calcState.vSampleMean2 <= 0 Or _calcState.vSampleMean2 >= 1) Then
            _crossTab.FormError = StringTable.GetString(1005754)
            _crossTab.ErrorFlag = 1
            Exit Sub
        End If
        ' XValStr shows vSampleMean2 as a percentage, for example 0.2 becomes 100 * 0.2 = 20,
        ' followed by a suffix. YValBStr formats the raw proportion.
        _calcState.XValStr = Format(100 * _calcState.vSampleMean2, "") + StringTable.GetString(29085)
        _calcState.YValBStr = ValueFormatter.FormatValue(_calcState.vSampleMean2, StringTable.GetString(180486))

    End Sub
    ''' <summary>
    ''' Builds a single 3-by-3 matrix. The rows are the two groups plus a third labelled row, and
    ''' WriteStatistics fills the cells. The matrix is printed only when the row 207 flag is true.
    ''' </summary>
    Private Sub BuildPrimaryTable()
        Dim RowLabelOptions As New MatrixPrinter.MatrixSource
        With RowLabelOptions
            .ConfigureEmphasis(True, True)
            .SectionTitle2 = StringTable.GetString(730673)
            .SectionTreeTitleAdd2 = _crossTab.SectionAddLong
            .HeaderStyle = _crossTab.Bp(1).ValueLabels
            .ColumnJustify = _crossTab.ColumnJustifyType
            .ColumnWidthMode = _crossTab.ColumnWidthType
            .CustomColumnWidthText = _crossTab.CustomColumnWidthString

            .HeaderFlag = 1
            .DoubleSpaced = False
            .ShowTotal = False

            .CornerLabel = _calcState.SpecifiedNames
            .ColumnHeading2 = _calcState.UserSpecifiedNames

            ' Allocate sets the sizes used by the 1-based RowHeadings, ColumnLabels and Tables
            ' indexes below. Slot 0 is not used.
            .Allocate(1, 3, 3)

            .RowHeadings(1) = _calcState.GroupVar1Unquoted
            .RowHeadings(2) = _calcState.GroupVar2Unquoted
            .RowHeadings(3) = StringTable.GetString(553682)

            .ColumnLabels(1) = _calcState.TempRowVarName & StringTable.GetString(915130)
            .ColumnLabels(2) = _calcState.TempColVarName & StringTable.GetString(915130)
            .ColumnLabels(3) = StringTable.GetString(927845)

            WriteStatistics(.Tables(1).Cells)

            ' The two fixed footers report each group's critical value against ComparisonValue.
            ' The footer array is 1-based, so ReDim .Footers(2) gives slots 1 and 2.
            .FooterCount = 2
            ReDim .Footers(2)
            .Footers(1) = StringTable.GetString(1193871) & _calcState.GroupVar1.ToString & StringTable.GetString(233980) & _calcState.ComparisonValue.ToString & StringTable.GetString(953768) & ValueFormatter.FormatValue(_calcState.PropCriticalValue, _calcState.ValueFormat)
            .Footers(2) = StringTable.GetString(1193884) & _calcState.GroupVar2.ToString & StringTable.GetString(233980) & _calcState.ComparisonValue.ToString & StringTable.GetString(953768) & ValueFormatter.FormatValue(_calcState.Prop2CriticalValue, _calcState.ValueFormat)

            If _calcState.AliasDefn > 0 Then
                .FooterCount = .FooterCount + 1
                ' ReDim Preserve keeps the two footers already written while adding the slot for
                ' the sample-size note.
                ReDim Preserve .Footers(.FooterCount)
                Select Case _calcState.AliasDefn
                    Case 1
                        ' Case 1 and case 2 share the same prefix and count but end with different
                        ' text. This matches the zero-fill versus add-to-all adjustment made in
                        ' ComputeStatistics.
                        .Footers(.FooterCount) = StringTable.GetString(1187018) & ValueFormatter.FormatCount(CStr(_calcState.vSamplesize), False) & StringTable.GetString(1187087)
                    Case 2
                        .Footers(.FooterCount) = StringTable.GetString(1187018) & ValueFormatter.FormatCount(CStr(_calcState.vSamplesize), False) & StringTable.GetString(1187136)
                End Select
            End If

            If CBool(_dataRows(207).ParagraphValues(0)) Then MatrixPrinter.PrintMatrixData(RowLabelOptions, _document)
        End With
    End Sub
    ''' <summary>
    ''' count chooses both the section title and the routine that fills the 2-by-2 table. Values 0
    ''' through 3 are handled. Any other value leaves the title and the cells unset but still prints
    ''' the matrix.
    ''' </summary>
    Private Sub BuildTableSection(ByVal count As Integer)
        Dim cluster As New MatrixPrinter.MatrixSource
        With cluster
            .ConfigureEmphasis(True, True)
            Select Case count
                Case 0
                    .SectionTitle2 = StringTable.GetString(674290)
                Case 1
                    .SectionTitle2 = StringTable.GetString(674315)
                Case 2
                    .SectionTitle2 = StringTable.GetString(674358)
                Case 3
                    .SectionTitle2 = StringTable.GetString(674625)
            End Select

            .SectionTreeTitleAdd2 = _crossTab.SectionAddLong
            .HeaderStyle = _crossTab.Bp(1).ValueLabels
            .ColumnJustify = _crossTab.ColumnJustifyType
            .ColumnWidthMode = _crossTab.ColumnWidthType
            .CustomColumnWidthText = _crossTab.CustomColumnWidthString
            ' Unlike the primary table, the header flag here comes from
            ' _crossTab.SplitColumnHeadings instead of being fixed at 1.
            .HeaderFlag = _crossTab.SplitColumnHeadings
            .DoubleSpaced = False

            .CornerLabel = _calcState.SpecifiedNames
            .ColumnHeading2 = _calcState.UserSpecifiedNames

            .Allocate(1, 2, 2)

            .RowHeadings(1) = _calcState.GroupVar1Unquoted
            .RowHeadings(2) = _calcState.GroupVar2Unquoted
            .ColumnLabels(1) = _calcState.TempRowVarName
            .ColumnLabels(2) = _calcState.TempColVarName

            With .Tables(1)
                ' Each fill routine receives the cells, the grand total and both margin arrays,
                ' plus the same True argument.
                Select Case count
                    Case 0
                        ReadStatistics(.Cells, .GrandTotal, .RowTotals, .ColumnTotals, True)
                    Case 1
                        FillCombinedTable(.Cells, .GrandTotal, .RowTotals, .ColumnTotals, True)
                    Case 2
                        FillMarginalTable(.Cells, .GrandTotal, .RowTotals, .ColumnTotals, True)
                    Case 3
                        FillPercentTable(.Cells, .GrandTotal, .RowTotals, .ColumnTotals, True)
                End Select
            End With

            ' Only the sample-size footer is added, so FooterCount stays at 0 when AliasDefn is
            ' not positive.
            If _calcState.AliasDefn > 0 Then
                .FooterCount = 1
                ReDim .Footers(.FooterCount)
                Select Case _calcState.AliasDefn
                    Case 1
                        .Footers(1) = StringTable.GetString(1187018) & ValueFormatter.FormatCount(CStr(_calcState.vSamplesize), False) & StringTable.GetString(1187087)
                    Case 2
                        .Footers(1) = StringTable.GetString(1187018) & ValueFormatter.FormatCount(CStr(_calcState.vSamplesize), False) & StringTable.GetString(1187136)
                End Select
            End If
        End With
        ' This matrix is printed unconditionally, unlike the primary table, which depends on the
        ' row 207 flag.
        MatrixPrinter.PrintMatrixData(cluster, _document)
    End Sub
End Class
End Namespace
