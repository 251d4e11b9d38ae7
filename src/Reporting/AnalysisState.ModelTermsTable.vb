' Writes the terms table of a model report: a base-model row, one row per term in the model's
' results and a full-model row, each built into _rowValues and printed as seven cells. Degrees of
' freedom, chi-square statistic, p-value and R-squared difference pass through the shared fields
' Mean, LowerBound, Deviance and Fraction instead of locals. The Iterations field counts rows
' since the last heading block, and headings are written again whenever it is zero.
Option Strict Off
Option Explicit On

Namespace Reporting
    Partial Friend NotInheritable Class AnalysisState

        Private Sub WriteModelTermsTable()

            Dim termIndex As Integer

            ReportPrinter.AddSectionEntry(36, 36, Rotation, _sectionLists)
            ' Width grows with the term count, for example 4 terms give 11.
            ReportSettings.PageLayout.OutputWidth = 7 + _model.Results.NumTerms
            Iterations = 0
            Heterogeneity.FirstSectionTitle = 1
            ' Seven tab positions, one for each of the seven cells every WriteRow call in this
            ' method writes.
            ReportPrinter.SetRulerSixTabStops(_rulers(13), 7L, 0.5, 2.0, 3.1, 4.2, 5.3, 6.3, 7.3, 0, 1, 1, 1, 1, 1, 1)

            ' Index 0 is the base model, 1 to NumTerms index _model.Results.Terms, and NumTerms +
            ' 1 is the full model.
            For termIndex = 0 To _model.Results.NumTerms + 1
                ' The row whose index equals GroupCount is skipped entirely and does not advance
                ' Iterations.
                If termIndex <> GroupCount Then

                    'Title and column headings
                    If Iterations = 0 Then
                        Heterogeneity.TitleRuler = _rulers(13)
                        ReportPrinter.WriteTitleBlock(Heterogeneity)
                        ReportPrinter.ApplyTabStops(_rulers(13), Heterogeneity)
                        ReportPrinter.ApplyFormatting(Heterogeneity, 1, 1)
                        ReportPrinter.WriteSectionTitle(StringTable.GetString(950688), 0, Heterogeneity)
                        ReportPrinter.ApplyFormatting(Heterogeneity, 0, 0)
                        ReportPrinter.WriteCells(StringTable.GetString(950747) & _model.VariableName, 0, Heterogeneity)
                        ReportPrinter.WriteCells(StringTable.GetString(950780) & _suffix, 0, Heterogeneity)
                        If _model.NumStrata > 0 Then
                            ReportPrinter.WriteCells(StringTable.GetString(941583) & _model.StrataName, 0, Heterogeneity)
                        End If
                        ReportPrinter.WriteBlankLine(Heterogeneity)
                        ReportPrinter.ApplyFormatting(Heterogeneity, 1, 1)
                        ' The four WriteRow calls stack into multi-line headings over the seven
                        ' columns.
                        ReportPrinter.WriteRow(StringTable.GetString(894855), 0, StringTable.GetString(119935), 0, StringTable.GetString(915714), 0, StringTable.GetString(913449), 0, StringTable.GetString(950825), 0, StringTable.GetString(553478), 0, StringTable.GetString(950846), 0, Heterogeneity)
                        ReportPrinter.WriteRow(StringTable.GetString(894855), 0, StringTable.GetString(119935), 0, StringTable.GetString(915714), 0, StringTable.GetString(913449), 0, StringTable.GetString(950865), 0, StringTable.GetString(553478), 0, StringTable.GetString(950888), 0, Heterogeneity)
                        ReportPrinter.WriteRow(StringTable.GetString(950907), 0, StringTable.GetString(119935), 0, StringTable.GetString(950922), 0, StringTable.GetString(950943), 0, StringTable.GetString(950956), 0, StringTable.GetString(892861), 0, StringTable.GetString(950977), 0, Heterogeneity)
                        ReportPrinter.WriteRow(StringTable.GetString(853160), 0, StringTable.GetString(797856), 0, StringTable.GetString(843034), 0, StringTable.GetString(843034), 0, StringTable.GetString(950992), 0, StringTable.GetString(799963), 0, StringTable.GetString(799489), 0, Heterogeneity)
                        ReportPrinter.ApplyFormatting(Heterogeneity, 0, 0)
                    End If

                    Iterations = Iterations + 1
                    ' ReDim clears the previous row, so the full-model row, which never sets cells
                    ' 5 to 7, prints them empty instead of repeating the last term's values.
                    ReDim _rowValues(7)

                    If termIndex = 0 Then
                        'Base model
                        Mean = _coxModel.NumActiveXs - (_referenceCount - 1)
                        _rowValues(1) = StringTable.GetString(951013)
                        _rowValues(2) = Mean
                        _rowValues(3) = ValueFormatter.FormatValue(_model.BaseLogLike, _labels(6))
                        _rowValues(4) = ValueFormatter.FormatValue(-2 * _model.BaseLogLike, _labels(2))
                        ' Twice the absolute log-likelihood gap, for example -100 against -90
                        ' gives 10; with 3 degrees of freedom, 1 minus the chi-square CDF gives
                        ' its upper-tail p-value.
                        LowerBound = 2 * Math.Abs(_model.FullLogLike - _model.BaseLogLike)
                        Deviance = 1 - NormalDistribution.ChiSquareCdf(LowerBound, Mean)
                        _rowValues(5) = ValueFormatter.FormatValue(LowerBound, _labels(3))
                        _rowValues(6) = ValueFormatter.FormatValue(Deviance, _labels(5))
                        ' Fraction is not set in this branch, so the cell uses whatever value it
                        ' holds when the method starts.
                        _rowValues(7) = ValueFormatter.FormatValue(_model.RSquared - Fraction, _labels(13))
                    ElseIf termIndex = _model.Results.NumTerms + 1 Then
                        'Full model
                        _rowValues(1) = StringTable.GetString(951032)
                        Mean = _coxModel.NumActiveXs - (_referenceCount - 1)
                        _rowValues(2) = Mean
                        _rowValues(3) = ValueFormatter.FormatValue(_model.FullLogLike, _labels(6))
                        _rowValues(4) = ValueFormatter.FormatValue(-2 * _model.FullLogLike, _labels(2))
                        If _model.BaseLogLike < _model.FullLogLike Then
                            ' Only computed when the full model improves on the base, for example
                            ' base -100, full -90 and 50 failed plus censored give 1 - exp(-0.4),
                            ' about 0.330; otherwise 0.
                            Fraction = 1 - Math.Exp(2 / (_model.FailedCount + _model.CensoredCount) * (_model.BaseLogLike - _model.FullLogLike))
                        Else
                            Fraction = 0
                        End If
                    Else
                        'Model without this term
                        Mean = _model.Results.Terms(termIndex).NumDF
                        _rowValues(1) = _model.Results.Terms(termIndex).NameCase
                        _rowValues(2) = Mean
                        _rowValues(3) = ValueFormatter.FormatValue(_model.Results.Terms(termIndex).LogLike, _labels(6))
                        _rowValues(4) = ValueFormatter.FormatValue(-2 * _model.Results.Terms(termIndex).LogLike, _labels(2))
                        ' Compares the model without this term to the full model, for example -95
                        ' against -90 gives 10, and with 2 degrees of freedom the p-value is
                        ' exp(-5), about 0.0067.
                        LowerBound = 2 * Math.Abs(_model.Results.Terms(termIndex).LogLike - _model.FullLogLike)
                        Deviance = 1 - NormalDistribution.ChiSquareCdf(LowerBound, Mean)
                        _rowValues(5) = ValueFormatter.FormatValue(LowerBound, _labels(3))
                        _rowValues(6) = ValueFormatter.FormatValue(Deviance, _labels(5))
                        If _model.BaseLogLike < _model.Results.Terms(termIndex).LogLike Then
                            Fraction = 1 - Math.Exp(2 / (_model.FailedCount + _model.CensoredCount) * (_model.BaseLogLike - _model.Results.Terms(termIndex).LogLike))
                        Else
                            Fraction = 0
                        End If
                        _rowValues(7) = ValueFormatter.FormatValue(_model.RSquared - Fraction, _labels(13))
                    End If

                    'Long names go on a line of their own
                    If Len(_rowValues(1)) > _model.NameWidth Then
                        ReportPrinter.WriteCells(_rowValues(1), 0, Heterogeneity)
                        ' Value cells pass IterationLimit where the name cell passes 0.
                        ReportPrinter.WriteRow("", 0, _rowValues(2), IterationLimit, _rowValues(3), IterationLimit, _rowValues(4), IterationLimit, _rowValues(5), IterationLimit, _rowValues(6), IterationLimit, _rowValues(7), IterationLimit, Heterogeneity)
                    Else
                        ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), IterationLimit, _rowValues(3), IterationLimit, _rowValues(4), IterationLimit, _rowValues(5), IterationLimit, _rowValues(6), IterationLimit, _rowValues(7), IterationLimit, Heterogeneity)
                    End If

                    ' After PageLimit rows the counter resets so headings print again, but only
                    ' while termIndex is below NumTerms, so the last term and the full-model row
                    ' never start a new heading block.
                    If Iterations = ReportSettings.PageLayout.PageLimit And termIndex < _model.Results.NumTerms Then
                        Iterations = 0
                    End If
                End If
            Next termIndex

            ReportPrinter.WriteBlankLine(Heterogeneity)
            ' _rowValues(1) is reused to hold the closing note written beneath the table.
            _rowValues(1) = StringTable.GetString(951055)
            ReportPrinter.WriteCells(_rowValues(1), 0, Heterogeneity)
            ReportPrinter.WriteSectionBreaks(Heterogeneity)
        End Sub

    End Class
End Namespace
