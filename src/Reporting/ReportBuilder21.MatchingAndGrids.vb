' Builds the report header and two box-plot views for a comparison group, and tests whether a row
' meets a selection criterion when the group is formed. The two matching functions share one
' layout: a presence test, a label test (against a label list or against a lookup column) and an
' inclusive range test. They keep working values in class fields (_minValue, _averageValue,
' _maxValue, _secondaryValue and the loop counter _recordCount), so each call overwrites them.
' Each plot routine fills a 1-based matrix and its titles, calls WriteInteractionPlot to fill
' _boxPlotData, and then passes that data to ShowPlotForm. The two text functions cut long strings
' to a maximum length and add a string-table marker.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend Class ReportBuilder21

#Region "Variable Declarations"

#End Region

#Region "Start of Sections"

    ''' <summary>
    ''' Ruler 1 sets the tab stops and becomes the title ruler before the title block is written,
    ''' and the output width is RowCount2 + 5 (for example, 60 gives 65).
    ''' </summary>
    Private Sub FillReportHeader()

        ReportPrinter.ApplyTabStops(_rulers(1), Sheet)

        Sheet.TitleRuler = _rulers(1)

        ReportSettings.PageLayout.OutputWidth = RowCount2 + 5

        ReportPrinter.WriteTitleBlock(Sheet)

        ' Switching to ruler 13 only after WriteTitleBlock keeps the title laid out on ruler 1,
        ' while the lines below use ruler 13.
        ReportPrinter.ApplyTabStops(_rulers(13), Sheet)

        ' RowValues is used from index 1, so index 0 stays unset; the second cell is the current
        ' record's name followed by a string-table suffix.
        ReDim RowValues(2)

        RowValues(1) = StringTable.GetString(1290107)
        RowValues(2) = CurrentRecord.Name & StringTable.GetString(1290542)

        ' Formatting 1,1 stays on for the heading, the blank line and the two-cell line, and is
        ' reset to 0,0 only after all three are written.
        ReportPrinter.ApplyFormatting(Sheet, 1, 1)

        ReportPrinter.WriteCells(StringTable.GetString(1295163), 0, Sheet)


        ReportPrinter.WriteBlankLine(Sheet)

        ReportPrinter.WriteCells(RowValues(1), 0, RowValues(2), 0, Sheet)

        ReportPrinter.ApplyFormatting(Sheet, 0, 0)

        IsBlockStart = 1

    End Sub

#End Region

