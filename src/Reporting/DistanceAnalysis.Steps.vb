Namespace Reporting
Partial Friend NotInheritable Class DistanceAnalysis

    ''' <summary>The plots of the run (metafile names), which WritePlots places in the report.</summary>
    Private _plotCount As Integer, _plotNames() As String

    ''' <summary>The rulers the report's tables use (slots 1 to 10).</summary>
    Private Sub FillRulerSections()
        ReportPrinter.SetStandardRulers(_rulers, 10)
    End Sub

    ''' <summary>The report's title; no plots yet.</summary>
    Private Sub WriteHeader()
        _heWriter.Ptt.Title = _messages(1)
        _heWriter.Ptt.Line1a = ""
        _heWriter.Ptt.Line1b = ""
        ReportSettings.PageLayout.PageBreakFlag = 0
        _plotCount = 0
        ReDim _plotNames(0)
    End Sub

    ''' <summary>Header of the dimension table that BuildPrimaryTable writes (section 2).</summary>
    Private Sub BuildPrimaryHeader()
        _heWriter.TitleRuler = _rulers(6)
        ReportPrinter.WriteTitleBlock(_heWriter)
        ReportPrinter.ApplyTabStops(_rulers(1), _heWriter)
        ReportPrinter.ApplyFormatting(_heWriter, 1, 1)
        ReportPrinter.WriteSectionTitle(_messages(2), 0, _heWriter)
        ReportPrinter.ApplyTabStops(_rulers(3), _heWriter)
        ReportPrinter.WriteRow(_messages(16), 0, "Eigenvalue", 0, "Percent", 0, "Cumulative Percent", 0, "", 0, _heWriter)
        ReportPrinter.ApplyFormatting(_heWriter, 0, 0)
    End Sub

    ''' <summary>
    ''' The map of the items on the first two dimensions (on the first alone, against the item
    ''' number, when only one is kept), with the plot settings of rows _plotItemIndex and _editItemIndex.
    ''' </summary>
    Private Sub ClusterContent()
        Dim x(_itemCount) As Double, y(_itemCount) As Double
        Dim twoDimensions As Boolean = _coordinates.GetUpperBound(0) >= 2 AndAlso _writeCount <> 1
        For _rowCursor = 1 To _itemCount
            x(_rowCursor) = _coordinates(1, _rowCursor)
            y(_rowCursor) = If(twoDimensions, _coordinates(2, _rowCursor), _rowCursor)
        Next _rowCursor
        WriteScatter(_itemCount, x, y, _labels, _messages(16) & "1", If(twoDimensions, _messages(16) & "2", ""), _messages(15))
    End Sub

    ''' <summary>
    ''' The fit of the scaling: each pair's fitted distance against its input distance, with the
    ''' plot settings of rows _plotItemIndex and _editItemIndex.
    ''' </summary>
    Private Sub CheckPrintX()
        Dim pairs As Integer = _itemCount * (_itemCount - 1) \ 2
        Dim x(pairs) As Double, y(pairs) As Double, names(pairs) As String
        Dim count As Integer = 0
        For _rowCursor = 1 To _itemCount - 1
            For _columnCursor = _rowCursor + 1 To _itemCount
                count += 1
                _pairSource = _pairIndexMatrix(_rowCursor, _columnCursor)
                _pairCounter = _sortOrder(_pairSource)
                x(count) = _pairDistances(_pairCounter)
                y(count) = If(_useColumnMode <> 0, _savedWeights(_pairSource), _expectedDistances(_pairCounter))
                names(count) = _labels(_rowCursor) & "-" & _labels(_columnCursor)
            Next _columnCursor
        Next _rowCursor
        WriteScatter(count, x, y, names, "Distance", "Fitted Distance", _messages(2))
    End Sub

    ''' <summary>Writes one scatter plot of points 1 to count into the run's plots.</summary>
    Private Sub WriteScatter(ByVal count As Integer, ByRef x() As Double, ByRef y() As Double, ByRef names() As String, ByVal xName As String, ByVal yName As String, ByVal title As String)
        Dim sp As ScatterPlots.SpInParmsType
        Dim data(count) As ScatterPlots.PlotArrayType
        If count < 1 Then Exit Sub
        sp.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        sp.EditInteractive = CInt(_fileItems(_editItemIndex).ParagraphValues(0))
        sp.PlotSubType = _fileItems(_plotItemIndex).PlotSubType
        sp.ShowRadiusPct = _fileItems(_plotItemIndex).ShowRadiusPct
        sp.ShowAlpha = _fileItems(_plotItemIndex).ShowAlpha
        sp.ShowNoInt = _fileItems(_plotItemIndex).ShowNoInt
        sp.NumGroups = 1
        ReDim sp.GroupName(1)
        sp.GroupName(1) = title
        sp.Labels.X = xName
        sp.Labels.Y = yName
        sp.Labels.XVar = xName
        sp.Labels.YVar = yName
        sp.Labels.T = title
        sp.OutMsg = title
        sp.Labels.XVarDataType = DataTypes.DataKind.Number
        sp.Labels.YVarDataType = DataTypes.DataKind.Number
        sp.NumRows = count
        For row As Integer = 1 To count
            With data(row)
                .X = x(row)
                .Y = y(row)
                .Text = names(row)
                .Group = 1
                .W = 1.0#
                .F = 1.0#
            End With
        Next row
        PlotWriter2.WritePlot(sp, data, _plotCount, _plotNames, _fileItems(_plotItemIndex).ParagraphValues(0), _panel)
    End Sub

    ''' <summary>Places the plots drawn so far in the report.</summary>
    Private Sub WritePlots()
        If _plotCount <= 0 Then Exit Sub
        _heWriter.FirstSectionTitle = 1
        ReportPrinter.WritePictureSection(_plotCount, _messages(15), 4, 4, 1, _plotNames, _sectionIndex, _messages, _rulers, _sectionList, _heWriter)
        _plotCount = 0
        ReDim _plotNames(0)
    End Sub

    ''' <summary>The run's counts under the report: items and pairs of distances.</summary>
    Private Sub WriteFootnotes()
        ReportPrinter.WriteCells("N", 0, _itemCount, 0, "Pairs", 0, _itemCount * (_itemCount - 1) \ 2, 0, _heWriter)
        ReportPrinter.WriteBlankLine(_heWriter)
    End Sub

    ''' <summary>Closes the report's sections.</summary>
    Private Sub FinishReport()
        ReportPrinter.WriteSectionBreaks(_heWriter)
    End Sub

End Class
End Namespace
