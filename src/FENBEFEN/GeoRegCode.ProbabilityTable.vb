' Builds two paged report tables from the 1-based _observations array for a GeoRegSumType summary,
' writing through ReportPrinter into the shared Report. Both table writers follow the same
' sequence: register a section, print a header block whenever the shared LineCount is zero, fill
' the shared Cells array for each observation, and close with section breaks.
' WriteProbabilityTable derives a per-row quantity x from leverage, weight and exposure, then
' evaluates a log-scale expression for up to five event counts. WriteRows prints raw
' per-observation fields. ComputeStatistic is a standalone numeric helper that returns a large
' negative sentinel when its inputs make it undefined.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class GeoRegCode

#Region " Emergence Calculation "

    ''' <summary>
    ''' Writes one row per observation, holding the index, the derived x and up to five
    ''' exponentiated log values, one per entry of TempB.ECnt.
    ''' </summary>
    Private Sub WriteProbabilityTable(ByRef TempB As GeoRegSumType, ByRef Beta As GeoSubModelType)

        ' The table is skipped entirely, with nothing written, when the row count exceeds MaxRows.
        ' The output width set below grows with the row count.
        If (TempB.NumRows.Total > ReportSettings.MaxRows) Then
            Return
        End If

        ReportSettings.PageLayout.OutputWidth = 6 + TempB.NumRows.Total
        ' Setting LineCount to zero makes the first row print the header block.
        LineCount = 0

        Dim StartCol As Integer = 14
        Dim EndCol As Integer = 14
        ReportPrinter.AddSectionEntry(StartCol, EndCol, ColumnWidth, Sections)
        ' This holds e (about 2.718). It serves as the upper cutoff for the log value below:
        ' larger values leave the cell blank.
        Dim significand As Double = Math.Exp(1.0)
        Report.FirstSectionTitle = 1

        Dim beta0 As Double = Beta.Beta(0)
        Dim Z As Double
        ' A zero beta0 is replaced by Z = 1 to avoid dividing by zero. Otherwise Z is the
        ' reciprocal, so beta0 = 0.5 gives Z = 2.
        If (beta0 = 0.0) Then
            Z = 1D
        Else
            Z = (1D / beta0)
        End If
        Dim logunknownZ As Double = MathHelper.mlogmf(Z)
        ' H is filled for indexes 1..NumECnts, and element 0 is unused. Each H(Col) = mlogmf(t+Z)
        ' − mlogmf(t+1) − mlogmf(Z) depends only on the count and Z, so it is computed once,
        ' before the row loop.
        Dim H(TempB.NumECnts) As Double
        Dim Ht As Double = MathHelper.mlogmf(Z)
        Dim Col As Integer

        Dim t As Double
        Dim logX2t As Double
        Dim logXt As Double
        For Col = 1 To TempB.NumECnts
            t = TempB.ECnt(Col)
            logX2t = MathHelper.mlogmf(t + 1)
            logXt = MathHelper.mlogmf(t + Z)
            H(Col) = logXt - logX2t - Ht
        Next

        Dim RowNumber As Integer
        For RowNumber = 1 To TempB.NumRows.Total
            ' Yields to the progress reporter every tenth row so a long table does not freeze the
            ' caller.
            If (RowNumber Mod 10) = 0 Then ProgressReporter.DoEvents()
            ' The header block is reprinted whenever LineCount is zero: on the first row and after
            ' each page reset at the bottom of the loop.
            If (LineCount = 0) Then
                Report.TitleRuler = Rulers(9)
                ProgressReporter.DoEvents()
                ReportPrinter.WriteTitleBlock(Report)
                ReportPrinter.ApplyTabStops(Rulers(9), Report)
                ReportPrinter.ApplyFormatting(Report, 1, 1)

                ReportPrinter.WriteSectionTitle(StringTable.GetString(1072047) & ValueFormatter.FormatValue(TempB.Exposure, Formats(7)), 0, Report)

                ReportPrinter.WriteBlankLine(Report)

                ReportPrinter.WriteRow("", 0, StringTable.GetString(180489), 0, _
                    StringTable.GetString(1072114), 0, StringTable.GetString(1072114), 0, StringTable.GetString(1072114), 0, _
                    StringTable.GetString(1072114), 0, StringTable.GetString(1072114), 0, Report)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(654168), 0, _
                    StringTable.GetString(1072133), 0, StringTable.GetString(1072133), 0, StringTable.GetString(1072133), 0, _
                    StringTable.GetString(1072133), 0, StringTable.GetString(1072133), 0, Report)

                ' The last header row lists the first five counts. Columns past NumECnts stay
                ' empty because ReDim clears the array.
                ReDim Cells(5)
                For index As Integer = 1 To 5
                    If (index <= TempB.NumECnts) Then
                        Cells(index) = TempB.ECnt(index)
                    End If
                Next
                ReportPrinter.WriteRow( _
                    StringTable.GetString(553675), 0, _
                    StringTable.GetString(942393), 0, _
                    Cells(1), 0, Cells(2), 0, Cells(3), 0, Cells(4), 0, Cells(5), 0, _
                    Report)
                ReportPrinter.ApplyFormatting(Report, 0, 0)

            End If
            LineCount = LineCount + 1   'keeps track of number of lines printed on a page

            ' Clearing all seven cells makes any column not filled below print blank rather than
            ' keep the previous row's value.
            ReDim Cells(7)
            With _observations(RowNumber)
                Cells(1) = .Index
                ' A non-positive weight is treated as 1. Leverage 4, Weight 2 and Exposure 3 give
                ' x = 6; Weight 0 gives x = 12.
                Dim dx As Double = .Weight
                If (dx <= 0) Then
                    dx = 1
                End If
                Dim x As Double = (.Leverage / dx) * TempB.Exposure

                Cells(2) = ValueFormatter.FormatScaled(BaseValue, x, Formats(9))

                ' When x is not positive, the logs below are undefined, so columns 3 to 7 stay
                ' blank.
                If (x > 0) Then
                    Dim logx As Double = Math.Log(x)
                    Dim i As Integer
                    For i = 1 To 5
                        Dim ForHazard As Double
                        ForHazard = -1.7E+308
                        If (i <= TempB.NumECnts) Then
                            Dim ThisT As Double
                            Dim ThisH As Double
                            ThisT = TempB.ECnt(i)
                            ThisH = H(i)
                            ' Count i lands in Cells(i+2). The log value is Z·ln(Z/(Z+x)) +
                            ' t·ln(x/(Z+x)) + H(i). With Z = 1, x = 1 and t = 2 this gives 3·ln
                            ' 0.5 ≈ −2.079 plus H(2). It is printed as exp(value) only when the
                            ' value is at most e.
                            If (Z + x > 0) Then
                                Dim lfrac As Double = Z / (Z + x)
                                Dim Rfrac As Double = x / (Z + x)
                                If (lfrac > 0 And Rfrac > 0) Then
                                    Dim ThisSig As Double
                                    ThisSig = Z * Math.Log(lfrac) + ThisT * Math.Log(Rfrac)
                                    ThisSig = ThisSig + H(i)
                                    If (ThisSig <= significand) Then
                                        ForHazard = Math.Exp(ThisSig)
                                        Cells(i + 2) = ValueFormatter.FormatValue(ForHazard, Formats(5))
                                    End If
                                End If
                            End If
                        End If
                    Next i
                End If
                ReportPrinter.WriteRow(Cells(1), CellSpacing, Cells(2), CellSpacing, Cells(3), CellSpacing, Cells(4), CellSpacing, Cells(5), CellSpacing, Cells(6), CellSpacing, Cells(7), CellSpacing, Report)
            End With
            ' The page ends after PageLimit lines or at the final row, so the next row starts with
            ' a fresh header.
            If (LineCount = ReportSettings.PageLayout.PageLimit Or RowNumber = TempB.NumRows.Total) Then LineCount = 0
        Next RowNumber
        ' Closes the section opened by AddSectionEntry above.
        ReportPrinter.WriteSectionBreaks(Report)


    End Sub
