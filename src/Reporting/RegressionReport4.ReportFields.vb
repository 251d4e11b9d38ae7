' Fills the fields of a regression report document. It writes the title lines and an optional
' picture section, then runs a fixed sequence of report writers, each gated by a nonzero first
' value in its own RangeDescriptors entry. The shared _regression and _document objects carry
' state between steps, so order matters: the random-test probability is computed before any gated
' section, the bootstrap runs before its confidence limits are written, and CategoryCount is set
' before each residual pass. Note text is appended to OwnerPanel.RichTextBox_Notes at fixed points
' between groups of sections.
Namespace Reporting
    Partial Friend NotInheritable Class RegressionReport4

#Region " Fill Report Fields "

        Private Sub FillReportFields()

            'Set picture titles on Level 1
            _document.Ptt.Title = CategoryLabels(1)
            ' Line1a joins two fixed strings with the Collab labels found at indexes Yp and Xp.
            _document.Ptt.Line1a = StringTable.GetString(567825) & _regression.Collab(_regression.Yp) & StringTable.GetString(1088000) & _regression.Collab(_regression.Xp)
            _document.Ptt.Line1b = ""
            ' These branches choose Line2a by which of Wv and F_V are positive. If neither is
            ' positive, Line2a is not assigned here and keeps its earlier value. And (not AndAlso)
            ' evaluates both comparisons.
            If _regression.Wv > 0 And _regression.F_V > 0 Then
                _document.Ptt.Line2a = StringTable.GetString(953203) & _regression.Collab(_regression.WP) & StringTable.GetString(953222) & _regression.Collab(_regression.FP)
            ElseIf _regression.Wv > 0 Then
                _document.Ptt.Line2a = StringTable.GetString(953203) & _regression.Collab(_regression.WP)
            ElseIf _regression.F_V > 0 Then
                _document.Ptt.Line2a = StringTable.GetString(953257) & _regression.Collab(_regression.FP)
            End If
            ' A zero ZWarn clears Line3a, and any other value fills it with the page label from
            ' ReportPrinter.
            If _regression.ZWarn = 0 Then
                _document.Ptt.Line3a = ""
            Else
                _document.Ptt.Line3a = ReportPrinter.BuildPageLabel()
            End If

            ReportSettings.PageLayout.PageBreakFlag = 0
            ' The picture section is skipped when DegreesOfFreedom is zero or negative.
            ' PictureSizeFlag and FirstSectionTitle are set first because WritePictureSection
            ' receives _document.
            If DegreesOfFreedom > 0 Then
                _document.PictureSizeFlag = _regression.PictureSizeXY
                _document.FirstSectionTitle = 1
                ReportPrinter.WritePictureSection(DegreesOfFreedom, StringTable.GetString(1088015), 4, 4, 21, AxisLabels, _sectionCount, CategoryLabels, _rulers, _sectionLists, _document)
            End If

            ' Runs on every call, before any gated writer, using the same X, Y and weight data the
            ' bootstrap uses later.
            LifeTableCalculator.ComputeRandomTestProbability(XValues, YVector, FrequencyWeights, _regression, OwnerPanel)
            ' Each writer below runs only when the first value of its RangeDescriptors entry is
            ' nonzero.
            If RangeDescriptors(16).Values(0) <> 0 Then
                BuildRegressionReport()
            End If
            If RangeDescriptors(17).Values(0) <> 0 Then
                FillHeaderSection()
            End If
            If RangeDescriptors(18).Values(0) <> 0 Then
                BuildSummaryReport()
            End If
            If RangeDescriptors(21).Values(0) <> 0 Then
                WriteCoefficientTable()
            End If

            ' Copying the switch from RangeDescriptors(6) into _regression.BT.Active leaves it set
            ' on _regression after this method returns.
            _regression.BT.Active = CDbl(RangeDescriptors(6).Values(0))
            ' BT.N is set just before RunBootstrapRegression, and WriteConfidenceLimits runs only after the
            ' bootstrap has run.
            If _regression.BT.Active <> 0 Then
                ' CInt converts N to an integer, rounding any fractional part.
                _regression.BT.N = CInt(_regression.N)
                RegressionMethods.RunBootstrapRegression(XValues, YVector, FrequencyWeights, _regression, OwnerPanel)
                WriteConfidenceLimits()
            End If

            NoteWriter.AppendText(OwnerPanel.RichTextBox_Notes, StringTable.GetString(897219))

            If RangeDescriptors(19).Values(0) <> 0 Then
                WriteCorrelationReport()
            End If
            If RangeDescriptors(22).Values(0) <> 0 Then
                WriteAnovaReport()
            End If
            If RangeDescriptors(20).Values(0) <> 0 Then
                WriteReport()
            End If
            ' WriteSupportVectors has no gate and runs on every call.
            WriteSupportVectors()
            If RangeDescriptors(23).Values(0) <> 0 Then
                BuildReport()
            End If
            If RangeDescriptors(25).Values(0) <> 0 Then
                WriteSerialCorrelation()
            End If
            If RangeDescriptors(26).Values(0) <> 0 Then
                PrintReport()
            End If

            ' FillResidualRows takes no arguments, so the CategoryCount assigned just before each
            ' call is what distinguishes the passes. Entries are not visited in index order: 89
            ' and 28 come here, and 33 and 34 come last.
            If RangeDescriptors(89).Values(0) <> 0 Then
                CategoryCount = 13
                FillResidualRows()
            End If
            If RangeDescriptors(28).Values(0) <> 0 Then
                CategoryCount = 14
                FillResidualRows()
            End If

            ' A second picture section uses PictureSizeFlag instead of PictureSizeXY and is
            ' labelled with GroupLabels. It is written only when TableColumns is positive, and its
            ' note is appended first.
            If TableColumns > 0 Then
                NoteWriter.AppendText(OwnerPanel.RichTextBox_Notes, StringTable.GetString(953286))
                _document.PictureSizeFlag = _regression.PictureSizeFlag
                _document.FirstSectionTitle = 1
                ReportPrinter.WritePictureSection(TableColumns, StringTable.GetString(852690), 4, 4, 21, GroupLabels, _sectionCount, CategoryLabels, _rulers, _sectionLists, _document)
            End If
            NoteWriter.AppendText(OwnerPanel.RichTextBox_Notes, StringTable.GetString(953309))

            If RangeDescriptors(29).Values(0) <> 0 Then
                CategoryCount = 12
                FillResidualRows()
            End If
            If RangeDescriptors(30).Values(0) <> 0 Then
                CategoryCount = 1
                FillResidualRows()
            End If
            If RangeDescriptors(31).Values(0) <> 0 Then
                CategoryCount = 2
                FillResidualRows()
            End If
            If RangeDescriptors(32).Values(0) <> 0 Then
                CategoryCount = 11
                FillResidualRows()
            End If
            If RangeDescriptors(35).Values(0) <> 0 Then
                CategoryCount = 3
                FillResidualRows()
            End If
            If RangeDescriptors(36).Values(0) <> 0 Then
                CategoryCount = 4
                FillResidualRows()
            End If
            If RangeDescriptors(37).Values(0) <> 0 Then
                CategoryCount = 5
                FillResidualRows()
            End If
            If RangeDescriptors(38).Values(0) <> 0 Then
                CategoryCount = 6
                FillResidualRows()
            End If
            If RangeDescriptors(39).Values(0) <> 0 Then
                CategoryCount = 7
                FillResidualRows()
            End If
            If RangeDescriptors(40).Values(0) <> 0 Then
                CategoryCount = 8
                FillResidualRows()
            End If
            If RangeDescriptors(33).Values(0) <> 0 Then
                CategoryCount = 9
                FillResidualRows()
            End If
            If RangeDescriptors(34).Values(0) <> 0 Then
                CategoryCount = 10
                FillResidualRows()
            End If
            ' This closing note is appended even when no residual pass ran.
            NoteWriter.AppendText(OwnerPanel.RichTextBox_Notes, StringTable.GetString(953354))

        End Sub

#End Region

    End Class
End Namespace
