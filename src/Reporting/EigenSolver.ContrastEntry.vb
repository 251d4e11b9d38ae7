' WriteEntry turns one LayoutCell into a block of report lines on the HeType state e: a title and
' tab stops from the cell's rulers, a heading chosen by Norm, descriptive lines, a statistics
' section for Norm 8 through 19 only, and column header rows. Every text fragment comes from
' StringTable by numeric key and is written through ReportPrinter. The underline, bold and ruler
' settings travel between those calls on e. InitializeData resets the cell's arrays to fixed
' sizes.
Option Explicit On
Namespace Reporting
Partial Module EigenSolver
    ''' <summary>
    ''' Both arguments are ByRef, and e is changed here: it gets a new title ruler, bold and
    ''' underline flags, and its tab stops are set again from Rulers(2) at the end.
    ''' </summary>
    Public Sub WriteEntry(ByRef d As LayoutModel.LayoutCell, ByRef e As ReportTypes.HeType)
        Dim tstring As String, s As String
        Dim obj() As Object, x As Single, bemerk As String

        e.TitleRuler = d.Rulers(1)
        ReportPrinter.WriteTitleBlock(e)
        ReportPrinter.ApplyTabStops(d.Rulers(2), e)

        ' Formatting 1,1 applies only to the heading section and is reset to 0,0 right after the
        ' heading is written.
        ReportPrinter.ApplyFormatting(e, 1, 1)

        ' Norm picks the heading text. Values 8 to 16 build it from a shared prefix key, the
        ' component name and a variant-dependent ending.
        Select Case d.Norm
            Case 1
                s = StringTable.GetString(801168)
            Case 2
                s = StringTable.GetString(800874)
            Case 3
                s = StringTable.GetString(801018)
            Case 4
                s = StringTable.GetString(801093)
            Case 5
                s = StringTable.GetString(800949)
            Case 6
                s = StringTable.GetString(801235)
            Case 7
                s = StringTable.GetString(801336)
            Case 8
                ' Norm 8 ends the heading with the variant number itself rather than a fixed
                ' suffix.
                s = StringTable.GetString(1161596) & d.ComponentName & Format(d.VariantIndex, "")
            Case 9, 10, 11, 12, 13
                ' For Norm 9 to 13, VariantIndex 1 to 5 picks a fixed suffix key. Any other index
                ' falls back to the number, as Norm 8 does.
                Select Case d.VariantIndex
                    Case 1
                        s = StringTable.GetString(1161596) & d.ComponentName & StringTable.GetString(1161637)
                    Case 2
                        s = StringTable.GetString(1161596) & d.ComponentName & StringTable.GetString(1161664)
                    Case 3
                        s = StringTable.GetString(1161596) & d.ComponentName & StringTable.GetString(1161697)
                    Case 4
                        s = StringTable.GetString(1161596) & d.ComponentName & StringTable.GetString(1161722)
                    Case 5
                        s = StringTable.GetString(1161596) & d.ComponentName & StringTable.GetString(1161751)
                    Case Else
                        s = StringTable.GetString(1161596) & d.ComponentName & Format(d.VariantIndex, "")
                End Select
            Case 14
                ' Norm 14 pairs the first variant name with the one after VariantIndex. For
                ' example, VariantIndex 2 pairs VariantNames(1) with VariantNames(3), so
                ' VariantNames must reach index VariantIndex + 1.
                s = StringTable.GetString(1161596) & d.ComponentName & StringTable.GetString(476397) & d.VariantNames(1) & StringTable.GetString(567973) & d.VariantNames(d.VariantIndex + 1)
            Case 15
                ' Norm 15 pairs two chosen variants, using VariantIndex and SecondVariantIndex
                ' directly as indexes.
                s = StringTable.GetString(1161596) & d.ComponentName & StringTable.GetString(476397) & d.VariantNames(d.VariantIndex) & StringTable.GetString(567973) & d.VariantNames(d.SecondVariantIndex)
            Case 16
                s = StringTable.GetString(1161596) & d.ComponentName & StringTable.GetString(1161788) & CStr(d.VariantIndex)
            Case 20
                s = StringTable.GetString(1161829)
            Case 21
                s = StringTable.GetString(1161956)
            Case 22
                s = StringTable.GetString(1162071)
            Case 23
                s = StringTable.GetString(1160854)
            Case 24
                s = StringTable.GetString(1162198)
        End Select

        ReportPrinter.WriteBlankLine(e)
        ReportPrinter.WriteSection(s, s, 0, e)
        ReportPrinter.ApplyFormatting(e, 0, 0)
        ReportPrinter.WriteBlankLine(e)
        ReportPrinter.WriteCells(StringTable.GetString(1161441) & d.Subtitle, 0, e)
        ReportPrinter.WriteCells(StringTable.GetString(892678) & d.ComponentName & StringTable.GetString(476397) & d.Reference, 0, e)
        ReportPrinter.WriteBlankLine(e)

        ' The summary line joins the limit, component label, parameter and span, with the same
        ' separator key 119935 between the parts.
        bemerk = StringTable.GetString(799671) & Format(d.LimitValue, StringTable.GetString(339757)) & StringTable.GetString(119935)
        bemerk = bemerk & StringTable.GetString(799715) & d.ComponentLabel & StringTable.GetString(119935)
        bemerk = bemerk & StringTable.GetString(799747) & Format(d.ParameterValue, "") & StringTable.GetString(119935)
        bemerk = bemerk & StringTable.GetString(799738) & Format(CSng(d.Span), "")

        ' Only these Norm values append TValue to the summary line.
        Select Case d.Norm
            Case 3, 4, 5, 6, 7, 20, 21, 22
                bemerk += StringTable.GetString(1161493) & ValueFormatter.FormatValue(d.TValue, StringTable.GetString(562005))
        End Select

        ReportPrinter.WriteCells(bemerk, 0, e)
        bemerk = ""
        ' Norm 8 to 19 adds the contrast block. It first writes an empty line from the
        ' just-cleared bemerk, then contrast, reference and probability, a verdict against the
        ' limit, and the ratio with its lower and upper limits.
        If d.Norm >= 8 And d.Norm < 20 Then
            ReportPrinter.WriteCells(bemerk, 0, e)
            bemerk = StringTable.GetString(1162305) & Format(CSng(d.ContrastValue), "")
            bemerk += StringTable.GetString(1162340) & ValueFormatter.FormatValue(d.ReferenceValue, StringTable.GetString(562005))
            bemerk += StringTable.GetString(1162363) & ValueFormatter.FormatValue(d.ProbLevel, StringTable.GetString(892355))

            ' A zero ReferenceValue gives a ratio of 0 instead of a division by zero. Otherwise,
            ' for example, ContrastValue -3 and ReferenceValue 12 give x = 0.25.
            If d.ReferenceValue <> 0.0# Then
                x = CSng(Math.Abs(d.ContrastValue / d.ReferenceValue))
            Else
                x = 0.0
            End If

            ' Only a ProbLevel strictly below LimitValue selects the first text. Equality
            ' selects the second.
            If d.ProbLevel < d.LimitValue Then
                tstring = StringTable.GetString(800326)
            Else
                tstring = StringTable.GetString(1162388)
            End If

            ' The limit uses its own format key here, separate from the one used in the summary
            ' line.
            s = Format(d.LimitValue, StringTable.GetString(896363))

            bemerk += StringTable.GetString(1162415) & s & StringTable.GetString(1162440) & tstring
            ReportPrinter.WriteCells(bemerk, 0, e)

            ' x is the absolute ratio computed above, printed ahead of the lower and upper limits.
            bemerk = StringTable.GetString(1162445) & Format(x, "")
            bemerk += StringTable.GetString(1162492) & CStr(CSng(d.LowerLimit)) & StringTable.GetString(920361) & CStr(CSng(d.UpperLimit))
            ReportPrinter.WriteCells(bemerk, 0, e)
        End If

        ReportPrinter.WriteBlankLine(e)

        ' In VB, -1 is True, so bold and underline are both on for the header rows.
        e.Underline = -1
        e.Bold = -1
        ' The optional first header row is printed without underline. The second row below is
        ' underlined whether or not this one appears.
        If d.ShowHeader <> 0 Then
            e.Underline = 0
            ReDim obj(4)
            ' Norm below 8 or from 20 fills the fourth column, and Norm 8 to 19 fills the second.
            ' obj(0) is never passed, and cells left unset reach WriteCells as Nothing.
            If d.Norm < 8 Or d.Norm >= 20 Then
                obj(4) = StringTable.GetString(1162565)
            Else
                obj(2) = StringTable.GetString(690126)
            End If
            If d.Norm >= 20 Or d.Norm = 6 Then
                obj(1) = StringTable.GetString(1162594)
            End If

            'Druckzeile mit 4 Parametern
            ReportPrinter.WriteCells(obj(1), 0, obj(2), 0, obj(3), 0, obj(4), 0, e)
        End If

        e.Underline = -1
        ReDim obj(4)
        ' The second row uses the same Norm split. Within the first group, Norm 6, 20 and 21 get
        ' their own first and last labels. Norm 8 to 19 fills all four columns in a different
        ' order.
        If d.Norm < 8 Or d.Norm >= 20 Then
            obj(2) = StringTable.GetString(623777)
            obj(3) = StringTable.GetString(204463)
            Select Case d.Norm
                Case 6, 20, 21
                    obj(1) = StringTable.GetString(1162615)
                    obj(4) = StringTable.GetString(1162632)
                Case Else
                    obj(1) = StringTable.GetString(111410)
                    obj(4) = StringTable.GetString(26420)
            End Select
        Else
            obj(1) = StringTable.GetString(111410)
            obj(3) = StringTable.GetString(623777)
            obj(4) = StringTable.GetString(204463)
            obj(2) = StringTable.GetString(821983)
        End If

        'Druckzeile mit 4 Parametern
        ReportPrinter.WriteCells(obj(1), 0, obj(2), 0, obj(3), 0, obj(4), 0, e)
        ' Resetting formatting and reapplying the Rulers(2) tab stops leaves e in the same layout
        ' the body of this block was written with.
        ReportPrinter.ApplyFormatting(e, 0, 0)
        ReportPrinter.ApplyTabStops(d.Rulers(2), e)
    End Sub

    Public Sub InitializeData(ByRef d As LayoutModel.LayoutCell)
        ' ReDim without Preserve discards any existing contents. The upper bounds are inclusive,
        ' so Cells is 11 by 4, Headers has 4 entries, Rulers 6 and Widths 11. WriteEntry reads
        ' Rulers(1) and Rulers(2), so these arrays must be sized before it runs; PopulateWorksheet
        ' fills RowCnt and CoefNames for up to 10 factors.
        ReDim d.Cells(10, 3)
        ReDim d.Headers(3)
        ReDim d.Rulers(5)
        ReDim d.Widths(10)
        ReDim d.RowCnt(10)
        ReDim d.CoefNames(10, 3)
    End Sub
End Module
End Namespace
