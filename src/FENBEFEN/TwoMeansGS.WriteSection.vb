' Writes one report section for look regp: a heading block, then one table row for each stage from
' 1 to _sampleCount. Headings are written before the first row and again after the page counter
' reaches the page limit, tracked through regpp, which the caller gets back by reference. Each row
' reads arrays on _looks(regp) and _looks(0), formats them with ValueFormatter, and fills
' _rowValues slots 1 to 9 before ReportPrinter.WriteRow emits them. A closing note, chosen by how
' regp compares with _sampleCount and _actualStages, ends the section.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS
#Region " Private Variables "

#End Region

    Private Sub WriteSection(ByVal regp As Integer, ByRef regpp As Integer)

        Dim j As Integer
        Dim r As Integer

        ' Width grows with the number of stages, so 4 stages give a width of 16.
        ReportSettings.PageLayout.OutputWidth = 12 + _sampleCount

        ' regpp restarts at zero here, so the first pass of the loop always writes the headings. r
        ' is also zero on entry because Visual Basic initializes locals, so either test would
        ' trigger it.
        regpp = 0
        _report.FirstSectionTitle = 1
        ReportSettings.PageLayout.PageBreakFlag = -1
        For j = 1 To _sampleCount
            'If regpp = 0 the headings are written again
            If regpp = 0 Or r = 0 Then
                ' After this, only a page-limit reset of regpp makes the headings repeat.
                r = 1
                _report.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_report)

                Dim GR(-1) As Double
                Dim aJe As ReportTypes.RulerType

                ' Ten preset values are turned into the ruler aJe, and that ruler then sets the
                ' tab stops for the table columns.
                ReDim GR(9)
                GR(0) = 0.0
                GR(1) = 0.5
                GR(2) = 1.3
                GR(3) = 0.9
                GR(4) = 1.1
                GR(5) = 1.0
                GR(6) = 0.7
                GR(7) = 0.6
                GR(8) = 0.9
                GR(9) = 0.8
                ReportPrinter.ApplyRulerPreset(0, GR, aJe)
                ReportPrinter.ApplyTabStops(aJe, _report)

                ReportPrinter.ApplyFormatting(_report, 1, 1)

                ReportPrinter.WriteSectionTitle(StringTable.GetString(1324532) & regp.ToString, 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)

                ReportPrinter.WriteCells(StringTable.GetString(1321596) & ValueFormatter.FormatValue(_looks(regp).InfoMaxVal(regp), _valueFormat), 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1321639) & _looks(0).AltHypoStr, 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1322668) & ValueFormatter.FormatValue(_baseline, PowerFormat), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)

                Dim izz(8), iz(8), iz0(8) As String

                'column headings, first line
                izz(0) = StringTable.GetString(553478)
                izz(1) = StringTable.GetString(1324589)
                izz(2) = StringTable.GetString(1324612)

                izz(3) = StringTable.GetString(340985)
                izz(4) = StringTable.GetString(340985)

                izz(5) = StringTable.GetString(119935)
                izz(6) = StringTable.GetString(119935)
                izz(7) = StringTable.GetString(119935)
                izz(8) = StringTable.GetString(119935)

                ' Arrays are reference types, so this only shares the array. izz must get a fresh
                ' array before it is refilled, or iz would show the second heading line.
                iz = izz

                izz = New String(8) {}
                'column headings, second line
                izz(0) = StringTable.GetString(553478)
                izz(1) = StringTable.GetString(191267)
                izz(2) = StringTable.GetString(191267)

                izz(3) = StringTable.GetString(1324589)
                izz(4) = StringTable.GetString(1324612)

                izz(5) = StringTable.GetString(119935)
                izz(6) = StringTable.GetString(119935)
                izz(7) = StringTable.GetString(119935)
                izz(8) = StringTable.GetString(119935)

                iz0 = izz

                izz = New String(8) {}
                'column headings, third line
                izz(0) = StringTable.GetString(191256)
                izz(1) = StringTable.GetString(1324249)
                izz(2) = StringTable.GetString(1324249)

                izz(3) = StringTable.GetString(191267)
                izz(4) = StringTable.GetString(191267)

                izz(5) = StringTable.GetString(1236333)
                izz(6) = StringTable.GetString(1236338)
                izz(7) = StringTable.GetString(1324505)
                izz(8) = StringTable.GetString(1324510)

                ReportPrinter.WriteBlankLine(_report)
                ReportPrinter.WriteRow(iz(0), 0, iz(1), 0, iz(2), 0, iz(3), 0, iz(4), 0, iz(5), 0, iz(6), 0, iz(7), 0, iz(8), 0, _report)
                ReportPrinter.WriteRow(iz0(0), 0, iz0(1), 0, iz0(2), 0, iz0(3), 0, iz0(4), 0, iz0(5), 0, iz0(6), 0, iz0(7), 0, iz0(8), 0, _report)
                ReportPrinter.WriteRow(izz(0), 0, izz(1), 0, izz(2), 0, izz(3), 0, izz(4), 0, izz(5), 0, izz(6), 0, izz(7), 0, izz(8), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If
            ' Only slots 1 to 9 are filled. The ReDim clears every slot, so no value from the
            ' previous row carries over.
            ReDim _rowValues(10)

            Dim TituloPc As String
            Dim W0 As Integer = 0
            With _looks(regp)
                ' Stages past the current look get the prefix string. For example, with regp = 2
                ' and 4 stages, rows 3 and 4 are prefixed in column 3 and columns 5 to 9.
                If j > regp Then
                    TituloPc = StringTable.GetString(193246)
                Else
                    TituloPc = ""
                End If
                W0 += 1
                _rowValues(W0) = j.ToString
                W0 += 1
                _rowValues(W0) = ValueFormatter.FormatValue(_looks(0).InfoPropsAct(j), PropsFormat)

                ' The ratio of look regp's InfoVal to look 0's InfoVal replaces the plain
                ' proportion only on the last row of the last look, and only when every planned
                ' stage was run. Visual Basic's And evaluates all three comparisons.
                If regp = _sampleCount And j = _sampleCount And _sampleCount = _actualStages Then
                    W0 += 1
                    _rowValues(W0) = StringTable.GetString(193246) & ValueFormatter.FormatValue(_looks(_sampleCount).InfoVal(_sampleCount) / _looks(0).InfoVal(_sampleCount), PropsFormat)
                Else
                    W0 += 1
                    _rowValues(W0) = TituloPc & ValueFormatter.FormatValue(.InfoPropsAct(j), PropsFormat)
                End If

                ' This sentinel is kept and formatted as is when the guard below fails.
                Dim poder As Double = -1.7E+308
                If _looks(0).InfoMaxVal(j) > 0 And _looks(0).InfoPropsAct(j) >= 0 Then
                    ' For example, InfoPropsAct(j) = 0.5 with InfoMaxVal(regp) = 10 gives 5.
                    poder = (_looks(0).InfoPropsAct(j) * _looks(0).InfoMaxVal(regp))
                End If
                W0 += 1
                _rowValues(W0) = ValueFormatter.FormatValue(poder, _valueFormat)
                W0 += 1
                _rowValues(W0) = TituloPc & ValueFormatter.FormatValue(.InfoVal(j), _valueFormat)
                'N1 = 
                W0 += 1
                _rowValues(W0) = TituloPc & ValueFormatter.FormatValue(.N1(j), _countFormat)
                'N2 = 
                W0 += 1
                _rowValues(W0) = TituloPc & ValueFormatter.FormatValue(.N2(j), _countFormat)
                'Sig1 = 
                W0 += 1
                _rowValues(W0) = TituloPc & ValueFormatter.FormatValue(.Sig1Stg(j), _stdDevFormat)
                'Sig2 = 
                W0 += 1
                _rowValues(W0) = TituloPc & ValueFormatter.FormatValue(.Sig2Stg(j), _stdDevFormat)

            End With

            regpp += 1
            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _rowValues(8), 0, _rowValues(9), 0, _report)
            ' Setting regpp to zero makes the next row write the headings again. The caller also
            ' sees the reset value.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                regpp = 0
            End If
        Next
        ' An interim look gets one closing note. The last look gets another note only when all
        ' stages were actually run. A last look with fewer actual stages gets no note.
        If regp < _sampleCount Then
            ReportPrinter.WriteBlankLine(_report)
            ReportPrinter.WriteCells(StringTable.GetString(1324635), 0, _report)
        ElseIf regp = _sampleCount And _sampleCount = _actualStages Then
            ReportPrinter.WriteBlankLine(_report)
            ReportPrinter.WriteCells(StringTable.GetString(1324672), 0, _report)
        End If
        ' Section breaks are written whichever note, if any, was chosen.
        ReportPrinter.WriteSectionBreaks(_report)

    End Sub
End Class
End Namespace
