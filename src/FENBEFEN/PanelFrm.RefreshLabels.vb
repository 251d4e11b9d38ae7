' Recomputes a two-by-two table from four entered counts and writes its totals, proportions and
' derived ratios into the form's label array. RefreshLabels acts only for four ProcIdNum values
' and only while ControlDefs(108) holds zero. It first echoes six other ControlDefs values into
' labels, then reads ControlDefs 1 through 4 as absolute numbers. Every sum, proportion and ratio
' is formatted through ValueFormatter with format strings taken from StringTable, and a division
' that cannot be done is carried as a sentinel value that is later swapped for fixed text.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class PanelFrm
	Inherits System.Windows.Forms.Form

    Private Sub RefreshLabels()

        ' Any other ProcIdNum leaves every label untouched.
        Select Case ProcIdNum
            Case 339, 349, 350, 351
                Dim Count1 As Integer
                Dim ColTot1, ColTot2, RowTot1, RowTot2 As Double
                Dim RowTot1a, RowTot2a, GrandTota, ColTot1a, ColTot2a As Double
                Dim TExpected11, TExpected12, TExpected21, TExpected22 As Double
                Dim RelRisk1, OddsRatio, Richness As Double
                Dim ColTot1aText, ColTot2aText, GrandTotaText, TExpected21Text, TExpected22Text As Object
                Dim RowTot1aText, RowTot2aText, RowTot1Text, ColTot1Text, ColTot2Text As String
                Dim TExpected11Text, TExpected12Text, RelRisk1Text, OddsRatioText, RichnessText As String

                Dim DigitsAfterDecimal As Integer
                DigitsAfterDecimal = 12

                ' When ControlDefs(108) is nonzero nothing is refreshed, so the labels keep
                ' whatever text they showed before.
                If ControlDefs(108).ParagraphValues(0) = 0 Then
                    Label1(14).Text = ProgressReporter.AddSpaces(CStr(ControlDefs(64).ParagraphValues(0)), DigitsAfterDecimal)
                    Label1(16).Text = ProgressReporter.AddSpaces(CStr(ControlDefs(65).ParagraphValues(0)), DigitsAfterDecimal)
                    Label1(10).Text = ProgressReporter.AddSpaces(CStr(ControlDefs(68).ParagraphValues(0)), DigitsAfterDecimal)
                    Label1(11).Text = ProgressReporter.AddSpaces(CStr(ControlDefs(69).ParagraphValues(0)), DigitsAfterDecimal)
                    Label1(8).Text = ProgressReporter.AddSpaces(CStr(ControlDefs(66).ParagraphValues(0)), DigitsAfterDecimal)
                    Label1(9).Text = ProgressReporter.AddSpaces(CStr(ControlDefs(67).ParagraphValues(0)), DigitsAfterDecimal)

                    Count1 = 0
                    ' Math.Abs makes all four inputs nonnegative, so every total below is at least
                    ' zero and GrandTota is zero only when all four inputs are zero.
                    ColTot1 = Math.Abs(MathHelper.ToNumber(ControlDefs(1).ParagraphValues(0)))
                    ColTot2 = Math.Abs(MathHelper.ToNumber(ControlDefs(2).ParagraphValues(0)))
                    RowTot1 = Math.Abs(MathHelper.ToNumber(ControlDefs(3).ParagraphValues(0)))
                    RowTot2 = Math.Abs(MathHelper.ToNumber(ControlDefs(4).ParagraphValues(0)))

                    'calculate grand total
                    RowTot1a = ColTot1 + ColTot2
                    RowTot2a = RowTot1 + RowTot2
                    GrandTota = RowTot1a + RowTot2a
                    ' Worked example with inputs 10, 30, 20 and 40: RowTot1a is 40, RowTot2a is
                    ' 60, GrandTota is 100, ColTot1a is 30 and ColTot2a is 70.
                    ColTot1a = ColTot1 + RowTot1
                    ColTot2a = ColTot2 + RowTot2
                    ' Since the inputs are nonnegative, a positive numerator implies a positive
                    ' GrandTota, so each test also guards its division; in the example the four
                    ' proportions come out as 0.4, 0.6, 0.3 and 0.7.
                    If RowTot1a > 0 Then
                        TExpected11 = RowTot1a / GrandTota
                    Else
                        TExpected11 = 0.0
                    End If
                    If RowTot2a > 0 Then
                        TExpected12 = RowTot2a / GrandTota
                    Else
                        TExpected12 = 0.0
                    End If
                    If ColTot1a > 0 Then
                        TExpected21 = ColTot1a / GrandTota
                    Else
                        TExpected21 = 0.0
                    End If
                    If ColTot2a > 0 Then
                        TExpected22 = ColTot2a / GrandTota
                    Else
                        TExpected22 = 0.0
                    End If
                    ' This is a plain difference of two proportions, so it can be negative; the
                    ' example gives 0.4 minus 0.3, which is 0.1.
                    RelRisk1 = TExpected11 - TExpected21
                    ' A zero TExpected21 yields -1.7E+308 as a marker; the marker is later matched
                    ' by exact equality, so the same literal has to be used in both places. The
                    ' example gives 0.4 / 0.3, about 1.333.
                    If TExpected21 > 0 Then
                        OddsRatio = TExpected11 / TExpected21
                    Else
                        OddsRatio = -1.7E+308
                    End If
                    ' The example gives 30 / 20, which is 1.5; a zero RowTot1 yields the same
                    ' -1.7E+308 marker instead.
                    If RowTot1 > 0 Then
                        Richness = ColTot2 / RowTot1
                    Else
                        Richness = -1.7E+308
                    End If
                    ' Counts and totals all share one format string, while proportions and ratios
                    ' share a second one.
                    ColTot1aText = ValueFormatter.FormatValue(ColTot1a, StringTable.GetString(180486))
                    ColTot2aText = ValueFormatter.FormatValue(ColTot2a, StringTable.GetString(180486))
                    GrandTotaText = ValueFormatter.FormatValue(GrandTota, StringTable.GetString(180486))
                    RowTot1aText = ValueFormatter.FormatValue(RowTot1a, StringTable.GetString(180486))
                    ColTot1Text = ValueFormatter.FormatValue(ColTot1, StringTable.GetString(180486))
                    RowTot2aText = ValueFormatter.FormatValue(RowTot2a, StringTable.GetString(180486))
                    RowTot1Text = ValueFormatter.FormatValue(RowTot1, StringTable.GetString(180486))
                    ColTot2Text = ValueFormatter.FormatValue(ColTot2, StringTable.GetString(180486))
                    TExpected11Text = ValueFormatter.FormatValue(TExpected11, StringTable.GetString(339757))
                    TExpected12Text = ValueFormatter.FormatValue(TExpected12, StringTable.GetString(339757))
                    TExpected21Text = ValueFormatter.FormatValue(TExpected21, StringTable.GetString(339757))
                    TExpected22Text = ValueFormatter.FormatValue(TExpected22, StringTable.GetString(339757))
                    RelRisk1Text = ValueFormatter.FormatValue(RelRisk1, StringTable.GetString(339757))
                    ' A marker value is never formatted; it is replaced by fixed StringTable text.
                    If OddsRatio <> -1.7E+308 Then
                        OddsRatioText = ValueFormatter.FormatValue(OddsRatio, StringTable.GetString(339757))
                    Else
                        OddsRatioText = StringTable.GetString(339768)
                    End If
                    If Richness <> -1.7E+308 Then
                        RichnessText = ValueFormatter.FormatValue(Richness, StringTable.GetString(339757))
                    Else
                        RichnessText = StringTable.GetString(339768)
                    End If

                    Label1(12).Text = RowTot1aText
                    Label1(13).Text = RowTot2aText
                    Label1(27).Text = CStr(ColTot1aText)
                    Label1(37).Text = CStr(ColTot2aText)
                    Label1(38).Text = CStr(GrandTotaText)
                    ' GrandTota is zero only when all four inputs are zero; in that case
                    ' placeholder texts replace the proportions, and Count1 ends at 4.
                    If GrandTota > 0 Then
                        Label1(140).Text = TExpected11Text & StringTable.GetString(340198)
                        Label1(141).Text = TExpected12Text
                        Label1(52).Text = CStr(TExpected21Text & StringTable.GetString(340209))
                        Label1(53).Text = CStr(TExpected22Text)
                    Else
                        Label1(140).Text = StringTable.GetString(340220)
                        Count1 = Count1 + 1
                        Label1(141).Text = StringTable.GetString(339768)
                        Count1 = Count1 + 1
                        Label1(52).Text = StringTable.GetString(340249)
                        Count1 = Count1 + 1
                        Label1(53).Text = StringTable.GetString(339768)
                        Count1 = Count1 + 1
                    End If
                    ' Count1 stays 0 unless the zero-total branch ran, so this test decides
                    ' whether labels 128, 223 and 224 get fixed messages or prefixed computed
                    ' values.
                    If Count1 > 0 Then
                        Label1(128).Text = StringTable.GetString(339882)
                        Label1(223).Text = StringTable.GetString(339945)
                        Label1(224).Text = StringTable.GetString(339994)
                    Else
                        Label1(128).Text = StringTable.GetString(340053) & RelRisk1Text
                        Label1(223).Text = StringTable.GetString(340100) & OddsRatioText
                        Label1(224).Text = StringTable.GetString(340133) & RichnessText
                    End If
                End If
        End Select
    End Sub
End Class
End Namespace
