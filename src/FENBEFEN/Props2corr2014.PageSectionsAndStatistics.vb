' Builds the report output for a correlated two-proportion analysis from a 2x2 table of counts
' held in _calcState. InitializeDefaults resets page settings and the title, then runs the section
' writers in a fixed order. ApplyFlaggedPages adds up to two plot sections, chosen by
' _lineIndexes, and then writes one picture section. WriteStatistics derives totals and
' proportions from the four cells, and ReadStatistics copies cells and totals into arrays, either
' as formatted text or as raw numbers for plotting.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class Props2corr2014


#Region " Class Level Declarations "

#End Region

#Region " Main Procedures "

    Private Sub InitializeDefaults()

        ' Page settings and title lines are reset before the section writers below run in
        ' sequence, so each run starts from the same layout state.
        _lookupOffset = 0

        ReportSettings.PageLayout.OutputWidth = 8

        _document.Ptt.Title = StringTable.GetString(881198)
        _document.Ptt.Line1b = ""
        _document.Ptt.Line3a = ""
        _document.Ptt.Line3b = ""
        ReportSettings.PageLayout.PageBreakFlag = 0

        _document.FirstSectionTitle = 1

        '/////////////////////////////////////////////////////////////////////////////
        WriteReportSections()

        BuildReport()

        BuildSheet()

        WriteDifferenceTests()

        WriteAlternativeTest()

        WriteCorrelationComparison()

        WriteCorrelationEstimates()

        '/////////////////////////////////////////////////////////////////////////////

    End Sub

    Private Sub ApplyFlaggedPages()

        ' A zero _minWidth skips the plot pages and the picture section entirely.
        If _minWidth <> 0 Then

            ' _startIndex is reset here and then passed to each ShowPlotForm call and to
            ' WritePictureSection.
            _startIndex = 0

            For I As Integer = 0 To 1
                ' Only indexes 0 and 1 are tried, so at most two plot sections are built per call.
                If _lineIndexes(I) <> 0 Then BuildPageSection(I)
            Next

            _document.PictureSizeFlag = 0
            _document.FirstSectionTitle = 1
            Call ReportPrinter.WritePictureSection(_startIndex, StringTable.GetString(796367), _crossTab.SectionAddLong, 10, 11, 4, _codes, _rulerCount, _labels, _rulers, _sections, _document)
        End If

    End Sub

    Private Sub BuildPageSection(ByVal I As Integer)

        Dim p2Label As String
        Dim pTitle As String
        Dim Temp, Temp2 As String
        Dim Z As BoxPlotRendering.BoxPlotInStructure

        'perform analysis
        Dim o(2, 2) As Object
        Dim o1(2), o2(2) As Object
        Dim p As Object

        Select Case I
            Case 0
                ' With l = False the matrix holds sums of the cells, not the cells themselves. For
                ' Sx1=10, Sx2=5, Nx1=3 and Nx2=7, o(1,1)=15, o(1,2)=10, o(2,1)=13 and o(2,2)=12.
                ReadStatistics(o, p, o1, o2, False)
                Temp = StringTable.GetString(1197588)
                Temp2 = StringTable.GetString(623777)
                ' _maxWidth and _lineCount are used as indexes into _dataRows for the values
                ' passed to ShowPlotForm, so each case must keep its pair of adjacent
                ' indexes.
                _maxWidth = 273
                _lineCount = _maxWidth + 1

            Case 1
                FillCombinedTable(o, p, o1, o2, False)
                Temp = StringTable.GetString(1197641)
                Temp2 = StringTable.GetString(220365)
                _maxWidth = 277
                _lineCount = _maxWidth + 1

        End Select

        p2Label = StringTable.GetString(143841)
        pTitle = StringTable.GetString(1197704)

        Dim x(2, 2) As Double
        Dim r(2) As String
        Dim RH(2) As String

        r(1) = _calcState.RowLabel1
        r(2) = _calcState.RowLabel2
        RH(1) = _calcState.ColLabel1
        RH(2) = _calcState.ColLabel2
        ' Arrays are used from index 1, so row and column 0 of x, r and RH stay empty. The CType
        ' calls need numeric entries in o, which the l = False path provides.
        x(1, 1) = CType(o(1, 1), Double)
        x(1, 2) = CType(o(1, 2), Double)
        x(2, 1) = CType(o(2, 1), Double)
        x(2, 2) = CType(o(2, 2), Double)

        'if correlation, add effect size string to the hypothesis test title
        Dim esString As String = ""
        If _dataRows(276).ParagraphValues(0) = 1 Then
            esString = _document.Ptt.Line2b
        End If

        ' WriteInteractionPlot fills Z, which is then passed to ShowPlotForm, so the two calls
        ' must stay in this order.
        Call ReportWriter4.WriteInteractionPlot(2, 2, x, r, RH, p2Label, Temp2, pTitle, Temp, esString, Z)

        Call ReportWriter4.ShowPlotForm(Enums._FormType.TwoProportionsCorrelated, ReportWriter4.FormOption.None, 4, Z, _startIndex, _codes, _dataRows(_maxWidth).ParagraphValues(0), CInt(_dataRows(_lineCount).ParagraphValues(0)), _panel, _isEnabled)

    End Sub

    Private Sub WriteStatistics(ByRef x(,) As Object)

        ' -1.7E+308 marks an unset cell. If any of the four cells is unset, the totals keep
        ' whatever values they already had.
        If _calcState.sampleSx1 <> CType(-1.7E+308, Double) And _calcState.sampleSx2 <> CType(-1.7E+308, Double) And _
            _calcState.sampleNx1 <> CType(-1.7E+308, Double) And _calcState.sampleNx2 <> CType(-1.7E+308, Double) Then
            ' R1 and R2 are row totals and N1 and N2 are column totals. With Sx1=10, Sx2=5, Nx1=3
            ' and Nx2=7, this gives R1=15, R2=10, N1=13, N2=12 and N=25.
            _calcState.sampleR1 = _calcState.sampleSx1 + _calcState.sampleSx2
            _calcState.sampleR2 = _calcState.sampleNx1 + _calcState.sampleNx2
            _calcState.sampleN1 = _calcState.sampleSx1 + _calcState.sampleNx1
            _calcState.sampleN2 = _calcState.sampleSx2 + _calcState.sampleNx2
            _calcState.sampleN = _calcState.sampleR1 + _calcState.sampleR2
        End If

        'always calculate the proportions for the output array
        If _calcState.sampleN > 0 Then
            _calcState.sampleP1 = _calcState.sampleR1 / _calcState.sampleN
            _calcState.sampleP2 = _calcState.sampleN1 / _calcState.sampleN
        End If

        ' x must allow indexes up to (3,3). Row 3 and column 3 hold the margins, and x(3,3) holds
        ' the grand total.
        x(1, 1) = ValueFormatter.FormatValue(_calcState.sampleSx1, _calcState.SigDigits)
        x(1, 2) = ValueFormatter.FormatValue(_calcState.sampleSx2, _calcState.SigDigits)
        x(1, 3) = ValueFormatter.FormatValue(_calcState.sampleR1, _calcState.SigDigits)

        x(2, 1) = ValueFormatter.FormatValue(_calcState.sampleNx1, _calcState.SigDigits)
        x(2, 2) = ValueFormatter.FormatValue(_calcState.sampleNx2, _calcState.SigDigits)
        x(2, 3) = ValueFormatter.FormatValue(_calcState.sampleR2, _calcState.SigDigits)

        x(3, 1) = ValueFormatter.FormatValue(_calcState.sampleN1, _calcState.SigDigits)
        x(3, 2) = ValueFormatter.FormatValue(_calcState.sampleN2, _calcState.SigDigits)
        x(3, 3) = ValueFormatter.FormatValue(_calcState.sampleN, _calcState.SigDigits)

    End Sub

    Private Sub ReadStatistics(ByRef o(,) As Object, ByRef p As Object, _
                        ByRef o1() As Object, ByRef o2() As Object, _
                        Optional ByVal l As Boolean = True)
        ' When l is True, all outputs are formatted text with SigDigits. Otherwise they are raw
        ' numbers, where o is recomputed from the cells and o1, o2 and p are copied from the
        ' stored totals.
        If l Then
            o(1, 1) = ValueFormatter.FormatValue(_calcState.sampleSx1, _calcState.SigDigits)
            o(1, 2) = ValueFormatter.FormatValue(_calcState.sampleSx2, _calcState.SigDigits)
            o(2, 1) = ValueFormatter.FormatValue(_calcState.sampleNx1, _calcState.SigDigits)
            o(2, 2) = ValueFormatter.FormatValue(_calcState.sampleNx2, _calcState.SigDigits)

            o1(1) = ValueFormatter.FormatValue(_calcState.sampleR1, _calcState.SigDigits)
            o1(2) = ValueFormatter.FormatValue(_calcState.sampleR2, _calcState.SigDigits)

            o2(1) = ValueFormatter.FormatValue(_calcState.sampleN1, _calcState.SigDigits)
            o2(2) = ValueFormatter.FormatValue(_calcState.sampleN2, _calcState.SigDigits)
            p = ValueFormatter.FormatValue(_calcState.sampleN, _calcState.SigDigits)
        Else
            o(1, 1) = _calcState.sampleSx1 + _calcState.sampleSx2
            o(1, 2) = _calcState.sampleNx1 + _calcState.sampleNx2
            o(2, 1) = _calcState.sampleSx1 + _calcState.sampleNx1
            o(2, 2) = _calcState.sampleSx2 + _calcState.sampleNx2

            o1(1) = _calcState.sampleR1
            o1(2) = _calcState.sampleR2

            o2(1) = _calcState.sampleN1
            o2(2) = _calcState.sampleN2
            p = _calcState.sampleN
        End If
    End Sub

#End Region
End Class
End Namespace
