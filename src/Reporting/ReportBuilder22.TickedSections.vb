' Fills the title lines of the shared document from the regression results, then runs each report
' section whose control item has a nonzero first paragraph value, in a fixed order, and ends with
' an optional picture section. Several writers read shared fields such as ReportMode and
' _factorCount, which are set just before each call. The layout routine turns a concatenated digit
' string into a list of control indices, keeping each index positive when its item is ticked and
' negative when it is not.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder22

#Region "Variables accessed in all regions"
#End Region


    '*******************************************************************************************

    Private Sub FillTicketFields()
        _document.Ptt.Title = StringTable.GetString(1246230)
        ColumnOffset = RegressionSolver.GetDimension(Results.NAX, Results.Mdl.NoInt, Results.i, Results.Mdl.XLab, Results.SkipChars)
        _document.Ptt.Line1a = StringTable.GetString(812119)
        _document.Ptt.Line1b = Results.Mdl.VLab(Results.YPos)

        ' FREQUENCY COLUMN TITLE
        If Results.FreqColumn > 0 Then
            _document.Ptt.Line2a = StringTable.GetString(809229)
            _document.Ptt.Line2b = Results.Mdl.VLab(Results.FreqPos)
        Else
            ' Both halves are blanked so that no frequency label is left over when there is no
            ' frequency column.
            _document.Ptt.Line2a = ""
            _document.Ptt.Line2b = ""
        End If

        ' AUXILIARY TITLE
        _document.Ptt.Line3a = ""
        _document.Ptt.Line3b = ""
        ' Line3a stays empty unless ZWarn is nonzero, and Line3b is always left empty.
        If Results.ZWarn <> 0 Then _document.Ptt.Line3a = ReportPrinter.BuildPageLabel()

        If Len(Results.Warning) > 0 Then _document.Ptt.Line4a = Results.Warning Else _document.Ptt.Line4a = ""

        ' The page-break flag is cleared before any section is built.
        ReportSettings.PageLayout.PageBreakFlag = 0
        If _controlItems(257).ParagraphValues(0) <> 0 Then BuildReport()
        If _controlItems(212).ParagraphValues(0) <> 0 Then BuildFirstPage()
        If _controlItems(213).ParagraphValues(0) <> 0 Then BuildCorrelationPage()
        If _controlItems(116).ParagraphValues(0) <> 0 Then BuildSecondReport()
        If _controlItems(119).ParagraphValues(0) <> 0 Then BuildFirstReport()
        If _controlItems(214).ParagraphValues(0) <> 0 Then BuildReportPage(0)
        If _controlItems(67).ParagraphValues(0) <> 0 Then BuildReportPage(1)
        If _controlItems(215).ParagraphValues(0) <> 0 Then BuildReport(0)
        If _controlItems(68).ParagraphValues(0) <> 0 Then BuildReport(1)
        If _controlItems(242).ParagraphValues(0) <> 0 Then BuildSummaryPage()
        ' WriteReport runs whether or not any of the sections above were ticked.
        WriteReport()
        If Results.BT.Active <> 0 Then
            ' The bootstrap sample size must be copied from N before the run. WriteBootstrapLimits then
            ' reports on the bootstrap result.
            Results.BT.N = Results.N
            RowPredictor.RunBootstrap(Results, _panelForm)
            WriteBootstrapLimits()
        End If

        If _controlItems(216).ParagraphValues(0) <> 0 Then WriteFullRegressionTable()
        If _controlItems(288).ParagraphValues(0) <> 0 Then WriteAnovaTable()
        If _controlItems(258).ParagraphValues(0) <> 0 Then WritePressSection()
        If _controlItems(255).ParagraphValues(0) <> 0 Then BuildNormalityReport()
        If _controlItems(256).ParagraphValues(0) <> 0 Then WriteCorrelationReport()
        If _controlItems(217).ParagraphValues(0) <> 0 Then BuildDetailTable()
        ' The summary table is written only for a model with an intercept (NoInt = 0).
        If _controlItems(218).ParagraphValues(0) <> 0 And Results.Mdl.NoInt = 0 Then WriteSummaryTable()
        If _controlItems(219).ParagraphValues(0) <> 0 Then BuildTable()
        If _controlItems(220).ParagraphValues(0) <> 0 Then BuildSummaryTable()
        If _controlItems(225).ParagraphValues(0) <> 0 Then BuildSummaryReport()
        ' The collinearity eigen results are computed once if any of items 226 to 229 is ticked,
        ' before the four writers below run.
        If (_controlItems(226).ParagraphValues(0) <> 0 Or _controlItems(227).ParagraphValues(0) <> 0 Or _controlItems(228).ParagraphValues(0) <> 0 Or _controlItems(229).ParagraphValues(0) <> 0) Then RegressionSolver.ComputeCollinearityEigen(Results)
        ' In a single-line If, both statements after Then belong to the condition, so ReportMode
        ' changes only when the item is ticked; mode 1 and mode 2 pick two variants of each table.
        If _controlItems(226).ParagraphValues(0) <> 0 Then ReportMode = 1 : WriteEvidenceTable()
        If _controlItems(227).ParagraphValues(0) <> 0 Then ReportMode = 1 : WriteEigenvalueTable()
        If _controlItems(228).ParagraphValues(0) <> 0 Then ReportMode = 2 : WriteEvidenceTable()
        If _controlItems(229).ParagraphValues(0) <> 0 Then ReportMode = 2 : WriteEigenvalueTable()
        If Results.Rob.Active <> 0 Then
            ' A factor count of 5 is used only when the robust option is active and item 113 is
            ' ticked.
            If _controlItems(113).ParagraphValues(0) <> 0 Then _factorCount = 5 : WriteRulerTable()
        End If

        ' _factorCount keeps the last value assigned, so after these lines it holds the count of
        ' the last ticked ruler table.
        If _controlItems(221).ParagraphValues(0) <> 0 Then _factorCount = 1 : WriteRulerTable()
        If _controlItems(222).ParagraphValues(0) <> 0 Then _factorCount = 2 : WriteRulerTable()
        If _controlItems(223).ParagraphValues(0) <> 0 Then _factorCount = 3 : WriteRulerTable()
        If _controlItems(224).ParagraphValues(0) <> 0 Then _factorCount = 4 : WriteRulerTable()
        If _controlItems(230).ParagraphValues(0) <> 0 Then BuildObservationsPage()

        ' FirstSectionTitle is set only when there are picture rows to write.
        If _rowsPerPage > 0 Then
            _document.FirstSectionTitle = 1
            ReportPrinter.WritePictureSection(_rowsPerPage, StringTable.GetString(796367), 138, 139, 3, _groupNames, _sectionCount, Labels, _rulers, _sections, _document)
        End If
    End Sub
    '*******************************************************************************************

    Private Sub ParseLayout(ByRef MRType As BootSettings.MRType, ByRef Fr() As ReportTypes.CellRecord)
        MRType.AllRows = Fr(106).ParagraphValues(0)
        Dim Zstr As String = ""
        Zstr = Zstr + StringTable.GetString(1163005)
        Zstr = Zstr + StringTable.GetString(1163110)
        Zstr = Zstr + StringTable.GetString(1163207)
        ' Each index takes four characters, so a 12-character string gives 3 entries.
        MRType.NOh = Len(Zstr) / 4      '4 digits for each Noh number
        ' ReDim gives bounds 0 to NOh, and the loop fills only 1 to NOh.
        ReDim MRType.Oh(MRType.NOh)
        Dim i, j As Integer
        For i = 1 To MRType.NOh
            ' For i = 2 this reads characters 5 to 8; if item 217 were unticked, Oh(2) would hold
            ' -217.
            j = Val(Mid(Zstr, ((i - 1) * 4 + 1), 4))
            If Fr(j).ParagraphValues(0) = 0 Then
                MRType.Oh(i) = -j
            Else
                MRType.Oh(i) = j
            End If
        Next
        ' Item 288 also controls WriteAnovaTable in FillTicketFields.
        MRType.ShowAOVD = Fr(288).ParagraphValues(0)

    End Sub
End Class
End Namespace
