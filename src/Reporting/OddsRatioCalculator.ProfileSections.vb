' Writes report table headings and data lines through ReportPrinter, drawing the cell text from
' StringTable. Each heading routine builds tab-stop rulers for an integer layout code, writes a
' blank line, applies a ruler and then writes its header rows, switching formatting with
' ApplyFormatting and returning it to 0,0 at the end so later output starts from that state.
' ApplyLimits writes a data line: a heading followed by a value and its lower and upper limits.
' Every call that writes or changes formatting passes the same ByRef vTypeDB, so all output lands
' in the one document state the caller supplies.
Namespace Reporting
Partial Module OddsRatioCalculator

    Public Sub ApplyLimits(ByRef vTypeHe As Integer, _
                           ByRef vTypeCellHe As Integer, _
                           ByRef vDataHeading As String, _
                           ByRef vUnit As ConfidenceLimits.ConLimType, _
                           ByRef vFormat As String, _
                           ByRef vJustification As Integer, _
                           ByRef vTypeDB As ReportTypes.HeType _
                            )

        ' Nothing is written when vTypeHe is 0. Any nonzero value produces the same line, so the
        ' value acts only as an on/off switch here.
        If vTypeHe <> 0 Then
            ' Only slots 1 to 4 are filled and read. Slot 1 holds the heading text and slots 2 to
            ' 4 hold the formatted value, lower limit and upper limit.
            Dim vContenu(6) As Object
            vContenu(1) = vDataHeading
            ' All three numbers go through the same vFormat, so the value and both limits show the
            ' same number of places. For example, a format giving two decimals would turn 1.5,
            ' 0.82 and 2.74 into matching two-decimal strings.
            vContenu(2) = ValueFormatter.FormatValue(vUnit.Value, vFormat)
            vContenu(3) = ValueFormatter.FormatValue(vUnit.Lower, vFormat)
            vContenu(4) = ValueFormatter.FormatValue(vUnit.Upper, vFormat)

            ' The heading and the value keep justification 0. Only the two limit cells take the
            ' caller's vJustification, so changing that argument moves only the limit columns.
            Call ReportPrinter.WriteCells( _
                                       vContenu(1), 0, vContenu(2), 0, _
                                       vContenu(3), vJustification, _
                                       vContenu(4), vJustification, _
                                       vTypeDB)
        End If

    End Sub


    ''' <summary>
    ''' Writes a two-ruler heading block. An upper ruler carries a single header line, and a lower
    ''' ruler carries two rows of column titles. vTypeHeBas picks the tab stops and vTypeHe picks
    ''' the row text, and the two codes are chosen independently by the caller. vTypeCapture is
    ''' accepted but not read in this method.
    ''' </summary>
    Private Sub WriteRulerSection(ByVal vTypeHe As Integer, _
                         ByVal vTypeHeBas As Integer, _
                         ByVal vTypeCapture As Integer, _
                         ByVal vUnit2 As String, _
                         ByRef vTypeDB As ReportTypes.HeType)

        ' Both rulers are locals filled by SetRulerSixTabStops, so nothing here depends on ruler
        ' state left over from earlier output.
        Dim vRule, vRuleBas As ReportTypes.RulerType


        ' Layouts 1 and 2 build identical rulers. Layout 0 differs in where the middle stops fall,
        ' and no ruler is filled for any other value.
        Select Case vTypeHeBas
            Case 0
                Call ReportPrinter.SetRulerSixTabStops(vRule, 7, 0.5, 4.5, 6.5, 6.7, 6.8, 6.9, 7, 0, 1, 1, 1, 1, 1, 1)
                Call ReportPrinter.SetRulerSixTabStops(vRuleBas, 7, 0.5, 2.5, 3.4, 4.5, 5.5, 6.5, 7, 0, 1, 1, 1, 1, 1, 1)
            Case 1
                ' In this upper ruler every stop after 6.9 repeats the value 7, so the later stops
                ' coincide. The header line written against it uses only three cells.
                Call ReportPrinter.SetRulerSixTabStops(vRule, 7, 0.5, 4.9, 6.9, 7, 7, 7, 7, 0, 1, 1, 1, 1, 1, 1)
                Call ReportPrinter.SetRulerSixTabStops(vRuleBas, 7, 0.5, 3.1, 3.9, 4.9, 5.9, 6.9, 7, 0, 1, 1, 1, 1, 1, 1)
            Case 2
                Call ReportPrinter.SetRulerSixTabStops(vRule, 7, 0.5, 4.9, 6.9, 7, 7, 7, 7, 0, 1, 1, 1, 1, 1, 1)
                Call ReportPrinter.SetRulerSixTabStops(vRuleBas, 7, 0.5, 3.1, 3.9, 4.9, 5.9, 6.9, 7, 0, 1, 1, 1, 1, 1, 1)
        End Select

        ' The blank line is written before any ruler or formatting change, so the gap above the
        ' block follows whatever settings were active before the call.
        ReportPrinter.WriteBlankLine(vTypeDB)
        ReportPrinter.ApplyTabStops(vRule, vTypeDB)

        ' Formatting 1,1 is switched on before the header line and stays on through both title
        ' rows. It is returned to 0,0 at the end of the method.
        ReportPrinter.ApplyFormatting(vTypeDB, 1, 1)
        ' The first cell is left empty so the text starts at the second stop. vUnit2 is joined in
        ' front of a table string to form the third cell, so the unit text shows up in this header
        ' line.
        Call ReportPrinter.WriteCells( _
                                   "", 0, StringTable.GetString(840413), 0, _
                                   vUnit2 & StringTable.GetString(1203079), 0, _
                                   vTypeDB _
                                   )

        ' The lower ruler must be applied before the two WriteRow rows, which are laid out against
        ' it rather than the upper ruler.
        Call ReportPrinter.ApplyTabStops(vRuleBas, vTypeDB)

        ' In all three layouts the two rows share every cell except the fourth, which is the only
        ' column whose title changes with vTypeHe. No rows are written for a value outside 0 to 2.
        Select Case vTypeHe
            Case 0
                Call ReportPrinter.WriteRow( _
                                   StringTable.GetString(1203120), 0, StringTable.GetString(119935), 0, _
                                   StringTable.GetString(119935), 0, _
                                   StringTable.GetString(808044), 0, _
                                   StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _
                                   vTypeDB _
                                    )
                Call ReportPrinter.WriteRow( _
                                   StringTable.GetString(1203151), 0, StringTable.GetString(1194650), 0, _
                                   StringTable.GetString(1194655), 0, _
                                   StringTable.GetString(1203182), 0, _
                                   StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, _
                                   vTypeDB _
                                    )
            Case 1
                Call ReportPrinter.WriteRow( _
                                   StringTable.GetString(1203120), 0, StringTable.GetString(119935), 0, _
                                   StringTable.GetString(119935), 0, _
                                   StringTable.GetString(1203203), 0, _
                                   StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _
                                   vTypeDB _
                                    )
                Call ReportPrinter.WriteRow( _
                                   StringTable.GetString(1203151), 0, StringTable.GetString(1194650), 0, _
                                   StringTable.GetString(1194655), 0, _
                                   StringTable.GetString(1203218), 0, _
                                   StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, _
                                   vTypeDB _
                                    )
            Case 2
                Call ReportPrinter.WriteRow( _
                                   StringTable.GetString(1203120), 0, StringTable.GetString(119935), 0, _
                                   StringTable.GetString(119935), 0, _
                                   StringTable.GetString(237591), 0, _
                                   StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _
                                   vTypeDB _
                                    )
                Call ReportPrinter.WriteRow( _
                                   StringTable.GetString(1203151), 0, StringTable.GetString(1194650), 0, _
                                   StringTable.GetString(1194655), 0, _
                                   StringTable.GetString(1203233), 0, _
                                   StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, _
                                   vTypeDB _
                                    )
        End Select

        ' Resets formatting so later output is not written with the 1,1 setting used for this
        ' header.
        ReportPrinter.ApplyFormatting(vTypeDB, 0, 0)
    End Sub

    ''' <summary>
    ''' Writes the profile heading block. vTypeHeBas chooses the ruler and vTypeHe chooses the
    ''' header rows. For codes 1 and 2, the ruler and rows match the lower half of
    ''' WriteRulerSection.
    ''' </summary>
    Private Sub WriteProfileSection(ByVal vTypeHe As Integer, _
                           ByVal vTypeHeBas As Integer, _
                           ByRef vOptions As CategoryModels.ReportOptions, _
                           ByRef vTypeDB As ReportTypes.HeType)

        ' The ruler is built into vOptions.Ruler rather than a local, so it is left on the ByRef
        ' options after the call returns.
        Select Case vTypeHeBas
            Case 0
                Dim vRuleNumber() As Double
                ' Layout 0 takes its stops from a ten-value array passed to preset 0, rather than
                ' from the six explicit stops used in the other layouts.
                vRuleNumber = New Double() {0, 0.5, 2, 1.1, 0.7, 1.1, _
                                            1.1, 1.1, 0.5, 0.6}
                Call ReportPrinter.ApplyRulerPreset(0, vRuleNumber, vOptions.Ruler)
            Case 1
                Call ReportPrinter.SetRulerSixTabStops(vOptions.Ruler, 7, 0.5, 3.1, 3.9, 4.9, 5.9, 6.9, 7, 0, 1, 1, 1, 1, 1, 1)
            Case 2
                Call ReportPrinter.SetRulerSixTabStops(vOptions.Ruler, 7, 0.5, 3.1, 3.9, 4.9, 5.9, 6.9, 7, 0, 1, 1, 1, 1, 1, 1)
        End Select

        ' Unlike WriteRulerSection, no formatting is switched on before these rows. They are
        ' written in whatever formatting is already active, and only the reset at the end is
        ' applied.
        Call ReportPrinter.WriteBlankLine(vTypeDB)
        Call ReportPrinter.ApplyTabStops(vOptions.Ruler, vTypeDB)

        ' Layout 0 writes three rows of seven cells, while layouts 1 and 2 write two rows of six.
        ' The preset ruler from layout 0 is therefore the one meant to hold the wider rows.
        Select Case vTypeHe
            Case 0
                Call ReportPrinter.WriteRow( _
                                             StringTable.GetString(556896), 0, StringTable.GetString(1203254), 0, _
                                             StringTable.GetString(1203254), 0, _
                                             StringTable.GetString(553478), 0, _
                                             StringTable.GetString(220365), 0, _
                                             StringTable.GetString(416322) & vOptions.LevelText, 0, _
                                             StringTable.GetString(416393) & vOptions.LevelText, 0, _
                                             vTypeDB _
                                           )
                ' The outcome, factor and group labels come from vOptions rather than StringTable,
                ' so these header cells follow the caller's data. The outcome label is repeated
                ' across three columns.
                Call ReportPrinter.WriteRow( _
                                             StringTable.GetString(556896), 0, vOptions.OutcomeLabel, 0, _
                                             vOptions.OutcomeLabel, 0, _
                                             StringTable.GetString(840413), 0, _
                                             vOptions.OutcomeLabel, 0, _
                                             StringTable.GetString(1203271), 0, _
                                             StringTable.GetString(1203271), 0, _
                                             vTypeDB _
                                           )
                Call ReportPrinter.WriteRow( _
                                             vOptions.GroupLabel, 0, vOptions.FactorLabel, 0, _
                                             vOptions.CountLabel, 0, _
                                             StringTable.GetString(1203298), 0, _
                                             vOptions.FactorLabel, 0, _
                                             StringTable.GetString(808044), 0, _
                                             StringTable.GetString(808044), 0, _
                                             vTypeDB _
                                           )
            Case 1
                Call ReportPrinter.WriteRow( _
                                             StringTable.GetString(1203120), 0, StringTable.GetString(119935), 0, _
                                             StringTable.GetString(119935), 0, _
                                             StringTable.GetString(1203203), 0, _
                                             StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _
                                             vTypeDB _
                                           )
                Call ReportPrinter.WriteRow( _
                                             StringTable.GetString(1203151), 0, StringTable.GetString(1194650), 0, _
                                             StringTable.GetString(1194655), 0, _
                                             StringTable.GetString(1203218), 0, _
                                             StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, _
                                             vTypeDB _
                                           )
            Case 2
                Call ReportPrinter.WriteRow( _
                                             StringTable.GetString(1203120), 0, StringTable.GetString(119935), 0, _
                                             StringTable.GetString(119935), 0, _
                                             StringTable.GetString(237591), 0, _
                                             StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _
                                             vTypeDB _
                                           )
                Call ReportPrinter.WriteRow( _
                                             StringTable.GetString(1203151), 0, StringTable.GetString(1194650), 0, _
                                             StringTable.GetString(1194655), 0, _
                                             StringTable.GetString(1203233), 0, _
                                             StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, _
                                             vTypeDB _
                                           )
        End Select

        ' Returns formatting to 0,0 for the output that follows this block.
        ReportPrinter.ApplyFormatting(vTypeDB, 0, 0)

    End Sub

    ''' <summary>
    ''' Writes a titled detail heading: a title line, a subtitle line, a blank line, then three
    ''' eight-cell header rows on a preset ruler. vValue, vJustification and vJustification2 are
    ''' accepted but not read in this method.
    ''' </summary>
    Private Sub WriteDetailRow(ByVal vTypeHe As Integer, _
                           ByVal vTypeTest As Integer, _
                           ByVal vValue As Double, _
                           ByVal vTypeCapture As Integer, _
                           ByVal vTypeUnit As Integer, _
                           ByVal vJustification As Integer, _
                           ByVal vJustification2 As Integer, _
                           ByVal vUnit2 As String, _
                           ByRef vTypeDB As ReportTypes.HeType)

        Dim vSubTitle, vTitle, vHeading, vUnitText As String
        Dim vRule As ReportTypes.RulerType
        Dim vLabel As String
        Dim vRuleNumber() As Double

        ' Formatting is reset first, so the title and subtitle lines are not printed with a
        ' setting left on by earlier output.
        ReportPrinter.ApplyFormatting(vTypeDB, 0, 0)

        ' The title depends on both vTypeCapture and vTypeHe, giving nine title strings for codes
        ' 0 to 2 of each. vTypeCapture alone picks vLabel, which later appears in the third header
        ' row.
        Select Case vTypeCapture
            Case 0
                vLabel = StringTable.GetString(1194660)
                Select Case vTypeHe
                    Case 0
                        vTitle = StringTable.GetString(1203311)
                    Case 1
                        vTitle = StringTable.GetString(1203366)
                    Case 2
                        vTitle = StringTable.GetString(1203421)
                End Select
            Case 1
                vLabel = StringTable.GetString(1195959)
                Select Case vTypeHe
                    Case 0
                        vTitle = StringTable.GetString(1203476)
                    Case 1
                        vTitle = StringTable.GetString(1203539)
                    Case 2
                        vTitle = StringTable.GetString(1203602)
                End Select
            Case 2
                vLabel = StringTable.GetString(1197158)
                Select Case vTypeHe
                    Case 0
                        vTitle = StringTable.GetString(1203665)
                    Case 1
                        vTitle = StringTable.GetString(1203728)
                    Case 2
                        vTitle = StringTable.GetString(1203791)
                End Select
        End Select

        ' The title and subtitle are each written as single-cell lines, before any ruler is
        ' applied. They therefore come before the tab stops set up below.
        Call ReportPrinter.WriteCells(vTitle, 0, vTypeDB)

        Select Case vTypeTest
            Case 0
                vSubTitle = StringTable.GetString(1203854)
            Case 1
                vSubTitle = StringTable.GetString(1203931)
            Case 3
                vSubTitle = StringTable.GetString(1204022)
            Case 4
                vSubTitle = StringTable.GetString(1204115)
        End Select

        Call ReportPrinter.WriteCells(vSubTitle, 0, vTypeDB)
        Call ReportPrinter.WriteBlankLine(vTypeDB)

        ' These ten values feed preset 2, which is a different preset from the one used by
        ' WriteProfileSection. The ruler is built into a local, so it does not change any caller's
        ' ruler.
        vRuleNumber = New Double() {0, 0.5, 1.2, 1.5, 0.7, 0.8, _
                                    0.8, 0.7, 0.8, 0.8}
        Call ReportPrinter.ApplyRulerPreset(2, vRuleNumber, vRule)
        Call ReportPrinter.ApplyTabStops(vRule, vTypeDB)

        ' vTypeUnit supplies the heading used in the second row and the unit text used in the
        ' third row. Codes 1 and 3 share the same unit text but use different headings.
        Select Case vTypeUnit
            Case 0
                vHeading = StringTable.GetString(340985)
                vUnitText = StringTable.GetString(1120532)
            Case 1
                vHeading = StringTable.GetString(362985)
                vUnitText = StringTable.GetString(340278)
            Case 3
                vHeading = StringTable.GetString(1194612)
                vUnitText = StringTable.GetString(340278)
        End Select

        ' Only the three header rows are written with formatting 1,1. The title lines above were
        ' written under 0,0.
        ReportPrinter.ApplyFormatting(vTypeDB, 1, 1)

        ' Each row has eight cells to match the eight-column ruler just applied. The third and
        ' fourth columns repeat the same table string in the first two rows.
        Call ReportPrinter.WriteRow( _
                                     StringTable.GetString(893770), 0, StringTable.GetString(348075), 0, _
                                     StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, _
                                     StringTable.GetString(198178), 0, StringTable.GetString(556896), 0, _
                                     StringTable.GetString(553478), 0, StringTable.GetString(796544), 0, _
                                     vTypeDB _
                                   )
        Call ReportPrinter.WriteRow( _
                                     StringTable.GetString(348075), 0, StringTable.GetString(340278), 0, _
                                     StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, _
                                     StringTable.GetString(198178), 0, vHeading, 0, _
                                     StringTable.GetString(892861), 0, StringTable.GetString(168580), 0, _
                                     vTypeDB _
                                   )
        ' The last cell wraps vUnit2 between two table strings, so the caller's unit text appears
        ' inside the final column title.
        Call ReportPrinter.WriteRow( _
                                     StringTable.GetString(437238), 0, StringTable.GetString(364478), 0, _
                                     StringTable.GetString(1194650), 0, StringTable.GetString(1194655), 0, _
                                     vLabel, 0, vUnitText, 0, _
                                     StringTable.GetString(799963), 0, _
                                     StringTable.GetString(947594) & vUnit2 & StringTable.GetString(233983), 0, _
                                     vTypeDB _
                                   )

        ' Returns formatting to 0,0 so the detail lines written after this heading use plain
        ' formatting.
        ReportPrinter.ApplyFormatting(vTypeDB, 0, 0)

    End Sub

End Module
End Namespace
