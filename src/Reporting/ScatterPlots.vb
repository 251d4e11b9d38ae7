Namespace Reporting
Partial Module ScatterPlots

    ''' <summary>
    ''' A line between (X1, Y1) and (X2, Y2) with an on/off flag. Clone gives the copy its own line
    ''' group array, and Serialize stores only the flag and the four coordinates.
    ''' </summary>
    <Serializable()> Structure ActiveLineStructure : Implements ICloneable
        Dim Active As Integer
        Dim Line As LineGroupsStructure
        Dim X1 As Double
        Dim X2 As Double
        Dim Y1 As Double
        Dim Y2 As Double

        ''' <summary>
        ''' Assigning Me copies every value field, but the array inside Line would still be shared,
        ''' so Line is cloned separately.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As ActiveLineStructure = Me
            cloned.Line = CType(Line.Clone, LineGroupsStructure)
            Return cloned
        End Function

        ''' <summary>
        ''' A positional string that Deserialize reads back in the same order; Line is not written.
        ''' </summary>
        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return Active.ToString & d & _
                X1.ToString & d & _
                X2.ToString & d & _
                Y1.ToString & d & _
                Y2.ToString
        End Function

        ''' <summary>
        ''' An inactive line from (x1, y1) to (x2, y2), drawn as one line of the given pattern, arrows,
        ''' width and color. The four labels are not kept.
        ''' </summary>
        Friend Sub Defaults(ByVal isActive As Integer, ByVal x1Value As Double, ByVal y1Value As Double, ByVal x2Value As Double, ByVal y2Value As Double, ByVal pattern As Integer, ByVal lineWidth As Integer, ByVal lineColor As System.Drawing.Color, ByVal label1 As String, ByVal label2 As String, ByVal label3 As String, ByVal label4 As String)
            Active = isActive
            X1 = x1Value
            Y1 = y1Value
            X2 = x2Value
            Y2 = y2Value
            ' The inner group is always active (1), with one line and no arrows. Its pattern,
            ' width and color come from the arguments, so only the outer Active carries isActive.
            Line.Defaults(FENBEFEN.Enums._ObjectNumType.One, FENBEFEN.Enums._ObjectFormatSource.SingleBase, 1, pattern, 0, 0, lineWidth, lineColor)
        End Sub
    End Structure

    ''' <summary>
    ''' The settings of one axis slot. Clone copies each nested structure that holds arrays, and
    ''' Serialize writes the 38 fields Deserialize reads.
    ''' </summary>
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
        ''' <summary>The side the axis is drawn at: 0 left, 1 right, 2 top, 3 bottom.</summary>
        Dim Slot As Integer
        Dim Slope As Double
        Dim TickMajor As GridParmsType
        Dim TickMinor As GridParmsType
        Dim Width As Integer

        ''' <summary>
        ''' Each nested structure that holds arrays is cloned so that the copy shares none with the
        ''' original. GridParmsType and LineAddEndsType hold only values, and their Clone returns a
        ''' copy of the whole structure.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As AxisParmsType = Me
            cloned.GridMajor = CType(GridMajor.Clone, GridParmsType)
            cloned.GridMinor = CType(GridMinor.Clone, GridParmsType)
            cloned.Label = CType(Label.Clone, TextLineStructure)
            cloned.Line = CType(Line.Clone, LineGroupsStructure)
            cloned.LineAddEnds = CType(LineAddEnds.Clone, LineAddEndsType)
            cloned.Ref = CType(Ref.Clone, RefStructure)
            cloned.TickMajor = CType(TickMajor.Clone, GridParmsType)
            cloned.TickMinor = CType(TickMinor.Clone, GridParmsType)
            Return cloned
        End Function

        ''' <summary>
        ''' CrossesAxis and PositionLabel are strings written as they stand. Line, LineAddEnds, Ref
        ''' and Slot are not written.
        ''' </summary>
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

    ''' <summary>
    ''' Group names and group indices for box data. Clone copies each array that is set, so the copy
    ''' can be changed on its own.
    ''' </summary>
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

        ''' <summary>
        ''' Array.Clone copies the two-dimensional iGroup whole. Arrays left Nothing stay Nothing in
        ''' the copy.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As BoxDataType = Me
            If GroupName IsNot Nothing Then cloned.GroupName = CType(GroupName.Clone, String())
            If Grp1Name IsNot Nothing Then cloned.Grp1Name = CType(Grp1Name.Clone, String())
            If Grp2Name IsNot Nothing Then cloned.Grp2Name = CType(Grp2Name.Clone, String())
            If iGroup IsNot Nothing Then cloned.iGroup = CType(iGroup.Clone, Integer(,))
            If iGrp1 IsNot Nothing Then cloned.iGrp1 = CType(iGrp1.Clone, Integer())
            If iGrp2 IsNot Nothing Then cloned.iGrp2 = CType(iGrp2.Clone, Integer())
            Return cloned
        End Function
    End Structure

    <Serializable()> Structure BrushType
        Dim Brush As Double
    End Structure

    ''' <summary>
    ''' All members are values, so the structure is copied fully whenever it is assigned.
    ''' </summary>
    <Serializable()> Structure DataLimitsType : Implements ICloneable
        Dim Custom As Integer
        Dim NumGroups As Integer
        Dim NumPointsPerGroup As Integer
        Dim NumSubGroups As Integer
        Dim Version As Integer
        Dim XIntsOnly As Integer
        Dim XMax As Double
        Dim XMin As Double
        Dim YIntsOnly As Integer
        Dim YMax As Double
        Dim YMin As Double

        ''' <summary>
        ''' Returning Me boxes a copy of the structure. No field holds an array, so nothing more is
        ''' needed.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Return Me
        End Function

        ''' <summary>
        ''' Eleven fields, the same set in the same order Deserialize reads.
        ''' </summary>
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
        Dim DensityPercent As Integer
        Dim DSum As Double
        Dim MaxDensity As Double
        Dim NumDensities As Integer
        Dim TraceDone As Integer
        Dim Wide As Double
        Dim XMax As Double
        Dim XMin As Double
    End Structure

    <Serializable()> Structure ErrorBoundsType
        Dim N As Integer
        Dim UserDelta As Double
        Dim UserLowerBound As Double
        Dim UserUpperBound As Double
    End Structure

    ''' <summary>
    ''' A line at a single value in one direction. Clone copies its line group array.
    ''' </summary>
    <Serializable()> Structure ExtraLineStructure : Implements ICloneable
        Dim Active As Integer
        Dim Line As LineGroupsStructure
        Dim LineDirection As Integer
        Dim Value As Double

        ''' <summary>
        ''' The structure copy brings Active, LineDirection and Value; only Line needs its own
        ''' clone.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As ExtraLineStructure = Me
            cloned.Line = CType(Line.Clone, LineGroupsStructure)
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' One fill with its transparency. Clone copies the fill through FillStructure.Clone.
    ''' </summary>
    <Serializable()> Structure FillFormatStructure : Implements ICloneable
        Dim Fill As FillStructure
        Dim Transparency As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As FillFormatStructure = Me
            cloned.Fill = CType(Fill.Clone, FillStructure)
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' A format source and one fill per group. Only the source goes into the settings string.
    ''' </summary>
    <Serializable()> Structure FillGroupsStructure : Implements ICloneable
        Dim FormatSource As FENBEFEN.Enums._ObjectFormatSource
        Dim Group() As FillFormatStructure

        ''' <summary>
        ''' Array.Clone copies the group array, but each element's own fill would still share any
        ''' arrays inside it, so every element is then cloned in place.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As FillGroupsStructure = Me
            If Group IsNot Nothing Then
                cloned.Group = CType(Group.Clone, FillFormatStructure())
                For index As Integer = 0 To Group.Length - 1
                    cloned.Group(index) = CType(Group(index).Clone, FillFormatStructure)
                Next
            End If
            Return cloned
        End Function

        ''' <summary>
        ''' Only FormatSource is written, as its integer value; the per-group fills are not stored.
        ''' </summary>
        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return CInt(FormatSource).ToString
        End Function

        ''' <summary>
        ''' A single solid fill from the SingleBase source with transparency 0.
        ''' </summary>
        Friend Sub Defaults(ByVal fillColor As System.Drawing.Color)
            Defaults(FENBEFEN.Enums._ObjectNumType.One, FENBEFEN.Enums._ObjectFormatSource.SingleBase, fillColor, 0)
        End Sub

        ''' <summary>
        ''' One solid fill per group (a single one for _ObjectNumType.One), all of fillColor.
        ''' </summary>
        Friend Sub Defaults(ByVal numType As FENBEFEN.Enums._ObjectNumType, ByVal source As FENBEFEN.Enums._ObjectFormatSource, ByVal fillColor As System.Drawing.Color, ByVal fillTransparency As Integer)
            FormatSource = source
            ' _ObjectNumType.One gives one fill at index 0. Any other kind gives entries 0 to
            ' ReportSettings.MaxAvailableSymbols, one per possible group.
            ReDim Group(If(numType = FENBEFEN.Enums._ObjectNumType.One, 0, ReportSettings.MaxAvailableSymbols))
            For i As Integer = 0 To Group.Length - 1
                Group(i).Fill.Initialize(fillColor.ToArgb)
                Group(i).Transparency = fillTransparency
            Next
        End Sub
    End Structure

    ''' <summary>
    ''' A solid, gradient or hatched fill, or a color bar. The overloads of Initialize choose which.
    ''' </summary>
    <Serializable()> Structure FillStructure : Implements ICloneable
        Dim Angle As Single
        Dim Bounds As System.Drawing.RectangleF
        Dim BrushType As Integer
        Dim CenterFlag As Integer
        Dim CenterX As Single
        Dim CenterY As Single
        Dim Color As Integer
        Dim Color2 As Integer
        Dim GradientType As Integer
        Dim IsColorBar As Boolean
        ''' <summary>Every color of a gradient of more than two colors or of a color bar.</summary>
        Dim Colors() As Integer

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Return Me
        End Function

        ''' <summary>
        ''' A solid fill of the given ARGB color (white when none is given), or a gradient or hatch of
        ''' kind brushKind between two colors at the given angle and center in percent.
        ''' </summary>
        Friend Sub Initialize(Optional ByVal argb As Integer = -1)
            ' Brush and gradient kinds become 0 and both colors are the same, so the fill is one
            ' flat color. Angle, center, CenterFlag and Colors keep any earlier values.
            BrushType = 0
            GradientType = 0
            Color = argb
            Color2 = argb
            IsColorBar = False
        End Sub

        ''' <summary>
        ''' BrushType and GradientType both take brushKind. CenterFlag defaults to 0 when not
        ''' passed, and Colors is left as it was.
        ''' </summary>
        Friend Sub Initialize(ByVal brushKind As Integer, ByVal gradientAngle As Single, ByVal centerXPercent As Single, ByVal centerYPercent As Single, ByVal argb As Integer, ByVal argb2 As Integer, Optional ByVal centered As Integer = 0)
            BrushType = brushKind
            GradientType = brushKind
            Angle = gradientAngle
            CenterX = centerXPercent
            CenterY = centerYPercent
            Color = argb
            Color2 = argb2
            CenterFlag = centered
            IsColorBar = False
        End Sub

        Friend Sub Initialize(ByVal solid As System.Drawing.Color)
            Initialize(solid.ToArgb())
        End Sub

        ''' <summary>A linear gradient through two or more colors, the first and last in Color and Color2.</summary>
        Friend Sub Initialize(ByVal argb As Integer, ByVal argb2 As Integer, ByVal ParamArray moreArgb() As Integer)
            ' Color2 is the last color given. Initialize(red, green, blue) sets Color red, Color2
            ' blue and Colors {red, green, blue}. With only two colors, Color2 is argb2. The angle
            ' is 0 and the center is 50, 50.
            Initialize(0, 0.0F, 50.0F, 50.0F, argb, If(moreArgb.Length > 0, moreArgb(moreArgb.Length - 1), argb2))
            Colors = {argb, argb2}.Concat(moreArgb).ToArray()
        End Sub

        ''' <summary>A color bar: bands of the given colors, in order, at the given angle.</summary>
        Friend Sub Initialize(ByVal barAngle As Single, ByVal ParamArray bandArgb() As Integer)
            ' bandArgb needs at least one color, because its first and last entries fill Color and
            ' Color2; a single color makes both the same. Colors keeps the array that was passed.
            Initialize(0, barAngle, 50.0F, 50.0F, bandArgb(0), bandArgb(bandArgb.Length - 1))
            Colors = bandArgb
            IsColorBar = True
        End Sub
    End Structure

    <Serializable()> Structure FiveNumberSummaryType
        Dim FenceType As Integer
        Dim InnerFence As Double
        Dim InnerFencePcnt As Double
        Dim LowerAdjacent As Double
        Dim LowerSevere As Double
        Dim Mean As Double
        Dim N As Integer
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

    ''' <summary>
    ''' Font name, size and angle. All are values or strings, so Clone returns a copy of the
    ''' structure.
    ''' </summary>
    <Serializable()> Structure FontType : Implements ICloneable
        Dim Angle As Integer
        Dim FontName As String
        Dim Size As Integer

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Return Me
        End Function

        ''' <summary>
        ''' Size takes the font's Single size converted to Integer, so 9.75 points is stored as 10,
        ''' and 8.5 as 8 because VB rounds halves to even. Angle is left unchanged.
        ''' </summary>
        Friend Sub LoadFont(ByVal source As System.Drawing.Font)
            FontName = source.Name
            Size = source.Size
        End Sub
    End Structure

    <Serializable()> Structure GradientRow
    End Structure

    <Serializable()> Structure GradientStructure
    End Structure

    ''' <summary>
    ''' Settings of one grid line or tick mark. All are values, so Clone returns a copy.
    ''' </summary>
    <Serializable()> Structure GridParmsType : Implements ICloneable
        Dim Active As Integer
        Dim Color As Integer
        Dim Length As Integer
        Dim Position As Integer
        Dim Width As Integer

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Return Me
        End Function

        ''' <summary>
        ''' Five fields in the order Deserialize reads them.
        ''' </summary>
        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return Active.ToString & d & _
                Color.ToString & d & _
                Length.ToString & d & _
                Position.ToString & d & _
                Width.ToString
        End Function

        ''' <summary>
        ''' Sets a grid line or tick mark: active flag only, or active, width, length, position and color.
        ''' </summary>
        Friend Sub Defaults(ByVal isActive As Integer)
            ' Only Active, a width of 1 and light gray are set. Length and Position keep whatever
            ' they held, which is 0 in a new structure.
            Active = isActive
            Width = 1
            Color = System.Drawing.Color.LightGray.ToArgb
        End Sub

        ''' <summary>
        ''' Every field is set; the color is stored as its ARGB integer.
        ''' </summary>
        Friend Sub Defaults(ByVal isActive As Integer, ByVal lineWidth As Integer, ByVal tickLength As Integer, ByVal tickPosition As Integer, ByVal lineColor As System.Drawing.Color)
            Active = isActive
            Width = lineWidth
            Length = tickLength
            Position = tickPosition
            Color = lineColor.ToArgb
        End Sub
    End Structure

    <Serializable()> Structure GroupStatistics
        Dim TotalX As Double
        Dim TotalXX As Double
        Dim N As Integer
        Dim TotalXY As Double
        Dim TotalYY As Double
        Dim UnusedTotal2 As Double
        Dim UnusedTotal1 As Double
        Dim TotalY As Double
        Dim Count As Integer
        Dim SumX As Double
        Dim SumXX As Double
        Dim SumXY As Double
        Dim SumY As Double
        Dim SumYY As Double
    End Structure

    ''' <summary>
    ''' The texts put in place of label placeholders, with the X and Y variable data types.
    ''' </summary>
    <Serializable()> Structure LabelSubstitutesType : Implements ICloneable
        Dim C As String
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
        Dim YErr As String
        Dim YVarDataType As Integer
        Dim Z As String
        Dim ZVar As String

        ''' <summary>
        ''' All fields are strings or integers, and strings cannot be changed in place, so the boxed
        ''' copy is independent.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Return Me
        End Function

        ''' <summary>Every substitute label empty and both variable data types 0.</summary>
        Friend Sub Initialize()
            D = "" : Distribution = "" : G = "" : GV = "" : M = "" : Model = "" : S = ""
            T = "" : T1 = "" : T2 = "" : X = "" : XVar = "" : Y = "" : YVar = "" : Z = "" : ZVar = ""
            C = "" : YErr = ""
            XVarDataType = 0
            YVarDataType = 0
        End Sub

        ''' <summary>
        ''' Clear and Reset are other names for Initialize, so all three leave the same state.
        ''' </summary>
        Friend Sub Clear()
            Initialize()
        End Sub

        Friend Sub Reset()
            Initialize()
        End Sub
    End Structure

    ''' <summary>
    ''' Legend settings with a label array. Only the scalars are written by Serialize.
    ''' </summary>
    <Serializable()> Structure LegendBPType : Implements ICloneable
        Dim Active As Integer
        Dim DisplayAs As Integer
        Dim Lab() As LegendLabelType
        Dim LabColorSource As Integer
        Dim NumLab As Integer
        Dim Version As Integer

        ''' <summary>
        ''' Lab elements hold text structures with arrays of their own, so after the array is copied
        ''' each element is cloned.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As LegendBPType = Me
            If Lab IsNot Nothing Then
                cloned.Lab = CType(Lab.Clone, LegendLabelType())
                For index As Integer = 0 To Lab.Length - 1
                    cloned.Lab(index) = CType(Lab(index).Clone, LegendLabelType)
                Next
            End If
            Return cloned
        End Function

        ''' <summary>
        ''' Lab is not written; only its count NumLab is.
        ''' </summary>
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
        Dim HortSymbol As Double
        Dim HortText As Integer
        Dim MaxHeight As Double
        Dim MaxTitleHeight As Integer
        Dim SymbolSpace As Integer
        Dim TitleHeight As Double
        Dim TitleWidth As Double
        Dim Vert As Integer
        Dim VerticalSpace As Double
        Dim WidthEntry As Double
        Dim WidthSymbol As Double
        Dim WidthText As Double
    End Structure

    <Serializable()> Structure LegendLabelsType
        Dim Entry() As Double
        Dim NumEntries As Integer
        Dim ShowGroups As Boolean
    End Structure

    ''' <summary>
    ''' One legend label with its title and text lines and its sizes.
    ''' </summary>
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
        Dim Length As Integer
        Dim LineLength As Double
        Dim LineWidth As Double
        Dim NewColumn As Integer
        Dim Show As Integer
        Dim ShowByGroups As Integer
        Dim ShowGroup As Boolean
        Dim ShowSymbols As Integer
        Dim ShowVertSpace As Integer
        Dim SymbolSize As Integer
        Dim SymRadius As Double
        Dim SymRadiusTrend As Double
        Dim THeight As Double
        Dim Title As TextLineStructure
        Dim TitleHeight As Double
        Dim TitleWidth As Double
        Dim TWidth As Double
        Dim TxT As TextLineStructure
        Dim VerticalSpace As Integer
        Dim Width As Integer

        ''' <summary>
        ''' Title and TxT hold per-layout arrays, so they are cloned; the other fields are values or
        ''' strings.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As LegendLabelType = Me
            cloned.Title = CType(Title.Clone, TextLineStructure)
            cloned.TxT = CType(TxT.Clone, TextLineStructure)
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' Legend layout, entries and labels. The scalars and the fill source, label and second label
    ''' go into the settings string.
    ''' </summary>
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
        Dim Height As Integer
        Dim HortPosition As Double
        Dim Inside As Integer
        Dim Label As TextLineStructure
        Dim Label2 As TextLineStructure
        Dim Left As Integer
        Dim Margin() As Integer
        Dim MarginInside() As Integer
        Dim MarginInsideBetweenColumns As Integer
        Dim MarginInsideBetweenSymText As Integer
        Dim MaxBoxHeight As Double
        Dim MaxTHeight As Double
        Dim NumColumns As Integer
        Dim NumEntries As Integer
        Dim NumEntryOrder As Integer
        Dim NumGLab As Integer
        Dim NumGroups As Integer
        Dim NumSLab As Integer
        Dim NumTLab As Integer
        Dim NumVLab As Integer
        Dim Order As Integer
        Dim Orientation As Integer
        Dim Position As Integer
        Dim ShiftH As Integer
        Dim ShiftV As Integer
        Dim ShowFill As Integer
        Dim ShowFrame As Integer
        Dim ShowGroups As Integer
        Dim ShowLegend As Integer
        Dim SLab() As LegendLabelType
        Dim SLabColorSource As Integer
        Dim SLabDisplayAsSquares As Integer
        Dim SLabUseActualSymSize As Integer
        Dim SpacingAfter As Integer
        Dim SpacingBefore As Integer
        Dim THeightTitle As Integer
        Dim TLab() As LegendLabelType
        Dim TLabColorSource As Integer
        Dim TLabWidthSource As Integer
        Dim Top As Integer
        Dim Transparency As Integer
        Dim VertPosition As Double
        Dim VertSpacingType As Integer
        Dim VLab() As LegendLabelType
        Dim VLabColorSource As Integer
        Dim VLabWidthSource As Integer
        Dim Width As Integer

        ''' <summary>
        ''' Every array is copied when set, and the four label arrays are copied element by element
        ''' because each label holds text structures with arrays. Entry and the order and margin
        ''' arrays hold only values, so copying the array is enough.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As LegendType = Me
            If Entry IsNot Nothing Then cloned.Entry = CType(Entry.Clone, LegendEntryType())
            If EntryOrder IsNot Nothing Then cloned.EntryOrder = CType(EntryOrder.Clone, Integer())
            cloned.Fill = CType(Fill.Clone, FillGroupsStructure)
            cloned.Frame = CType(Frame.Clone, LineGroupsStructure)
            cloned.FrameAddEnds = CType(FrameAddEnds.Clone, LineAddEndsType)
            If GLab IsNot Nothing Then
                cloned.GLab = CType(GLab.Clone, LegendLabelType())
                For index As Integer = 0 To GLab.Length - 1
                    cloned.GLab(index) = CType(GLab(index).Clone, LegendLabelType)
                Next
            End If
            If GroupOrder IsNot Nothing Then cloned.GroupOrder = CType(GroupOrder.Clone, Integer())
            cloned.Label = CType(Label.Clone, TextLineStructure)
            cloned.Label2 = CType(Label2.Clone, TextLineStructure)
            If Margin IsNot Nothing Then cloned.Margin = CType(Margin.Clone, Integer())
            If MarginInside IsNot Nothing Then cloned.MarginInside = CType(MarginInside.Clone, Integer())
            If SLab IsNot Nothing Then
                cloned.SLab = CType(SLab.Clone, LegendLabelType())
                For index As Integer = 0 To SLab.Length - 1
                    cloned.SLab(index) = CType(SLab(index).Clone, LegendLabelType)
                Next
            End If
            If TLab IsNot Nothing Then
                cloned.TLab = CType(TLab.Clone, LegendLabelType())
                For index As Integer = 0 To TLab.Length - 1
                    cloned.TLab(index) = CType(TLab(index).Clone, LegendLabelType)
                Next
            End If
            If VLab IsNot Nothing Then
                cloned.VLab = CType(VLab.Clone, LegendLabelType())
                For index As Integer = 0 To VLab.Length - 1
                    cloned.VLab(index) = CType(VLab(index).Clone, LegendLabelType)
                Next
            End If
            Return cloned
        End Function

        ''' <summary>
        ''' Writes the same fields in the same order as LegendType.Deserialize reads them; Fill
        ''' writes one field and each label writes five.
        ''' </summary>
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

        ''' <summary>
        ''' A legend (active or not as set) with a white fill, a thin black frame and no entries.
        ''' </summary>
        Friend Sub Reset()
            ' ShowLegend goes off and every count returns to zero, with one-element arrays so that
            ' index 0 can be used. Active, position and size keep their values.
            ShowLegend = 0
            NumEntries = 0
            NumGLab = 0 : NumSLab = 0 : NumTLab = 0 : NumVLab = 0
            ReDim Entry(0)
            ReDim GLab(0)
            ReDim SLab(0)
            ReDim TLab(0)
            ReDim VLab(0)
            ReDim EntryOrder(0)
            ReDim GroupOrder(0)
            ' Four margins and four inside margins, at indices 0 to 3.
            ReDim Margin(3)
            ReDim MarginInside(3)
            Fill.Defaults(System.Drawing.Color.White)
            Frame.Defaults(FENBEFEN.Enums._ObjectNumType.One, FENBEFEN.Enums._LineDirection.Diagonal, 1, System.Drawing.Color.Black)
            FrameAddEnds.Defaults(0)
            Label.Initialize()
            Label2.Initialize()
            ' NumColumns restarts at 1, while the other counts restart at 0.
            NumColumns = 1
        End Sub
    End Structure

    ''' <summary>
    ''' A grid line with its text. Clone copies the line group and its added ends.
    ''' </summary>
    <Serializable()> Structure Line1Type : Implements ICloneable
        Dim Active As Integer
        Dim Line As LineGroupsStructure
        Dim LineAddEnds As LineAddEndsType
        Dim Txt As String

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As Line1Type = Me
            cloned.Line = CType(Line.Clone, LineGroupsStructure)
            cloned.LineAddEnds = CType(LineAddEnds.Clone, LineAddEndsType)
            Return cloned
        End Function

        ''' <summary>
        ''' Only Active and Txt are written; the line group and ends are not.
        ''' </summary>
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
            Return Me
        End Function

        ''' <summary>
        ''' The same amount is added at both ends. LegendType.Reset and PlotDataType.Reset pass 0.
        ''' </summary>
        Friend Sub Defaults(ByVal addEnds As Integer)
            AddToStart = addEnds
            AddToEnd = addEnds
        End Sub
    End Structure

    ''' <summary>
    ''' An on/off flag, a direction and one line style per group, or a single style for
    ''' _ObjectNumType.One.
    ''' </summary>
    <Serializable()> Structure LineGroupsStructure : Implements ICloneable
        Dim Active As Integer
        Dim FormatSource As FENBEFEN.Enums._ObjectFormatSource
        Dim Group() As LineStructure
        Dim Grp As Integer
        Dim LineDirection As FENBEFEN.Enums._LineDirection

        ''' <summary>
        ''' The structure copy would share the group array and each line's fill, so both the array
        ''' and every element are cloned.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As LineGroupsStructure = Me
            If Group IsNot Nothing Then
                cloned.Group = CType(Group.Clone, LineStructure())
                For index As Integer = 0 To Group.Length - 1
                    cloned.Group(index) = CType(Group(index).Clone, LineStructure)
                Next
            End If
            Return cloned
        End Function

        ''' <summary>
        ''' One solid line per group (a single one for _ObjectNumType.One) of the given width and color.
        ''' </summary>
        Friend Sub Defaults(ByVal numType As FENBEFEN.Enums._ObjectNumType, ByVal direction As FENBEFEN.Enums._LineDirection, ByVal lineWidth As Integer, ByVal lineColor As System.Drawing.Color)
            ' Always active, with the SingleBase source, solid pattern 0 and transparency 0, at
            ' the given width and color. Arrows are left as they were.
            Active = 1
            LineDirection = direction
            FormatSource = FENBEFEN.Enums._ObjectFormatSource.SingleBase
            ' The same sizing as the fill groups: one line for _ObjectNumType.One, otherwise
            ' entries 0 to ReportSettings.MaxAvailableSymbols.
            ReDim Group(If(numType = FENBEFEN.Enums._ObjectNumType.One, 0, ReportSettings.MaxAvailableSymbols))
            For i As Integer = 0 To Group.Length - 1
                Group(i).Fill.Initialize(lineColor.ToArgb)
                Group(i).Style.Width = lineWidth
                Group(i).Style.Pattern.PatternChoice = 0
                Group(i).Transparency = 0
            Next
        End Sub

        Friend Sub Defaults(ByVal numType As FENBEFEN.Enums._ObjectNumType, ByVal source As FENBEFEN.Enums._ObjectFormatSource, ByVal isActive As Integer, ByVal pattern As Integer, ByVal beginArrow As Integer, ByVal endArrow As Integer, ByVal lineWidth As Integer, ByVal lineColor As System.Drawing.Color)
            ' Calls the first overload with the Horizontal direction, then sets the active flag,
            ' source, pattern and arrows on every group. No direction argument is taken, so lines
            ' made this way are always Horizontal.
            Defaults(numType, FENBEFEN.Enums._LineDirection.Horizontal, lineWidth, lineColor)
            Active = isActive
            FormatSource = source
            For i As Integer = 0 To Group.Length - 1
                Group(i).Style.Pattern.PatternChoice = pattern
                Group(i).Style.BeginArrow = beginArrow
                Group(i).Style.EndArrow = endArrow
            Next
        End Sub
    End Structure

    ''' <summary>
    ''' PatternChoice 0 is the pattern LineGroupsStructure.Defaults sets for a solid line.
    ''' </summary>
    <Serializable()> Structure LinePatternType
        Dim PatternChoice As Integer
    End Structure

    <Serializable()> Structure LinePlotArrayType
    End Structure

    <Serializable()> Structure LinePlotDataType
        Dim CLMinMax As CategoryModels.MinMaxType
        Dim Label As String
        Dim NumDataPoints As Integer
        Dim XMinMax As CategoryModels.MinMaxType
        Dim XYData() As LinePlotPointType
        Dim YMinMax As CategoryModels.MinMaxType
    End Structure

    ''' <summary>
    ''' ScatterPlotReport fills Groups from index 1 and sets NumGroups to 2, one group for the
    ''' fitted curve and one for the observed points.
    ''' </summary>
    <Serializable()> Structure LinePlotLineDataType
        Dim Groups() As LinePlotDataType
        Dim NumGroups As Integer
    End Structure

    ''' <summary>
    ''' One point of a line plot: censor 1 marks a censored time drawn as a tick. A control chart
    ''' point marks Y, Lower or Upper with its flag, names the run rule it breaks (Runs), and has
    ''' its X axis label and a label of its own.
    ''' </summary>
    <Serializable()> Structure LinePlotPointType
        Dim X As Double
        Dim Y As Double
        Dim Lower As Double
        Dim Upper As Double
        Dim Censor As Integer
        Dim Flag As Boolean
        Dim LowerFlag As Boolean
        Dim UpperFlag As Boolean
        Dim Runs As Integer
        Dim Label As String
        Dim PointLabel As String
    End Structure

    ''' <summary>
    ''' One line of a group: its fill, style and transparency.
    ''' </summary>
    <Serializable()> Structure LineStructure : Implements ICloneable
        Dim Fill As FillStructure
        Dim Style As LineStyleType
        Dim Transparency As Double

        ''' <summary>
        ''' The fill and style are cloned through their own Clone; Transparency comes with the
        ''' structure copy.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As LineStructure = Me
            cloned.Fill = CType(Fill.Clone, FillStructure)
            cloned.Style = CType(Style.Clone, LineStyleType)
            Return cloned
        End Function
    End Structure

    <Serializable()> Structure LineStyleType : Implements ICloneable
        Dim BeginArrow As Integer
        Dim EndArrow As Integer
        Dim Pattern As LinePatternType
        Dim Width As Integer

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Return Me
        End Function
    End Structure

    ''' <summary>
    ''' A line between two whole-number points, with its line group.
    ''' </summary>
    <Serializable()> Structure LineType : Implements ICloneable
        Dim Active As Integer
        Dim Line As LineGroupsStructure
        Dim X0 As Integer
        Dim X1 As Integer
        Dim Y0 As Integer
        Dim Y1 As Integer

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As LineType = Me
            cloned.Line = CType(Line.Clone, LineGroupsStructure)
            Return cloned
        End Function

        ''' <summary>
        ''' Five fields in the order LineType.Deserialize reads; Line is not written.
        ''' </summary>
        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return Active.ToString & d & _
                X0.ToString & d & _
                X1.ToString & d & _
                Y0.ToString & d & _
                Y1.ToString
        End Function
    End Structure

    ''' <summary>
    ''' Layout results and axis roles for a plot. The per-axis arrays have four slots, and only the
    ''' scalars are written by Serialize.
    ''' </summary>
    <Serializable()> Structure MetaType : Implements ICloneable
        Dim AxisExactLoc() As Double
        Dim AxisLabelLoc() As Integer
        Dim AxisLineLoc() As Integer
        Dim AxisLoc() As Integer
        Dim Bottom As Integer
        Dim HiGrp As Integer
        Dim HiHort As Integer
        Dim HiNum As Integer
        Dim HiVert As Integer
        Dim HortDirection As Integer
        Dim iAxisActive() As Integer
        Dim iExtend() As Integer
        Dim iExtendActive() As Integer
        Dim Intercept() As Double
        Dim iPlot() As Integer
        Dim iX As Integer
        Dim iY As Integer
        Dim LegendLength As Integer
        Dim LegendTop As Integer
        Dim LoGrp As Integer
        Dim LoHort As Integer
        Dim LoNum As Integer
        Dim LoVert As Integer
        Dim Max() As Double
        Dim Min() As Double
        Dim RightEdge As Integer
        Dim Rotated As Boolean
        Dim ShowAxis() As Double
        Dim ShowLegend As Integer
        Dim Slope() As Double
        Dim Title1() As Integer
        Dim Title2() As Integer
        Dim VertDirection As Integer

        ''' <summary>
        ''' Every array is copied when set; the scalars come with the structure copy.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As MetaType = Me
            If AxisExactLoc IsNot Nothing Then cloned.AxisExactLoc = CType(AxisExactLoc.Clone, Double())
            If AxisLabelLoc IsNot Nothing Then cloned.AxisLabelLoc = CType(AxisLabelLoc.Clone, Integer())
            If AxisLineLoc IsNot Nothing Then cloned.AxisLineLoc = CType(AxisLineLoc.Clone, Integer())
            If AxisLoc IsNot Nothing Then cloned.AxisLoc = CType(AxisLoc.Clone, Integer())
            If iAxisActive IsNot Nothing Then cloned.iAxisActive = CType(iAxisActive.Clone, Integer())
            If iExtend IsNot Nothing Then cloned.iExtend = CType(iExtend.Clone, Integer())
            If iExtendActive IsNot Nothing Then cloned.iExtendActive = CType(iExtendActive.Clone, Integer())
            If Intercept IsNot Nothing Then cloned.Intercept = CType(Intercept.Clone, Double())
            If iPlot IsNot Nothing Then cloned.iPlot = CType(iPlot.Clone, Integer())
            If Max IsNot Nothing Then cloned.Max = CType(Max.Clone, Double())
            If Min IsNot Nothing Then cloned.Min = CType(Min.Clone, Double())
            If ShowAxis IsNot Nothing Then cloned.ShowAxis = CType(ShowAxis.Clone, Double())
            If Slope IsNot Nothing Then cloned.Slope = CType(Slope.Clone, Double())
            If Title1 IsNot Nothing Then cloned.Title1 = CType(Title1.Clone, Integer())
            If Title2 IsNot Nothing Then cloned.Title2 = CType(Title2.Clone, Integer())
            Return cloned
        End Function

        ''' <summary>
        ''' Only the 18 scalars are written, in Deserialize's order, with Rotated as True or False.
        ''' </summary>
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

        ''' <summary>
        ''' Allocates the four axis slots (0 and 1 vertical, 2 and 3 horizontal) and clears the layout.
        ''' </summary>
        Friend Sub Reset()
            ' Each per-axis array gets four slots, indices 0 to 3, one per axis slot.
            ReDim AxisLoc(3)
            ReDim AxisLineLoc(3)
            ReDim AxisLabelLoc(3)
            ReDim AxisExactLoc(3)
            ReDim iExtend(3)
            ReDim iExtendActive(3)
            ReDim iAxisActive(3)
            ReDim Intercept(3)
            ReDim Slope(3)
            ReDim Max(3)
            ReDim Min(3)
            ReDim iPlot(3)
            ReDim ShowAxis(3)
            ReDim Title1(3)
            ReDim Title2(3)
            Bottom = 0
            RightEdge = 0
            LegendLength = 0
            LegendTop = 0
            ' False assigned to the Integer ShowLegend stores 0.
            ShowLegend = False
        End Sub

        ''' <summary>
        ''' Clears the layout and sets the axis roles for an orientation: 0 puts X on the horizontal
        ''' axes (2, 3) and Y on the vertical ones (0, 1); 1 swaps them and marks the plot Rotated.
        ''' </summary>
        Friend Sub Initialize(ByVal orientation As Integer)
            ' Reset runs first, so the arrays exist before the roles are set. In both orientations
            ' HiHort is 2, LoHort 3, HiVert 1 and LoVert 0. Only the Grp and Num pairs and iX and
            ' iY swap: 0 gives HiGrp 2, LoGrp 3, LoNum 0, HiNum 1 with iX 2 and iY 0; 1 gives
            ' HiGrp 1, LoGrp 0, LoNum 3, HiNum 2 with iX 0 and iY 2. Any value other than 1 takes
            ' the first case.
            Reset()
            If orientation = 1 Then
                HiGrp = 1 : LoGrp = 0 : LoNum = 3 : HiNum = 2
                HiHort = HiNum : LoHort = LoNum : HiVert = HiGrp : LoVert = LoGrp
                HortDirection = 5 : VertDirection = 3
                iX = 0 : iY = 2
                Rotated = True
            Else
                HiGrp = 2 : LoGrp = 3 : LoNum = 0 : HiNum = 1
                HiHort = HiGrp : LoHort = LoGrp : HiVert = HiNum : LoVert = LoNum
                HortDirection = 3 : VertDirection = 5
                iX = 2 : iY = 0
                Rotated = False
            End If
        End Sub

        ''' <summary>
        ''' Another name for Initialize, which also clears the layout.
        ''' </summary>
        Friend Sub SetOrientation(ByVal orientation As Integer)
            Initialize(orientation)
        End Sub
    End Structure

    ''' <summary>
    ''' Decimal settings and the .NET format string built from them.
    ''' </summary>
    <Serializable()> Structure NumberFormatType
        Dim DecimalsAuto As Boolean
        Dim NumCustomDecimals As Integer
        Dim NumDecimals As Integer
        Dim OutNumberFormatString As String

        ''' <summary>
        ''' Automatic decimals, or the given number of custom decimals when it is above zero.
        ''' </summary>
        Friend Sub Defaults(ByVal customDecimals As Integer)
            ' A value of 0 or less turns automatic decimals on, so Defaults(0) gives format G and
            ' Defaults(3) gives F3.
            NumCustomDecimals = customDecimals
            DecimalsAuto = customDecimals <= 0
            NumDecimals = customDecimals
            UpdateFormatString()
        End Sub

        ''' <summary>
        ''' Rebuilds OutNumberFormatString from the decimals settings.
        ''' </summary>
        Friend Sub UpdateFormatString()
            ' With automatic decimals, NumDecimals is kept but not used. A negative count is
            ' raised to 0, so the format is never F-1.
            If Not DecimalsAuto Then NumDecimals = NumCustomDecimals
            OutNumberFormatString = If(DecimalsAuto, "G", "F" & Math.Max(NumDecimals, 0).ToString)
        End Sub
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
        Dim PD As PiePlotDataType
        Dim SliceBorder As ActiveLineStructure
        Dim SliceFill As FillGroupsStructure
        Dim SliceOffset As SliceValuesType
        Dim SliceSize As SliceValuesType
        Dim SliceText() As String
    End Structure

    <Serializable()> Structure PiePlotDataType
        Dim BackgroundFill As FillGroupsStructure
        Dim BackgroundFrame As LineGroupsStructure
        Dim BackgroundFrameAddEnds As LineAddEndsType
        Dim BackgroundTransparency As Double
        Dim DataHeight As Integer
        Dim DataWidth As Integer
        Dim iGridLine1() As Integer
        Dim iGridLine2() As Integer
        Dim InteriorFill As FillGroupsStructure
        Dim InteriorTransparency As Double
        Dim iX As Integer
        Dim iY As Integer
        Dim LogScale() As Double
        Dim Margin() As Double
        Dim N As Integer
        Dim NumGroups As Integer
        Dim Orientation As Double
        Dim ShowBackgroundFill As Boolean
        Dim ShowBackgroundFrame As Boolean
        Dim ShowInteriorFill As Boolean
        Dim ShowSliceBorder As Boolean
        Dim ShowSliceFill As Boolean
        Dim SliceDirection As Double
        Dim StartAngle As Integer
    End Structure

    ''' <summary>
    ''' One data point with its error bounds, group indices, residuals and extra values.
    ''' </summary>
    <Serializable()> Structure PlotArrayType : Implements ICloneable
        Dim ErrX As ErrorBoundsType
        Dim ErrY As ErrorBoundsType
        Dim F As Double
        Dim Group As Integer
        Dim Grp1 As Integer
        Dim Grp2 As Integer
        Dim GS() As SpInParmsType
        Dim Resid As Double
        Dim Row As Integer
        Dim RStudent As Double
        Dim Subject As Integer
        Dim Text As String
        Dim W As Double
        Dim X As Double
        Dim XYData() As Double
        Dim Y As Double
        Dim YScaled As Double
        Dim Z As Double

        ''' <summary>
        ''' GS elements are cloned one by one because each SpInParmsType holds arrays of its own.
        ''' XYData holds doubles, so copying that array is enough.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As PlotArrayType = Me
            If GS IsNot Nothing Then
                cloned.GS = CType(GS.Clone, SpInParmsType())
                For index As Integer = 0 To GS.Length - 1
                    cloned.GS(index) = CType(GS(index).Clone, SpInParmsType)
                Next
            End If
            If XYData IsNot Nothing Then cloned.XYData = CType(XYData.Clone, Double())
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' Plot area fills, frame, ranges and group variables. Serialize writes the scalars and each
    ''' fill's source.
    ''' </summary>
    <Serializable()> Structure PlotDataType : Implements ICloneable
        Dim BackgroundFill As FillGroupsStructure
        Dim BackgroundFrame As LineGroupsStructure
        Dim BackgroundFrameAddEnds As LineAddEndsType
        Dim BackgroundTransparency As Integer
        Dim DataHeight As Integer
        Dim DataLabelVar As Integer
        Dim DataWidth As Integer
        Dim GroupVars() As Integer
        Dim InteriorFill As FillGroupsStructure
        Dim InteriorTransparency As Integer
        Dim iX As Integer
        Dim iY As Integer
        Dim LogScale() As Double
        Dim Margin() As Integer
        Dim MaxGroupVars As Double
        Dim N As Integer
        Dim NumGroups As Integer
        Dim NumGroupVars As Integer
        Dim Orientation As Integer
        Dim Overlay As Integer
        Dim ShowBackgroundFill As Integer
        Dim ShowBackgroundFrame As Integer
        Dim ShowInteriorFill As Integer
        Dim XAxisSet As Integer
        Dim XMax As Double
        Dim XMin As Double
        Dim YAxisSet As Integer
        Dim YMax As Double
        Dim YMin As Double
        Dim ZAxisSet As Integer
        Dim ZMax As Double
        Dim ZMin As Double

        ''' <summary>
        ''' The fills and frame are cloned for their group arrays, and the three value arrays are
        ''' copied when set.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As PlotDataType = Me
            cloned.BackgroundFill = CType(BackgroundFill.Clone, FillGroupsStructure)
            cloned.BackgroundFrame = CType(BackgroundFrame.Clone, LineGroupsStructure)
            cloned.BackgroundFrameAddEnds = CType(BackgroundFrameAddEnds.Clone, LineAddEndsType)
            If GroupVars IsNot Nothing Then cloned.GroupVars = CType(GroupVars.Clone, Integer())
            cloned.InteriorFill = CType(InteriorFill.Clone, FillGroupsStructure)
            If LogScale IsNot Nothing Then cloned.LogScale = CType(LogScale.Clone, Double())
            If Margin IsNot Nothing Then cloned.Margin = CType(Margin.Clone, Integer())
            Return cloned
        End Function

        ''' <summary>
        ''' 27 fields, in the order Deserialize reads them; each fill writes only its FormatSource.
        ''' </summary>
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

        ''' <summary>White background and interior, a black frame, no groups and empty ranges.</summary>
        Friend Sub Reset()
            ' Zero counts and ranges, four margin and log-scale slots (0 to 3), and one GroupVars
            ' slot.
            N = 0
            NumGroups = 0
            NumGroupVars = 0
            XMin = 0 : XMax = 0 : YMin = 0 : YMax = 0 : ZMin = 0 : ZMax = 0
            ReDim Margin(3)
            ReDim LogScale(3)
            ReDim GroupVars(0)
            BackgroundFill.Defaults(System.Drawing.Color.White)
            InteriorFill.Defaults(System.Drawing.Color.White)
            BackgroundFrame.Defaults(FENBEFEN.Enums._ObjectNumType.One, FENBEFEN.Enums._LineDirection.Diagonal, 1, System.Drawing.Color.Black)
            BackgroundFrameAddEnds.Defaults(0)
            ' True assigned to these Integer fields stores -1, and that is the value Serialize
            ' then writes.
            ShowBackgroundFill = True
            ShowInteriorFill = True
            ShowBackgroundFrame = False
            BackgroundTransparency = 0
            InteriorTransparency = 0
        End Sub

        ''' <summary>
        ''' Initialize and SetDefaults are other names for Reset.
        ''' </summary>
        Friend Sub Initialize()
            Reset()
        End Sub

        Friend Sub SetDefaults()
            Reset()
        End Sub
    End Structure

    <Serializable()> Structure PointApiType
        Dim X As Integer
        Dim Y As Integer
    End Structure

    ''' <summary>
    ''' Reference scale, labels and tick positions of an axis.
    ''' </summary>
    <Serializable()> Structure RefStructure : Implements ICloneable
        Dim Active As Integer
        Dim Characters As Integer
        Dim DataMax As Double
        Dim DataMaxNice As Double
        Dim DataMin As Double
        Dim DataMinNice As Double
        Dim DecimalsIn As Double
        Dim ExtendMinorTicks As Integer
        Dim Format As NumberFormatType
        Dim Label As TextLineStructure
        Dim LabHeight As Double
        Dim LabWidth As Double
        Dim MajorCount As Integer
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
        Dim NMajor As Integer
        Dim NMinor As Integer
        Dim NumRefs As Integer
        Dim RefLab() As String
        Dim RefValue() As Integer
        Dim [Type] As Integer
        Dim XMajor() As Double
        Dim XMinor() As Double

        ''' <summary>
        ''' The label text is cloned and the four value arrays are copied when set; the strings and
        ''' numbers come with the structure copy.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As RefStructure = Me
            cloned.Label = CType(Label.Clone, TextLineStructure)
            If RefLab IsNot Nothing Then cloned.RefLab = CType(RefLab.Clone, String())
            If RefValue IsNot Nothing Then cloned.RefValue = CType(RefValue.Clone, Integer())
            If XMajor IsNot Nothing Then cloned.XMajor = CType(XMajor.Clone, Double())
            If XMinor IsNot Nothing Then cloned.XMinor = CType(XMinor.Clone, Double())
            Return cloned
        End Function
    End Structure

    <Serializable()> Structure RosePlotInType
        Dim InString As String
        Dim SPL As SpInParmsType
        Dim XYData() As PlotArrayType
    End Structure

    ''' <summary>
    ''' All settings of a rose plot. Only part of them are written by Serialize; fonts, formats,
    ''' tick formats, alternate fills and several line groups always come from Initialize.
    ''' </summary>
    <Serializable()> Structure RosePlotType
        Dim AlternateBinFill1 As FillStructure
        Dim AlternateBinFill2 As FillStructure
        Dim Axis() As AxisParmsType
        Dim BinOffset As Double
        Dim BinOffsetData As Double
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
        Dim InteriorObjectsBins As Integer
        Dim InteriorObjectsBorders As ActiveLineStructure
        Dim InteriorObjectsFills As FillGroupsStructure
        Dim InteriorObjectsMax As Double
        Dim InteriorObjectsRadius As Double
        Dim Labs As TitlesStructure
        Dim Legend As LegendType
        Dim Line() As ActiveLineStructure
        Dim MagnitudeCircles As LineGroupsStructure
        Dim MagnitudeLabelAngle As Double
        Dim MagnitudeLabelFont As FontType
        Dim MagnitudeLabelFormat As NumberFormatType
        Dim MagnitudeLabelShiftHorizontal As Double
        Dim MagnitudeLabelShiftVertical As Double
        Dim MagnitudeLine As LineGroupsStructure
        Dim MagnitudeType As Integer
        Dim MeanLineRadius As Double
        Dim MeanLines As ActiveLineStructure
        Dim MeanSymbolRadius As Double
        Dim MeanSymbols As SymbolGroupsStructure
        Dim Meta As MetaType
        Dim MFName As String
        Dim NumExtraLines As Double
        Dim NumLines As Integer
        Dim NumMagnitudeCircles As Integer
        Dim NumOrder As Integer
        Dim NumRadialAxes As Integer
        Dim Order() As Integer
        Dim PD As PlotDataType
        Dim RadialAxesLine As LineGroupsStructure
        Dim RawDataBins As Integer
        Dim RawDataRadius As Double
        Dim RawDataWidth As Double
        Dim ReferenceAngle As Integer
        Dim ReferenceCircle As LineGroupsStructure
        Dim ReferenceCircleLabelFont As FontType
        Dim ReferenceCircleLabelFormat As NumberFormatType
        Dim ReferenceCircleLabelRadiusAdd As Double
        Dim ReferenceCircleMajorTickmarkFormat As TickmarkFormatType
        Dim ReferenceCircleMinorTickmarkFormat As TickmarkFormatType
        Dim ReferenceCircleNumMajorTicks As Integer
        Dim ReferenceCircleNumMinorTicks As Integer
        Dim ReferenceCircleRadius As Double
        Dim RosePetalWidth As Double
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
        Dim Symbols As SymbolGroupsStructure

        ''' <summary>
        ''' Starting values for a rose plot: four axes, the legend, titles, plot data and layout reset,
        ''' and the circles, lines and labels of the rose drawn once in black; then InString, the
        ''' settings the rose plot window edits, read over them as Serialize writes them.
        ''' </summary>
        Friend Sub Initialize(ByVal InString As String)
            ' Four axis slots, each with its title and reference label initialized so that their
            ' per-layout arrays exist, and with scale 0, slope 1, black color and width 1.
            ReDim Axis(3)
            For i As Integer = 0 To 3
                Axis(i).Label.Initialize()
                Axis(i).Ref.Label.Initialize()
                Axis(i).Scale = 0
                Axis(i).Slope = 1
                Axis(i).Color = System.Drawing.Color.Black.ToArgb
                Axis(i).Width = 1
            Next
            ' One-element arrays with zero counts. GridLine1 and GridLine2 get two entries each,
            ' the ones ReadSettings reads.
            ReDim Line(0) : NumLines = 0
            ReDim ExtraLines(0) : ReDim ExtraLineAddEnds(0) : NumExtraLines = 0
            ReDim GridLine1(1) : ReDim GridLine2(1)
            ReDim Order(0) : NumOrder = 0
            ' Per-group symbols of shape 0, black (the mean symbols red), at 100% size, opaque,
            ' with radius 140 and border 80, which Defaults turns into 1.4 and 0.8.
            Symbols.Defaults(0, FENBEFEN.Enums._ObjectNumType.Group, FENBEFEN.Enums._ObjectFormatSource.Group, 0, System.Drawing.Color.Black, 100, 0, 140, 80)
            MeanSymbols.Defaults(0, FENBEFEN.Enums._ObjectNumType.Group, FENBEFEN.Enums._ObjectFormatSource.Group, 0, System.Drawing.Color.Red, 100, 0, 140, 80)
            ' The legend, titles, plot data and layout are reset here, before ReadSettings, so the
            ' counts it reads are cut to arrays of one element.
            Legend.Reset()
            Labs.Reset()
            PD.Reset()
            Meta.Reset()
            ExtraSymbols.Defaults(0, FENBEFEN.Enums._ObjectNumType.One, FENBEFEN.Enums._ObjectFormatSource.SingleBase, 0, System.Drawing.Color.Black, 100, 0, 140, 80)
            ' The circles and radial axes are gray and the magnitude line and reference circle
            ' black, all one line of width 1.
            MagnitudeCircles.Defaults(FENBEFEN.Enums._ObjectNumType.One, FENBEFEN.Enums._LineDirection.Diagonal, 1, System.Drawing.Color.Gray)
            MagnitudeLine.Defaults(FENBEFEN.Enums._ObjectNumType.One, FENBEFEN.Enums._LineDirection.Diagonal, 1, System.Drawing.Color.Black)
            RadialAxesLine.Defaults(FENBEFEN.Enums._ObjectNumType.One, FENBEFEN.Enums._LineDirection.Diagonal, 1, System.Drawing.Color.Gray)
            ReferenceCircle.Defaults(FENBEFEN.Enums._ObjectNumType.One, FENBEFEN.Enums._LineDirection.Diagonal, 1, System.Drawing.Color.Black)
            ' Only the line groups of InteriorObjectsBorders and MeanLines are set here; their
            ' outer Active flags are left for ReadSettings.
            InteriorObjectsBorders.Line.Defaults(FENBEFEN.Enums._ObjectNumType.Group, FENBEFEN.Enums._LineDirection.Diagonal, 1, System.Drawing.Color.Black)
            InteriorObjectsFills.Defaults(FENBEFEN.Enums._ObjectNumType.Group, FENBEFEN.Enums._ObjectFormatSource.Group, System.Drawing.Color.LightBlue, 0)
            MeanLines.Line.Defaults(FENBEFEN.Enums._ObjectNumType.Group, FENBEFEN.Enums._LineDirection.Diagonal, 2, System.Drawing.Color.Red)
            AlternateBinFill1.Initialize(System.Drawing.Color.White.ToArgb)
            AlternateBinFill2.Initialize(System.Drawing.Color.WhiteSmoke.ToArgb)
            ' The fonts, number formats and tick fills are not in the settings string, so these
            ' values stand after ReadSettings.
            MagnitudeLabelFont.LoadFont(ReportSettings.OutputFont)
            ReferenceCircleLabelFont.LoadFont(ReportSettings.OutputFont)
            MagnitudeLabelFormat.Defaults(0)
            ReferenceCircleLabelFormat.Defaults(0)
            ReferenceCircleMajorTickmarkFormat.TickFill.Initialize(System.Drawing.Color.Black.ToArgb)
            ReferenceCircleMinorTickmarkFormat.TickFill.Initialize(System.Drawing.Color.Black.ToArgb)
            ' The reference circle and its labels, and the magnitude circles, labels and line, are
            ' shown by default; ReadSettings may turn them off.
            ShowReferenceCircle = 1
            ShowReferenceCircleLabels = 1
            ShowMagnitudeCircles = 1
            ShowMagnitudeLabels = 1
            ShowMagnitudeLine = 1
            ReferenceCircleRadius = 1
            HistogramBasePercent = 0
            ' Runs last, so saved settings overwrite the defaults above. With no settings string,
            ' the defaults stand.
            If Len(InString) > 0 Then ReadSettings(InString)
        End Sub

        ''' <summary>
        ''' The same as Initialize: resets everything, then reads InString.
        ''' </summary>
        Friend Sub LoadParms(ByVal InString As String)
            Initialize(InString)
        End Sub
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
        Dim Count As Integer
        Dim Num As Integer
    End Structure

    <Serializable()> Structure SliceStructure
        Dim BorderColor As FillStructure
        Dim BorderColorTransparency As Double
        Dim BorderWidth As Double
        Dim Fill As FillStructure
        Dim FillTransparency As Double
        Dim PcntSize As Double
        Dim Radius As Double
        Dim Shape As SymbolShapeType
    End Structure

    <Serializable()> Structure SliceValuesType
        Dim Group() As SliceValueType
        Dim NumGroups As Double
    End Structure

    <Serializable()> Structure SliceValueType
        Dim Value As Double
        Dim ValueType As Integer
    End Structure

    ''' <summary>
    ''' Input parameters for a scatter plot, including group names, fit settings and label
    ''' substitutes.
    ''' </summary>
    <Serializable()> Structure SpInParmsType : Implements ICloneable
        Dim Agr As BlandAltman.AgreementType
        Dim Alpha As Double
        Dim CF As FitModels.CFitType
        Dim CG() As FitModels.CFGroupType
        Dim CurveFitFlag As Integer
        Dim DataLabelVar As Integer
        Dim Deming As Regression.DemingRegType
        Dim DontChangeModel As Integer
        Dim EditInteractive As Integer
        Dim Eff1 As Double
        Dim Eff2 As Double
        Dim Formtype As Integer
        Dim Fut1 As Double
        Dim Fut2 As Double
        Dim GraphicsInitType As Integer
        Dim GroupName() As String
        Dim Grp1Name() As String
        Dim Grp2Name() As String
        Dim GS() As Double
        Dim GSParms As Results.GSPlotParms
        Dim IndPlots As Integer
        Dim Info As Double
        Dim Labels As LabelSubstitutesType
        Dim Look As Integer
        Dim M As BootSettings.MRType
        Dim MetaFileName As String
        Dim N As Double
        Dim N1 As Double
        Dim N2 As Double
        Dim NoInt As Integer
        Dim NumGroups As Integer
        Dim NumGrp1s As Double
        Dim NumGrp2s As Integer
        Dim NumRows As Integer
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
        Dim XErrorInputType As FENBEFEN.Enums._UserErrorInputType
        Dim XGridValues As String
        Dim YErrorInputType As FENBEFEN.Enums._UserErrorInputType
        Dim ZType As Integer

        ''' <summary>
        ''' CG, the name arrays and GS get new arrays; GSParms, Labels and M are cloned through
        ''' their own Clone.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As SpInParmsType = Me
            If CG IsNot Nothing Then cloned.CG = CType(CG.Clone, FitModels.CFGroupType())
            If GroupName IsNot Nothing Then cloned.GroupName = CType(GroupName.Clone, String())
            If Grp1Name IsNot Nothing Then cloned.Grp1Name = CType(Grp1Name.Clone, String())
            If Grp2Name IsNot Nothing Then cloned.Grp2Name = CType(Grp2Name.Clone, String())
            If GS IsNot Nothing Then cloned.GS = CType(GS.Clone, Double())
            cloned.GSParms = CType(GSParms.Clone, Results.GSPlotParms)
            cloned.Labels = CType(Labels.Clone, LabelSubstitutesType)
            cloned.M = CType(M.Clone, BootSettings.MRType)
            Return cloned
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

    ''' <summary>
    ''' Symbols per group, with reference points and a format source. Only the flag, source and
    ''' count are written by Serialize.
    ''' </summary>
    <Serializable()> Structure SymbolGroupsStructure : Implements ICloneable
        Dim Active As Integer
        Dim FormatSource As FENBEFEN.Enums._ObjectFormatSource
        Dim Group() As SymbolStructure
        Dim NumRefs As Integer
        Dim Ref() As SymbolRefType
        Dim ShowSymbols As Integer

        ''' <summary>
        ''' Group elements are cloned one by one for their fills. Ref elements hold only values, so
        ''' copying that array is enough.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As SymbolGroupsStructure = Me
            If Group IsNot Nothing Then
                cloned.Group = CType(Group.Clone, SymbolStructure())
                For index As Integer = 0 To Group.Length - 1
                    cloned.Group(index) = CType(Group(index).Clone, SymbolStructure)
                Next
            End If
            If Ref IsNot Nothing Then cloned.Ref = CType(Ref.Clone, SymbolRefType())
            Return cloned
        End Function

        ''' <summary>
        ''' Active, the source as an integer, and NumRefs; the symbols and references themselves are
        ''' not written.
        ''' </summary>
        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return Active.ToString & d & _
                CInt(FormatSource).ToString & d & _
                NumRefs.ToString
        End Function

        ''' <summary>
        ''' One symbol per group (a single one for _ObjectNumType.One) of shape shapeValue and color
        ''' fillColor, sized sizePercent, with no reference points.
        ''' </summary>
        Friend Sub Defaults(ByVal isActive As Integer, ByVal numType As FENBEFEN.Enums._ObjectNumType, ByVal source As FENBEFEN.Enums._ObjectFormatSource, ByVal shapeValue As Integer, ByVal fillColor As System.Drawing.Color, ByVal sizePercent As Integer, ByVal fillTransparency As Integer, ByVal radiusValue As Integer, ByVal borderPercent As Integer)
            Active = isActive
            FormatSource = source
            ' One symbol for _ObjectNumType.One, otherwise entries 0 to
            ' ReportSettings.MaxAvailableSymbols.
            ReDim Group(If(numType = FENBEFEN.Enums._ObjectNumType.One, 0, ReportSettings.MaxAvailableSymbols))
            For i As Integer = 0 To Group.Length - 1
                ' Initialize sets size 100, radius 4 and border 1, and the next lines overwrite
                ' them: sizePercent 100, radiusValue 140 and borderPercent 80 give 100, 1.4 and
                ' 0.8.
                Group(i).Initialize(shapeValue, fillColor)
                Group(i).PcntSize = sizePercent
                Group(i).FillTransparency = fillTransparency
                Group(i).Radius = radiusValue / 100.0
                Group(i).BorderWidth = borderPercent / 100.0
            Next
            ' No references: NumRefs is 0 with the single slot Ref(0), which also makes
            ' Deserialize cut any saved count to 0.
            NumRefs = 0
            ReDim Ref(0)
        End Sub
    End Structure

    ''' <summary>
    ''' Value fields only, so copying an array of them copies every entry fully.
    ''' </summary>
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

    ''' <summary>
    ''' One symbol's shape, fill, border and size.
    ''' </summary>
    <Serializable()> Structure SymbolStructure : Implements ICloneable
        Dim BorderColor As System.Drawing.Color
        Dim BorderColorTransparency As Double
        Dim BorderWidth As Double
        Dim Fill As FillStructure
        Dim FillTransparency As Double
        Dim PcntSize As Integer
        Dim Radius As Double
        Dim Shape As SymbolShapeType
        ''' <summary>The group name shown beside the symbol in the legend.</summary>
        Dim Text As String

        ''' <summary>
        ''' Only Fill is cloned; the shape, border and text are values or strings.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As SymbolStructure = Me
            cloned.Fill = CType(Fill.Clone, FillStructure)
            Return cloned
        End Function

        ''' <summary>
        ''' Empty shape text, an opaque fill of fillColor, a black border of width 1, size 100 and
        ''' radius 4. Shape.FontName is left as it was.
        ''' </summary>
        Friend Sub Initialize(ByVal shapeValue As Integer, ByVal fillColor As System.Drawing.Color)
            Shape.Value = shapeValue
            Shape.Text = ""
            Fill.Initialize(fillColor.ToArgb)
            FillTransparency = 0
            BorderColor = System.Drawing.Color.Black
            BorderColorTransparency = 0
            BorderWidth = 1
            PcntSize = 100
            Radius = 4
        End Sub
    End Structure

    <Serializable()> Structure SymType
        Dim Brsh As BrushType
        Dim Fontnum As Integer
        Dim PN As PenType
        Dim Radius As Integer
        Dim Text As String
    End Structure

    ''' <summary>
    ''' A line of text with color, font and per-layout alignment arrays indexed by LayType.
    ''' </summary>
    <Serializable()> Structure TextLineStructure : Implements ICloneable
        Dim Active As Integer
        Dim Color As Integer
        Dim Font As FontType
        Dim HortAlign() As Integer
        Dim LayType As Integer
        Dim MarginAbove() As Integer
        Dim MarginBelow() As Integer
        Dim Rotation() As Integer
        Dim Text As String
        Dim Transparency As Double
        Dim VertAlign() As Integer
        Dim VertPosition() As Integer

        ''' <summary>
        ''' The font is cloned and each of the six layout arrays is copied when set.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As TextLineStructure = Me
            cloned.Font = CType(Font.Clone, FontType)
            If HortAlign IsNot Nothing Then cloned.HortAlign = CType(HortAlign.Clone, Integer())
            If MarginAbove IsNot Nothing Then cloned.MarginAbove = CType(MarginAbove.Clone, Integer())
            If MarginBelow IsNot Nothing Then cloned.MarginBelow = CType(MarginBelow.Clone, Integer())
            If Rotation IsNot Nothing Then cloned.Rotation = CType(Rotation.Clone, Integer())
            If VertAlign IsNot Nothing Then cloned.VertAlign = CType(VertAlign.Clone, Integer())
            If VertPosition IsNot Nothing Then cloned.VertPosition = CType(VertPosition.Clone, Integer())
            Return cloned
        End Function

        ''' <summary>
        ''' Text is written as it stands between delimiters; the font and layout arrays are not
        ''' written.
        ''' </summary>
        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return Active.ToString & d & _
                Color.ToString & d & _
                LayType.ToString & d & _
                Text & d & _
                Transparency.ToString
        End Function

        ''' <summary>Highest layout index; the per-layout arrays are indexed by LayType.</summary>
        Friend Const MaxLayType As Integer = 1

        ''' <summary>
        ''' Empty black text in the output font, with the per-layout arrays allocated and zeroed.
        ''' </summary>
        Friend Sub Initialize()
            ' The six layout arrays get MaxLayType + 1 = 2 slots each. Only Rotation differs
            ' between them: 90 for layout 1 and 0 for layout 0.
            Active = 1
            Text = ""
            Color = System.Drawing.Color.Black.ToArgb
            Transparency = 0
            LayType = 0
            Font.LoadFont(ReportSettings.OutputFont)
            ReDim HortAlign(MaxLayType)
            ReDim VertAlign(MaxLayType)
            ReDim VertPosition(MaxLayType)
            ReDim Rotation(MaxLayType)
            ReDim MarginAbove(MaxLayType)
            ReDim MarginBelow(MaxLayType)
            Rotation(1) = 90
        End Sub

        Friend Sub Init()
            Initialize()
        End Sub

        ''' <summary>Text shown (1) or not (0); shown text takes the second layout.</summary>
        Private Sub SetText(ByVal layout As Integer, ByVal value As String)
            ' A HortAlign still set to Nothing marks a structure that was never initialized, so
            ' the defaults and arrays are set first.
            If HortAlign Is Nothing Then Initialize()
            Active = layout
            LayType = layout
            Text = value
        End Sub

        ''' <summary>
        ''' Defaults_Text, Defaults_Title and Defaults_Label all do the same thing through SetText.
        ''' </summary>
        Friend Sub Defaults_Text(ByVal layout As Integer, ByVal value As String)
            SetText(layout, value)
        End Sub

        Friend Sub Defaults_Title(ByVal layout As Integer, ByVal value As String)
            SetText(layout, value)
        End Sub

        Friend Sub Defaults_Label(ByVal layout As Integer, ByVal value As String)
            SetText(layout, value)
        End Sub

        Friend Sub Defaults_RefLabel(ByVal layout As Integer, ByVal value As String)
            SetText(layout, value)
            ' layout must be 0 or 1, the bounds of HortAlign. Reference labels get horizontal
            ' alignment 1 in that layout.
            HortAlign(layout) = 1
        End Sub

        Friend Sub Defaults_Font(ByVal fontSize As Integer)
            ' Only the font size changes; the structure is initialized first if it never was.
            If HortAlign Is Nothing Then Initialize()
            Font.Size = fontSize
        End Sub
    End Structure

    ''' <summary>
    ''' RosePlotType.Initialize sets only TickFill, to black.
    ''' </summary>
    <Serializable()> Structure TickmarkFormatType
        Dim FillSource As Double
        Dim Length As Double
        Dim Position As Integer
        Dim TickFill As FillStructure
        Dim Transparency As Double
        Dim Width As Integer
    End Structure

    ''' <summary>
    ''' Titles for the four axis slots, the data point label and the comments.
    ''' </summary>
    <Serializable()> Structure TitlesStructure : Implements ICloneable
        Dim Comments() As TextLineStructure
        Dim DataPoint As TextLineStructure
        Dim NumComments As Integer
        Dim Title1() As TextLineStructure
        Dim Title2() As TextLineStructure

        ''' <summary>
        ''' Every text line holds arrays, so the comment and title arrays are cloned element by
        ''' element and DataPoint is cloned too.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As TitlesStructure = Me
            If Comments IsNot Nothing Then
                cloned.Comments = CType(Comments.Clone, TextLineStructure())
                For index As Integer = 0 To Comments.Length - 1
                    cloned.Comments(index) = CType(Comments(index).Clone, TextLineStructure)
                Next
            End If
            cloned.DataPoint = CType(DataPoint.Clone, TextLineStructure)
            If Title1 IsNot Nothing Then
                cloned.Title1 = CType(Title1.Clone, TextLineStructure())
                For index As Integer = 0 To Title1.Length - 1
                    cloned.Title1(index) = CType(Title1(index).Clone, TextLineStructure)
                Next
            End If
            If Title2 IsNot Nothing Then
                cloned.Title2 = CType(Title2.Clone, TextLineStructure())
                For index As Integer = 0 To Title2.Length - 1
                    cloned.Title2(index) = CType(Title2(index).Clone, TextLineStructure)
                Next
            End If
            Return cloned
        End Function

        ''' <summary>
        ''' Only the data point label and NumComments are written; the titles and comment texts are
        ''' not.
        ''' </summary>
        Friend Function Serialize() As String
            Dim d As String = ReportSettings.FieldDelimiter
            Return DataPoint.Serialize & d & _
                NumComments.ToString
        End Function

        ''' <summary>Empty titles for the four axes, the data point label and no comments.</summary>
        Friend Sub Reset()
            ' Title1 and Title2 get four entries each, one per axis slot 0 to 3, and Comments gets
            ' one at index 0. Each is initialized so that its arrays exist.
            ReDim Title1(3)
            ReDim Title2(3)
            For i As Integer = 0 To 3
                Title1(i).Initialize()
                Title2(i).Initialize()
            Next
            DataPoint.Initialize()
            NumComments = 0
            ReDim Comments(0)
            Comments(0).Initialize()
        End Sub
    End Structure

End Module
End Namespace
