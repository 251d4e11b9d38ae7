' GenerateReport writes the chart report: it appends two description notes to the notes box, then
' branches on Sequence. With Sequence 1, each sample gets a label in Unit and a control chart.
' With Sequence 2, the plots are built once and one combined picture section is written. Then each
' sample gets its own picture section and exception rows. The labels in Material and Unit come
' from the row range when InputType is 1, from a stage number when StageType is 1, and otherwise
' from Label. After the loop, ReserveSectionSlots runs for every Sequence.
Namespace Reporting
Partial Friend NotInheritable Class ChartBuilder2

#Region " Chart Printing Write to RTF File Methods "

   Private Sub GenerateReport()

      ' The page break flag is cleared before anything is written for this report.
      ReportSettings.PageLayout.PageBreakFlag = 0

      Call NoteWriter.AppendText(Panel.RichTextBox_Notes, Descriptions(33))
      Call NoteWriter.AppendText(Panel.RichTextBox_Notes, Descriptions(46))

      ' Only Sequence 2 builds plot lines and a combined section before the per-sample loop.
      If Sequence = 2 Then

         If ChartParams.ShowXBARplot <> 0 Then
            Cursor = 1
            Call PlotChartData()
         End If

         If ChartParams.ShowRplot <> 0 Then
            Cursor = 1
            Call BuildPlotLines()
         End If

         Cursor = 1
         ' Ranks(1) is the picture count passed to WritePictureSection, so the combined section is
         ' written only when it is positive.
         If Ranks(1) > 0 Then
            Call NoteWriter.AppendText(Panel.RichTextBox_Notes, Descriptions(138))
            HeKind.PictureSizeFlag = 1
            If ChartParams.InputType = 1 Then
               If ChartParams.CalcRows.RowKeepMethod = 0 Then
                  ' Material covers the whole chart row range, from ChartRows.First to
                  ' ChartRows.Last; a nonzero RowKeepMethod also appends Label.
                  Material = StringTable.GetString(987166) & ChartParams.ChartRows.First & StringTable.GetString(920361) & ChartParams.ChartRows.Last
               Else
                  Material = StringTable.GetString(987166) & ChartParams.ChartRows.First & StringTable.GetString(920361) & ChartParams.ChartRows.Last & Label
               End If
            Else
               Material = Label
            End If
            ' This is set again before every WritePictureSection call.
            HeKind.FirstSectionTitle = 1
            Call ReportPrinter.WritePictureSection(Ranks(1), Descriptions(129) & Material, _
                                               129, 130, 7, Aliases, Bays, Descriptions, _
                                               RulerItems, SectionList, HeKind)
         End If
      End If

      ' If Anchor is below 1 the loop body never runs, but slots are still reserved afterwards.
      For SampleIndex = 1 To Anchor

         If Sequence = 1 Then
            If ChartParams.InputType = 1 Then
               If ChartParams.CalcRows.RowKeepMethod = 0 Then
                  ' Each sample's label uses its own rFirst and RLast entries, indexed by
                  ' SampleIndex.
                  Unit = StringTable.GetString(987166) & ChartParams.CalcRows.rFirst(SampleIndex) & StringTable.GetString(920361) & ChartParams.CalcRows.RLast(SampleIndex)
               Else
                  Unit = StringTable.GetString(987166) & ChartParams.CalcRows.rFirst(SampleIndex) & StringTable.GetString(920361) & ChartParams.CalcRows.RLast(SampleIndex) & Label
               End If
            ElseIf ChartParams.StageType = 1 Then
               Unit = Label & StringTable.GetString(920774) & SampleIndex
            Else
               Unit = Label
            End If
            If Panels <> 0 Then
               Call WriteControlChart()
            End If

         End If

         Cursor = 2 'This time write the index for the chart.

         If Sequence = 2 Then

            If ChartParams.InputType = 1 Then
               If ChartParams.CalcRows.RowKeepMethod = 0 Then
                  Unit = StringTable.GetString(987166) & ChartParams.CalcRows.rFirst(SampleIndex) & StringTable.GetString(920361) & ChartParams.CalcRows.RLast(SampleIndex)
               Else
                  Unit = StringTable.GetString(987166) & ChartParams.CalcRows.rFirst(SampleIndex) & StringTable.GetString(920361) & ChartParams.CalcRows.RLast(SampleIndex) & Label
               End If
            ElseIf ChartParams.StageType = 1 Then
               Unit = Label & StringTable.GetString(920774) & SampleIndex
            Else
               Unit = Label
            End If
            If Ranks(2) > 0 Then
               Call NoteWriter.AppendText(Panel.RichTextBox_Notes, Descriptions(138))
               HeKind.PictureSizeFlag = 1
               ' Index 1 holds this sample's tag and is passed with a picture count of 1.
               Dim RSections(1) As String
               ' If Ranks(2) is 3 and Anchor is 5, samples 4 and 5 still get the note from the
               ' line above but no picture section.
               If Ranks(2) >= SampleIndex Then
                  RSections(1) = Tags(SampleIndex)
                  HeKind.FirstSectionTitle = 1
                  Call ReportPrinter.WritePictureSection(1, Descriptions(131) & Unit, _
                                                     131, 132, 7, RSections, Bays, Descriptions, _
                                                     RulerItems, SectionList, HeKind)
               End If
            End If

            If Decks <> 0 Then
               Call WriteExceptionRows()
            End If

         End If

      Next SampleIndex

      ' Runs once after every sample is handled, whichever Sequence was used.
      Call ReportPrinter.ReserveSectionSlots(Hops, Bays, SectionList, Descriptions)

   End Sub

#End Region 'Chart Printing Write to RTF File Methods

End Class
End Namespace
