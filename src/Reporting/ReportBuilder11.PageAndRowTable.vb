' Builds a regression report. BuildPage first fills the page header: a title that names the
' robust-fit type when robust mode is active, the dependent and frequency variable labels, and any
' warnings. It then calls a fixed sequence of section writers, each gated by the first paragraph
' value of a numbered grid cell. Several writers read shared fields set just before the call:
' _analysisMode picks the variant of BuildCorrelationTable and WriteEigenvalueTable, and
' _frameKind picks the variant of BuildStatisticsTable. ParseRowTable copies selected cell flags
' into a BootSettings.MRType record.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder11
#Region "Report Setup"
    Private Sub BuildPage()

        ' Offset is assigned before any section writer below is called.
        Offset = RegressionSolver.GetDimension(_regressionResult.NAX, _regressionResult.Mdl.NoInt, _regressionResult.i, _regressionResult.Mdl.XLab, _regressionResult.SkipChars)

        If _regressionResult.Rob.Active = 0 Then
            _header.Ptt.Title = StringTable.GetString(862299)
        Else
            _header.Ptt.Title = StringTable.GetString(1162827)
            ' RType values other than 0, 1 or 2 add no suffix, so the C value follows the robust
            ' prefix directly.
            Select Case _regressionResult.Rob.RType
                Case 0
                    _header.Ptt.Title = _header.Ptt.Title + StringTable.GetString(1162894)
                Case 1
                    _header.Ptt.Title = _header.Ptt.Title + StringTable.GetString(1162929)
                Case 2
                    _header.Ptt.Title = _header.Ptt.Title + StringTable.GetString(1162968)
            End Select
            _header.Ptt.Title = _header.Ptt.Title & CStr(_regressionResult.Rob.C) & StringTable.GetString(36888)
        End If

        _header.Ptt.Line1a = StringTable.GetString(812119)
        _header.Ptt.Line1b = _regressionResult.Mdl.VLab(_regressionResult.YPos)

        If _regressionResult.FreqColumn > 0 Then
            _header.Ptt.Line2a = StringTable.GetString(809229)
            _header.Ptt.Line2b = _regressionResult.Mdl.VLab(_regressionResult.FreqPos)
        Else
            ' The label pair is blanked explicitly so that text from an earlier build does not
            ' stay in the header.
            _header.Ptt.Line2a = "" : _header.Ptt.Line2b = ""
        End If
        ' Line3 is cleared first, so it gets a label only when ZWarn is set.
        _header.Ptt.Line3a = "" : _header.Ptt.Line3b = ""
        If _regressionResult.ZWarn Then _header.Ptt.Line3a = ReportPrinter.BuildPageLabel()
        If Len(_regressionResult.Warning) > 0 Then _header.Ptt.Line4a = _regressionResult.Warning Else _header.Ptt.Line4a = ""

        ' PageBreakFlag is reset to 0 before any section is written.
        ReportSettings.PageLayout.PageBreakFlag = 0

        If _gridCells(257).ParagraphValues(0) <> 0 Then FillHeaderSection()
        If _gridCells(212).ParagraphValues(0) <> 0 Then BuildPageOne()
        If _gridCells(213).ParagraphValues(0) <> 0 Then PrintCorrelationTable()
        ' The terms and detail tables need the flag to equal exactly 1 and SSType to be nonzero.
        ' Most other cells accept any nonzero flag.
        If _gridCells(198).ParagraphValues(0) = 1 And Not (_regressionResult.SSType = 0) Then WriteTermsTable()
        If _gridCells(199).ParagraphValues(0) = 1 And Not (_regressionResult.SSType = 0) Then WriteDetailTable()
        If _gridCells(214).ParagraphValues(0) <> 0 Then WriteBetaTable()
        If _gridCells(215).ParagraphValues(0) <> 0 Then WriteCoefficientTable()
        If _gridCells(242).ParagraphValues(0) <> 0 Then WriteRegressionSummary()

        WriteSections()

        If _regressionResult.BT.Active Then
            ' The bootstrap gets the current N copied in before it runs, and the alpha report is
            ' printed only after it finishes.
            _regressionResult.BT.N = _regressionResult.N
            RowPredictor.RunBootstrap(_regressionResult, _panel)
            PrintAlphaReport()
        End If

        If _gridCells(216).ParagraphValues(0) <> 0 Then BuildFirstPage()
        If _gridCells(288).ParagraphValues(0) <> 0 Then RenderReport()
        If _gridCells(258).ParagraphValues(0) <> 0 Then BuildSecondPage()
        If _gridCells(255).ParagraphValues(0) <> 0 Then FillNormalityTests()
        If _gridCells(256).ParagraphValues(0) <> 0 Then WriteSerialCorrelation()
        If _gridCells(217).ParagraphValues(0) <> 0 Then BuildSecondaryReport()
        ' Fit statistics are written only when NoInt is 0.
        If _gridCells(218).ParagraphValues(0) <> 0 And _regressionResult.Mdl.NoInt = 0 Then WriteFitStatistics()
        If _gridCells(219).ParagraphValues(0) <> 0 Then BuildReport()
        If _gridCells(220).ParagraphValues(0) <> 0 Then BuildPrimaryReport()
        If _gridCells(225).ParagraphValues(0) <> 0 Then WriteCollinearityTable()

        ' The eigen computation runs once if any of the four collinearity cells is set, before the
        ' tables that follow are written.
        If _gridCells(226).ParagraphValues(0) <> 0 Or _gridCells(227).ParagraphValues(0) <> 0 Or _gridCells(228).ParagraphValues(0) <> 0 Or _gridCells(229).ParagraphValues(0) <> 0 Then
            RegressionSolver.ComputeCollinearityEigen(_regressionResult)
        End If

        If _gridCells(226).ParagraphValues(0) <> 0 Then
            _analysisMode = 1 : BuildCorrelationTable()
        End If
        If _gridCells(227).ParagraphValues(0) <> 0 Then
            _analysisMode = 1 : WriteEigenvalueTable()
        End If
        If _gridCells(228).ParagraphValues(0) <> 0 Then
            _analysisMode = 2 : BuildCorrelationTable()
        End If
        If _gridCells(229).ParagraphValues(0) <> 0 Then
            _analysisMode = 2 : WriteEigenvalueTable()
        End If

        ' The robust statistics frame, kind 5, is written before kinds 1 to 4, and only when
        ' robust mode is active.
        If _regressionResult.Rob.Active Then
            If _gridCells(113).ParagraphValues(0) <> 0 Then
                _frameKind = 5
                BuildStatisticsTable()
            End If
        End If
        If _gridCells(221).ParagraphValues(0) <> 0 Then
            _frameKind = 1
            BuildStatisticsTable()
        End If
        If _gridCells(222).ParagraphValues(0) <> 0 Then
            _frameKind = 2
            BuildStatisticsTable()
        End If
        If _gridCells(223).ParagraphValues(0) <> 0 Then
            _frameKind = 3
            BuildStatisticsTable()
        End If
        If _gridCells(224).ParagraphValues(0) <> 0 Then
            _frameKind = 4
            BuildStatisticsTable()
        End If
        If _gridCells(230).ParagraphValues(0) <> 0 Then
            PrintRowReport()
        End If

        ' A picture section is written only when _firstSection is positive. FirstSectionTitle is
        ' set to 1 just before that call.
        If _firstSection > 0 Then
            _header.FirstSectionTitle = 1
            ReportPrinter.WritePictureSection(_firstSection, StringTable.GetString(796367), 138,
                        139, 3, _outputNames, _sectionIndex, _labels2, _rulers,
                        _sections, _header)
        End If
    End Sub
