' Prints the report sections for a proportion's confidence intervals and the tests against them.
' All input comes from the partial class's shared fields; the only argument is the selector d. A
' first Select on d picks the column captions and widens the output for 418, 419 and 420. Up to
' five interval sections follow, each printed only when its flag field is nonzero. A second Select
' on d then prints up to four test sections, with one layout for d = 420 and another for every
' other d. Each section runs the same ReportPrinter sequence: title block, ruler 1 with formatting
' (1, 1), section title, its own ruler and header rows, formatting (0, 0) before the data, and two
' blank lines.
Namespace Reporting
Partial Friend NotInheritable Class ProportionIntervalCalculator
    ''' <summary>
    ''' The caller must set the limits, flags, rulers, format names and counts before calling. This
    ''' method fills only the title and label texts, ParameterArray, and the values that
    ''' ClassifyCellValues returns into the fields passed to it. Sections print in a fixed order,
    ''' and any section whose flag is zero is skipped without a trace.
    ''' </summary>
    Private Sub BuildSectionTable(ByVal d As Integer)

        ' Every data cell in the five interval sections uses RowSpan as its span, so resetting it
        ' here gives those cells span 0, the same as the literal 0 on the header cells.
        RowSpan = 0
        Dim title1 As String
        Dim title2 As String

        ' Holds the confidence level as a percentage for the interval headers. For example, Alpha
        ' = 0.05 gives 100 * (1 - 0.05), about 95, which is then rendered with the HeaderText
        ' format.
        TitleText = ValueFormatter.FormatValue(100 * (1 - Alpha), HeaderText)
        ' The base width is 8. The cases 418, 419 and 420 below each add 2, giving 10, while d =
        ' 57 keeps 8.
        ReportSettings.PageLayout.OutputWidth = 8
        ReportSettings.PageLayout.PageBreakFlag = 0

        EffectSetting.FirstSectionTitle = 1

        ' d also indexes ReportSettings.Procs, so the caller must pass a d that Procs accepts, or
        ' the method stops here before anything is printed.
        EffectSetting.Ptt.Title = ReportSettings.Procs(d).Name + StringTable.GetString(897804)

        ' title1 becomes the last header cell of the test tables and title2 is placed inside the
        ' test-section titles. d = 57 sets title2 to empty, so its test titles carry only the base
        ' text and Messt.
        Select Case d
            Case 57
                title1 = StringTable.GetString(796544)
                title2 = ""
            Case 418
                title1 = StringTable.GetString(962017)
                title2 = StringTable.GetString(1192071)
                ReportSettings.PageLayout.OutputWidth += 2
            Case 419
                title1 = StringTable.GetString(962322)
                title2 = StringTable.GetString(1192112)
                ReportSettings.PageLayout.OutputWidth += 2
            Case 420
                title1 = StringTable.GetString(796544)
                title2 = StringTable.GetString(1192169)
                ReportSettings.PageLayout.OutputWidth += 2
        End Select
        ' These stay empty unless the mode is Extended. In that case, section titles are just
        ' their base strings and the second title line passed to WriteSectionTitle is empty.
        Dim Mes As String = ""
        Dim Messt As String = ""
        Dim line2a As String = ""
        If RecordHolder = PrintMode.Extended Then
            ' Mes is appended to the five interval-section titles only. The test sections further
            ' down use Messt instead.
            Mes = StringTable.GetString(920663) + LastMessage

            ' For d = 57, Messt uses the same prefix as Mes, so interval and test titles end the
            ' same way. Every other d gets a different prefix on its test titles.
            If d = 57 Then
                Messt = StringTable.GetString(920663) + LastMessage
            Else
                Messt = StringTable.GetString(325985) + LastMessage
            End If
            ' Line3a and Line3b are assigned only in this mode, so otherwise they keep whatever
            ' EffectSetting already held.
            line2a = EffectSetting.Ptt.Line2b
            EffectSetting.Ptt.Line3a = StringTable.GetString(1192268)
            EffectSetting.Ptt.Line3b = ReportTitle
        End If

        ' This first interval section is a three-column table under ruler 3: success count, sample
        ' size and observed proportion, with no limits.
        If DecimalPlaces <> 0 Then
            EffectSetting.TitleRuler = RulerList(2)
            ' Every section assigns TitleRuler to ruler 2 immediately before calling
            ' WriteTitleBlock. Keep the two steps together when adding or moving a section.
            ReportPrinter.WriteTitleBlock(EffectSetting)
            ReportPrinter.ApplyTabStops(RulerList(1), EffectSetting)
            ' Formatting (1, 1) stays in force through the section title and both header lines. It
            ' is switched to (0, 0) only just before the data row.
            ReportPrinter.ApplyFormatting(EffectSetting, 1, 1)
            ' FirstSectionTitle is set back to 1 after every WriteTitleBlock. Each section's
            ' WriteSectionTitle therefore sees 1, whatever the section before it left.
            EffectSetting.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(617009) + Mes, line2a, 0, EffectSetting)

            ReportPrinter.WriteBlankLine(EffectSetting)
            ReportPrinter.ApplyTabStops(RulerList(3), EffectSetting)

            ' These two calls build a two-line header over three columns. The second and third
            ' cells of the first line use the same string.
            ReportPrinter.WriteCells(StringTable.GetString(840588), 0, StringTable.GetString(840413), 0, StringTable.GetString(840413), 0, EffectSetting)
            ReportPrinter.WriteCells(StringTable.GetString(1192299), 0, StringTable.GetString(840634), 0, StringTable.GetString(1192330), 0, EffectSetting)

            ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)
            ' ReDim without Preserve discards the previous contents and creates indices 0 to 3.
            ' Index 0 is never used; cells are read from 1 to 3.
            ReDim ParameterArray(3)
            ' Each value uses its own format source: FormatName for the count, a table string for
            ' the size, and OutputPath for the proportion and for every limit in the file.
            ParameterArray(1) = ValueFormatter.FormatValue(SuccessCount, FormatName)
            ParameterArray(2) = ValueFormatter.FormatValue(SampleSize, StringTable.GetString(920134))
            ParameterArray(3) = ValueFormatter.FormatValue(ObservedProportion, OutputPath)
            ReportPrinter.WriteCells(ParameterArray(1), RowSpan, ParameterArray(2), RowSpan, ParameterArray(3), RowSpan, EffectSetting)
            ReportPrinter.WriteBlankLine(EffectSetting)
            ReportPrinter.WriteBlankLine(EffectSetting)
        End If


        ' This section and the three that follow share one six-column layout under ruler 4. They
        ' differ only in the title string and in the limit pair shown in columns 5 and 6. This one
        ' shows MidConLimit.
        If MinRows <> 0 Then

            EffectSetting.TitleRuler = RulerList(2)
            ReportPrinter.WriteTitleBlock(EffectSetting)
            ReportPrinter.ApplyTabStops(RulerList(1), EffectSetting)
            ReportPrinter.ApplyFormatting(EffectSetting, 1, 1)
            EffectSetting.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1192359) + Mes, line2a, 0, EffectSetting)

            ReportPrinter.ApplyTabStops(RulerList(4), EffectSetting)

            ' Four empty cells push the confidence caption into the fifth position, so it sits
            ' over the two limit columns that follow. With Alpha = 0.05, it reads the two table
            ' strings wrapped around 95.
            ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(553478) + TitleText + StringTable.GetString(1192420), 0, EffectSetting)
            ' The blank fourth cell in this line is filled on the next line, which places that
            ' caption above the ZCritical column.
            ReportPrinter.WriteRow(StringTable.GetString(840588), 0, StringTable.GetString(840413), 0, StringTable.GetString(840413), 0, "", 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, EffectSetting)
            ReportPrinter.WriteRow(StringTable.GetString(1192299), 0, StringTable.GetString(840634), 0, StringTable.GetString(1192330), 0, StringTable.GetString(1119782), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, EffectSetting)
            ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)
            ' ReDim resets ParameterArray to indices 1 to 6 in use, so no cell text from the
            ' previous section carries into this row.
            ReDim ParameterArray(6)
            ParameterArray(1) = ValueFormatter.FormatValue(SuccessCount, FormatName)
            ParameterArray(2) = ValueFormatter.FormatValue(SampleSize, StringTable.GetString(920134))
            ParameterArray(3) = ValueFormatter.FormatValue(ObservedProportion, OutputPath)
            ' ZCritical is rendered with CaptionText. The test tables below use the same format
            ' for their third-argument values.
            ParameterArray(4) = ValueFormatter.FormatValue(ZCritical, CaptionText)
            ' Lower then Upper fills columns 5 and 6 in the order of the header captions from the
            ' table strings.
            ParameterArray(5) = ValueFormatter.FormatValue(MidConLimit.Lower, OutputPath)
            ParameterArray(6) = ValueFormatter.FormatValue(MidConLimit.Upper, OutputPath)
            ReportPrinter.WriteRow(ParameterArray(1), RowSpan, ParameterArray(2), RowSpan, ParameterArray(3), RowSpan, ParameterArray(4), RowSpan, ParameterArray(5), RowSpan, ParameterArray(6), RowSpan, EffectSetting)
            ReportPrinter.WriteBlankLine(EffectSetting)
            ReportPrinter.WriteBlankLine(EffectSetting)
        End If

        ' This section has the same layout as the one before it, with LowerConLimit supplying
        ' columns 5 and 6.
        If MaxRows <> 0 Then

            EffectSetting.TitleRuler = RulerList(2)
            ReportPrinter.WriteTitleBlock(EffectSetting)
            ReportPrinter.ApplyTabStops(RulerList(1), EffectSetting)
            ReportPrinter.ApplyFormatting(EffectSetting, 1, 1)
            EffectSetting.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1192445) + Mes, line2a, 0, EffectSetting)

            ReportPrinter.ApplyTabStops(RulerList(4), EffectSetting)


            ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(553478) + TitleText + StringTable.GetString(1192420), 0, EffectSetting)
            ReportPrinter.WriteRow(StringTable.GetString(840588), 0, StringTable.GetString(840413), 0, StringTable.GetString(840413), 0, "", 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, EffectSetting)
            ReportPrinter.WriteRow(StringTable.GetString(1192299), 0, StringTable.GetString(840634), 0, StringTable.GetString(1192330), 0, StringTable.GetString(1119782), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, EffectSetting)
            ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)

            ReDim ParameterArray(6)
            ParameterArray(1) = ValueFormatter.FormatValue(SuccessCount, FormatName)
            ParameterArray(2) = ValueFormatter.FormatValue(SampleSize, StringTable.GetString(920134))
            ParameterArray(3) = ValueFormatter.FormatValue(ObservedProportion, OutputPath)
            ParameterArray(4) = ValueFormatter.FormatValue(ZCritical, CaptionText)
            ParameterArray(5) = ValueFormatter.FormatValue(LowerConLimit.Lower, OutputPath)
            ParameterArray(6) = ValueFormatter.FormatValue(LowerConLimit.Upper, OutputPath)

            ReportPrinter.WriteRow(ParameterArray(1), RowSpan, ParameterArray(2), RowSpan, ParameterArray(3), RowSpan, ParameterArray(4), RowSpan, ParameterArray(5), RowSpan, ParameterArray(6), RowSpan, EffectSetting)
            ReportPrinter.WriteBlankLine(EffectSetting)
            ReportPrinter.WriteBlankLine(EffectSetting)
        End If

        ' This section has the same layout again, with UpperConLimit supplying columns 5 and 6.
        If StartColumn <> 0 Then

            EffectSetting.TitleRuler = RulerList(2)
            ReportPrinter.WriteTitleBlock(EffectSetting)
            ReportPrinter.ApplyTabStops(RulerList(1), EffectSetting)
            ReportPrinter.ApplyFormatting(EffectSetting, 1, 1)
            EffectSetting.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1192512) + Mes, line2a, 0, EffectSetting)

            ReportPrinter.ApplyTabStops(RulerList(4), EffectSetting)

            ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(553478) + TitleText + StringTable.GetString(1192420), 0, EffectSetting)
            ReportPrinter.WriteRow(StringTable.GetString(840588), 0, StringTable.GetString(840413), 0, StringTable.GetString(840413), 0, "", 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, EffectSetting)
            ReportPrinter.WriteRow(StringTable.GetString(1192299), 0, StringTable.GetString(840634), 0, StringTable.GetString(1192330), 0, StringTable.GetString(1119782), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, EffectSetting)
            ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)

            ReDim ParameterArray(6)
            ParameterArray(1) = ValueFormatter.FormatValue(SuccessCount, FormatName)
            ParameterArray(2) = ValueFormatter.FormatValue(SampleSize, StringTable.GetString(920134))
            ParameterArray(3) = ValueFormatter.FormatValue(ObservedProportion, OutputPath)
            ParameterArray(4) = ValueFormatter.FormatValue(ZCritical, CaptionText)
            ParameterArray(5) = ValueFormatter.FormatValue(UpperConLimit.Lower, OutputPath)
            ParameterArray(6) = ValueFormatter.FormatValue(UpperConLimit.Upper, OutputPath)

            ReportPrinter.WriteRow(ParameterArray(1), RowSpan, ParameterArray(2), RowSpan, ParameterArray(3), RowSpan, ParameterArray(4), RowSpan, ParameterArray(5), RowSpan, ParameterArray(6), RowSpan, EffectSetting)
            ReportPrinter.WriteBlankLine(EffectSetting)
            ReportPrinter.WriteBlankLine(EffectSetting)
        End If

        ' This section has the same layout, with TailConLimit supplying columns 5 and 6. It is the
        ' only interval table whose third column is not ObservedProportion.
        If EndColumn <> 0 Then

            EffectSetting.TitleRuler = RulerList(2)
            ReportPrinter.WriteTitleBlock(EffectSetting)
            ReportPrinter.ApplyTabStops(RulerList(1), EffectSetting)
            ReportPrinter.ApplyFormatting(EffectSetting, 1, 1)
            EffectSetting.FirstSectionTitle = 1

            ReportPrinter.WriteSectionTitle(StringTable.GetString(1192633) + Mes, line2a, 0, EffectSetting)

            ReportPrinter.ApplyTabStops(RulerList(4), EffectSetting)

            ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(553478) + TitleText + StringTable.GetString(1192420), 0, EffectSetting)
            ReportPrinter.WriteRow(StringTable.GetString(840588), 0, StringTable.GetString(840413), 0, StringTable.GetString(840413), 0, "", 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, EffectSetting)
            ReportPrinter.WriteRow(StringTable.GetString(1192299), 0, StringTable.GetString(840634), 0, StringTable.GetString(1192330), 0, StringTable.GetString(1119782), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, EffectSetting)
            ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)

            ReDim ParameterArray(6)
            ParameterArray(1) = ValueFormatter.FormatValue(SuccessCount, FormatName)
            ParameterArray(2) = ValueFormatter.FormatValue(SampleSize, StringTable.GetString(920134))
            ' TailConLimit.Value replaces ObservedProportion here, although the header above it is
            ' the same as in the other sections.
            ParameterArray(3) = ValueFormatter.FormatValue(TailConLimit.Value, OutputPath)
            ParameterArray(4) = ValueFormatter.FormatValue(ZCritical, CaptionText)
            ParameterArray(5) = ValueFormatter.FormatValue(TailConLimit.Lower, OutputPath)
            ParameterArray(6) = ValueFormatter.FormatValue(TailConLimit.Upper, OutputPath)
            ReportPrinter.WriteRow(ParameterArray(1), RowSpan, ParameterArray(2), RowSpan, ParameterArray(3), RowSpan, ParameterArray(4), RowSpan, ParameterArray(5), RowSpan, ParameterArray(6), RowSpan, EffectSetting)
            ReportPrinter.WriteBlankLine(EffectSetting)
            ReportPrinter.WriteBlankLine(EffectSetting)
        End If

        ' LabelText is built once and becomes the last header cell of every test section below.
        ' WeightA, which it shows, is also passed to every ClassifyCellValues call.
        LabelText = StringTable.GetString(913744) + ValueFormatter.FormatValue(WeightA, HeaderText) + StringTable.GetString(233983)

        ' Only 420 has its own layout. Every other d, including 57, 418 and 419, takes Case Else,
        ' which does not set rulers 5 and 6 and so uses the stops they hold on entry.
        Select Case d
            Case 420
                ' Ruler 5 gets five stops for the five-cell table of this case, and ruler 6 adds a
                ' stop at 6.3 for the six-cell tables. The stops must stay in step with the number
                ' of cells in the WriteRow calls that use each ruler.
                ReportPrinter.SetRulerSixTabStops(RulerList(5), 5L, 0.5, 1.8, 3.3, 4.3, 5.3, 0, 0, 0, 0, 0, 0, 0, 0, 0)
                ReportPrinter.SetRulerSixTabStops(RulerList(6), 6L, 0.5, 1.8, 3.3, 4.3, 5.3, 6.3, 0, 0, 0, 0, 0, 0, 0, 0)
                ' This section is a five-column test table under ruler 5. It has three rows: one
                ' labelled with ScoreBeta, one with ScoreAlpha, and one with both joined by a
                ' table string.
                If TotalPages <> 0 Then

                    EffectSetting.TitleRuler = RulerList(2)
                    ReportPrinter.WriteTitleBlock(EffectSetting)
                    ReportPrinter.ApplyTabStops(RulerList(1), EffectSetting)
                    ReportPrinter.ApplyFormatting(EffectSetting, 1, 1)
                    EffectSetting.FirstSectionTitle = 1
                    ' The title is made from a base string, then title2, then Messt. For d = 420,
                    ' title2 is the string set in that case above.
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(726544) + title2 + Messt, line2a, 0, EffectSetting)


                    ' Unlike the interval sections, formatting is reset to (0, 0) right after the
                    ' section title, so the header rows print with it too. The reset after the
                    ' headers repeats the same setting.
                    ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)


                    ReportPrinter.ApplyTabStops(RulerList(5), EffectSetting)
                    ' PrintRecord runs after ruler 5 is applied and before the header rows. Case
                    ' Else calls it with 1 only in its first section.
                    PrintRecord(1, d)
                    ' The first cell of the upper header line is empty. The lower line fills it,
                    ' which gives the row-label column a one-line heading.
                    ReportPrinter.WriteRow("", 0, StringTable.GetString(797597), 0, StringTable.GetString(840413), 0, StringTable.GetString(799954), 0, title1, 0, EffectSetting)
                    ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(797620), 0, StringTable.GetString(220365), 0, StringTable.GetString(799963), 0, LabelText, 0, EffectSetting)


                    ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)

                    ' Each call has the lower limit -1.7E+308, close to the most negative Double,
                    ' so any finite upper limit passed lies above it. The rows below print the
                    ' values passed in the fourth and sixth positions.
                    HypothesisTests.ClassifyCellValues(-1.7E+308, SecondaryLimitD.Lower, StateObject, BufferObject, WeightA, RetryCount)
                    ' The first printed row uses this second call's results (TokenObject,
                    ' TableHeight). The second printed row uses the first call's results
                    ' (BufferObject, RetryCount), so the call order is not the row order.
                    HypothesisTests.ClassifyCellValues(-1.7E+308, PrimaryLimitA.Upper, StateObject, TokenObject, WeightA, TableHeight)

                    ' The upper limit is the larger of the two limits above. For example,
                    ' SecondaryLimitD.Lower = 1.2 and PrimaryLimitA.Upper = 1.9 give 1.9.
                    HypothesisTests.ClassifyCellValues(-1.7E+308, Math.Max(SecondaryLimitD.Lower, PrimaryLimitA.Upper), StateObject, ReserveObject, WeightA, PassCount)

                    ReDim ParameterArray(5)
                    ParameterArray(1) = StringTable.GetString(962602)
                    ' Format with an empty style string renders ScoreBeta in general form after
                    ' the table prefix.
                    ParameterArray(2) = StringTable.GetString(1192708) + Format(ScoreBeta, "")
                    ParameterArray(3) = ValueFormatter.FormatValue(ObservedProportion, OutputPath)
                    ParameterArray(4) = ValueFormatter.FormatValue(TokenObject, UnitText)
                    ' Choose picks the cell text from TableHeight: 1 gives an empty cell, 2 gives
                    ' the first table string, and 3 gives the second. Any other value makes Choose
                    ' return Nothing.
                    ParameterArray(5) = Choose(TableHeight, "", StringTable.GetString(199614), StringTable.GetString(199621))
                    ReportPrinter.WriteRow(ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(3), 0, ParameterArray(4), 0, ParameterArray(5), 0, EffectSetting)
                    ParameterArray(1) = StringTable.GetString(962631)
                    ParameterArray(2) = StringTable.GetString(1192717) + Format(ScoreAlpha, "")
                    ParameterArray(3) = ValueFormatter.FormatValue(ObservedProportion, OutputPath)
                    ParameterArray(4) = ValueFormatter.FormatValue(BufferObject, UnitText)
                    ParameterArray(5) = Choose(RetryCount, "", StringTable.GetString(199614), StringTable.GetString(199621))
                    ReportPrinter.WriteRow(ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(3), 0, ParameterArray(4), 0, ParameterArray(5), 0, EffectSetting)
                    ParameterArray(1) = StringTable.GetString(962660)
                    ParameterArray(2) = Format(ScoreBeta, "") + StringTable.GetString(1192726) + Format(ScoreAlpha, "")
                    ' The combined row has no single proportion, so its third cell is left empty.
                    ParameterArray(3) = ""
                    ParameterArray(4) = ValueFormatter.FormatValue(ReserveObject, UnitText)
                    ParameterArray(5) = Choose(PassCount, "", StringTable.GetString(199614), StringTable.GetString(199621))
                    ReportPrinter.WriteRow(ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(3), 0, ParameterArray(4), 0, ParameterArray(5), 0, EffectSetting)
                    ReportPrinter.WriteBlankLine(EffectSetting)
                    ReportPrinter.WriteBlankLine(EffectSetting)
                End If
                ' This section is a six-column table under ruler 6. The extra column holds the
                ' CaptionText-formatted value that ClassifyCellValues returns in its third
                ' argument.
                If PageIndex <> 0 Then

                    EffectSetting.TitleRuler = RulerList(2)
                    ReportPrinter.WriteTitleBlock(EffectSetting)
                    ReportPrinter.ApplyTabStops(RulerList(1), EffectSetting)
                    ReportPrinter.ApplyFormatting(EffectSetting, 1, 1)
                    EffectSetting.FirstSectionTitle = 1
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(617236) + title2 + Messt, line2a, 0, EffectSetting)
                    ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)
                    ReportPrinter.ApplyTabStops(RulerList(6), EffectSetting)
                    PrintRecord(1, d)
                    ' The blank fourth cell on this line is filled by the next header line, above
                    ' the CaptionText column.
                    ReportPrinter.WriteRow("", 0, StringTable.GetString(797597), 0, StringTable.GetString(840413), 0, "", 0, StringTable.GetString(799954), 0, title1, 0, EffectSetting)
                    ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(797620), 0, StringTable.GetString(220365), 0, StringTable.GetString(1120532), 0, StringTable.GetString(799963), 0, LabelText, 0, EffectSetting)
                    ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)


                    ' Each of these two calls receives two finite limits rather than -1.7E+308.
                    ' The first call feeds the second printed row, and the second call feeds the
                    ' first printed row.
                    HypothesisTests.ClassifyCellValues(QuaternaryLimitA.Lower, QuaternaryLimitB.Lower, HandleObject, SourceObject, WeightA, ColumnCount)
                    HypothesisTests.ClassifyCellValues(SecondaryLimitB.Upper, SecondaryLimitC.Upper, KeyObject, TargetObject, WeightA, RowCount)

                    ' The upper limit is the larger of the second limits from the two calls above.
                    ' For example, QuaternaryLimitB.Lower = 0.4 and SecondaryLimitC.Upper = 0.7
                    ' give 0.7.
                    HypothesisTests.ClassifyCellValues(-1.7E+308, Math.Max(QuaternaryLimitB.Lower, SecondaryLimitC.Upper), StateObject, ContextObject, WeightA, BinCount)

                    ReDim ParameterArray(6)
                    ParameterArray(1) = StringTable.GetString(962602)
                    ParameterArray(2) = StringTable.GetString(1192708) + Format(ScoreBeta, "")
                    ParameterArray(3) = ValueFormatter.FormatValue(ObservedProportion, OutputPath)
                    ' KeyObject is shown with CaptionText and TargetObject with UnitText, matching
                    ' the two header cells above them. RowCount chooses the last cell.
                    ParameterArray(4) = ValueFormatter.FormatValue(KeyObject, CaptionText)
                    ParameterArray(5) = ValueFormatter.FormatValue(TargetObject, UnitText)
                    ParameterArray(6) = Choose(RowCount, "", StringTable.GetString(199614), StringTable.GetString(199621))

                    ReportPrinter.WriteRow(ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(3), 0, ParameterArray(4), 0, ParameterArray(5), 0, ParameterArray(6), 0, EffectSetting)

                    ParameterArray(1) = StringTable.GetString(962631)
                    ParameterArray(2) = StringTable.GetString(1192717) + Format(ScoreAlpha, "")
                    ParameterArray(3) = ValueFormatter.FormatValue(ObservedProportion, OutputPath)
                    ParameterArray(4) = ValueFormatter.FormatValue(HandleObject, CaptionText)
                    ParameterArray(5) = ValueFormatter.FormatValue(SourceObject, UnitText)
                    ParameterArray(6) = Choose(ColumnCount, "", StringTable.GetString(199614), StringTable.GetString(199621))
                    ReportPrinter.WriteRow(ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(3), 0, ParameterArray(4), 0, ParameterArray(5), 0, ParameterArray(6), 0, EffectSetting)

                    ParameterArray(1) = StringTable.GetString(962660)
                    ParameterArray(2) = Format(ScoreBeta, "") + StringTable.GetString(1192726) + Format(ScoreAlpha, "")
                    ' The combined row leaves both the proportion and the CaptionText column empty
                    ' and shows only ContextObject and its Choose text.
                    ParameterArray(3) = ""
                    ParameterArray(4) = ""
                    ParameterArray(5) = ValueFormatter.FormatValue(ContextObject, UnitText)
                    ParameterArray(6) = Choose(BinCount, "", StringTable.GetString(199614), StringTable.GetString(199621))
                    ReportPrinter.WriteRow(ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(3), 0, ParameterArray(4), 0, ParameterArray(5), 0, ParameterArray(6), 0, EffectSetting)
                    ReportPrinter.WriteBlankLine(EffectSetting)
                    ReportPrinter.WriteBlankLine(EffectSetting)
                End If

                ' This section has the same layout as the PageIndex section above. It uses the
                ' TertiaryLimit and PrimaryLimit pairs and writes into the same shared fields,
                ' which that section printed before this one.
                If LineCount <> 0 Then

                    EffectSetting.TitleRuler = RulerList(2)
                    ReportPrinter.WriteTitleBlock(EffectSetting)
                    ReportPrinter.ApplyTabStops(RulerList(1), EffectSetting)
                    ReportPrinter.ApplyFormatting(EffectSetting, 1, 1)
                    EffectSetting.FirstSectionTitle = 1
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(617263) + title2 + Messt, line2a, 0, EffectSetting)
                    ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)
                    ReportPrinter.ApplyTabStops(RulerList(6), EffectSetting)
                    PrintRecord(1, d)
                    ReportPrinter.WriteRow("", 0, StringTable.GetString(797597), 0, StringTable.GetString(840413), 0, "", 0, StringTable.GetString(799954), 0, title1, 0, EffectSetting)
                    ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(797620), 0, StringTable.GetString(220365), 0, StringTable.GetString(1120532), 0, StringTable.GetString(799963), 0, LabelText, 0, EffectSetting)
                    ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)


                    HypothesisTests.ClassifyCellValues(TertiaryLimitC.Lower, TertiaryLimitA.Lower, HandleObject, SourceObject, WeightA, ColumnCount)
                    HypothesisTests.ClassifyCellValues(PrimaryLimitB.Upper, PrimaryLimitC.Upper, KeyObject, TargetObject, WeightA, RowCount)

                    ' The combined row's upper limit is the larger of TertiaryLimitA.Lower and
                    ' PrimaryLimitC.Upper, the second limits of the two calls above.
                    HypothesisTests.ClassifyCellValues(-1.7E+308, Math.Max(TertiaryLimitA.Lower, PrimaryLimitC.Upper), StateObject, ContextObject, WeightA, BinCount)

                    ReDim ParameterArray(6)
                    ParameterArray(1) = StringTable.GetString(962602)
                    ParameterArray(2) = StringTable.GetString(1192708) + Format(ScoreBeta, "")
                    ParameterArray(3) = ValueFormatter.FormatValue(ObservedProportion, OutputPath)
                    ParameterArray(4) = ValueFormatter.FormatValue(KeyObject, CaptionText)
                    ParameterArray(5) = ValueFormatter.FormatValue(TargetObject, UnitText)
                    ParameterArray(6) = Choose(RowCount, "", StringTable.GetString(199614), StringTable.GetString(199621))

                    ReportPrinter.WriteRow(ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(3), 0, ParameterArray(4), 0, ParameterArray(5), 0, ParameterArray(6), 0, EffectSetting)

                    ParameterArray(1) = StringTable.GetString(962631)
                    ParameterArray(2) = StringTable.GetString(1192717) + Format(ScoreAlpha, "")
                    ParameterArray(3) = ValueFormatter.FormatValue(ObservedProportion, OutputPath)
                    ParameterArray(4) = ValueFormatter.FormatValue(HandleObject, CaptionText)
                    ParameterArray(5) = ValueFormatter.FormatValue(SourceObject, UnitText)
                    ParameterArray(6) = Choose(ColumnCount, "", StringTable.GetString(199614), StringTable.GetString(199621))

                    ReportPrinter.WriteRow(ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(3), 0, ParameterArray(4), 0, ParameterArray(5), 0, ParameterArray(6), 0, EffectSetting)
                    ParameterArray(1) = StringTable.GetString(962660)
                    ParameterArray(2) = Format(ScoreBeta, "") + StringTable.GetString(1192726) + Format(ScoreAlpha, "")
                    ParameterArray(3) = ""
                    ParameterArray(4) = ""
                    ParameterArray(5) = ValueFormatter.FormatValue(ContextObject, UnitText)
                    ParameterArray(6) = Choose(BinCount, "", StringTable.GetString(199614), StringTable.GetString(199621))

                    ReportPrinter.WriteRow(ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(3), 0, ParameterArray(4), 0, ParameterArray(5), 0, ParameterArray(6), 0, EffectSetting)


                    ReportPrinter.WriteBlankLine(EffectSetting)
                    ReportPrinter.WriteBlankLine(EffectSetting)
                End If

                ' This section has the same layout again, with TertiaryLimitD/TertiaryLimitB and
                ' PrimaryLimitD/SecondaryLimitA as the limit pairs.
                If FontSize <> 0 Then

                    EffectSetting.TitleRuler = RulerList(2)
                    ReportPrinter.WriteTitleBlock(EffectSetting)
                    ReportPrinter.ApplyTabStops(RulerList(1), EffectSetting)
                    ReportPrinter.ApplyFormatting(EffectSetting, 1, 1)
                    EffectSetting.FirstSectionTitle = 1
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(617322) + title2 + Messt, line2a, 0, EffectSetting)
                    ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)
                    ReportPrinter.ApplyTabStops(RulerList(6), EffectSetting)
                    PrintRecord(1, d)
                    ReportPrinter.WriteRow("", 0, StringTable.GetString(797597), 0, StringTable.GetString(840413), 0, "", 0, StringTable.GetString(799954), 0, title1, 0, EffectSetting)
                    ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(797620), 0, StringTable.GetString(220365), 0, StringTable.GetString(1120532), 0, StringTable.GetString(799963), 0, LabelText, 0, EffectSetting)
                    ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)


                    HypothesisTests.ClassifyCellValues(TertiaryLimitD.Lower, TertiaryLimitB.Lower, HandleObject, SourceObject, WeightA, ColumnCount)
                    HypothesisTests.ClassifyCellValues(PrimaryLimitD.Upper, SecondaryLimitA.Upper, KeyObject, TargetObject, WeightA, RowCount)

                    ' The combined row's upper limit is the larger of TertiaryLimitB.Lower and
                    ' SecondaryLimitA.Upper, the second limits of the two calls above.
                    HypothesisTests.ClassifyCellValues(-1.7E+308, Math.Max(TertiaryLimitB.Lower, SecondaryLimitA.Upper), StateObject, ContextObject, WeightA, BinCount)

                    ReDim ParameterArray(6)
                    ParameterArray(1) = StringTable.GetString(962602)
                    ParameterArray(2) = StringTable.GetString(1192708) + Format(ScoreBeta, "")
                    ParameterArray(3) = ValueFormatter.FormatValue(ObservedProportion, OutputPath)
                    ParameterArray(4) = ValueFormatter.FormatValue(KeyObject, CaptionText)
                    ParameterArray(5) = ValueFormatter.FormatValue(TargetObject, UnitText)
                    ParameterArray(6) = Choose(RowCount, "", StringTable.GetString(199614), StringTable.GetString(199621))

                    ReportPrinter.WriteRow(ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(3), 0, ParameterArray(4), 0, ParameterArray(5), 0, ParameterArray(6), 0, EffectSetting)

                    ParameterArray(1) = StringTable.GetString(962631)
                    ParameterArray(2) = StringTable.GetString(1192717) + Format(ScoreAlpha, "")
                    ParameterArray(3) = ValueFormatter.FormatValue(ObservedProportion, OutputPath)
                    ParameterArray(4) = ValueFormatter.FormatValue(HandleObject, CaptionText)
                    ParameterArray(5) = ValueFormatter.FormatValue(SourceObject, UnitText)
                    ParameterArray(6) = Choose(ColumnCount, "", StringTable.GetString(199614), StringTable.GetString(199621))

                    ReportPrinter.WriteRow(ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(3), 0, ParameterArray(4), 0, ParameterArray(5), 0, ParameterArray(6), 0, EffectSetting)
                    ParameterArray(1) = StringTable.GetString(962660)
                    ParameterArray(2) = Format(ScoreBeta, "") + StringTable.GetString(1192726) + Format(ScoreAlpha, "")
                    ParameterArray(3) = ""
                    ParameterArray(4) = ""
                    ParameterArray(5) = ValueFormatter.FormatValue(ContextObject, UnitText)
                    ParameterArray(6) = Choose(BinCount, "", StringTable.GetString(199614), StringTable.GetString(199621))

                    ReportPrinter.WriteRow(ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(3), 0, ParameterArray(4), 0, ParameterArray(5), 0, ParameterArray(6), 0, EffectSetting)


                    ReportPrinter.WriteBlankLine(EffectSetting)
                    ReportPrinter.WriteBlankLine(EffectSetting)
                End If

            Case Else


                ' In this branch each section rebuilds the three row labels from Beta. It prints
                ' the rows that ColumnSpan selects, rather than a fixed set of three.
                If TotalPages <> 0 Then
                    ' The three labels share Beta and differ only by prefix. Each one heads the
                    ' row for one of the three limit kinds, Both, Lower and Upper.
                    DisplayText = StringTable.GetString(1192741) + ValueFormatter.FormatValue(Beta, OutputPath)
                    DescriptionText = StringTable.GetString(1192758) + ValueFormatter.FormatValue(Beta, OutputPath)
                    HelpText = StringTable.GetString(1192775) + ValueFormatter.FormatValue(Beta, OutputPath)
                    EffectSetting.TitleRuler = RulerList(2)
                    ReportPrinter.WriteTitleBlock(EffectSetting)
                    ReportPrinter.ApplyTabStops(RulerList(1), EffectSetting)
                    ReportPrinter.ApplyFormatting(EffectSetting, 1, 1)
                    EffectSetting.FirstSectionTitle = 1
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(726544) + title2 + Messt, line2a, 0, EffectSetting)
                    ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)
                    ' Ruler 5 is applied here without being set in this branch. The table has four
                    ' columns, with no row-label heading column as in the 420 layout.
                    ReportPrinter.ApplyTabStops(RulerList(5), EffectSetting)
                    PrintRecord(1, d)
                    ReportPrinter.WriteCells(StringTable.GetString(797597), 0, StringTable.GetString(840413), 0, StringTable.GetString(799954), 0, title1, 0, EffectSetting)
                    ReportPrinter.WriteCells(StringTable.GetString(797620), 0, StringTable.GetString(220365), 0, StringTable.GetString(799963), 0, LabelText, 0, EffectSetting)

                    ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)

                    ' The calls run in the order Both, Lower, Upper, which matches the row order
                    ' in the Case Else block below.
                    HypothesisTests.ClassifyCellValues(-1.7E+308, PrimaryBound.Both, StateObject, ReserveObject, WeightA, PassCount)
                    HypothesisTests.ClassifyCellValues(-1.7E+308, PrimaryBound.Lower, StateObject, BufferObject, WeightA, RetryCount)
                    HypothesisTests.ClassifyCellValues(-1.7E+308, PrimaryBound.Upper, StateObject, TokenObject, WeightA, TableHeight)


                    ' Index 1 holds the proportion, indices 2 to 4 hold one value per call, and
                    ' indices 5 to 7 hold the matching Choose texts. The row for ColumnSpan k uses
                    ' 2 + k and 5 + k.
                    ReDim ParameterArray(7)
                    ParameterArray(1) = ValueFormatter.FormatValue(ObservedProportion, OutputPath)
                    ParameterArray(2) = ValueFormatter.FormatValue(ReserveObject, UnitText)
                    ParameterArray(3) = ValueFormatter.FormatValue(BufferObject, UnitText)
                    ParameterArray(4) = ValueFormatter.FormatValue(TokenObject, UnitText)
                    ParameterArray(5) = Choose(PassCount, "", StringTable.GetString(199614), StringTable.GetString(199621))
                    ParameterArray(6) = Choose(RetryCount, "", StringTable.GetString(199614), StringTable.GetString(199621))
                    ParameterArray(7) = Choose(TableHeight, "", StringTable.GetString(199614), StringTable.GetString(199621))

                    ' ColumnSpan chooses which single row to print. For example, 1 prints the
                    ' DescriptionText row with BufferObject and RetryCount's text.
                    Select Case ColumnSpan
                        Case 0
                            ReportPrinter.WriteCells(DisplayText, 0, ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(5), 0, EffectSetting)
                        Case 1
                            ReportPrinter.WriteCells(DescriptionText, 0, ParameterArray(1), 0, ParameterArray(3), 0, ParameterArray(6), 0, EffectSetting)
                        Case 2
                            ReportPrinter.WriteCells(HelpText, 0, ParameterArray(1), 0, ParameterArray(4), 0, ParameterArray(7), 0, EffectSetting)
                        ' Any ColumnSpan other than 0, 1 or 2, including negative values, prints
                        ' all three rows in the order Both, Lower, Upper.
                        Case Else
                            ReportPrinter.WriteCells(DisplayText, 0, ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(5), 0, EffectSetting)
                            ReportPrinter.WriteCells(DescriptionText, 0, ParameterArray(1), 0, ParameterArray(3), 0, ParameterArray(6), 0, EffectSetting)
                            ReportPrinter.WriteCells(HelpText, 0, ParameterArray(1), 0, ParameterArray(4), 0, ParameterArray(7), 0, EffectSetting)
                    End Select


                    ReportPrinter.WriteBlankLine(EffectSetting)
                    ReportPrinter.WriteBlankLine(EffectSetting)

                End If


                If PageIndex <> 0 Then
                    DisplayText = StringTable.GetString(1192741) + ValueFormatter.FormatValue(Beta, OutputPath)
                    DescriptionText = StringTable.GetString(1192758) + ValueFormatter.FormatValue(Beta, OutputPath)
                    HelpText = StringTable.GetString(1192775) + ValueFormatter.FormatValue(Beta, OutputPath)
                    EffectSetting.TitleRuler = RulerList(2)
                    ReportPrinter.WriteTitleBlock(EffectSetting)
                    ReportPrinter.ApplyTabStops(RulerList(1), EffectSetting)
                    ReportPrinter.ApplyFormatting(EffectSetting, 1, 1)
                    EffectSetting.FirstSectionTitle = 1
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(617236) + title2 + Messt, line2a, 0, EffectSetting)
                    ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)
                    ReportPrinter.ApplyTabStops(RulerList(6), EffectSetting)
                    ' From this section on, Case Else passes 2 to PrintRecord where the other
                    ' sections pass 1.
                    PrintRecord(2, d)
                    ' These are five-column header lines. The empty third cell on the first line
                    ' is filled by the second line, above the CaptionText column.
                    ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(840413), 0, "", 0, StringTable.GetString(799954), 0, title1, 0, EffectSetting)
                    ReportPrinter.WriteRow(StringTable.GetString(797620), 0, StringTable.GetString(220365), 0, StringTable.GetString(1120532), 0, StringTable.GetString(799963), 0, LabelText, 0, EffectSetting)

                    ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)

                    ' Each call takes its lower limit from LowerHypoTail and its upper limit from
                    ' UpperHypoTail, for the Both, Lower and Upper parts in turn.
                    HypothesisTests.ClassifyCellValues(LowerHypoTail.Both, UpperHypoTail.Both, MarkerObject, ContextObject, WeightA, BinCount)
                    HypothesisTests.ClassifyCellValues(LowerHypoTail.Lower, UpperHypoTail.Lower, HandleObject, SourceObject, WeightA, ColumnCount)
                    HypothesisTests.ClassifyCellValues(LowerHypoTail.Upper, UpperHypoTail.Upper, KeyObject, TargetObject, WeightA, RowCount)


                    ' Index 1 holds the proportion, 2 to 4 the CaptionText values, 5 to 7 the
                    ' UnitText values, and 8 to 10 the Choose texts. Row k uses 2 + k, 5 + k and 8
                    ' + k; for example, ColumnSpan = 2 uses 4, 7 and 10.
                    ReDim ParameterArray(10)
                    ParameterArray(1) = ValueFormatter.FormatValue(ObservedProportion, OutputPath)
                    ParameterArray(2) = ValueFormatter.FormatValue(MarkerObject, CaptionText)
                    ParameterArray(3) = ValueFormatter.FormatValue(HandleObject, CaptionText)
                    ParameterArray(4) = ValueFormatter.FormatValue(KeyObject, CaptionText)
                    ParameterArray(5) = ValueFormatter.FormatValue(ContextObject, UnitText)
                    ParameterArray(6) = ValueFormatter.FormatValue(SourceObject, UnitText)
                    ParameterArray(7) = ValueFormatter.FormatValue(TargetObject, UnitText)
                    ParameterArray(8) = Choose(BinCount, "", StringTable.GetString(199614), StringTable.GetString(199621))
                    ParameterArray(9) = Choose(ColumnCount, "", StringTable.GetString(199614), StringTable.GetString(199621))
                    ParameterArray(10) = Choose(RowCount, "", StringTable.GetString(199614), StringTable.GetString(199621))

                    ' This follows the same ColumnSpan rule as the first Case Else section: 0, 1
                    ' or 2 print one row, and any other value prints all three.
                    Select Case ColumnSpan
                        Case 0
                            ReportPrinter.WriteRow(DisplayText, 0, ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(5), 0, ParameterArray(8), 0, EffectSetting)
                        Case 1
                            ReportPrinter.WriteRow(DescriptionText, 0, ParameterArray(1), 0, ParameterArray(3), 0, ParameterArray(6), 0, ParameterArray(9), 0, EffectSetting)
                        Case 2
                            ReportPrinter.WriteRow(HelpText, 0, ParameterArray(1), 0, ParameterArray(4), 0, ParameterArray(7), 0, ParameterArray(10), 0, EffectSetting)
                        Case Else
                            ReportPrinter.WriteRow(DisplayText, 0, ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(5), 0, ParameterArray(8), 0, EffectSetting)
                            ReportPrinter.WriteRow(DescriptionText, 0, ParameterArray(1), 0, ParameterArray(3), 0, ParameterArray(6), 0, ParameterArray(9), 0, EffectSetting)
                            ReportPrinter.WriteRow(HelpText, 0, ParameterArray(1), 0, ParameterArray(4), 0, ParameterArray(7), 0, ParameterArray(10), 0, EffectSetting)
                    End Select
                    ReportPrinter.WriteBlankLine(EffectSetting)
                    ReportPrinter.WriteBlankLine(EffectSetting)
                End If


                ' The limits come from LowerHypoBound and SecondaryBound. The results go into
                ' their own set of fields, so they do not overwrite the values the PageIndex
                ' section printed.
                If LineCount <> 0 Then
                    DisplayText = StringTable.GetString(1192741) + ValueFormatter.FormatValue(Beta, OutputPath)
                    DescriptionText = StringTable.GetString(1192758) + ValueFormatter.FormatValue(Beta, OutputPath)
                    HelpText = StringTable.GetString(1192775) + ValueFormatter.FormatValue(Beta, OutputPath)
                    EffectSetting.TitleRuler = RulerList(2)
                    ReportPrinter.WriteTitleBlock(EffectSetting)
                    ReportPrinter.ApplyTabStops(RulerList(1), EffectSetting)
                    ReportPrinter.ApplyFormatting(EffectSetting, 1, 1)
                    EffectSetting.FirstSectionTitle = 1
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(617263) + title2 + Messt, line2a, 0, EffectSetting)
                    ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)
                    ReportPrinter.ApplyTabStops(RulerList(6), EffectSetting)
                    PrintRecord(2, d)
                    ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(840413), 0, "", 0, StringTable.GetString(799954), 0, title1, 0, EffectSetting)
                    ReportPrinter.WriteRow(StringTable.GetString(797620), 0, StringTable.GetString(220365), 0, StringTable.GetString(1120532), 0, StringTable.GetString(799963), 0, LabelText, 0, EffectSetting)

                    ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)

                    HypothesisTests.ClassifyCellValues(LowerHypoBound.Both, SecondaryBound.Both, StatusObject, SenderObject, WeightA, TableWidth)
                    HypothesisTests.ClassifyCellValues(LowerHypoBound.Lower, SecondaryBound.Lower, TagObject, ReceiverObject, WeightA, SampleEnd)
                    HypothesisTests.ClassifyCellValues(LowerHypoBound.Upper, SecondaryBound.Upper, OwnerObject, PayloadObject, WeightA, SampleStart)


                    ReDim ParameterArray(10)
                    ParameterArray(1) = ValueFormatter.FormatValue(ObservedProportion, OutputPath)
                    ParameterArray(2) = ValueFormatter.FormatValue(StatusObject, CaptionText)
                    ParameterArray(3) = ValueFormatter.FormatValue(TagObject, CaptionText)
                    ParameterArray(4) = ValueFormatter.FormatValue(OwnerObject, CaptionText)
                    ParameterArray(5) = ValueFormatter.FormatValue(SenderObject, UnitText)
                    ParameterArray(6) = ValueFormatter.FormatValue(ReceiverObject, UnitText)
                    ParameterArray(7) = ValueFormatter.FormatValue(PayloadObject, UnitText)
                    ' TableWidth, SampleEnd and SampleStart select the texts here in the same way
                    ' as the counts in the other sections: 1 gives an empty cell, 2 and 3 give
                    ' table strings, and any other value gives Nothing.
                    ParameterArray(8) = Choose(TableWidth, "", StringTable.GetString(199614), StringTable.GetString(199621))
                    ParameterArray(9) = Choose(SampleEnd, "", StringTable.GetString(199614), StringTable.GetString(199621))
                    ParameterArray(10) = Choose(SampleStart, "", StringTable.GetString(199614), StringTable.GetString(199621))

                    Select Case ColumnSpan
                        Case 0
                            ReportPrinter.WriteRow(DisplayText, 0, ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(5), 0, ParameterArray(8), 0, EffectSetting)
                        Case 1
                            ReportPrinter.WriteRow(DescriptionText, 0, ParameterArray(1), 0, ParameterArray(3), 0, ParameterArray(6), 0, ParameterArray(9), 0, EffectSetting)
                        Case 2
                            ReportPrinter.WriteRow(HelpText, 0, ParameterArray(1), 0, ParameterArray(4), 0, ParameterArray(7), 0, ParameterArray(10), 0, EffectSetting)
                        Case Else
                            ReportPrinter.WriteRow(DisplayText, 0, ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(5), 0, ParameterArray(8), 0, EffectSetting)
                            ReportPrinter.WriteRow(DescriptionText, 0, ParameterArray(1), 0, ParameterArray(3), 0, ParameterArray(6), 0, ParameterArray(9), 0, EffectSetting)
                            ReportPrinter.WriteRow(HelpText, 0, ParameterArray(1), 0, ParameterArray(4), 0, ParameterArray(7), 0, ParameterArray(10), 0, EffectSetting)
                    End Select
                    ReportPrinter.WriteBlankLine(EffectSetting)
                    ReportPrinter.WriteBlankLine(EffectSetting)
                End If


                ' The limits come from UpperHypoBound and TertiaryBound, and the results go into a
                ' third separate set of fields. The layout matches the two sections before it.
                If FontSize <> 0 Then
                    DisplayText = StringTable.GetString(1192741) + ValueFormatter.FormatValue(Beta, OutputPath)
                    DescriptionText = StringTable.GetString(1192758) + ValueFormatter.FormatValue(Beta, OutputPath)
                    HelpText = StringTable.GetString(1192775) + ValueFormatter.FormatValue(Beta, OutputPath)
                    EffectSetting.TitleRuler = RulerList(2)
                    ReportPrinter.WriteTitleBlock(EffectSetting)
                    ReportPrinter.ApplyTabStops(RulerList(1), EffectSetting)
                    ReportPrinter.ApplyFormatting(EffectSetting, 1, 1)
                    EffectSetting.FirstSectionTitle = 1
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(617322) + title2 + Messt, line2a, 0, EffectSetting)
                    ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)
                    ReportPrinter.ApplyTabStops(RulerList(6), EffectSetting)
                    PrintRecord(2, d)
                    ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(840413), 0, "", 0, StringTable.GetString(799954), 0, title1, 0, EffectSetting)
                    ReportPrinter.WriteRow(StringTable.GetString(797620), 0, StringTable.GetString(220365), 0, StringTable.GetString(1120532), 0, StringTable.GetString(799963), 0, LabelText, 0, EffectSetting)

                    ReportPrinter.ApplyFormatting(EffectSetting, 0, 0)

                    HypothesisTests.ClassifyCellValues(UpperHypoBound.Both, TertiaryBound.Both, MetaObject, OptionObject, WeightA, MinSteps)
                    HypothesisTests.ClassifyCellValues(UpperHypoBound.Lower, TertiaryBound.Lower, LabelObject, FlagObject, WeightA, MaxSteps)
                    HypothesisTests.ClassifyCellValues(UpperHypoBound.Upper, TertiaryBound.Upper, ScratchObject, MaskObject, WeightA, IterationLimit)


                    ReDim ParameterArray(10)
                    ParameterArray(1) = ValueFormatter.FormatValue(ObservedProportion, OutputPath)
                    ParameterArray(2) = ValueFormatter.FormatValue(MetaObject, CaptionText)
                    ParameterArray(3) = ValueFormatter.FormatValue(LabelObject, CaptionText)
                    ParameterArray(4) = ValueFormatter.FormatValue(ScratchObject, CaptionText)
                    ParameterArray(5) = ValueFormatter.FormatValue(OptionObject, UnitText)
                    ParameterArray(6) = ValueFormatter.FormatValue(FlagObject, UnitText)
                    ParameterArray(7) = ValueFormatter.FormatValue(MaskObject, UnitText)
                    ParameterArray(8) = Choose(MinSteps, "", StringTable.GetString(199614), StringTable.GetString(199621))
                    ParameterArray(9) = Choose(MaxSteps, "", StringTable.GetString(199614), StringTable.GetString(199621))
                    ParameterArray(10) = Choose(IterationLimit, "", StringTable.GetString(199614), StringTable.GetString(199621))

                    ' This uses the same index rule as the sections above. For example, ColumnSpan
                    ' = 0 prints DisplayText with entries 1, 2, 5 and 8.
                    Select Case ColumnSpan
                        Case 0
                            ReportPrinter.WriteRow(DisplayText, 0, ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(5), 0, ParameterArray(8), 0, EffectSetting)
                        Case 1
                            ReportPrinter.WriteRow(DescriptionText, 0, ParameterArray(1), 0, ParameterArray(3), 0, ParameterArray(6), 0, ParameterArray(9), 0, EffectSetting)
                        Case 2
                            ReportPrinter.WriteRow(HelpText, 0, ParameterArray(1), 0, ParameterArray(4), 0, ParameterArray(7), 0, ParameterArray(10), 0, EffectSetting)
                        Case Else
                            ReportPrinter.WriteRow(DisplayText, 0, ParameterArray(1), 0, ParameterArray(2), 0, ParameterArray(5), 0, ParameterArray(8), 0, EffectSetting)
                            ReportPrinter.WriteRow(DescriptionText, 0, ParameterArray(1), 0, ParameterArray(3), 0, ParameterArray(6), 0, ParameterArray(9), 0, EffectSetting)
                            ReportPrinter.WriteRow(HelpText, 0, ParameterArray(1), 0, ParameterArray(4), 0, ParameterArray(7), 0, ParameterArray(10), 0, EffectSetting)
                    End Select

                    ' Every section in the method ends with two blank lines, which separate it
                    ' from whatever follows it on the page.
                    ReportPrinter.WriteBlankLine(EffectSetting)
                    ReportPrinter.WriteBlankLine(EffectSetting)
                End If
        End Select
    End Sub

End Class
End Namespace
