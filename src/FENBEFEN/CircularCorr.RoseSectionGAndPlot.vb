' Writes a per-group table of circular statistics for a rose section and then builds and launches
' the rose diagram. BuildRoseSectionG loops over the groups. It prints a four-row column heading
' whenever _sectionPhase is 1, then one row of statistics per group, and re-arms the heading after
' a page break. An optional notes block follows the table. ShowGroupRosePlots fills plot labels,
' group names from _sectionInfos and a plotting array from _roseRows, then registers a new output
' file name. It may let the user edit the input string in the rose plot form before calling
' LaunchRosePlot. Both methods share class fields such as _groupIndex, _roseSettings,
' _sectionInfos and _headerSettings.
Option Strict Off
Option Explicit On

Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class CircularCorr
    Private Sub BuildRoseSectionG()

        ' Setting _sectionPhase to 1 makes the first pass through the loop print the heading. It
        ' drops to 0 once the heading is written and returns to 1 only after a page break.
        _sectionPhase = 1
        _headerSettings.FirstSectionTitle = 1 'Don't repeat Section Name
        For _groupIndex = 1 To _roseSettings.NumGroups

            If _sectionPhase = 1 Then
                ' Width grows by one per group plus ShowNotes times 8. For example, 3 groups with
                ' ShowNotes 1 give 6+3+8 = 17, while ShowNotes 0 gives 9.
                ReportSettings.PageLayout.OutputWidth = 6 + _roseSettings.NumGroups + _roseSettings.ShowNotes * 8
                ReportPrinter.WriteTitleBlock(_headerSettings)
                ' The heading rows are written between ApplyFormatting(…,1,1) and
                ' ApplyFormatting(…,0,0), so the data rows below use the second setting.
                ReportPrinter.ApplyFormatting(_headerSettings, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(939210) & _roseSettings.HeadingVar, 0, _headerSettings)
                ' Ruler 2 holds the tab layout for the eight-cell rows written below, so it must
                ' be applied before any of them.
                ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8, 0.5, 1.8, 2.7, 3.5, 4.3, 5.2, 6, 7, 0, 1, 1, 1, 1, 1, 1, 1)
                ReportPrinter.ApplyTabStops(_rulers(2), _headerSettings)
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(204463), 0, "", 0, StringTable.GetString(937717), 0, "", 0, "", 0, _headerSettings)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(840413), 0, StringTable.GetString(204463), 0, StringTable.GetString(939263), 0, StringTable.GetString(937717), 0, StringTable.GetString(128886), 0, StringTable.GetString(937717), 0, StringTable.GetString(937266), 0, _headerSettings)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(84798), 0, StringTable.GetString(183253), 0, StringTable.GetString(939282), 0, StringTable.GetString(463147), 0, StringTable.GetString(811639), 0, StringTable.GetString(937734), 0, StringTable.GetString(939295), 0, _headerSettings)
                ' The group heading from HeadingGrp sits in the first cell of the last heading
                ' row, above the group values in column one.
                ReportPrinter.WriteRow(_roseSettings.HeadingGrp, 0, StringTable.GetString(936057), 0, StringTable.GetString(936064), 0, StringTable.GetString(939322), 0, StringTable.GetString(936429), 0, StringTable.GetString(937755), 0, StringTable.GetString(937762), 0, StringTable.GetString(937296), 0, _headerSettings)
                ReportPrinter.ApplyFormatting(_headerSettings, 0, 0)
                _sectionPhase = 0
            End If

            ' A fresh nine-slot array is made for each group. Slot 0 is unused and slots 1 to 8
            ' feed the eight columns.
            _rowValues = New Object(8) {}
            _rowValues(1) = _sectionInfos(_groupIndex).V(1)
            ' Count uses its own format string, while every other statistic uses _labelFormat.
            _rowValues(2) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Count, StringTable.GetString(5586))
            ' The mean and median directions go through ConvertAngleFromDegrees with DataType
            ' before formatting, unlike the other statistics.
            _rowValues(3) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, _groupStats(_groupIndex).MeanDirection, _roseSettings.DataType), _labelFormat)
            _rowValues(4) = ValueFormatter.FormatValue(_groupStats(_groupIndex).KappaLimits, _labelFormat)
            _rowValues(5) = ValueFormatter.FormatValue(_groupStats(_groupIndex).CircularVariance, _labelFormat)
            _rowValues(6) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, _groupStats(_groupIndex).MedianDirection, _roseSettings.DataType), _labelFormat)
            _rowValues(7) = ValueFormatter.FormatValue(_groupStats(_groupIndex).AngularDeviation, _labelFormat)
            _rowValues(8) = ValueFormatter.FormatValue(_groupStats(_groupIndex).CircularStdDev, _labelFormat)
            ReportPrinter.WriteRow(_rowValues(1), _zeroPad, _rowValues(2), _zeroPad, _rowValues(3), _zeroPad, _rowValues(4), _zeroPad, _rowValues(5), _zeroPad, _rowValues(6), _zeroPad, _rowValues(7), _zeroPad, _rowValues(8), _zeroPad, _headerSettings)

            ' A break happens only when the page limit is reached and groups remain, so no orphan
            ' heading follows the last row. Resetting _sectionPhase reprints the heading on the
            ' new page.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _groupIndex < _roseSettings.NumGroups Then
                ReportSettings.PageLayout.PageBreakFlag = -1
                _sectionPhase = 1
                ReportPrinter.InsertPageBreakIfNeeded(_headerSettings)
            End If
        Next
        ReportPrinter.WriteBlankLine(_headerSettings)
        ' The notes block is printed only when ShowNotes is nonzero, and it ends with a blank
        ' line.
        If _roseSettings.ShowNotes <> 0 Then 'Note section
            ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _headerSettings)
            ReportPrinter.WriteCells(StringTable.GetString(939337), 0, _headerSettings)
            ReportPrinter.WriteCells(StringTable.GetString(939394), 0, _headerSettings)
            ReportPrinter.WriteCells(StringTable.GetString(937949), 0, _headerSettings)
            ReportPrinter.WriteCells(StringTable.GetString(938079), 0, _headerSettings)
            ReportPrinter.WriteCells(StringTable.GetString(938198), 0, _headerSettings)
            ReportPrinter.WriteCells(StringTable.GetString(939588), 0, _headerSettings)
            ReportPrinter.WriteBlankLine(_headerSettings)
        End If

    End Sub

    ''' <summary>
    ''' Builds the rose plot parameters and data, optionally runs the interactive plot form, then
    ''' plots. Nothing is plotted when _roseSettings.N is 0, though the note line is still appended.
    ''' </summary>
    Private Sub ShowGroupRosePlots()

        _sectionCounter = 1
        _labelSettings.T = StringTable.GetString(939726)
        ' The second title line is used only when there is more than one group. Otherwise it is
        ' blanked so a previous value does not carry over.
        If _roseSettings.NumGroups > 1 Then
            _labelSettings.T2 = StringTable.GetString(939767)
        Else
            _labelSettings.T2 = ""
        End If
        _labelSettings.X = _plotSettings.AxisLabel
        _labelSettings.XVar = _plotSettings.AxisLabel
        _labelSettings.Y = _plotSettings.AxisLabel
        _labelSettings.YVar = _plotSettings.AxisLabel
        _labelSettings.S = _plotSettings.SizeLabel
        _labelSettings.G = _plotSettings.GroupLabel

        Dim Spl As ScatterPlots.SpInParmsType 'control parm for rose diagram
        Dim SPData As ScatterPlots.PlotArrayType() 'array of plotting data for the PLOT spl
        Dim I As Integer

        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(939780))

        Dim f1 As RosePlotFrm
        If _roseSettings.N > 0 Then

            Spl.Labels = CType(_labelSettings.Clone, ScatterPlots.LabelSubstitutesType)
            Spl.NumGroups = _roseSettings.NumGroups
            Spl.NumRows = _roseSettings.N

            ' GroupName is sized to NumGroups + 1 so that indexes 1 to NumGroups are usable,
            ' leaving slot 0 unused.
            ReDim Spl.GroupName(Spl.NumGroups)
            ProgressReporter.ResizeGroups(_scatterPlots(1).PD.NumGroups, _scatterPlots(1).PD.MaxGroupVars, _scatterPlots(1).PD.GroupVars, _scatterPlots(1).PD.NumGroupVars, _sectionInfos)
            For _groupIndex = 1 To _scatterPlots(1).PD.NumGroups
                _groupVarFlag = 0
                ' Names are filled only when the first group variable index is positive; otherwise
                ' the entries keep their default.
                If _scatterPlots(1).PD.GroupVars(1) > 0 Then
                    _noteRow = _sectionInfos(_groupIndex).VNum(1)
                    _groupNameValue = CellWriter.ComputeLabel(_sectionInfos(_groupIndex).V(1), _factorList(1), _groupCounter, 0, "", _factorValue)
                    ' Empty or Null group values give an empty name. String values keep the
                    ' computed label unchanged, and any other type has its label trimmed.
                    Select Case VarType(_sectionInfos(_groupIndex).V(1))
                        Case VariantType.Empty, VariantType.Null
                            Spl.GroupName(_groupIndex) = ""
                        Case VariantType.String
                            Spl.GroupName(_groupIndex) = CStr(_groupNameValue)
                        Case Else
                            Spl.GroupName(_groupIndex) = Trim(CStr(_groupNameValue))
                    End Select
                End If
            Next

            ' SPData is indexed 1 to N. Each entry carries its group and its angle in degrees as
            ' Y.
            ReDim SPData(_roseSettings.N)
            For I = 1 To _roseSettings.N
                With SPData(I)
                    .Group = _roseRows(I).Group
                    .Y = _roseRows(I).Degree
                End With
            Next

            ' _metaIndex is incremented before ReDim Preserve, so the new name lands at the new
            ' last index while earlier names are kept.
            _metaIndex = _metaIndex + 1
            ReDim Preserve _fileNames(_metaIndex)
            _fileNames(_metaIndex) = FileHelper.BuildFileName(StringTable.GetString(377362), StringTable.GetString(566434))
            Spl.MetaFileName = _fileNames(_metaIndex)

            Spl.EditInteractive = CInt(_inputLists(_inputSlot).Val(0))
            Spl.FormType = Enums._FormType.RosePlotFrm
            ' The form is shown only when the input value is nonzero and the report is not in
            ' batch mode.
            If Spl.EditInteractive <> 0 And ReportSettings.IsBatchMode = False Then

                f1 = AppContext.ActiveDocument.GetRosePlotForm()
                f1.RosePlotInf.SPL = CType(Spl.Clone, ScatterPlots.SpInParmsType)
                f1.RosePlotInf.SPL.GraphicsInitType = 2
                f1.RosePlotInf.InString = CStr(_inputLists(_inputRowIndex).Val(0))
                f1.RosePlotInf.XYData = CType(SPData.Clone, ScatterPlots.PlotArrayType())
                Dim result As DialogResult = AppContext.ActiveDocument.GetRosePlotForm().ShowDialog()
                ' Unless the dialog was cancelled, the edited input string is written back to
                ' _inputLists(_inputRowIndex), which is the value LaunchRosePlot receives below.
                If AppContext.ActiveDocument.GetRosePlotForm().Cancel = False Then
                    _inputLists(_inputRowIndex).Val(0) = f1.RosePlotInf.InString
                End If
                AppContext.ActiveDocument.GetRosePlotForm().Dispose()

            End If

            'PLOT the rose diagram.
            LaunchRosePlot(Spl, SPData, _inputLists(_inputRowIndex).Val(0))

        End If

    End Sub


End Class
End Namespace