#Region "Comp Sales Loop, Real Estate Portion"
    ''' <summary>
    ''' Returns 1 if the row meets the criterion chosen by criteriaType, otherwise 0: type 0 tests
    ''' that the attribute's value is present, type 1 tests the key cell against labels, and any
    ''' other type tests the row against ranges. A match never stops a loop, so a later miss cannot
    ''' clear an earlier hit.
    ''' </summary>
    Private Function MatchesCriteria(ByRef row As Integer, ByRef criteriaType As Integer, ByRef values() As Object, ByRef attribute As ModelTypes.AttributeInfo, ByRef criteriaText As String, ByRef rangeCount As Integer, ByRef textRanges(,) As String, ByRef numericRanges(,) As Double, ByRef labelText As String, ByRef labelCount As Integer, ByRef labels(,) As String, ByRef labelValues(,) As Double, ByRef useLookup As Integer, ByRef keyAttribute As ModelTypes.AttributeInfo, ByRef lookupAttribute As ModelTypes.AttributeInfo) As Integer

        Dim cellText As Object
        Dim lookupText As Object
        Dim matched As Integer = 0

        'CALCULATE VALUES WITHIN COMPARISON GROUP WITH THE BASELINE

        Select Case criteriaType
            Case 0
                ' A missing value reads as -1.7E+308, or as empty text (the variable is read as
                ' text or number).
                If Not IsNumeric(values(attribute.VarNo)) Then
                    ' For example, the text "ABC" gives 1 and empty text gives 0, while the number
                    ' 12.5 gives 1.
                    If CStr(values(attribute.VarNo)) <> "" Then matched = 1
                ElseIf values(attribute.VarNo) <> -1.7E+308 Then
                    matched = 1
                End If
            Case 1
                If useLookup = 0 Then
                    _minValue.VarNo = keyAttribute.VarNo
                    _minValue.Row = row
                    _minValue.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
                    ' Upper-casing and trimming make the comparison ignore case and padding, so "
                    ' abc " matches a label stored as "ABC"; labels that are not upper-case and
                    ' trimmed never match.
                    cellText = UCase(Trim(CStr(CellWriter.GetCellValue(_minValue))))
                    For _recordCount = 1 To labelCount
                        If cellText = labels(1, _recordCount) Then
                            matched = 1
                        End If
                    Next
                Else
                    _minValue.VarNo = keyAttribute.VarNo
                    _minValue.Row = row
                    _minValue.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
                    cellText = UCase(Trim(CStr(CellWriter.GetCellValue(_minValue))))
                    ' In lookup mode the key cell is compared with rows 1 to _cellStyle of the
                    ' lookup attribute's column, after the same upper-casing and trimming.
                    _averageValue.VarNo = lookupAttribute.VarNo
                    _averageValue.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
                    For _recordCount = 1 To _cellStyle
                        _averageValue.Row = _recordCount
                        lookupText = UCase(Trim(CStr(CellWriter.GetCellValue(_averageValue))))
                        If cellText = lookupText Then
                            matched = 1
                        End If
                    Next
                End If
            Case Else
                ' When a range's numeric lower bound is -1.7E+308, the text bounds are used
                ' instead, and Option Strict Off lets them compare as numbers. Both bounds are
                ' inclusive, so text bounds "10" and "20" match rows 10 through 20.
                For _recordCount = 1 To rangeCount

                    If numericRanges(1, _recordCount) = -1.7E+308 Then

                        If row >= textRanges(1, _recordCount) And row <= textRanges(2, _recordCount) Then
                            matched = 1
                        End If
                    Else
                        If row <> -1.7E+308 Then
                            If row >= numericRanges(1, _recordCount) And row <= numericRanges(2, _recordCount) Then
                                matched = 1
                            End If
                        End If
                    End If
                Next
        End Select

        MatchesCriteria = matched

    End Function

    ''' <summary>
    ''' Works like MatchesCriteria, but the type codes move up by one: type 0 returns 0, type 1 is a
    ''' numeric presence test, and type 2 is the label test. On a label match it also writes the
    ''' matched text to orderData(orderIndex).OrderLabel and to _rowLabels.
    ''' </summary>
    Private Function MatchAndLabelOrder(ByRef row As Integer, ByRef criteriaType As Integer, ByRef values() As Object, ByRef attribute As ModelTypes.AttributeInfo, ByRef criteriaText As String, ByRef rangeCount As Integer, ByRef textRanges(,) As String, ByRef numericRanges(,) As Double, ByRef labelText As String, ByRef labelCount As Integer, ByRef labels(,) As String, ByRef labelValues(,) As Double, ByRef useLookup As Integer, ByRef keyAttribute As ModelTypes.AttributeInfo, ByRef lookupAttribute As ModelTypes.AttributeInfo, ByRef orderIndex As Integer, ByRef orderData() As ModelTypes.CompDataType2) As Integer

        'CALCULATE VALUES WITHIN COMPARISON GROUP WITHOUT THE BASELINE


        Dim lookupText As Object, cellText As Object
        Dim matched As Integer = 0
        Select Case criteriaType
            Case 0

            Case 1
                ' Unlike MatchesCriteria, there is no empty-text check here; the value is compared
                ' straight with -1.7E+308.
                If values(attribute.VarNo) <> -1.7E+308 Then
                    matched = 1
                End If

            Case 2
                _maxValue.VarNo = keyAttribute.VarNo
                _maxValue.Row = row
                _maxValue.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
                ' The key cell is read once, before the branch, and both the label-list search and
                ' the lookup search compare against it.
                cellText = UCase(Trim(CStr(CellWriter.GetCellValue(_maxValue))))
                If useLookup = 0 Then
                    For _recordCount = 1 To labelCount
                        If cellText = labels(1, _recordCount) Then
                            matched = 1
                            ' Exit For makes the first matching label decide which _rowLabels slot
                            ' gets the upper-cased text.
                            orderData(orderIndex).OrderLabel = CStr(cellText)
                            _rowLabels(_recordCount) = CStr(cellText)
                            Exit For
                        End If
                    Next
                Else
                    _secondaryValue.VarNo = lookupAttribute.VarNo
                    _secondaryValue.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
                    ' Here the _rowLabels slot is the lookup row number, from 1 to _spanIndex, not
                    ' a position in the label list.
                    For _recordCount = 1 To _spanIndex
                        _secondaryValue.Row = _recordCount
                        lookupText = UCase(Trim(CStr(CellWriter.GetCellValue(_secondaryValue))))
                        If cellText = lookupText Then
                            matched = 1
                            orderData(orderIndex).OrderLabel = CStr(cellText)
                            _rowLabels(_recordCount) = CStr(cellText)
                            Exit For
                        End If
                    Next
                End If

            Case Else

                ' The same inclusive range test as in MatchesCriteria; any matching range gives 1.
                For _recordCount = 1 To rangeCount

                    If numericRanges(1, _recordCount) = -1.7E+308 Then
                        If row >= textRanges(1, _recordCount) And row <= textRanges(2, _recordCount) Then
                            matched = 1
                        End If
                    Else
                        If row <> -1.7E+308 Then
                            If row >= numericRanges(1, _recordCount) And row <= numericRanges(2, _recordCount) Then
                                matched = 1
                            End If
                        End If
                    End If
                Next
        End Select


        MatchAndLabelOrder = matched

    End Function

#End Region

#Region "String Manipulation"
    ''' <summary>
    ''' Keeps the last maxLength characters and puts the marker string in front; for example,
    ''' "ABCDEFGH" with 3 gives the marker followed by "FGH". Text of exactly maxLength characters
    ''' is returned unchanged, and the result can be longer than maxLength by the marker's length.
    ''' </summary>
    Public Function ElideStart(ByRef text As String, ByRef maxLength As Integer) As String

        'Get Right Characters if its greater the length of the string.
        If Len(text) > maxLength Then
            ElideStart = StringTable.GetString(554107) & Right(text, maxLength)
        Else
            ElideStart = text
        End If
    End Function
    ''' <summary>
    ''' Keeps the first maxLength characters and adds the marker at the end; for example, "ABCDEFGH"
    ''' with 3 gives "ABC" followed by the marker.
    ''' </summary>
    Public Function ElideEnd(ByRef text As String, ByRef maxLength As Integer) As String

        'Get Left Characters if its greater the length of the string.
        If Len(text) > maxLength Then
            ElideEnd = Left(text, maxLength) + StringTable.GetString(554107)
        Else
            ElideEnd = text
        End If
    End Function
    ''' <summary>
    ''' If shorten is 0 the text is returned as it is; direction 0 keeps the end of the text, and
    ''' any other value keeps the start.
    ''' </summary>
    Public Function ElideText(ByRef text As String, ByRef maxLength As Integer, ByRef shorten As Integer, ByRef direction As Integer) As String

        'Modifies text to the right characters for the appropriate case

        If shorten = 0 Then
            ElideText = text
        Else
            If direction = 0 Then
                ElideText = ElideStart(text, maxLength)
            Else
                ElideText = ElideEnd(text, maxLength)
            End If
        End If

    End Function

