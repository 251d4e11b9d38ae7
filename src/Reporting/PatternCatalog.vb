' Writes two kinds of text blocks into a report and declares the data structures used by the
' charting and reporting code. WriteLines first sums how many wrapped lines its body will take,
' writes a title block if they won't fit on the current page, then writes a heading and the
' wrapped lines. WriteTable writes each table entry and rewrites the title block at the start and
' whenever fewer than four lines remain before the page limit. Both routines read and change the
' shared ReportSettings values, and put ShowFileName and ShowStatement back after each title
' block. Two of the structures can be cloned, and PatternDefinition.Initialize fills a fixed set
' of cell fills and loads its label fills from ChartPresets.
Namespace Reporting
Module PatternCatalog

    Sub Reset(ByRef I19 As Integer, ByRef I20 As Integer, ByRef I17() As String)


    End Sub

    ''' <summary>
    ''' Writes I21(0) as a heading, then the non-blank entries I21(1) to I21(I20), each wrapped at
    ''' width I19. Nothing happens when I20 is below 1. Because I21 is ByRef, the caller's array is
    ''' replaced at the end by a one-element array holding an empty string, so a second call with
    ''' the same I20 would index past its end.
    ''' </summary>
    Sub WriteLines(ByRef I19 As Integer, ByRef I20 As Integer, ByRef I21() As String, ByRef chart_he_type As ReportTypes.HeType)
        Dim Is3 As Integer
        Dim Is8() As String = Nothing
        Dim I36 As Integer
        Dim Is2, Hlpindex As Integer

        If I20 >= 1 Then

            ' The first pass only counts, so the page-break decision is made before anything is
            ' written. For example, three lines that wrap into 2, 1 and 3 pieces give I36 = 6.
            ' With CurrentPage 55 and PageLimit 60, 55 + 6 > 60, so a title block comes first.
            I36 = 0
            For Hlpindex = 1 To I20
                ' Entries that are empty or only whitespace are skipped here and in the output
                ' loop, so the counted height matches what is written. Index 0 is the heading and
                ' is not counted.
                If Len(Trim(I21(Hlpindex))) > 0 Then
                    ValueFormatter.WrapText(I19, I21(Hlpindex), Is3, Is8)
                    I36 = I36 + Is3
                End If
            Next Hlpindex

            If ReportSettings.PageLayout.CurrentPage + I36 > ReportSettings.PageLayout.PageLimit Then

                ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit + I36
                Dim Iy, Ix As Integer
                Iy = ReportSettings.ShowFileName
                Ix = ReportSettings.ShowStatement
                ' ShowFileName and ShowStatement are zero only while the title block is written. The caller's
                ' values are restored right after.
                ReportSettings.ShowFileName = 0
                ReportSettings.ShowStatement = 0

                Call ReportPrinter.WriteTitleBlock(chart_he_type)

                ReportSettings.ShowStatement = Ix
                ReportSettings.ShowFileName = Iy
            End If

            ' The heading is written between ApplyFormatting(…, 1, 1) and ApplyFormatting(…, 0,
            ' 0), so the wrapped body lines below are written with the 0, 0 setting.
            Call ReportPrinter.ApplyFormatting(chart_he_type, 1, 1)

            Call ReportPrinter.WriteBlankLine(chart_he_type)

            ' The heading goes through WriteSection unwrapped, while body lines are wrapped and
            ' written through WriteCells.
            Call ReportPrinter.WriteSection(I21(0), 0, chart_he_type)

            Call ReportPrinter.ApplyFormatting(chart_he_type, 0, 0)

            For Hlpindex = 1 To I20

                If Len(Trim(I21(Hlpindex))) > 0 Then

                    ' Each entry is wrapped a second time because Is8 is overwritten on every
                    ' call. Its pieces 1 to Is3 must be written before the next entry is wrapped.
                    ValueFormatter.WrapText(I19, I21(Hlpindex), Is3, Is8)

                    For Is2 = 1 To Is3
                        Call ReportPrinter.WriteCells(Is8(Is2), 0, chart_he_type)
                    Next Is2
                End If

            Next Hlpindex
            I21 = New String() {""}
        End If
    End Sub

    ''' <summary>
    ''' Writes entries BB110(1) to BB110(BA110), preceded by a title block and, if M36 is not empty,
    ''' by M36 as a section heading. I13 works as a flag: 0 means a title block is written before
    ''' the next entry. When I91 is not 0, the file name and statement are left out of each title
    ''' block. When Erwarte_Die_Ausgabe_Des_Chart_Title_1 is 1, a blank line follows each entry. The
    ''' written entries are cleared in the caller's array.
    ''' </summary>
    Sub WriteTable(ByRef Erwarte_Die_Ausgabe_Des_Chart_Title_1 As Integer, ByRef M36 As String, ByRef I91 As Integer, ByRef I31 As Integer, ByRef BB110() As String, ByRef BA110 As Integer, ByRef I13 As Integer, ByRef graph_type As ReportTypes.RulerType, ByRef Titel_Adjustment As String, ByRef currently_handled_he_table As ReportTypes.HeType)
        Dim Is2 As Integer
        Dim BB110_tmp() As String = Nothing
        Dim BA110_tmp As Integer

        If BA110 > 0 Then
            Dim Help_Counter As Integer
            Dim u0, u1 As Integer

            ' I31 sets the output width, which is I31 plus 5, and is also the height used in the
            ' page-fit test below.
            ReportSettings.PageLayout.OutputWidth = I31 + 5
            If ReportSettings.PageLayout.CurrentPage + I31 > ReportSettings.PageLayout.PageLimit Then I13 = 0

            Call ReportPrinter.ApplyTabStops(graph_type, currently_handled_he_table)

            ' I13 is set to 0 here whatever the caller passed, so the first entry always starts
            ' with a title block.
            I13 = 0
            For Help_Counter = 1 To BA110
                If I13 = 0 Then
                    ' The table's TitleRuler is set to graph_type before every title block, so
                    ' each repeated title uses the same ruler.
                    currently_handled_he_table.TitleRuler = graph_type
                    u0 = ReportSettings.ShowFileName
                    u1 = ReportSettings.ShowStatement
                    ' ShowFileName and ShowStatement are zeroed only when I91 is not 0. They are restored after the
                    ' title block in either case.
                    If I91 <> 0 Then
                        ReportSettings.ShowFileName = 0
                        ReportSettings.ShowStatement = 0
                    End If

                    Call ReportPrinter.WriteTitleBlock(currently_handled_he_table)
                    ReportSettings.ShowFileName = u0
                    ReportSettings.ShowStatement = u1
                    Call ReportPrinter.ApplyFormatting(currently_handled_he_table, 1, 1)

                    ' When M36 is present, it is framed by a blank line above and below. When it
                    ' is empty, the body follows the title block directly.
                    If Len(M36) > 0 Then
                        Call ReportPrinter.WriteBlankLine(currently_handled_he_table)
                        Call ReportPrinter.WriteSection(M36, 0, currently_handled_he_table)
                        Call ReportPrinter.WriteBlankLine(currently_handled_he_table)
                    End If

                    Call ReportPrinter.ApplyFormatting(currently_handled_he_table, 0, 0)

                    I13 = 1
                End If

                ' Each entry is split at width 95 into BB110_tmp(1) to BB110_tmp(BA110_tmp).
                ' Pieces of length zero are skipped when writing.
                Call ValueFormatter.SplitText(95, BB110(Help_Counter), BA110_tmp, BB110_tmp)

                For Is2 = 1 To BA110_tmp
                    If Len(BB110_tmp(Is2)) > 0 Then
                        Call ReportPrinter.WriteCells(BB110_tmp(Is2), 0, currently_handled_he_table)
                    End If
                Next Is2

                If Erwarte_Die_Ausgabe_Des_Chart_Title_1 = 1 Then
                    Call ReportPrinter.WriteBlankLine(currently_handled_he_table)
                End If

                ' The entry is blanked after it is written. Since BB110 is ByRef, the caller sees
                ' the cleared slots.
                BB110(Help_Counter) = ""

                ' If the next four lines would pass the page limit, the next entry gets a new
                ' title block. For example, with PageLimit 60, CurrentPage 57 gives 61 > 60 and
                ' sets I13 to 0, while 56 gives 60 and keeps going.
                If ReportSettings.PageLayout.CurrentPage + 4 > ReportSettings.PageLayout.PageLimit Then
                    I13 = 0
                End If
            Next Help_Counter
        End If

        ' FirstSectionTitle is reset only when BA110 is exactly 0. A negative count writes nothing
        ' and leaves the field unchanged.
        If BA110 = 0 Then
            currently_handled_he_table.FirstSectionTitle = 0
        End If
    End Sub

    ''' <summary>
    ''' Nine value fields with no validation or defaults beyond zero. The structure is marked
    ''' serializable so it can be written together with the structures that contain it.
    ''' </summary>
    <Serializable>
    Public Structure LoessType : Implements ICloneable
        Public Frac As Double
        Public N As Integer
        Public NumIters As Integer
        Public P As Integer
        Public Q As Integer
        Public X As Double
        Public XMin As Double
        Public XMax As Double
        Public NumIntervals As Integer


        ''' <summary>
        ''' Copies all nine fields into a new instance and returns it boxed as Object, so callers
        ''' must cast back to LoessType. Every field is a value type, so the copy shares nothing
        ''' with the original.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Dim sq As New PatternCatalog.LoessType
            sq.Frac = Me.Frac
            sq.N = Me.N
            sq.NumIters = Me.NumIters
            sq.P = Me.P
            sq.Q = Me.Q
            sq.X = Me.X
            sq.XMin = Me.XMin
            sq.XMax = Me.XMax
            sq.NumIntervals = Me.NumIntervals

            Return sq
        End Function

    End Structure

    ''' <summary>
    ''' Arrays are used from index 1. ReDim Cells(70) creates elements 0 to 70, and Initialize never
    ''' touches element 0. The counts and arrays are separate fields, so code that resizes an array
    ''' must also update its count.
    ''' </summary>
    Public Structure PatternDefinition
        Public CellCount As Integer
        Public LeftLabelCount As Integer
        Public TopLabelCount As Integer
        Public LeftLabels() As ScatterPlots.FillStructure
        Public TopLabels() As ScatterPlots.FillStructure
        Public Cells() As ScatterPlots.FillStructure

        ''' <summary>
        ''' Each call re-creates all three arrays, so any fills set earlier are discarded before the
        ''' fixed cell set and the preset labels are loaded again.
        ''' </summary>
        Friend Sub Initialize()
            Dim leftKey As String
            Dim leftIndex As Integer
            Dim topKey As String
            Dim topIndex As Integer
            Dim sectionName As String

            CellCount = 70
            LeftLabelCount = 20
            TopLabelCount = 20
            ReDim Cells(CellCount)
            ReDim LeftLabels(LeftLabelCount)
            ReDim TopLabels(TopLabelCount)

            ' The cells differ only in which Initialize overload they call. Cell 1 uses no
            ' arguments, cells 2 to 30 one argument, 31 to 40 two, 41 to 50 three, 51 to 60 and 66
            ' to 70 six starting with an integer, and 61 to 65 seven starting with a Single.
            ' Changing a cell's argument count changes which overload runs.
            Cells(1).Initialize()
            Cells(2).Initialize(-8355712)
            Cells(3).Initialize(-20047)
            Cells(4).Initialize(-9807)
            Cells(5).Initialize(-335)
            Cells(6).Initialize(-4522063)
            Cells(7).Initialize(-5113089)
            Cells(8).Initialize(-4673025)
            Cells(9).Initialize(-1986049)
            Cells(10).Initialize(-19981)
            Cells(11).Initialize(-1)
            Cells(12).Initialize(-12566464)
            Cells(13).Initialize(-131072)
            Cells(14).Initialize(-97536)
            Cells(15).Initialize(-66816)
            Cells(16).Initialize(-14746112)
            Cells(17).Initialize(-16715778)
            Cells(18).Initialize(-15204098)
            Cells(19).Initialize(-6618882)
            Cells(20).Initialize(-130857)
            Cells(21).Initialize(-4210753)
            Cells(22).Initialize(System.Drawing.Color.Black)
            Cells(23).Initialize(-7602176)
            Cells(24).Initialize(-7583744)
            Cells(25).Initialize(-4935168)
            Cells(26).Initialize(-15692800)
            Cells(27).Initialize(-16743284)
            Cells(28).Initialize(-15925108)
            Cells(29).Initialize(-11140980)
            Cells(30).Initialize(-7602057)
            Cells(31).Initialize(-8421505, -1)
            Cells(32).Initialize(-16777216, -1)
            Cells(33).Initialize(-131072, -1)
            Cells(34).Initialize(-97536, -1)
            Cells(35).Initialize(-66816, -1)
            Cells(36).Initialize(-14746112, -1)
            Cells(37).Initialize(-16715778, -1)
            Cells(38).Initialize(-15204098, -1)
            Cells(39).Initialize(-6618882, -1)
            Cells(40).Initialize(-130857, -1)
            Cells(41).Initialize(-8421505, -1, -8421505)
            Cells(42).Initialize(-16777216, -1, -16777216)
            Cells(43).Initialize(-131072, -1, -131072)
            Cells(44).Initialize(-97536, -1, -97536)
            Cells(45).Initialize(-66816, -1, -66816)
            Cells(46).Initialize(-14746112, -1, -14746112)
            Cells(47).Initialize(-16715778, -1, -16715778)
            Cells(48).Initialize(-15204098, -1, -15204098)
            Cells(49).Initialize(-6618882, -1, -6618882)
            Cells(50).Initialize(-130857, -1, -130857)
            Cells(51).Initialize(7, 0.0F, 50.0F, 50.0F, -8421505, -1)
            Cells(52).Initialize(7, 0.0F, 50.0F, 50.0F, -16777216, -1)
            Cells(53).Initialize(7, 0.0F, 50.0F, 50.0F, -131072, -1)
            Cells(54).Initialize(7, 0.0F, 50.0F, 50.0F, -97536, -1)
            Cells(55).Initialize(7, 0.0F, 50.0F, 50.0F, -66816, -1)
            Cells(56).Initialize(7, 0.0F, 50.0F, 50.0F, -14746112, -1)
            Cells(57).Initialize(7, 0.0F, 50.0F, 50.0F, -16715778, -1)
            Cells(58).Initialize(7, 0.0F, 50.0F, 50.0F, -15204098, -1)
            Cells(59).Initialize(7, 0.0F, 50.0F, 50.0F, -6618882, -1)
            Cells(60).Initialize(7, 0.0F, 50.0F, 50.0F, -130857, -1)
            Cells(61).Initialize(0.0F, -20047, -9807, -335, -4522063, -4673025, -1986049)
            Cells(62).Initialize(0.0F, -131072, -97536, -66816, -14746112, -15204098, -6618882)
            Cells(63).Initialize(0.0F, -7602176, -7583744, -4935168, -15692800, -15925108, -11140980)
            Cells(64).Initialize(0.0F, -131072, -66816, -131072, -66816, -131072, -66816)
            Cells(65).Initialize(0.0F, -15204098, -66816, -15204098, -66816, -15204098, -66816)
            Cells(66).Initialize(2, 0.0F, 50.0F, 50.0F, -16777216, -1)
            Cells(67).Initialize(2, 45.0F, 50.0F, 50.0F, -16777216, -1)
            Cells(68).Initialize(0, 90.0F, 50.0F, 50.0F, -16777216, -1)
            Cells(69).Initialize(0, 45.0F, 50.0F, 50.0F, -16777216, -1)
            Cells(70).Initialize(7, 0.0F, 50.0F, 50.0F, -1, -16777216)

            ' Each label key is a StringTable prefix followed by the index digits, so index 7
            ' gives the prefix and "7". Left and top labels use different prefixes but the same
            ' section name, and each loaded fill is written straight into its array slot.
            For leftIndex = 1 To LeftLabelCount
                leftKey = StringTable.GetString(253749) & Trim(CStr(leftIndex))
                sectionName = StringTable.GetString(567494)
                ChartPresets.LoadFillStructure(sectionName, leftKey, LeftLabels(leftIndex))
            Next

            For topIndex = 1 To TopLabelCount
                topKey = StringTable.GetString(567188) & Trim(CStr(topIndex))
                sectionName = StringTable.GetString(567494)
                ChartPresets.LoadFillStructure(sectionName, topKey, TopLabels(topIndex))
            Next
        End Sub
    End Structure

    ''' <summary>
    ''' The same field-by-field cloning as LoessType, over seven Double fields.
    ''' </summary>
    <Serializable>
    Public Structure BinDataType : Implements ICloneable
        Public Count As Double
        Public Cum As Double
        Public Lower As Double
        Public Midpoint As Double
        Public Upper As Double
        Public GroupCum As Double
        Public GroupCumBefore As Double

        ''' <summary>
        ''' Clone is Friend, so code outside this assembly can reach it only through the ICloneable
        ''' interface.
        ''' </summary>
        Friend Function Clone() As Object Implements ICloneable.Clone
            Dim sq As New PatternCatalog.BinDataType
            sq.Count = Me.Count
            sq.Cum = Me.Cum
            sq.Lower = Me.Lower
            sq.Midpoint = Me.Midpoint
            sq.Upper = Me.Upper
            sq.GroupCum = Me.GroupCum
            sq.GroupCumBefore = Me.GroupCumBefore

            Return sq
        End Function

    End Structure

    Public Structure Record
        Public StartIndex As Integer
        Public EndIndex As Integer
        Public Flags As Short
        Public Text As String
    End Structure

    Public Structure PlotOptions
        Public MinValue As Double
        Public MaxValue As Double
        Public Title As String
        Public Decimals As Integer
        Public Headers() As String
        Public Footers() As String
        Public Spacing As Double
        Public Rows As Integer
        Public Scale As Double
        Public Width As Integer
        Public Height As Integer
        Public LeftMargin As Integer
        Public TopMargin As Integer
        Public RightMargin As Integer
        Public BottomMargin As Integer
        Public Padding As Integer
        Public Gap As Integer
        Public Offset As Integer
        Public Depth As Integer
        Public Stride As Integer
        Public Span As Integer
        Public Baseline As Integer
        Public Cap As Integer
        Public [Step] As Integer
        Public Limit As Integer
        Public Factors() As Global.Reporting.Factors.FactorType
        Public Level As Integer
        Public Mode As Integer
        Public Values() As DataTypes.ValueType
        Public Names() As String
    End Structure

    ''' <summary>
    ''' Wraps the bin array so that ReportData can hold a whole set of bins in one field.
    ''' </summary>
    Public Structure BinCollection
        Public Bins() As PatternCatalog.BinDataType
    End Structure

    Public Structure AxisSettings
        Public MinValue As Double
        Public MaxValue As Double
        Public Origin As Double
        Public Interval As Double
        Public AxisOffset As Double
        Public Ticks As Integer
        Public MinorTicks As Integer
        Public AxisPadding As Integer
        Public Alignment As ReportTypes.AxisSettingsType
        Public Rotation As Integer
    End Structure

    ''' <summary>
    ''' As in the slice, line and symbol sets below, the counts are not tied to the array lengths,
    ''' and the arrays stay Nothing in a new instance until they are allocated.
    ''' </summary>
    Public Structure GradientSet
        Public MainCount As Integer
        Public TopCount As Integer
        Public BottomCount As Integer
        Public TopGradients() As ScatterPlots.GradientStructure
        Public BottomGradients() As ScatterPlots.GradientStructure
        Public MainGradients() As ScatterPlots.GradientStructure
        Public ExtraGradients() As ScatterPlots.GradientStructure
    End Structure

    Public Structure SliceSet
        Public MainCount As Integer
        Public TopCount As Integer
        Public BottomCount As Integer
        Public TopSlices() As ScatterPlots.SliceStructure
        Public BottomSlices() As ScatterPlots.SliceStructure
        Public MainSlices() As ScatterPlots.SliceStructure
    End Structure

    Public Structure SeriesSample
        Public Weight As Double
        Public Label As String
        Public Group As Integer
        Public Samples As Double()
    End Structure

    Public Structure LineSet
        Public MainCount As Integer
        Public TopCount As Integer
        Public BottomCount As Integer
        Public TopLines() As ScatterPlots.LineStructure
        Public BottomLines() As ScatterPlots.LineStructure
        Public MainLines() As ScatterPlots.LineStructure
    End Structure

    Public Structure Section
        Public Total As Double
        Public Name As String
        Public Curves() As PatternCatalog.Curve
    End Structure

    ''' <summary>
    ''' The pattern arrays hold plain integers, and the colours are stored once for the whole set
    ''' rather than for each pattern.
    ''' </summary>
    Public Structure PatternSet
        Public ForeColor As System.Drawing.Color
        Public BackColor As System.Drawing.Color
        Public MainCount As Integer
        Public TopCount As Integer
        Public BottomCount As Integer
        Public TopPatterns() As Integer
        Public BottomPatterns() As Integer
        Public MainPatterns() As Integer
    End Structure

    Public Structure ReportData
        Public BinData As PatternCatalog.BinCollection
        Public Total As Double
        Public Items() As CategoryModels.DensityPoint
        Public Title As String
        Public Subtitle As String
        Public Minimum As Double
        Public Points() As CategoryModels.DensityPoint
        Public Maximum As Double
        Public Mean As Double
        Public Curve As PatternCatalog.Curve
    End Structure

    Public Structure SegmentGroup
        Public Count2 As Integer
        Public Segments() As ScatterPlots.GradientRow
    End Structure

    ''' <summary>
    ''' End is bracketed because it is a Visual Basic keyword; Step in PlotOptions is bracketed for
    ''' the same reason.
    ''' </summary>
    Public Structure Curve
        Public Xs As Double()
        Public Ys As Double()
        Public Start As Integer
        Public [End] As Integer
        Public Tension As Double
        Public Knots As Double()
        Public Weights As Double()
    End Structure

    Public Structure SymbolSet
        Public MainCount As Integer
        Public TopCount As Integer
        Public BottomCount As Integer
        Public TopSymbols() As ScatterPlots.SymbolStructure
        Public BottomSymbols() As ScatterPlots.SymbolStructure
        Public MainSymbols() As ScatterPlots.SymbolStructure
    End Structure

    ''' <summary>
    ''' A plain three-field size. A new instance is all zeros.
    ''' </summary>
    Public Structure Dimensions
        Public Width As Integer
        Public Height As Integer
        Public Depth As Integer
    End Structure

End Module
End Namespace
