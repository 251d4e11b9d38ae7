' Builds box plots of the table's values grouped by the first factor, first appending a note to
' the panel and then showing each plot in its own form. A YMinMax range is filled from every
' non-missing value when Number122 is nonzero, and the same object is passed to every plot. Pass 0
' of the loop, which only runs when Number117 is 0, plots all columns together by row group and
' column. Each later pass plots one column by row group alone. Both paths gather the non-missing
' cells into 1-based arrays, hand them to ReportWriter4 to render, then call ShowPlotForm with
' settings read from Entries.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder9

        ' ********************************************************************************
        ' Subroutine Declaration
        Private Sub BuildFactorBoxPlots()

            Number85 = 0

            'If Multiple Layout Factor Levels encountered
            If (Number110 > 1) Then
                ' Sets the last pass of the loop below. For example, when Number110 is 1 and
                ' _dimensions(2) is 3, the loop runs passes 0, 1, 2 and 3, so there is one
                ' combined pass plus one pass per column.
                Number84 = Number110
            Else
                Number84 = _dimensions(2)
            End If

            ' Variable Declaration
            Dim YMinMax As New BoxPlotRendering.BoxPlotInStructure
            Dim ColName() As String
            Dim RowName() As String
            Dim RowFactNum() As Integer
            Dim ColFactNum() As Integer
            Dim Value() As Double
            Dim Temp As String
            Dim LocalFrm As FENBEFEN.PanelFrm

            'Define LocalForm
            LocalFrm = _panel

            With LocalFrm

                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1069852))

            End With

            ' These counters are reset here because both ShowPlotForm calls receive them, one for
            ' the single-factor form and one for the multiple-factor form.
            Number78 = 0
            Number79 = 0
            Number31 = 2

            If (Number122 <> 0) Then
                YMinMax.YMinMax.Init = 1
                ' Min starts at the top of the range and Max at the bottom, so the first
                ' non-missing value replaces both. If every cell is missing, Min stays above Max.
                YMinMax.YMinMax.Min = 1.7E+308
                YMinMax.YMinMax.Max = -1.7E+308

                For Number64 = 1 To _rowCount
                    For Number93 = 1 To _dimensions(2)
                        _cellValue = _values(Number93, Number64)
                        If (_cellValue <> -1.7E+308) Then

                            If (_cellValue < YMinMax.YMinMax.Min) Then
                                YMinMax.YMinMax.Min = _cellValue
                            End If

                            If (_cellValue > YMinMax.YMinMax.Max) Then
                                YMinMax.YMinMax.Max = _cellValue
                            End If

                        End If
                    Next Number93
                Next Number64
            End If

            For Number83 = 0 To Number84
                Text08 = _baseName
                Text09 = ColumnWriter.FormatFactor(_factors(1), Number112, 0)

                Number27 = _dimensions(2)
                _totalCells = _rowCount * _dimensions(2)
                ' When Number117 is nonzero, pass 0 matches neither branch and draws nothing.
                If (Number83 = 0) And (Number117 = 0) Then

                    Number119 = 43
                    Number120 = 44
                    ' Sized for the worst case where no cell is missing. For example, 3 rows times
                    ' 4 columns gives _totalCells 12, so the upper bound is 12 and index 0 is left
                    ' unused.
                    ReDim Value(_totalCells)
                    ReDim RowFactNum(_totalCells)
                    ReDim ColFactNum(_totalCells)
                    ReDim ColName(_dimensions(1))
                    ReDim RowName(_dimensions(2))

                    For Number26 = 1 To _dimensions(1)
                        ColName(Number26) = _labels(1, Number26)
                    Next

                    For Number24 = 1 To _dimensions(2)
                        RowName(Number24) = _labels(2, Number24)
                    Next

                    Text07 = Text16
                    'Load Data array containing non-missing values
                    Number63 = 0
                    For Number64 = 1 To _rowCount

                        ' Gives the row's group number for factor 1, searched among the
                        ' _dimensions(1) levels. It is looked up once per row and shared by every
                        ' column of that row.
                        Indices06(1) = TableBuilder.FindValue(_cells(Number64), _dimensions(1), 1, _factors(1).Var.DataType, Grid04)

                        For Number93 = 1 To _dimensions(2)

                            _cellValue = _values(Number93, Number64)

                            If (_cellValue <> -1.7E+308) Then

                                ' Number63 ends as the count of stored values and is passed on as
                                ' the number of points to plot.
                                Number63 = Number63 + 1
                                Value(Number63) = _cellValue
                                RowFactNum(Number63) = Indices06(1)
                                ColFactNum(Number63) = Number93

                            End If
                        Next Number93
                    Next Number64

                    'Call box plot graphics routine
                    ReportWriter4.BoxPlotByGroups(Number63, _dimensions(1), _dimensions(2), Value, RowFactNum, ColFactNum, ColName, RowName, Text09, Text08, Text07, StringTable.GetString(1069883) + Text08 + StringTable.GetString(560761) + Text07, "", YMinMax)

                    ' Entries 43 and 44 supply the combined plot's form settings. The second value
                    ' is converted with CInt, so it must hold a whole number.
                    ReportWriter4.ShowPlotForm(FENBEFEN.Enums._FormType.BoxPlotMultiple,
                        ReportWriter4.FormOption.Graph,
                        Number63,
                        YMinMax,
                        Number79, Labels11,
                        Entries(Number119).ParagraphValues(0),
                        CInt(Entries(Number120).ParagraphValues(0)),
                        _panel,
                        True)

                ElseIf (Number83 <> 0) Then

                    Number119 = 45
                    Number120 = 46
                    ReDim Value(_rowCount)
                    ReDim RowFactNum(_rowCount)
                    ReDim ColName(_dimensions(1))

                    For Number26 = 1 To _dimensions(1)
                        ColName(Number26) = _labels(1, Number26)
                    Next

                    'Load Data array containing non-missing values
                    Number63 = 0
                    For Number64 = 1 To _rowCount

                        Indices06(1) = TableBuilder.FindValue(_cells(Number64), _dimensions(1), 1, _factors(1).Var.DataType, Grid04)

                        For Number93 = 1 To _dimensions(2)

                            ' Only the column matching the current pass is kept, so each later
                            ' pass plots that one column's values by row group.
                            If (Number83 = 0) Or (Number93 = Number83) Then

                                _cellValue = _values(Number93, Number64)

                                If (_cellValue <> -1.7E+308) Then

                                    Number63 = Number63 + 1
                                    Value(Number63) = _cellValue
                                    RowFactNum(Number63) = Indices06(1)

                                End If

                            End If

                        Next Number93
                    Next Number64

                    ' The title uses the base name when Number117 is 1, and otherwise the label of
                    ' the current column.
                    If (Number117 = 1) Then
                        Temp = StringTable.GetString(1069883) + Text08
                    Else
                        Temp = StringTable.GetString(1069910) + _labels(2, Number83)
                    End If

                    ReportWriter4.BoxPlotSingleFactor(Number63, _dimensions(1), Value, RowFactNum, ColName, Text09, Text08, Temp, YMinMax)

                    ' Entries 45 and 46 supply the settings for the single-column form, in the
                    ' same way the combined pass uses entries 43 and 44.
                    ReportWriter4.ShowPlotForm(FENBEFEN.Enums._FormType.BoxPlotSingle,
                        ReportWriter4.FormOption.Graph,
                        Number63,
                        YMinMax,
                        Number78, Labels10,
                        Entries(Number119).ParagraphValues(0),
                        CInt(Entries(Number120).ParagraphValues(0)),
                        _panel,
                        True)

                End If
            Next

        End Sub

    End Class
End Namespace
