' Builds the report panel for a regression model by filling the header title and label lines from
' the model, then running section builders in a fixed order, each gated by its own flag in
' _dataRows(n).ParagraphValues(0). PopulatePanelText passes settings to the builders through
' shared fields: _precision before FillMatrixPage and WriteEigenvalueTable, and _rulerCount before
' FillReportTable. ParseRowTable fills a row-settings record from the same kind of flag table. It
' decodes a string of fixed-width four-character numbers into a signed list that records which
' flags are set.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder5

#Region " PopulatePanelText "
    Private Sub PopulatePanelText()

        ' Computed once, before any header text is set or any section builder runs.
        _baseOffset = RegressionSolver.GetDimension(_model.Nax, _model.Mdl.NoInt, _model.i, _model.Mdl.XLab, _model.SkipChars)

        ' A zero Rob.Active gives a single-string title. Otherwise the title is a base string,
        ' then a suffix chosen by RType, then Rob.C, then a closing string. An RType other than 0,
        ' 1 or 2 adds no suffix.
        If _model.Rob.Active = 0 Then
            _header.Ptt.Title = StringTable.GetString(1166267)
        Else
            _header.Ptt.Title = StringTable.GetString(1162827)
            Select Case _model.Rob.RType
                Case 0 : _header.Ptt.Title = _header.Ptt.Title & StringTable.GetString(1162894)
                Case 1 : _header.Ptt.Title = _header.Ptt.Title & StringTable.GetString(1162929)
                Case 2 : _header.Ptt.Title = _header.Ptt.Title & StringTable.GetString(1162968)
            End Select
            _header.Ptt.Title = _header.Ptt.Title & _model.Rob.C & StringTable.GetString(36888)
        End If

        _header.Ptt.Line1a = StringTable.GetString(1080295)
        _header.Ptt.Line1b = _model.Mdl.VLab(_model.YPos)

0050:   If _model.FreqColumn > 0 Then
            _header.Ptt.Line2a = StringTable.GetString(809229)
            _header.Ptt.Line2b = _model.Mdl.VLab(_model.FreqPos)
        Else
            ' A FreqColumn of zero or less leaves the second header line blank.
            _header.Ptt.Line2a = "" : _header.Ptt.Line2b = ""
        End If

