' Scans the allowed records once, collecting per-row target values, a weighted depth score, column
' sums, minima, maxima and up to four distinct values per grouping column. It then measures pure
' error from rows that share the same depth score. Rows whose last entry is missing are kept with
' a -1.7E+308 sentinel, and the later ranking code skips the first PaperWidth positions on the
' assumption that these sentinels sort there. Runs of equal scores are pooled so that their
' within-group sum of squares accumulates in Zeta and their degrees of freedom in Delta.
Namespace Reporting

   Friend NotInheritable Partial Class ContourGridBuilder
      Private RowValues As Object()

#Region "Variance"

      Private Sub RunAnalysis()
         NoteWriter.AppendText(PanelForm.RichTextBox_Notes, _messages(15))
         AlphaLevel = OffsetEnd + 1
         ' Column 0 of each row holds how many distinct values are stored, and columns 1 to 4 hold
         ' the values themselves.
         ReDim GridValues(OffsetEnd, 4)
         FontSize = Path
         ' Sized by the last row index, so PaperHeight can never run past the end even if every
         ' row is counted.
         ReDim DepthValues(IsValid)
         ReDim TargetValues(IsValid)
         ReDim UpperBounds2(Path)
         ReDim ExpectedValues(Path)
         ReDim ObservedValues(Path)

         For Channel = 1 To Path
            ' Extreme starting values mean the first real value always replaces them in the
            ' minimum and maximum checks below.
            ExpectedValues(Channel) = 1.7E+308
            ObservedValues(Channel) = -1.7E+308
         Next Channel
         PaperHeight = 0
         ColorIndex = Path - 1

         ReDim RowValues(Width)
         ReDim ShapeCodes(IsValid)
         PaperHeight = 0
         LegendIndex = 0
         PaperWidth = 0
         For Iteration = IsEnabled To IsValid
            ' Every 1000 rows the UI is allowed to process events and a progress note is appended.
            If Iteration Mod 1000 = 0 Then
               ProgressReporter.DoEvents()
               NoteWriter.AppendText(PanelForm.RichTextBox_Notes, StringTable.GetString(1283600) & CStr(Iteration))
            End If
            If FilterEngine.IsRowAllowed(Iteration) Then
               CellWriter.ReadRecord(Iteration, Path, ValueEntries, RowValues, Visible)
               If Visible = 0 Then
                  PaperHeight = PaperHeight + 1
                  ShapeCodes(PaperHeight) = Iteration
                  TargetValues(PaperHeight) = CDbl(RowValues(Pivot))

                  For Channel = 1 To OffsetEnd
                     OffsetX = CDbl(RowValues(CountsPerBin(Channel)))
                     ' Once four distinct values are stored the count reaches 4 and further values
                     ' are ignored. For example, the values 2, 2, 5 leave a count of 2 holding 2
                     ' and 5.
                     If GridValues(Channel, 0) = 0.0# Then
                        GridValues(Channel, 1) = OffsetX
                        GridValues(Channel, 0) = 1.0#
                     ElseIf GridValues(Channel, 0) < 4.0# Then
                        MarkerSize = CInt(GridValues(Channel, 0))
                        TickCount = 0
                        For Bank = 1 To MarkerSize
                           If OffsetX = GridValues(Channel, Bank) Then
                              TickCount = 1
                              Exit For
                           End If
                        Next Bank
                        If TickCount = 0 Then
                           GridValues(Channel, 0) = 1.0# + GridValues(Channel, 0)
                           GridValues(Channel, CInt(GridValues(Channel, 0))) = OffsetX
                        End If
                     End If
                  Next Channel

                  DepthValues(PaperHeight) = 0.0#
                  ' The depth score weights only the first Path-1 columns (ColorIndex), while the
                  ' sums and ranges below cover all Path columns.
                  For Channel = 1 To ColorIndex
                     DepthValues(PaperHeight) = DepthValues(PaperHeight) + RowValues(LabelIndices(Channel)) * NormalizedValues(Channel)
                  Next Channel

                  UpperBounds2(0) = UpperBounds2(0) + 1.0#
                  For Channel = 1 To Path
                     Tolerance = CDbl(RowValues(LabelIndices(Channel)))
                     UpperBounds2(Channel) = UpperBounds2(Channel) + Tolerance
                     If Tolerance < ExpectedValues(Channel) Then
                        ExpectedValues(Channel) = Tolerance
                     End If
                     If Tolerance > ObservedValues(Channel) Then
                        ObservedValues(Channel) = Tolerance
                     End If
                  Next Channel
               ElseIf Visible = 1 AndAlso ValueEntries(Path).IsMissing = True Then
                  PaperHeight = PaperHeight + 1
                  PaperWidth = PaperWidth + 1
                  TargetValues(PaperHeight) = -1.7E+308
                  ShapeCodes(PaperHeight) = Iteration
                  DepthValues(PaperHeight) = -1.7E+308
               End If
            End If
         Next Iteration
         ProgressReporter.DoEvents()

         ' Fewer usable rows than columns leaves too little data, so a message is set and the
         ' analysis stops.
         If PaperHeight - PaperWidth < Path Then
            OffsetStart = _messages(28)
            Exit Sub
         End If

         For Channel = 1 To FontSize
            If UpperBounds2(0) > 0.0# Then
               ' Turns each column sum into a mean, using the row count kept in slot 0.
               UpperBounds2(Channel) = UpperBounds2(Channel) / UpperBounds2(0)
            End If
         Next Channel

         ReDim SelectionFlags(PaperHeight)
         ' Trims the scores to the counted rows so that the ranking sees no unused slots.
         ReDim Preserve DepthValues(PaperHeight)

         ArraySorter.RankIndices(PaperHeight, DepthValues, SelectionFlags)

         GridLines = 0
         ' Each group holds at least two rows, so there can be at most half as many groups as
         ' rows.
         ReDim BaselineValues(CInt(PaperHeight / 2))
         ReDim ResidualValues(CInt(PaperHeight / 2))
         ReDim ColorIndices(CInt(PaperHeight / 2))

         ' Starting at PaperWidth+1 skips the sentinel rows.
         YScale = DepthValues(SelectionFlags(PaperWidth + 1))
         YPrecision = -1

         For Locked = PaperWidth + 2 To PaperHeight
            If Locked Mod 1000 = 0 Then
               ProgressReporter.DoEvents()
               NoteWriter.AppendText(PanelForm.RichTextBox_Notes, StringTable.GetString(1283637) & CStr(Locked))
            End If
            Iteration = SelectionFlags(Locked)
            If DepthValues(Iteration) = YScale Then
               ' A run is opened only on the first repeat, and the earlier row of the tied pair
               ' becomes its first member. For example, sorted scores 5, 5, 5 give a group of
               ' three.
               If YPrecision = -1 Then
                  GridLines = GridLines + 1
                  ColorIndices(GridLines) = 1
                  XScale = TargetValues(SelectionFlags(Locked - 1))
                  BaselineValues(GridLines) = XScale
                  ResidualValues(GridLines) = XScale * XScale
               End If
               YPrecision = 0
               ColorIndices(GridLines) = ColorIndices(GridLines) + 1
               BaselineValues(GridLines) = BaselineValues(GridLines) + TargetValues(Iteration)
               ResidualValues(GridLines) = ResidualValues(GridLines) + TargetValues(Iteration) * TargetValues(Iteration)
            Else
               YScale = DepthValues(Iteration)
               YPrecision = -1
            End If
         Next Locked

         Zeta = 0.0#
         Delta = 0.0#
         If GridLines > 0 Then
            For LineWidth = 1 To GridLines
               Delta = Delta + ColorIndices(LineWidth) - 1.0#
               ' Within-group sum of squares is the sum of x squared minus the square of the sum
               ' divided by n. For targets 1 and 3 this is 10 - 16/2 = 2, and Delta rises by 1.
               Offset = ResidualValues(LineWidth) - BaselineValues(LineWidth) / ColorIndices(LineWidth) * BaselineValues(LineWidth)
               Zeta += Offset
            Next LineWidth
         End If
         ' The scratch arrays are released once Zeta and Delta are known.
         ColorIndices = Nothing
         BaselineValues = Nothing
         ResidualValues = Nothing
         SelectionFlags = Nothing
         DepthValues = Nothing
      End Sub
#End Region

   End Class

End Namespace
