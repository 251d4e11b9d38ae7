' Writes two report sections for one Layer of QcParams: a capability table, then a goodness-of-fit
' table that checks the data against a normal curve with the same mean and sigma. The first
' section prints rows of lower, centre and upper cells: control limits, spec limits, z values,
' percentages and capability indices. A summary line with the count, sigma and Top follows. The
' second section bins the data into seven classes and compares each class's observed Freq with its
' normal expected count. It pools classes into chi-square terms, then prints the sum and its
' p-value, followed by two further statistic and p-value pairs that this method does not set, each
' judged against Top. Orientation carries layout state between ReportPrinter calls, so tab stops
' and formatting are applied before the rows they shape.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class CapabilityCalculator
    Private Sub WriteCapabilityTables()
        NoteWriter.AppendText(Panel.RichTextBox_Notes, Tokens(139))
        Orientation.TitleRuler = Rulers(6)
        Call ReportPrinter.WriteTitleBlock(Orientation)
        Call ReportPrinter.ApplyTabStops(Rulers(1), Orientation)
        ReportSettings.PageLayout.OutputWidth = 12
        Call ProgressReporter.DoEvents()
        Call ReportPrinter.ApplyFormatting(Orientation, 1, 1)
        Orientation.FirstSectionTitle = 1
        Call ReportPrinter.WriteSection(Tokens(139) & Footer, Tokens(139) & Footer, 0, Orientation)
        Call ReportPrinter.AddSectionEntry(126, 139, Section, Sections)
        Call ReportPrinter.ApplyTabStops(Rulers(3), Orientation)

        '*******Heading for the Capability Table
        Call ReportPrinter.WriteCells(Tokens(100), 0, Tokens(7), 0, Tokens(101), 0, Tokens(8), 0, Orientation)
        ' Formatting is reset to 0, 0 after the heading cells and the ruler is applied again, so
        ' the body rows are laid out on the Rulers(3) columns.
        Call ReportPrinter.ApplyFormatting(Orientation, 0, 0)
        Call ReportPrinter.ApplyTabStops(Rulers(3), Orientation)
        ' Each limit row is a label followed by lower, mean and upper cells for the current Layer;
        ' value cells pass Index, while label cells pass 0.
        Call ReportPrinter.WriteCells(Tokens(50), 0, QcParams.cl3Lower(Layer), Index, QcParams.Mean(Layer), Index, QcParams.cl3upper(Layer), Index, Orientation)
        Call ReportPrinter.WriteCells(Tokens(75), 0, QcParams.cl4lower(Layer), Index, QcParams.Mean(Layer), Index, QcParams.cl4upper(Layer), Index, Orientation)

        ' A fresh array keeps any spec that is not shown as Nothing, and a spec is shown only when
        ' its flag is -1, the value VB uses for True. Slots 0 and 4 to 6 are not used.
        Payloads = New Object(6) {}
        If (QcParams.LowerSpecFlag = -1) Then
            Payloads(1) = QcParams.LowerSpec
        End If
        If (QcParams.TargetFlag = -1) Then
            Payloads(2) = QcParams.Target
        End If
        If (QcParams.UpperSpecFlag = -1) Then
            Payloads(3) = QcParams.UpperSpec
        End If
        Call ReportPrinter.WriteCells(Tokens(40), 0, Payloads(1), Index, Payloads(2), Index, Payloads(3), Index, Orientation)

        ' All z values, percentages and indices share one format string, so they print with one
        ' numeric layout; the percentage and cpk1/cpk2 rows leave the centre cell empty.
        Call ReportPrinter.WriteCells(Tokens(41), 0,
            ValueFormatter.FormatValue(QcParams.zlower(Layer), StringTable.GetString(892374)), Index,
            ValueFormatter.FormatValue(QcParams.ztarget(Layer), StringTable.GetString(892374)), Index,
            ValueFormatter.FormatValue(QcParams.zupper(Layer), StringTable.GetString(892374)), Index, Orientation)
        Call ReportPrinter.WriteCells(Tokens(42), 0,
            ValueFormatter.FormatValue(QcParams.PrcntLs(Layer), StringTable.GetString(892374)), Index,
            "", 0,
            ValueFormatter.FormatValue(QcParams.PrcntUs(Layer), StringTable.GetString(892374)), Index, Orientation)
        Call ReportPrinter.WriteCells(Tokens(43), 0,
            ValueFormatter.FormatValue(QcParams.cpk1(Layer), StringTable.GetString(892374)), Index,
            "", 0,
            ValueFormatter.FormatValue(QcParams.cpk2(Layer), StringTable.GetString(892374)), Index, Orientation)
        Call ReportPrinter.WriteCells(Tokens(44), 0,
            ValueFormatter.FormatValue(QcParams.cpLower(Layer), StringTable.GetString(892374)), Index,
            ValueFormatter.FormatValue(QcParams.CP(Layer), StringTable.GetString(892374)), Index,
            ValueFormatter.FormatValue(QcParams.cpUpper(Layer), StringTable.GetString(892374)), Index, Orientation)
        Call ReportPrinter.WriteCells(Tokens(45), 0,
            ValueFormatter.FormatValue(QcParams.cpkLower(Layer), StringTable.GetString(892374)), Index,
            ValueFormatter.FormatValue(QcParams.cpk(Layer), StringTable.GetString(892374)), Index,
            ValueFormatter.FormatValue(QcParams.cpkUpper(Layer), StringTable.GetString(892374)), Index, Orientation)

        Title = Tokens(38) & StringTable.GetString(567839) & Format(QcParams.capcount(Layer))
        If (Index <> 0) Then
            ' With a nonzero Index, sigma is narrowed to Single before Format, so fewer
            ' significant digits are printed than for the Double.
            Title = Title & StringTable.GetString(988196) & Format(CSng(QcParams.Sigma(Layer)))
        Else
            Title = Title & StringTable.GetString(988196) & Format(QcParams.Sigma(Layer))
        End If
        Title = Title & StringTable.GetString(198178) & Tokens(102) & StringTable.GetString(567839) & ValueFormatter.FormatValue(Top, StringTable.GetString(892374))
        Call ReportPrinter.WriteCells(Title, 0, Orientation)
        Call ReportPrinter.WriteBlankLine(Orientation)

        Call ReportPrinter.WriteTitleBlock(Orientation)
        ReportSettings.PageLayout.OutputWidth = 15
        Call ReportPrinter.ApplyFormatting(Orientation, 1, 1)
        Orientation.FirstSectionTitle = 1
        Call ReportPrinter.WriteSection(StringTable.GetString(988219), StringTable.GetString(988219), 0, Orientation)
        Call ReportPrinter.AddSectionEntry(127, 103, Section, Sections)
        Call ReportPrinter.ApplyTabStops(Rulers(5), Orientation)
        Orientation.Underline = 0
        ' Two header rows, the first plain and the second underlined, give nine columns: the two
        ' class bounds, then observed, expected and difference as counts, the same three as
        ' percentages, and the term's chi-square contribution.
        Call ReportPrinter.WriteRow(Tokens(7), 0, Tokens(8), 0, Tokens(105), 0, Tokens(107), 0, Tokens(106), 0,
            Tokens(105), 0, Tokens(107), 0, Tokens(106), 0, Tokens(109), 0, Orientation)
        Orientation.Underline = -1
        Call ReportPrinter.WriteRow(Tokens(104), 0, Tokens(104), 0, Tokens(38), 0, Tokens(38), 0, Tokens(38), 0,
            Tokens(108), 0, Tokens(108), 0, Tokens(108), 0, Tokens(115), 0, Orientation)
        Call ReportPrinter.ApplyFormatting(Orientation, 0, 0)
        Call ReportPrinter.ApplyTabStops(Rulers(8), Orientation)

        ' Left is the chi-square sum and PointCount the number of pooled terms. Errors and
        ' Bandwidth hold the expected and observed counts of the open term, and Maximum and Step
        ' hold the cumulative expected and observed counts. SectionCount tracks tail folding: 0
        ' none, 1 just folded, 2 closed.
        Left = 0.0#
        PointCount = 0
        Errors = 0.0#
        Bandwidth = 0.0#
        Maximum = 0.0#
        [Step] = 0.0#
        SectionCount = 0
        ' With no values no class rows are written and the divisions by capcount are never
        ' reached; the statistic stays 0.
        If (QcParams.capcount(Layer) > 0) Then
            ' Classes 2 and 8 are the open tails below -2.5 and above +2.5 sigma, so each fills
            ' only the bound on its finite side; classes 3 to 7 take consecutive Curvatures
            ' entries as their z bounds.
            For Marker = 2 To 8
                Payloads = New Object(9) {}
                If (Marker = 2) Then
                    Kurtosis = -2.5 * QcParams.Sigma(Layer) + QcParams.Mean(Layer)
                    ' Example: the normal CDF at -2.5 is about 0.0062, so with capcount 100 the
                    ' lower tail expects about 0.62 values, too few to close a term, and it is
                    ' pooled with the next class.
                    Scaling = NormalDistribution.NormalCdf(-2.5#)
                    Payloads(2) = Kurtosis
                ElseIf (Marker = 8) Then
                    Kurtosis = 2.5 * QcParams.Sigma(Layer) + QcParams.Mean(Layer)
                    Scaling = 1 - NormalDistribution.NormalCdf(2.5#)
                    Payloads(1) = Kurtosis
                Else
                    ' Bounds are z scores: the normal CDF turns them into probability mass for the
                    ' class, and mean plus z times sigma turns them into data units for display.
                    Torsion = Curvatures(Marker - 1)
                    Modulus = Curvatures(Marker)

                    Pitch = NormalDistribution.NormalCdf(Torsion)
                    Roll = NormalDistribution.NormalCdf(Modulus)

                    Scaling = Roll - Pitch
                    Kurtosis = Torsion * QcParams.Sigma(Layer) + QcParams.Mean(Layer)
                    Probability = Modulus * QcParams.Sigma(Layer) + QcParams.Mean(Layer)
                    Payloads(1) = Kurtosis
                    Payloads(2) = Probability
                End If
                ' Low is this class's expected count; Sum is the cumulative expected fraction so
                ' far.
                Low = Scaling * QcParams.capcount(Layer)
                Maximum = Maximum + Low
                [Step] = [Step] + QcParams.Freq(Layer, Marker)
                Sum = Maximum / QcParams.capcount(Layer)
                Errors = Errors + Low
                Bandwidth = Bandwidth + QcParams.Freq(Layer, Marker)
                ' The first time the expected fraction passes 0.95, whatever is not yet expected
                ' and not yet observed is added to the open term, folding the remaining upper
                ' classes in. Example: capcount 100, Maximum 97 and Step 95 add 3 expected and 5
                ' observed.
                If (Sum > 0.95) And (SectionCount = 0) Then
                    Errors = Errors + QcParams.capcount(Layer) - Maximum
                    Bandwidth = Bandwidth + QcParams.capcount(Layer) - [Step]
                    SectionCount = 1
                End If
                ' A term is closed when pooled expected exceeds 5, at the last class, or when the
                ' tail has just been folded in. After the folded-in tail term is closed
                ' (SectionCount 2), no further terms are counted.
                If ((Errors > 5.0#) Or (Marker = 8) Or (SectionCount = 1)) And (SectionCount < 2) Then
                    PointCount = PointCount + 1
                    ' Pearson term (O - E) squared over E for the pooled counts; both pools are
                    ' then reset for the next term.
                    Height = (Bandwidth - Errors) * (Bandwidth - Errors) / Errors
                    Errors = 0.0#
                    Bandwidth = 0.0#
                    If (SectionCount = 1) Then
                        SectionCount = 2
                    End If
                Else
                    ' Classes that only feed a pool, or come after the folded tail, show 0 in the
                    ' last column.
                    Height = 0.0#
                End If

                Left = Left + Height
                ' Columns 3 to 8 always use this class's own observed and expected counts, not the
                ' pooled ones; only the last column reflects pooling.
                Payloads(3) = ValueFormatter.FormatValue((QcParams.Freq(Layer, Marker)), StringTable.GetString(907501))
                Payloads(4) = ValueFormatter.FormatValue(Scaling * QcParams.capcount(Layer), StringTable.GetString(907501))
                Power = QcParams.Freq(Layer, Marker) - Scaling * QcParams.capcount(Layer)
                Payloads(5) = ValueFormatter.FormatValue(Power, StringTable.GetString(907501))
                Payloads(6) = ValueFormatter.FormatValue(100 * QcParams.Freq(Layer, Marker) / QcParams.capcount(Layer), StringTable.GetString(907501))
                Payloads(7) = ValueFormatter.FormatValue(100 * Scaling, StringTable.GetString(907501))
                Power = 100 * QcParams.Freq(Layer, Marker) / QcParams.capcount(Layer) - 100 * Scaling
                Payloads(8) = ValueFormatter.FormatValue(Power, StringTable.GetString(907501))
                Payloads(9) = ValueFormatter.FormatValue(Height, StringTable.GetString(894086))
                Call ReportPrinter.WriteRow(Payloads(1), Index, Payloads(2), Index, Payloads(3), Index, Payloads(4), Index, Payloads(5), Index,
                    Payloads(6), Index, Payloads(7), Index, Payloads(8), Index, Payloads(9), Index, Orientation)
            Next Marker
        Else
            Left = 0.0#
            Height = 0.0#
        End If

        Call ProgressReporter.DoEvents()
        ' In the totals row both observed and expected show capcount, with zero difference and 100
        ' percent, and Left is shown as the chi-square sum.
        Payloads = New Object(9) {}
        Payloads(3) = ValueFormatter.FormatValue(QcParams.capcount(Layer), StringTable.GetString(907501))
        Payloads(4) = ValueFormatter.FormatValue(QcParams.capcount(Layer), StringTable.GetString(907501))
        Payloads(5) = ValueFormatter.FormatValue(0, StringTable.GetString(907501))
        Payloads(6) = ValueFormatter.FormatValue(100, StringTable.GetString(907501))
        Payloads(7) = ValueFormatter.FormatValue(100, StringTable.GetString(907501))
        Payloads(8) = ValueFormatter.FormatValue(0, StringTable.GetString(907501))
        Payloads(9) = ValueFormatter.FormatValue(Left, StringTable.GetString(894086))
        Call ReportPrinter.WriteRow(Tokens(48), 0, StringTable.GetString(50054), 0, Payloads(3), Index, Payloads(4), Index, Payloads(5), Index,
            Payloads(6), Index, Payloads(7), Index, Payloads(8), Index, Payloads(9), Index, Orientation)
        Call ReportPrinter.WriteBlankLine(Orientation)

        ' Degrees of freedom are the number of terms minus 1, one less when FixedMeanInt is 0, and
        ' one less when DecimalPlaces is 0. Example: 5 terms with both at 0 give 2.
        Counter = PointCount - 1
        If (QcParams.FixedMeanInt = 0) Then
            Counter = Counter - 1
        End If
        If (DecimalPlaces = 0) Then
            Counter = Counter - 1
        End If
        ' With fewer than one degree of freedom, including the no-data case, no CDF is evaluated
        ' and a p-value of 0 is reported.
        If (Counter >= 1) Then
            Minimum = 1.0# - NormalDistribution.ChiSquareCdf(Left, Counter)
        Else
            Minimum = 0.0#
        End If
        ' The p-value is compared with Top to pick one of two verdict strings, which is placed
        ' inside the result line.
        If (Minimum < Top) Then
            Title = StringTable.GetString(967627)
        Else
            Title = StringTable.GetString(988304)
        End If
        Title = StringTable.GetString(988329) & Format(Left, StringTable.GetString(894086)) & StringTable.GetString(988388) & Format(Minimum, StringTable.GetString(892374)) & StringTable.GetString(988421) & Title & StringTable.GetString(198807)
        Call ReportPrinter.WriteCells(Title, 0, Orientation)

        ' The second result line uses the same layout, with Velocity as its statistic and
        ' Acceleration as its p-value.
        If (Acceleration < Top) Then
            Title = StringTable.GetString(967627)
        Else
            Title = StringTable.GetString(988304)
        End If
        Title = StringTable.GetString(988478) & Format(Velocity, StringTable.GetString(894086)) & StringTable.GetString(988388) & Format(Acceleration, StringTable.GetString(892374)) & StringTable.GetString(988421) & Title & StringTable.GetString(198807)
        Call ReportPrinter.WriteCells(Title, 0, Orientation)

        ' The third result line does the same with StartX as the statistic and EndX as the
        ' p-value.
        If (EndX < Top) Then
            Title = StringTable.GetString(967627)
        Else
            Title = StringTable.GetString(988304)
        End If
        Title = StringTable.GetString(988541) & Format(StartX, StringTable.GetString(894086)) & StringTable.GetString(988388) & Format(EndX, StringTable.GetString(892374)) & StringTable.GetString(988421) & Title & StringTable.GetString(198807)
        Call ReportPrinter.WriteCells(Title, 0, Orientation)
        Title = ""
        Call ReportPrinter.WriteBlankLine(Orientation)
    End Sub
End Class
End Namespace