0060:   _header.Ptt.Line3a = "" : _header.Ptt.Line3b = ""

        ' The page-break flag is reset before any section is written.
        ReportSettings.PageLayout.PageBreakFlag = 0

        If _dataRows(257).ParagraphValues(0) <> 0 Then WriteRegressionReport()
        If _dataRows(212).ParagraphValues(0) <> 0 Then BuildPageRows()
        If _dataRows(213).ParagraphValues(0) <> 0 Then BuildCorrelationTable()
        ' This check and the next need the flag to equal exactly 1, not just be nonzero, and also
        ' need a nonzero SSType.
        If _dataRows(198).ParagraphValues(0) = 1 And Not (_model.SSType = 0) Then BuildSumOfSquaresSection()
        If _dataRows(199).ParagraphValues(0) = 1 And Not (_model.SSType = 0) Then BuildDetailSection()
        If _dataRows(214).ParagraphValues(0) <> 0 Then FillPrimaryTable()
        If _dataRows(215).ParagraphValues(0) <> 0 Then BuildCoefficientReport()
        If _dataRows(361).ParagraphValues(0) <> 0 Then BuildFormattedNotes()
        If _dataRows(242).ParagraphValues(0) <> 0 Then BuildPlainNotes()

        WriteSectionNotes()

        If _model.BT.Active <> 0 Then
            ' The model's N is copied into the bootstrap settings before RunBootstrap is called,
            ' and the limits are written only after it returns.
            _model.BT.N = _model.N
            RowPredictor.RunBootstrap(_model, _panelForm)
            WriteBootstrapLimits()
        End If

        If _dataRows(216).ParagraphValues(0) <> 0 Then WriteModelSummary()
        If _dataRows(288).ParagraphValues(0) <> 0 Then WriteAnovaTable()
        If _dataRows(258).ParagraphValues(0) <> 0 Then WritePressSection()
        If _dataRows(255).ParagraphValues(0) <> 0 Then PopulateNormalityReport()
        If _dataRows(256).ParagraphValues(0) <> 0 Then BuildLayout()
        If _dataRows(217).ParagraphValues(0) <> 0 Then BuildSecondaryReport()
        If _dataRows(218).ParagraphValues(0) <> 0 And _model.Mdl.NoInt = 0 Then BuildModelFitReport()
        If _dataRows(219).ParagraphValues(0) <> 0 Then BuildReportPage()
        If _dataRows(220).ParagraphValues(0) <> 0 Then BuildPrimaryReport()
        If _dataRows(225).ParagraphValues(0) <> 0 Then BuildReport()

        ' The collinearity eigen data is computed at most once, and only when at least one of the
        ' four sections that follow is enabled.
        If _dataRows(226).ParagraphValues(0) <> 0 Or _dataRows(227).ParagraphValues(0) <> 0 Or _dataRows(228).ParagraphValues(0) <> 0 Or _dataRows(229).ParagraphValues(0) <> 0 Then
            RegressionSolver.ComputeCollinearityEigen(_model)
        End If

        ' FillMatrixPage and WriteEigenvalueTable read _precision, so it must be set before each
        ' call.
        If _dataRows(226).ParagraphValues(0) <> 0 Then
            _precision = 1
            FillMatrixPage()
        End If
        If _dataRows(227).ParagraphValues(0) <> 0 Then
            _precision = 1
            WriteEigenvalueTable()
        End If
        If _dataRows(228).ParagraphValues(0) <> 0 Then
            _precision = 2
            FillMatrixPage()
        End If
        If _dataRows(229).ParagraphValues(0) <> 0 Then
            _precision = 2
            WriteEigenvalueTable()
        End If

        ' Ruler count 5 is used only when Rob.Active is nonzero. Flags 221 to 224 use counts 1 to
        ' 4, so FillReportTable can run up to five times, once per set flag.
        If _model.Rob.Active <> 0 Then
            If _dataRows(113).ParagraphValues(0) <> 0 Then
                _rulerCount = 5
                FillReportTable()
            End If
        End If

        If _dataRows(221).ParagraphValues(0) <> 0 Then
            _rulerCount = 1
            FillReportTable()
        End If
        If _dataRows(222).ParagraphValues(0) <> 0 Then
            _rulerCount = 2
            FillReportTable()
        End If
        If _dataRows(223).ParagraphValues(0) <> 0 Then
            _rulerCount = 3
            FillReportTable()
        End If
        If _dataRows(224).ParagraphValues(0) <> 0 Then
            _rulerCount = 4
            FillReportTable()
        End If

        If _dataRows(230).ParagraphValues(0) <> 0 Then BuildObservationsTable()

        ' A picture section is written only when _lastColumn is positive, and FirstSectionTitle is
        ' set to 1 just before.
        If _lastColumn > 0 Then
            _header.FirstSectionTitle = 1
            ReportPrinter.WritePictureSection(_lastColumn, StringTable.GetString(796367), 138, 139, 3, _outputLabels, _sectionCount, _captions, _rulers, _sectionLists, _header)
        End If

    End Sub
#End Region

    Private Sub ParseRowTable(ByRef M As BootSettings.MRType, ByRef Macr() As ReportTypes.CellRecord)

        M.AllRows = Macr(106).ParagraphValues(0)

        Dim S As String
        S = StringTable.GetString(1163005)
        S = S & StringTable.GetString(1163110)
        S = S & StringTable.GetString(1163207)

        ' S is read as back-to-back four-character numbers. For example, a 12-character S gives
        ' NOh = 3, with numbers taken from positions 1, 5 and 9.
        M.NOh = Len(S) / 4

        ' Indices run from 0 to NOh, but the loop fills only 1 to NOh, so index 0 stays unset.
        ReDim M.Oh(M.NOh)
        Dim i As Integer
        Dim CurHead As Integer
        For i = 1 To M.NOh
            CurHead = Val(Mid(S, (i - 1) * 4 + 1, 4))
            ' The sign records the flag's state. For example, code 217 is stored as -217 when
            ' Macr(217).ParagraphValues(0) is zero, and as 217 otherwise.
            If Macr(CurHead).ParagraphValues(0) = 0 Then
                M.Oh(i) = -CurHead
            Else
                M.Oh(i) = CurHead
            End If
        Next i

        M.ShowAOVD = Macr(288).ParagraphValues(0)

    End Sub
End Class
End Namespace
