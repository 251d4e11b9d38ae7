' Writes two tables of a regression report from _regressionResult: a coefficient table with t
' tests and a power value, and a table of per-iteration figures from the robust fit. Both methods
' follow the same path: append a note to the notes panel, set the output width, register a section
' entry, then loop over rows, formatting values into the shared _rowValues array and printing them
' through _header. The shared _lineCount field controls paging. When it is zero, the title block
' and column headings are written. Resetting it to zero after a page break makes the next row
' repeat them.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder11

#Region "Section - Robust Average Arrays"

   ''' <summary>
   ''' Prints one row per coefficient: label, estimate, standard error, standardized value, t value,
   ''' p value and a note. Along the way it stores a power value in the BetaValue field.
   ''' </summary>
   Private Sub WriteBetaTable()
      Dim RowHead() As Integer
      Dim ColWidth() As Double
      Dim RulerStyle As ReportTypes.RulerType
      Dim TitleStr As String

      NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1164977))

      ' The width is 8 plus Offset, so a larger Offset widens the page.
      ReportSettings.PageLayout.OutputWidth = 8 + Offset
      _lineCount = 0
      ' TTestPower below reads df, so it must hold the error degrees of freedom before the loop
      ' starts.
      _regressionResult.df = _regressionResult.DFe
      ReportPrinter.AddSectionEntry(145, 13, _sectionIndex, _sections)
      CurrentLabel = ""
      _header.FirstSectionTitle = 1
      ' RowHead gives each column's format code and ColWidth its width. Index 0 in both is a zero
      ' placeholder, so columns 1 to 8 line up across the two arrays.
      RowHead = {0, _regressionResult.FmtV(0), _regressionResult.FmtV(1), _regressionResult.FmtV(10), _regressionResult.FmtV(2), _regressionResult.FmtV(12), _regressionResult.FmtV(8), _regressionResult.FmtV(0), _regressionResult.FmtV(8)}
      ColWidth = {0, 0.5, 2.0, 1.0, 1.0, 0.9, 0.8, 0.7, 0.7}

      ' This fills RulerStyle, which the column headings use further down.
      ReportPrinter.BuildRulerFromSpacing(RulerStyle, _zeroIndex, ColWidth, RowHead)
      ' _rowIndex2 is a position, and the first one taken is Mdl.NoInt. Each position maps through
      ' i() to the coefficient index actually printed.
      For _rowIndex2 = _regressionResult.Mdl.NoInt To _regressionResult.NAX
         _rowIndex = _regressionResult.i(_rowIndex2)

         'New page for each block
         If _lineCount = 0 Then
            _header.TitleRuler = _rulers(2)
            ReportPrinter.WriteTitleBlock(_header)
            ReportPrinter.ApplyTabStops(_rulers(1), _header)
            ReportPrinter.ApplyFormatting(_header, 1, 1)
            TitleStr = StringTable.GetString(1165030)
            ReportPrinter.WriteSectionTitle(TitleStr, 0, _header)
            ReportPrinter.WriteBlankLine(_header)
            ReportPrinter.ApplyTabStops(RulerStyle, _header)
            ' The three WriteRow calls form a three-line column heading. The last line appends
            ' AlphaTestsStr to one caption.
            ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, StringTable.GetString(128886), 0, StringTable.GetString(1165093), 0, StringTable.GetString(899368), 0, "", 0, StringTable.GetString(800326), 0, _header)
            ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(340974), 0, StringTable.GetString(1165112), 0, StringTable.GetString(899391), 0, StringTable.GetString(799954), 0, StringTable.GetString(1164498), 0, _header)
            ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(899406), 0, StringTable.GetString(899415), 0, StringTable.GetString(821983), 0, StringTable.GetString(899426), 0, StringTable.GetString(799963), 0, _regressionResult.AlphaTestsStr & StringTable.GetString(898819), 0, _header)
            ReportPrinter.ApplyFormatting(_header, 0, 0)
         End If

         _lineCount += 1
         BetaNote = ""
         ' When a t value equals -1.7E+308, the power calculation is skipped, the same value is
         ' stored in BetaValue, and the note stays empty.
         If _regressionResult.Mat.TvBeta(_rowIndex) <> -1.7E+308 Then
            BetaValue = NormalDistribution.TTestPower(0, _regressionResult.Mat.TvBeta(_rowIndex), _regressionResult.df, _regressionResult.AlphaTests)
            ' A p value equal to AlphaTests takes the first note. For example, p = 0.05 with
            ' AlphaTests = 0.05 counts as within the level.
            If _regressionResult.Mat.TpBeta(_rowIndex) <= _regressionResult.AlphaTests Then
               BetaNote = StringTable.GetString(199614)
            Else
               BetaNote = StringTable.GetString(199621)
            End If
         Else
            BetaValue = -1.7E+308
         End If
         ' ReDim gives fresh indices 0 to 8. Slots 1 to 7 are filled, and WriteCellRow is told
         ' there are 7 cells.
         ReDim _rowValues(8)
         _rowValues(1) = _regressionResult.Mdl.XLab(_rowIndex)
         _rowValues(2) = ValueFormatter.FormatValue(_regressionResult.Mat.Beta(_rowIndex), _regressionResult.Fmt(1))
         _rowValues(3) = ValueFormatter.FormatValue(_regressionResult.Mat.SeBeta(_rowIndex), _regressionResult.Fmt(10))
         _rowValues(4) = ValueFormatter.FormatValue(_regressionResult.Mat.StdBeta(_rowIndex), _regressionResult.Fmt(2))
         _rowValues(5) = ValueFormatter.FormatValue(_regressionResult.Mat.TvBeta(_rowIndex), _regressionResult.Fmt(12))
         _rowValues(6) = ValueFormatter.FormatValue(_regressionResult.Mat.TpBeta(_rowIndex), _regressionResult.Fmt(8))
         _rowValues(7) = BetaNote
         ReportPrinter.WriteCellRow(7, _regressionResult.SkipChars, _rowValues, _zeroIndex, _header)

         'Print if end of page or end of all blocks
         If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _regressionResult.NAX Then
            ReportPrinter.WriteSectionBreaks(_header)
            _lineCount = 0
            ReportPrinter.InsertPageBreakIfNeeded(_header)
         End If
      Next
   End Sub

   ''' <summary>
   ''' Prints one row per iteration of the robust fit: the iteration number, MaxChange, and the R25,
   ''' R50, R75 and R100 values.
   ''' </summary>
   Private Sub WriteRobustnessTable()
      Dim RowHead() As Integer
      Dim ColWidth() As Double
      Dim RulerStyle As ReportTypes.RulerType

      NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1165136))

      ' The width grows with the iteration count. For example, 10 iterations give 7 + 10 = 17.
      ReportSettings.PageLayout.OutputWidth = 7 + _regressionResult.Rob.iter
      _lineCount = 0
      ReportPrinter.AddSectionEntry(8, 3, _sectionIndex, _sections)
      _header.FirstSectionTitle = 1
      RowHead = {0, _regressionResult.FmtV(0), _regressionResult.FmtV(12), _regressionResult.FmtV(14), _regressionResult.FmtV(14), _regressionResult.FmtV(14), _regressionResult.FmtV(14), _regressionResult.FmtV(0), _regressionResult.FmtV(0)}
      ColWidth = {0, 0.5, 2.0, 1.0, 1.0, 1.1, 1.0, 0.5, 0.5}

      ' Here the ruler is set from fixed tab positions between 0.5 and 7.25 rather than from
      ' ColWidth.
      ReportPrinter.SetRulerSixTabStops(RulerStyle, 7, 0.5, 2, 2.25, 3.5, 4.75, 6, 7.25, 0, 1, 0, 0, 0, 0, 0)
      ' Iterations are zero-based. With Rob.iter = 0 the loop prints nothing, _lineCount stays 0
      ' and no trailing blank line is written.
      For _rowIndex = 0 To _regressionResult.Rob.iter - 1

         'New page for each block
         If _lineCount = 0 Then
            _header.TitleRuler = _rulers(2)
            ReportPrinter.WriteTitleBlock(_header)
            ReportPrinter.ApplyTabStops(_rulers(1), _header)
            ReportPrinter.ApplyFormatting(_header, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1165183), 0, _header)
            ReportPrinter.ApplyTabStops(RulerStyle, _header)
            ReportPrinter.WriteCells(StringTable.GetString(841897), 0, StringTable.GetString(841908), 0, StringTable.GetString(1165246), 0, _header)
            ReportPrinter.WriteRow(StringTable.GetString(808514), 0, StringTable.GetString(1165410), 0, StringTable.GetString(1165433), 0, StringTable.GetString(1165442), 0, StringTable.GetString(1165451), 0, StringTable.GetString(1165460), 0, _header)
            ReportPrinter.ApplyFormatting(_header, 0, 0)
         End If
         _lineCount += 1
         ' Indices 0 to 6 are allocated, and only 1 to 6 are printed.
         ReDim _rowValues(6)
         ' The first column shows the zero-based iteration number, so the first row reads 0.
         _rowValues(1) = _rowIndex
         _rowValues(2) = ValueFormatter.FormatValue(_regressionResult.Rob.MaxChange(_rowIndex), _regressionResult.Fmt(12))
         _rowValues(3) = ValueFormatter.FormatValue(_regressionResult.Rob.R25(_rowIndex), _regressionResult.Fmt(14))
         _rowValues(4) = ValueFormatter.FormatValue(_regressionResult.Rob.R50(_rowIndex), _regressionResult.Fmt(14))
         _rowValues(5) = ValueFormatter.FormatValue(_regressionResult.Rob.R75(_rowIndex), _regressionResult.Fmt(14))
         _rowValues(6) = ValueFormatter.FormatValue(_regressionResult.Rob.R100(_rowIndex), _regressionResult.Fmt(14))
         ReportPrinter.WriteRow(_rowValues(1), _zeroIndex, _rowValues(2), _zeroIndex, _rowValues(3), _zeroIndex, _rowValues(4), _zeroIndex, _rowValues(5), _zeroIndex, _rowValues(6), _zeroIndex, _header)
         ' When the current page reaches PageLimit, clearing _lineCount makes the next row reprint
         ' the title and headings.
         If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex = _regressionResult.Rob.iter Then
            _lineCount = 0
            ReportPrinter.InsertPageBreakIfNeeded(_header)
         End If
      Next
      ' A closing blank line is written only if rows were printed since the last page break.
      If _lineCount <> 0 Then ReportPrinter.WriteBlankLine(_header)
   End Sub

   Private Sub ResetReport()
   End Sub

#End Region
End Class
End Namespace
