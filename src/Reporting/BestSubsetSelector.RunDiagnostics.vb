' Prints an observation diagnostics table whose columns depend on Data.ModelType. It first sets
' the output width and registers a section entry for that model type. It then walks observations 1
' to Data.Summary.Total, skipping any with zero frequency, and fills RawValues(1..8) from that
' observation's ObservationHistory record. A row is written only when the model type's print rule
' sets TopMargin to 1. Class fields such as DisplayHeight, RawValues, TopMargin, BottomMargin and
' _linesOnPage carry state between these steps and between loop passes.
Namespace Reporting
Partial Friend NotInheritable Class BestSubsetSelector

   ' Writes the observation diagnostics report for the current model type.
   Private Sub RunDiagnostics()

      ' The width is 7 plus Total for most types and 7 plus YMissing for types 3 and 6, so Total =
      ' 120 gives 127. Section ids run from 8 to 18 with 11 unused, and types 14–16 share id 15
      ' with type 7.
      Select Case Data.ModelType
         Case 1
            ' Here DisplayHeight still holds whatever earlier code left in it. Exiting skips the
            ' width, the section entry and the closing blank line.
            If DisplayHeight > ReportSettings.MaxRows Then
               Exit Sub
            End If
            ReportSettings.PageLayout.OutputWidth = 7 + Data.Summary.Total
            ReportPrinter.AddSectionEntry(8, 8, SectionCount2, Sections)
         Case 2
            ReportSettings.PageLayout.OutputWidth = 7 + Data.Summary.Total
            ReportPrinter.AddSectionEntry(9, 9, SectionCount2, Sections)
         Case 3
            ReportSettings.PageLayout.OutputWidth = 7 + Data.Summary.YMissing
            ReportPrinter.AddSectionEntry(10, 10, SectionCount2, Sections)
         Case 4
            ReportSettings.PageLayout.OutputWidth = 7 + Data.Summary.Total
            ReportPrinter.AddSectionEntry(12, 12, SectionCount2, Sections)
         Case 5
            ReportSettings.PageLayout.OutputWidth = 7 + Data.Summary.Total
            ReportPrinter.AddSectionEntry(13, 13, SectionCount2, Sections)
         Case 6
            ReportSettings.PageLayout.OutputWidth = 7 + Data.Summary.YMissing
            ReportPrinter.AddSectionEntry(14, 14, SectionCount2, Sections)
         Case 7
            ReportSettings.PageLayout.OutputWidth = 7 + Data.Summary.Total
            ReportPrinter.AddSectionEntry(15, 15, SectionCount2, Sections)
         Case 8
            ReportSettings.PageLayout.OutputWidth = 7 + Data.Summary.Total
            ReportPrinter.AddSectionEntry(16, 16, SectionCount2, Sections)
         Case 9
            ReportSettings.PageLayout.OutputWidth = 7 + Data.Summary.Total
            ReportPrinter.AddSectionEntry(17, 17, SectionCount2, Sections)
         Case 10
            ReportSettings.PageLayout.OutputWidth = 7 + Data.Summary.Total
            ReportPrinter.AddSectionEntry(18, 18, SectionCount2, Sections)
         Case 14, 15, 16
            ReportSettings.PageLayout.OutputWidth = 7 + Data.Summary.Total
            ReportPrinter.AddSectionEntry(15, 15, SectionCount2, Sections)
      End Select

      ' Starting at zero makes the first printed row call BuildNotesLayout.
      _linesOnPage = 0
      Report.FirstSectionTitle = 1

      ' Loop through the observations
      For TrialCount = 1 To Data.Summary.Total
         ' This yields to the UI on observations 50, 100, 150 and so on.
         If TrialCount Mod 50 = 0 Then
            ProgressReporter.DoEvents()
         End If
         ' DisplayHeight first holds the observation's frequency and then serves as the
         ' ObservationHistory index.
         DisplayHeight = Data.frequencies(TrialCount)
         If DisplayHeight > 0 Then
            ' ReDim without Preserve clears every slot, so any column this model type does not
            ' fill is written empty. Slot 0 is never used.
            ReDim RawValues(8)
            RawValues(1) = TrialCount
            ' A zero flag appends a fixed table string to the observation number.
            If Data.flags(TrialCount) = 0 Then
               RawValues(1) = RawValues(1) & StringTable.GetString(352845)
            End If
            ' BottomMargin is set to 1 only when the observed category differs from the predicted
            ' group. Types 2, 5 and 15 use it as their print filter.
            BottomMargin = 0
            With ObservationHistory(DisplayHeight)
               ' CI(0) is read as the observed category index, and its label goes in column 2 only
               ' when the index is positive.
               If .CI(0) > 0 Then
                  RawValues(2) = Data.ReportData.Cat(0).C(.CI(0))
                  If .CI(0) <> .PredGroup Then
                     RawValues(1) = RawValues(1) & StringTable.GetString(193246)
                     BottomMargin = 1
                  End If
               End If

               ' Without a positive PredGroup, only columns 1 and 2 can hold values.
               If .PredGroup > 0 Then
                  Select Case Data.ModelType
                     Case 1, 2, 3
                        RawValues(3) = Data.ReportData.Cat(0).C(.PredGroup)
                        RawValues(4) = ValueFormatter.FormatValue(.Pred(.PredGroup).Value, NoteText)
                        ' The lower and upper columns are filled only when there are exactly two
                        ' groups.
                        If Data.GroupCount = 2 Then
                           RawValues(5) = ValueFormatter.FormatValue(.Pred(.PredGroup).Lower, NoteText)
                           RawValues(6) = ValueFormatter.FormatValue(.Pred(.PredGroup).Upper, NoteText)
                        End If
                     Case 4, 5, 6
                        RepeatCount = 2
                        ' Each group from StartIndex to Precision fills the next column from 3
                        ' onward, so groups 1 to 3 fill columns 3, 4 and 5.
                        For GroupCount = StartIndex To Precision
                           RepeatCount = RepeatCount + 1
                           RawValues(RepeatCount) = ValueFormatter.FormatValue(.Pred(GroupCount).Value, NoteText)
                        Next GroupCount
                     Case 14, 15, 16
                        RepeatCount = 2
                        For GroupCount = StartIndex To Precision
                           RepeatCount = RepeatCount + 1
                           ' Each column shows the group indicator minus the prediction. If the
                           ' observed group is 2 with prediction 0.7, column 2's group shows 0.3,
                           ' and every other group shows its negated prediction.
                           If .CI(0) = GroupCount Then
                              Gamma = 1
                           Else
                              Gamma = 0
                           End If
                           RawValues(RepeatCount) = ValueFormatter.FormatValue(Gamma - .Pred(GroupCount).Value, NoteText)
                        Next GroupCount
                     Case 7
                        RawValues(3) = ValueFormatter.FormatValue(.ResidP, NoteText)
                        ' Each value column is paired with a bar built from the value's absolute
                        ' size, its data-wide range and a width argument of 15.
                        RawValues(4) = ValueFormatter.FormatBar(Math.Abs(.ResidP), Data.ResidPMinMax, 15)
                        RawValues(5) = ValueFormatter.FormatValue(.ResidD, NoteText)
                        RawValues(6) = ValueFormatter.FormatBar(Math.Abs(.ResidD), Data.ResidDMinMax, 15)
                        ' Ratio becomes the running maximum of Hat across groups. Because it
                        ' starts at 0, all-negative values print 0.
                        Ratio = 0
                        For GroupCount = 1 To Data.GroupCount
                           If .Hat(GroupCount) > Ratio Then
                              Ratio = .Hat(GroupCount)
                           End If
                        Next GroupCount
                        RawValues(7) = ValueFormatter.FormatValue(Ratio, NoteText)
                        RawValues(8) = ValueFormatter.FormatBar(Math.Abs(Ratio), Data.HatMinMax, 15)
                     Case 8
                        ' The value and its bar go into paired columns 3/4, 5/6 and 7/8 for each
                        ' index from PageCount to SelectedRow, with Priority fixed.
                        RepeatCount = 1
                        For GroupCount = PageCount To SelectedRow
                           RepeatCount = RepeatCount + 2
                           RawValues(RepeatCount) = ValueFormatter.FormatValue(.DFBeta(Priority, GroupCount), OutputFilePath)
                           RawValues(RepeatCount + 1) = ValueFormatter.FormatBar(Math.Abs(.DFBeta(Priority, GroupCount)), Data.DFBetaMinMax(GroupCount), 15)
                        Next GroupCount
                     Case 9
                        ' Types 9 and 10 fill their columns only when an observed category exists.
                        If .CI(0) > 0 Then
                           RawValues(3) = ValueFormatter.FormatValue(.Hat(Priority), NoteText)
                           RawValues(4) = ValueFormatter.FormatBar(Math.Abs(.Hat(Priority)), Data.HatMinMax, 15)
                           RawValues(5) = ValueFormatter.FormatValue(.DFC(Priority), NoteText)
                           RawValues(6) = ValueFormatter.FormatBar(Math.Abs(.DFC(Priority)), Data.DFCMinMax, 15)
                           RawValues(7) = ValueFormatter.FormatValue(.DFCBar(Priority), NoteText)
                           RawValues(8) = ValueFormatter.FormatBar(Math.Abs(.DFCBar(Priority)), Data.DFCBarMinMax, 15)
                        End If
                     Case 10
                        If .CI(0) > 0 Then
                           RawValues(3) = ValueFormatter.FormatValue(.Hat(Priority), NoteText)
                           RawValues(4) = ValueFormatter.FormatBar(Math.Abs(.Hat(Priority)), Data.HatMinMax, 15)
                           RawValues(5) = ValueFormatter.FormatValue(.DFDev(Priority), NoteText)
                           RawValues(6) = ValueFormatter.FormatBar(Math.Abs(.DFDev(Priority)), Data.DFDevMinMax, 15)
                           RawValues(7) = ValueFormatter.FormatValue(.DFChi2(Priority), NoteText)
                           RawValues(8) = ValueFormatter.FormatBar(Math.Abs(.DFChi2(Priority)), Data.DFChi2MinMax, 15)
                        End If
                  End Select
               End If

               ' Decide whether this observation is printed
               Select Case Data.ModelType
                  ' Types 1, 4, 7–10 and 14 print every observation with positive frequency. Types
                  ' 2, 5 and 15 print only rows flagged by BottomMargin. Types 3, 6 and 16 print
                  ' only when YMissing is 1.
                  Case 1, 4, 7, 8, 9, 10, 14
                     TopMargin = 1
                  Case 2, 5, 15
                     TopMargin = BottomMargin
                  Case 3, 6, 16
                     If .YMissing = 1 Then
                        TopMargin = 1
                     Else
                        TopMargin = 0
                     End If
               End Select
            End With

            If TopMargin = 1 Then
               ' The layout is rebuilt before the first row of each page.
               If _linesOnPage = 0 Then
                  BuildNotesLayout()
               End If
               ' Columns 2 and 3 pass 0 where the other columns pass DefaultIndex.
               ReportPrinter.WriteRow(RawValues(1), DefaultIndex, RawValues(2), 0, RawValues(3), 0, RawValues(4), DefaultIndex, RawValues(5), DefaultIndex, RawValues(6), DefaultIndex, RawValues(7), DefaultIndex, RawValues(8), DefaultIndex, Report)
               _linesOnPage = _linesOnPage + 1
               ' Once the page count reaches PageLimit, the counter is cleared so the next row
               ' rebuilds the layout.
               If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                  _linesOnPage = 0
               End If
            End If
         End If
      Next TrialCount

      ' A single blank line closes the table after the last observation.
      ReportPrinter.WriteBlankLine(Report)
   End Sub

End Class
End Namespace
