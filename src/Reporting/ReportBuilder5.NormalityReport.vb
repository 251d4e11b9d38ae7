' Builds the normality-test section of the report as a table with a title block, three heading
' rows and one row per test. Each test row comes from a FormatStatistic call and then a WriteCells
' call. FormatStatistic writes its results into the shared fields _cachedValue, _pendingValue and
' _alphaChoice, and WriteCells reads them straight away. Column positions and widths are set
' before the ruler is built, and the title block and tab stops are applied before any rows are
' written.
Namespace Reporting
    Friend NotInheritable Partial Class ReportBuilder5

        Private Sub PopulateNormalityReport()
            'Generate the report
            Dim Ruler As ReportTypes.RulerType

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1164455))
            ReportSettings.PageLayout.OutputWidth = 10
            ReportPrinter.AddSectionEntry(153, 120, _sectionCount, _sectionLists)
            _header.FirstSectionTitle = 1

            'Find the columns based on the template
            Dim RowPos(8) As Integer
            ' Slot 0 is a zero-position lead column. Slots 2 and 3 take their positions from
            ' FmtV(12) and FmtV(8), the same indexes as the Fmt(12) and Fmt(8) formats later used
            ' for the statistic and probability cells. If a format index changes, change both
            ' places.
            RowPos(0) = 0
            RowPos(1) = _model.FmtV(0)
            RowPos(2) = _model.FmtV(12)
            RowPos(3) = _model.FmtV(8)
            RowPos(4) = _model.FmtV(0)
            RowPos(5) = _model.FmtV(0)
            RowPos(6) = _model.FmtV(0)
            RowPos(7) = _model.FmtV(0)
            RowPos(8) = _model.FmtV(0)
            ' Widths are given per slot, in the same order as RowPos. Slot 0 is zero, and the nine
            ' slots add up to 7.9.
            Dim RowWidth(8) As Double
            RowWidth(0) = 0
            RowWidth(1) = 0.5
            RowWidth(2) = 2.3
            RowWidth(3) = 1.0
            RowWidth(4) = 1.0
            RowWidth(5) = 0.7
            RowWidth(6) = 0.7
            RowWidth(7) = 0.7
            RowWidth(8) = 1.0

            'First, set the general shape of the table
            ReportPrinter.BuildRulerFromSpacing(Ruler, _sectionNumber, RowWidth, RowPos)
            ' The title block uses the stored ruler _rulers(2), not the Ruler built just above for
            ' the table body.
            _header.TitleRuler = _rulers(2)
            ReportPrinter.WriteTitleBlock(_header)
            ReportPrinter.ApplyTabStops(Ruler, _header)

            'Titles
            ReportPrinter.ApplyFormatting(_header, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(597571), 0, _header)
            ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(800326), 0, _header)
            ReportPrinter.WriteCells(StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(770339), 0, _header)
            ' The last heading cell joins the alpha text from the model between two table strings,
            ' so the heading shows the alpha level in use.
            ReportPrinter.WriteCells(StringTable.GetString(437238), 0, StringTable.GetString(340278), 0, StringTable.GetString(817308), 0, StringTable.GetString(898812) & _model.AlphaAssumptionsStr & StringTable.GetString(898819), 0, _header)
            ReportPrinter.ApplyFormatting(_header, 0, 0)

            'One output line per test
            FormatStatistic(_model.SWilk, _model.SWilkProb, _cachedValue, _pendingValue, _model.AlphaAssumptions, _alphaChoice, _model.Fmt(12), _model.Fmt(8))
            ' Choose is 1-based. A decision of 1 gives an empty decision cell, and 2 or 3 select
            ' one of the two decision strings.
            ReportPrinter.WriteCells(StringTable.GetString(954717), 0, _cachedValue, _sectionNumber, _pendingValue, _sectionNumber, Choose(_alphaChoice, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _header)

            FormatStatistic(_model.AD, _model.ADProb, _cachedValue, _pendingValue, _model.AlphaAssumptions, _alphaChoice, _model.Fmt(12), _model.Fmt(8))
            ReportPrinter.WriteCells(StringTable.GetString(954742), 0, _cachedValue, _sectionNumber, _pendingValue, _sectionNumber, Choose(_alphaChoice, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _header)

            FormatStatistic(_model.Ntd.Sb1z, _model.Ntd.Sb1Prob, _cachedValue, _pendingValue, _model.AlphaAssumptions, _alphaChoice, _model.Fmt(12), _model.Fmt(8))
            ReportPrinter.WriteCells(StringTable.GetString(905965), 0, _cachedValue, _sectionNumber, _pendingValue, _sectionNumber, Choose(_alphaChoice, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _header)

            FormatStatistic(_model.Ntd.B2z, _model.Ntd.B2prob, _cachedValue, _pendingValue, _model.AlphaAssumptions, _alphaChoice, _model.Fmt(12), _model.Fmt(8))
            ReportPrinter.WriteCells(StringTable.GetString(906004), 0, _cachedValue, _sectionNumber, _pendingValue, _sectionNumber, Choose(_alphaChoice, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _header)

            FormatStatistic(_model.Ntd.OmniK, _model.Ntd.OmniProb, _cachedValue, _pendingValue, _model.AlphaAssumptions, _alphaChoice, _model.Fmt(12), _model.Fmt(8))
            ReportPrinter.WriteCells(StringTable.GetString(906043), 0, _cachedValue, _sectionNumber, _pendingValue, _sectionNumber, Choose(_alphaChoice, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _header)

            'That's it for output lines.  Finish the table.
            ReportPrinter.WriteSectionBreaks(_header)
        End Sub

    ''' <summary>
    ''' Formats a test statistic and its probability and picks the decision for Choose: 1 (none)
    ''' when the probability is missing, 2 when it is below alpha, 3 otherwise.
    ''' </summary>
    Private Sub FormatStatistic(ByVal statistic As Double, ByVal probability As Double, ByRef statisticText As Object, ByRef probabilityText As Object, ByVal alpha As Double, ByRef decision As Integer, ByVal statisticFormat As String, ByVal probabilityFormat As String)
        statisticText = ValueFormatter.FormatValue(statistic, statisticFormat)
        probabilityText = ValueFormatter.FormatValue(probability, probabilityFormat)
        ' The -1.7E+308 marker is tested first. It is smaller than any alpha, so without this
        ' check a missing probability would be classed as decision 2.
        If probability = -1.7E+308 Then
            decision = 1
        ElseIf probability < alpha Then
            decision = 2
        Else
            decision = 3
        End If
    End Sub

    End Class
End Namespace
