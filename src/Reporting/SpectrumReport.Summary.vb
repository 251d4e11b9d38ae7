' Writes summary sections of a spectrum report into the shared _document, with _sections recording
' each section. PrintSummary computes ResidualSumSquares and an improvement percentage, then
' writes labelled statistics. BuildMatrix configures the shared _matPrinter and has MatrixPrinter
' print the square _correlation matrix. BuildSummaryReport writes only a title and two header
' rows. Each routine sets ReportSettings.PageLayout.OutputWidth before writing, and toggles
' formatting on for headings and off for the rows below.
Namespace Reporting
Partial Friend NotInheritable Class SpectrumReport

Private Sub PrintSummary()

    ReportSettings.PageLayout.OutputWidth = 12

    ' The title ruler must be assigned before WriteTitleBlock, and formatting stays on (1, 1)
    ' until the section heading is written, then goes off before the body rows.
    _document.TitleRuler = _rulers(6)
    ReportPrinter.WriteTitleBlock(_document)
    ReportPrinter.ApplyTabStops(_rulers(1), _document)
    ReportPrinter.ApplyFormatting(_document, 1, 1)
    _document.FirstSectionTitle = 1

    ReportPrinter.WriteSectionTitle(_labels(5), 0, _document)
    ReportPrinter.AddSectionEntry(124, 5, ResultCode, _sections)
    ReportPrinter.ApplyFormatting(_document, 0, 0)
    ReportPrinter.ApplyTabStops(_rulers(9), _document)

    ' Scales Sigma2 by the output count minus the four counts, e.g. Sigma2 0.5, _outputCount 20
    ' and counts 2, 1, 1, 0 give 0.5 * 16 = 8.
    ResidualSumSquares = Sigma2 * (_outputCount - _fixedCount - _midCount - _lowCount - _highCount)
    _improvementPercent = 0
    ' A zero or negative total keeps the percentage at 0 and avoids dividing by zero; with total
    ' 40 and residual 8 it is 100 * (1 - 0.2) = 80.
    If _totalSumOfSquares > 0 Then
        _improvementPercent = 100 * (1 - ResidualSumSquares / _totalSumOfSquares)
    End If

    _rulerText = StringTable.GetString(37189) & _fixedCount _
            & StringTable.GetString(37148) & FlagK _
            & StringTable.GetString(37148) & _midCount _
            & StringTable.GetString(36888)
    ValueFormatter.TrimText(_rulerText, StringTable.GetString(50054))
    ' With no groups, one fixed string replaces the low, rounded and high counts and the group
    ' count.
    If _groupCount = 0 Then
        _sectionText = StringTable.GetString(908957)
    Else
        _sectionText = StringTable.GetString(37189) & _lowCount _
                   & StringTable.GetString(37148) & RoundedH _
                   & StringTable.GetString(37148) & _highCount _
                   & StringTable.GetString(909006) & _groupCount
    End If
    ReportPrinter.WriteCells(_labels(48), 0, ReportTitle, 0, _document)
    ReportPrinter.WriteCells(_labels(44), 0, _labels(45) & _rulerText & StringTable.GetString(893770) & _labels(46) _
             & _sectionText, 0, _document)
    ' FlagSideA wins over FlagSideB, and if neither equals 1 no extra row is written; CSng narrows
    ' both values to single precision before they become text.
    If FlagSideA = 1 Then
        _rulerText = StringTable.GetString(37189) _
                & CStr(CSng(DriftValue)) & StringTable.GetString(909029) _
                & CStr(CSng(DriftSlope)) & _labels(43)
        ValueFormatter.TrimText(_rulerText, StringTable.GetString(50054))
        ReportPrinter.WriteCells(_labels(42), 0, _rulerText, 0, _document)
    ElseIf FlagSideB = 1 Then
        ReportPrinter.WriteCells(_labels(6), 0, _meanValue, CellSeparator, _document)
    End If
    ReportPrinter.WriteBlankLine(_document)
    ReportPrinter.WriteCells(StringTable.GetString(822818), 0, OrderLimit, CellSeparator, _document)
    ' Levels 1 to 3 each pick their own message, and any other value, including 0, falls to Case
    ' Else.
    Select Case _warningLevel
        Case 1 : ReportPrinter.WriteCells(StringTable.GetString(620079), 0, StringTable.GetString(909036), 0, _document)
        Case 2 : ReportPrinter.WriteCells(StringTable.GetString(620079), 0, StringTable.GetString(909178), 0, _document)
        Case 3 : ReportPrinter.WriteCells(StringTable.GetString(620079), 0, StringTable.GetString(909324), 0, _document)
        Case Else : ReportPrinter.WriteCells(StringTable.GetString(620079), 0, StringTable.GetString(165885), 0, _document)
    End Select
    ReportPrinter.WriteCells(StringTable.GetString(809744), 0, _iterationCount, CellSeparator, _document)

    ReportPrinter.WriteCells(StringTable.GetString(822299), 0, ValueFormatter.FormatValue(_improvementPercent, StringTable.GetString(892374)), CellSeparator, _document)
    ReportPrinter.WriteCells(StringTable.GetString(822843), 0, ResidualSumSquares, CellSeparator, _document)
    ReportPrinter.WriteCells(StringTable.GetString(822890), 0, Sigma2, CellSeparator, _document)
    ' Writes the square root of Sigma2; Math.Sqrt returns NaN for a negative value.
    ReportPrinter.WriteCells(StringTable.GetString(822925), 0, Math.Sqrt(Sigma2), CellSeparator, _document)
    ' The extra line appears only once the iteration count has reached RoundedA.
    If _iterationCount >= RoundedA Then
        ReportPrinter.WriteCells(StringTable.GetString(909367), 0, _document)
    End If
    ReportPrinter.WriteBlankLine(_document)

