' Writes the equivalence section of a scatter-plot report. It prints a title block and three
' header rows, then three result rows that each check whether an interval lies inside an
' acceptance range. When both columns have measures and Chi is nonzero, it also writes three text
' tables that restate those rows. Each shown value is a percentage of _centerX, the average of two
' column means, computed as (x / _centerX + 1) * 100. Each row stores its pass or fail outcome in
' a flag (TieCount, IterationCount, DecimalPlaces), and the matching table reads that flag to pick
' its wording, so the rows must be written before the tables.
Namespace Reporting
Partial Friend NotInheritable Class ScatterPlotBuilder

    Private Sub WriteEquivalenceSection()
        HeData.FirstSectionTitle = 1
        ' Chi sets the indent here and also decides at the end whether the three tables are
        ' written at all.
        ReportSettings.PageLayout.TitleIndent = If(Chi <> 0, 25, 8)
        HeData.TitleRuler = _rulers(1)

        ReportPrinter.WriteTitleBlock(HeData)

        ReportPrinter.ApplyTabStops(_rulers(5), HeData)

        ' Arguments 1, 1 apply to the three header rows only; the call with 0, 0 below switches
        ' back before the result rows.
        ReportPrinter.ApplyFormatting(HeData, 1, 1)

        ReportPrinter.WriteSection(StringTable.GetString(636789), 0, HeData)

        ReportPrinter.WriteBlankLine(HeData)

        ' Each row call takes six cells, each followed by its offset, and ends with HeData; the
        ' second and third cells of this row have OutputPath appended.
        ReportPrinter.WriteRow("", 0, StringTable.GetString(84070), 0, _
            StringTable.GetString(416322) & OutputPath, 0, _
            StringTable.GetString(416393) & OutputPath, 0, _
            StringTable.GetString(84133), 0, StringTable.GetString(962683), 0, HeData)

        ReportPrinter.WriteRow("", 0, StringTable.GetString(962660), 0, _
            StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, _
            StringTable.GetString(962660), 0, StringTable.GetString(962660), 0, HeData)

        ' The last cell of the third header row comes from _defaultLabel rather than the string
        ' table.
        ReportPrinter.WriteRow(StringTable.GetString(869722), 0, StringTable.GetString(823061), 0, _
            StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, _
            StringTable.GetString(823061), 0, _defaultLabel, 0, HeData)

        ReportPrinter.ApplyFormatting(HeData, 0, 0)

        ' Every percentage below divides by this value, so a zero center gives infinite or NaN
        ' results rather than an exception. For example, means 40 and 60 give a center of 50.
        _centerX = (_columns(1).Values(1).Mean + _columns(2).Values(2).Mean) / 2

        ' With nonzero DegreesOfFreedom, Tolerance and LowerBound are read as percentages of the
        ' center: Tolerance 20 with center 50 gives Sigma 10, shown as (10 / 50 + 1) * 100 = 120.
        ' Otherwise they are used as absolute offsets.
        If DegreesOfFreedom <> 0 Then
            Sigma = _centerX * (Tolerance / 100.0#)
            ZScore = _centerX * (LowerBound / 100.0#)
        Else
            Sigma = Tolerance
            ZScore = LowerBound
        End If

        ' Indices 0 to 7 exist, but only 1 to 6 are used, one per row cell.
        _cellValues = New Object(7) {}
        _cellValues(1) = StringTable.GetString(972275)
        ' ZScore -10 with center 50 is shown as (-0.2 + 1) * 100 = 80.
        _cellValues(2) = ValueFormatter.FormatValue((ZScore / _centerX + 1) * 100.0#, FileName)
        _cellValues(3) = ValueFormatter.FormatValue((SecondSample.LowerLimit / _centerX + 1) * 100.0#, FileName)
        _cellValues(4) = ValueFormatter.FormatValue((SecondSample.UpperLimit / _centerX + 1) * 100.0#, FileName)
        _cellValues(5) = ValueFormatter.FormatValue((Sigma / _centerX + 1) * 100.0#, FileName)

        ' The row passes only when the sample limits lie strictly inside (ZScore, Sigma); an equal
        ' limit fails. TieCount keeps this outcome for the first table.
        If ZScore < SecondSample.LowerLimit And Sigma > SecondSample.UpperLimit Then
            _cellValues(6) = StringTable.GetString(199614)
            TieCount = 1
        Else
            _cellValues(6) = StringTable.GetString(199621)
            TieCount = 0
        End If

        ' The first three cells use offset 0 and the last three use Offset2; the two later result
        ' rows use the same layout.
        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _
            _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, HeData)

        _cellValues(1) = StringTable.GetString(972302)

        _cellValues(2) = ValueFormatter.FormatValue((ZScore / _centerX + 1) * 100.0#, FileName)

        ' The second row checks a symmetric interval from -Phi to Phi in place of the sample
        ' limits.
        _cellValues(3) = ValueFormatter.FormatValue((-Phi / _centerX + 1) * 100.0#, FileName)

        _cellValues(4) = ValueFormatter.FormatValue((Phi / _centerX + 1) * 100.0#, FileName)

        _cellValues(5) = ValueFormatter.FormatValue((Sigma / _centerX + 1) * 100.0#, FileName)

        ' The rule is the same as in the first row; IterationCount keeps the outcome for the
        ' second table.
        If ZScore < -Phi And Sigma > Phi Then
            _cellValues(6) = StringTable.GetString(199614)

            IterationCount = 1
        Else
            _cellValues(6) = StringTable.GetString(199621)

            IterationCount = 0
        End If

        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _
            _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, HeData)

        ' Omega is (1/n1 + 1/n2) / 4, where each n is Values(1).Count of its column; n1 = n2 = 10
        ' gives (0.1 + 0.1) / 4 = 0.05.
        Omega = (1 / _columns(1).Values(1).Count + 1 / _columns(2).Values(1).Count) / 4

        ' Alpha is worked out the same way as _centerX; Beta averages the other two means.
        Alpha = (_columns(1).Values(1).Mean + _columns(2).Values(2).Mean) / 2

        Beta = (_columns(1).Values(2).Mean + _columns(2).Values(1).Mean) / 2

        ' Threshold is n1 + n2 - 2. It is both the degrees of freedom for TQuantile and the
        ' divisor of the three pooled sums, so n1 + n2 = 2 divides by zero.
        Threshold = _columns(1).Values(1).Count + _columns(2).Values(1).Count - 2

        ' The pooled terms mix the columns: column 1 CrossSumX with column 2 CrossSumY here, the
        ' reverse for Gamma, and both CrossSum values for InterquartileRange.
        Quantile2 = (_columns(1).Values(1).CrossSumX + _columns(2).Values(1).CrossSumY) / Threshold

        Gamma = (_columns(2).Values(1).CrossSumX + _columns(1).Values(1).CrossSumY) / Threshold

        InterquartileRange = (_columns(2).Values(1).CrossSum + _columns(1).Values(1).CrossSum) / Threshold

        ' _currentValue 0.05 asks for the 0.95 quantile of the t distribution with Threshold
        ' degrees of freedom.
        Zeta = NormalDistribution.TQuantile(1 - _currentValue, Threshold)

        ' Xi and Nu divide Alpha and Beta by the square roots of their scaled pooled terms; the
        ' ratio interval is computed only when both exceed Zeta, so a negative Alpha or Beta skips
        ' it.
        Xi = Alpha / Math.Sqrt(Omega * Quantile2)

        Nu = Beta / Math.Sqrt(Omega * Gamma)

        ' Fresh array. When the ratio interval is not computed, cells 3, 4 and 6 stay Nothing and
        ' DecimalPlaces stays 0. The third table reads its limits from cells 3 and 4, so it shows
        ' them empty, as this row does, instead of Variance and Kappa, which are then not set.
        _cellValues = New Object(7) {}
        _cellValues(1) = StringTable.GetString(972329)
        _cellValues(2) = ValueFormatter.FormatValue((ZScore / _centerX + 1) * 100.0#, FileName)
        _cellValues(5) = ValueFormatter.FormatValue((Sigma / _centerX + 1) * 100.0#, FileName)

        If Zeta < Xi And Zeta < Nu Then
            ' The next three values are the coefficients a, b and c of a*r^2 + 2*b*r + c = 0, and
            ' its roots are (-b -/+ sqrt(b^2 - a*c)) / a.
            Psi = Omega * Zeta * Zeta

            SampleMeanA = Alpha * Alpha - Psi * Quantile2

            SampleMeanB = Psi * InterquartileRange - Alpha * Beta

            StandardError = Beta * Beta - Psi * Gamma

            ' A zero leading coefficient skips the roots to avoid dividing by zero. Math.Abs keeps
            ' a negative discriminant from producing NaN, so real limits are always shown.
            If SampleMeanA <> 0.0# Then

                Variance = (-SampleMeanB - Math.Sqrt(Math.Abs(SampleMeanB * SampleMeanB - SampleMeanA * StandardError))) / SampleMeanA

                Kappa = (-SampleMeanB + Math.Sqrt(Math.Abs(SampleMeanB * SampleMeanB - SampleMeanA * StandardError))) / SampleMeanA

                ' These limits are already ratios, so they are scaled by 100 directly, without the
                ' +1 shift used for differences.
                _cellValues(3) = ValueFormatter.FormatValue(Variance * 100.0#, FileName)

                _cellValues(4) = ValueFormatter.FormatValue(Kappa * 100.0#, FileName)

                ' The acceptance range is turned into ratios for this test: ZScore -10, Sigma 10
                ' and center 50 give 0.8 to 1.2, so roots 0.9 and 1.1 pass.
                If ZScore / _centerX + 1 < Variance And Sigma / _centerX + 1 > Kappa Then
                    _cellValues(6) = StringTable.GetString(199614)

                    DecimalPlaces = 1
                Else

                    _cellValues(6) = StringTable.GetString(199621)

                    DecimalPlaces = 0
                End If
            End If
        End If

        ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), 0, _
            _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, HeData)

        ' Both column measure counts must be positive and Chi nonzero; otherwise only the three
        ' rows are written.
        If _columns(1).ColumnMeasure.Count > 0.0# And _columns(2).ColumnMeasure.Count > 0.0# And Chi <> 0 Then
            ' Only index 1 is filled, matching the 1, 1 passed to WriteTable.
            Categories = New String(1) {}

            ' All three tables share this five-part prefix except its second part, which names the
            ' check being restated.
            Categories(1) = StringTable.GetString(972358)

            Categories(1) = Categories(1) & StringTable.GetString(972479)

            Categories(1) = Categories(1) & StringTable.GetString(972641)

            Categories(1) = Categories(1) & StringTable.GetString(972732)

            Categories(1) = Categories(1) & StringTable.GetString(972898)

            ' The outcome of the first row picks which pair of texts is joined.
            If TieCount = 1 Then
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568293), _
                    StringTable.GetString(973044), StringTable.GetString(5586))

                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568477), _
                    StringTable.GetString(973073), StringTable.GetString(5586))
            Else

                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568293), _
                    StringTable.GetString(973096), StringTable.GetString(5586))

                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568477), _
                    StringTable.GetString(973145), StringTable.GetString(5586))
            End If

            ' JoinText is given the text so far, a label, a value and a trailing string; the
            ' counts are converted with CStr.
            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966940), _
                CStr(_columns(1).ColumnMeasure.Count), StringTable.GetString(5586))

            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966949), _
                CStr(_columns(2).ColumnMeasure.Count), StringTable.GetString(5586))

            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568207), _
                Format(_currentValue, ""), "")

            ' These limits repeat the first row's sample limits and acceptance range, recomputed
            ' with the same formula.
            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(973176), _
                ValueFormatter.FormatValue((SecondSample.LowerLimit / _centerX + 1) * 100.0#, FileName), "")

            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(973185), _
                ValueFormatter.FormatValue((SecondSample.UpperLimit / _centerX + 1) * 100.0#, FileName), "")

            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(885213), _
                ValueFormatter.FormatValue((ZScore / _centerX + 1) * 100.0#, FileName), "")

            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(973194), _
                ValueFormatter.FormatValue((Sigma / _centerX + 1) * 100.0#, FileName), "")

            ' Only the first table has a title; the other two pass an empty one.
            PatternCatalog.WriteTable(0, StringTable.GetString(965283), 0, 7, Categories, 1, 1, _rulers(1), "", HeData)

            ReportPrinter.WriteBlankLine(HeData)

            Categories(1) = StringTable.GetString(972358)

            Categories(1) = Categories(1) & StringTable.GetString(973203)

            Categories(1) = Categories(1) & StringTable.GetString(972641)

            Categories(1) = Categories(1) & StringTable.GetString(972732)

            Categories(1) = Categories(1) & StringTable.GetString(972898)

            ' The outcome of the second row picks the wording here.
            If IterationCount = 1 Then
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568293), _
                    StringTable.GetString(973044), StringTable.GetString(5586))

                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568477), _
                    StringTable.GetString(973073), StringTable.GetString(5586))
            Else

                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568293), _
                    StringTable.GetString(973096), StringTable.GetString(5586))

                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568477), _
                    StringTable.GetString(973145), StringTable.GetString(5586))
            End If

            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966940), _
                CStr(_columns(1).ColumnMeasure.Count), StringTable.GetString(5586))

            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966949), _
                CStr(_columns(2).ColumnMeasure.Count), StringTable.GetString(5586))

            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568207), _
                Format(_currentValue, ""), "")

            ' The second table reports the -Phi to Phi limits, as in the second row.
            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(973176), _
                ValueFormatter.FormatValue((-Phi / _centerX + 1) * 100.0#, FileName), "")

            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(973185), _
                ValueFormatter.FormatValue((Phi / _centerX + 1) * 100.0#, FileName), "")

            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(885213), _
                ValueFormatter.FormatValue((ZScore / _centerX + 1) * 100.0#, FileName), "")

            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(973194), _
                ValueFormatter.FormatValue((Sigma / _centerX + 1) * 100.0#, FileName), "")

            PatternCatalog.WriteTable(0, "", 0, 7, Categories, 1, 1, _rulers(1), "", HeData)

            ReportPrinter.WriteBlankLine(HeData)

            Categories(1) = StringTable.GetString(972358)

            Categories(1) = Categories(1) & StringTable.GetString(973361)

            Categories(1) = Categories(1) & StringTable.GetString(972641)

            Categories(1) = Categories(1) & StringTable.GetString(972732)

            Categories(1) = Categories(1) & StringTable.GetString(972898)

            ' The outcome of the ratio row picks the wording for the third table.
            If DecimalPlaces = 1 Then
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568293), _
                    StringTable.GetString(973044), StringTable.GetString(5586))

                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568477), _
                    StringTable.GetString(973073), StringTable.GetString(5586))
            Else

                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568293), _
                    StringTable.GetString(973096), StringTable.GetString(5586))

                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568477), _
                    StringTable.GetString(973145), StringTable.GetString(5586))
            End If

            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966940), _
                CStr(_columns(1).ColumnMeasure.Count), StringTable.GetString(5586))

            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966949), _
                CStr(_columns(2).ColumnMeasure.Count), StringTable.GetString(5586))

            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568207), _
                Format(_currentValue, ""), "")

            ' The third table reuses the formatted cells 3 and 4 from the ratio row instead of
            ' recomputing the roots.
            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(973176), _
                CStr(_cellValues(3)), "")

            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(973185), _
                CStr(_cellValues(4)), "")

            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(885213), _
                ValueFormatter.FormatValue((ZScore / _centerX + 1) * 100.0#, FileName), "")

            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(973194), _
                ValueFormatter.FormatValue((Sigma / _centerX + 1) * 100.0#, FileName), "")

            PatternCatalog.WriteTable(0, "", 0, 7, Categories, 1, 1, _rulers(1), "", HeData)

        End If

        ' This runs whether or not the tables were written, so it always ends the section.
        ReportPrinter.WriteSectionBreaks(HeData)
    End Sub

End Class
End Namespace
