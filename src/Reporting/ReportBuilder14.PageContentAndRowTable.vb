' Builds the body of a regression report page. RefreshPageContent first fills the page header: the
' title, the dependent and frequency labels, and any warnings. It then calls each section writer
' whose annotation flag is set, in a fixed order. For every annotation record, element zero of
' Values acts as that section's switch. Several writers read shared fields such as ReportKind and
' _observationCount, so each is set just before its call. LoadRowTable copies a set of these
' switches into a bootstrap settings record.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder14
    Private Sub RefreshPageContent()
        ' The label width is computed once, before any section is written, so every section that
        ' follows uses the same width.
        _labelWidth = RegressionSolver.GetDimension(_model.NAX, _model.Mdl.NoInt, _model.i, _model.Mdl.XLab, _model.SkipChars)
        ' Print header information 
        If _model.Rob.Active = 0 Then
            _document.Ptt.Title = StringTable.GetString(862299)
        Else
            _document.Ptt.Title = StringTable.GetString(1162827)
            Select Case _model.Rob.RType
                Case 0
                    _document.Ptt.Title = _document.Ptt.Title & StringTable.GetString(1162894)
                Case 1
                    _document.Ptt.Title = _document.Ptt.Title & StringTable.GetString(1162929)
                Case 2
                    _document.Ptt.Title = _document.Ptt.Title & StringTable.GetString(1162968)
            End Select
            _document.Ptt.Title = _document.Ptt.Title & CStr(_model.Rob.C) & StringTable.GetString(36888)
        End If
        _document.Ptt.Line1a = StringTable.GetString(812119)
        _document.Ptt.Line1b = _model.Mdl.VLab(_model.YPos)
        ' The second header line is filled only when a frequency column is in use; otherwise it is
        ' blanked so no earlier text remains.
        If _model.FreqColumn > 0 Then
            _document.Ptt.Line2a = StringTable.GetString(809229)
            _document.Ptt.Line2b = _model.Mdl.VLab(_model.FreqPos)
        Else
            _document.Ptt.Line2a = ""
            _document.Ptt.Line2b = ""
        End If
        _document.Ptt.Line3a = ""
        _document.Ptt.Line3b = ""

        'Line 3 is showing reduced sample message
        If _model.ZWarn <> 0 Then
            _document.Ptt.Line3a = ReportPrinter.BuildPageLabel()
        End If
        ' Line4a is set on every call, even to an empty string, so a warning from an earlier page
        ' is not carried over.
        If Len(_model.Warning) > 0 Then _document.Ptt.Line4a = _model.Warning Else _document.Ptt.Line4a = ""

        ' The page break flag is reset before any section writes.
        ReportSettings.PageLayout.PageBreakFlag = 0
        If _annotationItems(257).Values(0) <> 0 Then BuildReport()
        If _annotationItems(212).Values(0) <> 0 Then BuildSummaryPage()
        If _annotationItems(213).Values(0) <> 0 Then WriteCorrelationTable()

        ' These two sections need the flag to equal exactly 1 and a nonzero SSType, whereas most
        ' other flags only need to be nonzero.
        If _annotationItems(198).Values(0) = 1 And _model.SSType <> 0 Then WriteSumOfSquaresSection()
        If _annotationItems(199).Values(0) = 1 And _model.SSType <> 0 Then WriteDetailSection()
        If _annotationItems(214).Values(0) <> 0 Then BuildFirstTable()
        If _annotationItems(215).Values(0) <> 0 Then WriteCoefficients()
        If _annotationItems(242).Values(0) <> 0 Then WriteNotesSection()

        ' Print Data Summary
        WriteReport()

        ' If modeling not performed perform diagnostic checks
        If _model.BT.Active <> 0 Then
            ' The bootstrap count is copied from the model's N just before the run, and the alpha
            ' table is printed from that run's results.
            _model.BT.N = _model.N
            RowPredictor.RunBootstrap(_model, _panel)
            PrintAlphaTable()
        End If

        If _annotationItems(216).Values(0) <> 0 Then PopulateMainSection()
        If _annotationItems(288).Values(0) <> 0 Then FillAnovaReport()

        If _annotationItems(258).Values(0) <> 0 Then PopulateSecondarySection()
        If _annotationItems(255).Values(0) <> 0 Then PopulateReport()
        If _annotationItems(256).Values(0) <> 0 Then WriteSerialCorrelation()

        If _annotationItems(217).Values(0) <> 0 Then WriteSecondTable()
        If _annotationItems(218).Values(0) <> 0 And _model.Mdl.NoInt = 0 Then WriteModelStatistics()
        If _annotationItems(219).Values(0) <> 0 Then FillReport()
        If _annotationItems(220).Values(0) <> 0 Then WriteFirstTable()

        If _annotationItems(225).Values(0) <> 0 Then BuildLayout()

        ' The collinearity eigen data is computed only once, and only if at least one of the four
        ' sections that follow is requested.
        If _annotationItems(226).Values(0) <> 0 Or
            _annotationItems(227).Values(0) <> 0 Or
            _annotationItems(228).Values(0) <> 0 Or
            _annotationItems(229).Values(0) <> 0 Then RegressionSolver.ComputeCollinearityEigen(_model)

        ' ReportKind 1 and 2 select two variants of the same pair of builders, so it must be set
        ' right before each call.
        If _annotationItems(226).Values(0) <> 0 Then
            ReportKind = 1
            BuildCorrectionReport()
        End If
        If _annotationItems(227).Values(0) <> 0 Then
            ReportKind = 1
            BuildCorrelationPage()
        End If
        If _annotationItems(228).Values(0) <> 0 Then
            ReportKind = 2
            BuildCorrectionReport()
        End If
        If _annotationItems(229).Values(0) <> 0 Then
            ReportKind = 2
            BuildCorrelationPage()
        End If

        ' _observationCount picks which influence report WriteInfluenceReport produces. Value 5 is
        ' used only under robust fitting; values 1 to 4 each have their own flag.
        If _model.Rob.Active <> 0 Then
            If _annotationItems(113).Values(0) <> 0 Then
                _observationCount = 5
                WriteInfluenceReport()
            End If
        End If
        If _annotationItems(221).Values(0) <> 0 Then
            _observationCount = 1
            WriteInfluenceReport()
        End If
        If _annotationItems(222).Values(0) <> 0 Then
            _observationCount = 2
            WriteInfluenceReport()
        End If
        If _annotationItems(223).Values(0) <> 0 Then
            _observationCount = 3
            WriteInfluenceReport()
        End If
        If _annotationItems(224).Values(0) <> 0 Then
            _observationCount = 4
            WriteInfluenceReport()
        End If
        If _annotationItems(230).Values(0) <> 0 Then WriteObservationsTable()


        ' Kept output columns are resolved only when _pictureCount is positive.
        If _pictureCount > 0 Then
            _document.FirstSectionTitle = 1
            ReportPrinter.WritePictureSection(_pictureCount, StringTable.GetString(796367), 138, 139, 3, _
                  _groupLabels, _sectionIndex, SectionTitles, _rulers, _sectionLists, _document)
        End If

    End Sub
    ''' <summary>
    ''' Fills MR from the cell records: the all-rows switch, a list of record indexes, and the ANOVA
    ''' switch.
    ''' </summary>
    Private Sub LoadRowTable(ByRef MR As BootSettings.MRType, ByRef ColorP() As ReportTypes.CellRecord)
        MR.AllRows = CInt(ColorP(106).Values(0))
        Dim RowNums As String
        RowNums = StringTable.GetString(1163005)
        RowNums = RowNums + StringTable.GetString(1163110)
        RowNums = RowNums + StringTable.GetString(1163207)
        ' The joined string is read as fixed 4-character fields. For example, a length of 12 gives
        ' NOh = 3, and Oh is filled from index 1 to 3.
        MR.NOh = CInt(Len(RowNums) / 4)
        ReDim MR.Oh(MR.NOh)
        For i As Integer = 1 To MR.NOh
            Dim TempVal As Integer
            TempVal = CInt(Val(Mid(RowNums, (i - 1) * 4 + 1, 4)))
            ' Each index is stored with its sign. It is negative when that record's switch is zero
            ' and positive otherwise, so the index and its on/off state share one value.
            If ColorP(TempVal).Values(0) = 0 Then
                MR.Oh(i) = -TempVal
            Else
                MR.Oh(i) = TempVal
            End If
        Next i
        MR.ShowAOVD = CInt(ColorP(288).Values(0))
    End Sub
End Class
End Namespace