End Sub

Private Sub BuildMatrix()

    ReportPrinter.AddSectionEntry(156, 49, ResultCode, _sections)
    ' The matrix is square with ParamCount rows and columns, and the width adds 4 to that.
    ReportSettings.PageLayout.OutputWidth = 4 + ParamCount
    MatrixPrinter.ResetPrintType(_matPrinter)
    _matPrinter.Page = _document.Ptt
    _matPrinter.SectionTitle = StringTable.GetString(811955)

    _matPrinter.Dbl = CellSeparator

    ' Sets one format for each of the six columns allowed by MaxColumns, and leaves CurrentPage at
    ' 7 afterwards.
    For CurrentPage = 1 To 6 Step 1
        _matPrinter.ColFormat(CurrentPage) = StringTable.GetString(892355)
    Next CurrentPage

    _matPrinter.NumHeaders = 1
    ' -1 is how Visual Basic stores True as an integer.
    _matPrinter.BoldHeaders = -1
    _matPrinter.UnderlineHeaders = -1
    _matPrinter.MatFormat = 1
    _matPrinter.NumRows = ParamCount
    _matPrinter.NumColumns = ParamCount
    ' Rows per page follow the page limit, while columns are capped at six, matching the six
    ' column formats.
    _matPrinter.MaxRows = ReportSettings.PageLayout.PageLimit
    _matPrinter.MaxColumns = 6


    _matPrinter.LabelRuler = _rulers(10)
    _matPrinter.DataRuler = _rulers(11)

    ' The same _columnHeaders array is passed for all three header arguments.
    MatrixPrinter.PrintMatrix(0, _matPrinter, _correlation, _columnHeaders, _columnHeaders, _columnHeaders, _document)

End Sub

Private Sub BuildSummaryReport()

    ' The width is 3 plus the sum of the four counts, e.g. counts 2, 1, 1, 0 give delta 1, gamma 3
    ' and width 7.
    _flagDelta = _midCount + _highCount
    _flagGamma = _fixedCount + _lowCount
    ReportSettings.PageLayout.OutputWidth = 3 + _flagDelta + _flagGamma

    _document.TitleRuler = _rulers(6)
    ReportPrinter.WriteTitleBlock(_document)
    ReportPrinter.ApplyTabStops(_rulers(1), _document)
    ReportPrinter.ApplyFormatting(_document, 1, 1)
    _document.FirstSectionTitle = 1
    ReportPrinter.WriteSectionTitle(StringTable.GetString(811815), 0, _document)

    ReportPrinter.AddSectionEntry(124, 8, ResultCode, _sections)
    ReportPrinter.ApplyFormatting(_document, 0, 0)
    ReportPrinter.ApplyTabStops(_rulers(8), _document)
    ReportPrinter.ApplyFormatting(_document, 1, 1)
    ' Two header rows of five cells each are written with formatting on; the fourth cell of the
    ' first row is empty.
    ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(796405), 0, StringTable.GetString(128886), 0, "", 0, StringTable.GetString(799954), 0, _document)
    ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(811864), 0, StringTable.GetString(340974), 0, StringTable.GetString(800643), 0, StringTable.GetString(799963), 0, _document)

    ReportPrinter.ApplyFormatting(_document, 0, 0)


End Sub
End Class
End Namespace
