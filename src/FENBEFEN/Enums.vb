Namespace FENBEFEN
''' <summary>
''' Named codes of the program. A module, so files that import FENBEFEN or FENBEFEN.Enums can
''' name them without the prefix.
''' </summary>
Partial Public Module Enums

    ''' <summary>
    ''' Kind of each dialog control. Each value is the number its name ends with, the code that the
    ''' layout records store.
    ''' </summary>
    Public Enum _ButtonType
        TextBoxVarsMultiLine_0 = 0
        List_1 = 1
        CheckBox_2 = 2
        TextBox_3 = 3
        Combo_4 = 4
        TextBoxSingleVar_5 = 5
        Label_6 = 6
        Spin_7 = 7
        OldTextBoxPlotStyles_8 = 8
        OldTextBoxPlotStyles_9 = 9
        OldTextBoxPlotStyles_10 = 10
        OldTextBoxPlotStyles_11 = 11
        OldTextBoxPlotStyles_12 = 12
        TextBoxSingleVar_13 = 13
        CheckBoxPicButton_14 = 14
        TextBox_15 = 15
        PicBoxSymbols_16 = 16
        ButtonTickRef_17 = 17
        PicBoxAxis_18 = 18
        PicBoxTickGrid_19 = 19
        PicBoxSingleColor_20 = 20
        CheckBoxPicButton_21 = 21
        OldButtonSaveStyle_22 = 22
        PicBoxLines_23 = 23
        ButtonTools_24 = 24
        RadioButton_25 = 25
        SubHeadingPanel_26 = 26
        LabelTitle_27 = 27
        VertSpacer_28 = 28
        CheckBoxButton_29 = 29
        TextBoxVarsMultiLine_30 = 30
        TextBoxSingleVar_31 = 31
        TextBoxDataBaseName_32 = 32
        TextBoxScroll_33 = 33
        PicBoxSingleColorNoButton_34 = 34
        PicBoxLines_35 = 35
        HeadingPanel_36 = 36
        OldShape_37 = 37
        CheckBoxPicBoxButton_38 = 38
        PicBoxButton_Blend_39 = 39
        List_40 = 40
        Combo_41 = 41
        List_42 = 42
        ComboVarSel_43 = 43
        ComboVarSel_44 = 44
        Combo_45 = 45
        ButtonScatterPlot_46 = 46
        ButtonHistogram_47 = 47
        ButtonSpreadSheet_48 = 48
        TextBoxSingleVarOutput_49 = 49
        ButtonScatterPlotGS_50 = 50
        Line_51 = 51
        ButtonScatterPlot3D_52 = 52
        ButtonSurfacePlot3D_53 = 53
        ButtonScatterPlotError_54 = 54
        Button3DBarChart1_56 = 56
        Button3DBarChart2_57 = 57
        ButtonDemingRegPlot_58 = 58
        ButtonBlandAltman_59 = 59
        ButtonProbPlot_60 = 60
        ButtonBoxPlot1_61 = 61
        ButtonBoxPlot2_62 = 62
        ButtonDensityPlot1_63 = 63
        ButtonDensityPlot2_64 = 64
        ButtonDotPlot1_65 = 65
        ButtonDotPlot2_66 = 66
        ButtonErrorBarPlot1_67 = 67
        ButtonErrorBarPlot2_68 = 68
        ButtonPercentilePlot1_69 = 69
        ButtonPercentilePlot2_70 = 70
        ButtonBarChart1_71 = 71
        ButtonBarChart2_72 = 72
        ButtonParetoChart_73 = 73
        ButtonGrpSeq_74 = 74
        ButtonDblDendro_75 = 75
        ButtonPieChart_77 = 77
        ButtonContourPlot_78 = 78
        ButtonLinePlot_79 = 79
        ButtonRosePlot_80 = 80
        ButtonHistogram1_81 = 81
        ButtonHistogram2_82 = 82
        ButtonDendrogram_83 = 83
        ButtonForestPlot_84 = 84
        ButtonQCPlot_85 = 85
        ButtonMosaicPlot_86 = 86
        ButtonCFPlot_94 = 94
        ButtonComboPlot1_95 = 95
        ButtonComboPlot2_96 = 96
        ButtonAction_97 = 97
        DateTimeBox_98 = 98
        TextBoxVarsMultiLineOutput_99 = 99
        SolveForList_100 = 100
        Spreadsheet_101 = 101
        CheckedListBox_102 = 102
        ButtonErrorBarMeansPlot1_103 = 103
        ButtonErrorBarMeansPlot2_104 = 104
        ButtonErrorBarDiffsPlot1_105 = 105
        ButtonErrorBarDiffsPlot2_106 = 106
        ButtonErrorBarDiffsPlot2G1_107 = 107
    End Enum

    Public Enum _AlternativeHypo
        NotEqual = 0
        LessThan = 1
        GreaterThan = 2
    End Enum

    Public Enum _BarOrDot
        Bar = 0
        Dot = 1
    End Enum

    ''' <summary>
    ''' The 0 and 1 the plot settings store for off and on.
    ''' </summary>
    Public Enum _BooleanType
        FalseBoolean = 0
        TrueBoolean = 1
    End Enum

    Public Enum _ContourSubType
        Plot = 0
        RSRegression = 1
    End Enum

    ''' <summary>
    ''' A data type code as CellWriter.GetDataTypeCode returns it; the code is handed on unchanged.
    ''' </summary>
    Public Enum _DataType
        Unknown = 0
    End Enum

    ''' <summary>
    ''' Model variables store 1 for a numeric (fixed) variable, 2 for a class variable and 4 for the
    ''' frequency variable.
    ''' </summary>
    Public Enum _FixedType
        YesFixed = 1
    End Enum

    ''' <summary>
    ''' The chart window or analysis a result is drawn for.
    ''' </summary>
    Public Enum _FormType
        Anova = 1
        ANOVA_Summarized = 2
        ANOVABlocking = 3
        BAPlotFrm = 4
        BarChart3DFrm1 = 5
        BarChart3DFrm2 = 6
        BarChartFrm1 = 7
        BarChartFrm2 = 8
        BestSubsetsLogisticRegression = 9
        BoxPlot = 10
        BoxPlotFrm1 = 11
        BoxPlotFrm2 = 12
        BoxPlotMulti = 13
        BoxPlotMultiple = 14
        BoxPlotOneWay = 15
        BoxPlotSingle = 16
        BoxPlotSpread = 17
        BoxPlotTwoWay = 18
        CFPlotFrm = 19
        ComboFrm1 = 20
        ComboFrm2 = 21
        ConditionalLogisticsRegTTEQ = 22
        CrossOver = 23
        DemingRegPlotFrm = 24
        DensityPlotFrm1 = 25
        DensityPlotFrm2 = 26
        DotPlotFrm1 = 27
        DotPlotFrm2 = 28
        ErrorBarFrm1 = 29
        ErrorBarFrm2 = 30
        ForestPlotFrm = 31
        GRS = 32
        GrpSeqFrm = 33
        HistogramFrm = 34
        HistogramFrm1 = 35
        HistogramFrm2 = 36
        LatinSquare = 37
        LogisticRegression = 38
        MosaicPlotFrm = 39
        NCCurve = 40
        OneWayANOVA = 41
        OneWayBayesian = 42
        OneWayCovariance = 43
        OneWayDunnett = 44
        OutlierTests = 45
        ParetoFrm = 46
        PercentileFrm1 = 47
        PercentileFrm2 = 48
        ProbPlotFrm = 49
        Prop2Inference = 50
        RosePlotFrm = 51
        ScatPlotFrm1 = 52
        SimultaneousOutlierTest = 53
        StepwiseLogisticRegression = 54
        TukeyHSDMultComp = 55
        TwoProportionsCorrelated = 56
        TwoWayANOVA = 57
        ttest1SampleBayesian = 58
    End Enum

    Public Enum _ForestSubType
        Means = 0
        HazardRatios = 1
        PropsOR = 2
        PropsRR = 3
        PropsRD = 4
    End Enum

    ''' <summary>
    ''' Shape of a pie slice marker, on the codes of plot symbols (-999 text, 0 circle, 7 star); 8 a
    ''' small pie.
    ''' </summary>
    Public Enum _GeomType
        CenterText = -999
        Circle = 0
        Star = 7
        Pie = 8
    End Enum

    ''' <summary>
    ''' How a chart window was opened. The procedure panel stores 1 when it opens one.
    ''' </summary>
    Public Enum _GraphicsInitType
        Page2Init = 2
        PanelFrmNoData = 3
    End Enum

    ''' <summary>
    ''' Decision at one stage of a group sequential design; Continu is the default of a new stage.
    ''' </summary>
    Public Enum _GSAction
        Continu = 0
        CrossedLowerEff = 1
        CrossedUpperEff = 2
        AcceptLastStage = 3
    End Enum

    Public Enum _HistoPlotSubType
        Regular = 0
    End Enum

    ''' <summary>
    ''' Data layout chosen in the dialog list; the list index is stored as the value.
    ''' </summary>
    Public Enum _InputType
        RespColGrpCol = 0
        TwoCols = 1
        Categorical = 2
        Numeric = 3
        binned = 4
    End Enum

    ''' <summary>
    ''' How a column is read: as numbers, as text, as either, or as dates.
    ''' </summary>
    Public Enum _InternalType
        Numeric = 0
        Text = 1
        TextOrNumeric = 2
        [Date] = 3
    End Enum

    ''' <summary>
    ''' Where a table part goes; the dialog list index is stored as the value.
    ''' </summary>
    Public Enum _ItemLoc
        Auto = 0
        Row = 1
        Column = 2
        SubRow = 3
        Table = 4
        NotUsed = 5
    End Enum

    ''' <summary>
    ''' Position code of a data label. Box plots store 4 unless the user picks another.
    ''' </summary>
    Public Enum _LabelPositionScatter
        BoxPlotDefault = 4
    End Enum

    Public Enum _LineDirection
        Horizontal = 0
        Vertical = 1
        Diagonal = 2
    End Enum

    Public Enum _LineStartType
        Edge = 0
    End Enum

    ''' <summary>
    ''' Direction in which pie slices follow each other: Negative (the unset 0) clockwise.
    ''' </summary>
    Public Enum _NegPosType
        Negative = 0
    End Enum

    ''' <summary>
    ''' Where a plot object takes its format from. A box plot with more than one factor passes 2
    ''' (Group), with one factor 0 (SingleBase).
    ''' </summary>
    Public Enum _ObjectFormatSource
        SingleBase = 0
        Axis = 1
        Group = 2
    End Enum

    Public Enum _ObjectNumType
        One = 0
        Group = 1
    End Enum

    ''' <summary>
    ''' Orientation of a chart as PD.Orientation stores it: 0 groups along the horizontal axis, 1
    ''' along the vertical axis.
    ''' </summary>
    Public Enum _OrientationType
        NS = 0
        EW = 1
    End Enum

    ''' <summary>
    ''' Top nodes of the procedure tree. The numbers are the node tags: 0 is a search, and 1 to 3
    ''' match the children of the outline.
    ''' </summary>
    Public Enum _OutLineTop
        Search = 0
        Analysis = 1
        Graphics = 2
        Tools = 3
        Favorites = 4
        Recent = 5
        AllProcs = 6
    End Enum

    Public Enum _PlotSubType
        OneGroup = 0
        ManyGroups = 1
        OneGroupConnected = 2
        ManyGroupsConnected = 3
        OneGroupTrendLine = 4
        ManyGroupsTrendLine = 5
        ManyGroupsTrendLineNoLegend = 6
        CurveFitManyGroups = 7
        DiagonalLine = 8
        FromProcedure = 9
        ItemResponse = 10
        L_Abbe = 11
        LagPlot = 12
        MichaelisMenten = 13
        NonDetects = 14
        PCA = 15
        Radial = 16
        ReferencePlot = 17
        ReferencePlotNoCILines = 18
        ResidvsRow = 19
        ResidvsX = 20
        ResidvsXwLoess = 21
        ResidvsXwMdlwLoess = 22
        AbsResidvsX = 23
        RStudentvsX = 24
        BoxCoxLambda = 25
        RidgeReg = 26
        SerialCorr = 27
        VIF = 28
        WithDataLabels = 29
    End Enum

    Public Enum _ProbPlotSubType
        FromProcedure = 0
        ManyGroups = 1
    End Enum

    ''' <summary>
    ''' How the data of a box or error bar chart are given: 0 the values themselves. The procedure
    ''' panel stores 4 for summary input, 5 for means and 6 and 7 for the two kinds of differences:
    ''' one value of each group with its own limits (by YErrorInputType), the high-low input the
    ''' box plot draws from those rows alone.
    ''' </summary>
    Public Enum _ProcDataInputType
        HiLoBoxY = 4
        HiLoBoxX = 5
        HiLoBaseBoxY = 6
        HiLoBaseBoxX = 7
        Summary = 4
        MeansPlot = 5
        DiffsPlot = 6
        DiffsPlot1 = 7
        SpeedOfSound = 8
        SpeedOfSoundUS = 9
        SpeedOfSoundError = 10
        SpeedOfSoundGWLSD = 11
    End Enum

    Public Enum _PtileSegType
        None = 0
        Rectangle = 1
        TriangleUp = 2
        TriangleDown = 3
        TrapezoidUp = 4
        TrapezoidDown = 5
        Diamond = 6
    End Enum

    Public Enum _RatioType
        Ratios = 0
        OneAppOneSale = 1
        SumAppSumSale = 2
    End Enum

    Public Enum _TableContents
        NotSet = 0
        Data = 1
        Stats = 2
        DataAndStats = 3
        G1 = 4
        G2 = 5
        [Error] = 6
        ErrorG1G2Table = 7
        ErrorNoRow = 8
    End Enum

    Public Enum _ToolButton
        ChiSquare = 0
        OddsRatio = 1
        Survival = 2
        SDMeans = 3
        StdDev = 4
    End Enum

    ''' <summary>
    ''' How error bar sizes are given: 0 none, 1 a delta either side (the standard error), 2 the
    ''' lower and upper bounds (the confidence limits). The two sets of names are read from the
    ''' same setting, so each name of the second set has the value of its match in the first.
    ''' </summary>
    Public Enum _UserErrorInputType
        None = 0
        Delta = 1
        Bounds = 2
        NoError = 0
        ConstantError = 1
        AbsoluteError = 2
    End Enum

    ''' <summary>
    ''' Where a pie slice takes its size or offset from: 0 (unset) its own group entry,
    ''' ConstantByGroup the entry of group 0 for every slice.
    ''' </summary>
    Public Enum _ValueType
        ConstantByGroup = 1
    End Enum

    ''' <summary>
    ''' Procedure numbers (ProcIdNum) under the names the panel and layout code test them by.
    ''' </summary>
    Public Enum ReportKind
        q1 = 157
        q4 = 158
        q5 = 159
        q10a = 160
        q19 = 161
        q21 = 162
        c1_a = 164
        P164_CrossTab = 164
        c3 = 166
        P166_FreqTables = 166
        y11 = 171
        x1 = 201
        x2 = 202
        x3 = 203
        y1 = 332
        y2 = 335
        y3 = 336
        y4 = 337
        y5 = 338
        d1 = 339
        e1 = 349
        f1 = 350
        f2 = 351
        q7 = 373
        q17 = 381
        q11 = 383
        q11b = 384
        q13 = 386
        q16 = 389
        q19b = 390
        z7 = 393
        P400_TwoMeansGS = 400
        c4_a = 401
        One_Variance = 401
        P401_TwoMeansGSa = 401
        q21b = 421
        q21c = 422
        q21d = 423
        q9 = 427
        q9r = 429
        q10 = 430
    End Enum

    ''' <summary>
    ''' How control chart subgroups are formed; 0 runs them from changes in the subgroup column.
    ''' </summary>
    Public Enum SubgroupBy
        Automatic = 0
    End Enum

    ''' <summary>
    ''' One segment of a percentile plot: whether it is drawn, its share of the plot's width and its
    ''' shape, its upper percentile, the percentile of the next drawn segment below it, the
    ''' quantiles of both per group and its fill.
    ''' </summary>
    <Serializable()> Friend Structure PTileSegmentStructure
        Dim Active As Integer
        Dim FillGroups As Reporting.ScatterPlots.FillGroupsStructure
        Dim LowerBoundary As Double
        Dim LowerQ() As Double
        Dim PercentWidth As Integer
        Dim Shape As _PtileSegType
        Dim UpperBoundary As Double
        Dim UpperQ() As Double
    End Structure

End Module
End Namespace
