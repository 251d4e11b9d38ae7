' Writes a paged table of per-stage probabilities for two groups and for tests that compare them,
' drawing a value in red when it is at least zero and below the beta level. RenderReport registers
' a report section and then walks stages 1 to NumStages of _looks. It writes a title block and
' column headers whenever its line counter is zero, followed by one colored row per stage, and
' ends with a two-line legend. _looks, _betaLevel, _probFormat, _breakParms, _rulers and
' SubtitleText must be filled before the call, and all output goes into _report.
Option Strict Off
Option Explicit On

Imports Reporting

Namespace Renlevo
Partial Public NotInheritable Class TwoMeansGSa
	
	
	''' <summary>
	''' Cutoff for red highlighting. It is also printed in the header line, formatted with
	''' _probFormat.
	''' </summary>
	Dim _betaLevel As Double
	Dim _breakParms As ReportTypes.BreakParmType
	Dim _probFormat As String
	Dim _report As ReportTypes.HeType
	''' <summary>
	''' Element 0 supplies only NumStages, and elements 1 to NumStages hold each stage's results, so
	''' the array needs NumStages + 1 entries.
	''' </summary>
	Dim _looks As Boundaries.LookType()
    ''' <summary>
    ''' Index 0 is never used, and indices 1 to 9 match the nine printed columns in order.
    ''' </summary>
    Dim _rowValues() As Object
    Dim _rulers() As ReportTypes.RulerType
    Dim SectionIndex As Integer
    Dim _sectionLists() As ReportTypes.SectionListType
	Dim SubtitleText As String
    ''' <summary>
    ''' Uses LastStages as a per-page line count: 7 for the header block plus 1 per stage row,
    ''' checked against the page limit.
    ''' </summary>
    Private Sub RenderReport()
        Dim LastStages As Integer
        Dim stage As Integer
        Call ReportPrinter.AddSectionEntry(Asc("G"), Asc("A"), SectionIndex, _sectionLists)
        LastStages = 0
        ' Width grows with the stage count, so 5 stages give 7 + 5 = 12.
        ReportSettings.PageLayout.OutputWidth = 7 + _looks(0).NumStages
        For stage = 1 To _looks(0).NumStages
            ' A zero count marks the start of a page section, so title and headers are written
            ' again before the next row.
            If LastStages = 0 Then
                'P1 Title
                _report.FirstSectionTitle = 1
                ' Without breaks the Ptt title lines are not assigned here and keep whatever
                ' values _report already holds.
                If _breakParms.NumBreaks > 0 Then
                    _report.Ptt.Line1a = StringTable.GetString(340341) 'Assuming breaks are defined, write this title at the top of each new page section.
                    _report.Ptt.Line1b = SubtitleText
                End If
                _report.TitleRuler = _rulers(1)
                Call ReportPrinter.WriteTitleBlock(_report)

                'Headers
                Dim Ruler As ReportTypes.RulerType
                ' Ten ruler entries, one per table column plus index 0. The first three are set
                ' individually and the remaining seven share ColWidth.
                Dim Cols(9) As Double
                Dim ColWidth As Double
                ColWidth = 0.85

                Cols(0) = 0.0
                Cols(1) = 0.5
                Cols(2) = 1.1
                Cols(3) = ColWidth
                Cols(4) = ColWidth
                Cols(5) = ColWidth
                Cols(6) = ColWidth
                Cols(7) = ColWidth
                Cols(8) = ColWidth
                Cols(9) = ColWidth
                Call ReportPrinter.ApplyRulerPreset(0, Cols, Ruler)
                Call ReportPrinter.ApplyTabStops(Ruler, _report)
                Call ReportPrinter.ApplyFormatting(_report, 1, 1)
                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1320766), 0, _report)
                Call ReportPrinter.ApplyFormatting(_report, 0, 0)
                Call ReportPrinter.WriteCells(StringTable.GetString(1320825) & ValueFormatter.FormatValue(_betaLevel, _probFormat), 0, _report)
                Call ReportPrinter.ApplyFormatting(_report, 1, 1)
                Call ReportPrinter.WriteBlankLine(_report)
                'Column subheadings
                Call ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(1320890), 0, StringTable.GetString(1320890), 0, StringTable.GetString(1320890), 0, StringTable.GetString(1320909), 0, StringTable.GetString(1320909), 0, StringTable.GetString(1320909), 0, StringTable.GetString(1320928), 0, StringTable.GetString(1320947), 0, _report)
                Call ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(1320966), 0, StringTable.GetString(1320985), 0, StringTable.GetString(1321004), 0, StringTable.GetString(1320966), 0, StringTable.GetString(1320985), 0, _
                StringTable.GetString(1321004), 0, StringTable.GetString(1321023), 0, StringTable.GetString(1321023), 0, _report)
                Call ReportPrinter.WriteRow(StringTable.GetString(339539), 0, StringTable.GetString(770339), 0, StringTable.GetString(770339), 0, StringTable.GetString(770339), 0, StringTable.GetString(770339), 0, StringTable.GetString(770339), 0, _
                  StringTable.GetString(770339), 0, StringTable.GetString(1321042), 0, StringTable.GetString(1321042), 0, _report)
                Call ReportPrinter.ApplyFormatting(_report, 0, 0)
                ' The header block counts as 7 lines, so with a page limit of 20 a page holds 13
                ' stage rows before the counter resets.
                LastStages = LastStages + 7
            End If

            'Set section size
            ReDim _rowValues(9)
            ' Colors are rebuilt for each stage, and ReDim clears _rowValues, so skipped columns
            ' hold Nothing instead of the previous stage's text.
            Dim RowColors(9) As Color
            Dim i As Integer
            For i = 1 To 9
                RowColors(i) = Drawing.Color.Black
            Next i
            _rowValues(1) = stage.ToString()
            'Check for red text stuff
            With _looks(stage)
                ' The three group-1 columns are filled only when that group has at least 3
                ' observations.
                If .M1.N >= 3.0# Then
                    _rowValues(2) = ValueFormatter.FormatValue(.Nt1.Sb1Prob, _probFormat)
                    ' Negative probabilities never turn red, so with a beta of 0.05 a value of
                    ' 0.03 is red while -1 stays black.
                    If .Nt1.Sb1Prob < _betaLevel And .Nt1.Sb1Prob >= 0.0# Then RowColors(2) = Drawing.Color.Red
                    _rowValues(3) = ValueFormatter.FormatValue(.Nt1.B2prob, _probFormat)
                    If .Nt1.B2prob < _betaLevel And .Nt1.B2prob >= 0.0# Then RowColors(3) = Drawing.Color.Red
                    _rowValues(4) = ValueFormatter.FormatValue(.Nt1.OmniProb, _probFormat)
                    If .Nt1.OmniProb < _betaLevel And .Nt1.OmniProb >= 0.0# Then RowColors(4) = Drawing.Color.Red
                End If
                ' Same rule as group 1, applied to columns 5 to 7.
                If .M2.N >= 3.0# Then
                    _rowValues(5) = ValueFormatter.FormatValue(.Nt2.Sb1Prob, _probFormat)
                    If .Nt2.Sb1Prob < _betaLevel And .Nt2.Sb1Prob >= 0.0# Then RowColors(5) = Drawing.Color.Red
                    _rowValues(6) = ValueFormatter.FormatValue(.Nt2.B2prob, _probFormat)
                    If .Nt2.B2prob < _betaLevel And .Nt2.B2prob >= 0.0# Then RowColors(6) = Drawing.Color.Red
                    _rowValues(7) = ValueFormatter.FormatValue(.Nt2.OmniProb, _probFormat)
                    If .Nt2.OmniProb < _betaLevel And .Nt2.OmniProb >= 0.0# Then RowColors(7) = Drawing.Color.Red
                End If
                ' The two comparison columns need both groups to have at least 3 observations.
                If .M1.N >= 3.0# And .M2.N >= 3.0# Then
                    _rowValues(8) = ValueFormatter.FormatValue(.TT.FProb, _probFormat)
                    If .TT.FProb < _betaLevel And .TT.FProb >= 0.0# Then RowColors(8) = Drawing.Color.Red
                    _rowValues(9) = ValueFormatter.FormatValue(.LT.FProb, _probFormat)
                    If .LT.FProb < _betaLevel And .LT.FProb >= 0.0# Then RowColors(9) = Drawing.Color.Red
                End If
            End With
            LastStages = LastStages + 1
            Call ReportPrinter.WriteColoredRow(_rowValues(1), 0, RowColors(1), _rowValues(2), 0, RowColors(2), _rowValues(3), 0, RowColors(3), _rowValues(4), 0, RowColors(4), _rowValues(5), 0, RowColors(5), _rowValues(6), 0, RowColors(6), _rowValues(7), 0, RowColors(7), _rowValues(8), 0, RowColors(8), _rowValues(9), 0, RowColors(9), _report)
            ' Resetting the counter makes the next stage reprint the title and headers. The stage
            ' check prevents a reset after the last row.
            If LastStages >= ReportSettings.PageLayout.PageLimit And stage < _looks(0).NumStages Then LastStages = 0
        Next stage

        'Output report
        Dim RowColor As Color = Drawing.Color.Black
        ' Legend after the table: the first text is written in black and the second in red.
        Call ReportPrinter.WriteBlankLine(_report)
        Call ReportPrinter.WriteStyled(StringTable.GetString(1321061), 0, RowColor, _report)
        RowColor = Drawing.Color.Red
        Call ReportPrinter.WriteStyledLine(StringTable.GetString(1307198), 0, RowColor, _report)
        Call ReportPrinter.WriteSectionBreaks(_report)
    End Sub
    ''' <summary>
    ''' Has an empty body, so calling it attaches nothing.
    ''' </summary>
    Private Sub InitializeHandlers()

    End Sub
    ''' <summary>
    ''' Also empty, matching InitializeHandlers.
    ''' </summary>
    Private Sub ReleaseHandlers()
    End Sub
End Class
End Namespace
