Namespace Reporting
''' <summary>
''' The readers of the plot settings strings: each Deserialize takes back, in order, the fields
''' its Serialize writes (a count kept only up to the entries the setting holds).
''' </summary>
Partial Module ScatterPlots

    Partial Structure ActiveLineStructure
        ''' <summary>
        ''' Takes back the five fields ActiveLineStructure.Serialize writes, in its order. The Line
        ''' group is not in the string and keeps its current value.
        ''' </summary>
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Active = reader.Take()
            X1 = reader.Take()
            X2 = reader.Take()
            Y1 = reader.Take()
            Y2 = reader.Take()
        End Sub
    End Structure

    Partial Structure AxisParmsType
        ''' <summary>
        ''' Reads the 38 fields AxisParmsType.Serialize writes: the grid, tick and label readers
        ''' each take their five fields in between. Line, LineAddEnds, Ref and Slot are not stored
        ''' and stay as they were.
        ''' </summary>
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Active = reader.Take()
            Color = reader.Take()
            CrossesAxis = reader.Take()
            DataTickLength = reader.Take()
            GridMajor.Deserialize(reader)
            GridMinor.Deserialize(reader)
            Intercept = reader.Take()
            Label.Deserialize(reader)
            LogBaseId = reader.Take()
            LogBaseIdOpposite = reader.Take()
            LogFormat = reader.Take()
            PositionLabel = reader.Take()
            Scale = reader.Take()
            ScaleOpposite = reader.Take()
            Slope = reader.Take()
            TickMajor.Deserialize(reader)
            TickMinor.Deserialize(reader)
            Width = reader.Take()
        End Sub
    End Structure

    Partial Structure DataLimitsType
        ''' <summary>
        ''' Eleven fields in Serialize's order; every member of DataLimitsType is stored.
        ''' </summary>
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Custom = reader.Take()
            NumGroups = reader.Take()
            NumPointsPerGroup = reader.Take()
            NumSubGroups = reader.Take()
            Version = reader.Take()
            XIntsOnly = reader.Take()
            XMax = reader.Take()
            XMin = reader.Take()
            YIntsOnly = reader.Take()
            YMax = reader.Take()
            YMin = reader.Take()
        End Sub
    End Structure

    Partial Structure FillGroupsStructure
        ''' <summary>
        ''' FormatSource is the only field a fill group stores. It is written as an integer and
        ''' turned back into the enumeration here, so the Group fills keep their current values.
        ''' </summary>
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            FormatSource = CType(CInt(reader.Take()), FENBEFEN.Enums._ObjectFormatSource)
        End Sub
    End Structure

    Partial Structure GridParmsType
        ''' <summary>
        ''' Five fields, matching GridParmsType.Serialize field for field.
        ''' </summary>
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Active = reader.Take()
            Color = reader.Take()
            Length = reader.Take()
            Position = reader.Take()
            Width = reader.Take()
        End Sub
    End Structure

    Partial Structure LegendBPType
        ''' <summary>
        ''' Five fields. The Lab array is not stored, so NumLab comes back without the labels it
        ''' counts.
        ''' </summary>
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Active = reader.Take()
            DisplayAs = reader.Take()
            LabColorSource = reader.Take()
            NumLab = reader.Take()
            Version = reader.Take()
        End Sub
    End Structure

    Partial Structure LegendType
        ''' <summary>
        ''' Reads LegendType in Serialize's order. Fill takes one field and each label takes five,
        ''' so the legend spans 58 fields. The label, entry, order and margin arrays, the frame and
        ''' its added ends are not stored.
        ''' </summary>
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Active = reader.Take()
            ActiveOnlyIfMultiGroups = reader.Take()
            EntryDirection = reader.Take()
            EntryId = reader.Take()
            Fill.Deserialize(reader)
            GLabColorSource = reader.Take()
            GLabSymDisplayType = reader.Take()
            GLabUseActualSymSize = reader.Take()
            Height = reader.Take()
            HortPosition = reader.Take()
            Inside = reader.Take()
            Label.Deserialize(reader)
            Label2.Deserialize(reader)
            Left = reader.Take()
            MarginInsideBetweenColumns = reader.Take()
            MarginInsideBetweenSymText = reader.Take()
            MaxBoxHeight = reader.Take()
            MaxTHeight = reader.Take()
            NumColumns = reader.Take()
            NumEntries = reader.Take()
            NumEntryOrder = reader.Take()
            NumGLab = reader.Take()
            NumGroups = reader.Take()
            NumSLab = reader.Take()
            NumTLab = reader.Take()
            NumVLab = reader.Take()
            Order = reader.Take()
            Orientation = reader.Take()
            Position = reader.Take()
            ShiftH = reader.Take()
            ShiftV = reader.Take()
            ShowFill = reader.Take()
            ShowFrame = reader.Take()
            ShowGroups = reader.Take()
            ShowLegend = reader.Take()
            SLabColorSource = reader.Take()
            SLabDisplayAsSquares = reader.Take()
            SLabUseActualSymSize = reader.Take()
            SpacingAfter = reader.Take()
            SpacingBefore = reader.Take()
            THeightTitle = reader.Take()
            TLabColorSource = reader.Take()
            TLabWidthSource = reader.Take()
            Top = reader.Take()
            Transparency = reader.Take()
            VertPosition = reader.Take()
            VertSpacingType = reader.Take()
            VLabColorSource = reader.Take()
            VLabWidthSource = reader.Take()
            Width = reader.Take()
        End Sub
    End Structure

    Partial Structure Line1Type
        ''' <summary>
        ''' Active and the text only; the line group and its added ends are not stored.
        ''' </summary>
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Active = reader.Take()
            Txt = reader.Take()
        End Sub
    End Structure

    Partial Structure LineType
        ''' <summary>
        ''' Five fields as LineType.Serialize writes them; Line is not stored.
        ''' </summary>
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Active = reader.Take()
            X0 = reader.Take()
            X1 = reader.Take()
            Y0 = reader.Take()
            Y1 = reader.Take()
        End Sub
    End Structure

    Partial Structure MetaType
        ''' <summary>
        ''' Eighteen scalar fields. The per-axis arrays Reset allocates are not stored and keep
        ''' their current contents.
        ''' </summary>
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Bottom = reader.Take()
            HiGrp = reader.Take()
            HiHort = reader.Take()
            HiNum = reader.Take()
            HiVert = reader.Take()
            HortDirection = reader.Take()
            iX = reader.Take()
            iY = reader.Take()
            LegendLength = reader.Take()
            LegendTop = reader.Take()
            LoGrp = reader.Take()
            LoHort = reader.Take()
            LoNum = reader.Take()
            LoVert = reader.Take()
            RightEdge = reader.Take()
            ' Rotated is written by Boolean.ToString as True or False, so CBool turns it back into
            ' a Boolean.
            Rotated = CBool(reader.Take())
            ShowLegend = reader.Take()
            VertDirection = reader.Take()
        End Sub
    End Structure

    Partial Structure PlotDataType
        ''' <summary>
        ''' 27 fields: each fill takes its one FormatSource field and every other member takes one.
        ''' GroupVars, LogScale, Margin, the frame and its added ends are not stored.
        ''' </summary>
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            BackgroundFill.Deserialize(reader)
            BackgroundTransparency = reader.Take()
            DataHeight = reader.Take()
            DataLabelVar = reader.Take()
            DataWidth = reader.Take()
            InteriorFill.Deserialize(reader)
            InteriorTransparency = reader.Take()
            iX = reader.Take()
            iY = reader.Take()
            MaxGroupVars = reader.Take()
            N = reader.Take()
            NumGroups = reader.Take()
            NumGroupVars = reader.Take()
            Orientation = reader.Take()
            Overlay = reader.Take()
            ShowBackgroundFill = reader.Take()
            ShowBackgroundFrame = reader.Take()
            ShowInteriorFill = reader.Take()
            XAxisSet = reader.Take()
            XMax = reader.Take()
            XMin = reader.Take()
            YAxisSet = reader.Take()
            YMax = reader.Take()
            YMin = reader.Take()
            ZAxisSet = reader.Take()
            ZMax = reader.Take()
            ZMin = reader.Take()
        End Sub
    End Structure

    Partial Structure SymbolGroupsStructure
        ''' <summary>
        ''' Active, the format source as an integer, and the reference count; the symbols and
        ''' references themselves are not read.
        ''' </summary>
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Active = reader.Take()
            FormatSource = CType(CInt(reader.Take()), FENBEFEN.Enums._ObjectFormatSource)
            NumRefs = reader.Take()
            ' The saved count is cut to the highest index of Ref, or to 0 when Ref is unset, so it
            ' never points past the references that exist. After Defaults, which leaves only
            ' Ref(0), any saved count becomes 0.
            NumRefs = Math.Min(NumRefs, If(Ref Is Nothing, 0, Ref.Length - 1))
        End Sub
    End Structure

    Partial Structure TextLineStructure
        ''' <summary>
        ''' Five fields in Serialize's order. The font and the per-layout arrays are not stored.
        ''' </summary>
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Active = reader.Take()
            Color = reader.Take()
            LayType = reader.Take()
            Text = reader.Take()
            Transparency = reader.Take()
        End Sub
    End Structure

    Partial Structure TitlesStructure
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            DataPoint.Deserialize(reader)
            NumComments = reader.Take()
            ' DataPoint takes five fields. NumComments is then limited to the last index of
            ' Comments in the same way as NumRefs: after TitlesStructure.Reset, which leaves one
            ' comment at index 0, a saved 3 becomes 0.
            NumComments = Math.Min(NumComments, If(Comments Is Nothing, 0, Comments.Length - 1))
        End Sub
    End Structure

    Partial Structure RosePlotType

        ''' <summary>
        ''' The rose plot settings as fields joined by ReportSettings.FieldDelimiter, as the rose
        ''' plot window shows them for editing: the values of the rose, then its axes, grid lines,
        ''' symbols, lines, fills, titles, legend and plot area.
        ''' </summary>
        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return BinOffset.ToString & d & BinOffsetData.ToString & d & DataType.ToString & d & Direction.ToString & d & GroupDisplay.ToString & d & _
                HistogramBasePercent.ToString & d & InteriorObjects.ToString & d & InteriorObjectsBins.ToString & d & InteriorObjectsMax.ToString & d & InteriorObjectsRadius.ToString & d & _
                MagnitudeLabelAngle.ToString & d & MagnitudeLabelShiftHorizontal.ToString & d & MagnitudeLabelShiftVertical.ToString & d & MagnitudeType.ToString & d & MeanLineRadius.ToString & d & _
                MeanSymbolRadius.ToString & d & NumMagnitudeCircles.ToString & d & NumRadialAxes.ToString & d & RawDataBins.ToString & d & RawDataRadius.ToString & d & _
                RawDataWidth.ToString & d & ReferenceAngle.ToString & d & ReferenceCircleLabelRadiusAdd.ToString & d & ReferenceCircleNumMajorTicks.ToString & d & ReferenceCircleNumMinorTicks.ToString & d & _
                ReferenceCircleRadius.ToString & d & RosePetalWidth.ToString & d & ShowAlternateBinFill.ToString & d & ShowInteriorObjectsBorders.ToString & d & ShowInteriorObjectsFills.ToString & d & _
                ShowMagnitudeCircles.ToString & d & ShowMagnitudeLabels.ToString & d & ShowMagnitudeLine.ToString & d & ShowMeanLines.ToString & d & ShowMeanSymbols.ToString & d & _
                ShowReferenceCircle.ToString & d & ShowReferenceCircleLabels.ToString & d & ShowReferenceCircleMajorTickmarks.ToString & d & ShowReferenceCircleMinorTickmarks.ToString & d & Axis(0).Serialize & d & _
                Axis(1).Serialize & d & Axis(2).Serialize & d & Axis(3).Serialize & d & GridLine1(0).Serialize & d & GridLine1(1).Serialize & d & _
                GridLine2(0).Serialize & d & GridLine2(1).Serialize & d & ExtraSymbols.Serialize & d & InteriorObjectsBorders.Serialize & d & InteriorObjectsFills.Serialize & d & _
                Labs.Serialize & d & Legend.Serialize & d & MeanLines.Serialize & d & MeanSymbols.Serialize & d & PD.Serialize & d & _
                Symbols.Serialize
        End Function

        ''' <summary>Takes back the settings Serialize writes; a shorter or damaged string sets the fields before it ends.</summary>
        Private Sub ReadSettings(ByVal inString As String)
            ' Reads positionally, in Serialize's order, over values Initialize has already set. An
            ' invalid-operation or invalid-cast exception stops the read at the failing field,
            ' keeping the fields read before it and the defaults after it. Any other exception
            ' passes to the caller.
            Dim reader As New SettingsReader(inString)
            Try
                ' The 39 scalar fields come first, as Serialize writes them.
                BinOffset = reader.Take()
                BinOffsetData = reader.Take()
                DataType = reader.Take()
                Direction = reader.Take()
                GroupDisplay = reader.Take()
                HistogramBasePercent = reader.Take()
                InteriorObjects = reader.Take()
                InteriorObjectsBins = reader.Take()
                InteriorObjectsMax = reader.Take()
                InteriorObjectsRadius = reader.Take()
                MagnitudeLabelAngle = reader.Take()
                MagnitudeLabelShiftHorizontal = reader.Take()
                MagnitudeLabelShiftVertical = reader.Take()
                MagnitudeType = reader.Take()
                MeanLineRadius = reader.Take()
                MeanSymbolRadius = reader.Take()
                NumMagnitudeCircles = reader.Take()
                NumRadialAxes = reader.Take()
                RawDataBins = reader.Take()
                RawDataRadius = reader.Take()
                RawDataWidth = reader.Take()
                ReferenceAngle = reader.Take()
                ReferenceCircleLabelRadiusAdd = reader.Take()
                ReferenceCircleNumMajorTicks = reader.Take()
                ReferenceCircleNumMinorTicks = reader.Take()
                ReferenceCircleRadius = reader.Take()
                RosePetalWidth = reader.Take()
                ' These three are Boolean fields, written as True or False, and so go through
                ' CBool. The Show fields after them are Integer.
                ShowAlternateBinFill = CBool(reader.Take())
                ShowInteriorObjectsBorders = CBool(reader.Take())
                ShowInteriorObjectsFills = CBool(reader.Take())
                ShowMagnitudeCircles = reader.Take()
                ShowMagnitudeLabels = reader.Take()
                ShowMagnitudeLine = reader.Take()
                ShowMeanLines = reader.Take()
                ShowMeanSymbols = reader.Take()
                ShowReferenceCircle = reader.Take()
                ShowReferenceCircleLabels = reader.Take()
                ShowReferenceCircleMajorTickmarks = reader.Take()
                ShowReferenceCircleMinorTickmarks = reader.Take()
                ' The nested readers index into Axis(0 to 3), GridLine1(0 to 1) and GridLine2(0 to
                ' 1), so those arrays must exist. Initialize allocates them before calling here.
                Axis(0).Deserialize(reader)
                Axis(1).Deserialize(reader)
                Axis(2).Deserialize(reader)
                Axis(3).Deserialize(reader)
                GridLine1(0).Deserialize(reader)
                GridLine1(1).Deserialize(reader)
                GridLine2(0).Deserialize(reader)
                GridLine2(1).Deserialize(reader)
                ' The symbol groups and titles read counts and cut them to the arrays Initialize
                ' sized. The legend and plot data readers take their nested fills and labels in
                ' turn.
                ExtraSymbols.Deserialize(reader)
                InteriorObjectsBorders.Deserialize(reader)
                InteriorObjectsFills.Deserialize(reader)
                Labs.Deserialize(reader)
                Legend.Deserialize(reader)
                MeanLines.Deserialize(reader)
                MeanSymbols.Deserialize(reader)
                ' PD reads its background and interior fills as one field each between its
                ' scalars.
                PD.Deserialize(reader)
                Symbols.Deserialize(reader)
            Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is InvalidCastException
            End Try
        End Sub

    End Structure

End Module
End Namespace
