Option Strict Off
Option Explicit On

Namespace FENBEFEN
Partial Public NotInheritable Class Props2corr2014

#Region " Declarations "

    'Storage for Tables

#End Region

#Region " Beginning of Processing "

    Private Sub LoadReport()

        ' When this option is zero, the stored title choices are ignored and every title flag is
        ' cleared.
        If _dataRows(422).ParagraphValues(0) = 0 Then
            'No titles
            _calcState.Graph = 0
            _calcState.GraphBox = 0
            _calcState.GraphMeans = 0
            _calcState.GraphIMR = 0
            _calcState.GraphNP = 0
        Else
            _calcState.GraphBox = CType(_dataRows(425).ParagraphValues(0), Integer)
            _calcState.GraphMeans = CType(_dataRows(427).ParagraphValues(0), Integer)
            _calcState.GraphIMR = CType(_dataRows(428).ParagraphValues(0), Integer)
            _calcState.GraphNP = CType(_dataRows(429).ParagraphValues(0), Integer)

            ' Any nonzero sum counts as having titles and is stored as 1. For example, flags 1, 0,
            ' 1, 0 sum to 2 and become 1.
            _calcState.Graph = _calcState.GraphBox + _calcState.GraphMeans + _calcState.GraphIMR + _calcState.GraphNP

            'If any titles (whether blank or not) then this = 1.
            If _calcState.Graph <> 0 Then _calcState.Graph = 1
        End If

        If _dataRows(430).ParagraphValues(0) = 0 Then
            'No summary
            _calcState.Iterations = 0
            _calcState.ShowPearson = 0
            _calcState.ShowAdjusted = 0
            _calcState.ShowMarginal = 0
            _calcState.ShowPercent = 0
        Else
            _calcState.ShowPearson = CType(_dataRows(433).ParagraphValues(0), Integer)
            _calcState.ShowAdjusted = CType(_dataRows(439).ParagraphValues(0), Integer)
            _calcState.ShowMarginal = CType(_dataRows(440).ParagraphValues(0), Integer)
            _calcState.ShowPercent = CType(_dataRows(441).ParagraphValues(0), Integer)

            ' Unlike Graph, this keeps the raw sum. For example, 1, 0, 1, 1 gives 3.
            _calcState.Iterations = _calcState.ShowPearson + _calcState.ShowAdjusted + _calcState.ShowMarginal + _calcState.ShowPercent
        End If

        'Place titles
        FillReportFields()
        LoadTable()

        _calcState.LineCount = 0
        _calcState.SectionFlag = 0
        _calcState.ReportEnabled = CType(_dataRows(220).ParagraphValues(0), Integer) 'Cumulative

        'Start writing results
        _crossTab.ErrorFlag = 0
        ' On an error flag the routine exits before sorting, page breaks, title or layout, so
        ' nothing is laid out. The correlation runs only if the statistics succeeded.
        ComputeStatistics()
        'Check for error flag set in the statistics
        If _crossTab.ErrorFlag <> 0 Then Exit Sub
        ComputeCorrelation()
        'Check for error flag set in the correlation
        If _crossTab.ErrorFlag <> 0 Then Exit Sub
        ' The paired statistics of the table (p1, p2, their difference with its limits, the
        ' equivalence tests) at the confidence level's z and the test level's critical value; the
        ' ratio's equivalence test is rCorrel.
        With _cellRow
            .Table.Count11 = .N11 : .Table.Count12 = .N12 : .Table.Count21 = .N21 : .Table.Count22 = .N22
            .DeltaMuPoint5 = .ZValue : .BetaPuiss = .CriticalValue : .ConfidenceData2 = .rCorrel
        End With
        Reporting.TextLayout.ComputeStatistics(_cellRow)
        _cellRow.rCorrel = _cellRow.ConfidenceData2
        ' The discordant pairs' test, two-sided and lower tail, as the first test rows read them.
        _cellRow.FourthStat.ProbLevel = _cellRow.FourthStat.UnParam : _cellRow.SeventhStat.ProbLevel = _cellRow.SeventhStat.UnParam

        ' Sorting follows both calculations so it sees their complete results.
        Reporting.RecordSorter.Sort(_cellRow)

        Reporting.ReportSettings.PageLayout.PageBreakFlag = -1
        ' A break is inserted only when earlier pages exist.
        If Reporting.ReportSettings.PageLayout.PageCount > 0 Then
            Reporting.ReportPrinter.InsertPageBreakIfNeeded(_document)
        End If

        ' Any other code leaves the page title unchanged.
        Select Case _titleCode
            Case 339
                'Save page title
                _document.Ptt.Title = Reporting.StringTable.GetString(881198)
            Case 351
                'Save page title
                _document.Ptt.Title = Reporting.StringTable.GetString(1194089)
            Case 349
                'Save page title
                _document.Ptt.Title = Reporting.StringTable.GetString(1194204)
            Case 350
                'Save page title
                _document.Ptt.Title = Reporting.StringTable.GetString(1194309)
        End Select

        WriteSummarySection()
        _calcState.ResetFlag = 0
        InitializeRulers()
        InitializeDefaults()
        ApplyFlaggedPages()

    End Sub

#End Region

End Class
End Namespace