#End Region

#Region "Boxplot for Adjusted Column Total Value"
    ''' <summary>
    ''' Plots every adjustment for every item in the comparison group: row r is the item at
    ''' ItemIndexes(r), column c is its Adj(c), and each column is labelled with the name of an
    ''' adjustment rule. _plotCount is the number of cells, so 4 items and 3 adjustments give 12.
    ''' </summary>
    Private Sub ShowAdjustmentGrid()

        Dim celltitlesstr() As String
        Dim cellrowlabelsstr() As String
        Dim plotData(,) As Double
        Dim ctitle, seriescstr, seriesrstr, xcol, yrow As String

        'Number of stacked boxplots in chart
        _plotCount = _tableCompCount * ColumnBase

        seriescstr = StringTable.GetString(1295276)

        seriesrstr = StringTable.GetString(1295315)

        xcol = StringTable.GetString(1295350)

        ' With more than one label, the axis title is a string-table prefix plus the label of
        ' DataTypes(LabelIndex); otherwise a fixed string is used. InitializeSectionLayout and
        ' ShowSalesGrid use the same pattern.
        If LabelCount > 1 Then
            yrow = StringTable.GetString(1295369) & DataTypes(LabelIndex).Label(0)
        Else
            yrow = StringTable.GetString(754038)
        End If

        ctitle = ""

        '-------------------------------------------------------
        'DEFINE THE DATA
        '------------------------------------------------------

        ReDim plotData(_tableCompCount, ColumnBase)
        ' The matrix and title arrays are filled from index 1; index 0 is not used.
        For RowIndex = 1 To _tableCompCount
            For RecordIndex = 1 To ColumnBase
                plotData(RowIndex, RecordIndex) = Items(ItemIndexes(RowIndex)).Adj(RecordIndex)
            Next RecordIndex
        Next RowIndex

        ReDim celltitlesstr(_tableCompCount)
        For RowIndex = 1 To _tableCompCount
            celltitlesstr(RowIndex) = Items(ItemIndexes(RowIndex)).Label(0)
        Next

        ReDim cellrowlabelsstr(ColumnBase)

        For RecordIndex = 1 To ColumnBase
            cellrowlabelsstr(RecordIndex) = _adjustmentRules(RecordIndex).Name
        Next

        ' These two fields are set just before use as indexes into _sectionItems, and the first
        ' value of each chosen entry is passed to ShowPlotForm.
        _pageNumber = 340
        _dataSetCount = 341

        ' WriteInteractionPlot fills _boxPlotData, and ShowPlotForm reads it next together with
        ' _stepCount and _itemLabels, so the two calls must stay in this order.
        ReportWriter4.WriteInteractionPlot(_tableCompCount, ColumnBase, plotData, celltitlesstr, cellrowlabelsstr, seriescstr, seriesrstr, xcol, yrow, ctitle, _boxPlotData)

        '------------------------------------------
        Call ReportWriter4.ShowPlotForm(FENBEFEN.Enums._FormType.BoxPlotSpread, 0, _plotCount, _boxPlotData, _stepCount, _itemLabels, _sectionItems(_pageNumber).Values(0), _sectionItems(_dataSetCount).Values(0), _panelForm, _isDirty)

    End Sub

    ''' <summary>
    ''' Does nothing unless _stepCount is positive. It sets the sheet's picture and first-title
    ''' flags, builds the shared FooterLine with the same label rule as the plots, and passes it,
    ''' with the rulers and section list, to WritePictureSection.
    ''' </summary>
    Private Sub InitializeSectionLayout()

        If _stepCount > 0 Then

            Sheet.PictureSizeFlag = 1
            Sheet.FirstSectionTitle = 1

            If LabelCount > 1 Then
                FooterLine = StringTable.GetString(1295369) & DataTypes(LabelIndex).Label(0)
            Else
                FooterLine = StringTable.GetString(754038)
            End If

            ReportPrinter.WritePictureSection(_stepCount, FooterLine, "", "", 1, 2, 14, _itemLabels, _countLimit, _headerNames, _rulers, _sectionList, Sheet)

        End If
    End Sub

