Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder9

    Private Sub BuildLevelBoxPlots()

        Dim box As BoxPlotRendering.BoxPlotInStructure

        Dim vnames(), vnames2() As String
        Dim vrowlabel(), vcollabel() As Integer
        Dim vdata() As Double
        Dim vgnames() As String
        Dim vglabel() As Integer
        Dim vtitle As String
        Dim vgdata() As Double

        ' Number84 is the last per-level pass, not a count of plots; pass 0 comes on top.
        If Number110 > 1 Then
            Number84 = Number110
        Else
            Number84 = _dimensions(2)
        End If

        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1069939))

        Number80 = 0
        Number81 = 0
        Number31 = 2

        ' The shared Y range is worked out only when Number123 is non-zero; otherwise box.YMinMax
        ' is left as it is. Min and Max start at opposite extremes so the first kept value sets
        ' both; if no value is kept they stay at those extremes.
        If Number123 Then
            box.YMinMax.Init = 1
            box.YMinMax.Min = 1.7E+308
            box.YMinMax.Max = -1.7E+308
            For Number64 = 1 To _rowCount
                Indices06(1) = TableBuilder.FindValue(_cells(Number64), _dimensions(1), 1, _factors(1).Var.DataType, Grid04)
                Indices06(2) = 0
                TableBuilder.ComputeWeightedSum(2, Indices06, Indices07, Number62)
                For Number93 = 1 To _dimensions(2)
                    _cellValue = _values(Number93, Number64)
                    ' Cells equal to -1.7E+308 are skipped here and in both data loops, so the
                    ' range and the plotted sets are built from the same cells.
                    If _cellValue <> -1.7E+308 Then
                        ' This subtracts the same Samples05 entry as the data loops, so the range
                        ' is in the same units as the plotted values.
                        _cellValue -= Samples05(Number62)
                        If _cellValue < box.YMinMax.Min Then box.YMinMax.Min = _cellValue
                        If _cellValue > box.YMinMax.Max Then box.YMinMax.Max = _cellValue
                    End If
                Next
            Next
        End If

        ' Pass 0 builds the combined plot and passes 1 to Number84 build one plot each, taking
        ' only column Number83. When Number117 is non-zero, pass 0 shows nothing.
        For Number83 = 0 To Number84

            Text08 = StringTable.GetString(57007)
            Text09 = ColumnWriter.FormatFactor(_factors(1), Number112, 0)
            Number27 = _dimensions(2)
            _totalCells = _rowCount * _dimensions(2)

            If Number83 = 0 And Number117 = 0 Then
                ' The combined plot reads its form settings from Entries 53 and 54; per-level
                ' plots use 55 and 56.
                Number119 = 53
                Number120 = 54
                ' The arrays are filled from index 1 and Number63 counts the values kept. For
                ' example, 10 rows by 3 columns gives slots 1 to 30, enough for every cell even
                ' when none is skipped.
                ReDim vdata(_totalCells), vrowlabel(_totalCells), vcollabel(_totalCells)
                ReDim vnames(_dimensions(1)), vnames2(_dimensions(2))
                For Number26 = 1 To _dimensions(1)
                    vnames(Number26) = _labels(1, Number26)
                Next
                For Number24 = 1 To _dimensions(2)
                    vnames2(Number24) = _labels(2, Number24)
                Next
                Text07 = Text16
                Number63 = 0
                For Number64 = 1 To _rowCount
                    Indices06(1) = TableBuilder.FindValue(_cells(Number64), _dimensions(1), 1, _factors(1).Var.DataType, Grid04)
                    Indices06(2) = 0
                    TableBuilder.ComputeWeightedSum(2, Indices06, Indices07, Number62)
                    For Number93 = 1 To _dimensions(2)
                        _cellValue = _values(Number93, Number64)
                        If _cellValue <> -1.7E+308 Then
                            Number63 += 1
                            vdata(Number63) = _cellValue - Samples05(Number62)
                            vrowlabel(Number63) = Indices06(1)
                            vcollabel(Number63) = Number93
                        End If
                    Next
                Next

                ReportWriter4.CreateDataSet(Number63, _dimensions(1), _dimensions(2), vdata, vrowlabel, vcollabel, vnames, vnames2, Text09, Text08, Text07, StringTable.GetString(1069978) + Text07, "", box)
                ReportWriter4.ShowPlotForm(FENBEFEN.Enums._FormType.BoxPlotMulti, ReportWriter4.FormOption.Show, Number63, box, Number81, Labels13, Entries(Number119).ParagraphValues(0), CInt(Entries(Number120).ParagraphValues(0)), _panel, True)

            ElseIf Number83 <> 0 Then

                Number119 = 55
                Number120 = 56
                ' Each row adds at most one value, from column Number83, so _rowCount slots are
                ' enough.
                ReDim vgdata(_rowCount), vglabel(_rowCount)
                ReDim vgnames(_dimensions(1))
                For Number26 = 1 To _dimensions(1)
                    vgnames(Number26) = _labels(1, Number26)
                Next

                Number63 = 0

                For Number64 = 1 To _rowCount
                    Indices06(1) = TableBuilder.FindValue(_cells(Number64), _dimensions(1), 1, _factors(1).Var.DataType, Grid04)
                    Indices06(2) = 0
                    TableBuilder.ComputeWeightedSum(2, Indices06, Indices07, Number62)
                    For Number93 = 1 To _dimensions(2)
                        If Number83 = 0 Or Number93 = Number83 Then
                            _cellValue = _values(Number93, Number64)

                            If _cellValue <> -1.7E+308 Then
                                Number63 += 1
                                vgdata(Number63) = _cellValue - Samples05(Number62)
                                vglabel(Number63) = Indices06(1)
                            End If
                        End If

                    Next
                Next

                ' When Number117 is 1 the title uses _baseName instead of the level label.
                If Number117 = 1 Then
                    vtitle = StringTable.GetString(1067918) + _baseName
                Else
                    vtitle = StringTable.GetString(1070021) + _labels(2, Number83)
                End If

                ReportWriter4.CreateGroupDataSet(Number63, _dimensions(1), vgdata, vglabel, vgnames, Text09, Text08, vtitle, box)
                ReportWriter4.ShowPlotForm(FENBEFEN.Enums._FormType.BoxPlot, ReportWriter4.FormOption.Show, Number63, box, Number80, Labels12, Entries(Number119).ParagraphValues(0), CInt(Entries(Number120).ParagraphValues(0)), _panel, True)
            End If
        Next

    End Sub


End Class
End Namespace
