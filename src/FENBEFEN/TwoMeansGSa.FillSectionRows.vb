' Builds one section of a printed summary report for a chosen section index: a heading block, then
' one three-column row per delta entry. Rows come from the shared _looks array. Element 0 supplies
' the entry count and the enable flags, and the element at Indx supplies the printed values.
' LogRow is passed by reference and counts the rows written since the last header. The header is
' reprinted whenever LogRow drops back to zero at a page limit.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports Reporting
Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa

	' ================================================================
	'   Routine to print summary
	' ================================================================
    Private Sub FillSectionRows(ByVal Indx As Integer, ByRef LogRow As Integer)
        'FillSectionRows will print out summary of results

        Dim g, j, D As Integer
        Dim WorkSpDes As Object
        Dim ic As Integer
        Dim Ruler As ReportTypes.RulerType

        '   Prepare report here
        If Indx >= _sectionCount2 Then Return
        j = 0
        ' LogRow starts at zero, so the first pass through the loop writes the header; j also
        ' forces this on the first pass.
        LogRow = 0
        _looks(Indx).BE.LoSpentCum(0) = 0

        WorkSpDes = MathHelper.Min(Indx, _sectionCount2 - 1)

        _report.FirstSectionTitle = 1 '  VAR title is first section title
        g = 0

        For D = 1 To _looks(0).NumDels
            ' Headers are written on the first pass and whenever LogRow is zero. Since LogRow only
            ' rises when a row is written, passes before the first printed row and passes after a
            ' page-limit reset both rewrite the header.
            If LogRow = 0 Or j = 0 Then
                j = 1
                _report.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_report)
                Dim LOC6 As Double = 0.8
                Dim LOC7 As Double = 0.1
                Dim LOC10() As Double = {0.0, 0.5, 1.8, 1.2, LOC7, LOC7, LOC7, LOC7, LOC7, 0.01}
                ReportPrinter.ApplyRulerPreset(0, LOC10, Ruler)
                ReportPrinter.ApplyTabStops(Ruler, _report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1332029) + _looks(Indx).InfoTitle, 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
                ReportPrinter.WriteCells(StringTable.GetString(1321596) + ValueFormatter.FormatValue(_looks(Indx).InfoValMax, _valueFormat), 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1327547) + ValueFormatter.FormatValue(_looks(Indx).InfoVal(Indx), _valueFormat), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                Dim TitleLine1() As String = {StringTable.GetString(1327704), StringTable.GetString(917582), StringTable.GetString(1327717)}
                Dim TitleLine2() As String = {StringTable.GetString(437238), StringTable.GetString(340963), StringTable.GetString(1327740)}
                ReportPrinter.WriteBlankLine(_report)
                ReportPrinter.WriteCells(TitleLine1(0), 0, TitleLine1(1), 0, TitleLine1(2), 0, _report)
                ReportPrinter.WriteCells(TitleLine2(0), 0, TitleLine2(1), 0, TitleLine2(2), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If
            ' A fresh 11-slot array for each row means a disabled entry leaves ic at zero and
            ' carries no stale values. Cells fill from slot 1, so slot 0 stays empty.
            _rowValues = New Object(10) {}
            ic = 0
            ' Entry 1 appears only when the design flag is set, entry 2 only when the data flag is
            ' set, and every later entry only when the custom flag is set.
            Select Case D
                Case 1
                    If (_looks(0).DelDesignFlag) Then
                        ic = ic + 1
                        _rowValues(ic) = StringTable.GetString(602893)
                        ic = ic + 1
                        _rowValues(ic) = ValueFormatter.FormatValue(_looks(Indx).Del(D).Delta, _spentFormat)
                        ic = ic + 1
                        _rowValues(ic) = ValueFormatter.FormatValue(_looks(Indx).CPwr(D), _spentFormat)
                    End If
                Case 2
                    If (_looks(0).DelDataFlag) Then
                        ic = ic + 1
                        _rowValues(ic) = StringTable.GetString(199037)
                        ic = ic + 1
                        _rowValues(ic) = ValueFormatter.FormatValue(_looks(Indx).Del(D).Delta, _spentFormat)
                        ic = ic + 1
                        _rowValues(ic) = ValueFormatter.FormatValue(_looks(Indx).CPwr(D), _spentFormat)
                    End If
                Case Else
                    If (_looks(0).DelCustomFlag) Then
                        ic = ic + 1
                        ' Custom entries are numbered from 1, so D = 3 gets the suffix 1 and D = 4
                        ' gets 2.
                        _rowValues(ic) = StringTable.GetString(1327763) + (D - 2).ToString
                        ic = ic + 1
                        _rowValues(ic) = ValueFormatter.FormatValue(_looks(Indx).Del(D).Delta, _spentFormat)
                        ic = ic + 1
                        _rowValues(ic) = ValueFormatter.FormatValue(_looks(Indx).CPwr(D), _spentFormat)
                    End If
            End Select
            If (ic > 0) Then    '    '  Be sure something was filled in
                LogRow = LogRow + 1
                ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _report)
                ' Reaching the page limit zeroes LogRow, so the next written row is preceded by a
                ' fresh header block.
                If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit) Then LogRow = 0
            End If
        Next D

        ' Section breaks are written once after all entries, even when no row was printed.
        ReportPrinter.WriteSectionBreaks(_report)
    End Sub

    Private Sub ResetSection(ByVal Indx As Integer, ByRef LogRow As Integer)

    End Sub


End Class
End Namespace
