' Copies the first value of numbered ExtraSettings entries into fields of the partial
' AnalysisState2 class. Several entries act as switches. When a switch is nonzero, a nearby entry
' is parsed with MathHelper.ReadDouble and a display string is built from it, so the text always
' matches the number read in the same step. When a switch is zero, both keep whatever they held
' before. The method then fills four parallel arrays that describe seven series slots, and finally
' sizes the grid from CellWriter's count.
Namespace Reporting

    Partial Friend NotInheritable Class AnalysisState2

        Private Sub LoadChartFields()

            HeaderFlag = ExtraSettings(21).Values(0)
            FontFlag = ExtraSettings(23).Values(0)
            Capacity = ExtraSettings(25).Values(0)
            SectionIndex = ExtraSettings(27).Values(0)
            ' A nonzero Integer counts as True. When it is zero, WithinPercent, WithinPercentText, TrimPercent and
            ' TrimPercentText keep whatever they held before.
            If SectionIndex Then
                WithinPercent = MathHelper.ReadDouble(ExtraSettings(132).Values(0))
                WithinPercentText = Format(WithinPercent, "") &
                    StringTable.GetString(29085)
                TrimPercent = MathHelper.ReadDouble(ExtraSettings(134).Values(0))
                TrimPercentText = Format(TrimPercent, "") &
            StringTable.GetString(29085)
            End If
            Floor = ExtraSettings(150).Values(0)

            ShowFooter = ExtraSettings(28).Values(0)

            Ceiling = ExtraSettings(154).Values(0)
            ' The Then branch is empty, so the confidence and minimum values load when either
            ' entry 28 or entry 154 is nonzero. For example, ShowFooter 0 with Ceiling 3 still
            ' loads them. Only both being zero skips the load.
            If ShowFooter = 0 And Ceiling = 0 Then
            Else
                ConfidencePercent = MathHelper.ReadDouble(ExtraSettings(29).Values(0))
                ConfidencePercentText = Format(ConfidencePercent, "") &
                            StringTable.GetString(29085)

                MinValue = MathHelper.ReadDouble(ExtraSettings(30).Values(0))

                ' NoteText is built from MinValue with the AlphaTitle format, unlike the percent
                ' texts, which use Format and append string 29085.
                NoteText = ValueFormatter.FormatValue(MinValue, AppraisalFormat.AlphaTitle)
            End If
            Column = ExtraSettings(31).Values(0)

            Generation = ExtraSettings(32).Values(0)
            If Generation Then
                ThresholdValue = MathHelper.ReadDouble(ExtraSettings(33).Values(0))
                DisplayLabel = Format(ThresholdValue, "") & StringTable.GetString(29085)
            End If
            BorderFlag = ExtraSettings(35).Values(0)

            ' Entry 36 is treated as a selector here. A value of 0 gives a step of 0.05, and any
            ' other value gives 0.1.
            If BorderFlag Then
                If ExtraSettings(36).Values(0) = 0 Then
                    GridStepValue = 0.05
                Else
                    GridStepValue = 0.1
                End If
                GridStepText = ValueFormatter.FormatValue(GridStepValue, AppraisalFormat.AlphaTitle)
            End If
            Retry = ExtraSettings(37).Values(0)

            Score = ExtraSettings(40).Values(0)

            LineFlag = ExtraSettings(66).Values(0)
            If LineFlag Then
                MaxValue = MathHelper.ReadDouble(ExtraSettings(67).Values(0))
                FooterText2 = ValueFormatter.FormatValue(MaxValue, AppraisalFormat.AlphaTitle)
            End If
            Delay = ExtraSettings(68).Values(0)
            If Delay Then
                LowerLimit = MathHelper.ReadDouble(ExtraSettings(69).Values(0))
                HeaderText = ValueFormatter.FormatValue(LowerLimit, AppraisalFormat.AlphaTitle)
            End If
            GridFlag = ExtraSettings(70).Values(0)
            If GridFlag Then
                SignificanceLevel = MathHelper.ReadDouble(ExtraSettings(71).Values(0))
                SubtitleText = ValueFormatter.FormatValue(SignificanceLevel, AppraisalFormat.AlphaTitle)
            End If
            Minimum = ExtraSettings(73).Values(0)

            MarginFlag = ExtraSettings(76).Values(0)
            If MarginFlag Then
                FootnoteValue = MathHelper.ReadDouble(ExtraSettings(77).Values(0))
                FootnoteText = ValueFormatter.FormatValue(FootnoteValue, AppraisalFormat.AlphaTitle)
            End If
            Bias = ExtraSettings(138).Values(0)

            AlignFlag = ExtraSettings(141).Values(0)
            If AlignFlag Then
                AlternateSignificanceThreshold = MathHelper.ReadDouble(ExtraSettings(142).Values(0))
                LegendText = ValueFormatter.FormatValue(AlternateSignificanceThreshold, AppraisalFormat.AlphaTitle)
            End If
            Flag = ExtraSettings(144).Values(0)

            IndentFlag = ExtraSettings(147).Values(0)
            If IndentFlag Then
                NoteValue = MathHelper.ReadDouble(ExtraSettings(148).Values(0))
                FormatName = ValueFormatter.FormatValue(NoteValue, AppraisalFormat.AlphaTitle)
            End If
            ' ReDim with an upper bound of 7 creates indices 0 through 7. This method fills only
            ' slots 1 to 7, so slot 0 keeps its default. All four arrays must keep the same bound
            ' so that a slot index lines up across them.
            ReDim Ordinals(7)
            ReDim ExtraOrder(7)
            ReDim ExtraIndices(7)
            ReDim FormTypes(7)

            ' Slot i reads its ordinal from entry 41+3i and its extra index from entry 43+3i. For
            ' i = 1 these are entries 44 and 46.
            Row = ExtraSettings(44).Values(0)
            Ordinals(1) = Row
            ' ExtraOrder stores the number of the entry that lies between the two reads (42+3i),
            ' not that entry's value.
            ExtraOrder(1) = 45
            ExtraIndices(1) = ExtraSettings(46).Values(0)
            FormTypes(1) = FENBEFEN.Enums._FormType.BoxPlotFrm1

            Level = ExtraSettings(47).Values(0)
            Ordinals(2) = Level
            ExtraOrder(2) = 48
            ExtraIndices(2) = ExtraSettings(49).Values(0)
            FormTypes(2) = FENBEFEN.Enums._FormType.DotPlotFrm1


            Depth = ExtraSettings(50).Values(0)
            Ordinals(3) = Depth
            ExtraOrder(3) = 51
            ExtraIndices(3) = ExtraSettings(52).Values(0)
            FormTypes(3) = FENBEFEN.Enums._FormType.PercentileFrm1


            Series4Code = ExtraSettings(53).Values(0)
            Ordinals(4) = Series4Code
            ExtraOrder(4) = 54
            ExtraIndices(4) = ExtraSettings(55).Values(0)
            FormTypes(4) = FENBEFEN.Enums._FormType.ErrorBarFrm1


            Series5Code = ExtraSettings(56).Values(0)
            Ordinals(5) = Series5Code
            ExtraOrder(5) = 57
            ExtraIndices(5) = ExtraSettings(58).Values(0)
            FormTypes(5) = FENBEFEN.Enums._FormType.HistogramFrm1

            Phase = ExtraSettings(59).Values(0)
            Ordinals(6) = Phase
            ExtraOrder(6) = 60
            ExtraIndices(6) = ExtraSettings(61).Values(0)
            FormTypes(6) = FENBEFEN.Enums._FormType.DensityPlotFrm1

            Cycle = ExtraSettings(62).Values(0)
            Ordinals(7) = Cycle
            ExtraOrder(7) = 63
            ExtraIndices(7) = ExtraSettings(64).Values(0)
            FormTypes(7) = FENBEFEN.Enums._FormType.ComboFrm1

            Attempt = ExtraSettings(26).Values(0)
            ' Entry 52 is also the source of ExtraIndices(3), so the two always start equal after
            ' this method.
            PlotType.ConnectPoints = ExtraSettings(52).Values(0)

            ' RowHeight takes the full case count while ColumnWidth is fixed at 1, which gives a
            ' single-column block of CaseRowCount rows.
            CaseRowCount = CellWriter.GetCount()
            ColumnWidth = 1
            RowHeight = CaseRowCount
            ' This reads entry 30 without a switch. MinValue only reads it when the footer
            ' condition holds, so LowerAxisValue is set even when MinValue keeps an older value.
            LowerAxisValue = MathHelper.ReadDouble(ExtraSettings(30).Values(0))
            LowerAxisText = ValueFormatter.FormatValue(LowerAxisValue, AppraisalFormat.AlphaTitle)
            ' Entry 36, used as the grid-step selector above, is read here again as a double.
            ' HeaderValue therefore receives the raw entry value, not the 0.05 or 0.1 step derived
            ' from it.
            HeaderValue = MathHelper.ReadDouble(ExtraSettings(36).Values(0))
            DataSetName = ValueFormatter.FormatValue(HeaderValue, AppraisalFormat.AlphaTitle)

        End Sub
    End Class

End Namespace
