' Builds the X-bar report by appending notes to the panel's notes box and writing picture sections
' through ReportPrinter. _pageIndex picks the layout: page 1 adds row notes for each subgroup
' through PopulateReport, and page 2 writes a whole-chart picture and then a picture section and
' exception rows for each subgroup. Fields such as _inputPath, _outputPath, _currentPass and
' ColumnIndex are set just before the calls that follow them.
Namespace Reporting
    Partial Friend NotInheritable Class XbarChartBuilder

        Private _panelForm As FENBEFEN.PanelFrm
        Private _heType As ReportTypes.HeType
        Private _pageIndex As Integer
        Private _sectionSuffix As String
        Private _currentPass As Integer
        ''' <summary>
        ''' Upper bound of the subgroup loop in BuildReport, which starts at 1; at zero or below the
        ''' loop never runs and only the opening notes, the page-2 chart and the final slot
        ''' reservation happen.
        ''' </summary>
        Private SubgroupTotal As Integer
        Private _chartParams As ChartTypes.QCXbarParmsType
        Private _inputPath As String
        Private _outputPath As String
        Private _noteTexts() As String
        Private _rulerCount2 As Integer
        ''' <summary>
        ''' Used as the loop variable of BuildReport, so it keeps a value after the loop ends
        ''' (SubgroupTotal + 1 when the loop completes).
        ''' </summary>
        Private ColumnIndex As Integer
        Private _emitRowNotes As Integer
        Private _emitSectionNotes As Integer
        Private _sectionTotal As Integer
        Private _labelNamesA() As String
        Private _labelNamesB() As String

#Region " Methods used in Reports and plots. "

        Private Sub BuildReport()
            ReportSettings.PageLayout.PageBreakFlag = 0
            Dim sectionNames() As String

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _noteTexts(33))

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _noteTexts(46))

            ' Page 2 draws the whole-chart plots before the per-subgroup loop, and _currentPass is
            ' set to 1 before each drawing call.
            If _pageIndex = 2 Then
                If _chartParams.ShowXBARplot <> 0 Then
                    _currentPass = 1
                    BuildPlotData()
                End If

                If _chartParams.ShowRplot <> 0 Then
                    _currentPass = 1
                    DrawControlChart()
                End If

                _currentPass = 1

                ' _plotFlags(1) is also passed as the section count, so the whole-chart picture
                ' section is written only when it is positive.
                If _plotFlags(1) > 0 Then
                    NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _noteTexts(138))

                    _heType.PictureSizeFlag = 1

                    ' With InputType 1 the title joins the first and last chart rows with two
                    ' table strings, and a nonzero RowKeepMethod also appends _sectionSuffix; any
                    ' other input type uses the suffix alone.
                    If _chartParams.InputType = 1 Then
                        If _chartParams.CalcRows.RowKeepMethod = 0 Then
                            _outputPath = StringTable.GetString(987166) & _chartParams.ChartRows.First & StringTable.GetString(920361) & _chartParams.ChartRows.Last
                        Else
                            _outputPath = StringTable.GetString(987166) & _chartParams.ChartRows.First & StringTable.GetString(920361) & _chartParams.ChartRows.Last & _sectionSuffix
                        End If
                    Else
                        _outputPath = _sectionSuffix
                    End If

                    _heType.FirstSectionTitle = 1

                    ReportPrinter.WritePictureSection(_plotFlags(1), _noteTexts(129) & _outputPath, 129, 130, 7, _labelNamesA, _rulerCount2, _noteTexts, _rulers, _sectionList, _heType)

                End If
            End If

            ' rFirst and RLast are indexed by ColumnIndex, so they must cover every index from 1
            ' to SubgroupTotal.
            For ColumnIndex = 1 To SubgroupTotal
                If _pageIndex = 1 Then
                    If _chartParams.InputType = 1 Then
                        If _chartParams.CalcRows.RowKeepMethod = 0 Then
                            _inputPath = StringTable.GetString(987166) & _chartParams.CalcRows.rFirst(ColumnIndex) & StringTable.GetString(920361) & _chartParams.CalcRows.RLast(ColumnIndex)
                        Else
                            _inputPath = StringTable.GetString(987166) & _chartParams.CalcRows.rFirst(ColumnIndex) & StringTable.GetString(920361) & _chartParams.CalcRows.RLast(ColumnIndex) & _sectionSuffix
                        End If
                    ElseIf _chartParams.StageType = 1 Then
                        ' With StageType 1 the subgroup number is appended, so the third subgroup
                        ' ends with a table string followed by "3".
                        _inputPath = _sectionSuffix & StringTable.GetString(920774) & ColumnIndex
                    Else
                        _inputPath = _sectionSuffix
                    End If

                    If _emitRowNotes <> 0 Then Call PopulateReport()
                End If

                ' Set in every iteration, on page 1 as well, after any row notes are written.
                _currentPass = 2

                If _pageIndex = 2 Then
                    If _chartParams.InputType = 1 Then
                        If _chartParams.CalcRows.RowKeepMethod = 0 Then
                            _inputPath = StringTable.GetString(987166) & _chartParams.CalcRows.rFirst(ColumnIndex) & StringTable.GetString(920361) & _chartParams.CalcRows.RLast(ColumnIndex)
                        Else
                            _inputPath = StringTable.GetString(987166) & _chartParams.CalcRows.rFirst(ColumnIndex) & StringTable.GetString(920361) & _chartParams.CalcRows.RLast(ColumnIndex) & _sectionSuffix
                        End If
                    ElseIf _chartParams.StageType = 1 Then
                        _inputPath = _sectionSuffix & StringTable.GetString(920774) & ColumnIndex
                    Else
                        _inputPath = _sectionSuffix
                    End If

                    If _plotFlags(2) > 0 Then
                        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _noteTexts(138))

                        _heType.PictureSizeFlag = 1

                        ' Gives elements 0 and 1; only element 1 is filled, matching the count of
                        ' 1 passed below.
                        ReDim sectionNames(1)

                        ' Only the first _plotFlags(2) subgroups get a picture; with _plotFlags(2)
                        ' = 2 and four subgroups, only subgroups 1 and 2 are written.
                        If _plotFlags(2) >= ColumnIndex Then
                            sectionNames(1) = _labelNamesB(ColumnIndex)

                            _heType.FirstSectionTitle = 1

                            ReportPrinter.WritePictureSection(1, _noteTexts(131) & _inputPath, 131, 132, 7, sectionNames, _rulerCount2, _noteTexts, _rulers, _sectionList, _heType)

                        End If
                    End If

                    If _emitSectionNotes <> 0 Then Call WriteExceptionRows()
                End If

            Next

            ' Runs once after the loop on both pages, reserving slots for _sectionTotal sections.
            ReportPrinter.ReserveSectionSlots(_sectionTotal, _rulerCount2, _sectionList, _noteTexts)

        End Sub

#End Region

    End Class
End Namespace
