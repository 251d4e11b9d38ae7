Namespace Reporting
Partial Module ReportTypes

    ''' <summary>
    ''' One slot of a table that SpecParser.EnsureTableAllocated sizes; no caller reads or writes a
    ''' member of a slot.
    ''' </summary>
    Public Class ArraySlot
    End Class

    ''' <summary>
    ''' Axis and title texts handed to the plot builders.
    ''' </summary>
    Public Structure AxisSettingsType
        Public AxisLabel As String
        Public BlankLine As String
        Public Cr As String
        Public CrLf As String
        Public GroupLabel As String
        Public GroupVName As String
        Public PlotTitle As String
        Public SecondaryLabel As String
        Public SheetName As String
        Public SizeLabel As String
        Public VariableLabel As String
        Public X As String
        Public XAxisTitle As String
        Public XLab As String
        Public XLabel As String
        Public XName As String
        Public XVarName As String
        Public Y As String
        Public YAxisTitle As String
        Public YLab As String
        Public YLabel As String
        Public YName As String
    End Structure

    ''' <summary>
    ''' Break (grouping) settings of a table: how many break and Y variables there are, the
    ''' frequency variable and how labels are shown.
    ''' </summary>
    <Serializable()> Public Structure BreakParmType : Implements ICloneable
        Public Freq As DataTypes.ValueType
        Public MaxBreaks As Integer
        Public NumBreaks As Integer
        Public NumBreakVars As Integer
        Public NumVars As Integer
        Public NumYVars As Integer
        Public ValueLabels As Integer
        Public VariableNames As Integer

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As BreakParmType = Me
            copy.Freq = CType(Freq.Clone(), DataTypes.ValueType)
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' Font of a run of report text. Bold, Italics and Underline are VB flags: -1 on, 0 off.
    ''' </summary>
    Public Structure CellFont
        Public Bold As Integer
        Public FontName As String
        Public Italics As Integer
        Public Size As Single
        Public Underline As Integer
    End Structure

    ''' <summary>
    ''' Style of a run of report text: its font, its colours and, for numbers, how they are printed
    ''' (NumberType 2 prints them as Single).
    ''' </summary>
    Public Structure CellKind
        Public Font As CellFont
        Public ForeColor As Color
        Public inFont As CellFont
        Public mainText As Color
        Public NumberType As Integer
        Public TextColor As Color
    End Structure

    ''' <summary>
    ''' One control of a procedure's settings panel, as read from the layout file by
    ''' ButtonMetrics and edited on the panel. Values holds the control's current value(s), indexes 0
    ''' to ValueCount; they are Variants, text or numbers as the control gives them. The analyses read
    ''' the same values under several names (ParagraphValues, OptionVal, Opts, ...), so each of those names
    ''' returns Values itself; likewise ControlTypes returns Kinds.
    ''' </summary>
    Public Structure CellRecord
        Public ActionCount As Integer
        Public Allow_A_Space As Integer
        Public Alpha As Integer
        Public BlankSpces As Integer
        Public Book As Integer
        Public ButtonCaption As String
        Public ButtonName As String
        Public Caption As String
        Public chartsubtype As Integer
        Public CheckBoxIndex As Integer
        Public ColorCode As Integer
        Public ColorNumber As Integer
        Public Colum As Integer
        Public Columns As Integer
        Public Connect_With_START_BUTTON As Integer
        Public ControlCount As Integer
        Public ControlKind As Integer
        Public Count As Integer
        Public CurrentState As Integer
        Public Cw As Integer
        Public Decimals As Integer
        Public DecLen As Integer
        Public Defaults() As Object
        Public DependentCount As Integer
        Public Description As String
        Public DisabledFlag As Integer
        Public Displayed As Integer
        Public DisplayText As String
        Public Enabled As Integer
        Public EnabledState As Integer
        Public Extra1 As Integer
        Public Extra2 As Integer
        Public FieldCount As Integer
        Public FieldType As Integer
        Public ForestSubType As Integer
        Public Format As Integer
        Public Graphic As Integer
        Public GroupCount As Integer
        Public GroupList As Integer
        Public GroupMembers() As Integer
        Public Hidden As Integer
        Public Index As Integer
        Public intensity As Integer
        Public IntValue As Integer
        Public IsGroup As Boolean
        Public ItemCount As Integer
        Public ItemIndex As Integer
        Public ItemSubType As Integer
        Public Key As String
        Public Keyword As String
        Public Kind As Integer
        Public KindCount As Integer
        Public Kinds() As Integer
        Public ListCount As Integer
        Public ListIndex As Integer
        Public Locked As Integer
        Public Marker As String
        Public MaxLength As Integer
        Public MaxValue As Integer
        Public MinValue As Integer
        Public Mode As Integer
        Public MultiSubType As Integer
        Public NoInt As Integer
        Public Number As Integer
        Public PageIndex As Integer
        Public Param1 As Integer
        Public Param2 As Integer
        Public Param3 As Integer
        Public Param4 As Integer
        Public ParentField As Integer
        Public PlotIndex As Integer
        Public PlotSubType As Integer
        Public Position As Integer
        Public PosX As Integer
        Public PosY As Integer
        Public Precision As Integer
        Public ProbPlotType As Integer
        Public RadiusPct As Integer
        Public ReadOnly_Flag As Integer
        Public RefCapacity As Integer
        Public RefCount As Integer
        Public Refs() As SeriesPoint
        Public ReportWidth As Integer
        Public ResponseNextToVarNum As Integer
        Public ResponseType As Integer
        Public Rows As Integer
        Public SelectedIndex As Integer
        Public Selection As Integer
        Public Series() As SeriesGroup
        Public SeriesCount As Integer
        Public Setting1 As Integer
        Public Setting2 As Integer
        Public Setting3 As Integer
        Public ShowAlpha As Integer
        Public ShowNoInt As Integer
        Public ShowRadiusPct As Integer
        Public Size As Integer
        Public SortOffset As Integer
        Public State As Integer
        Public StateCount As Integer
        Public States() As SeriesGroup
        Public StatusColor As Integer
        Public Stored As Integer
        Public SubType As Integer
        Public TabOrder As Integer
        Public Type As Integer
        Public TypeCode As Integer
        Public ValueCount As Integer
        Public Values() As Object
        Public Variable_Watermark As String
        Public Visible As Integer
        Public YVars As Integer

        Public ReadOnly Property Arg As Object()
            Get
                Return Values
            End Get
        End Property
        Public ReadOnly Property Arguments As Object()
            Get
                Return Values
            End Get
        End Property
        Public ReadOnly Property ControlTypes As Integer()
            Get
                Return Kinds
            End Get
        End Property
        Public ReadOnly Property Data As Object()
            Get
                Return Values
            End Get
        End Property
        Public ReadOnly Property Entries As Object()
            Get
                Return Values
            End Get
        End Property
        Public ReadOnly Property InitValues As Object()
            Get
                Return Values
            End Get
        End Property
        Public ReadOnly Property Items As Object()
            Get
                Return Values
            End Get
        End Property
        Public ReadOnly Property Labels As Object()
            Get
                Return Values
            End Get
        End Property
        Public ReadOnly Property OptionVal As Object()
            Get
                Return Values
            End Get
        End Property
        Public ReadOnly Property Opts As Object()
            Get
                Return Values
            End Get
        End Property
        Public ReadOnly Property ParagraphValues As Object()
            Get
                Return Values
            End Get
        End Property
        Public ReadOnly Property ParmString As Object()
            Get
                Return Values
            End Get
        End Property
        Public ReadOnly Property pDataValue As Object()
            Get
                Return Values
            End Get
        End Property
        Public ReadOnly Property stvalue As Object()
            Get
                Return Values
            End Get
        End Property
        Public ReadOnly Property V As Object()
            Get
                Return Values
            End Get
        End Property
        Public ReadOnly Property Val As Object()
            Get
                Return Values
            End Get
        End Property
        Public ReadOnly Property Vals As Object()
            Get
                Return Values
            End Get
        End Property
        Public ReadOnly Property value As Object()
            Get
                Return Values
            End Get
        End Property
        Public ReadOnly Property VarValue As Object()
            Get
                Return Values
            End Get
        End Property

        ' A plot control's sub type, symbol size, alpha and no-intercept settings, read under
        ' other names by some reports.
        Public ReadOnly Property PlotType As Integer
            Get
                Return PlotSubType
            End Get
        End Property
        Public ReadOnly Property PlotST As Integer
            Get
                Return PlotSubType
            End Get
        End Property
        Public ReadOnly Property PlotShowSampleSize As Integer
            Get
                Return ShowRadiusPct
            End Get
        End Property
        Public ReadOnly Property ShowRadius As Integer
            Get
                Return ShowRadiusPct
            End Get
        End Property
        Public ReadOnly Property ShowRadPct As Integer
            Get
                Return ShowRadiusPct
            End Get
        End Property
        Public ReadOnly Property PlotShowAlpha As Integer
            Get
                Return ShowAlpha
            End Get
        End Property
        Public ReadOnly Property PlotShowNoIntercept As Integer
            Get
                Return ShowNoInt
            End Get
        End Property
        ' The panel builds its controls from the fields the layout line sets (ButtonMetrics.DispatchRecord):
        ' the type, the tab, the top, the left edge and label width, the height, the width and the place
        ' in the tab.
        Public ReadOnly Property ControlType As Integer
            Get
                Return TypeCode
            End Get
        End Property
        Public ReadOnly Property ObjectType As Integer
            Get
                Return TypeCode
            End Get
        End Property
        Public ReadOnly Property ItemType As Integer
            Get
                Return TypeCode
            End Get
        End Property
        ''' <summary>The control's place in its tab, which orders the tab stops.</summary>
        Public ReadOnly Property YLocation As Integer
            Get
                Return Index
            End Get
        End Property
        Public ReadOnly Property TabNumber As Integer
            Get
                Return Rows
            End Get
        End Property
        Public ReadOnly Property Column As Integer
            Get
                Return Columns
            End Get
        End Property
        Public ReadOnly Property Top As Integer
            Get
                Return MinValue
            End Get
        End Property
        Public ReadOnly Property TopOffset As Integer
            Get
                Return MaxValue
            End Get
        End Property
        Public ReadOnly Property Left As Integer
            Get
                Return Decimals
            End Get
        End Property
        Public ReadOnly Property Width As Integer
            Get
                Return PosX
            End Get
        End Property
        ' The panel lays a tab out again (PanelFrm.ArrangeControls) and marks the tab of a field that is
        ' hidden or shown (SeriesBuilder) under these names: the tab, the top, the place in the tab and
        ' the size the layout measured the field with.
        Public ReadOnly Property PanelNum As Integer
            Get
                Return Rows
            End Get
        End Property
        Public ReadOnly Property PanelIndex As Integer
            Get
                Return Rows
            End Get
        End Property
        Public ReadOnly Property VarTop As Integer
            Get
                Return Columns
            End Get
        End Property
        Public ReadOnly Property SortOrder As Integer
            Get
                Return Index
            End Get
        End Property
        Public ReadOnly Property MeasuredSize As Integer
            Get
                Return Decimals
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Symbol colour entry of a sample plot legend; no caller reads or writes a member.
    ''' </summary>
    Public Class ColorType
    End Class

    ''' <summary>
    ''' One observation row of a regression or summary table: response, exposure, frequency and
    ''' weight, the design values X and the fitted and residual values.
    ''' </summary>
    Public Structure DataRow
        Public AvgY As Double
        Public ClassValueNotFound As Integer
        Public Cp() As Integer
        Public DecPlaces() As Integer
        Public DeletedRowFlag As Integer
        Public DevR As Double
        Public Flags() As Integer
        Public Fr As Double
        Public Freq As Integer
        Public Hold As Object
        Public LnGYplus1 As Double
        Public LnT As Double
        Public Nij As Double
        Public ny As Double
        Public Offset As Double
        Public Res As Double
        Public Resw As Double
        Public Row As Integer
        Public RowNo As Integer
        Public RowNumber As Integer
        Public Sum As Double
        Public Syn As Double
        Public T As Double
        Public T0 As Integer
        Public Var() As Integer
        Public VarNum As Integer
        Public W As Double
        Public X() As Double
        Public X1() As Double
        Public XExp As Double
        Public XM() As Double
        Public Y As Double
        Public Ybar As Double
        Public Yn0 As Integer
    End Structure

    ''' <summary>
    ''' Number formats of a report's columns, each built by GetFormat from a decimals setting.
    ''' </summary>
    Public Structure DecimalFormatType
        Public Alpha As String
        Public AlphaTitle As String
        Public Beta As String
        Public ConfLevel As String
        Public COV As String
        Public Cusum As String
        Public DF As String
        Public Mean As String
        Public Predicted As String
        Public Prob As String
        Public Prop As String
        Public Rank As String
        Public Ratio As String
        Public Resid As String
        Public SD As String
        Public Tau As String
        Public TS As String
        Public ZValue As String

        ''' <summary>
        ''' Callers pass a spacing that is 0 at every call; it does not change the format.
        ''' </summary>
        Public Function GetFormat(ByVal setting As String, ByVal spacing As Integer) As String
            Return NumberFormatFor(setting)
        End Function
    End Structure

    ''' <summary>
    ''' Number formats of the appraisal ratio report, each built by GetFormat from a
    ''' decimals setting.
    ''' </summary>
    Public Structure DecimalFormatTypeAppraisalRatios
        Public AlphaTitle As String
        Public Corr As String
        Public PercentStats As String
        Public PRB As String
        Public PRD As String
        Public Price_App As String
        Public PVals As String
        Public RatioStats As String
        Public TestStats As String

        ''' <summary>
        ''' Same as DecimalFormatType.GetFormat; callers pass 0 as the second argument.
        ''' </summary>
        Public Function GetFormat(ByVal setting As String, ByVal decimalPlaces As Integer) As String
            Return NumberFormatFor(setting)
        End Function
    End Structure

    ''' <summary>
    ''' State of the step-by-step guide shown on a procedure panel: its steps, the step shown and the
    ''' colours used to highlight the current field.
    ''' </summary>
    Public Structure GuideSession
        Public ActiveMenuColor As Color
        Public BackColor As Color
        Public BaseColor As Color
        Public CurrentStep As Integer
        Public CurrentStepIndex As Integer
        Public FieldBackColor As Color
        Public HighlightColor As Color
        Public HighlightMode As Integer
        Public Initialized As Integer
        Public Mode As Integer
        Public PendingCount As Integer
        Public RichTextFieldFlag As Integer
        Public StepCount As Integer
        Public StepNumber As Integer
        Public Steps() As GuideStep
        Public ToolBarBackColor As Color
    End Structure

    ''' <summary>
    ''' One guide step: the panel field it points at.
    ''' </summary>
    Public Structure GuideStep
        Public ControlIndex As Integer
        Public FieldIndex As Integer
    End Structure

    ''' <summary>
    ''' Output state of one report: the title block (Ptt), the ruler for its title lines, the text
    ''' style (Bold, Italics and Underline are -1 on and 0 off) and the picture being placed.
    ''' </summary>
    <Serializable()> Public Structure HeType : Implements ICloneable
        Public AfterLF As Integer
        Public BeforeTab As Integer
        Public Bold As Integer
        Public Color As Color
        Public DisplayRatio As Double
        Public FirstSectionTitle As Integer
        Public FirstTopTitle As Integer
        Public Italics As Integer
        Public PictureHeight As Double
        Public PictureSizeFlag As Integer
        Public PictureWidth As Double
        Public Ptt As PageTitleType
        Public Size As Integer
        Public TitleRuler As RulerType
        Public Underline As Integer
        Public WmfName As String

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As HeType = Me
            copy.TitleRuler = CType(TitleRuler.Clone(), RulerType)
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' The four cell counts of a 2 x 2 table.
    ''' </summary>
    <Serializable()> Public Structure ModelSpec : Implements ICloneable
        Public CellA As Double
        Public CellB As Double
        Public CellC As Double
        Public CellD As Double

        Public Function Clone() As Object Implements ICloneable.Clone
            Return Me
        End Function
    End Structure

    ''' <summary>
    ''' Title block printed at the head of a report: a title and up to five lines, each in two
    ''' parts, each line bold when its flag is set.
    ''' </summary>
    <Serializable()> Public Structure PageTitleType : Implements ICloneable
        Public Bold1 As Boolean
        Public Bold2 As Boolean
        Public Bold3 As Boolean
        Public Bold4 As Boolean
        Public Bold5 As Boolean
        Public Line1a As String
        Public Line1b As String
        Public Line2a As String
        Public Line2b As String
        Public Line3a As String
        Public Line3b As String
        Public Line4a As String
        Public Line4b As String
        Public Line5a As String
        Public Line5b As String
        Public Title As String

        Public Function Clone() As Object Implements ICloneable.Clone
            Return Me
        End Function
    End Structure

    ''' <summary>
    ''' How a power and sample size chart builds its title: which rows and columns supply the
    ''' values, their formats and the texts placed between them.
    ''' </summary>
    Public Structure PassChartTitlesType
        Public ARatio As Integer
        Public Fmt As Integer
        Public IdBeta As Integer
        Public IdPower As Integer
        Public IdSkip As Integer
        Public KFlag As Integer
        Public KFmt As Integer
        Public Kjt As Integer
        Public KStr As String
        Public LeadFlag As Integer
        Public LeadStr As String
        Public MFlag As Integer
        Public Mjt As Integer
        Public MStr As String
        Public NumTails As Integer
        Public Pct() As Integer
        Public PctFlag As Integer
        Public S1 As String
        Public Special As Integer
        Public TailStr As String
        Public TestName As String
        Public WithFlag As Integer
    End Structure

    Public Structure PassChartType
        Public Interactive As Integer
        Public PowerDisplay As Integer
    End Structure

    Public Structure PassPlotType
        Public NP As Integer
        Public PowerDisplay As Integer
        Public PowerId As Integer
    End Structure

    Public Structure PlotState
        Public LastRow As String
    End Structure

    ''' <summary>
    ''' One page of the procedure settings report: its title and, from index 1 to NumSettings, each
    ''' setting's label, value, control type and control index.
    ''' </summary>
    Public Structure ProcSettingsPageType
        Public ControlIndex() As Integer
        Public Label() As String
        Public NumSettings As Integer
        Public Title As String
        Public Type() As Integer
        Public Value() As String
    End Structure

    Public Structure ProcSettingsReportType
        Public Page() As ProcSettingsPageType
        Public NumPages As Integer
    End Structure

    ''' <summary>
    ''' Tab stops of a report paragraph: positions TB and tab styles Style, indexes 0 to NumItems.
    ''' </summary>
    <Serializable()> Public Structure RulerType : Implements ICloneable
        Public NumItems As Integer
        Public Style() As Integer
        Public TB() As Single

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As RulerType = Me
            If Style IsNot Nothing Then copy.Style = CType(Style.Clone(), Integer())
            If TB IsNot Nothing Then copy.TB = CType(TB.Clone(), Single())
            Return copy
        End Function
    End Structure

    Public Structure ScatPlotInType
        Public hdecimals As Integer
        Public PictureSizeFlag As Integer
        Public vdecimals As Integer
    End Structure

    ''' <summary>
    ''' Settings of a scatter plot a report asks for: its rows and groups, which extras are shown
    ''' and the range of the plotted values.
    ''' </summary>
    Public Structure ScatPlotMakeType
        Public ConnectPoints As Integer
        Public GrandMax As Double
        Public GrandMin As Double
        Public GroupsActive As Integer
        Public HortAxisTextType As Integer
        Public HortAxisType As Integer
        Public NumGroups As Integer
        Public NumRows As Integer
        Public RadiusActive As Integer
        Public ResidLine As Integer
        Public RowLabelsActive As Integer
        Public Title2 As String
        Public TrendLine As Integer
        Public VDecimalActive As Integer
        Public VdecimalValue As Integer
        Public VertAxisScaling As Integer
        Public XVarNo As Integer
        Public YVarNo As Integer
    End Structure

    ''' <summary>
    ''' Labels and values of one group section of a report. The value arrays hold the grouping
    ''' variable's values, text or numbers.
    ''' </summary>
    ''' <summary>
    ''' One group of the rose report: its name (Labels, from index 1) and the number of its group
    ''' variable (VNum), which the tables and the rose plots read under the names below.
    ''' </summary>
    Public Structure SectionInfo
        Public Labels() As Object
        Public VNum() As Integer
        Public ReadOnly Property CGLabel As Object()
            Get
                Return Labels
            End Get
        End Property
        Public ReadOnly Property GroupValue As Object()
            Get
                Return Labels
            End Get
        End Property
        Public ReadOnly Property GrpString As Object()
            Get
                Return Labels
            End Get
        End Property
        Public ReadOnly Property Items As Object()
            Get
                Return Labels
            End Get
        End Property
        Public ReadOnly Property LevelValues As Object()
            Get
                Return Labels
            End Get
        End Property
        Public ReadOnly Property V As Object()
            Get
                Return Labels
            End Get
        End Property
        Public ReadOnly Property Values As Object()
            Get
                Return Labels
            End Get
        End Property
        Public ReadOnly Property VarName As Object()
            Get
                Return Labels
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' One entry of a report's section list, added by ReportPrinter.AddSectionEntry.
    ''' </summary>
    Public Structure SectionListType
        Public Id As Integer
        Public SectionId As Integer
    End Structure

    ''' <summary>
    ''' The controls one panel control switches: Points from index 1 to Count.
    ''' </summary>
    Public Structure SeriesGroup
        Public Count As Integer
        Public Points() As SeriesPoint
    End Structure

    Public Structure SeriesPoint
        Public Index As Integer
        Public State As Integer
    End Structure

    ''' <summary>
    ''' Caption text of a panel control with its display settings; TextColor indexes
    ''' ReportSettings.TextColors.
    ''' </summary>
    Public Structure TextBuffer
        Public Mode As Integer
        Public Offset As Integer
        Public Text As String

        ' The panel reads the caption, the bold flag (-1) and the colour index that
        ' SeriesBuilder.ParseHeaderInfo sets as Text, Mode and Offset.
        Public ReadOnly Property Caption As String
            Get
                Return Text
            End Get
        End Property
        Public ReadOnly Property Variable_Caption As String
            Get
                Return Text
            End Get
        End Property
        Public ReadOnly Property Bold As Integer
            Get
                Return Mode
            End Get
        End Property
        Public ReadOnly Property BoldFlag As Integer
            Get
                Return Mode
            End Get
        End Property
        Public ReadOnly Property TextColor As Integer
            Get
                Return Offset
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' A decimals setting such as "3" gives the format "0.000", and 0 or less gives "0". Text that
    ''' is not a number is taken to be a format already.
    ''' </summary>
    Friend Function NumberFormatFor(ByVal setting As String) As String
        If Not IsNumeric(setting) Then Return setting
        Dim decimals As Integer = CInt(setting)
        If decimals <= 0 Then Return "0"
        Return "0." & New String("0"c, decimals)
    End Function

End Module
End Namespace
