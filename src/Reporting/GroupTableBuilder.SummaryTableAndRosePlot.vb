' Prints a table of circular statistics with one row per group, then builds the inputs for a rose
' plot and runs it. WriteSummaryTable loops over the groups and writes each group's values in
' eight columns. It writes the title and the four heading rows whenever _firstPass is set, which
' happens at the start and after each forced page break. ShowRosePlot fills the label substitutes,
' names each group from _sections, and copies the group and angle of every row from RoseSeries
' into a plot array. It can let the user edit the annotation text in a dialog before calling
' RunRosePlot. Both methods use the class field _groupIndex as their loop counter.
Namespace Reporting

  Partial Friend NotInheritable Class GroupTableBuilder

    ''' <summary>
    ''' Prints one row per group. Column headings are printed on the first pass and again after a
    ''' page break.
    ''' </summary>
    Private Sub WriteSummaryTable()
      ' Setting _firstPass to 1 makes the first group print the heading block. It is set to 1
      ' again after each page break so the headings repeat on the new page.
      _firstPass = 1
      _sheet.FirstSectionTitle = 1

      For _groupIndex = 1 To _options.NumGroups
        If _firstPass = 1 Then
          ' The width grows by one per group and by eight when ShowNotes is 1; for example, three
          ' groups with notes give 6 + 3 + 8 = 17.
          ReportSettings.PageLayout.OutputWidth = 6 + _options.NumGroups + _options.ShowNotes * 8
          ReportPrinter.WriteTitleBlock(_sheet)
          ReportPrinter.ApplyFormatting(_sheet, 1, 1)
          ReportPrinter.WriteSectionTitle(StringTable.GetString(939210) & _options.HeadingVar, 0, _sheet)
          ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8, 0.5, 1.8, 2.7, 3.5, 4.3, 5.2, 6, 7, 0, 1, 1, 1, 1, 1, 1, 1)
          ' The heading rows and the data rows both print against the tab stops just set on ruler
          ' 2.
          ReportPrinter.ApplyTabStops(_rulers(2), _sheet)
          ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(204463), 0, "", 0, StringTable.GetString(937717), 0, "", 0, "", 0, _sheet)
          ReportPrinter.WriteRow("", 0, StringTable.GetString(840413), 0, StringTable.GetString(204463), 0, StringTable.GetString(939263), 0, StringTable.GetString(937717), 0, StringTable.GetString(128886), 0, StringTable.GetString(937717), 0, StringTable.GetString(937266), 0, _sheet)
          ReportPrinter.WriteRow("", 0, StringTable.GetString(84798), 0, StringTable.GetString(183253), 0, StringTable.GetString(939282), 0, StringTable.GetString(463147), 0, StringTable.GetString(811639), 0, StringTable.GetString(937734), 0, StringTable.GetString(939295), 0, _sheet)
          ' The group heading appears only in the last heading row, above the group-value column.
          ReportPrinter.WriteRow(_options.HeadingGrp, 0, StringTable.GetString(936057), 0, StringTable.GetString(936064), 0, StringTable.GetString(939322), 0, StringTable.GetString(936429), 0, StringTable.GetString(937755), 0, StringTable.GetString(937762), 0, StringTable.GetString(937296), 0, _sheet)
          ReportPrinter.ApplyFormatting(_sheet, 0, 0)
          _firstPass = 0
        End If

        ' A new nine-slot array is made for each group; slot 0 is unused and slots 1 to 8 match
        ' the eight printed columns.
        _rowValues = New Object(8) {}
        _rowValues(1) = _sections(_groupIndex).GroupValue(1)
        ' The count uses its own format, while every other statistic uses _numberFormat.
        _rowValues(2) = ValueFormatter.FormatValue(GroupRows(_groupIndex).Count, StringTable.GetString(5586))
        ' Mean direction and circular standard deviation are angles, converted from radians into
        ' the unit set by DataType. The other statistics have no unit; column 4 is the mean
        ' resultant length, headed as the mean of its column.
        _rowValues(3) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, GroupRows(_groupIndex).MeanDirection, _options.DataType), _numberFormat)
        _rowValues(4) = ValueFormatter.FormatValue(GroupRows(_groupIndex).RBar, _numberFormat)
        _rowValues(5) = ValueFormatter.FormatValue(GroupRows(_groupIndex).CircularVariance, _numberFormat)
        _rowValues(6) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, GroupRows(_groupIndex).CircularStdDev, _options.DataType), _numberFormat)
        ' Column 7 is headed as the circular dispersion column of BuildReport, column 8 as the
        ' concentration (kappa) of BuildTable and WriteDirectionAndLengthLimits.
        _rowValues(7) = ValueFormatter.FormatValue(GroupRows(_groupIndex).Dispersion, _numberFormat)
        _rowValues(8) = ValueFormatter.FormatValue(GroupRows(_groupIndex).Kappa, _numberFormat)

        ReportPrinter.WriteRow(_rowValues(1), _columnSpacing, _rowValues(2), _columnSpacing, _rowValues(3), _columnSpacing, _rowValues(4), _columnSpacing, _rowValues(5), _columnSpacing, _rowValues(6), _columnSpacing, _rowValues(7), _columnSpacing, _rowValues(8), _columnSpacing, _sheet)

        ' A break happens only when the page limit is reached and more groups remain, so no
        ' heading-only page follows the last row.
        If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _groupIndex < _options.NumGroups Then
          ReportSettings.PageLayout.PageBreakFlag = -1
          _firstPass = 1
          ReportPrinter.InsertPageBreakIfNeeded(_sheet)
        End If
      Next

      ReportPrinter.WriteBlankLine(_sheet)

      ' The notes print only when ShowNotes is nonzero, which is the same condition that widened
      ' the output.
      If _options.ShowNotes <> 0 Then
        ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _sheet)
        ReportPrinter.WriteCells(StringTable.GetString(939337), 0, _sheet)
        ReportPrinter.WriteCells(StringTable.GetString(939394), 0, _sheet)
        ReportPrinter.WriteCells(StringTable.GetString(937949), 0, _sheet)
        ReportPrinter.WriteCells(StringTable.GetString(938079), 0, _sheet)
        ReportPrinter.WriteCells(StringTable.GetString(938198), 0, _sheet)
        ReportPrinter.WriteCells(StringTable.GetString(939588), 0, _sheet)
        ReportPrinter.WriteBlankLine(_sheet)
      End If
    End Sub

    Private Sub ShowRosePlot()
      Dim i As Integer
      Dim sp As ScatterPlots.SpInParmsType
      Dim plt As ScatterPlots.PlotArrayType()
      Dim frm As FENBEFEN.RosePlotFrm

      StartColumn = 1

      LabelSubstitutes.T = StringTable.GetString(939726)

      ' The second title line is used only when there is more than one group; a single group gets
      ' empty text.
      If _options.NumGroups > 1 Then
        LabelSubstitutes.T2 = StringTable.GetString(939767)
      Else
        LabelSubstitutes.T2 = ""
      End If

      LabelSubstitutes.X = TextBlock.Cr
      LabelSubstitutes.XVar = TextBlock.Cr
      LabelSubstitutes.Y = TextBlock.Cr
      LabelSubstitutes.YVar = TextBlock.Cr
      LabelSubstitutes.S = TextBlock.CrLf
      LabelSubstitutes.G = TextBlock.BlankLine

      sp = New ScatterPlots.SpInParmsType

      NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(939780))

      'Get the Group names
      If _options.N > 0 Then
        sp.Labels = CType(LabelSubstitutes.Clone, ScatterPlots.LabelSubstitutesType)
        sp.NumGroups = _options.NumGroups
        sp.NumRows = _options.N
        ' The array is sized so that indexes 1 to NumGroups can be used directly.
        ReDim sp.GroupName(sp.NumGroups)
        ' The groups are resized before the loop below reads _sections for each group.
        Call ProgressReporter.ResizeGroups(ScatterPlots(1).PD.NumGroups, ScatterPlots(1).PD.MaxGroupVars, _
              ScatterPlots(1).PD.GroupVars, ScatterPlots(1).PD.NumGroupVars, _sections)

        'Get the group name from the variable name.
        For _groupIndex = 1 To ScatterPlots(1).PD.NumGroups
          LastRow = 0
          ' Names are filled only when the first group variable is positive; otherwise they stay
          ' unset.
          If ScatterPlots(1).PD.GroupVars(1) > 0 Then
            Gap = _sections(_groupIndex).VNum(1)
            Tag = CellWriter.ComputeLabel(_sections(_groupIndex).GroupValue(1), _
                    ActiveFactors(1), Rows, 0, "", CachedValue)
            ' An empty or null group value gives an empty name, a string value keeps its computed
            ' label as is, and any other type has its label trimmed.
            Select Case VarType(_sections(_groupIndex).GroupValue(1))
              Case vbEmpty, vbNull
                sp.GroupName(_groupIndex) = ""
              Case vbString
                sp.GroupName(_groupIndex) = CStr(Tag)
              Case Else
                sp.GroupName(_groupIndex) = Trim(CStr(Tag))
            End Select
          End If
        Next

        ' The array is indexed from 1 to N, and each point takes its group and its angle in
        ' degrees.
        ReDim plt(_options.N)
        For i = 1 To _options.N
          plt(i).Group = RoseSeries(i).Group
          plt(i).Y = RoseSeries(i).Degree
        Next i

        ' Margin grows by one so VariableNames can hold the new metafile name, which sp then
        ' carries.
        Margin = Margin + 1
        ReDim Preserve VariableNames(Margin)
        VariableNames(Margin) = _
              FileHelper.BuildFileName(StringTable.GetString(377362), StringTable.GetString(566434))
        sp.MetaFileName = VariableNames(Margin)
        'Save the edit interactive flag.
        sp.EditInteractive = CInt(Annotations(Alignment).InitValues(0))
        sp.Formtype = FENBEFEN.Enums._FormType.RosePlotFrm
        ' The dialog appears only when the edit flag is nonzero and the program is not in batch
        ' mode; otherwise the stored annotation text goes straight to RunRosePlot.
        If sp.EditInteractive <> 0 And _
        Not ReportSettings.IsBatchMode Then
          frm = AppContext.ActiveDocument.GetRosePlotForm()
          frm.Parms.SPL = CType(sp.Clone(), ScatterPlots.SpInParmsType)
          frm.Parms.SPL.GraphicsInitType = 2
          frm.Parms.InString = Annotations(BorderWidth).InitValues(0)
          frm.Parms.XYData = CType(plt.Clone(), ScatterPlots.PlotArrayType())

          'Display the RosePlot form.
          frm.ShowDialog()
          ' Edited text is saved only on confirm, so cancelling keeps the earlier text.
          If Not frm.Cancelled Then
            Annotations(BorderWidth).InitValues(0) = frm.Parms.InString
          End If

          frm.Dispose()

        End If

        ' The annotation text passed here is whatever the dialog left, or the stored value when no
        ' dialog was shown.
        Call RunRosePlot(sp, plt, Annotations(BorderWidth).InitValues(0))

      End If

    End Sub

  End Class
End Namespace
