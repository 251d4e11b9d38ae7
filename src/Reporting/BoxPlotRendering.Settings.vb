Namespace Reporting
Partial Module BoxPlotRendering

    Partial Public Structure BoxPlotStructure

        ''' <summary>
        ''' Takes back the settings Serialize writes, in its order; the lines and the drawing order
        ''' get room for the counts read.
        ''' </summary>
        Private Sub Deserialize(ByVal reader As SettingsReader)
            ' Each Take consumes the next field of the stream. Every read must stay in the
            ' writer's order, because a read moved or dropped shifts all the later values into the
            ' wrong members.
            Version = reader.Take()
            NumFactors = reader.Take()
            ' The field is read as an Integer and then cast to the form-type enumeration.
            Formtype = CType(CInt(reader.Take()), FENBEFEN.Enums._FormType)
            NumItems = reader.Take()
            ' NumLines and NumOrder are read here, ahead of the blocks they size further down.
            NumLines = reader.Take()
            NumOrder = reader.Take()
            NumSyms = reader.Take()
            NumSymRefs = reader.Take()
            ' The axes come back in the order 2, 3, 0, 1, not in index order, and that order must
            ' be kept.
            Axis(2).Deserialize(reader)
            Axis(3).Deserialize(reader)
            Axis(0).Deserialize(reader)
            Axis(1).Deserialize(reader)
            ' The two side borders come first. The box's own settings follow them, and the side
            ' fills come after that.
            Box.Side(0).BorderLine.Deserialize(reader)
            Box.Side(1).BorderLine.Deserialize(reader)
            Box.Deserialize(reader)
            Box.Side(0).BoxFill.Deserialize(reader)
            Box.Side(1).BoxFill.Deserialize(reader)
            GapGroup = reader.Take()
            GapSubgroup = reader.Take()
            GapAddedPlots = reader.Take()
            OverlayAddedPlots = reader.Take()
            DataLabel.Deserialize(reader)
            DataLabelPosition = reader.Take()
            Box.Side(0).Crossbar.Deserialize(reader)
            Box.Side(1).Crossbar.Deserialize(reader)
            Box.Side(0).CrossbarTick = reader.Take()
            Box.Side(1).CrossbarTick = reader.Take()
            Box.Side(0).CrossbarPct = reader.Take()
            Box.Side(1).CrossbarPct = reader.Take()
            ' The array is grown only when it is missing or has no slot at index NumLines, and it
            ' is never shrunk. Example: NumLines 3 with a length of 3 grows to four slots (0 to
            ' 3), while a length of 6 is kept as it is.
            If Line Is Nothing OrElse Line.Length <= NumLines Then ReDim Preserve Line(NumLines)
            ' Only slots 1 to NumLines are read, so slot 0 gets no data. A count of 0 reads no
            ' lines.
            For i As Integer = 1 To NumLines
                Line(i).Deserialize(reader)
            Next
            Box.Side(0).Whisker.Deserialize(reader)
            Box.Side(1).Whisker.Deserialize(reader)
            Box.Side(0).ConnectBetween.Deserialize(reader)
            Box.Side(1).ConnectBetween.Deserialize(reader)
            Box.Side(0).ConnectWithin.Deserialize(reader)
            Box.Side(1).ConnectWithin.Deserialize(reader)
            Box.ConnectBetween50.Deserialize(reader)
            Box.ConnectWithin50.Deserialize(reader)
            Box.ConnectBetweenMeans.Deserialize(reader)
            Box.ConnectWithinMeans.Deserialize(reader)
            GridLine1(0).Deserialize(reader)
            GridLine1(1).Deserialize(reader)
            GridLine2(0).Deserialize(reader)
            GridLine2(1).Deserialize(reader)
            Grid75.Deserialize(reader)
            Grid50.Deserialize(reader)
            Grid25.Deserialize(reader)
            Labs.Deserialize(reader)
            Legend.Deserialize(reader)
            LegendBP.Deserialize(reader)
            MedianLine.Deserialize(reader)
            MedianSymbols.Deserialize(reader)
            Meta.Deserialize(reader)
            ' Order is resized to exactly NumOrder + 1 slots, growing or shrinking as needed. The
            ' loop starts at 0, so NumOrder 2 reads three values, unlike Line, which starts at 1.
            ReDim Preserve Order(NumOrder)
            For i As Integer = 0 To NumOrder
                Order(i) = reader.Take()
            Next
            PD.Deserialize(reader)
            PTile.Deserialize(reader)
            Box.Side(0).OutlierMildSymbols.Deserialize(reader)
            Box.Side(1).OutlierMildSymbols.Deserialize(reader)
            Box.Side(0).OutlierSevereSymbols.Deserialize(reader)
            Box.Side(1).OutlierSevereSymbols.Deserialize(reader)
            DotPlot.Deserialize(reader)
            ExtraSymbols.Deserialize(reader)
            Xfactor = reader.Take()
            Yfactor = reader.Take()
            Ex.Deserialize(reader)
            ' The density settings are read field by field here rather than through a method of
            ' their own, and that field order must match the writer's.
            With Density
                .Version = reader.Take()
                .Active = reader.Take()
                .NumCalcPoints = reader.Take()
                .IntWidthMethod = reader.Take()
                .IntWidthPctRange = reader.Take()
                .SmoothMethod = reader.Take()
                .Shape = reader.Take()
                .PercentWidth = reader.Take()
                .ShowDensity = reader.Take()
                .ShowFill = reader.Take()
                .ShowBorder = reader.Take()
                .Border.Deserialize(reader)
                .Fill.Deserialize(reader)
            End With
            ' The error-bar fields are split into two runs. HP is read between the error-bar
            ' symbol and CenterType, and the remaining error-bar fields follow it.
            ErrBar.CurrentVersion = reader.Take()
            ErrBar.Active = reader.Take()
            ErrBar.LineDirection = reader.Take()
            ErrBar.Multiplier = reader.Take()
            ErrBar.ErrorBarType = reader.Take()
            ErrBar.PercentWidth = reader.Take()
            ErrBar.CrossbarPercentWidth = reader.Take()
            ErrBar.ShowBorder = reader.Take()
            ErrBar.ShowCrossBar = reader.Take()
            ErrBar.ShowErrorBar = reader.Take()
            ErrBar.ShowFill = reader.Take()
            ErrBar.ShowLine = reader.Take()
            ErrBar.LineSource = reader.Take()
            ErrBar.ShowSymbol = reader.Take()
            ErrBar.Border.Deserialize(reader)
            ErrBar.Fill.Deserialize(reader)
            ErrBar.Line.Deserialize(reader)
            ErrBar.Sym.Deserialize(reader)
            HP.Deserialize(reader)
            ErrBar.CenterType = reader.Take()
            ErrBar.ShowRawSymbol = reader.Take()
            ErrBar.JitterRawData = reader.Take()
            ErrBar.RawDataPercentJitter = reader.Take()
            ErrBar.RawSym.Deserialize(reader)
            ErrBar.ErrorBarTypeMedian = reader.Take()
            ErrBar.CILevel = reader.Take()
            ErrBar.PercentileLow = reader.Take()
            ErrBar.PercentileHigh = reader.Take()
            ' These three switches are the last fields read.
            OverlaySubgroups = reader.Take()
            ReverseGroupAxisOrder = reader.Take()
            ReverseSubGroupOrder = reader.Take()
        End Sub

    End Structure

    Partial Structure BoxPlotParmsStructure

        ''' <summary>
        ''' The box settings as fields joined by ReportSettings.FieldDelimiter: the whole-box values,
        ''' then the switches of each half (Side 0, Side 1). The halves' lines, fills and symbols are
        ''' written by BoxPlotStructure.Serialize.
        ''' </summary>
        Friend Function Serialize() As String
            ' Every field is separated by this delimiter. Nothing is added after the last one.
            Dim d As String = ReportSettings.FieldDelimiter
            ' The function name serves as the result and is extended step by step. This line
            ' writes 24 whole-box fields, starting with Version.
            Serialize = Version.ToString & d & ShowBoxPlot.ToString & d & BoxWidth.ToString & d & FenceType.ToString & d & Jitter.ToString & d & PercentJitterWidth.ToString & d & _
                PercentWidth.ToString & d & MultInnerFence.ToString & d & MultOuterFence.ToString & d & Notched.ToString & d & NumSections.ToString & d & PcntInnerFence.ToString & d & _
                PcntOuterFence.ToString & d & ShowConnectBetween50.ToString & d & ShowConnectWithin50.ToString & d & ShowConnectBetweenMeans.ToString & d & ShowConnectWithinMeans.ToString & d & ShowDotPlot.ToString & d & _
                ShowMedianExtension.ToString & d & ShowMedianLine.ToString & d & ShowMedianSymbol.ToString & d & SourceMedian.ToString & d & PercentileType.ToString & d & Space.ToString
            ' Each side adds 11 more fields, each with a leading delimiter, so the two halves give
            ' 22 fields after the whole-box ones. Side 0 is written completely before side 1.
            For s As Integer = 0 To 1
                Serialize = Serialize & d & Side(s).ShowBoxExtensions.ToString & d & Side(s).ShowBoxFill.ToString & d & Side(s).ShowBoxBorder.ToString & d & Side(s).ShowConnectWithin.ToString & d & Side(s).ShowConnectBetween.ToString & d & Side(s).ShowCrossbar.ToString & d & _
                    Side(s).ShowMildOutliers.ToString & d & Side(s).ShowSevereOutliers.ToString & d & Side(s).ShowWhisker.ToString & d & Side(s).SourceCrossbar.ToString & d & Side(s).SourceWhisker.ToString
            Next
        End Function

        ''' <summary>
        ''' This reads the 24 whole-box fields and then 11 per side, in exactly the order Serialize
        ''' joins them. A field added to one method must be added at the same place in the other.
        ''' </summary>
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Version = reader.Take()
            ShowBoxPlot = reader.Take()
            BoxWidth = reader.Take()
            FenceType = reader.Take()
            Jitter = reader.Take()
            PercentJitterWidth = reader.Take()
            PercentWidth = reader.Take()
            MultInnerFence = reader.Take()
            MultOuterFence = reader.Take()
            Notched = reader.Take()
            NumSections = reader.Take()
            PcntInnerFence = reader.Take()
            PcntOuterFence = reader.Take()
            ShowConnectBetween50 = reader.Take()
            ShowConnectWithin50 = reader.Take()
            ShowConnectBetweenMeans = reader.Take()
            ShowConnectWithinMeans = reader.Take()
            ShowDotPlot = reader.Take()
            ShowMedianExtension = reader.Take()
            ShowMedianLine = reader.Take()
            ShowMedianSymbol = reader.Take()
            SourceMedian = reader.Take()
            PercentileType = reader.Take()
            Space = reader.Take()
            ' All of side 0 is read before side 1, matching the loop in Serialize.
            For s As Integer = 0 To 1
                Side(s).ShowBoxExtensions = reader.Take()
                Side(s).ShowBoxFill = reader.Take()
                Side(s).ShowBoxBorder = reader.Take()
                Side(s).ShowConnectWithin = reader.Take()
                Side(s).ShowConnectBetween = reader.Take()
                Side(s).ShowCrossbar = reader.Take()
                Side(s).ShowMildOutliers = reader.Take()
                Side(s).ShowSevereOutliers = reader.Take()
                Side(s).ShowWhisker = reader.Take()
                Side(s).SourceCrossbar = reader.Take()
                Side(s).SourceWhisker = reader.Take()
            Next
        End Sub

    End Structure

    Partial Structure PTileStructure

        ''' <summary>
        ''' The percentile plot settings as fields joined by ReportSettings.FieldDelimiter: its
        ''' switches, outline and width, then of each segment whether it is drawn, its upper
        ''' percentile and its fill.
        ''' </summary>
        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            ' NumSegments is written before the segments so the reader knows how many triples
            ' follow. OutLine.Serialize supplies its own fields in place.
            Serialize = Version.ToString & d & ShowPercentilePlot.ToString & d & PercentWidth.ToString & d & OutLine.Serialize & d & NumSegments.ToString
            ' Segments are written from 1, so Seg(0) is never stored. A count of 0 adds nothing
            ' after NumSegments. Example: two segments append two triples of active flag, upper
            ' boundary and fill settings.
            For s As Integer = 1 To NumSegments
                Serialize = Serialize & d & Seg(s).Active.ToString & d & Seg(s).UpperBoundary.ToString & d & Seg(s).FillGroups.Serialize
            Next
        End Function

        ''' <summary>
        ''' Reads back what Serialize writes, in the same order: the switches, the outline, the
        ''' segment count, then the segments.
        ''' </summary>
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Version = reader.Take()
            ShowPercentilePlot = reader.Take()
            PercentWidth = reader.Take()
            OutLine.Deserialize(reader)
            NumSegments = reader.Take()
            ' The array is resized to NumSegments + 1 slots, growing or shrinking as needed, and
            ' existing values are kept up to the new size. Slot 0 is left unread.
            ReDim Preserve Seg(NumSegments)
            ' Each segment reads its three parts in the writer's order. A count of 0 leaves only
            ' the resized array.
            For s As Integer = 1 To NumSegments
                Seg(s).Active = reader.Take()
                Seg(s).UpperBoundary = reader.Take()
                Seg(s).FillGroups.Deserialize(reader)
            Next
        End Sub

    End Structure

End Module
End Namespace
