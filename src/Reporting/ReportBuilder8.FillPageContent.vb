' Fills the report page from the current regression results. It first sets the title and header
' lines of _document.Ptt and resets the page-break flag. It then runs the random-test probability
' computation once, before any section is written. After that it walks a fixed sequence of option
' switches in _cells. Each switch whose first value is nonzero adds its section. The order of
' these blocks sets the order in which sections and notes are produced.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder8
 Private Sub FillPageContent()
        _document.Ptt.Title = _labelsText(1)
        ' Line1a joins string-table text with the Collab entries picked by the indices Yp and Xp,
        ' and Line1b is blanked.
        _document.Ptt.Line1a = StringTable.GetString(953125) + _regression.Collab(_regression.Yp) + StringTable.GetString(953160) + _regression.Collab(_regression.Xp)
        _document.Ptt.Line1b = ""
        ' Line2a depends on which of Wv and F_V is positive. Both positive gives both labels; only
        ' Wv gives the 953203 prefix with WP; only F_V gives a different prefix, 953257, with FP.
        ' If neither is positive, Line2a is not assigned here and keeps its earlier value.
        If (_regression.Wv > 0 And _regression.F_V > 0) Then
            _document.Ptt.Line2a = StringTable.GetString(953203) + _regression.Collab(_regression.WP) + StringTable.GetString(953222) + _regression.Collab(_regression.FP)
        ElseIf _regression.Wv > 0 Then
            _document.Ptt.Line2a = StringTable.GetString(953203) + _regression.Collab(_regression.WP)
        ElseIf _regression.F_V > 0 Then
            _document.Ptt.Line2a = StringTable.GetString(953257) + _regression.Collab(_regression.FP)
        End If
        ' Only a ZWarn of exactly zero blanks Line3a; any other value, including a negative one,
        ' fills it from BuildPageLabel.
        If _regression.ZWarn = 0 Then
            _document.Ptt.Line3a = ""
        Else
            _document.Ptt.Line3a = ReportPrinter.BuildPageLabel()
        End If

        ReportSettings.PageLayout.PageBreakFlag = 0
        ' This call comes after the header is set and the flag reset, and before every optional
        ' section below.
        Call LifeTableCalculator.ComputeRandomTestProbability(DataY, DataRanks, DataX, _regression, _panelForm)

        ' Each _cells(k).Values(0) works as an on/off switch, where any nonzero value means
        ' include.
        If (_cells(16).Values(0) <> 0) Then
            Call BuildSummaryPage()
        End If

        If (_cells(17).Values(0) <> 0) Then
            Call BuildSectionPage()
        End If

        If (_cells(18).Values(0) <> 0) Then
            Call WriteDescriptiveStatistics()
        End If

        If (_cells(21).Values(0) <> 0) Then
            Call WriteParameterTable()
        End If

        ' Cell 6 is copied into BT.Active as a Double. When it is nonzero, BT.N is set from N with
        ' CInt, which rounds to the nearest integer and rounds halves to even, so 2.5 becomes 2.
        ' The bootstrap regression then runs, followed by Build.
        _regression.BT.Active = CDbl(_cells(6).Values(0))
        If (_regression.BT.Active <> 0) Then
            _regression.BT.N = CInt(_regression.N)
            RegressionMethods.RunBootstrapRegression(DataY, DataRanks, DataX, _regression, _panelForm)
            Build()
        End If

        'Notes
        Call NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(897219))

        If (_cells(168).Values(0) <> 0) Then
            Call BuildCorrelationPage()
        End If

        If (_cells(169).Values(0) <> 0) Then
            Call BuildSpearmanPage()
        End If

        If (_cells(170).Values(0) <> 0) Then
            Call Generate()
        End If

        If _cells(160).Values(0) <> 0 Then
            WriteCorrelationTest()
        End If

        If _cells(161).Values(0) <> 0 Then
            Call WriteSpearmanTest()
        End If

        If (_cells(162).Values(0) <> 0) Then
            Call WriteKendallTauTest()
        End If

        ' PictureSizeFlag is taken from PictureSizeXY here, but from PictureSizeFlag for the extra
        ' section further down. FirstSectionTitle is set to 1 before each picture section.
        If _firstSectionCount > 0 Then
            _document.PictureSizeFlag = _regression.PictureSizeXY
            _document.FirstSectionTitle = 1
            Call ReportPrinter.WritePictureSection(_firstSectionCount, StringTable.GetString(844988), 4, 4, 21, _footerNames, _sectionCount, _labelsText, _rulers, _sectionLists, _document)
        End If

        If (_cells(22).Values(0) <> 0) Then
            Call WriteAnovaTable()
        End If

        If (_cells(20).Values(0) <> 0) Then
            Call BuildReport()
        End If

        ' WriteSupportVectors runs every time, with no switch.
        Call WriteSupportVectors()

        If (_cells(23).Values(0) <> 0) Then
            Call FillReport()
        End If

        If (_cells(25).Values(0) <> 0) Then
            Call WriteReport()
        End If

        If (_cells(26).Values(0) <> 0) Then
            Call WritePressTable()
        End If

        ' Each diagnostic block stores a code in the shared field _labelCount just before calling
        ' WriteDiagnosticRows. The cell-to-code pairs follow no numeric order: 89→13, 28→14,
        ' 29→12, 30→1, 31→2, 32→11, 35–40→3–8, 33→9, 34→10.
        If (_cells(89).Values(0) <> 0) Then
            _labelCount = 13
            Call WriteDiagnosticRows()
        End If

        If (_cells(28).Values(0) <> 0) Then
            _labelCount = 14
            Call WriteDiagnosticRows()
        End If

        ' A note is appended before this picture section, which uses _comparisonNames instead of
        ' _footerNames.
        If _extraSectionCount > 0 Then
            Call NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(953286))
            _document.PictureSizeFlag = _regression.PictureSizeFlag
            _document.FirstSectionTitle = 1
            Call ReportPrinter.WritePictureSection(_extraSectionCount, StringTable.GetString(852690), 4, 4, 21, _comparisonNames, _sectionCount, _labelsText, _rulers, _sectionLists, _document)
        End If
        ' This note is appended whether or not the extra section was written.
        Call NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(953309))

        If (_cells(29).Values(0) <> 0) Then
            _labelCount = 12
            Call WriteDiagnosticRows()
        End If

        If (_cells(30).Values(0) <> 0) Then
            _labelCount = 1
            Call WriteDiagnosticRows()
        End If

        If (_cells(31).Values(0) <> 0) Then
            _labelCount = 2
            Call WriteDiagnosticRows()
        End If

        If (_cells(32).Values(0) <> 0) Then
            _labelCount = 11
            Call WriteDiagnosticRows()
        End If

        If (_cells(35).Values(0) <> 0) Then
            _labelCount = 3
            Call WriteDiagnosticRows()
        End If

        If (_cells(36).Values(0) <> 0) Then
            _labelCount = 4
            Call WriteDiagnosticRows()
        End If

        If (_cells(37).Values(0) <> 0) Then
            _labelCount = 5
            Call WriteDiagnosticRows()
        End If

        If (_cells(38).Values(0) <> 0) Then
            _labelCount = 6
            Call WriteDiagnosticRows()
        End If

        If (_cells(39).Values(0) <> 0) Then
            _labelCount = 7
            Call WriteDiagnosticRows()
        End If

        If (_cells(40).Values(0) <> 0) Then
            _labelCount = 8
            Call WriteDiagnosticRows()
        End If

        If (_cells(33).Values(0) <> 0) Then
            _labelCount = 9
            Call WriteDiagnosticRows()
        End If

        ' After the method ends, _labelCount keeps the last code assigned; if no diagnostic switch
        ' was on, it keeps its earlier value.
        If (_cells(34).Values(0) <> 0) Then
            _labelCount = 10
            Call WriteDiagnosticRows()
        End If

        'Notes
        Call NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(953354))

    End Sub

End Class
End Namespace
