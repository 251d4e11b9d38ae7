' Writes the report body to `_sheet`. It first sets the page width and title ruler, writes the
' title block and then writes a section heading laid out with tab stops on `_rulers(8)`. After the
' heading comes one body line or block per setting, using fixed texts from `StringTable`. Each
' setting either appends its value or writes a fixed alternative line. Three of these values are
' OLE Automation dates, and all of them share one format string.
Namespace Reporting
    Partial Friend NotInheritable Class AnalysisState2

        Private Sub WriteReportBody()

            ReportSettings.PageLayout.OutputWidth = 12
            _sheet.FirstSectionTitle = 1
            _sheet.TitleRuler = _rulers(1)

            ReportPrinter.WriteTitleBlock(_sheet)

            Dim factor As Factors.FactorType

            ' Formatting is switched to (1, 1) only for the heading and reset to (0, 0) before the
            ' body lines.
            ReportPrinter.ApplyFormatting(_sheet, 1, 1)
            ReportPrinter.SetRulerSixTabStops(_rulers(8), 4, 0.5, 3.5, 4.5, 5, 6, 7, 8, 0, 1, 1, 0, 0, 0, 0)
            ReportPrinter.ApplyTabStops(_rulers(8), _sheet)
            ReportPrinter.WriteSection(StringTable.GetString(1297199), StringTable.GetString(1297274), 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)
            ReportPrinter.ApplyFormatting(_sheet, 0, 0)

            ' Only a positive `VarNo` is copied into the factor and resolved before formatting;
            ' zero or negative writes the fixed line instead.
            If ValueKind.VarNo > 0 Then
                factor.Var.VarNo = ValueKind.VarNo
                ColumnWriter.ResolveVariable(factor)
                ReportPrinter.WriteCells(StringTable.GetString(1297305) & ColumnWriter.FormatFactor(factor, Cell, 0), 0, _sheet)
            Else
                ReportPrinter.WriteCells(StringTable.GetString(1297342), 0, _sheet)
            End If

            ' The test is for exactly 1, so 0, 2 or any other count takes the fallback line.
            If LagCount = 1 Then
                ReportPrinter.WriteCells(StringTable.GetString(1297407) & DateTime.FromOADate(Quantile).ToString(StringTable.GetString(564931)), 0, _sheet)
            Else
                ReportPrinter.WriteCells(StringTable.GetString(1297478), 0, _sheet)
            End If

            If ResampleCount = 1 Then
                ReportPrinter.WriteCells(StringTable.GetString(1297624) & DateTime.FromOADate(Weight).ToString(StringTable.GetString(564931)), 0, _sheet)
            Else
                ReportPrinter.WriteCells(StringTable.GetString(1297693), 0, _sheet)
            End If

            ' With `RowCount` equal to 1, the threshold and ratio lines follow a blank line;
            ' otherwise one fallback line does.
            If RowCount = 1 Then
                ReportPrinter.WriteBlankLine(_sheet)
                If ScaleFactor <> 0 Then
                    ReportPrinter.WriteCells(StringTable.GetString(1297837) & DateTime.FromOADate(Threshold).ToString(StringTable.GetString(564931)) & StringTable.GetString(1290740), 0, _sheet)
                Else
                    ReportPrinter.WriteCells(StringTable.GetString(1297862), 0, _sheet)
                End If
                ' A nonzero `Ratio` writes four lines, two of them embedding `CStr(Ratio)`, which
                ' formats by the current culture.
                If Ratio <> 0 Then
                    ReportPrinter.WriteCells(StringTable.GetString(1297915) & CStr(Ratio), 0, _sheet)
                    ReportPrinter.WriteCells(StringTable.GetString(1297982) & CStr(Ratio) & StringTable.GetString(1290988), 0, _sheet)
                    ReportPrinter.WriteCells(StringTable.GetString(1291025), 0, _sheet)
                    ReportPrinter.WriteCells(StringTable.GetString(1291229), 0, _sheet)
                Else
                    ReportPrinter.WriteCells(StringTable.GetString(1298079), 0, _sheet)
                End If
            Else
                ReportPrinter.WriteBlankLine(_sheet)
                ReportPrinter.WriteCells(StringTable.GetString(1298174), 0, _sheet)
            End If

            ' The strata line is written only for a positive `Strata`.
            If Strata > 0 Then
                ReportPrinter.WriteBlankLine(_sheet)
                ReportPrinter.WriteCells(StringTable.GetString(1298255) & CellWriter.GetVariableName(Cell, 0.0, 0, Strata) & StringTable.GetString(1298346), 0, _sheet)
            End If

            ' Two blank lines close the body.
            ReportPrinter.WriteBlankLine(_sheet)
            ReportPrinter.WriteBlankLine(_sheet)

        End Sub

    End Class
End Namespace
