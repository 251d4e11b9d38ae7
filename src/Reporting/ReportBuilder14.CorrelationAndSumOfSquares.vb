' Two report pages built from the shared model and written to the shared document: a matrix page
' of percentage contributions, and a paged table of models with their R2 values and the R2 gain
' from row to row. Each routine first adds a note to the panel, sets the output width and
' registers its section, then fills arrays or cells and hands them to the printers. Both use
' class-level loop counters and buffers, so their values after a call are left over, not results.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder14

#Region " Variable declarations "

                                                'The merger of the Mdl and the
                                                'Mat model types

#End Region

#Region " Methods "

   Private Sub BuildCorrelationPage()

      ' Shows original Axx and Corr matrices.

      Dim ruler As ReportTypes.RulerType

      With _panel
         NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(611415))
      End With

      ' The width grows with the model's NAX1 count, so the page widens as variables are added.
      ReportSettings.PageLayout.OutputWidth = 4 + _model.NAX1
      MatrixPrinter.ResetPrintType(Table)

      ' Axx or Corr
      If ReportKind = 1 Then
         RowCount = _model.NAX
         Table.SectionTitle = StringTable.GetString(862937)
         ReportPrinter.AddSectionEntry(158, 79, _sectionIndex, _sectionLists)
      Else
         Table.SectionTitle = StringTable.GetString(864673)
         RowCount = _model.NAX1
         ReportPrinter.AddSectionEntry(159, 157, _sectionIndex, _sectionLists)
      End If
      Table.Page = _document.Ptt
      Table.Dbl = DoubleSpaced
      Table.FixedColumn = 1
      Table.FixedColumnLabel2 = StringTable.GetString(805030)
      Table.FixedColumnFormat = _model.Fmt(3)
      Table.NumRows = RowCount
      Table.NumColumns = RowCount
      Table.MaxRows = ReportSettings.PageLayout.PageLimit
      ' Five column formats are set below although at most three columns are shown per block,
      ' which covers any column the printer reaches.
      Table.MaxColumns = 3
      Table.ColFormat(1) = _model.Fmt(4)
      Table.ColFormat(2) = _model.Fmt(4)
      Table.ColFormat(3) = _model.Fmt(4)
      Table.ColFormat(4) = _model.Fmt(4)
      Table.ColFormat(5) = _model.Fmt(4)
      Table.NumHeaders = 2
      Table.BoldHeaders = -1
      Table.UnderlineHeaders = -1
      Table.MatFormat = 1
      ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2, 3.25, 4.5, 5.75, 7, _
                     7.5, 0, 1, 1, 1, 1, 1, 1)
      Table.LabelRuler = ruler
      Table.DataRuler = ruler
      Table.CornerText2 = StringTable.GetString(808514)


      ' ReDim creates fresh arrays, so ResultTable cells that the loops skip stay at their default
      ' value. Column 1 holds the eigenvalue and columns 2 onward hold the variables.
      ReDim RowNumbers(RowCount), SideHeaders(RowCount), _columnHeaders(RowCount), ResultTable(RowCount, RowCount + 1)

      For _sectionIndex2 = 1 To RowCount

         _varPointer = _model.i(_sectionIndex2)                    'Pointer to var
         ' The row at index NAX1 gets a fixed string-table header and no side header. Other rows
         ' take both labels from the model through the pointer.
         If _sectionIndex2 = _model.NAX1 Then
            _columnHeaders(_sectionIndex2) = StringTable.GetString(387269)
         Else
            _columnHeaders(_sectionIndex2) = _model.Mdl.XLab1(_varPointer)
            SideHeaders(_sectionIndex2) = _model.Mdl.XLab2(_varPointer)
         End If
         RowNumbers(_sectionIndex2) = Format(_sectionIndex2, "")
         If ReportKind = 1 Then
            ResultTable(_sectionIndex2, 1) = _model.Mat.CorrEv(_sectionIndex2)
         Else
            ResultTable(_sectionIndex2, 1) = _model.Mat.AxxEv(_sectionIndex2)
         End If

         ' This field serves here as the running total for the current variable and is reset for
         ' each one.
         _startPosition = 0

         ' Total for variable i: the sum over components j of EvC(i,j)^2 / Ev(j). Components whose
         ' eigenvalue is zero or negative are skipped, which also avoids dividing by zero.
         For _columnCount = 1 To RowCount
            If ReportKind = 1 Then
               If _model.Mat.CorrEv(_columnCount) > 0 Then
                  _startPosition = _startPosition + (_model.Mat.CorrEvC(_sectionIndex2, _columnCount)) ^ 2 / (_model.Mat.CorrEv(_columnCount))
               End If
            Else
               If _model.Mat.AxxEv(_columnCount) > 0 Then
                  _startPosition = _startPosition + (_model.Mat.AxxEvC(_sectionIndex2, _columnCount)) ^ 2 / (_model.Mat.AxxEv(_columnCount))
               End If
            End If
         Next _columnCount

         ' Each component's term becomes a percentage of the variable's total, so a variable's
         ' column sums to 100. Example: EvC(i,1)=2 with Ev(1)=4 gives 1, and EvC(i,2)=1 with
         ' Ev(2)=1 gives 1. The total is 2, so each component shows 50.
         For _columnCount = 1 To RowCount
            If _startPosition > 0 Then
               If ReportKind = 1 Then
                  If _model.Mat.CorrEv(_columnCount) > 0 Then
                     ' The row index is the component and the column is the variable shifted past
                     ' the fixed column, so each variable fills one column of the printed table.
                     ResultTable(_columnCount, _sectionIndex2 + Table.FixedColumn) = (_model.Mat.CorrEvC(_sectionIndex2, _columnCount)) ^ 2 / _
                                                  (_model.Mat.CorrEv(_columnCount)) / _startPosition * 100
                  End If
               Else
                  If _model.Mat.AxxEv(_columnCount) > 0 Then
                     ResultTable(_columnCount, _sectionIndex2 + Table.FixedColumn) = (_model.Mat.AxxEvC(_sectionIndex2, _columnCount)) ^ 2 / _
                                                  (_model.Mat.AxxEv(_columnCount)) / _startPosition * 100
                  End If
               End If
            Else
               ' A variable with no positive total shows 0 for every component.
               ResultTable(_columnCount, _sectionIndex2 + Table.FixedColumn) = 0
            End If
         Next _columnCount
      Next _sectionIndex2

      Call MatrixPrinter.PrintMatrix(0, Table, ResultTable, RowNumbers, SideHeaders, _columnHeaders, _document)
      Call ReportPrinter.WriteSectionBreaks(_document)
      ' The label arrays are cleared after printing; ResultTable is not.
      Array.Clear(SideHeaders, 0, SideHeaders.Length)
      Array.Clear(RowNumbers, 0, RowNumbers.Length)
      Array.Clear(_columnHeaders, 0, _columnHeaders.Length)
   End Sub


   Private Sub WriteSumOfSquaresSection()

      ' Printing the Model and Sums of Squares Table.

      Dim ruler As ReportTypes.RulerType

      With _panel
         NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164893))
      End With

      ReportSettings.PageLayout.OutputWidth = 7 + _model.SSMaxVars

      _linesOnPage = 0

      ReportPrinter.AddSectionEntry(211, 211, _sectionIndex, _sectionLists)

      ' _chiSquare holds the previous row's R2 and starts at 0, so the first row's gain equals its
      ' own R2.
      _chiSquare = 0

      _document.FirstSectionTitle = 1
      ReportPrinter.SetRulerSixTabStops(ruler, _
                     7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.5, 6.5, _
                     0, 1, 1, 1, 1, 1, 1)

      For _rowIndex = 1 To _model.SSMaxVars

         ' A count of zero marks the start of a page, where the title block, section title and two
         ' header rows are written before any data.
         If _linesOnPage = 0 Then

            _document.TitleRuler = _rulers(1)
            Call ReportPrinter.WriteTitleBlock(_document)
            Call ProgressReporter.DoEvents()
            Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
            Call ReportPrinter.ApplyFormatting(_document, 1, 1)

            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(867281), 0, _document)
            Call ReportPrinter.ApplyTabStops(ruler, _document)
            Call ReportPrinter.WriteCells(StringTable.GetString(808514), 0, StringTable.GetString(808514), 0, StringTable.GetString(647241), 0, StringTable.GetString(647241), 0, _document)
            Call ReportPrinter.WriteCells(StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(340963), 0, StringTable.GetString(247822), 0, _document)
            Call ReportPrinter.ApplyFormatting(_document, 0, 0)

         End If
         _linesOnPage = _linesOnPage + 1

         ReDim _rowValues(5)
         _rowValues(1) = _model.PS(_rowIndex).NumTerms
         _rowValues(2) = _model.PS(_rowIndex).NumXs
         _rowValues(3) = ValueFormatter.FormatValue(_model.PS(_rowIndex).R2, _model.Fmt(2))
         ' Example: R2 values of 0.40 then 0.55 give gains of 0.40 and then 0.15.
         _r2Change = _model.PS(_rowIndex).R2 - _chiSquare           ' increase in R2
         _chiSquare = _model.PS(_rowIndex).R2
         _rowValues(4) = ValueFormatter.FormatValue(_r2Change, _model.Fmt(2))

         Call ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), DoubleSpaced, _rowValues(4), DoubleSpaced, _document)

         ' When the page limit or the last row is reached, a blank line is written and the count
         ' is reset, so the next row starts with a new header block.
         If _linesOnPage = ReportSettings.PageLayout.PageLimit Or _rowIndex = _model.SSMaxVars Then
            _linesOnPage = 0
            Call ReportPrinter.WriteBlankLine(_document)

         End If
      Next _rowIndex

   End Sub ' WriteSumOfSquaresSection
#End Region

End Class
End Namespace
