Namespace Reporting
''' <summary>
''' The readers of the plot settings strings: each Deserialize takes back, in order, the fields
''' its Serialize writes (a count kept only up to the entries the setting holds).
''' </summary>
Partial Module ScatterPlots

    Partial Structure ActiveLineStructure
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Active = reader.Take()
            X1 = reader.Take()
            X2 = reader.Take()
            Y1 = reader.Take()
            Y2 = reader.Take()
        End Sub
    End Structure

    Partial Structure AxisParmsType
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
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            FormatSource = CType(CInt(reader.Take()), FENBEFEN.Enums._ObjectFormatSource)
        End Sub
    End Structure

    Partial Structure GridParmsType
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Active = reader.Take()
            Color = reader.Take()
            Length = reader.Take()
            Position = reader.Take()
            Width = reader.Take()
        End Sub
    End Structure

    Partial Structure LegendBPType
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Active = reader.Take()
            DisplayAs = reader.Take()
            LabColorSource = reader.Take()
            NumLab = reader.Take()
            Version = reader.Take()
        End Sub
    End Structure

    Partial Structure LegendType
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
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Active = reader.Take()
            Txt = reader.Take()
        End Sub
    End Structure

    Partial Structure LineType
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Active = reader.Take()
            X0 = reader.Take()
            X1 = reader.Take()
            Y0 = reader.Take()
            Y1 = reader.Take()
        End Sub
    End Structure

    Partial Structure MetaType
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
            Rotated = CBool(reader.Take())
            ShowLegend = reader.Take()
            VertDirection = reader.Take()
        End Sub
    End Structure

    Partial Structure PlotDataType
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
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Active = reader.Take()
            FormatSource = CType(CInt(reader.Take()), FENBEFEN.Enums._ObjectFormatSource)
            NumRefs = reader.Take()
            NumRefs = Math.Min(NumRefs, If(Ref Is Nothing, 0, Ref.Length - 1))
        End Sub
    End Structure

    Partial Structure TextLineStructure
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
            NumComments = Math.Min(NumComments, If(Comments Is Nothing, 0, Comments.Length - 1))
        End Sub
    End Structure

End Module
End Namespace
