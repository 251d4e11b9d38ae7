' Writes a multi-table report for the column selected by Columns, reading the per-column arrays of
' _chartParams and sending every cell through ReportPrinter with the shared HeightKind state. Each
' table follows the same order: ApplyTabStops picks a ruler from _rulers,
' ApplyFormatting(HeightKind, 1, 1) wraps the heading rows, and ApplyFormatting(HeightKind, 0, 0)
' switches back before the data rows. The lower and upper limits are gated by LowerSpecFlag and
' UpperSpecFlag. Cells for a missing limit get placeholder strings instead of numbers, so every
' row keeps its column count. Payloads is filled once and reused by later tables, while Tags is
' rebuilt for each table.
Namespace Reporting
Partial Friend NotInheritable Class CapabilityAnalyzer

    ''' <summary>
    ''' Runs top to bottom with no early exit, so every table is always written; only the cell
    ''' contents change with the flags. Label cells are passed with 0 and value cells with
    ''' PointCount, and that pairing repeats in every WriteCells and WriteRow call below.
    ''' </summary>
    Private Sub WriteSpecReport()
        ' L2 and l8 hold integer counts, while L3, L4, L9, L7 and r hold the percentage and range
        ' values used in the combined-limit tables.
        Dim L2, l8 As Integer
        Dim L3, L4, L9, L7, r As Double
        ' Appends the same string to the notes box that is then used as both arguments to
        ' WriteSection.
        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(724792))
        HeightKind.TitleRuler = _rulers(6)
        Call ReportPrinter.ApplyTabStops(_rulers(1), HeightKind)
        ' OutputWidth is set just before each WriteTitleBlock call, here and again further down,
        ' so each title block uses the width assigned right before it.
        ReportSettings.PageLayout.OutputWidth = 32
        Call ReportPrinter.WriteTitleBlock(HeightKind)
        Call ProgressReporter.DoEvents()
        Call ReportPrinter.ApplyFormatting(HeightKind, 1, 1)
        HeightKind.FirstSectionTitle = 1
        Call ReportPrinter.WriteSection(StringTable.GetString(724792), StringTable.GetString(724792), 0, HeightKind)
        Call ReportPrinter.AddSectionEntry(126, 139, LimitCount, Sections)
        Call ReportPrinter.ApplyTabStops(_rulers(13), HeightKind)
        Call ReportPrinter.WriteBlankLine(HeightKind)
        Call ReportPrinter.WriteCells(StringTable.GetString(641349), 0, HeightKind)
        Call ReportPrinter.ApplyFormatting(HeightKind, 0, 0)
        ' The first value row gives capcount for the column, which the count cells below also use
        ' as their denominator.
        Call ReportPrinter.WriteCells(StringTable.GetString(344155), 0, _chartParams.capcount(Columns), 0, HeightKind)
        ' A Bins value of 2 or 3 selects one label for the Sigma row, and any other value selects
        ' the alternate label; the number written is the same either way.
        If Bins = 2 Or Bins = 3 Then
            Call ReportPrinter.WriteCells(StringTable.GetString(921352), 0, _chartParams.Sigma(Columns), PointCount, HeightKind)
        Else
            Call ReportPrinter.WriteCells(StringTable.GetString(921397), 0, _chartParams.Sigma(Columns), PointCount, HeightKind)
        End If
        ' FixedMeanInt equal to 1 selects the alternate label for the Mean row; the value is
        ' unchanged.
        If _chartParams.FixedMeanInt = 1 Then
            Call ReportPrinter.WriteCells(StringTable.GetString(921432), 0, _chartParams.Mean(Columns), PointCount, HeightKind)
        Else
            Call ReportPrinter.WriteCells(StringTable.GetString(921475), 0, _chartParams.Mean(Columns), PointCount, HeightKind)
        End If
        Call ReportPrinter.WriteBlankLine(HeightKind)
        Call ReportPrinter.ApplyFormatting(HeightKind, 1, 1)
        Call ReportPrinter.WriteCells(StringTable.GetString(921508), 0, HeightKind)
        Call ReportPrinter.ApplyTabStops(_rulers(14), HeightKind)
        Call ReportPrinter.WriteCells("", 0, "", 0, StringTable.GetString(921551), 0, HeightKind)
        Call ReportPrinter.WriteCells(StringTable.GetString(921578), 0, StringTable.GetString(340963), 0, StringTable.GetString(797137), 0, HeightKind)
        Call ReportPrinter.ApplyFormatting(HeightKind, 0, 0)

        ' Index 0 is left unused. Slots 1 to 3 hold the lower limit, upper limit and Target, and
        ' slots 4 to 6 hold the matching z values.
        Payloads = New Object(6) {}
        ' A flag of -1 (the VB value of True) means the limit exists and its raw value is stored.
        ' Otherwise a placeholder string stands in its place.
        If _chartParams.LowerSpecFlag = -1 Then
            Payloads(1) = _chartParams.LowerSpec
        Else
            Payloads(1) = StringTable.GetString(921605)
        End If
        If _chartParams.UpperSpecFlag = -1 Then
            Payloads(2) = _chartParams.UpperSpec
        Else
            Payloads(2) = StringTable.GetString(921605)
        End If
        If _chartParams.TargetFlag = -1 Then
            Payloads(3) = _chartParams.Target
        Else
            Payloads(3) = StringTable.GetString(921605)
        End If
        ' Each z value is formatted only when it is not Nothing; otherwise a second placeholder
        ' string is used, the same one the later tables use for missing cells.
        If _chartParams.zlower(Columns) IsNot Nothing Then
            Payloads(4) = ValueFormatter.FormatValue(_chartParams.zlower(Columns), StringTable.GetString(892374))
        Else
            Payloads(4) = StringTable.GetString(921632)
        End If
        If _chartParams.zupper(Columns) IsNot Nothing Then
            Payloads(5) = ValueFormatter.FormatValue(_chartParams.zupper(Columns), StringTable.GetString(892374))
        Else
            Payloads(5) = StringTable.GetString(921632)
        End If
        If _chartParams.ztarget(Columns) IsNot Nothing Then
            Payloads(6) = ValueFormatter.FormatValue(_chartParams.ztarget(Columns), StringTable.GetString(892374))
        Else
            Payloads(6) = StringTable.GetString(921632)
        End If
        ' Each row pairs a limit with its z value: lower with zlower, upper with zupper, and
        ' Target with ztarget.
        Call ReportPrinter.WriteCells(StringTable.GetString(8855), 0, Payloads(1), PointCount, Payloads(4), PointCount, HeightKind)
        Call ReportPrinter.WriteCells(StringTable.GetString(8748), 0, Payloads(2), PointCount, Payloads(5), PointCount, HeightKind)
        Call ReportPrinter.WriteCells(StringTable.GetString(921639), 0, Payloads(3), PointCount, Payloads(6), PointCount, HeightKind)
        Call ReportPrinter.WriteBlankLine(HeightKind)

        ' Payloads(1) and Payloads(2) are reused as the limit column of the two tail tables below.
        ' For an absent limit they are switched from the first placeholder to the second, so those
        ' rows match their Tags placeholders.
        If _chartParams.LowerSpecFlag <> -1 Then
            Payloads(1) = StringTable.GetString(921632)
        End If
        If _chartParams.UpperSpecFlag <> -1 Then
            Payloads(2) = StringTable.GetString(921632)
        End If
        Call ReportPrinter.ApplyFormatting(HeightKind, 1, 1)
        Call ReportPrinter.WriteCells(StringTable.GetString(921664), 0, HeightKind)
        Call ReportPrinter.WriteBlankLine(HeightKind)
        Call ReportPrinter.ApplyTabStops(_rulers(15), HeightKind)
        Call ReportPrinter.WriteRow("", 0, StringTable.GetString(921703), 0, StringTable.GetString(921708), 0, StringTable.GetString(921781), 0, "", 0, HeightKind)
        Call ReportPrinter.WriteRow(StringTable.GetString(921578), 0, StringTable.GetString(340963), 0, StringTable.GetString(921852), 0, StringTable.GetString(921865), 0, StringTable.GetString(921878), 0, StringTable.GetString(921865), 0, StringTable.GetString(921878), 0, HeightKind)
        Call ReportPrinter.ApplyFormatting(HeightKind, 0, 0)

        ' Tags is rebuilt for the lower-tail row. Slot 1 is a count, slots 2 and 3 are the
        ' observed share, and slots 4 and 5 are the share from NormalCdf.
        Tags = New Object(6) {}
        If _chartParams.LowerSpecFlag = -1 Then
            ' The count cell is Marks over capcount joined by a fixed separator string, for
            ' example 3 and 50 give "3", the separator, then "50".
            Tags(1) = Marks(Columns).ToString() & StringTable.GetString(233980) & _chartParams.capcount(Columns).ToString()
            Tags(2) = ValueFormatter.FormatValue(_chartParams.PrcntLs(Columns), StringTable.GetString(894553)) & StringTable.GetString(29085)
            ' PrcntLs is already a percentage, so multiplying by 10000 converts it to parts per
            ' million: 0.25 percent gives 2500.
            Tags(3) = ValueFormatter.FormatValue(_chartParams.PrcntLs(Columns) * 10000, StringTable.GetString(894086))
            ' The same NormalCdf fraction is scaled by 100 for the percent cell and by 1,000,000
            ' for the per-million cell. A fraction of 0.00135 gives 0.135 and 1350.
            Tags(4) = ValueFormatter.FormatValue(100 * NormalDistribution.NormalCdf(_chartParams.zlower(Columns)), StringTable.GetString(894553)) & StringTable.GetString(29085)
            Tags(5) = ValueFormatter.FormatValue(1000000 * NormalDistribution.NormalCdf(_chartParams.zlower(Columns)), StringTable.GetString(894086))
        Else
            Tags(1) = StringTable.GetString(921632)
            Tags(2) = StringTable.GetString(921632)
            Tags(3) = StringTable.GetString(921632)
            Tags(4) = StringTable.GetString(921632)
            Tags(5) = StringTable.GetString(921632)
        End If
        ' The row starts with the label, then Payloads(1), which is the lower limit or the
        ' placeholder, then the five Tags cells.
        Call ReportPrinter.WriteRow(StringTable.GetString(921895), 0, Payloads(1), PointCount, Tags(1), PointCount, Tags(2), PointCount, Tags(3), PointCount, Tags(4), PointCount, Tags(5), PointCount, HeightKind)
        Call ReportPrinter.WriteBlankLine(HeightKind)
        Call ReportPrinter.ApplyFormatting(HeightKind, 1, 1)
        Call ReportPrinter.WriteRow("", 0, StringTable.GetString(921928), 0, StringTable.GetString(921708), 0, StringTable.GetString(921781), 0, "", 0, HeightKind)
        Call ReportPrinter.WriteRow(StringTable.GetString(921578), 0, StringTable.GetString(340963), 0, StringTable.GetString(921933), 0, StringTable.GetString(921946), 0, StringTable.GetString(921959), 0, StringTable.GetString(921946), 0, StringTable.GetString(921959), 0, HeightKind)
        Call ReportPrinter.ApplyFormatting(HeightKind, 0, 0)

        Tags = New Object(6) {}
        If _chartParams.UpperSpecFlag = -1 Then
            ' For the upper tail, Signals plays the role Marks played for the lower tail, and
            ' PrcntUs replaces PrcntLs.
            Tags(1) = Signals(Columns).ToString() & StringTable.GetString(233980) & _chartParams.capcount(Columns).ToString()
            Tags(2) = ValueFormatter.FormatValue(_chartParams.PrcntUs(Columns), StringTable.GetString(894553)) & StringTable.GetString(29085)
            Tags(3) = ValueFormatter.FormatValue(_chartParams.PrcntUs(Columns) * 10000, StringTable.GetString(894086))
            ' The upper tail uses 1 minus NormalCdf of zupper. A CDF of 0.99865 leaves 0.00135,
            ' shown as 0.135 percent and 1350 per million.
            Tags(4) = ValueFormatter.FormatValue(100 * (1 - NormalDistribution.NormalCdf(_chartParams.zupper(Columns))), StringTable.GetString(894553)) & StringTable.GetString(29085)
            Tags(5) = ValueFormatter.FormatValue(1000000 * (1 - NormalDistribution.NormalCdf(_chartParams.zupper(Columns))), StringTable.GetString(894086))
        Else
            Tags(1) = StringTable.GetString(921632)
            Tags(2) = StringTable.GetString(921632)
            Tags(3) = StringTable.GetString(921632)
            Tags(4) = StringTable.GetString(921632)
            Tags(5) = StringTable.GetString(921632)
        End If
        Call ReportPrinter.WriteRow(StringTable.GetString(921976), 0, Payloads(2), PointCount, Tags(1), PointCount, Tags(2), PointCount, Tags(3), PointCount, Tags(4), PointCount, Tags(5), PointCount, HeightKind)
        Call ReportPrinter.WriteBlankLine(HeightKind)
        Call ReportPrinter.ApplyTabStops(_rulers(17), HeightKind)
        Call ReportPrinter.ApplyFormatting(HeightKind, 1, 1)
        Call ReportPrinter.WriteCells("", 0, StringTable.GetString(922009), 0, StringTable.GetString(921781), 0, "", 0, HeightKind)
        Call ReportPrinter.WriteRow(StringTable.GetString(921578), 0, StringTable.GetString(922098), 0, StringTable.GetString(922117), 0, StringTable.GetString(922136), 0, StringTable.GetString(922117), 0, StringTable.GetString(922136), 0, HeightKind)
        Call ReportPrinter.ApplyFormatting(HeightKind, 0, 0)

        Tags = New Object(6) {}
        ' The combined row needs both limits; if either flag is not -1, all five cells become
        ' placeholders.
        If _chartParams.LowerSpecFlag = -1 And _chartParams.UpperSpecFlag = -1 Then
            ' L2 adds the two tail counts and L3 adds the two observed percentages. With Signals
            ' 2, Marks 1, PrcntUs 4 and PrcntLs 2, L2 is 3 and L3 is 6.
            L2 = Signals(Columns) + Marks(Columns)
            L3 = CDbl(_chartParams.PrcntLs(Columns) + _chartParams.PrcntUs(Columns))
            L4 = 100 * NormalDistribution.NormalCdf(_chartParams.zlower(Columns)) + 100 * (1 - NormalDistribution.NormalCdf(_chartParams.zupper(Columns))) '%NC<LSL+%NC>USL
            Tags(1) = L2.ToString() & StringTable.GetString(233980) & _chartParams.capcount(Columns).ToString()
            Tags(2) = ValueFormatter.FormatValue(L3, StringTable.GetString(894553)) & StringTable.GetString(29085)
            Tags(3) = ValueFormatter.FormatValue(L3 * 10000, StringTable.GetString(894086))
            Tags(4) = ValueFormatter.FormatValue(L4, StringTable.GetString(894553)) & StringTable.GetString(29085)
            ' L4 is already scaled to percent by the factor 100 above, so 10000 rather than
            ' 1,000,000 gives the per-million value. An L4 of 0.27 gives 2700.
            Tags(5) = ValueFormatter.FormatValue(10000 * L4, StringTable.GetString(894086))
        Else
            Tags(1) = StringTable.GetString(921632)
            Tags(2) = StringTable.GetString(921632)
            Tags(3) = StringTable.GetString(921632)
            Tags(4) = StringTable.GetString(921632)
            Tags(5) = StringTable.GetString(921632)
        End If
        ' Unlike the two tail rows, this row carries no limit cell, so the label is followed
        ' directly by Tags(1) to Tags(5).
        Call ReportPrinter.WriteRow(StringTable.GetString(922159), 0, Tags(1), PointCount, Tags(2), PointCount, Tags(3), PointCount, Tags(4), PointCount, Tags(5), PointCount, HeightKind)
        Call ReportPrinter.WriteBlankLine(HeightKind)

        ' _rulers(16) is applied after _rulers(17); each table uses the ruler set right before its
        ' header.
        Call ReportPrinter.ApplyTabStops(_rulers(16), HeightKind)
        Call ReportPrinter.ApplyFormatting(HeightKind, 1, 1)
        Call ReportPrinter.WriteRow("", 0, StringTable.GetString(373436), 0, StringTable.GetString(922198), 0, StringTable.GetString(921781), 0, "", 0, HeightKind)
        Call ReportPrinter.WriteRow(StringTable.GetString(921578), 0, StringTable.GetString(922291), 0, StringTable.GetString(922310), 0, StringTable.GetString(922333), 0, StringTable.GetString(922356), 0, StringTable.GetString(922333), 0, StringTable.GetString(922356), 0, HeightKind)
        Call ReportPrinter.ApplyFormatting(HeightKind, 0, 0)

        Tags = New Object(6) {}
        If _chartParams.LowerSpecFlag = -1 And _chartParams.UpperSpecFlag = -1 Then
            ' r is the width between the two limits, and it fills Tags(0), the only table that
            ' uses slot 0.
            r = _chartParams.UpperSpec - _chartParams.LowerSpec
            ' l8 counts the points that fall in neither tail. With capcount 50, Signals 2 and
            ' Marks 1, l8 is 47 and the cell reads 47 over 50.
            l8 = CInt(_chartParams.capcount(Columns) - Signals(Columns) - Marks(Columns))
            ' L9 and L7 are the complements of L3 and L4 against 100. An L4 of 0.27 gives an L7 of
            ' 99.73, shown as 997300 per million.
            L9 = CDbl(100 - _chartParams.PrcntLs(Columns) - _chartParams.PrcntUs(Columns))
            L7 = 100 - 100 * NormalDistribution.NormalCdf(_chartParams.zlower(Columns)) - 100 * (1 - NormalDistribution.NormalCdf(_chartParams.zupper(Columns)))
            Tags(0) = r
            Tags(1) = l8.ToString() & StringTable.GetString(233980) & _chartParams.capcount(Columns).ToString()
            Tags(2) = ValueFormatter.FormatValue(L9, StringTable.GetString(894553)) & StringTable.GetString(29085)
            Tags(3) = ValueFormatter.FormatValue(L9 * 10000, StringTable.GetString(894086))
            Tags(4) = ValueFormatter.FormatValue(L7, StringTable.GetString(894553)) & StringTable.GetString(29085)
            Tags(5) = ValueFormatter.FormatValue(10000 * L7, StringTable.GetString(894086))
        Else
            Tags(0) = StringTable.GetString(921632)
            Tags(1) = StringTable.GetString(921632)
            Tags(2) = StringTable.GetString(921632)
            Tags(3) = StringTable.GetString(921632)
            Tags(4) = StringTable.GetString(921632)
            Tags(5) = StringTable.GetString(921632)
        End If
        Call ReportPrinter.WriteRow(StringTable.GetString(922383), 0, Tags(0), PointCount, Tags(1), PointCount, Tags(2), PointCount, Tags(3), PointCount, Tags(4), PointCount, Tags(5), PointCount, HeightKind)
        Call ReportPrinter.WriteBlankLine(HeightKind)

        ' A new OutputWidth and title block start the next part of the report.
        ReportSettings.PageLayout.OutputWidth = 12
        Call ReportPrinter.WriteTitleBlock(HeightKind)
        Call ReportPrinter.ApplyFormatting(HeightKind, 1, 1)
        Call ReportPrinter.WriteCells(StringTable.GetString(922412), 0, HeightKind)
        Call ReportPrinter.ApplyFormatting(HeightKind, 0, 0)
        ' Axial is shown as 100 times (1 - Axial), with the same suffix as the other percentage
        ' cells. An Axial of 0.9973 gives 0.27.
        Call ReportPrinter.WriteCells(StringTable.GetString(922463) & ValueFormatter.FormatValue(100 * (1 - Axial), StringTable.GetString(894086)) & StringTable.GetString(29085), 0, HeightKind)
        Call ReportPrinter.WriteBlankLine(HeightKind)
        Call ReportPrinter.ApplyTabStops(_rulers(18), HeightKind)
        Call ReportPrinter.ApplyFormatting(HeightKind, 1, 1)
        Call ReportPrinter.WriteCells(StringTable.GetString(880086), 0, "", 0, StringTable.GetString(922500), 0, HeightKind)
        Call ReportPrinter.WriteCells(StringTable.GetString(824648), 0, StringTable.GetString(340963), 0, StringTable.GetString(8855), 0, StringTable.GetString(8748), 0, HeightKind)
        Call ReportPrinter.ApplyFormatting(HeightKind, 0, 0)

        ' Slot 0 is unused; slots 1 to 10 feed six rows of one to three value cells each.
        Tags = New Object(10) {}
        ' CP, cpLower, cpUpper, cpkLower, cpkUpper and Gradient need both limits. Gradient also
        ' needs TargetFlag, and a third placeholder string replaces it when no Target is set.
        If _chartParams.LowerSpecFlag = -1 And _chartParams.UpperSpecFlag = -1 Then
            Tags(1) = ValueFormatter.FormatValue(_chartParams.CP(Columns), StringTable.GetString(892374))
            Tags(2) = ValueFormatter.FormatValue(_chartParams.cpLower(Columns), StringTable.GetString(892374))
            Tags(3) = ValueFormatter.FormatValue(_chartParams.cpUpper(Columns), StringTable.GetString(892374))
            Tags(5) = ValueFormatter.FormatValue(_chartParams.cpkLower(Columns), StringTable.GetString(892374))
            Tags(6) = ValueFormatter.FormatValue(_chartParams.cpkUpper(Columns), StringTable.GetString(892374))
            If _chartParams.TargetFlag = -1 Then
                Tags(9) = ValueFormatter.FormatValue(Gradient, StringTable.GetString(892374))
            Else
                Tags(9) = StringTable.GetString(922559)
            End If
        Else
            Tags(1) = StringTable.GetString(921632)
            Tags(2) = StringTable.GetString(921632)
            Tags(3) = StringTable.GetString(921632)
            Tags(5) = StringTable.GetString(921632)
            Tags(6) = StringTable.GetString(921632)
            Tags(9) = StringTable.GetString(921632)
        End If
        ' cpk and Intercept need only one of the two limits, so the test uses Or. With no limits
        ' at all, both cells become placeholders.
        If _chartParams.LowerSpecFlag = -1 Or _chartParams.UpperSpecFlag = -1 Then
            Tags(4) = ValueFormatter.FormatValue(_chartParams.cpk(Columns), StringTable.GetString(892374))
            If _chartParams.TargetFlag = -1 Then
                Tags(10) = ValueFormatter.FormatValue(Intercept, StringTable.GetString(892374))
            Else
                Tags(10) = StringTable.GetString(922559)
            End If
        Else
            Tags(4) = StringTable.GetString(921632)
            Tags(10) = StringTable.GetString(921632)
        End If
        ' cpk1 follows the lower limit alone and cpk2 follows the upper limit alone, each with its
        ' own placeholder.
        If _chartParams.LowerSpecFlag = -1 Then
            Tags(7) = ValueFormatter.FormatValue(_chartParams.cpk1(Columns), StringTable.GetString(892374))
        Else
            Tags(7) = StringTable.GetString(921632)
        End If
        If _chartParams.UpperSpecFlag = -1 Then
            Tags(8) = ValueFormatter.FormatValue(_chartParams.cpk2(Columns), StringTable.GetString(892374))
        Else
            Tags(8) = StringTable.GetString(921632)
        End If
        ' The rows read slots in order: 1 to 3, then 4 to 6, then 7, 8, 9 and 10 one per row.
        Call ReportPrinter.WriteCells(StringTable.GetString(922622), 0, Tags(1), PointCount, Tags(2), PointCount, Tags(3), PointCount, HeightKind)
        Call ReportPrinter.WriteCells(StringTable.GetString(922651), 0, Tags(4), PointCount, Tags(5), PointCount, Tags(6), PointCount, HeightKind)
        Call ReportPrinter.WriteCells(StringTable.GetString(922682), 0, Tags(7), PointCount, HeightKind)
        Call ReportPrinter.WriteCells(StringTable.GetString(922689), 0, Tags(8), PointCount, HeightKind)
        Call ReportPrinter.WriteCells(StringTable.GetString(922696), 0, Tags(9), PointCount, HeightKind)
        Call ReportPrinter.WriteCells(StringTable.GetString(922703), 0, Tags(10), PointCount, HeightKind)
        Call ReportPrinter.WriteBlankLine(HeightKind)

        ' The last part gets its own OutputWidth and title block, as in the two earlier parts.
        ReportSettings.PageLayout.OutputWidth = 8
        Call ReportPrinter.WriteTitleBlock(HeightKind)
        Call ReportPrinter.ApplyFormatting(HeightKind, 1, 1)
        Call ReportPrinter.WriteCells(StringTable.GetString(922712), 0, HeightKind)
        Call ReportPrinter.WriteBlankLine(HeightKind)

        Call ReportPrinter.ApplyTabStops(_rulers(19), HeightKind)
        Call ReportPrinter.ApplyFormatting(HeightKind, 1, 1)
        Call ReportPrinter.WriteCells(StringTable.GetString(823061), 0, "", 0, "", 0, "", 0, HeightKind)
        Call ReportPrinter.WriteCells(StringTable.GetString(487539), 0, StringTable.GetString(204463), 0, StringTable.GetString(8855), 0, StringTable.GetString(8748), 0, HeightKind)
        Call ReportPrinter.ApplyFormatting(HeightKind, 0, 0)

        ' Tags(1) holds Mean and is repeated as the first value cell of all four rows. Slots 2 to
        ' 9 give each row its own lower and upper pair.
        Tags = New Object(9) {}
        Tags(1) = _chartParams.Mean(Columns)
        Tags(2) = _chartParams.cl3Lower(Columns)
        Tags(3) = _chartParams.cl3upper(Columns)
        Tags(4) = _chartParams.cl4lower(Columns)
        Tags(5) = _chartParams.cl4upper(Columns)
        ' Unlike the _chartParams arrays above, Rebound, Tilt, Lift and Torsion are read directly
        ' and are not indexed by Columns.
        Tags(6) = Rebound
        Tags(7) = Tilt
        Tags(8) = Lift
        Tags(9) = Torsion
        ' Rows pair Mean with cl3Lower and cl3upper, cl4lower and cl4upper, Rebound and Tilt, then
        ' Lift and Torsion.
        Call ReportPrinter.WriteCells(StringTable.GetString(374242), 0, Tags(1), PointCount, Tags(2), PointCount, Tags(3), PointCount, HeightKind)
        Call ReportPrinter.WriteCells(StringTable.GetString(879455), 0, Tags(1), PointCount, Tags(4), PointCount, Tags(5), PointCount, HeightKind)
        Call ReportPrinter.WriteCells(StringTable.GetString(922753), 0, Tags(1), PointCount, Tags(6), PointCount, Tags(7), PointCount, HeightKind)
        Call ReportPrinter.WriteCells(StringTable.GetString(922782), 0, Tags(1), PointCount, Tags(8), PointCount, Tags(9), PointCount, HeightKind)
        ' Two blank lines close the report, where every earlier table ends with one.
        Call ReportPrinter.WriteBlankLine(HeightKind)
        Call ReportPrinter.WriteBlankLine(HeightKind)
    End Sub

End Class
End Namespace
