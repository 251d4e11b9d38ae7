' Writes two report pages into the shared _document through ReportPrinter: a table with one row
' per model term, and a summary page that joins every coefficient into one line of text. Both walk
' term positions from Results.Mdl.NoInt to Results.NAX and map each position through Results.i to
' the term index that is used for every lookup in Results.Mat. They share the class fields
' LinesOnPage, _reportHeader, _rowIndex and RowIndex. The title is also appended to the notes
' panel.
Namespace Reporting

    Partial Friend NotInheritable Class ReportBuilder22

        ''' <summary>
        ''' modelKind chooses where the standard error, t and p columns come from: 0 reads
        ''' Results.Mat and 1 reads AlternateResults.Mat. Beta and StdBeta always come from
        ''' Results.Mat.
        ''' </summary>
        Private Sub BuildReportPage(ByVal modelKind As Integer)
#Region "Dimensions"

            Dim columnFormats() As Integer
            Dim spacing() As Double
            Dim ruler As ReportTypes.RulerType
            Dim title As String
#End Region

            Select Case modelKind
                Case 0
                    title = StringTable.GetString(1246936)
                Case 1
                    title = StringTable.GetString(1247045)
            End Select
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, title)

            ' Width is 8 plus ColumnOffset, and 2 more when the first value of control item 242 is
            ' non-zero. For example, ColumnOffset 1 gives 9, or 11 with the extra 2.
            ReportSettings.PageLayout.OutputWidth = 8 + ColumnOffset
            If _controlItems(242).Values(0) <> 0 Then ReportSettings.PageLayout.OutputWidth += 2
            LinesOnPage = 0
            Results.df = Results.DFe
            ReportPrinter.AddSectionEntry(145, 13, _sectionCount, _sections)
            ' Cleared here because BuildSummaryPage builds its text line in this same field.
            _reportHeader = ""

            _document.FirstSectionTitle = 1
            ' Both arrays have nine entries that line up by index. Entry 0 is a zero placeholder,
            ' and entries 1 to 8 line up with the _rowValues slots. The Fmt indexes used for the
            ' row cells (1, 10, 2, 12, 8) match the FmtV indexes at columns 2 to 6.
            columnFormats = New Integer() {0, Results.FmtV(0), Results.FmtV(1), Results.FmtV(10), Results.FmtV(2), Results.FmtV(12), Results.FmtV(8), Results.FmtV(0), Results.FmtV(8)}
            spacing = New Double() {0, 0.5, 1.8, 0.9, 0.9, 0.8, 0.7, 0.6, 0.7}
            ReportPrinter.BuildRulerFromSpacing(ruler, BlankSpan, spacing, columnFormats)

            For RowIndex = Results.Mdl.NoInt To Results.NAX
                _rowIndex = Results.i(RowIndex)
                ' The header block is written only when LinesOnPage is 0, which happens on the
                ' first row and again after each section break.
                If LinesOnPage = 0 Then
                    _document.TitleRuler = _rulers(2)
                    Call ReportPrinter.WriteTitleBlock(_document)

                    ' Ruler 2 is used for the title block and ruler 1 for the section title. The
                    ' ruler built above is applied last, so it is the one in force for the header
                    ' rows and the data rows.
                    Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
                    Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                    Call ReportPrinter.WriteSectionTitle(title, 0, _document)
                    Call ReportPrinter.WriteBlankLine(_document)
                    Call ReportPrinter.ApplyTabStops(ruler, _document)

                    Call ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, StringTable.GetString(128886), 0, StringTable.GetString(1165093), 0, StringTable.GetString(899368), 0, "", 0, StringTable.GetString(800326), 0, _document)
                    Call ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(340974), 0, StringTable.GetString(1165112), 0, StringTable.GetString(899391), 0, StringTable.GetString(799954), 0, StringTable.GetString(1164498), 0, _document)
                    ' The last cell of the third header row starts with Results.AlphaTestsStr.
                    Call ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(899406), 0, StringTable.GetString(899415), 0, StringTable.GetString(821983), 0, StringTable.GetString(899426), 0, StringTable.GetString(799963), 0, (Results.AlphaTestsStr & StringTable.GetString(898819)), 0, _document)
                    Call ReportPrinter.ApplyFormatting(_document, 0, 0)
                End If
                LinesOnPage += 1

                ' A fresh nine-slot array is made for each row. Slots 0 and 8 are left empty, slot
                ' 1 holds the label, slots 2 to 6 hold the formatted statistics, and slot 7 holds
                ' the significance marker.
                _rowValues = New Object(8) {}
                _rowValues(1) = Results.Mdl.XLab(_rowIndex)
                _rowValues(2) = ValueFormatter.FormatValue(Results.Mat.Beta(_rowIndex), Results.Fmt(1))
                _rowValues(4) = ValueFormatter.FormatValue(Results.Mat.StdBeta(_rowIndex), Results.Fmt(2))
                Select Case modelKind
                    Case 0
                        _rowValues(3) = ValueFormatter.FormatValue(Results.Mat.SeBeta(_rowIndex), Results.Fmt(10))
                        _rowValues(5) = ValueFormatter.FormatValue(Results.Mat.TvBeta(_rowIndex), Results.Fmt(12))
                        _rowValues(6) = ValueFormatter.FormatValue(Results.Mat.TpBeta(_rowIndex), Results.Fmt(8))
                        _alphaMarker = ""
                        ' When the t value equals the -1.7E+308 sentinel, the marker stays empty.
                        ' Otherwise a p value of 0.03 with AlphaTests at 0.05 gets the first
                        ' marker and 0.2 gets the second. A p value exactly equal to AlphaTests
                        ' gets the first marker, because the test is <=.
                        If Results.Mat.TvBeta(_rowIndex) <> -1.7E+308 Then
                            If Results.Mat.TpBeta(_rowIndex) <= Results.AlphaTests Then
                                _alphaMarker = StringTable.GetString(199614)
                            Else
                                _alphaMarker = StringTable.GetString(199621)
                            End If
                        End If
                    Case 1
                        _rowValues(3) = ValueFormatter.FormatValue(AlternateResults.Mat.SeBeta(_rowIndex), Results.Fmt(10))
                        _rowValues(5) = ValueFormatter.FormatValue(AlternateResults.Mat.TvBeta(_rowIndex), Results.Fmt(12))
                        _rowValues(6) = ValueFormatter.FormatValue(AlternateResults.Mat.TpBeta(_rowIndex), Results.Fmt(8))
                        _alphaMarker = ""
                        If AlternateResults.Mat.TvBeta(_rowIndex) <> -1.7E+308 Then
                            If AlternateResults.Mat.TpBeta(_rowIndex) <= Results.AlphaTests Then
                                _alphaMarker = StringTable.GetString(199614)
                            Else
                                _alphaMarker = StringTable.GetString(199621)
                            End If
                        End If
                End Select
                _rowValues(7) = _alphaMarker
                Call ReportPrinter.WriteCellRow(7, Results.SkipChars, _rowValues, BlankSpan, _document)

                ' Or evaluates both tests. The last term always closes the section, and resetting
                ' LinesOnPage makes any later row write the header again.
                If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or RowIndex = Results.NAX Then
                    Call ReportPrinter.WriteSectionBreaks(_document)
                    LinesOnPage = 0
                    Call ReportPrinter.InsertPageBreakIfNeeded(_document)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds its own text in _reportHeader and writes it under the title and the label of the
        ''' dependent variable.
        ''' </summary>
        Private Sub BuildSummaryPage()
#Region "Dimensions"

            Dim columnFormats() As Integer
            Dim spacing() As Double
            Dim ruler As ReportTypes.RulerType

#End Region

            Dim title As String = StringTable.GetString(650234)
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, title)

            ' Fixed width 10, with no ColumnOffset added, unlike the term table.
            ReportSettings.PageLayout.OutputWidth = 10
            LinesOnPage = 0
            ReportPrinter.AddSectionEntry(145, 13, _sectionCount, _sections)
            _reportHeader = ""

            _document.FirstSectionTitle = 1
            ' Same nine-column layout as the term table.
            columnFormats = New Integer() {0, Results.FmtV(0), Results.FmtV(1), Results.FmtV(10), Results.FmtV(2), Results.FmtV(12), Results.FmtV(8), Results.FmtV(0), Results.FmtV(8)}
            spacing = New Double() {0, 0.5, 1.8, 0.9, 0.9, 0.8, 0.7, 0.6, 0.7}
            ReportPrinter.BuildRulerFromSpacing(ruler, BlankSpan, spacing, columnFormats)

            For RowIndex = Results.Mdl.NoInt To Results.NAX
                _rowIndex = Results.i(RowIndex)
                ' Term index 0 sets the text to its coefficient alone, with no label, and replaces
                ' anything built so far.
                If _rowIndex = 0 Then
                    _reportHeader = CStr(Results.Mat.Beta(_rowIndex))
                ElseIf Len(_reportHeader) = 0 Then
                    _reportHeader = Results.Mat.Beta(_rowIndex).ToString + StringTable.GetString(1082591) + Results.Mdl.XLab(_rowIndex)
                ElseIf (Results.Mat.Beta(_rowIndex) >= 0.0) Then
                    _reportHeader = _reportHeader + StringTable.GetString(339469) + Results.Mat.Beta(_rowIndex).ToString + StringTable.GetString(1082591) + Results.Mdl.XLab(_rowIndex)
                Else
                    _reportHeader = _reportHeader + StringTable.GetString(1743) + Math.Abs(Results.Mat.Beta(_rowIndex)).ToString + StringTable.GetString(1082591) + Results.Mdl.XLab(_rowIndex)
                End If
            Next

            ' The title is written between ApplyFormatting(1,1) and ApplyFormatting(0,0), the same
            ' pairing used around the table's section title.
            Call ReportPrinter.WriteTitleBlock(_document)
            Call ReportPrinter.ApplyFormatting(_document, 1, 1)
            Call ReportPrinter.WriteCells(title, 0, _document)
            Call ReportPrinter.ApplyFormatting(_document, 0, 0)
            Call ReportPrinter.WriteBlankLine(_document)
            Call ReportPrinter.WriteCells(Results.Mdl.VLab(Results.YPos) & StringTable.GetString(512827), 0, _document)
            Call ReportPrinter.WriteCells(_reportHeader, 0, _document)

            Call ReportPrinter.WriteSectionBreaks(_document)
            ' Cleared after writing so the field is empty for later use.
            _reportHeader = ""

        End Sub

    End Class

End Namespace
