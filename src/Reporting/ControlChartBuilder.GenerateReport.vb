' Writes the control-chart report in one of two passes chosen by _iterationCount. Pass 2 first
' builds the single plots and writes an overall Xbar-R picture section. Then, for each subgroup,
' pass 1 labels the subgroup and may prepare its chart, while pass 2 labels it, writes its R
' picture section and any exception rows. Both passes share Unit, _chartWidth and the Document
' flags, and both end by reserving section slots for _gridRowCount rows.
Namespace Reporting
Partial Friend NotInheritable Class ControlChartBuilder

   Private Sub GenerateReport()

      ' The page-break flag is cleared at the start of every call, whichever pass it is.
      ReportSettings.PageLayout.PageBreakFlag = 0

      Dim LabT() As String

      ' These two captions are appended on every call, so a run through both passes appends them
      ' twice.
      NoteWriter.AppendText(_panel.RichTextBox_Notes, Captions(33))
      NoteWriter.AppendText(_panel.RichTextBox_Notes, Captions(46))

      'Write the single plots.
      If (_iterationCount = 2) Then
         If (Parameters.ShowXBARplot <> 0) Then
            ' _chartWidth is 1 while the single plots and the overall Xbar-R section are produced,
            ' and the loop below switches it to 2.
            _chartWidth = 1
            BuildPlotLines()
         End If
         If (Parameters.ShowRplot <> 0) Then
            _chartWidth = 1
            BuildChartLines()
         End If
         _chartWidth = 1

         'Write Xbar-R Plot
         If (_labelPositions(1) > 0) Then
            NoteWriter.AppendText(_panel.RichTextBox_Notes, Captions(138))
            Document.PictureSizeFlag = 1
            ' For row input, the title suffix is the first and last chart row joined by table
            ' strings, and the unit system is added only when RowKeepMethod is nonzero. Otherwise
            ' the suffix is the unit system alone.
            If (Parameters.InputType = 1) Then
               If (Parameters.CalcRows.RowKeepMethod = 0) Then
                  _outputFilePath = StringTable.GetString(987166) & Parameters.ChartRows.First & StringTable.GetString(920361) & Parameters.ChartRows.Last
               Else
                  _outputFilePath = StringTable.GetString(987166) & Parameters.ChartRows.First & StringTable.GetString(920361) & Parameters.ChartRows.Last & _unitSystem
               End If
            Else
               _outputFilePath = _unitSystem
            End If
            Document.FirstSectionTitle = 1
            ' _labelPositions(1) is passed as the title count together with the whole _labelTexts
            ' array.
            ReportPrinter.WritePictureSection(_labelPositions(1), Captions(129) & _outputFilePath, 129, 130, 7, _labelTexts, SectionCount, Captions, Rulers, Sections, Document)
         End If
      End If

      'Loop once for each subset of data
      For CurrentSubgroup = 1 To SubgroupCount
         ' Unit is built by the same rules in both passes. For example, with StageType 1 and input
         ' that is not row input, subgroup 3 gives the unit system, a table separator and then 3.
         If (_iterationCount = 1) Then
            If (Parameters.InputType = 1) Then
               If (Parameters.CalcRows.RowKeepMethod = 0) Then
                  Unit = StringTable.GetString(987166) & Parameters.CalcRows.rFirst(CurrentSubgroup) & StringTable.GetString(920361) & Parameters.CalcRows.RLast(CurrentSubgroup)
               Else
                  Unit = StringTable.GetString(987166) & Parameters.CalcRows.rFirst(CurrentSubgroup) & StringTable.GetString(920361) & Parameters.CalcRows.RLast(CurrentSubgroup) & _unitSystem
               End If
            ElseIf (Parameters.StageType = 1) Then
               Unit = _unitSystem & StringTable.GetString(920774) & CurrentSubgroup
            Else
               Unit = _unitSystem
            End If

            'Do not print the report row titles if all rows are to be plotted.
            If (_bendingStepCount <> 0) Then PrepareChart()
         End If

         _chartWidth = 2
         If (_iterationCount = 2) Then

            If (Parameters.InputType = 1) Then
               If (Parameters.CalcRows.RowKeepMethod = 0) Then
                  Unit = StringTable.GetString(987166) & Parameters.CalcRows.rFirst(CurrentSubgroup) & StringTable.GetString(920361) & Parameters.CalcRows.RLast(CurrentSubgroup)
               Else
                  Unit = StringTable.GetString(987166) & Parameters.CalcRows.rFirst(CurrentSubgroup) & StringTable.GetString(920361) & Parameters.CalcRows.RLast(CurrentSubgroup) & _unitSystem
               End If
            ElseIf (Parameters.StageType = 1) Then
               Unit = _unitSystem & StringTable.GetString(920774) & CurrentSubgroup
            Else
               Unit = _unitSystem
            End If

            'Write R Plot
            If (_labelPositions(2) > 0) Then
               NoteWriter.AppendText(_panel.RichTextBox_Notes, Captions(138))
               Document.PictureSizeFlag = 1

               ' WritePictureSection is told there is one title, which sits at index 1; index 0 stays
               ' unused.
               ReDim LabT(1)

               ' Only the first _labelPositions(2) subgroups get an R section. With
               ' _labelPositions(2) = 3 and SubgroupCount = 5, subgroups 1 to 3 are written and
               ' subgroups 4 and 5 are skipped.
               If (_labelPositions(2) >= CurrentSubgroup) Then
                  LabT(1) = _sectionNames(CurrentSubgroup)
                  Document.FirstSectionTitle = 1
                  ReportPrinter.WritePictureSection(1, Captions(131) & Unit, 131, 132, 7, LabT, SectionCount, Captions, Rulers, Sections, Document)
               End If
            End If
            ' Exception rows follow each subgroup's R section only when _shearStepCount is
            ' nonzero.
            If (_shearStepCount <> 0) Then
               WriteExceptionRows()
            End If
         End If
      Next CurrentSubgroup


      ' This runs once after the loop, in either pass.
      ReportPrinter.ReserveSectionSlots(_gridRowCount, SectionCount, Sections, Captions)


   End Sub

End Class
End Namespace
