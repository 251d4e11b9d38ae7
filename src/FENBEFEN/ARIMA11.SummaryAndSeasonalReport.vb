' Writes three report sections for a fitted model: a summary block, a square matrix table and the
' header of a seasonal report. All three write through the shared ReportWriterRange and _rulers,
' and each first sets ReportSettings.PageLayout.OutputWidth for its section. The summary and
' seasonal sections follow the same opening sequence: title ruler, title block, tab stops, bold
' section title, section-list entry, then plain formatting and a new ruler for the body. The
' matrix table instead fills the shared _matPrintSettings object and hands it to MatrixPrinter.
Imports Reporting

Namespace FENBEFEN
    Partial Public NotInheritable Class ARIMA11

        ''' <summary>
        ''' The opening steps must run in this order. The title ruler and tab stops have to be in
        ''' place before the title is written, and formatting is switched back to plain before the
        ''' body rows.
        ''' </summary>
        Private Sub WriteSummary()
            ReportSettings.PageLayout.OutputWidth = 12
            ReportWriterRange.TitleRuler = _rulers(6)
            ReportPrinter.WriteTitleBlock(ReportWriterRange)
            ReportPrinter.ApplyTabStops(_rulers(1), ReportWriterRange)
            ReportPrinter.ApplyFormatting(ReportWriterRange, 1, 1)
            ReportWriterRange.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(_labels(5), 0, ReportWriterRange)
            ReportPrinter.AddSectionEntry(124, 5, RulerWidth, SectionList)
            ReportPrinter.ApplyFormatting(ReportWriterRange, 0, 0)
            ReportPrinter.ApplyTabStops(_rulers(9), ReportWriterRange)

            'COMPUTE SUMMARY VALUES
            ResidualSumSquares = Sigma2 * (DataLength - ArOrder - SeasonalArOrder - MaOrder - SeasonalMaOrder)
            ' The value starts at zero, so a reference value that is zero or negative prints 0 and
            ' the division below never runs.
            ImprovementPercent = 0
            ' For example, Sigma2=2, DataLength=50 and orders 1,1,1,0 give a residual sum of
            ' 2*47=94. A reference of 200 then gives 100*(1-94/200)=53.
            If _referenceValue > 0 Then ImprovementPercent = 100 * (1 - ResidualSumSquares / _referenceValue)
            ' The first model text joins ArOrder, Differencing and SeasonalArOrder with separator
            ' strings from the string table, then trims it.
            ModelSummaryText = StringTable.GetString(37189) & CStr(ArOrder) & StringTable.GetString(37148) & CStr(Differencing) & _
                StringTable.GetString(37148) & CStr(SeasonalArOrder) & StringTable.GetString(36888)
            ValueFormatter.TrimText(ModelSummaryText, StringTable.GetString(50054))
            ' When SeasonalOrder is zero, a fixed label is used. Otherwise the label embeds
            ' MaOrder, SeasonalDifferencing, SeasonalMaOrder and SeasonalOrder.
            If SeasonalOrder = 0 Then
                ModelLabel = StringTable.GetString(908957)
            Else
                ModelLabel = StringTable.GetString(37189) & CStr(MaOrder) & StringTable.GetString(37148) & _
                    CStr(SeasonalDifferencing) & StringTable.GetString(37148) & CStr(SeasonalMaOrder) & StringTable.GetString(909006) & CStr(SeasonalOrder)
            End If

            ReportPrinter.WriteCells(_labels(48), 0, ModelLabel2, 0, ReportWriterRange)
            ReportPrinter.WriteCells(_labels(44), 0, _labels(45) & ModelSummaryText & StringTable.GetString(893770) & _labels(46) & ModelLabel, 0, ReportWriterRange)
            ' ModelSummaryText is reused here after the row above has printed it. The drift row
            ' wins over the mean row, and each flag must equal exactly 1. CSng shortens the
            ' printed digits to single precision.
            If HasDriftTerm = 1 Then
                ModelSummaryText = StringTable.GetString(37189) & CStr(CSng(DriftValue)) & StringTable.GetString(909029) & CStr(CSng(DriftSlope)) & _labels(43)
                ValueFormatter.TrimText(ModelSummaryText, StringTable.GetString(50054))
                ReportPrinter.WriteCells(_labels(42), 0, ModelSummaryText, 0, ReportWriterRange)
            ElseIf HasCurrentMean = 1 Then
                ReportPrinter.WriteCells(_labels(6), 0, ConstantTerm, DefaultIndex, ReportWriterRange)
            End If
            ReportPrinter.WriteBlankLine(ReportWriterRange)

            ReportPrinter.WriteCells(StringTable.GetString(822818), 0, ObservationCount, DefaultIndex, ReportWriterRange)
            ' How missing values were treated: averaged, carried forward, dropped, or none found.
            Select Case MissingFlag
                Case 1 : ReportPrinter.WriteCells(StringTable.GetString(620079), 0, StringTable.GetString(909036), 0, ReportWriterRange)
                Case 2 : ReportPrinter.WriteCells(StringTable.GetString(620079), 0, StringTable.GetString(909178), 0, ReportWriterRange)
                Case 3 : ReportPrinter.WriteCells(StringTable.GetString(620079), 0, StringTable.GetString(909324), 0, ReportWriterRange)
                ' Zero and any value outside 1 to 3 fall to this row.
                Case Else : ReportPrinter.WriteCells(StringTable.GetString(620079), 0, StringTable.GetString(165885), 0, ReportWriterRange)
            End Select
            ReportPrinter.WriteCells(StringTable.GetString(809744), 0, CurrentCombination, DefaultIndex, ReportWriterRange)
            ReportPrinter.WriteCells(StringTable.GetString(822299), 0, ValueFormatter.FormatValue(ImprovementPercent, StringTable.GetString(892374)), DefaultIndex, ReportWriterRange)
            ReportPrinter.WriteCells(StringTable.GetString(822843), 0, ResidualSumSquares, DefaultIndex, ReportWriterRange)
            ReportPrinter.WriteCells(StringTable.GetString(822890), 0, Sigma2, DefaultIndex, ReportWriterRange)
            ReportPrinter.WriteCells(StringTable.GetString(822925), 0, Math.Sqrt(Sigma2), DefaultIndex, ReportWriterRange)
            ' The extra note row is written only once CurrentCombination reaches InitialLevel.
            If CurrentCombination >= InitialLevel Then
                ReportPrinter.WriteCells(StringTable.GetString(822504), 0, ReportWriterRange)
            End If
            ReportPrinter.WriteBlankLine(ReportWriterRange)
        End Sub

        ''' <summary>
        ''' Prints Covariance as a ParamCount by ParamCount table labelled by _parameterNames. For
        ''' example, ParamCount=3 sets the output width to 7.
        ''' </summary>
        Private Sub BuildMatrixTable()
            ReportPrinter.AddSectionEntry(156, 49, RulerWidth, SectionList)
            ReportSettings.PageLayout.OutputWidth = 4 + ParamCount
            ' _matPrintSettings is a shared field, so it is reset before being filled. Otherwise
            ' values from an earlier print would carry over.
            MatrixPrinter.ResetPrintType(_matPrintSettings)
            _matPrintSettings.Page = ReportWriterRange.Ptt
            _matPrintSettings.SectionTitle = StringTable.GetString(811955)
            _matPrintSettings.Dbl = DefaultIndex
            ' Exactly six column formats are set, which matches MaxColumns below. Wider matrices
            ' are split into blocks of six columns, and rows are capped by the page limit.
            For Position = 1 To 6
                _matPrintSettings.ColFormat(Position) = StringTable.GetString(892355)
            Next Position
            _matPrintSettings.NumHeaders = 1
            _matPrintSettings.BoldHeaders = -1
            _matPrintSettings.UnderlineHeaders = -1
            _matPrintSettings.MatFormat = 1
            _matPrintSettings.NumRows = ParamCount
            _matPrintSettings.NumColumns = ParamCount
            _matPrintSettings.MaxRows = ReportSettings.PageLayout.PageLimit
            _matPrintSettings.MaxColumns = 6
            _matPrintSettings.LabelRuler = _rulers(10)
            _matPrintSettings.DataRuler = _rulers(11)
            MatrixPrinter.PrintMatrix(0, _matPrintSettings, Covariance, _parameterNames, _parameterNames, _parameterNames, ReportWriterRange)
        End Sub

        ''' <summary>
        ''' Only the header of the seasonal table is written here. The width counts one column per
        ''' seasonal and non-seasonal order plus three. For example, orders 1,1,2,0 give 3+2+2=7.
        ''' </summary>
        Private Sub BuildSeasonalReport()
            TableEndIndex = SeasonalArOrder + SeasonalMaOrder
            ResultLength = ArOrder + MaOrder
            ReportSettings.PageLayout.OutputWidth = 3 + TableEndIndex + ResultLength
            ReportWriterRange.TitleRuler = _rulers(6)
            ReportPrinter.WriteTitleBlock(ReportWriterRange)
            ReportPrinter.ApplyTabStops(_rulers(1), ReportWriterRange)
            ReportPrinter.ApplyFormatting(ReportWriterRange, 1, 1)
            ReportWriterRange.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(811815), 0, ReportWriterRange)
            ReportPrinter.AddSectionEntry(124, 8, RulerWidth, SectionList)
            ReportPrinter.ApplyFormatting(ReportWriterRange, 0, 0)
            ReportPrinter.ApplyTabStops(_rulers(8), ReportWriterRange)
            ' Bold is turned on for the two five-cell header rows and switched off after them. The
            ' first row leaves its fourth cell blank.
            ReportPrinter.ApplyFormatting(ReportWriterRange, 1, 1)
            ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(796405), 0, StringTable.GetString(128886), 0, "", 0, StringTable.GetString(799954), 0, ReportWriterRange)
            ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(811864), 0, StringTable.GetString(340974), 0, StringTable.GetString(800643), 0, StringTable.GetString(799963), 0, ReportWriterRange)
            ReportPrinter.ApplyFormatting(ReportWriterRange, 0, 0)
        End Sub

    End Class
End Namespace
