Namespace Reporting
Partial Module ScatterPlots

    <Serializable()> Structure ActiveLineStructure : Implements ICloneable
        Dim Active As Integer
        Dim Line As LineGroupsStructure
        Dim X1 As Double
        Dim X2 As Double
        Dim Y1 As Double
        Dim Y2 As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As ActiveLineStructure = Me
            c.Line = CType(Line.Clone, LineGroupsStructure)
            Return c
        End Function

        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return Active.ToString & d & _
                X1.ToString & d & _
                X2.ToString & d & _
                Y1.ToString & d & _
                Y2.ToString
        End Function
    End Structure

    <Serializable()> Structure AxisParmsType : Implements ICloneable
        Dim Active As Integer
        Dim Color As Integer
        Dim CrossesAxis As String
        Dim DataTickLength As Double
        Dim GridMajor As GridParmsType
        Dim GridMinor As GridParmsType
        Dim Intercept As Double
        Dim Label As TextLineStructure
        Dim Line As LineGroupsStructure
        Dim LineAddEnds As LineAddEndsType
        Dim LogBaseId As Integer
        Dim LogBaseIdOpposite As Double
        Dim LogFormat As Integer
        Dim PositionLabel As String
        Dim Ref As RefStructure
        Dim Scale As Integer
        Dim ScaleOpposite As Double
        Dim Slope As Double
        Dim TickMajor As GridParmsType
        Dim TickMinor As GridParmsType
        Dim Width As Integer

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As AxisParmsType = Me
            c.GridMajor = CType(GridMajor.Clone, GridParmsType)
            c.GridMinor = CType(GridMinor.Clone, GridParmsType)
            c.Label = CType(Label.Clone, TextLineStructure)
            c.Line = CType(Line.Clone, LineGroupsStructure)
            c.LineAddEnds = CType(LineAddEnds.Clone, LineAddEndsType)
            c.Ref = CType(Ref.Clone, RefStructure)
            c.TickMajor = CType(TickMajor.Clone, GridParmsType)
            c.TickMinor = CType(TickMinor.Clone, GridParmsType)
            Return c
        End Function

        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return Active.ToString & d & _
                Color.ToString & d & _
                CrossesAxis & d & _
                DataTickLength.ToString & d & _
                GridMajor.Serialize & d & _
                GridMinor.Serialize & d & _
                Intercept.ToString & d & _
                Label.Serialize & d & _
                LogBaseId.ToString & d & _
                LogBaseIdOpposite.ToString & d & _
                LogFormat.ToString & d & _
                PositionLabel & d & _
                Scale.ToString & d & _
                ScaleOpposite.ToString & d & _
                Slope.ToString & d & _
                TickMajor.Serialize & d & _
                TickMinor.Serialize & d & _
                Width.ToString
        End Function
    End Structure

    <Serializable()> Structure BoxDataType : Implements ICloneable
        Dim GroupName() As String
        Dim Grp1Name() As String
        Dim Grp2Name() As String
        Dim iGroup(,) As Integer
        Dim iGrp1() As Integer
        Dim iGrp2() As Integer
        Dim NumGroups As Integer
        Dim NumGrp1s As Integer
        Dim NumGrp2s As Integer

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As BoxDataType = Me
            If GroupName IsNot Nothing Then c.GroupName = CType(GroupName.Clone, String())
            If Grp1Name IsNot Nothing Then c.Grp1Name = CType(Grp1Name.Clone, String())
            If Grp2Name IsNot Nothing Then c.Grp2Name = CType(Grp2Name.Clone, String())
            If iGroup IsNot Nothing Then c.iGroup = CType(iGroup.Clone, Integer(,))
            If iGrp1 IsNot Nothing Then c.iGrp1 = CType(iGrp1.Clone, Integer())
            If iGrp2 IsNot Nothing Then c.iGrp2 = CType(iGrp2.Clone, Integer())
            Return c
        End Function
    End Structure

    <Serializable()> Structure BrushType
        Dim Brush As Double
    End Structure

    <Serializable()> Structure DataLimitsType : Implements ICloneable
        Dim Custom As Boolean
        Dim NumGroups As Double
        Dim NumPointsPerGroup As Double
        Dim NumSubGroups As Integer
        Dim Version As Integer
        Dim XIntsOnly As Integer
        Dim XMax As Double
        Dim XMin As Double
        Dim YIntsOnly As Integer
        Dim YMax As Double
        Dim YMin As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As DataLimitsType = Me
            Return c
        End Function

        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return Custom.ToString & d & _
                NumGroups.ToString & d & _
                NumPointsPerGroup.ToString & d & _
                NumSubGroups.ToString & d & _
                Version.ToString & d & _
                XIntsOnly.ToString & d & _
                XMax.ToString & d & _
                XMin.ToString & d & _
                YIntsOnly.ToString & d & _
                YMax.ToString & d & _
                YMin.ToString
        End Function
    End Structure

    <Serializable()> Structure DensityTraceType
        Dim DensityPercent As Double
        Dim DSum As Double
        Dim MaxDensity As Double
        Dim NumDensities As Double
        Dim TraceDone As Integer
        Dim Wide As Double
        Dim XMax As Double
        Dim XMin As Double
    End Structure

    <Serializable()> Structure ErrorBoundsType
        Dim UserDelta As Double
        Dim UserLowerBound As Double
        Dim UserUpperBound As Double
    End Structure

    <Serializable()> Structure ExtraLineStructure : Implements ICloneable
        Dim Active As Integer
        Dim Line As LineGroupsStructure
        Dim LineDirection As Integer
        Dim Value As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As ExtraLineStructure = Me
            c.Line = CType(Line.Clone, LineGroupsStructure)
            Return c
        End Function
    End Structure

    <Serializable()> Structure FillFormatStructure : Implements ICloneable
        Dim Fill As FillStructure
        Dim Transparency As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As FillFormatStructure = Me
            c.Fill = CType(Fill.Clone, FillStructure)
            Return c
        End Function
    End Structure

    <Serializable()> Structure FillGroupsStructure : Implements ICloneable
        Dim FormatSource As Double
        Dim Group() As FillFormatStructure

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As FillGroupsStructure = Me
            If Group IsNot Nothing Then
                c.Group = CType(Group.Clone, FillFormatStructure())
                For i As Integer = 0 To Group.Length - 1
                    c.Group(i) = CType(Group(i).Clone, FillFormatStructure)
                Next
            End If
            Return c
        End Function

        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return FormatSource.ToString
        End Function
    End Structure

    <Serializable()> Structure FillStructure : Implements ICloneable
        Dim Bounds As System.Drawing.RectangleF
        Dim BrushType As Integer
        Dim CenterFlag As Integer
        Dim GradientType As Integer
        Dim IsColorBar As Boolean

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As FillStructure = Me
            Return c
        End Function
    End Structure

    <Serializable()> Structure FiveNumberSummaryType
        Dim FenceType As Integer
        Dim InnerFence As Double
        Dim InnerFencePcnt As Double
        Dim LowerAdjacent As Double
        Dim LowerSevere As Double
        Dim Mean As Double
        Dim N As Double
        Dim OuterFence As Double
        Dim OuterFencePcnt As Double
        Dim Percentile As Integer
        Dim Q10 As Double
        Dim Q25 As Double
        Dim Q5 As Double
        Dim Q50 As Double
        Dim Q75 As Double
        Dim Q90 As Double
        Dim Q95 As Double
        Dim UpperAdjacent As Double
        Dim UpperSevere As Double
    End Structure

    <Serializable()> Structure FontType : Implements ICloneable
        Dim Angle As Integer
        Dim FontName As String
        Dim Size As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As FontType = Me
            Return c
        End Function
    End Structure

    <Serializable()> Structure GradientRow
    End Structure

    <Serializable()> Structure GradientStructure
    End Structure

    <Serializable()> Structure GridParmsType : Implements ICloneable
        Dim Active As Integer
        Dim Color As Integer
        Dim Width As Integer

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As GridParmsType = Me
            Return c
        End Function

        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return Active.ToString & d & _
                Color.ToString & d & _
                Width.ToString
        End Function
    End Structure

    <Serializable()> Structure GroupStatistics
        Dim c0b4c7760eb05eca1e993266b94bfd2a7 As Double
        Dim c1263361946712404c34b25c2f34b2a8e As Double
        Dim c88928f915d7583e2649a99221c58e728 As Integer
        Dim c97e63d04db660cd7548646d9156af8f2 As Double
        Dim ca131b048553aca538036f347c256dc43 As Double
        Dim cb6f75f4ee5da7ea84234feaf39754242 As Double
        Dim ce29c33727abdf9eeddf1bfabdb7af7ae As Double
        Dim ce60de715f52663d353aa66b10f9c454b As Double
        Dim Count As Integer
        Dim SumX As Double
        Dim SumXX As Double
        Dim SumXY As Double
        Dim SumY As Double
        Dim SumYY As Double
    End Structure

    <Serializable()> Structure GSParmsType : Implements ICloneable
        Dim ActiveLabel() As String
        Dim CrossedEfficacy As Integer
        Dim CrossedFutility As Integer
        Dim GSDesign As Double
        Dim GSDirection As Double
        Dim GSPlotType As Integer
        Dim LineUpDown() As Integer
        Dim OrigLabel() As String

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As GSParmsType = Me
            If ActiveLabel IsNot Nothing Then c.ActiveLabel = CType(ActiveLabel.Clone, String())
            If LineUpDown IsNot Nothing Then c.LineUpDown = CType(LineUpDown.Clone, Integer())
            If OrigLabel IsNot Nothing Then c.OrigLabel = CType(OrigLabel.Clone, String())
            Return c
        End Function
    End Structure

    <Serializable()> Structure LabelSubstitutesType : Implements ICloneable
        Dim D As String
        Dim Distribution As String
        Dim G As String
        Dim GV As String
        Dim M As String
        Dim Model As String
        Dim S As String
        Dim T As String
        Dim T1 As String
        Dim T2 As String
        Dim X As String
        Dim XVar As String
        Dim XVarDataType As Integer
        Dim Y As String
        Dim YVar As String
        Dim YVarDataType As Integer
        Dim Z As String
        Dim ZVar As String

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As LabelSubstitutesType = Me
            Return c
        End Function
    End Structure

    <Serializable()> Structure LegendBPType : Implements ICloneable
        Dim Active As Integer
        Dim DisplayAs As Integer
        Dim Lab() As LegendLabelType
        Dim LabColorSource As Integer
        Dim NumLab As Integer
        Dim Version As Integer

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As LegendBPType = Me
            If Lab IsNot Nothing Then
                c.Lab = CType(Lab.Clone, LegendLabelType())
                For i As Integer = 0 To Lab.Length - 1
                    c.Lab(i) = CType(Lab(i).Clone, LegendLabelType)
                Next
            End If
            Return c
        End Function

        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return Active.ToString & d & _
                DisplayAs.ToString & d & _
                LabColorSource.ToString & d & _
                NumLab.ToString & d & _
                Version.ToString
        End Function
    End Structure

    <Serializable()> Structure LegendEntryType
        Dim Height As Double
        Dim HortSymbol As Single
        Dim HortText As Double
        Dim MaxHeight As Single
        Dim MaxTitleHeight As Integer
        Dim SymbolSpace As Double
        Dim TitleHeight As Single
        Dim TitleWidth As Single
        Dim Vert As Double
        Dim VerticalSpace As Double
        Dim WidthEntry As Single
        Dim WidthSymbol As Single
        Dim WidthText As Single
    End Structure

    <Serializable()> Structure LegendLabelsType
        Dim Entry() As Double
        Dim NumEntries As Integer
        Dim ShowGroups As Boolean
    End Structure

    <Serializable()> Structure LegendLabelType : Implements ICloneable
        Dim CombiningText As String
        Dim CustomFont As Integer
        Dim CustomLabel As Integer
        Dim CustomLayout As Integer
        Dim CustomLength As Integer
        Dim CustomSize As Integer
        Dim CustomTitle As Integer
        Dim CustomWidth As Integer
        Dim LabelOrder As Integer
        Dim Length As Single
        Dim LineLength As Double
        Dim LineWidth As Double
        Dim NewColumn As Integer
        Dim Show As Integer
        Dim ShowByGroups As Integer
        Dim ShowGroup As Boolean
        Dim ShowSymbols As Integer
        Dim ShowVertSpace As Integer
        Dim SymbolSize As Double
        Dim SymRadius As Single
        Dim SymRadiusTrend As Double
        Dim THeight As Single
        Dim Title As TextLineStructure
        Dim TitleHeight As Single
        Dim TitleWidth As Single
        Dim TWidth As Single
        Dim TxT As TextLineStructure
        Dim VerticalSpace As Double
        Dim Width As Single

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As LegendLabelType = Me
            c.Title = CType(Title.Clone, TextLineStructure)
            c.TxT = CType(TxT.Clone, TextLineStructure)
            Return c
        End Function
    End Structure

    <Serializable()> Structure LegendType : Implements ICloneable
        Dim Active As Integer
        Dim ActiveOnlyIfMultiGroups As Integer
        Dim Entry() As LegendEntryType
        Dim EntryDirection As Integer
        Dim EntryId As Integer
        Dim EntryOrder() As Integer
        Dim Fill As FillGroupsStructure
        Dim Frame As LineGroupsStructure
        Dim FrameAddEnds As LineAddEndsType
        Dim GLab() As LegendLabelType
        Dim GLabColorSource As Integer
        Dim GLabSymDisplayType As Integer
        Dim GLabUseActualSymSize As Integer
        Dim GroupOrder() As Integer
        Dim Height As Double
        Dim HortPosition As Single
        Dim Inside As Integer
        Dim Label As TextLineStructure
        Dim Label2 As TextLineStructure
        Dim Left As Double
        Dim Margin() As Double
        Dim MarginInside() As Double
        Dim MarginInsideBetweenColumns As Integer
        Dim MarginInsideBetweenSymText As Integer
        Dim MaxBoxHeight As Single
        Dim MaxTHeight As Single
        Dim NumColumns As Integer
        Dim NumEntries As Integer
        Dim NumEntryOrder As Integer
        Dim NumGLab As Integer
        Dim NumGroups As Double
        Dim NumSLab As Integer
        Dim NumTLab As Integer
        Dim NumVLab As Integer
        Dim Order As Integer
        Dim Orientation As Integer
        Dim Position As Integer
        Dim ShiftH As Double
        Dim ShiftV As Double
        Dim ShowFill As Boolean
        Dim ShowFrame As Boolean
        Dim ShowGroups As Integer
        Dim ShowLegend As Integer
        Dim SLab() As LegendLabelType
        Dim SLabColorSource As Integer
        Dim SLabDisplayAsSquares As Integer
        Dim SLabUseActualSymSize As Integer
        Dim SpacingAfter As Double
        Dim SpacingBefore As Double
        Dim THeightTitle As Double
        Dim TLab() As LegendLabelType
        Dim TLabColorSource As Integer
        Dim TLabWidthSource As Integer
        Dim Top As Double
        Dim Transparency As Integer
        Dim VertPosition As Double
        Dim VertSpacingType As Integer
        Dim VLab() As LegendLabelType
        Dim VLabColorSource As Integer
        Dim VLabWidthSource As Integer
        Dim Width As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As LegendType = Me
            If Entry IsNot Nothing Then c.Entry = CType(Entry.Clone, LegendEntryType())
            If EntryOrder IsNot Nothing Then c.EntryOrder = CType(EntryOrder.Clone, Integer())
            c.Fill = CType(Fill.Clone, FillGroupsStructure)
            c.Frame = CType(Frame.Clone, LineGroupsStructure)
            c.FrameAddEnds = CType(FrameAddEnds.Clone, LineAddEndsType)
            If GLab IsNot Nothing Then
                c.GLab = CType(GLab.Clone, LegendLabelType())
                For i As Integer = 0 To GLab.Length - 1
                    c.GLab(i) = CType(GLab(i).Clone, LegendLabelType)
                Next
            End If
            If GroupOrder IsNot Nothing Then c.GroupOrder = CType(GroupOrder.Clone, Integer())
            c.Label = CType(Label.Clone, TextLineStructure)
            c.Label2 = CType(Label2.Clone, TextLineStructure)
            If Margin IsNot Nothing Then c.Margin = CType(Margin.Clone, Double())
            If MarginInside IsNot Nothing Then c.MarginInside = CType(MarginInside.Clone, Double())
            If SLab IsNot Nothing Then
                c.SLab = CType(SLab.Clone, LegendLabelType())
                For i As Integer = 0 To SLab.Length - 1
                    c.SLab(i) = CType(SLab(i).Clone, LegendLabelType)
                Next
            End If
            If TLab IsNot Nothing Then
                c.TLab = CType(TLab.Clone, LegendLabelType())
                For i As Integer = 0 To TLab.Length - 1
                    c.TLab(i) = CType(TLab(i).Clone, LegendLabelType)
                Next
            End If
            If VLab IsNot Nothing Then
                c.VLab = CType(VLab.Clone, LegendLabelType())
                For i As Integer = 0 To VLab.Length - 1
                    c.VLab(i) = CType(VLab(i).Clone, LegendLabelType)
                Next
            End If
            Return c
        End Function

        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return Active.ToString & d & _
                ActiveOnlyIfMultiGroups.ToString & d & _
                EntryDirection.ToString & d & _
                EntryId.ToString & d & _
                Fill.Serialize & d & _
                GLabColorSource.ToString & d & _
                GLabSymDisplayType.ToString & d & _
                GLabUseActualSymSize.ToString & d & _
                Height.ToString & d & _
                HortPosition.ToString & d & _
                Inside.ToString & d & _
                Label.Serialize & d & _
                Label2.Serialize & d & _
                Left.ToString & d & _
                MarginInsideBetweenColumns.ToString & d & _
                MarginInsideBetweenSymText.ToString & d & _
                MaxBoxHeight.ToString & d & _
                MaxTHeight.ToString & d & _
                NumColumns.ToString & d & _
                NumEntries.ToString & d & _
                NumEntryOrder.ToString & d & _
                NumGLab.ToString & d & _
                NumGroups.ToString & d & _
                NumSLab.ToString & d & _
                NumTLab.ToString & d & _
                NumVLab.ToString & d & _
                Order.ToString & d & _
                Orientation.ToString & d & _
                Position.ToString & d & _
                ShiftH.ToString & d & _
                ShiftV.ToString & d & _
                ShowFill.ToString & d & _
                ShowFrame.ToString & d & _
                ShowGroups.ToString & d & _
                ShowLegend.ToString & d & _
                SLabColorSource.ToString & d & _
                SLabDisplayAsSquares.ToString & d & _
                SLabUseActualSymSize.ToString & d & _
                SpacingAfter.ToString & d & _
                SpacingBefore.ToString & d & _
                THeightTitle.ToString & d & _
                TLabColorSource.ToString & d & _
                TLabWidthSource.ToString & d & _
                Top.ToString & d & _
                Transparency.ToString & d & _
                VertPosition.ToString & d & _
                VertSpacingType.ToString & d & _
                VLabColorSource.ToString & d & _
                VLabWidthSource.ToString & d & _
                Width.ToString
        End Function
    End Structure

    <Serializable()> Structure Line1Type : Implements ICloneable
        Dim Active As Integer
        Dim Line As LineGroupsStructure
        Dim LineAddEnds As LineAddEndsType
        Dim Txt As String

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As Line1Type = Me
            c.Line = CType(Line.Clone, LineGroupsStructure)
            c.LineAddEnds = CType(LineAddEnds.Clone, LineAddEndsType)
            Return c
        End Function

        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return Active.ToString & d & _
                Txt
        End Function
    End Structure

    <Serializable()> Structure LineAddEndsType : Implements ICloneable
        Dim AddToEnd As Double
        Dim AddToStart As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As LineAddEndsType = Me
            Return c
        End Function
    End Structure

    <Serializable()> Structure LineGroupsStructure : Implements ICloneable
        Dim Active As Integer
        Dim FormatSource As Double
        Dim Group() As LineStructure
        Dim Grp As Integer

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As LineGroupsStructure = Me
            If Group IsNot Nothing Then
                c.Group = CType(Group.Clone, LineStructure())
                For i As Integer = 0 To Group.Length - 1
                    c.Group(i) = CType(Group(i).Clone, LineStructure)
                Next
            End If
            Return c
        End Function
    End Structure

    <Serializable()> Structure LinePatternType
        Dim PatternChoice As Double
    End Structure

    <Serializable()> Structure LinePlotArrayType
    End Structure

    <Serializable()> Structure LinePlotDataType
        Dim CLMinMax As CategoryModels.MinMaxType
        Dim Label As String
        Dim NumDataPoints As Integer
        Dim XMinMax As CategoryModels.MinMaxType
        Dim XYData() As Double
        Dim YMinMax As CategoryModels.MinMaxType
    End Structure

    <Serializable()> Structure LinePlotLineDataType
        Dim Groups() As PoissonModels.WeibullGroupType
        Dim NumGroups As Integer
    End Structure

    <Serializable()> Structure LinePlotPointType
    End Structure

    <Serializable()> Structure LineStructure : Implements ICloneable
        Dim Fill As FillStructure
        Dim Style As LineStyleType
        Dim Transparency As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As LineStructure = Me
            c.Fill = CType(Fill.Clone, FillStructure)
            c.Style = CType(Style.Clone, LineStyleType)
            Return c
        End Function
    End Structure

    <Serializable()> Structure LineStyleType : Implements ICloneable
        Dim BeginArrow As Double
        Dim EndArrow As Double
        Dim Pattern As LinePatternType
        Dim Width As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As LineStyleType = Me
            Return c
        End Function
    End Structure

    <Serializable()> Structure LineType : Implements ICloneable
        Dim X0 As Integer
        Dim X1 As Integer
        Dim Y0 As Integer
        Dim Y1 As Integer

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As LineType = Me
            Return c
        End Function

        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return X0.ToString & d & _
                X1.ToString & d & _
                Y0.ToString & d & _
                Y1.ToString
        End Function
    End Structure

    <Serializable()> Structure MetaType : Implements ICloneable
        Dim AxisExactLoc() As Double
        Dim AxisLabelLoc() As Double
        Dim AxisLineLoc() As Double
        Dim AxisLoc() As Double
        Dim Bottom As Double
        Dim HiGrp As Integer
        Dim HiHort As Integer
        Dim HiNum As Integer
        Dim HiVert As Integer
        Dim HortDirection As Integer
        Dim iAxisActive() As Integer
        Dim iExtend() As Double
        Dim iExtendActive() As Integer
        Dim Intercept() As Double
        Dim iPlot() As Double
        Dim iX As Integer
        Dim iY As Integer
        Dim LegendLength As Double
        Dim LegendTop As Double
        Dim LoGrp As Integer
        Dim LoHort As Integer
        Dim LoNum As Integer
        Dim LoVert As Integer
        Dim Max() As Double
        Dim Min() As Double
        Dim RightEdge As Double
        Dim Rotated As Boolean
        Dim ShowAxis() As Double
        Dim ShowLegend As Boolean
        Dim Slope() As Double
        Dim Title1() As String
        Dim Title2() As String
        Dim VertDirection As Integer

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As MetaType = Me
            If AxisExactLoc IsNot Nothing Then c.AxisExactLoc = CType(AxisExactLoc.Clone, Double())
            If AxisLabelLoc IsNot Nothing Then c.AxisLabelLoc = CType(AxisLabelLoc.Clone, Double())
            If AxisLineLoc IsNot Nothing Then c.AxisLineLoc = CType(AxisLineLoc.Clone, Double())
            If AxisLoc IsNot Nothing Then c.AxisLoc = CType(AxisLoc.Clone, Double())
            If iAxisActive IsNot Nothing Then c.iAxisActive = CType(iAxisActive.Clone, Integer())
            If iExtend IsNot Nothing Then c.iExtend = CType(iExtend.Clone, Double())
            If iExtendActive IsNot Nothing Then c.iExtendActive = CType(iExtendActive.Clone, Integer())
            If Intercept IsNot Nothing Then c.Intercept = CType(Intercept.Clone, Double())
            If iPlot IsNot Nothing Then c.iPlot = CType(iPlot.Clone, Double())
            If Max IsNot Nothing Then c.Max = CType(Max.Clone, Double())
            If Min IsNot Nothing Then c.Min = CType(Min.Clone, Double())
            If ShowAxis IsNot Nothing Then c.ShowAxis = CType(ShowAxis.Clone, Double())
            If Slope IsNot Nothing Then c.Slope = CType(Slope.Clone, Double())
            If Title1 IsNot Nothing Then c.Title1 = CType(Title1.Clone, String())
            If Title2 IsNot Nothing Then c.Title2 = CType(Title2.Clone, String())
            Return c
        End Function

        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return Bottom.ToString & d & _
                HiGrp.ToString & d & _
                HiHort.ToString & d & _
                HiNum.ToString & d & _
                HiVert.ToString & d & _
                HortDirection.ToString & d & _
                iX.ToString & d & _
                iY.ToString & d & _
                LegendLength.ToString & d & _
                LegendTop.ToString & d & _
                LoGrp.ToString & d & _
                LoHort.ToString & d & _
                LoNum.ToString & d & _
                LoVert.ToString & d & _
                RightEdge.ToString & d & _
                Rotated.ToString & d & _
                ShowLegend.ToString & d & _
                VertDirection.ToString
        End Function
    End Structure

    <Serializable()> Structure NumberFormatType
        Dim DecimalsAuto As Boolean
        Dim NumCustomDecimals As Integer
        Dim NumDecimals As Integer
        Dim OutNumberFormatString As String
    End Structure

    <Serializable()> Structure PenType
        Dim Color As Integer
        Dim Pen As Double
    End Structure

    <Serializable()> Structure PieArrayType
        Dim Group As Double
        Dim X As Double
        Dim Y As Double
    End Structure

    <Serializable()> Structure PieChartInType
        Dim SPL As SpInParmsType
        Dim XYData() As PlotArrayType
    End Structure

    <Serializable()> Structure PieChartType
        Dim Axis() As AxisParmsType
        Dim ExtraLineAddEnds() As LineAddEndsType
        Dim ExtraLines() As ExtraLineStructure
        Dim ExtraSymbols As SymbolGroupsStructure
        Dim GridLine1() As Line1Type
        Dim GridLine2() As Line1Type
        Dim Labs As TitlesStructure
        Dim Legend As LegendType
        Dim LegendLabelsOut As LegendLabelsType
        Dim LegendLabelsPercents As LegendLabelsType
        Dim LegendLabelsValues As LegendLabelsType
        Dim Line() As ActiveLineStructure
        Dim Meta As MetaType
        Dim MFName As String
        Dim NumExtraLines As Double
        Dim NumLines As Integer
        Dim NumOrder As Integer
        Dim Order() As Integer
        Dim PD As PlotDataType
        Dim SliceBorder As ActiveLineStructure
        Dim SliceFill As FillGroupsStructure
        Dim SliceOffset As SliceValuesType
        Dim SliceSize As SliceValuesType
        Dim SliceText() As String
    End Structure

    <Serializable()> Structure PiePlotDataType
        Dim iGridLine1() As Integer
        Dim iGridLine2() As Integer
        Dim iX As Integer
        Dim iY As Integer
        Dim LogScale() As Double
        Dim Margin() As Double
        Dim Orientation As Double
    End Structure

    <Serializable()> Structure PlotArrayType : Implements ICloneable
        Dim ErrY As ErrorBoundsType
        Dim F As Double
        Dim Group As Double
        Dim Grp1 As Double
        Dim Grp2 As Integer
        Dim GS As SpInParmsType
        Dim Resid As Double
        Dim Row As Double
        Dim RStudent As Double
        Dim Subject As Integer
        Dim Text As String
        Dim W As Double
        Dim X As Double
        Dim XYData() As Double
        Dim Y As Double
        Dim Z As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As PlotArrayType = Me
            c.GS = CType(GS.Clone, SpInParmsType)
            If XYData IsNot Nothing Then c.XYData = CType(XYData.Clone, Double())
            Return c
        End Function
    End Structure

    <Serializable()> Structure PlotDataType : Implements ICloneable
        Dim BackgroundFill As FillGroupsStructure
        Dim BackgroundFrame As LineGroupsStructure
        Dim BackgroundFrameAddEnds As LineAddEndsType
        Dim BackgroundTransparency As Integer
        Dim DataHeight As Double
        Dim DataLabelVar As Boolean
        Dim DataWidth As Double
        Dim GroupVars() As Integer
        Dim InteriorFill As FillGroupsStructure
        Dim InteriorTransparency As Integer
        Dim iX As Integer
        Dim iY As Integer
        Dim LogScale() As Integer
        Dim Margin() As Double
        Dim MaxGroupVars As Double
        Dim N As Integer
        Dim NumGroups As Double
        Dim NumGroupVars As Integer
        Dim Orientation As Integer
        Dim Overlay As Integer
        Dim ShowBackgroundFill As Boolean
        Dim ShowBackgroundFrame As Boolean
        Dim ShowInteriorFill As Boolean
        Dim ShowSliceBorder As Boolean
        Dim ShowSliceFill As Boolean
        Dim SliceDirection As Double
        Dim StartAngle As Integer
        Dim XAxisSet As Integer
        Dim XMax As Double
        Dim XMin As Double
        Dim YAxisSet As Integer
        Dim YMax As Double
        Dim YMin As Double
        Dim ZAxisSet As Integer
        Dim ZMax As Double
        Dim ZMin As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As PlotDataType = Me
            c.BackgroundFill = CType(BackgroundFill.Clone, FillGroupsStructure)
            c.BackgroundFrame = CType(BackgroundFrame.Clone, LineGroupsStructure)
            c.BackgroundFrameAddEnds = CType(BackgroundFrameAddEnds.Clone, LineAddEndsType)
            If GroupVars IsNot Nothing Then c.GroupVars = CType(GroupVars.Clone, Integer())
            c.InteriorFill = CType(InteriorFill.Clone, FillGroupsStructure)
            If LogScale IsNot Nothing Then c.LogScale = CType(LogScale.Clone, Integer())
            If Margin IsNot Nothing Then c.Margin = CType(Margin.Clone, Double())
            Return c
        End Function

        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return BackgroundFill.Serialize & d & _
                BackgroundTransparency.ToString & d & _
                DataHeight.ToString & d & _
                DataLabelVar.ToString & d & _
                DataWidth.ToString & d & _
                InteriorFill.Serialize & d & _
                InteriorTransparency.ToString & d & _
                iX.ToString & d & _
                iY.ToString & d & _
                MaxGroupVars.ToString & d & _
                N.ToString & d & _
                NumGroups.ToString & d & _
                NumGroupVars.ToString & d & _
                Orientation.ToString & d & _
                Overlay.ToString & d & _
                ShowBackgroundFill.ToString & d & _
                ShowBackgroundFrame.ToString & d & _
                ShowInteriorFill.ToString & d & _
                ShowSliceBorder.ToString & d & _
                ShowSliceFill.ToString & d & _
                SliceDirection.ToString & d & _
                StartAngle.ToString & d & _
                XAxisSet.ToString & d & _
                XMax.ToString & d & _
                XMin.ToString & d & _
                YAxisSet.ToString & d & _
                YMax.ToString & d & _
                YMin.ToString & d & _
                ZAxisSet.ToString & d & _
                ZMax.ToString & d & _
                ZMin.ToString
        End Function
    End Structure

    <Serializable()> Structure PointApiType
        Dim X As Integer
        Dim Y As Integer
    End Structure

    <Serializable()> Structure RefStructure : Implements ICloneable
        Dim Active As Boolean
        Dim Characters As Integer
        Dim DataMax As Double
        Dim DataMaxNice As Double
        Dim DataMin As Double
        Dim DataMinNice As Double
        Dim DecimalsIn As Double
        Dim ExtendMinorTicks As Integer
        Dim Format As NumberFormatType
        Dim Label As TextLineStructure
        Dim LabHeight As Single
        Dim LabWidth As Single
        Dim MajorCount As Double
        Dim MajorCountIn As Integer
        Dim MajorList As String
        Dim MajorType As Integer
        Dim MajorUnitIn As Integer
        Dim MajorUnitType As Integer
        Dim MaxHold As String
        Dim Maximum As Double
        Dim MaxLine As Double
        Dim MaxLineStr As String
        Dim MaxPlot As Double
        Dim MaxRefPt As Double
        Dim MaxRefPtStr As String
        Dim MinHold As String
        Dim Minimum As Double
        Dim MinLine As Double
        Dim MinLineStr As String
        Dim MinorCount As Integer
        Dim MinorCountIn As Integer
        Dim MinorList As String
        Dim MinorType As Integer
        Dim MinPlot As Double
        Dim MinRefPt As Double
        Dim MinRefPtStr As String
        Dim NMajor As Double
        Dim NMinor As Integer
        Dim NumRefs As Integer
        Dim RefLab() As String
        Dim RefValue() As Integer
        Dim [Type] As Integer
        Dim XMajor() As Integer
        Dim XMinor() As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As RefStructure = Me
            c.Label = CType(Label.Clone, TextLineStructure)
            If RefLab IsNot Nothing Then c.RefLab = CType(RefLab.Clone, String())
            If RefValue IsNot Nothing Then c.RefValue = CType(RefValue.Clone, Integer())
            If XMajor IsNot Nothing Then c.XMajor = CType(XMajor.Clone, Integer())
            If XMinor IsNot Nothing Then c.XMinor = CType(XMinor.Clone, Double())
            Return c
        End Function
    End Structure

    <Serializable()> Structure RosePlotInType
        Dim InString As String
        Dim SPL As SpInParmsType
        Dim XYData() As PlotArrayType
    End Structure

    <Serializable()> Structure RosePlotType
        Dim AlternateBinFill1 As FillStructure
        Dim AlternateBinFill2 As FillStructure
        Dim Axis() As AxisParmsType
        Dim BinOffset As Single
        Dim BinOffsetData As Single
        Dim DataType As Integer
        Dim Direction As Integer
        Dim ExtraLineAddEnds() As LineAddEndsType
        Dim ExtraLines() As ExtraLineStructure
        Dim ExtraSymbols As SymbolGroupsStructure
        Dim GridLine1() As Line1Type
        Dim GridLine2() As Line1Type
        Dim GroupDisplay As Integer
        Dim HistogramBasePercent As Double
        Dim InteriorObjects As Integer
        Dim InteriorObjectsBins As Double
        Dim InteriorObjectsBorders As ActiveLineStructure
        Dim InteriorObjectsFills As FillGroupsStructure
        Dim InteriorObjectsMax As Single
        Dim InteriorObjectsRadius As Double
        Dim Labs As TitlesStructure
        Dim Legend As LegendType
        Dim Line() As ActiveLineStructure
        Dim MagnitudeCircles As LineGroupsStructure
        Dim MagnitudeLabelAngle As Single
        Dim MagnitudeLabelFont As FontType
        Dim MagnitudeLabelFormat As NumberFormatType
        Dim MagnitudeLabelShiftHorizontal As Single
        Dim MagnitudeLabelShiftVertical As Single
        Dim MagnitudeLine As LineGroupsStructure
        Dim MagnitudeType As Integer
        Dim MeanLineRadius As Single
        Dim MeanLines As ActiveLineStructure
        Dim MeanSymbolRadius As Single
        Dim MeanSymbols As Double
        Dim Meta As MetaType
        Dim MFName As String
        Dim NumExtraLines As Double
        Dim NumLines As Integer
        Dim NumMagnitudeCircles As Double
        Dim NumOrder As Integer
        Dim NumRadialAxes As Integer
        Dim Order() As Integer
        Dim PD As PlotDataType
        Dim RadialAxesLine As LineGroupsStructure
        Dim RawDataBins As Double
        Dim RawDataRadius As Single
        Dim RawDataWidth As Single
        Dim ReferenceAngle As Double
        Dim ReferenceCircle As LineGroupsStructure
        Dim ReferenceCircleLabelFont As FontType
        Dim ReferenceCircleLabelFormat As NumberFormatType
        Dim ReferenceCircleLabelRadiusAdd As Double
        Dim ReferenceCircleMajorTickmarkFormat As TickmarkFormatType
        Dim ReferenceCircleMinorTickmarkFormat As TickmarkFormatType
        Dim ReferenceCircleNumMajorTicks As Double
        Dim ReferenceCircleNumMinorTicks As Integer
        Dim ReferenceCircleRadius As Double
        Dim RosePetalWidth As Single
        Dim ShowAlternateBinFill As Boolean
        Dim ShowInteriorObjectsBorders As Boolean
        Dim ShowInteriorObjectsFills As Boolean
        Dim ShowMagnitudeCircles As Integer
        Dim ShowMagnitudeLabels As Integer
        Dim ShowMagnitudeLine As Integer
        Dim ShowMeanLines As Integer
        Dim ShowMeanSymbols As Integer
        Dim ShowReferenceCircle As Integer
        Dim ShowReferenceCircleLabels As Integer
        Dim ShowReferenceCircleMajorTickmarks As Integer
        Dim ShowReferenceCircleMinorTickmarks As Integer
        Dim Symbols() As SymType
    End Structure

    <Serializable()> Structure ScatterPlotInType
        Dim SPL As SpInParmsType
        Dim XYData() As PlotArrayType
    End Structure

    <Serializable()> Structure ScatterPlotType
        Dim Axis() As AxisParmsType
        Dim ConnLine As ActiveLineStructure
        Dim DataLine() As ActiveLineStructure
        Dim Labs As TitlesStructure
        Dim Legend As LegendType
        Dim Meta As MetaType
        Dim NumItems As Integer
        Dim PD As PlotDataType
        Dim Sun As SunflowerType
        Dim Xfactor As Double
        Dim Yfactor As Double
    End Structure

    <Serializable()> Structure SliceCounter
        Dim c142bc75dc975d24f21cbc2d3bf3732ff As Integer
        Dim Num As Integer
    End Structure

    <Serializable()> Structure SliceStructure
        Dim BorderColor As FillStructure
        Dim BorderColorTransparency As Double
        Dim BorderWidth As Double
        Dim Fill As FillStructure
        Dim FillTransparency As Double
        Dim PcntSize As Single
        Dim Radius As Single
        Dim Shape As SymbolShapeType
    End Structure

    <Serializable()> Structure SliceValuesType
        Dim Group() As SliceValueType
        Dim NumGroups As Double
    End Structure

    <Serializable()> Structure SliceValueType
        Dim Value As Single
        Dim ValueType As Integer
    End Structure

    <Serializable()> Structure SpInParmsType : Implements ICloneable
        Dim Agr As Double
        Dim Alpha As Double
        Dim CF As FitModels.CFitType
        Dim CG() As FitModels.CFGroupType
        Dim CurveFitFlag As Integer
        Dim DataLabelVar As Integer
        Dim Deming As Regression.DemingRegType
        Dim DontChangeModel As Integer
        Dim EditInteractive As Integer
        Dim Formtype As Integer
        Dim GraphicsInitType As Integer
        Dim GroupName() As String
        Dim Grp1Name() As String
        Dim Grp2Name() As String
        Dim GSParms As GSParmsType
        Dim IndPlots As Integer
        Dim Labels As LabelSubstitutesType
        Dim M As Double
        Dim MetaFileName As String
        Dim NoInt As Integer
        Dim NumGroups As Double
        Dim NumGrp1s As Double
        Dim NumGrp2s As Double
        Dim NumRows As Double
        Dim OutMsg As String
        Dim Overlay As Integer
        Dim OverrideLinReg As Integer
        Dim PlotSubType As Integer
        Dim ProcDataInputType As FENBEFEN.Enums._ProcDataInputType
        Dim RadiusVar As Integer
        Dim ShowAlpha As Double
        Dim ShowNoInt As Double
        Dim ShowRadiusPct As Integer
        Dim VariableLabels As Integer
        Dim XGridValues As String
        Dim YErrorInputType As FENBEFEN.Enums._UserErrorInputType

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As SpInParmsType = Me
            If CG IsNot Nothing Then c.CG = CType(CG.Clone, FitModels.CFGroupType())
            If GroupName IsNot Nothing Then c.GroupName = CType(GroupName.Clone, String())
            If Grp1Name IsNot Nothing Then c.Grp1Name = CType(Grp1Name.Clone, String())
            If Grp2Name IsNot Nothing Then c.Grp2Name = CType(Grp2Name.Clone, String())
            c.GSParms = CType(GSParms.Clone, GSParmsType)
            c.Labels = CType(Labels.Clone, LabelSubstitutesType)
            Return c
        End Function
    End Structure

    <Serializable()> Structure SPSubsType
    End Structure

    <Serializable()> Structure SunflowerType
        Dim Active As Integer
        Dim NumXBins As Integer
        Dim NumYBins As Integer
        Dim NumZBins As Integer
    End Structure

    <Serializable()> Structure SymbolGroupsStructure : Implements ICloneable
        Dim Group() As SymbolStructure
        Dim NumRefs As Integer
        Dim Ref() As SymbolRefType

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As SymbolGroupsStructure = Me
            If Group IsNot Nothing Then
                c.Group = CType(Group.Clone, SymbolStructure())
                For i As Integer = 0 To Group.Length - 1
                    c.Group(i) = CType(Group(i).Clone, SymbolStructure)
                Next
            End If
            If Ref IsNot Nothing Then c.Ref = CType(Ref.Clone, SymbolRefType())
            Return c
        End Function

        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return NumRefs.ToString
        End Function
    End Structure

    <Serializable()> Structure SymbolRefType
        Dim Active As Integer
        Dim LocationX As Double
        Dim LocationY As Double
        Dim Valid As Integer
    End Structure

    <Serializable()> Structure SymbolShapeType
        Dim FontName As String
        Dim Text As String
        Dim Value As Integer
    End Structure

    <Serializable()> Structure SymbolStructure : Implements ICloneable
        Dim BorderColor As System.Drawing.Color
        Dim BorderColorTransparency As Double
        Dim BorderWidth As Double
        Dim Fill As FillStructure
        Dim FillTransparency As Double
        Dim PcntSize As Double
        Dim Radius As Double
        Dim Shape As SymbolShapeType

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As SymbolStructure = Me
            c.Fill = CType(Fill.Clone, FillStructure)
            Return c
        End Function
    End Structure

    <Serializable()> Structure SymType
        Dim Brsh As BrushType
        Dim Fontnum As Integer
        Dim PN As PenType
        Dim Radius As Integer
        Dim Text As String
    End Structure

    <Serializable()> Structure TextLineStructure : Implements ICloneable
        Dim Active As Integer
        Dim Color As Integer
        Dim Font As FontType
        Dim HortAlign() As Integer
        Dim LayType As Integer
        Dim MarginAbove() As Double
        Dim MarginBelow() As Double
        Dim Rotation() As Integer
        Dim Text As String
        Dim Transparency As Double
        Dim VertAlign() As Integer
        Dim VertPosition() As Integer

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As TextLineStructure = Me
            c.Font = CType(Font.Clone, FontType)
            If HortAlign IsNot Nothing Then c.HortAlign = CType(HortAlign.Clone, Integer())
            If MarginAbove IsNot Nothing Then c.MarginAbove = CType(MarginAbove.Clone, Double())
            If MarginBelow IsNot Nothing Then c.MarginBelow = CType(MarginBelow.Clone, Double())
            If Rotation IsNot Nothing Then c.Rotation = CType(Rotation.Clone, Integer())
            If VertAlign IsNot Nothing Then c.VertAlign = CType(VertAlign.Clone, Integer())
            If VertPosition IsNot Nothing Then c.VertPosition = CType(VertPosition.Clone, Integer())
            Return c
        End Function

        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return Active.ToString & d & _
                Color.ToString & d & _
                LayType.ToString & d & _
                Text & d & _
                Transparency.ToString
        End Function
    End Structure

    <Serializable()> Structure TickmarkFormatType
        Dim FillSource As Double
        Dim Length As Single
        Dim Position As Integer
        Dim TickFill As FillStructure
        Dim Transparency As Double
        Dim Width As Integer
    End Structure

    <Serializable()> Structure TitlesStructure : Implements ICloneable
        Dim Comments() As Double
        Dim DataPoint As TextLineStructure
        Dim NumComments As Integer
        Dim Title1 As TextLineStructure
        Dim Title2 As TextLineStructure

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As TitlesStructure = Me
            If Comments IsNot Nothing Then c.Comments = CType(Comments.Clone, Double())
            c.DataPoint = CType(DataPoint.Clone, TextLineStructure)
            c.Title1 = CType(Title1.Clone, TextLineStructure)
            c.Title2 = CType(Title2.Clone, TextLineStructure)
            Return c
        End Function

        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return DataPoint.Serialize & d & _
                NumComments.ToString & d & _
                Title1.Serialize & d & _
                Title2.Serialize
        End Function
    End Structure

End Module
End Namespace