#End Region

#Region "Boxplot for Time Adjusted Unit Sales Price"
    ''' <summary>
    ''' Plots sale prices for the group plus a baseline row, in two columns; _plotCount = (items +
    ''' 1) * 2, so 5 items give 12.
    ''' </summary>
    Private Sub ShowSalesGrid()

        Dim celltitlesstr() As String
        Dim cellrowlabelsstr() As String
        Dim plotData(,) As Double
        Dim xcol, ctitle, seriescstr, seriesrstr, yrow As String

        _plotCount = (_tableCompCount + 1) * 2

        seriescstr = StringTable.GetString(1295468)
        seriesrstr = StringTable.GetString(1295523)

        xcol = ""

        If LabelCount > 1 Then
            yrow = StringTable.GetString(1295534) & DataTypes(LabelIndex).Label(0)
        Else
            yrow = StringTable.GetString(754166)
        End If

        ctitle = ""

        '-------------------------------------------------------
        'DEFINE THE DATA
        '------------------------------------------------------

        ReDim plotData(_tableCompCount + 1, 2)

        ' Row 1 is the baseline, with 0 in the first column and _indicatedValues(_reportMonth + 1)
        ' in the second. Item rows are therefore shifted down by one.
        plotData(1, 1) = 0
        plotData(1, 2) = _indicatedValues(_reportMonth + 1)

        For RowIndex = 2 To _tableCompCount + 1
            ' Because of the shift, row r takes the item at ItemIndexes(r - 1): column 1 is its
            ' sale price and column 2 is its adjusted price at index ColumnBase, the same count
            ' that sets the width of the adjustment grid.
            plotData(RowIndex, 1) = Items(ItemIndexes(RowIndex - 1)).SalePrice
            plotData(RowIndex, 2) = Items(ItemIndexes(RowIndex - 1)).SalePriceAdj(ColumnBase)
        Next RowIndex

        ReDim celltitlesstr(_tableCompCount + 1)
        ' The baseline row's title is the label of DataTypes(LabelIndex), matching the value
        ' placed in plotData row 1.
        celltitlesstr(1) = DataTypes(LabelIndex).Label(0)
        For RowIndex = 2 To _tableCompCount + 1
            celltitlesstr(RowIndex) = Items(ItemIndexes(RowIndex - 1)).Label(0)
        Next

        ReDim cellrowlabelsstr(2)
        cellrowlabelsstr(1) = StringTable.GetString(750500)
        cellrowlabelsstr(2) = StringTable.GetString(1295621)

        ' These fields select the _sectionItems entries for this plot, and the call below uses
        ' _cycleCount and _itemNotes where the adjustment plot uses _stepCount and _itemLabels.
        _selectionStart = 343
        _startOffset = 344

        ReportWriter4.WriteInteractionPlot(_tableCompCount + 1, 2, plotData, celltitlesstr, cellrowlabelsstr, seriescstr, seriesrstr, xcol, yrow, ctitle, _boxPlotData)

        Call ReportWriter4.ShowPlotForm(FENBEFEN.Enums._FormType.BoxPlotSpread, 0, _plotCount, _boxPlotData, _cycleCount, _itemNotes, _sectionItems(_selectionStart).Values(0), _sectionItems(_startOffset).Values(0), _panelForm, _isDirty)

    End Sub

#End Region


End Class
End Namespace
