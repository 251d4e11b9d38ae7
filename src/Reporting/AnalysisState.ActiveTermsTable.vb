' Prints a table of the active terms of a Cox model into the Heterogeneity section, one row per
' term whose data field does not contain the target variable. Each row shows the field label, the
' coefficient, its standard error, a ratio with its p-value, the exponentiated coefficient and a
' value read from SigArray. The Iterations counter drives the paging: when it is zero, the title
' block, ruler and three heading rows are written before the next row. Row values pass through the
' shared fields _rowValues, _standardError, _expValue, Multiplier, Tolerance and UpperBound.
Imports System.Math
Namespace Reporting
Partial Friend NotInheritable Class AnalysisState
#Region "Global Variables"

#End Region
#Region "SubRoutines"
    Private Sub WriteReport()
        Dim dataIndex As Integer, found As Boolean, varId As Integer
        Dim alignments As Integer(), widths As Double()
        Dim ruler As ReportTypes.RulerType
        ' The width depends on how far the active-term count is from _referenceCount; for example,
        ' 5 active terms and 2 references give 7 + 3 = 10.
        ReportSettings.PageLayout.OutputWidth = 7 + Abs((_coxModel.NumActiveXs - _referenceCount))
        Iterations = 0

        ReportPrinter.AddSectionEntry(4, 4, Rotation, _sectionLists)

        ' A zero weight takes the first branch, so the division below never divides by a zero
        ' weight. For example, BaseValue 1, Adjustment 6, Weight 2 and CaseCount 3 give 1 + 6 / 6
        ' * 2 = 3.
        If _model.Weight = 0 Then
            Scale = _model.BaseValue
        Else
            Scale = _model.BaseValue + _model.Adjustment / (_model.Weight * _model.CaseCount) * _model.Weight
        End If

        Heterogeneity.FirstSectionTitle = 1

        For j As Integer = 1 To _coxModel.NumActiveXs
            _rowValues = New Object(8) {}
            dataIndex = _coxModel.XDNum(j)
            found = False
            ' A term is skipped when any variable in its data field has the target variable
            ' number; a skipped term prints no row and does not advance Iterations.
            For varIndex As Integer = 1 To _model.DataSet.df(dataIndex).NumVars
                varId = _model.DataSet.df(dataIndex).VarId(varIndex)
                If _model.DataSet.Vars(varId).Var.VarNo = _targetVarNo Then
                    found = True
                    Exit For
                End If
            Next varIndex
            If found = False Then
                ' Iterations is zero before the first printed row and again after a page-limit
                ' reset, so the headings repeat for each page of rows.
                If Iterations = 0 Then
                    Heterogeneity.TitleRuler = _rulers(1)

                    ReportPrinter.WriteTitleBlock(Heterogeneity)
                    ProgressReporter.DoEvents()
                    ReportPrinter.ApplyTabStops(_rulers(1), Heterogeneity)

                    ' Titles
                    ReportPrinter.ApplyFormatting(Heterogeneity, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(951280), 0, Heterogeneity)
                    ReportPrinter.ApplyFormatting(Heterogeneity, 0, 0)
                    ReportPrinter.WriteCells(StringTable.GetString(950747) & _model.SourceName, 0, Heterogeneity)
                    ReportPrinter.WriteCells(StringTable.GetString(950780) & _suffix, 0, Heterogeneity)

                    If _model.FilterCount > 0 Then
                        ReportPrinter.WriteCells(StringTable.GetString(941583) & _model.FilterText, 0, Heterogeneity)
                    End If

                    ReportPrinter.WriteBlankLine(Heterogeneity)

                    ' Nine columns are set up, and the first one has zero width and alignment 0.
                    alignments = New Integer() {0, 1, 1, 1, 1, 1, 1, 1, 1}
                    widths = New Double() {0, 0.5, 2.1, 1.1, 0.9, 0.8, 1, 1, 0.4}
                    ReportPrinter.BuildRulerFromSpacing(ruler, IterationLimit, widths, alignments)
                    ReportPrinter.ApplyTabStops(ruler, Heterogeneity)

                    ReportPrinter.ApplyFormatting(Heterogeneity, 1, 1)
                    ' Three heading rows of seven cells each sit above the data columns.
                    ReportPrinter.WriteRow(StringTable.GetString(340985), 0, StringTable.GetString(951361), 0, _
                        StringTable.GetString(128886), 0, StringTable.GetString(951384), 0, _
                        StringTable.GetString(951399), 0, StringTable.GetString(951410), 0, _
                        StringTable.GetString(893770), 0, Heterogeneity)
                    ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, _
                        StringTable.GetString(951429), 0, StringTable.GetString(797137), 0, _
                        StringTable.GetString(892861), 0, StringTable.GetString(951446), 0, _
                        StringTable.GetString(893770), 0, Heterogeneity)
                    ReportPrinter.WriteRow(StringTable.GetString(951465), 0, StringTable.GetString(951488), 0, _
                        StringTable.GetString(951511), 0, StringTable.GetString(951528), 0, _
                        StringTable.GetString(799963), 0, StringTable.GetString(951543), 0, _
                        StringTable.GetString(204463), 0, Heterogeneity)
                    ReportPrinter.ApplyFormatting(Heterogeneity, 0, 0)
                End If
                Iterations = Iterations + 1
                _rowValues(1) = _model.DataSet.df(dataIndex).Label
                _rowValues(2) = ValueFormatter.FormatValue(_coxModel.B(j), _labels(1))
                ' Abs keeps Sqrt from getting a negative diagonal variance entry.
                _standardError = Sqrt(Abs(_coxModel.Var(j, j)))
                _rowValues(3) = ValueFormatter.FormatValue(_standardError, _labels(4))

                ' Exp overflows a Double just above 709, so coefficients are clamped at plus or
                ' minus 700: very negative ones give 0 and very large ones give the near-maximum
                ' 1.7E+308.
                If _coxModel.B(j) < -700 Then
                    _expValue = 0.0
                ElseIf _coxModel.B(j) < 700 Then
                    _expValue = Exp(_coxModel.B(j))
                Else
                    _expValue = 1.7E+308
                End If
                ' Values of 10000 or more print as a fixed string instead of a number.
                If _expValue < 10000.0 Then
                    _rowValues(6) = ValueFormatter.FormatValue(_expValue, _labels(7))
                Else
                    _rowValues(6) = StringTable.GetString(951562)
                End If

                ' SigArray is indexed by the term's data field number, not by the term position j.
                _rowValues(7) = ValueFormatter.FormatValue(_model.SigArray(_coxModel.XDNum(j)), _labels(12))

                ' A zero standard error leaves cells 4 and 5 as Nothing from the fresh array. For
                ' example, B = 0.5 and SE = 0.25 give a ratio of 2, a squared value of 4 and 1
                ' minus the one-degree chi-square CDF of about 0.0455.
                If _standardError > 0 Then
                    Multiplier = _coxModel.B(j) / _standardError
                    Tolerance = Multiplier * Multiplier
                    UpperBound = 1.0 - NormalDistribution.ChiSquareCdf(Tolerance, 1.0)

                    _rowValues(4) = ValueFormatter.FormatValue(Multiplier, _labels(3))
                    _rowValues(5) = ValueFormatter.FormatValue(UpperBound, _labels(5))
                End If

                ' Length of the Label

                If Len(_rowValues(1)) > _model.MaxLabelLength Then
                    ' A label longer than MaxLabelLength is printed on its own line, and the
                    ' numbers follow on a row with an empty first cell.
                    ReportPrinter.WriteCells(_rowValues(1), 0, Heterogeneity)
                    ReportPrinter.WriteRow("", 0, _
                           _rowValues(2), IterationLimit, _
                           _rowValues(3), IterationLimit, _
                           _rowValues(4), IterationLimit, _
                           _rowValues(5), IterationLimit, _
                           _rowValues(6), IterationLimit, _
                           _rowValues(7), IterationLimit, _
                           Heterogeneity)
                Else
                    ReportPrinter.WriteRow(_rowValues(1), 0, _
                           _rowValues(2), IterationLimit, _
                           _rowValues(3), IterationLimit, _
                           _rowValues(4), IterationLimit, _
                           _rowValues(5), IterationLimit, _
                           _rowValues(6), IterationLimit, _
                           _rowValues(7), IterationLimit, _
                           Heterogeneity)
                End If


                ' A reset after PageLimit rows, or after the last term, makes the next printed row
                ' rewrite the headings.
                If Iterations = ReportSettings.PageLayout.PageLimit Or j = _coxModel.NumActiveXs Then
                    Iterations = 0
                End If
            End If
        Next j


        ' Section breaks are written even when every term was skipped.
        ReportPrinter.WriteSectionBreaks(Heterogeneity)
    End Sub
#End Region
End Class
End Namespace