#End Region

#Region " Old Expected Emergence Calculation "

    ''' <summary>
    ''' Returns −1.7E+308 as a sentinel when ZL is negative or the denominator is zero. For t = 0,
    ''' ZL = 1 and X = 8: the numerator is 3·(8^(2/3) − 1) = 9 and the denominator is 2·1^(1/6) = 2,
    ''' so the result is 4.5.
    ''' </summary>
    Private Function ComputeStatistic(ByVal t As Double, ByVal ZL As Double, ByVal X As Double) As Double
        Dim xx As Double
        Dim x23 As Double
        Dim t23 As Double
        Dim ZL23 As Double
        Dim S As Double = -1.7E+308
        If (ZL < 0) Then
            ComputeStatistic = S
            Return S
        End If
        Dim Power As Double = 2.0# / 3
        x23 = Math.Abs(1 + t * X) ^ Power
        t23 = Math.Abs(1 + t * ZL) ^ Power
        ZL23 = Math.Abs(ZL) ^ Power
        xx = Math.Abs(X) ^ Power
        ' The t = 0 branch drops the 3/t term, which would otherwise divide by zero. With ZL = 0
        ' the denominator stays 0 and the sentinel is returned.
        If (t = 0) Then
            Dim num As Double = (3 * (xx - ZL23))
            Dim div As Double = Math.Abs(ZL)
            If (div > 0) Then div = 2 * div ^ (1.0# / 6)
            If (div > 0) Then S = num / div

        Else
            ' For nonzero t, the 2/3 powers of |1+tX| and |1+tZL| are included, and the
            ' denominator is 2·|tZL²+ZL|^(1/6).
            Dim num As Double = (3 / t * (x23 - t23) + 3 * (xx - ZL23))
            Dim div As Double = Math.Abs(t * ZL * ZL + ZL)
            If (div > 0) Then div = 2 * div ^ (1.0# / 6)
            If (div > 0) Then S = num / div
        End If
        ComputeStatistic = S
    End Function

    ''' <summary>
    ''' Uses the same paging and header logic as WriteProbabilityTable, but each row prints stored
    ''' observation fields without derived values. The headers use TempB.YName and TempB.TName.
    ''' </summary>
    Private Sub WriteRows(ByRef TempB As GeoRegSumType)

        If (TempB.NumRows.Total > ReportSettings.MaxRows) Then
            Return
        End If

        ReportSettings.PageLayout.OutputWidth = 6 + TempB.NumRows.Total
        LineCount = 0
        Dim StartCol As Integer = 8
        Dim EndCol As Integer = 8
        ReportPrinter.AddSectionEntry(StartCol, EndCol, ColumnWidth, Sections)
        Report.FirstSectionTitle = 1
        Dim RowNumber As Integer
        For RowNumber = 1 To TempB.NumRows.Total
            If (RowNumber Mod 10) = 0 Then ProgressReporter.DoEvents()
            If (LineCount = 0) Then
                Report.TitleRuler = Rulers(9)
                ProgressReporter.DoEvents()
                ReportPrinter.WriteTitleBlock(Report)
                ReportPrinter.ApplyTabStops(Rulers(9), Report)
                ReportPrinter.ApplyFormatting(Report, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(960361), 0, Report)

                ReportPrinter.WriteBlankLine(Report)

                ReportPrinter.WriteRow("", 0, TempB.YName, 0, StringTable.GetString(568862), 0, StringTable.GetString(1072150), 0, _
                    StringTable.GetString(803074), 0, StringTable.GetString(1072157), 0, TempB.TName, 0, Report)

                ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(1072033), 0, StringTable.GetString(340963), 0, _
                    StringTable.GetString(57007), 0, StringTable.GetString(57007), 0, StringTable.GetString(57007), 0, _
                    StringTable.GetString(1072040), 0, Report)
                ReportPrinter.ApplyFormatting(Report, 0, 0)

            End If
            LineCount = LineCount + 1   'keeps track of number of lines printed on a page

            ' Each of the seven columns uses its own entry in Formats. Leverage, gradient,
            ' tolerance and mean are formatted relative to BaseValue.
            ReDim Cells(7)
            With _observations(RowNumber)
                Cells(1) = .Index
                Cells(2) = ValueFormatter.FormatValue(.Scale, Formats(7))
                Cells(3) = ValueFormatter.FormatScaled(BaseValue, .Leverage, Formats(9))
                Cells(4) = ValueFormatter.FormatScaled(BaseValue, .Gradient, Formats(2))
                Cells(5) = ValueFormatter.FormatScaled(BaseValue, .Tolerance, Formats(10))
                Cells(6) = ValueFormatter.FormatScaled(BaseValue, .Mean, Formats(10))
                Cells(7) = ValueFormatter.FormatValue(.Weight, Formats(8))
                ReportPrinter.WriteRow(Cells(1), CellSpacing, Cells(2), CellSpacing, Cells(3), CellSpacing, Cells(4), CellSpacing, Cells(5), CellSpacing, Cells(6), CellSpacing, Cells(7), CellSpacing, Report)
            End With
            ' Ends the page after PageLimit lines or at the last row, so the header repeats on the
            ' next row.
            If (LineCount = ReportSettings.PageLayout.PageLimit Or RowNumber = TempB.NumRows.Total) Then LineCount = 0
        Next RowNumber
        ReportPrinter.WriteSectionBreaks(Report)


    End Sub
#End Region

End Class
End Namespace
