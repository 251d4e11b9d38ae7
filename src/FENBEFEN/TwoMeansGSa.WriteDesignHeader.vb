Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa

#Region "Private Variables"

#End Region

#Region "Public Functions"
    'Outputs the design header of the report
    Private Sub WriteDesignHeader(ByVal GSt As Integer, ByRef I As Integer)
        Dim LR1 As ReportTypes.RulerType
        Dim Y() As Double
        Dim Color As Integer
        Dim R As Double = 0.01
        Dim Headings() As String
        I = 0
        _looks(GSt).BE.LoSpentCum(0) = 0
        _report.FirstSectionTitle = 1
        Color = 1                              'Color of ruler below title
        ' The title ruler is picked from _rulers at index Color (1) before WriteTitleBlock runs,
        ' so the title block can use it.
        _report.TitleRuler = _rulers(Color)
        ReportPrinter.WriteTitleBlock(_report)
        ' Entries three to six all equal R (0.01), and the next two are R plus 0.1 and R plus 0.2,
        ' giving 0.11 and 0.21.
        Y = New Double() {0, 0.5, 2.5, R, R, R, R, R + 0.1, R + 0.2, 0.01}
        ReportPrinter.ApplyRulerPreset(1, Y, LR1)
        ' Tab stops are built from LR1 after the preset call has received it.
        ReportPrinter.ApplyTabStops(LR1, _report)
        ReportPrinter.ApplyFormatting(_report, 1, 1)
        ReportPrinter.WriteSectionTitle(StringTable.GetString(676010), 0, _report)
        ReportPrinter.ApplyFormatting(_report, 1, 1)
        Headings = New String() {StringTable.GetString(485590), StringTable.GetString(340963)}
        ReportPrinter.WriteBlankLine(_report)
        ReportPrinter.WriteCells(Headings(0), 0, Headings(1), 0, _report)
        ReportPrinter.ApplyFormatting(_report, 0, 0)
        ' Rows in this block read look 0, not look GSt. GSt is only printed as the displayed value
        ' on the second row.
        With _looks(0)
            ReportPrinter.WriteCells(StringTable.GetString(1330542), 0, .NumStages.ToString, 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(1322164), 0, GSt.ToString, 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(1321639), 0, .AltHypoStr, 0, _report)
            ' Designs 1, 2, 4 and 5 print BE under the same label, and 4 and 5 add BFE. Design 3
            ' prints BE and BH under other labels, and 6 prints all four names. Designs 7 to 9 and
            ' any other value add no rows.
            Select Case .GSDesign
                Case 1
                    ReportPrinter.WriteCells(StringTable.GetString(1322195), 0, .BE.Name, 0, _report)                'BE
                Case 2
                    ReportPrinter.WriteCells(StringTable.GetString(1322195), 0, .BE.Name, 0, _report)                'BE
                Case 3
                    ReportPrinter.WriteCells(StringTable.GetString(1330595), 0, .BE.Name, 0, _report)                'BE
                    ReportPrinter.WriteCells(StringTable.GetString(1330668), 0, .BH.Name, 0, _report)                'BH
                Case 4
                    ReportPrinter.WriteCells(StringTable.GetString(1322195), 0, .BE.Name, 0, _report)                'BE
                    ReportPrinter.WriteCells(StringTable.GetString(1322400), 0, .BFE.Name, 0, _report)               'BF
                Case 5
                    ReportPrinter.WriteCells(StringTable.GetString(1322195), 0, .BE.Name, 0, _report)                'BE
                    ReportPrinter.WriteCells(StringTable.GetString(1322400), 0, .BFE.Name, 0, _report)               'BF
                Case 6
                    ReportPrinter.WriteCells(StringTable.GetString(1330595), 0, .BE.Name, 0, _report)                'BE
                    ReportPrinter.WriteCells(StringTable.GetString(1330668), 0, .BH.Name, 0, _report)                'BH
                    ReportPrinter.WriteCells(StringTable.GetString(1330733), 0, .BFE.Name, 0, _report)               'BF
                    ReportPrinter.WriteCells(StringTable.GetString(1330804), 0, .BFH.Name, 0, _report)               'BF
                Case 7
                Case 8
                Case 9
            End Select
            ' Alpha is formatted with _spentFormat, while the information maximum uses
            ' _valueFormat.
            ReportPrinter.WriteCells(StringTable.GetString(1322668), 0, ValueFormatter.FormatValue(_alphaLevel, _spentFormat), 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(1321596), 0, ValueFormatter.FormatValue(_looks(GSt).InfoValMax, _valueFormat), 0, _report)
        End With
        ReportPrinter.WriteSectionBreaks(_report)
        Return
    End Sub

#End Region

End Class
End Namespace
