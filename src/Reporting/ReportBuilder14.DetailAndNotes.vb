' Writes two report sections into the shared _document and appends a title for each to the panel's
' notes box. WriteDetailSection writes one table row for each index from 1 to _model.iPD. It
' repeats the title block and both heading rows whenever the page counter _linesOnPage is zero.
' WriteNotesSection builds a signed linear expression from Mat.Beta and XLab over the indices held
' in _model.i, then writes it under a title. Both methods reuse the class fields _rowIndex,
' _linesOnPage, _rulers, _sectionIndex and _sectionLists.
Option Strict Off
Option Explicit On

Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder14

    Private Sub WriteDetailSection()

        'Print report of detailed analysis

        'Set up report notes
        With _panel
            Call NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164936))
        End With

        ' Width grows with the row count, for example 10 rows give 7 + 10 = 17.
        ReportSettings.PageLayout.OutputWidth = 7 + _model.iPD

        'Setup column headings
        _linesOnPage = 0
        Call ReportPrinter.AddSectionEntry(210, 210, _sectionIndex, _sectionLists)

        _document.FirstSectionTitle = 1
        For _rowIndex = 1 To _model.iPD
            ' A zero counter marks a fresh page, so the first row and the first row after each
            ' page break get the title block and headings again.
            If _linesOnPage = 0 Then
                _document.TitleRuler = _rulers(1)
                Call ReportPrinter.WriteTitleBlock(_document)
                Call ProgressReporter.DoEvents()

                Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
                Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(867185), 0, _document)

                ' Seven tab positions, one for each of the seven cells that each WriteRow call
                ' below writes.
                Call ReportPrinter.SetRulerSixTabStops(_rulers(13), 7, 0.5, 1.5, 2.1, 2.6, 3.5, 3.6, 6, 0, 1, 1, 1, 1, 0, 0)
                Call ReportPrinter.ApplyTabStops(_rulers(13), _document)

                Call ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(808561), 0, StringTable.GetString(808561), 0, "", 0, StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, _document)
                Call ReportPrinter.WriteRow(StringTable.GetString(803426), 0, StringTable.GetString(830424), 0, StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(650404), 0, StringTable.GetString(830499), 0, StringTable.GetString(830514), 0, _document)

                Call ReportPrinter.ApplyFormatting(_document, 0, 0)
            End If
            _linesOnPage += 1

            ' ReDim without Preserve clears the array for each row, so cells left unset print
            ' empty instead of carrying over from the previous row, for example cell 7 when Action
            ' is 1 or cell 5 when SSTotal is not positive.
            ReDim _rowValues(7)
            ' The step shown is offset by Intercept, so with Intercept 1 the first row shows 0.
            _rowValues(1) = _rowIndex - _model.Mdl.Intercept
            If _model.PD(_rowIndex).Varin > 0 Then
                _rowValues(6) = _model.Mdl.Terms(_model.PD(_rowIndex).Varin).NameCase
                ' The row whose offset step is zero shows zeros in cells 3 and 4 instead of its PD
                ' counts.
                If _rowIndex - _model.Mdl.Intercept = 0 Then
                    _rowValues(3) = CStr(0)
                    _rowValues(4) = CStr(0)
                Else
                    _rowValues(3) = _model.PD(_rowIndex).NumTerms
                    _rowValues(4) = _model.PD(_rowIndex).MX
                End If
            Else
                ' A non-positive Varin gets a fixed label and the fixed values 1 and 0.
                _rowValues(6) = StringTable.GetString(387269)
                _rowValues(3) = 1
                _rowValues(4) = 0
            End If
            ' Only a non-1 Action also names the VarOut term in cell 7.
            If _model.PD(_rowIndex).Action = 1 Then
                _rowValues(2) = StringTable.GetString(521946)
            Else
                _rowValues(2) = StringTable.GetString(951267)
                _rowValues(7) = _model.Mdl.Terms(_model.PD(_rowIndex).VarOut).NameCase
            End If
            If _model.SSTotal > 0 Then
                _rowValues(5) = ValueFormatter.FormatValue(_model.PD(_rowIndex).R2, _model.Fmt(2))
            End If

            Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), DoubleSpaced, _rowValues(3), DoubleSpaced, _rowValues(4), DoubleSpaced, _rowValues(5), 0, _rowValues(6), DoubleSpaced, _rowValues(7), DoubleSpaced, _document)

            ' Resetting the counter makes the next row repeat the headings. With PageLimit 50, a
            ' blank line follows row 50 and headings precede row 51.
            If _linesOnPage = ReportSettings.PageLayout.PageLimit Or _rowIndex = _model.iPD Then
                _linesOnPage = 0
                Call ReportPrinter.WriteBlankLine(_document)
            End If

        Next _rowIndex
    End Sub
    Private Sub WriteNotesSection()
        Dim colFormats() As Integer, colWidths() As Double
        Dim notesRuler As ReportTypes.RulerType

        ' The field is cleared here and at the end, so no expression text carries between calls.
        _betaText = ""
        'Calc column headings
        For _rowIndex2 = _model.Mdl.NoInt To _model.NAX
            'get the row we need
            _rowIndex = _model.i(_rowIndex2)
            'Concatinate the title
            If _rowIndex = 0 Then
                ' Index 0 replaces any text built so far with the bare coefficient.
                _betaText = CStr(_model.Mat.Beta(_rowIndex))
            ElseIf Len(_betaText) = 0 Then
                ' The first term has no joining sign, so a negative coefficient keeps the minus
                ' from ToString.
                _betaText = _model.Mat.Beta(_rowIndex).ToString & StringTable.GetString(1082591) & _model.Mdl.XLab(_rowIndex)
            Else
                ' Later terms take their sign from the joining string, and Abs keeps a negative
                ' value from showing a second minus.
                If _model.Mat.Beta(_rowIndex) >= 0 Then
                    _betaText = _betaText & StringTable.GetString(339469) & _model.Mat.Beta(_rowIndex).ToString & StringTable.GetString(1082591) & _model.Mdl.XLab(_rowIndex)
                Else
                    _betaText = _betaText & StringTable.GetString(1743) & Abs(_model.Mat.Beta(_rowIndex)).ToString & StringTable.GetString(1082591) & _model.Mdl.XLab(_rowIndex)
                End If
            End If
        Next
        Dim notesTitle As String = StringTable.GetString(650234)

        'Setup report notes
        With _panel
            Call NoteWriter.AppendText(.RichTextBox_Notes, notesTitle)
        End With

        ReportSettings.PageLayout.OutputWidth = 8

        'Setup column headings
        Call ReportPrinter.AddSectionEntry(153, 173, _sectionIndex, _sectionLists)

        _document.FirstSectionTitle = 1
        _document.TitleRuler = _rulers(2)
        _linesOnPage = 0

        ' Both arrays have nine entries, matched by position.
        colFormats = New Integer() {0, _model.FmtV(0), _model.FmtV(1), _model.FmtV(10), _model.FmtV(2), _model.FmtV(12), _model.FmtV(8), _model.FmtV(0), _model.FmtV(8)}
        colWidths = New Double() {0, 0.5, 1.8, 0.9, 0.9, 0.8, 0.7, 0.6, 0.7}
        Call ReportPrinter.BuildRulerFromSpacing(notesRuler, DoubleSpaced, colWidths, colFormats)

        Call ReportPrinter.WriteTitleBlock(_document)
        Call ReportPrinter.ApplyTabStops(_rulers(1), _document)

        Call ReportPrinter.ApplyFormatting(_document, 1, 1)
        Call ReportPrinter.WriteSectionTitle(notesTitle, 0, _document)

        Call ReportPrinter.WriteBlankLine(_document)

        Call ReportPrinter.ApplyFormatting(_document, 0, 0)

        ' The label at YPos, with a suffix string, is written before the expression built above.
        Call ReportPrinter.WriteCells(_model.Mdl.VLab(_model.YPos) & StringTable.GetString(512827), 0, _document)
        Call ReportPrinter.WriteCells(_betaText, 0, _document)
        Call ReportPrinter.WriteSectionBreaks(_document)
        _betaText = ""
    End Sub


End Class
End Namespace
