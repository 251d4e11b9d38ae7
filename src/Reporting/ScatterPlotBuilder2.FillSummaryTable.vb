' Writes a table of per-row regression results into the report table. For each row up to EndRow,
' it builds a linear predictor from the coefficients B and that row's column in Matrix. It then
' prints the observed value, its transformed form, the predictor, the residual, the residual
' scaled by S, and a negative-log survival value. CensorSettings.distribution selects both the
' transform and the distribution function. Loop counters and intermediate values are class fields,
' so their last values remain after the call.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Namespace Reporting
Partial Friend NotInheritable Class ScatterPlotBuilder2

#Region "section-HEADER"
#End Region
    Private Sub FillSummaryTable()
        ' Output width grows with the row count; for example, EndRow 20 gives 24.
        ReportSettings.PageLayout.OutputWidth = (4 + EndRow)
        With Me._panel
            NoteWriter.AppendText(.RichTextBox_Notes, Labels2(17))
        End With
        _reportTable.TitleRuler = Rulers(5)
        ReportPrinter.WriteTitleBlock(_reportTable)
        ReportPrinter.ApplyTabStops(Rulers(1), _reportTable)
        ReportPrinter.ApplyFormatting(_reportTable, 1, 1)
        _reportTable.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(Labels2(17), 0, _reportTable)
        ReportPrinter.ApplyTabStops(Rulers(10), _reportTable)
        ' Sets the heading for the transformed-value column: codes 3, 5, 7 and any unlisted code
        ' share one string, the even codes use a second, and code 1 uses a third.
        Select Case CensorSettings.distribution
            Case 3, 5, 7 : TitleText = StringTable.GetString(352842)
            Case 2, 4, 6, 8 : TitleText = StringTable.GetString(1172345)
            Case 1 : TitleText = StringTable.GetString(1172356)
            Case Else : TitleText = StringTable.GetString(352842)
        End Select
        ReportPrinter.WriteRow("", 0, StringTable.GetString(1072040), 0, "", 0, StringTable.GetString(568862), 0, StringTable.GetString(1072150), 0, StringTable.GetString(827985), 0, StringTable.GetString(958920), 0, _reportTable)
        ReportPrinter.WriteRow(StringTable.GetString(553675), 0, _variableNames(1), 0, TitleText, 0, TitleText, 0, StringTable.GetString(57007), 0, StringTable.GetString(57007), 0, StringTable.GetString(57007), 0, _reportTable)
        ReportPrinter.ApplyFormatting(_reportTable, 0, 0)
        ReDim Gradient(CaseCount)
        For _pointIndex = 1 To EndRow
            LinearPredictor = 0.0#
            ' The linear predictor is the dot product of B(1..Nx1) with this row's column of
            ' Matrix; for example, B = (2, 0.5) and values (1, 4) give 4.
            For ColumnCount = 1 To CensorSettings.Nx1
                LinearPredictor = LinearPredictor + CensorSettings.B(ColumnCount) * Matrix(ColumnCount, _pointIndex)
            Next ColumnCount
            ' A new array for each row means a skipped step below leaves its slot as Nothing
            ' instead of carrying over the previous row's value.
            _rowValues = New Object(7) {}
            TitleText = Trim(Entries(_pointIndex).RowLabel)
            ' Censored rows get a marker appended to their label, while uncensored rows keep the
            ' trimmed label alone.
            Select Case Entries(_pointIndex).CensorStatus
                Case CensorKind.LeftCensored : TitleText = TitleText + StringTable.GetString(352836)
                Case CensorKind.IntervalCensored : TitleText = TitleText + StringTable.GetString(352833)
                Case CensorKind.RightCensored : TitleText = TitleText + StringTable.GetString(464399)
            End Select
            _rowValues(1) = TitleText
            _rowValues(2) = ValueFormatter.FormatValue(Predictions(_pointIndex), DataName)
            _rowValues(3) = LinearPredictor
            ' A row whose prediction equals -1.7E+308 skips every derived column.
            If Predictions(_pointIndex) <> -1.7E+308 Then
                ' Code 1 uses a base-10 log, the even codes use a natural log, and 3, 5, 7 use no
                ' transform. For example, a prediction of 148.4 with the natural log and a
                ' predictor of 4 gives a transformed value of 5.0 and a residual Zeta of about
                ' 1.0.
                Select Case CensorSettings.distribution
                    Case 4, 6, 8
                        If Predictions(_pointIndex) > 0.0# Then _rowValues(4) = Math.Log(Predictions(_pointIndex))
                        Zeta = Math.Log(Predictions(_pointIndex)) - LinearPredictor
                    Case 1
                        If Predictions(_pointIndex) > 0.0# Then _rowValues(4) = MathHelper.CommonLog(Predictions(_pointIndex))
                        Zeta = MathHelper.CommonLog(Predictions(_pointIndex)) - LinearPredictor
                    Case 2
                        If Predictions(_pointIndex) > 0.0# Then _rowValues(4) = Math.Log(Predictions(_pointIndex))
                        Zeta = Math.Log(Predictions(_pointIndex)) - LinearPredictor
                    Case 3, 5, 7
                        _rowValues(4) = Predictions(_pointIndex)
                        Zeta = Predictions(_pointIndex) - LinearPredictor
                End Select
                _rowValues(5) = Zeta
                ' Scaling requires a positive S; otherwise columns 6 and 7 stay empty. With Zeta 1
                ' and S 2, Epsilon is 0.5.
                If CensorSettings.S > 0.0# Then
                    Epsilon = Zeta / CensorSettings.S
                    _rowValues(6) = Epsilon
                    ' Column 7 is -ln(1 - F(Epsilon)) for the distribution function F picked by
                    ' the code. With the normal CDF at Epsilon 0, F is 0.5, which gives ln 2,
                    ' about 0.693. The Delta < 1 check keeps the log argument above zero.
                    Select Case CensorSettings.distribution
                        Case 4 To 5, 8
                            Delta = NormalDistribution.ExtremeValueCdf(Epsilon)
                            If Delta < 1.0# Then
                                _rowValues(7) = -Math.Log(1.0# - Delta)
                            End If
                        Case 6 To 7
                            Delta = NormalDistribution.LogisticProbability(Epsilon)
                            If Delta < 1.0# Then
                                _rowValues(7) = -Math.Log(1.0# - Delta)
                            End If
                        Case 1 To 3
                            Delta = NormalDistribution.NormalCdf(Epsilon)
                            If Delta < 1.0# Then
                                _rowValues(7) = -Math.Log(1.0# - Delta)
                            End If
                        Case Else
                    End Select
                End If
            End If
            ' Column 4 is written before column 3, so the transformed value comes before the
            ' linear predictor.
            ReportPrinter.WriteRow(_rowValues(1), ColumnWidth, _rowValues(2), ColumnWidth, _rowValues(4), ColumnWidth, _rowValues(3), ColumnWidth, _rowValues(5), ColumnWidth, _rowValues(6), ColumnWidth, _rowValues(7), ColumnWidth, _reportTable)
        Next _pointIndex
        ' A blank line separates this table from whatever the report writes next.
        ReportPrinter.WriteBlankLine(_reportTable)
    End Sub
End Class
End Namespace
