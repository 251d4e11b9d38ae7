' Refreshes the result labels of a two-by-two table for procedures 332 and 335 to 338, using one
' of two input layouts chosen by ControlDefs(108). In layout 0 the user gives each row's total and
' one count within it, and the second cell is derived. In layout 1 the four cells are entered and
' the totals are derived. Both branches then compute each row's proportion, the difference and
' ratio of those proportions, and the cross-product ratio, format them, and write them into fixed
' Label1 slots. A counter of unusable rows makes the three summary labels show fixed messages
' instead of numbers.
Option Strict Off
Option Explicit On

Imports Reporting

Namespace FENBEFEN
Partial Public Class PanelFrm
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Reads its inputs only from ControlDefs ParagraphValues and writes only to Label1 texts. For
	''' any other ProcIdNum, or a layout value other than 0 or 1, it changes nothing.
	''' </summary>
	Private Sub RefreshResultLabels()

        Select Case ProcIdNum
            Case 332, 335, 336, 337, 338
                Dim Cell1, All, Residue, iChi As Double
                Dim mm, nn, x As Double
                Dim ChiP, iChip, Gg, ggP, V, CP, CC As Double
                Dim strChip, strChi, strAll As Object
                Dim strResidue, strLabel1, strnn, strResid, strCellAll, striChi As String
                Dim strgg, strggP, strV, strCP, strCC As String
                Dim ic As Integer
                Dim DigPas As Integer
                ' Width passed to AddSpaces when the raw input values are echoed into their
                ' labels.
                DigPas = 5 + 7
                ' Layout 0: each row is given as a total plus a count within that total.
                If ControlDefs(108).ParagraphValues(0) = 0 Then
                    Label1(109).Text = ProgressReporter.AddSpaces(CStr(ControlDefs(83).ParagraphValues(0)), DigPas)
                    Label1(111).Text = ProgressReporter.AddSpaces(CStr(ControlDefs(48).ParagraphValues(0)), DigPas)
                    Label1(118).Text = ProgressReporter.AddSpaces(CStr(ControlDefs(59).ParagraphValues(0)), DigPas)
                    Label1(124).Text = ProgressReporter.AddSpaces(CStr(ControlDefs(82).ParagraphValues(0)), DigPas)
                    Label1(113).Text = ProgressReporter.AddSpaces(CStr(ControlDefs(85).ParagraphValues(0)), DigPas)
                    Label1(132).Text = ProgressReporter.AddSpaces(CStr(ControlDefs(86).ParagraphValues(0)), DigPas)
                    'START
                    ic = 0
                    ' Inputs are taken as absolute values, so a negative entry counts as its
                    ' magnitude. mm and nn are the row totals, and Cell1 and Residue are the
                    ' counts within them.
                    mm = Math.Abs(MathHelper.ToDoubleValue(ControlDefs(119).ParagraphValues(0)))
                    Cell1 = Math.Abs(MathHelper.ToDoubleValue(ControlDefs(120).ParagraphValues(0)))
                    nn = Math.Abs(MathHelper.ToDoubleValue(ControlDefs(125).ParagraphValues(0)))
                    Residue = Math.Abs(MathHelper.ToDoubleValue(ControlDefs(126).ParagraphValues(0)))
                    ' x is the grand total and is formatted at once, because it does not depend on
                    ' the row checks below.
                    x = mm + nn
                    strAll = ValueFormatter.FormatValue(x, StringTable.GetString(180486))
                    ' Gg is the first row's proportion and All is its remaining count. Example:
                    ' mm=10, Cell1=4 gives Gg=0.4, All=6. A count above its total leaves All at 0,
                    ' and that row is flagged further down.
                    If mm > 0 Then
                        Gg = Cell1 / mm
                        If Cell1 > mm Then
                            All = 0
                        Else
                            All = mm - Cell1
                        End If
                    Else
                        Gg = 0
                        All = 0
                    End If
                    ' Same for the second row: nn=20, Residue=5 gives ggP=0.25, iChi=15; an empty
                    ' row gives 0 for both.
                    If nn > 0 Then
                        ggP = Residue / nn
                        If Residue > nn Then
                            iChi = 0
                        Else
                            iChi = nn - Residue
                        End If
                    Else
                        ggP = 0
                        iChi = 0
                    End If
                    ' Difference of proportions, 0.4-0.25=0.15 in the example.
                    V = Gg - ggP
                    ' -1.7E+308 marks a ratio that cannot be computed and is tested again before
                    ' formatting. Example ratio: 0.4/0.25=1.6.
                    If ggP > 0 Then
                        CP = Gg / ggP
                    Else
                        CP = -1.7E+308
                    End If
                    ' Cross-product ratio, 4*15/(5*6)=2 in the example. It needs both Residue and
                    ' All non-zero, so a clamped All of 0 also yields the marker.
                    If Residue <> 0 And All <> 0 Then
                        CC = Cell1 * iChi / (Residue * All)
                    Else
                        CC = -1.7E+308
                    End If
                    ' Column totals: 4+5=9 and 6+15=21 in the example.
                    ChiP = Cell1 + Residue
                    iChip = All + iChi
                    ' Counts use the format read from string 180486, while proportions and ratios
                    ' use the one from 339757.
                    strChip = ValueFormatter.FormatValue(ChiP, StringTable.GetString(180486))
                    strChi = ValueFormatter.FormatValue(iChip, StringTable.GetString(180486))
                    strResidue = ValueFormatter.FormatValue(mm, StringTable.GetString(180486))
                    strLabel1 = ValueFormatter.FormatValue(Cell1, StringTable.GetString(180486))
                    strnn = ValueFormatter.FormatValue(nn, StringTable.GetString(180486))
                    strResid = ValueFormatter.FormatValue(Residue, StringTable.GetString(180486))
                    strCellAll = ValueFormatter.FormatValue(All, StringTable.GetString(180486))
                    striChi = ValueFormatter.FormatValue(iChi, StringTable.GetString(180486))
                    strgg = ValueFormatter.FormatValue(Gg, StringTable.GetString(339757))
                    strggP = ValueFormatter.FormatValue(ggP, StringTable.GetString(339757))
                    strV = ValueFormatter.FormatValue(V, StringTable.GetString(339757))
                    ' A marker value is shown as the text of string 339768 instead of a number.
                    If CP <> -1.7E+308 Then
                        strCP = ValueFormatter.FormatValue(CP, StringTable.GetString(339757))
                    Else
                        strCP = StringTable.GetString(339768)
                    End If
                    If CC <> -1.7E+308 Then
                        strCC = ValueFormatter.FormatValue(CC, StringTable.GetString(339757))
                    Else
                        strCC = StringTable.GetString(339768)
                    End If
                    ' Label1(121) and Label1(127) are set again by the row checks that follow, in
                    ' every branch.
                    Label1(121).Text = strResid
                    Label1(127).Text = striChi
                    Label1(73).Text = CStr(strAll)
                    Label1(74).Text = CStr(strChip)
                    Label1(81).Text = CStr(strChi)
                    ' A row that is empty, or whose count exceeds its total, adds one to ic and
                    ' gets a fixed message instead of its proportion line. The proportion line
                    ' joins the proportion, count and total with text pieces from the string
                    ' table.
                    If mm > 0 Then
                        If Cell1 > mm Then
                            Label1(121).Text = StringTable.GetString(339768)
                            Label1(138).Text = StringTable.GetString(339787)
                            ic = ic + 1
                        Else
                            Label1(121).Text = strCellAll
                            Label1(138).Text = strgg & StringTable.GetString(49370) & strLabel1 & StringTable.GetString(233980) & strResidue & StringTable.GetString(36888)
                        End If
                    Else
                        Label1(138).Text = strLabel1 & StringTable.GetString(233980) & strResidue & StringTable.GetString(339857)
                        Label1(121).Text = StringTable.GetString(5586)
                        ic = ic + 1
                    End If
                    ' The second row is checked the same way, writing to Label1(139) and
                    ' Label1(127).
                    If nn > 0 Then
                        If Residue > nn Then
                            Label1(139).Text = StringTable.GetString(339818)
                            Label1(127).Text = StringTable.GetString(339768)
                            ic = ic + 1
                        Else
                            Label1(139).Text = strggP & StringTable.GetString(49370) & strResid & StringTable.GetString(233980) & strnn & StringTable.GetString(36888)
                            Label1(127).Text = striChi
                        End If
                    Else
                        Label1(139).Text = strResid & StringTable.GetString(233980) & strnn & StringTable.GetString(339857)
                        Label1(127).Text = StringTable.GetString(5586)
                        ic = ic + 1
                    End If
                    ' If either row was unusable, the summary labels show fixed texts rather than
                    ' V, CP and CC, since those would rest on a clamped or empty row.
                    If ic > 0 Then
                        Label1(144).Text = StringTable.GetString(339882)
                        Label1(225).Text = StringTable.GetString(339945)
                        Label1(226).Text = StringTable.GetString(339994)
                    Else
                        Label1(144).Text = StringTable.GetString(340053) & strV
                        Label1(225).Text = StringTable.GetString(340100) & strCP
                        Label1(226).Text = StringTable.GetString(340133) & strCC
                    End If
                ElseIf ControlDefs(108).ParagraphValues(0) = 1 Then
                    ' Echo six input values as padded text, as layout 0 does with its own
                    ' controls.
                    Label1(14).Text = ProgressReporter.AddSpaces(CStr(ControlDefs(64).ParagraphValues(0)), DigPas)
                    Label1(16).Text = ProgressReporter.AddSpaces(CStr(ControlDefs(65).ParagraphValues(0)), DigPas)
                    Label1(10).Text = ProgressReporter.AddSpaces(CStr(ControlDefs(68).ParagraphValues(0)), DigPas)
                    Label1(11).Text = ProgressReporter.AddSpaces(CStr(ControlDefs(69).ParagraphValues(0)), DigPas)
                    Label1(8).Text = ProgressReporter.AddSpaces(CStr(ControlDefs(66).ParagraphValues(0)), DigPas)
                    Label1(9).Text = ProgressReporter.AddSpaces(CStr(ControlDefs(67).ParagraphValues(0)), DigPas)
                    'START
                    ic = 0
                    ' Cells are again taken as absolute values. Because the row totals are their
                    ' sums, a count can never exceed its total, so only an empty row is flagged
                    ' here.
                    Cell1 = Math.Abs(MathHelper.ToDoubleValue(ControlDefs(1).ParagraphValues(0)))
                    All = Math.Abs(MathHelper.ToDoubleValue(ControlDefs(2).ParagraphValues(0)))
                    Residue = Math.Abs(MathHelper.ToDoubleValue(ControlDefs(3).ParagraphValues(0)))
                    iChi = Math.Abs(MathHelper.ToDoubleValue(ControlDefs(4).ParagraphValues(0)))
                    ' Example: cells 4, 6, 5, 15 give mm=10, nn=20, x=30 and the same Gg, ggP, V,
                    ' CP and CC as the layout 0 example.
                    mm = Cell1 + All
                    nn = Residue + iChi
                    x = mm + nn
                    ChiP = Cell1 + Residue
                    iChip = All + iChi
                    If mm > 0 Then
                        Gg = Cell1 / mm
                    Else
                        Gg = 0
                    End If
                    If nn > 0 Then
                        ggP = Residue / nn
                    Else
                        ggP = 0
                    End If
                    V = Gg - ggP
                    ' Same marker rule as layout 0, so an undefined ratio never reaches the
                    ' numeric formatting.
                    If ggP > 0 Then
                        CP = Gg / ggP
                    Else
                        CP = -1.7E+308
                    End If
                    ' Uses the entered All directly; a zero second cell in either row yields the
                    ' marker.
                    If Residue <> 0 And All <> 0 Then
                        CC = Cell1 * iChi / (Residue * All)
                    Else
                        CC = -1.7E+308
                    End If
                    strChip = ValueFormatter.FormatValue(ChiP, StringTable.GetString(180486))
                    strChi = ValueFormatter.FormatValue(iChip, StringTable.GetString(180486))
                    strAll = ValueFormatter.FormatValue(x, StringTable.GetString(180486))
                    strResidue = ValueFormatter.FormatValue(mm, StringTable.GetString(180486))
                    strLabel1 = ValueFormatter.FormatValue(Cell1, StringTable.GetString(180486))
                    strnn = ValueFormatter.FormatValue(nn, StringTable.GetString(180486))
                    strResid = ValueFormatter.FormatValue(Residue, StringTable.GetString(180486))
                    strCellAll = ValueFormatter.FormatValue(All, StringTable.GetString(180486))
                    strgg = ValueFormatter.FormatValue(Gg, StringTable.GetString(339757))
                    strggP = ValueFormatter.FormatValue(ggP, StringTable.GetString(339757))
                    strV = ValueFormatter.FormatValue(V, StringTable.GetString(339757))
                    If CP <> -1.7E+308 Then
                        strCP = ValueFormatter.FormatValue(CP, StringTable.GetString(339757))
                    Else
                        strCP = StringTable.GetString(339768)
                    End If
                    If CC <> -1.7E+308 Then
                        strCC = ValueFormatter.FormatValue(CC, StringTable.GetString(339757))
                    Else
                        strCC = StringTable.GetString(339768)
                    End If
                    Label1(12).Text = strResidue
                    Label1(13).Text = strnn
                    Label1(27).Text = CStr(strChip)
                    Label1(37).Text = CStr(strChi)
                    Label1(38).Text = CStr(strAll)
                    ' Row lines here begin with a prefix string that layout 0 does not use. An
                    ' empty row still counts toward ic.
                    If mm > 0 Then
                        Label1(140).Text = StringTable.GetString(340176) & strgg & StringTable.GetString(49370) & strLabel1 & StringTable.GetString(233980) & strResidue & StringTable.GetString(36888)
                    Else
                        Label1(140).Text = StringTable.GetString(340176) & strLabel1 & StringTable.GetString(233980) & strResidue & StringTable.GetString(339857)
                        ic = ic + 1
                    End If
                    If nn > 0 Then
                        Label1(141).Text = StringTable.GetString(340187) & strggP & StringTable.GetString(49370) & strResid & StringTable.GetString(233980) & strnn & StringTable.GetString(36888)
                    Else
                        Label1(141).Text = StringTable.GetString(340187) & strResid & StringTable.GetString(233980) & strnn & StringTable.GetString(339857)
                        ic = ic + 1
                    End If
                    ' Same summary rule as layout 0, written to Label1(128), 223 and 224.
                    If ic > 0 Then
                        Label1(128).Text = StringTable.GetString(339882)
                        Label1(223).Text = StringTable.GetString(339945)
                        Label1(224).Text = StringTable.GetString(339994)
                    Else
                        Label1(128).Text = StringTable.GetString(340053) & strV
                        Label1(223).Text = StringTable.GetString(340100) & strCP
                        Label1(224).Text = StringTable.GetString(340133) & strCC
                    End If
                End If
        End Select
    End Sub
End Class
End Namespace