#End Region
#Region "HBFIO"
    ''' <summary>
    ''' Fills MR from cell flags. Each referenced cell index is stored with a sign that records
    ''' whether its flag is on.
    ''' </summary>
    Private Sub ParseRowTable(ByRef MR As BootSettings.MRType, ByRef Pb() As ReportTypes.CellRecord)
        MR.AllRows = Pb(106).ParagraphValues(0)

        Dim TStr As String = StringTable.GetString(1163005)
        TStr = TStr & StringTable.GetString(1163110)
        TStr = TStr & StringTable.GetString(1163207)
        ' The combined string is read as 4-character index fields. For example, a 12-character
        ' string gives NOh = 3.
        MR.NOh = Len(TStr) / 4
        ' ReDim gives indices 0 to NOh, and the loop fills only 1 to NOh.
        ReDim MR.Oh(MR.NOh)
        Dim J, k As Integer
        For J = 1 To MR.NOh
            ' For J = 2 the field is characters 5 to 8, which Val turns into a cell index.
            k = Val(Mid(TStr, (J - 1) * 4 + 1, 4))
            If Pb(k).ParagraphValues(0) = 0 Then
                ' A zero flag stores the index negated. For example, cell 212 with flag 0 becomes
                ' -212.
                MR.Oh(J) = -k
            Else
                MR.Oh(J) = k
            End If
        Next
        ' ShowAOVD copies the flag of cell 288, the same cell that gates RenderReport in
        ' BuildPage.
        MR.ShowAOVD = Pb(288).ParagraphValues(0)
    End Sub
#End Region
End Class
End Namespace
