' Builds the factor-level statistics a chart layout needs from the filtered data rows, then sizes
' each model term from its letter code. ComputeStatistics reads each allowed record, counts
' observations, collects the distinct levels of every factor, sorts those levels, and derives
' cell, section and header counts plus stride tables from the level counts. ParseLevelCodes reads
' the LevelCounts array that ComputeStatistics fills, so it needs that method to have run first.
' Failures are reported by setting _errorMessage and returning early, not by throwing.
Namespace Reporting
Partial Friend NotInheritable Class ChartLayout

    Private Sub ComputeStatistics()
        NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(799803))
        '--- Initialize 
        Stage = 0
        _options.ObservationCount = 0
        ' These opposite extremes act as sentinels, so the first real value compared against them
        ' replaces both.
        ScatterBuilder.GrandMin = 1.0E+308
        ScatterBuilder.GrandMax = -1.0E+308

        Marks = New Integer(0) {}
        Cells = New Object(0, 0) {}
        LevelCounts = New Integer(10) {}
        ' IndexBase sets the second dimension of Dataset, which is the number of slots each factor
        ' has for its distinct values.
        IndexBase = 20
        Dataset = New Object(_options.FactorCount, IndexBase) {}
        CurrentLevels = New Integer(_options.FactorCount) {}
        Keys = New Integer(_options.FactorCount) {}
        ' Values uses slots 1 to FactorCount for text factors, then NumericCount numeric slots,
        ' and puts the Effects(Tally) variable in the last slot; slot 0 is unused. For example, 2
        ' factors and 1 numeric variable give Spacing 4.
        Spacing = _options.FactorCount + 1 + _options.NumericCount

        Values = New DataTypes.ValueType(Spacing) {}
        For _rowIndex = 1 To _options.FactorCount

            Values(_rowIndex).VarNo = _factors(_rowIndex).Var.VarNo
            Values(_rowIndex).InternalType = FENBEFEN.Enums._InternalType.Text

        Next _rowIndex
        For _rowIndex = 1 To _options.NumericCount

            Values(_rowIndex + _options.FactorCount).VarNo = Factors(_rowIndex).Var.VarNo
            Values(_rowIndex + _options.FactorCount).InternalType = FENBEFEN.Enums._InternalType.Numeric

        Next _rowIndex
        Values(Spacing).VarNo = Effects(Tally).Var.VarNo
        ColumnCount2 = 0

        Labels = New String(Spacing) {}
        For _rowIndex = 1 To Spacing
            Labels(_rowIndex) = Trim(CellWriter.GetVariableName(0, 0, 0, Values(_rowIndex).VarNo))
            ' ColumnCount2 ends as the largest VarNo, so Entries can be indexed directly by
            ' variable number, as the response read below does.
            If ColumnCount2 < Values(_rowIndex).VarNo Then
                ColumnCount2 = Values(_rowIndex).VarNo
            End If

        Next _rowIndex

        Entries = New Object(ColumnCount2) {}
        _options.ObservationCount = 0

        LevelCodes = New Integer(Tick) {}
        Means = New Double(Tick) {}
        For Axis = Grid To Tick
            ' Every 1000th row yields to the message loop and logs the row number, which keeps
            ' long scans responsive.
            If Axis Mod 1000 = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(Axis))
            End If

            If FilterEngine.IsRowAllowed(Axis) Then
                CellWriter.ReadRecord(Axis, Spacing, Values, Entries, Highlight)
                ' Only records read back with Highlight 0 are counted. Each one stores its
                ' response in Means, marks LevelCodes with 1, and passes its factor values to
                ' TableBuilder, which fills Dataset and LevelCounts.
                If Highlight = 0 Then
                    Means(Axis) = CDbl(Entries(Effects(Tally).Var.VarNo))
                    LevelCodes(Axis) = 1
                    _options.ObservationCount = _options.ObservationCount + 1
                    TableBuilder.UpdateVariableValues(_options.FactorCount, IndexBase, _factors, LevelCounts, Entries, Dataset)
                End If
            End If
        Next Axis
        RowCount = 0
        SectionCount = 1
        _options.CellCount = 1
        HeaderRows = 1
        LabelCount = 0
        Angle = 1
        ' CellCount multiplies the level counts and SectionCount multiplies level counts plus one,
        ' while Angle and HeaderRows do the same only over factors with Fixed > -1. For example,
        ' fixed factors with 3 and 4 levels give CellCount 12, SectionCount 20, HeaderRows 20,
        ' Angle 12, RowCount 4 and LabelCount 4.
        For LetterCode = 1 To _options.FactorCount
            _options.CellCount = _options.CellCount * LevelCounts(LetterCode)
            SectionCount = SectionCount * (LevelCounts(LetterCode) + 1)
            If _factors(LetterCode).Fixed > -1 Then
                LabelCount = LevelCounts(LetterCode)
                Angle = Angle * LevelCounts(LetterCode)
                HeaderRows = HeaderRows * (LevelCounts(LetterCode) + 1)
            End If
            If LevelCounts(LetterCode) > RowCount Then
                RowCount = LevelCounts(LetterCode)
            End If
        Next LetterCode
        ' With no counted rows, sets the no-data error and returns.
        If _options.ObservationCount < 1 Then
            _errorMessage = Names(17)
            Return
        End If
        Cells = New Object(_options.FactorCount, RowCount) {}
        For LetterCode = 1 To _options.FactorCount
            Label = LevelCounts(LetterCode)
            ' A factor with fewer than two levels stops the whole computation, and the error text
            ' carries that factor's number.
            If LevelCounts(LetterCode) < 2 Then
                _errorMessage = Names(72) & Format(LetterCode)
                Return
            End If
            If Label > 0 Then
                Dim parameters As Object()
                Dim copyBack As Boolean()
                Select Case _factors(LetterCode).Var.DataType
                    Case DataTypes.DataKind.Number, DataTypes.DataKind.Boolean
                        Items = New Object(Label) {}
                        Indexes = New Integer(Label) {}
                        For _rowIndex = 1 To Label
                            parameters = New Object(0) {}
                            parameters(0) = Dataset(LetterCode, _rowIndex)
                            copyBack = New Boolean(0) {}
                            copyBack(0) = True
                            ' The Strings function called here is chosen by a name looked up in
                            ' StringTable. copyBack lets any change the call makes to its ByRef
                            ' argument flow back into Dataset.
                            Items(_rowIndex) = Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(Nothing, GetType(Microsoft.VisualBasic.Strings), StringTable.GetString(488537), parameters, Nothing, Nothing, copyBack)
                            If copyBack(0) Then
                                Dataset(LetterCode, _rowIndex) = parameters(0)
                            End If
                        Next _rowIndex
                        ArraySorter.Sort(1, Label, Items, Indexes, DataTypes.DataKind.Number)
                    Case DataTypes.DataKind.Date2
                        Items = New Object(Label) {}
                        Indexes = New Integer(Label) {}
                        For _rowIndex = 1 To Label
                            If CellWriter.IsDateValue(Dataset(LetterCode, _rowIndex)) Then
                                ' Dates become OLE Automation doubles, so the same numeric sort
                                ' orders them chronologically.
                                Items(_rowIndex) = CDate(Dataset(LetterCode, _rowIndex)).ToOADate()
                            Else
                                parameters = New Object(0) {}
                                parameters(0) = Dataset(LetterCode, _rowIndex)
                                copyBack = New Boolean(0) {}
                                copyBack(0) = True
                                Items(_rowIndex) = Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(Nothing, GetType(Microsoft.VisualBasic.Strings), StringTable.GetString(488537), parameters, Nothing, Nothing, copyBack)
                                If copyBack(0) Then
                                    Dataset(LetterCode, _rowIndex) = parameters(0)
                                End If
                            End If
                        Next _rowIndex
                        ArraySorter.Sort(1, Label, Items, Indexes, DataTypes.DataKind.Number)
                End Select
                ' Cells receives the factor's levels in the sorted order that Indexes gives, and
                ' StoreLevels is then called on that ordered row.
                For _rowIndex = 1 To Label
                    Cells(LetterCode, _rowIndex) = Dataset(LetterCode, Indexes(_rowIndex))
                Next _rowIndex
                ColumnWriter.StoreLevels(LetterCode, Label, Cells, _factors(LetterCode).Var)
            End If
        Next LetterCode
        If _options.ObservationCount < 1 Then
            _errorMessage = Names(17)
            Return
        End If
        PlotValues = New Double(HeaderRows) {}
        Marks = New Integer(HeaderRows) {}
        ' Keys(k) becomes the product of the level counts of factors 1 to k-1, a mixed-radix
        ' stride, and Keys(1) goes down by each stride. For example, levels 3, 4 and 2 give
        ' Keys(2)=3, Keys(3)=12 and Keys(1)=-15.
        For Alignment = 2 To _options.FactorCount
            Keys(Alignment) = 1
            For Enabled = 1 To Alignment - 1
                Keys(Alignment) = Keys(Alignment) * LevelCounts(Enabled)
            Next Enabled
            Keys(1) = Keys(1) - Keys(Alignment)
        Next Alignment

        If _options.FactorCount > 1 Then
            For Alignment = 2 To _options.FactorCount
                ' For fixed factors, IndexMap uses levels plus one of the earlier fixed factors as
                ' strides. For example, fixed factors with 3 and 4 levels give IndexMap(2)=4.
                If _factors(Alignment).Fixed > -1 AndAlso LevelCounts(Alignment) > 0 Then
                    IndexMap(Alignment) = 1
                    For Enabled = 1 To Alignment - 1
                        If _factors(Enabled).Fixed > -1 Then
                            IndexMap(Alignment) = IndexMap(Alignment) * (LevelCounts(Enabled) + 1)
                        End If
                    Next Enabled
                End If
            Next Alignment
        End If
        Ends = New Integer(11) {}
        GroupIds = New Integer(11) {}
        Fraction = 0
        Amplitude = 0
    End Sub

    ''' <summary>
    ''' Each term label is a string of factor letters. Only labels without the StringTable(37189)
    ''' marker have their product recomputed here; other terms keep their earlier SizeByFactor
    ''' value, which is only clamped.
    ''' </summary>
    Private Sub ParseLevelCodes()
        NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(896419))

        For [End] = 1 To _options.TermCount
            If InStr(LabelTable([End], 0), StringTable.GetString(37189)) = 0 Then
                PointCount = Len(LabelTable([End], 0))
                LetterCode = 0
                _rowIndex = 1
                GroupSize = 1
                Do

                    LetterCode = LetterCode + 1
                    Caption = Mid(LabelTable([End], 0), LetterCode, 1)
                    If Caption = StringTable.GetString(37189) Then
                        _rowIndex = 0
                    ElseIf Caption = StringTable.GetString(36888) Then
                        _rowIndex = 1
                    Else

                        ' Asc minus 64 maps "A" to factor 1 and "B" to factor 2. With the default
                        ' offset of 1, term "AB" with 3 and 4 levels gives 2 × 3 = 6.
                        GroupSize = GroupSize * (LevelCounts(Asc(Caption) - 64) - _rowIndex)

                    End If

                Loop Until LetterCode = PointCount
                SizeByFactor([End]) = GroupSize

            End If

            ' A product that comes out negative is stored as 0, so SizeByFactor is never negative.
            If SizeByFactor([End]) < 0 Then
                SizeByFactor([End]) = 0
            End If

        Next [End]
    End Sub
End Class
End Namespace
