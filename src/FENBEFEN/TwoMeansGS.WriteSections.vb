' Writes one report section for a single sample index: a heading block with information values,
' their ratio and a power value, then one three-column row for each delta setting whose flag is
' enabled. The routine works on the shared _report object and the _looks array. It reports back
' through Ini how many rows have been written since the last heading. A heading is reprinted
' whenever Ini is zero, so the column headers appear again after the page limit is reached.
Option Strict Off
Option Explicit On

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS
	
	''' <summary>
	''' Ini is both a counter and a signal. It is zeroed on entry, raised for each row written (or
	''' for each step when Index is 0), and reset to zero at the page limit; callers see its final
	''' value. An Index at or beyond _sampleCount produces no output.
	''' </summary>
	Private Sub WriteSections(ByVal Index As Integer, ByRef Ini As Integer)
		'This routine handles the single try details.
		Dim i, j, m, k As Integer
		Dim ptmp As Reporting.ReportTypes.RulerType
		Dim MinB, MinS As Double
		Dim Temp As Object
		Dim Sr() As Double
		Dim Hd1(), Hd2() As String
		
		If Index < _sampleCount Then
			j = 0
			' The width grows with the number of deltas; with NumDels = 4 it is 17.
			Reporting.ReportSettings.PageLayout.OutputWidth = 13 + _looks(0).NumDels
			Ini = 0
			_looks(Index).BE.LoSpentCum(0) = 0 'Accumulates the Low Spending Level
			Temp = Reporting.MathHelper.Min(Index, _sampleCount - 1)
            With _report
                .FirstSectionTitle = 1
                i = 0
                For m = 1 To _looks(0).NumDels
                    ' j is 0 only on the first pass, so the heading always prints once. After that
                    ' it prints again only while Ini is 0, meaning before any row has been written
                    ' or after a page-limit reset.
                    If Ini = 0 Or j = 0 Then
                        j = 1
                        _report.TitleRuler = _rulers(1)
                        Reporting.ReportPrinter.WriteTitleBlock(_report)
                        MinB = 0.8
                        MinS = 0.1
                        Sr = New Double(9) {0.0, 0.5, 1.8, 1.2, MinS, MinS, MinS, MinS, MinS, 0.01}
                        Reporting.ReportPrinter.ApplyRulerPreset(0, Sr, ptmp)
                        Reporting.ReportPrinter.ApplyTabStops(ptmp, _report)
                        Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
                        Reporting.ReportPrinter.WriteSectionTitle(Reporting.StringTable.GetString(1327448) & Index.ToString, 0, _report)
                        Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)
                        Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(1321596) & Reporting.ValueFormatter.FormatValue(_looks(Index).InfoMaxVal(Index), _valueFormat), 0, _report)
                        Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(1327547) & Reporting.ValueFormatter.FormatValue(_looks(Index).InfoVal(Index), _valueFormat), 0, _report)
                        ' The ratio line is skipped when the maximum is zero or negative, which
                        ' avoids a division by zero; for example, InfoVal 30 over InfoMaxVal 40
                        ' prints 0.75.
                        If _looks(Index).InfoMaxVal(Index) > 0 Then
                            Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(1327596) & Reporting.ValueFormatter.FormatValue(_looks(Index).InfoVal(Index) / _looks(Index).InfoMaxVal(Index), PropsFormat), 0, _report)
                        End If
                        Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(1327667) & Reporting.ValueFormatter.FormatValue(_looks(Index).PPwr, PowerFormat), 0, _report)
                        Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
                        Hd1 = New String() {Reporting.StringTable.GetString(1327704), Reporting.StringTable.GetString(917582), Reporting.StringTable.GetString(1327717)}
                        Hd2 = New String() {Reporting.StringTable.GetString(437238), Reporting.StringTable.GetString(340963), Reporting.StringTable.GetString(1327740)}
                        Reporting.ReportPrinter.WriteBlankLine(_report)
                        Reporting.ReportPrinter.WriteCells(Hd1(0), 0, Hd1(1), 0, Hd1(2), 0, _report)
                        Reporting.ReportPrinter.WriteCells(Hd2(0), 0, Hd2(1), 0, Hd2(2), 0, _report)
                        Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)
                    End If
                    ' The row buffer is reallocated on each pass so no cells from an earlier delta
                    ' carry over; only slots 1 to 3 are filled.
                    ReDim _rowValues(10)
                    k = 0
                    If Index > 0 Then
                        ' The first delta is the design row, the second is the data row, and every
                        ' later one is a custom row; each prints only if its flag on _looks(0) is
                        ' set.
                        Select Case m
                            Case 1
                                If _looks(0).DelDesignFlag Then
                                    k = k + 1
                                    _rowValues(k) = Reporting.StringTable.GetString(602893)
                                    k = k + 1
                                    _rowValues(k) = Reporting.ValueFormatter.FormatValue(_looks(Index).Del(m).Delta, PowerFormat)
                                    k = k + 1
                                    _rowValues(k) = Reporting.ValueFormatter.FormatValue(_looks(Index).CPwr(m), PowerFormat)
                                End If
                            Case 2
                                If _looks(0).DelDataFlag Then
                                    k = k + 1
                                    _rowValues(k) = Reporting.StringTable.GetString(199037)
                                    k = k + 1
                                    _rowValues(k) = Reporting.ValueFormatter.FormatValue(_looks(Index).Del(m).Delta, PowerFormat)
                                    k = k + 1
                                    _rowValues(k) = Reporting.ValueFormatter.FormatValue(_looks(Index).CPwr(m), PowerFormat)
                                End If
                            Case Else
                                If _looks(0).DelCustomFlag Then
                                    k = k + 1
                                    ' Custom rows are numbered from one, so m = 3 is labelled 1
                                    ' and m = 4 is labelled 2.
                                    _rowValues(k) = Reporting.StringTable.GetString(1327763) & (m - 2).ToString
                                    k = k + 1
                                    _rowValues(k) = Reporting.ValueFormatter.FormatValue(_looks(Index).Del(m).Delta, PowerFormat)
                                    k = k + 1
                                    _rowValues(k) = Reporting.ValueFormatter.FormatValue(_looks(Index).CPwr(m), PowerFormat)
                                End If
                        End Select
                        ' k stays 0 when the matching flag is off; in that case nothing is printed
                        ' and Ini is not advanced.
                        If k > 0 Then
                            Ini = Ini + 1
                            Reporting.ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _report)
                            ' Once the current page reaches the page limit, Ini is zeroed so the
                            ' next pass reprints the heading.
                            If Reporting.ReportSettings.PageLayout.CurrentPage >= Reporting.ReportSettings.PageLayout.PageLimit Then Ini = 0
                        End If
                    Else    'Index = 0
                        ' For index 0 no rows are written, but Ini still counts each delta so the
                        ' heading is not repeated.
                        Ini = Ini + 1
                    End If
                Next m
            End With
			' The closing lines and section breaks follow the table whether or not any row was
			' printed.
			Reporting.ReportPrinter.WriteBlankLine(_report)
			Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(1327766), 0, _report)
			Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(1327992), 0, _report)
			Reporting.ReportPrinter.WriteSectionBreaks(_report)
		End If
	End Sub
End Class
End Namespace
