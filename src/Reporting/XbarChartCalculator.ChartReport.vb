' Writes the chart part of the report, starting with two notes. When Priority is 2, it draws each
' chart the parameters enable, builds histograms of the subgroups' raw data (pooled or one per
' segment) and writes a picture section for the charts. It then walks each bin, writing either the
' text report and notes (Priority 1) or a per-bin picture section and exception rows (Priority 2),
' and finally reserves section slots. The loop counters _rowIndex, _segmentIndex and _rawIndex are
' class fields, so the methods called inside the loops can see their current values. Captions are
' built the same way throughout: a row range when InputType is 1, otherwise Title, with a stage
' number added when StageType is 1.
Namespace Reporting
Partial Friend NotInheritable Class XbarChartCalculator

    Private Sub WriteChartReport()
        Dim k As Integer
        Dim ChartEndLabel As String
        Dim nArray() As Double
        Dim BoundLab() As String
        ' The page break flag is cleared before any section is written, so output starts without a
        ' pending break.
        ReportSettings.PageLayout.PageBreakFlag = 0
        NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(33))
        NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(46))

        ' Only Priority 2 draws charts here; Priority 1 writes text sections in the bin loop
        ' below.
        If Priority = 2 Then
            If _parameters.ShowXBARplot Then
                ' Quality is set to 1 before each control chart and to 2 before the histogram, so
                ' every drawing call sees the value meant for it.
                Quality = 1
                DrawXbarPlot()
            End If
            If _parameters.ShowEwmaXbar Then
                Quality = 1
                BuildEwmaChart()
            End If
            If _parameters.ShowMA Then
                Quality = 1
                BuildMovingAverageChart()
            End If
            If _parameters.showCusum Then
                Quality = 1
                PlotCusumChart()
            End If
            If _parameters.ShowRplot Then
                Quality = 1
                DrawRangeChart()
            End If
            If _parameters.ShowEwmaR Then
                Quality = 1
                DrawEwmaChart()
            End If
            If _parameters.ShowHistogram Then
                Quality = 2
                ChartEndLabel = ""
                ' The spec-limit caption is built only when result row 203 is nonzero. Each
                ' enabled limit adds the separator string and its value, so with lower and upper
                ' limits set and no target the label holds two separator-value pairs.
                If _resultRows(203).Values(0) <> 0 Then
                    If _parameters.LowerSpecFlag Then
                        ChartEndLabel = ChartEndLabel & StringTable.GetString(50054) & _parameters.LowerSpec.ToString
                    End If
                    If _parameters.TargetFlag Then
                        ChartEndLabel = ChartEndLabel & StringTable.GetString(50054) & _parameters.Target.ToString
                    End If
                    If _parameters.UpperSpecFlag Then
                        ChartEndLabel = ChartEndLabel & StringTable.GetString(50054) & _parameters.UpperSpec.ToString
                    End If
                End If

                ' With zero or one segment all data go into one histogram; with more segments each
                ' segment gets its own histogram and caption.
                Select Case _parameters.CalcRows.NumSegments
                    Case 0, 1
                        ' The buffer is sized for the largest possible count and filled from index
                        ' 1, leaving index 0 unused.
                        ReDim nArray(_parameters.NumVars * _parameters.obscount)
                        k = 0
                        For _segmentIndex = 1 To _parameters.obscount
                            ' Only subgroups with a positive segment number are pooled; subgroups
                            ' with a segment of zero or less are left out.
                            If XbarPoints(_segmentIndex).Segment > 0 Then
                                For _rawIndex = 1 To XbarPoints(_segmentIndex).NumRawData
                                    k = k + 1
                                    nArray(k) = XbarPoints(_segmentIndex).RawData(_rawIndex)
                                Next
                            End If
                        Next _segmentIndex
                        ' Trimming to k makes the upper bound equal the number of values. For
                        ' example, two kept subgroups of 5 raw values each give k = 10 and
                        ' nArray(0 To 10).
                        ReDim Preserve nArray(k)
                        PlotRenderer.CreateHistogram(ChartEndLabel, _resultRows(20).Values(0), CInt(_resultRows(21).Values(0)), _resultRows(20).Count, Faces(2), Labels, k, nArray, StringTable.GetString(39112), StringTable.GetString(199037), _panel)

                    Case Else
                        For _rowIndex = 1 To _parameters.CalcRows.NumSegments
                            ' The buffer is rebuilt for each segment, so no values carry over from
                            ' the previous one.
                            ReDim nArray(_parameters.NumVars * _parameters.obscount)

                            If _parameters.InputType = 1 Then
                                If _parameters.CalcRows.RowKeepMethod = 0 Then
                                    Description = StringTable.GetString(987166) & CStr(_parameters.CalcRows.rFirst(_rowIndex)) & StringTable.GetString(920361) & CStr(_parameters.CalcRows.RLast(_rowIndex))
                                Else
                                    Description = StringTable.GetString(987166) & CStr(_parameters.CalcRows.rFirst(_rowIndex)) & StringTable.GetString(920361) & CStr(_parameters.CalcRows.RLast(_rowIndex)) & Title
                                End If
                            Else
                                If _parameters.StageType = 1 Then
                                    Description = Title & StringTable.GetString(920774) & CStr(_rowIndex)
                                Else : Description = Title
                                End If
                            End If
                            k = 0
                            For _segmentIndex = 1 To _parameters.obscount
                                ' A subgroup goes into this histogram only when its Segment equals
                                ' the current segment number.
                                If XbarPoints(_segmentIndex).Segment = _rowIndex Then
                                    For _rawIndex = 1 To XbarPoints(_segmentIndex).NumRawData
                                        k = k + 1
                                        nArray(k) = XbarPoints(_segmentIndex).RawData(_rawIndex)
                                    Next _rawIndex
                                End If
                            Next _segmentIndex
                            ReDim Preserve nArray(k)
                            ' Per-segment histograms add the segment's Description to the title;
                            ' the pooled case uses the bare title.
                            PlotRenderer.CreateHistogram(ChartEndLabel, _resultRows(20).Values(0), CInt(_resultRows(21).Values(0)), _resultRows(20).Count, Faces(2), Labels, k, nArray, StringTable.GetString(39112) & Description, StringTable.GetString(199037), _panel)
                        Next _rowIndex
                End Select
            End If

            ' Quality returns to 1 after the histograms, before the chart picture section.
            Quality = 1
            If Faces(1) > 0 Then
                NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(138))
                HeadKind.PictureSizeFlag = 1

                If _parameters.InputType = 1 Then
                    If _parameters.CalcRows.RowKeepMethod = 0 Then
                        ' Unlike the per-segment captions, this label uses the overall ChartRows
                        ' range rather than one segment's rows.
                        _chartLabel = StringTable.GetString(987166) & CStr(_parameters.ChartRows.First) & StringTable.GetString(920361) & CStr(_parameters.ChartRows.Last)
                    Else
                        _chartLabel = StringTable.GetString(987166) & CStr(_parameters.ChartRows.First) & StringTable.GetString(920361) & CStr(_parameters.ChartRows.Last) & Title
                    End If
                Else : _chartLabel = Title
                End If

                ' FirstSectionTitle is set to 1 again before each WritePictureSection call that writes
                ' a heading.
                HeadKind.FirstSectionTitle = 1

                ' Faces(1) gives the number of pictures, and Keys supplies their labels.
                ReportPrinter.WritePictureSection(Faces(1), _messages(129) & _chartLabel, 129, 130, 7, Keys, Sampling, _messages, _rulers, SectionList, HeadKind)

            End If
        End If

        ' E.	PLOTS BEGUN NEXT SECTION
        For _rowIndex = 1 To Bins
            If Priority = 1 Then
                If _parameters.InputType = 1 Then
                    If _parameters.CalcRows.RowKeepMethod = 0 Then
                        Description = StringTable.GetString(987166) & CStr(_parameters.CalcRows.rFirst(_rowIndex)) & StringTable.GetString(920361) & CStr(_parameters.CalcRows.RLast(_rowIndex))
                    Else
                        Description = StringTable.GetString(987166) & CStr(_parameters.CalcRows.rFirst(_rowIndex)) & StringTable.GetString(920361) & CStr(_parameters.CalcRows.RLast(_rowIndex)) & Title
                    End If
                Else
                    If _parameters.StageType = 1 Then
                        Description = Title & StringTable.GetString(920774) & CStr(_rowIndex)
                    Else : Description = Title
                    End If
                End If

                ' The statistics report and the capability notes are each written only when their
                ' switch is nonzero.
                If Extent <> 0 Then
                    BuildReport()
                End If

                If _parameters.showCap <> 0 Then
                    FillNotesReport()
                End If
            End If

            ' Quality is set to 2 on every pass, whatever the Priority.
            Quality = 2
            If Priority = 2 Then
                If _parameters.InputType = 1 Then
                    If _parameters.CalcRows.RowKeepMethod = 0 Then
                        Description = StringTable.GetString(987166) & CStr(_parameters.CalcRows.rFirst(_rowIndex)) & StringTable.GetString(920361) & CStr(_parameters.CalcRows.RLast(_rowIndex))
                    Else
                        Description = StringTable.GetString(987166) & CStr(_parameters.CalcRows.rFirst(_rowIndex)) & StringTable.GetString(920361) & CStr(_parameters.CalcRows.RLast(_rowIndex)) & Title
                    End If
                Else
                    If _parameters.StageType = 1 Then
                        Description = Title & StringTable.GetString(920774) & CStr(_rowIndex)
                    Else : Description = Title
                    End If
                End If

                If Faces(2) > 0 Then
                    NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(138))
                    HeadKind.PictureSizeFlag = 1

                    ' BoundLab carries one label, at index 1, which matches the count of 1 passed
                    ' to WritePictureSection below.
                    ReDim BoundLab(1)
                    ' A bin gets a picture only when its number is within Faces(2); for example,
                    ' with Faces(2) = 2, bin 3 is skipped.
                    If Faces(2) >= _rowIndex Then
                        BoundLab(1) = Labels(_rowIndex)

                        HeadKind.FirstSectionTitle = 1

                        ReportPrinter.WritePictureSection(1, _messages(131) & Description, 131, 132, 7, BoundLab, Sampling, _messages, _rulers, SectionList, HeadKind)

                    End If
                End If

                ' Exception rows are written only when Span is nonzero, after that bin's picture.
                If Span <> 0 Then
                    WriteExceptionRows()
                End If
            End If
        Next _rowIndex

        ' Slots are reserved once, after every bin has been processed.
        ReportPrinter.ReserveSectionSlots(Partition, Sampling, SectionList, _messages)

    End Sub

End Class
End Namespace
