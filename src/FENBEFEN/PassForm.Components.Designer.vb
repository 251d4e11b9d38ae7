Namespace FENBEFEN
Partial Public NotInheritable Class PassForm
    Inherits System.Windows.Forms.Form

    ' Controls the code uses and no other part of the class declares.
    Friend WithEvents CloseButton As RENLEVO1.ButtonOrange
    Friend WithEvents ContentPanel As RENLEVO1.PanelNC
    Friend WithEvents ExportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LinkLabel As RENLEVO1.LabelNC
    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents MenuWindowSubItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PagesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrintButton As RENLEVO1.ButtonOrange
    Friend WithEvents SaveButton As RENLEVO1.ButtonOrange
    Friend WithEvents SidePanel As RENLEVO1.PanelNC
    Friend WithEvents ButtonFiller As RENLEVO1.ButtonOrange
    Friend WithEvents CboNavigateCats As RENLEVO1.ComboBoxNC
    Friend WithEvents ContactButton1 As RENLEVO1.ButtonOrange
    Friend WithEvents ContactButton2 As RENLEVO1.ButtonOrange
    Friend WithEvents ContactButton3 As RENLEVO1.ButtonOrange
    Friend WithEvents ContactMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContactMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContactMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FilterLbl As RENLEVO1.LabelNC
    Friend WithEvents GuideButton1 As RENLEVO1.ButtonOrange
    Friend WithEvents GuideButton2 As RENLEVO1.ButtonOrange
    Friend WithEvents GuideMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GuideMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListPanel As RENLEVO1.PanelNC
    Friend WithEvents MainButtonStrip As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents MainTopPnl As RENLEVO1.PanelNC
    Friend WithEvents PASSHelpLinkLbl As RENLEVO1.LabelNC
    Friend WithEvents PrimaryFocusControl As RENLEVO1.PanelNC
    Friend WithEvents ProcKeyword As RENLEVO1.ComboBoxNC
    Friend WithEvents SecondaryFocusControl As RENLEVO1.PanelNC
    Friend WithEvents SourceMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TV1 As System.Windows.Forms.TreeView
    Friend WithEvents btnCategories As RENLEVO1.ButtonOrange
    Friend WithEvents btnFavorites As RENLEVO1.ButtonOrange
    Friend WithEvents btnTextSearch As RENLEVO1.ButtonOrange
    Friend WithEvents cmdBack As RENLEVO1.ButtonOrange
    Friend WithEvents cmdCurrents As RENLEVO1.ButtonOrange
    Friend WithEvents cmdFwd As RENLEVO1.ButtonOrange
    Friend WithEvents AboutButton As RENLEVO1.ButtonOrange
    Friend WithEvents ActionButton As RENLEVO1.ButtonOrange
    Friend Shadows WithEvents CancelButton As RENLEVO1.ButtonOrange
    Friend WithEvents ClickButtonB As RENLEVO1.ButtonOrange
    Friend WithEvents FifthButton As RENLEVO1.ButtonOrange
    Friend WithEvents HomeButton As RENLEVO1.ButtonOrange
    Friend WithEvents MenuItemA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemTwo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewButton As RENLEVO1.ButtonOrange
    Friend WithEvents OkButton As RENLEVO1.ButtonOrange
    Friend WithEvents OpenButton As RENLEVO1.ButtonOrange
    Friend WithEvents SecondaryButton As RENLEVO1.ButtonOrange
    Friend WithEvents TertiaryButton As RENLEVO1.ButtonOrange

    Friend Function GetAboutButton() As RENLEVO1.ButtonOrange
        Return AboutButton
    End Function

    Friend Function GetIconsMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_View_Icons
    End Function

    Friend Function GetActionButton() As RENLEVO1.ButtonOrange
        Return ActionButton
    End Function

    Friend Function GetCancelButton() As RENLEVO1.ButtonOrange
        Return CancelButton
    End Function

    Friend Function GetClickButtonB() As RENLEVO1.ButtonOrange
        Return ClickButtonB
    End Function

    Friend Function GetCloseButton() As RENLEVO1.ButtonOrange
        Return CloseButton
    End Function

    Friend Function GetFifthButton() As RENLEVO1.ButtonOrange
        Return FifthButton
    End Function

    Friend Function GetListMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_View_List
    End Function

    Friend Function GetHomeButton() As RENLEVO1.ButtonOrange
        Return HomeButton
    End Function

    Friend Function GetMenuItemA() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItemA
    End Function

    Friend Function GetMenuItemC() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItemC
    End Function

    Friend Function GetMenuItemTwo() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItemTwo
    End Function

    Friend Function GetNewButton() As RENLEVO1.ButtonOrange
        Return NewButton
    End Function

    Friend Function GetOkButton() As RENLEVO1.ButtonOrange
        Return OkButton
    End Function

    Friend Function GetOpenButton() As RENLEVO1.ButtonOrange
        Return OpenButton
    End Function

    Friend Function GetSaveButton() As RENLEVO1.ButtonOrange
        Return SaveButton
    End Function

    Friend Function GetSecondaryButton() As RENLEVO1.ButtonOrange
        Return SecondaryButton
    End Function

    Friend Function GetTilesMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_View_Tiles
    End Function

    Friend Function GetSidePanel() As RENLEVO1.PanelNC
        Return SidePanel
    End Function

    Friend Function GetTertiaryButton() As RENLEVO1.ButtonOrange
        Return TertiaryButton
    End Function

    Friend Function GetToolTip() As RENLEVO1.ToolTipNC
        Return ToolTipNC1
    End Function

    Friend Sub SetActionButton(ByVal value As RENLEVO1.ButtonOrange)
        ActionButton = value
    End Sub

    Friend Sub SetToolTip(ByVal value As RENLEVO1.ToolTipNC)
        ToolTipNC1 = value
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Me.ToolTipNC1 = New RENLEVO1.ToolTipNC()
        Me.MainMenu = New System.Windows.Forms.MenuStrip()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip()
        Me.ContextMenuStripLeftButtons = New System.Windows.Forms.ContextMenuStrip()
        Me.Menu_View = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator51 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator54 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Window_Last1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Last2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Last3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Last4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Last5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Last6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Favorites = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Recent = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadSelectedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddToFavoritesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_ToolBar = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator50 = New System.Windows.Forms.ToolStripSeparator()
        Me.ProcedureDescriptionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_List = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_Tiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_Icons = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator66 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_View_Expand = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_Collapse = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_186_MeansTwoPoissonRatio = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_185_MeansTwoPoissonDiff = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Test = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Separator = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Home = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Home_Options = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Home_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_About = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_LicenseKey = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Help_MoreHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_MoreHelp_QuickStart = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_MoreHelp_References = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Updates = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Citation = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Separator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Window_OutputSaved1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_OutputSaved2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_OutputSaved3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_OutputSaved4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_OutputSaved5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_PASSHome = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_ContactUs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Tools = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Tools_Calculators = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_072_ProbCalc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem71 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_138_ChiSquareESCalc = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_144_ORPropCalc = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_137_SDCalc = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_139_SurvParmConvTool_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Tools_Macros = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_200_MacroHome = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Tools_Macros_Play = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator47 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Videos_Navigator = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Videos_GettingStarted = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator49 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Help_Videos_AllVideos = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_GettingStartedWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_DemoVideo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_FeaturesVideo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_BarCharts = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_087_BarChart = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_109_BarChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem33 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_309_3DBarChart = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_310_3DBarChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator38 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_063_ParetoCharts_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_307_BlandAltman7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_BoxPlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_074_BoxPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_110_BoxPlot2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem38 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_116_CombPlot_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_117_CombPlot2_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem40 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Graphics_Circular = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_261_Circular_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_261_Circular_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem69 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_089_PieChart_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Contour = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_075_ContourPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem24 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_092_3DSurfacePlot_1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_028_RSReg1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_CurveFitting = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_177_CurveFitGen_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_306_MicMent2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator30 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_019_ScatPlotMatCF_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem27 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_011_FunctionPlot_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem42 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Graphics_DensityPlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_082_DensityPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_114_DensityPlot2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem41 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_116_CombPlot_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_117_CombPlot2_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_DotPlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_076_DotPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_112_DotPlot2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_116_CombPlot_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_117_CombPlot2_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator29 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Graphics_ErrorBarCharts = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_088_ErrorBarCharts = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_111_ErrorBarCharts2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator28 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_391_ErrorBarChartsSum = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_392_ErrorBarCharts2Sum = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_387_ScatPlotError_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_388_ScatPlotErrorSummary_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator68 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_116_CombPlot_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_117_CombPlot2_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator21 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Graphics_Forecasting = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Forecasting_Autocorr = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_035_AutoCorr_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_034_ARIMA_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_036_AutoARMA_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_043_TSARMA_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Forecasting_Crosscorr = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_037_CrossCorr_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Forecasting_Data = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_035_AutoCorr_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_037_CrossCorr_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_042_TSSA_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_043_TSARMA_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Forecasting_Decomp = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_038_TSDecomp_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Forecasting_Forecast = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_034_ARIMA_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_036_AutoARMA_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_038_TSDecomp_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_039_TSESH_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_040_TSEST_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_041_TSESTS_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_333_LagPlot_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Forecasting_PartialAutocorr = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_035_AutoCorr_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Forecasting_Periodograms = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_042_TSSA_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Forecasting_Runs = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_334_RunsAnalysis_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Forecasting_SerialCorrelation = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_153_LinReg1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem86 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_157_MultReg1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_382_BasMultReg1e = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_286_MultRegSC1e = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_158_RobReg1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_159_SubSel2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Forecasting_Spectrum = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_042_TSSA_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_043_TSARMA_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_ForestPlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_179_MetaCProp_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_181_MetaHazRat_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_180_MetaMeans_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_178_MetaProp_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_011_FunctionPlot_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem39 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Graphics_Histograms = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_078_Histogram = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_176_HistogramComp = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_115_HistogramComp2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem70 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_116_CombPlot_5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_117_CombPlot2_5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem73 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_261_Circular_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_330_Capability3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_150_KapMeier_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_LinePlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_118_LinePlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_119_LinePlot2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator41 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_314_3DLineChart = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_315_3DLineChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_120_MosaicPlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_PercentilePlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_079_PctPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_113_PctPlot2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator31 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_116_CombPlot_6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_117_CombPlot2_6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_089_PieChart_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem63 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Graphics_ProbabilityPlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_340_NormProbPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_341_WeibullProbPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator26 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_345_ChiSquareProbPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_343_ExponentialProbPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_344_GammaProbPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_346_HalfNormalProbPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_347_LognormalProbPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_342_UniformProbPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem80 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_348_ProbPlotCompare = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_QCCharts = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_321_XbarRChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_322_XbarSChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_323_XbarChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem43 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_324_RChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_325_sChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem81 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_326_CUSUMChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_327_MoveAveChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_328_EWMAChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem82 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_329_IndMoveRangeChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_187_LevJenChart_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem83 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_352_PChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_353_NPChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_354_CChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_355_UChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem84 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_330_Capability1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_333_LagPlot_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_063_ParetoCharts_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_334_RunsAnalysis_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_ROC = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_377_ROC_One1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator25 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_379_TwoROCpaired2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_378_TwoROCIndGrp2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator130 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_182_ROCCurve_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem48 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Graphics_ScatterPlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_081_ScatPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_091_3DScatPlot_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem54 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_387_ScatPlotError_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_388_ScatPlotErrorSummary_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem44 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_107_ScatPlotMat = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_019_ScatPlotMatCF_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator67 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_333_LagPlot_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_StemLeaf = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_319_StemLeaf0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_320_StemLeafBB3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_SurfacePlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_092_3DSurfacePlot_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem15 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_075_ContourPlot2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_028_RSReg1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Graphics_TimeSeries = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_Autocorr = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_035_AutoCorr_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator48 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_034_ARIMA_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_036_AutoARMA_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_043_TSARMA_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_Crosscorr2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_037_CrossCorr_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_Data = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_035_AutoCorr_4b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_037_CrossCorr_3b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_042_TSSA_3b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_043_TSARMA_3b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_Decomp = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_038_TSDecomp_3b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_Forecast = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_034_ARIMA_3b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_036_AutoARMA_3b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_038_TSDecomp_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_039_TSESH_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_040_TSEST_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_041_TSESTS_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_333_LagPlot_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_PartialAutocorr = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_035_AutoCorr_3b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_Periodograms = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_042_TSSA_4b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_Runs = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_334_RunsAnalysis_3b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_SerialCorrelation = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_153_LinReg1c2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator131 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_157_MultReg1c2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_382_BasMultReg1e2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_286_MultRegSC1e2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_158_RobReg1c2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_159_SubSel2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_Spectrum = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_042_TSSA_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_043_TSARMA_4b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator63 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Graphics_3DPlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_091_3DScatPlot_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_092_3DSurfacePlot_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator43 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_309_3DBarChart_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_310_3DBarChart2_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator42 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_314_3DLineChart_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_315_3DLineChart2_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator57 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Graphics_FindProc = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Tools_Data = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Tools_BoxCoxTransformation = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_300_BoxCoxSingle3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_301_BoxCoxMultiGroup3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_302_BoxCoxLinReg3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator23 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_260_DataMerge = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem76 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_093_DataReport = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_023_DataScreening = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_311_GrubbsTest1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem72 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_287_DataSim = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem74 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Tools_DataMatching = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_299_DataMatchGreedy = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_297_DataMatchOptimal = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator157 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_298_PropensityStrat = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem77 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_397_DescStatSumList2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Tools_ClustRand = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_424_ClustMeans_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_425_ClustProps_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_426_ClustRates_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator153 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_184_TimeCalc_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_ANOVA = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_005_ANOVA1W_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_301_BoxCox1Way = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem66 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_430_ANCOVA2G_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_429_ANCOVA1W_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator155 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_001_ANOVA = New System.Windows.Forms.ToolStripMenuItem()
        Me.Glm = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_427_GLMFF = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_108_RMANOVA = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_004_MANOVA_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Doe2Ld = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_262_NonDetects_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator22 = New System.Windows.Forms.ToolStripSeparator()
        Me.Auc = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_MASSAppraisal = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_370_AppRatios1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_372_HybridMdl1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_371_CompSales1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem19 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_024_DescStat_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_393_DescTables_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_397_DSSList = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem64 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_153_LinReg1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator100 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_373_MultRegApp1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_382_BasMultReg1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_157_MultReg_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_286_MultRegSC1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator94 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_015_NonLinReg_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator97 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_096_AppraisalRatio = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_136_Comparables = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_171_Hybrid_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator27 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_Clustering = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_007_FCluster = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_006_HCluster_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_008_KCluster = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_009_MCluster = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_010_RCluster = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Correlation = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_374_Corr1f = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_153_LinReg_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_056_CorrMat_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_303_PtBiserialCorr9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_302_BoxCoxLinReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_049_ItemAn1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_307_BlandAltman81 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_121_LinsCCC = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_398_CircCorr1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_394_FracPolyReg = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_306_MicMent1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_397_DSSL2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_424_ClustMeans_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_300_BoxCox_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_311_OutlierTest = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_331_NormalityTests = New System.Windows.Forms.ToolStripMenuItem()
        Me.Doe2LoadItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_028_RSReg_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_DiagnosticTests = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_172_BinDiagSingle1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_175_BinDiagClus1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_173_BinDiag2Sam1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_174_BinDiagPair1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator118 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_377_ROC_One1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator113 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_379_TwoROCpaired1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_378_TwoROCIndGrp1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator114 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_182_ROC1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_DistFit = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_101_BetaFit1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_102_DistFit1f = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_100_GammaFit1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator101 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_311_GrubbsTest1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_331_NormTest = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator115 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem92 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_340_PPNorm = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_341_PPWei = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator46 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_345_PPCS = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_343_PPEx = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_344_PPGam = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_346_PPHalfNorm = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_347_PPLN = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_342_PPUni = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator116 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_348_PPComp = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator92 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_Forecasting = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_034_ARIMA_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_036_AutoARMA_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_043_TSARMA_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem17 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_035_AutoCorr_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_037_CrossCorr_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_042_TSSA_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem18 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_038_TSDecomp_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_039_TSESH_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_040_TSEST_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_041_TSESTS_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator45 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_318_PReg = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem65 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_334_RunsAnalysis_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_ItemAnalysis = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_049_ItemAn1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_050_IRA1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem16 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_MetaAnal = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_179_MetaCProp_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_181_MetaHazRat_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_180_MetaMeans_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_178_MetaProp_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_MethodComp = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_307_BlandAlt1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator82 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_308_DemReg1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_395_PasBabReg1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator111 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_121_LinsCCC1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator83 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_311_Grubbs1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_331_NormTest1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_MixedModels = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_288_MixModGen = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_201_MixModNoRM = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_202_MixModRM = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_203_MixModRC_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Multivariate = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_048_Factor = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrincipalComponents = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator112 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_044_CanCorr_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.EstimatedCovariance = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem22 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_046_Discrim_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_155_Hotell1_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_154_Hotell2_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_004_MANOVA_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem23 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_045_CorrespondenceAnalysis = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_003_LogLin1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_052_MultidimensionalScaling = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem21 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_NonDetects = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_262_NDAnova1e = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_263_NDReg1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Nonparametrics = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_305_CochransQ_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_005_OneWay23 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_147_CumInc_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator132 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_005_OneWay2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_005_OneWay4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator133 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_001_ANOVA2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator44 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_150_KapMeier_5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Nonparametrics_KTau = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_374_Corr1h = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_164_CrossTabs1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Nonparametrics_KS = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_012_TTest2_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem85 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_024_DescStat_1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_331_NormalityTests_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_186_TolInt_1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_005_ANOVA1W_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator117 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_150_KapMeier_5b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem75 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_Nonparametrics_MWU = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_012_TTest2_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_316_TTest2NI2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_414_TTest2NI_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_317_TTestEQ2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator141 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_415_CrossOverNI_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_416_CrossOverSup_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_417_CrossOverEq_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Nonparametrics_McNemar = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_339_McNemar_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_164_CrossTabs1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_305_CochransQ_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator37 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_Nonparametrics_Rand = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_051_1STTest123 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_021_PrdTTest123 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_012_2STtest123 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator126 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_153_LinReg123 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator123 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_177_CFGen12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_306_MicMen122 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator124 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_155_Hotel1s123 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_154_Hotel2123 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator125 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_150_KapMir123 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Nonparametrics_ROC = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_377_ROC_One1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_379_TwoROCpaired_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_378_TwoROCIndGrp_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_334_RunsAnalysis_5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem78 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_Nonparametrics_Sign = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_051_TTest23 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_021_PairTest23 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Nonparametrics_Spearman = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_374_Corr1g = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_056_CorrMat_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_153_LinReg_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator127 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_Nonparametrics_Wilcoxon = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_051_TTest1_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_411_TTest1NI_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_412_TTest1Sup_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_413_TTest1Eq_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator142 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_021_TTestPaired_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_313_TTestPairedNI_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_410_TTestPairedSup_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_312_TTestPairedEq_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator105 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_OperRes = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_361_LP = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_084_LinProg = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_362_MILP = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_363_QP = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_365_Assign = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_368_MF = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_369_MCCF = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_366_MST = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_367_SR = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_364_Transport = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_380_Transship = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Proportions = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Proportions_One = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_057_Prop1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem88 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_418_Prop1NI = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_419_Prop1Sup = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_420_Prop1Eq = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator24 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_Proportions_Two = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_332_Prop2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem89 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_335_Prop2NI = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_336_Prop2Sup = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_338_Prop2Eq = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_337_Prop2TwoSided = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator160 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_425_ClustProps_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_426_ClustRates_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Proportions_TwoCorr = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_339_McNemar = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem91 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_351_CPropNI = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_349_CpropSup = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_350_CPropEQ = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator55 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_Proportions_Mult = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_164_CrossTab_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_166_FreqTables_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem34 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_305_CochransQ_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_003_LogLin_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_070_MHTest_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_QC = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_321_XbarRChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_322_XbarSChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_323_XbarChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator58 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_324_RChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_325_sChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator59 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_326_CUSUMChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_328_EWMAChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_327_MoveAveChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator60 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_329_IndMoveRangeChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_187_LevJenChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator61 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_352_PChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_353_NPChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_354_CChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_355_UChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator62 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_334_RunsAnalysis_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_330_Capability2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_333_LagPlot_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_063_ParetoCharts2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_085_RRStudy = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_186_TolInt_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator98 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_375_AccSamp1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_376_AccptSamOCC1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator99 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_RefIntervals = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_399_RefInt1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_356_RefIntOneX1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator108 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_396_PassBabMedReg = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator104 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_186_TolInt1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Regression = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Regression_Linear = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_153_LinReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_302_BoxCoxLReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_396_PasBabReg21 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Regression_Multiple = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_157_MultReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_382_BasMultReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator75 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_098_PrinCompR1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_263_NonDetReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_028_RSReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_097_RidR1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_158_RobReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator76 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_373_MultRegApp1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_286_MultRegSC1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator154 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_430_ANCOVA2G_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_429_ANCOVA1W_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_427_GLMFF2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator71 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_156_MR20131 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Regression_Logistic = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_390_LogReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_381_ConLogReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator74 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_046_Discrim1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_083_Probit1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator70 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_161_LogReg20091 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Regression_Cox = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_162_CoxReg1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_103_WeiReg1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator79 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_421_CoxRegNI_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_422_CoxRegSup_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_423_CoxRegEq_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator138 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_083_Probit1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator72 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_Regression_Count = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_160_PoiReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_389_ZIPoiReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator107 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_383_NegBinReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_386_ZINBReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator77 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_384_GeoReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Regression_MethodComp = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_308_DemReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_395_PasBabReg11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_263_NDReg1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Regression_Nonlinear = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_015_NonLinReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator80 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_177_CurveFitGen1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_306_MicMent1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_020_CurveFitSumFunc1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator73 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_394_FracPoly1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_017_CurveFitRPF1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_018_CurveFitRPS1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_318_HarmReg1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator81 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_013_RatioPolyFitM1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_014_RatioPolySearchM1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Regression_Survival = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_162_CoxReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_103_WeiReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator139 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_421_CoxRegNI_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_422_CoxRegSup_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_423_CoxRegEq_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator78 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_083_Probit1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Regression_Subset = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_159_SubSel = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_381_CLR0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_384_GeoReg0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_383_NegBinReg0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Regression_TimeSeries = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_318_HarmReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_385_TSLS1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_421_CoxRegNI_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_422_CoxRegSup_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_423_CoxRegEq_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_426_ClustRates_5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_139_SurvParmConvTool1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_ROC = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_377_ROC_One1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_379_TwoROCpaired = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_378_TwoROCIndGrp = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_182_ROC1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Survey = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_164_ConTables1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_166_FreqTables1g = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_305_CochransQ1g = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_393_SummaryTables1f = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_397_SumLists123 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_424_ClustMeans_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_425_ClustProps_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_426_ClustRates_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator120 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_003_LogLin1f = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator121 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_049_ItemAnal1f = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator102 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_023_Screen1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator122 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_165_DescTablesRetired = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Survival = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_147_CumInc = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_150_KapMeier_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_151_LifeTable = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem35 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_162_CoxReg_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_103_WeibullReg_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem36 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_421_CoxRegNI = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_422_CoxRegSup = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_423_CoxRegEq = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator56 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_101_BetaFit = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_102_WeibullFit = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_100_GammaFit = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem37 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_070_MHTest_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_083_Probit_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSpacer = New System.Windows.Forms.ToolStripSeparator()
        Me.P_186_TolInt_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator129 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_426_ClustRates_6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_139_SurvParmConvTool_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_184_TimeCalc_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem25 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_TimeSeries = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_034_AIRMA1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_036_AutoARMA1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_043_TheoARMA1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator84 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_035_AutoCorr1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_037_CrossCorr1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_042_SpecAnalysis1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator85 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_038_Decomp1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_039_ExpSmth1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_040_ExpSmthTrnd1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_041_ExpSmthTrndSeas1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator86 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_318_HarmReg1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator87 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_334_Runs1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_TTest = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_TTest_One = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_051_TTest1_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem87 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_411_TTest1NI = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_412_TTest1Sup = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_413_TTest1Eq = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_TTest_Paired = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_021_TTestPaired_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_313_PairedTNI = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_410_PairedTSup = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_312_PairedTEq = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_TTest_Two = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_012_TTest2_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_016_TTest2MSD = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_316_TTest2NI = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_414_TTest2NI = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_317_TTestEQ = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_400_TTest2GS_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_430_ANCOVA2G_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_301_BoxCox1Way_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_TTest_Crossover = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_415_CrossOverNI = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_416_CrossOverSup = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_417_CrossOverEq = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_TTest_Multivariate = New System.Windows.Forms.ToolStripMenuItem()
        Me.MethodComparisonToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_307_BlandAltman82 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_TwoWayTables = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_164_CrossTabs1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_305_CochQ1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_003_LogLin1e = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_070_ManHan1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_FindProc = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_282_ClustHeapMap = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Dendrograms = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_006_HCluster_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_282_ClustHeapMap_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_HeatMaps = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_282_ClustHeapMap_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_092_3DSurfacePlot_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ptBiserialCorr9MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator109 = New System.Windows.Forms.ToolStripSeparator()
        Me.boxCoxLinReg1MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator35 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_044_CanCorr_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.itemAn1dMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator34 = New System.Windows.Forms.ToolStripSeparator()
        Me.blandAltman81MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.linsCccMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator103 = New System.Windows.Forms.ToolStripSeparator()
        Me.circCorr1aMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_CurveFitting = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_177_CurveFitGen_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.fracPolyRegMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.micMent1MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_017_CurveFitRPF = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_018_CurveFitRPS = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_020_CurveFitSF = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator110 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_356_RefInt = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_015_NonLinReg_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_013_CurveFitRPFM = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_014_CurveFitRPSM = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_011_FunctionPlot_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_019_ScatPlotMatCF_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.separator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_DescriptiveStats = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_024_DescStat_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_393_DescTables_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.dssl2MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem9 = New System.Windows.Forms.ToolStripSeparator()
        Me.clustMeans3MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator158 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_164_CrossTab_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_166_FreqTables_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem68 = New System.Windows.Forms.ToolStripSeparator()
        Me.boxCox1MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_023_DataScreening_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_287_DataSim_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem29 = New System.Windows.Forms.ToolStripSeparator()
        Me.outlierTestMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.normalityTestsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator64 = New System.Windows.Forms.ToolStripSeparator()
        Me.AucMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_261_Circular_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToleranceIntervalMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator69 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_165_DescTables_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_DOE = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_304_RandLists = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator32 = New System.Windows.Forms.ToolStripSeparator()
        Me.DoeBibliographyMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_029_DOEFF = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_099_DOELS = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_030_DOERS = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_031_DOESD = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_032_DOET = New System.Windows.Forms.ToolStripMenuItem()
        Me.DoeTwoLevelMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem12 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_086_DOEDG = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem13 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_105_DOEDO = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem14 = New System.Windows.Forms.ToolStripSeparator()
        Me.normalityTests2MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tolInt1bMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.anova1W2MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.kapMeier5bMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisNonparametricsMwu = New System.Windows.Forms.ToolStripMenuItem()
        Me.tTest2_2MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tTest2Ni2MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tTest2Ni2_2MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tTestEq2MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_145_CrossOver_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.crossOverNi2MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.crossOverSup2MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.crossOverEq2MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisNonparametricsMcNemar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mcNemar2MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.crossTabs1dMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cochransQ3MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_262_NonDetects_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisNonparametricsRand = New System.Windows.Forms.ToolStripMenuItem()
        Me.tTest1StMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.prdTTest123MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.twoSttest123MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.linReg123MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cfGen12MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.micMen122MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.hotel1s123MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.hotel2123MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.kapMir123MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisNonparametricsRoc = New System.Windows.Forms.ToolStripMenuItem()
        Me.rocOne1dMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.twoRocPaired2bMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.twoRocIndGrp2bMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.runsAnalysis5MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisNonparametricsSign = New System.Windows.Forms.ToolStripMenuItem()
        Me.tTest23MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.pairTest23MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisNonparametricsSpearman = New System.Windows.Forms.ToolStripMenuItem()
        Me.corr1gMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.corrMat2MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.linReg3MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisNonparametricsWilcoxon = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisRegressionSubset = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_054_APReg = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_061_SWReg = New System.Windows.Forms.ToolStripMenuItem()
        Me.subSelMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_058_VarSel = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem32 = New System.Windows.Forms.ToolStripSeparator()
        Me.clr0MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_162_CoxReg_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_046_Discrim_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.geoReg0MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_390_LogReg_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.negBinReg0MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_160_PoiReg_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisRegressionTimeSeries = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_286_MultRegSC1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.harmReg1MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator96 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsls1bMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Reliability = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_147_CumInc1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_150_KapMeier1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_151_LifeTable1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator88 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_162_CoxReg1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_103_WeibullReg1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator140 = New System.Windows.Forms.ToolStripSeparator()
        Me.coxRegNi4MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.coxRegSup4MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.coxRegEq4MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator89 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_101_BetaFit1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_102_WeibullFit1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_100_GammaFit1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator90 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_070_MHTest1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_083_Probit1e = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator91 = New System.Windows.Forms.ToolStripSeparator()
        Me.TolIntOneB = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator128 = New System.Windows.Forms.ToolStripSeparator()
        Me.clustRates5MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.survParmConvTool1dMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_184_TimeCalc1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisRoc = New System.Windows.Forms.ToolStripMenuItem()
        Me.rocOne1aMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator106 = New System.Windows.Forms.ToolStripSeparator()
        Me.twoRocPairedMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.twoRocIndGrpMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator95 = New System.Windows.Forms.ToolStripSeparator()
        Me.roc1bMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem30 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuAnalysisSurvey = New System.Windows.Forms.ToolStripMenuItem()
        Me.conTables1aMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.freqTables1gMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cochransQ1gMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator119 = New System.Windows.Forms.ToolStripSeparator()
        Me.summaryTables1fMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.sumLists123MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator159 = New System.Windows.Forms.ToolStripSeparator()
        Me.clustMeans4MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.clustProps4MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator134 = New System.Windows.Forms.ToolStripSeparator()
        Me.PairedTNiMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PairedTSupMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PairedTEqMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuAnalysisTTestTwo = New System.Windows.Forms.ToolStripMenuItem()
        Me.TTest2_1MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TTest2MsdMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator39 = New System.Windows.Forms.ToolStripSeparator()
        Me.TTest2NiMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TTest2Ni2bMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TTestEqMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator135 = New System.Windows.Forms.ToolStripSeparator()
        Me.TTest2Gs1MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator136 = New System.Windows.Forms.ToolStripSeparator()
        Me.Ancova2g3MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BoxCox1Way2MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator40 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuAnalysisTTestCrossover = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_145_CrossOver = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem90 = New System.Windows.Forms.ToolStripSeparator()
        Me.CrossOverNiMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CrossOverSupMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CrossOverEqMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator36 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuAnalysisTTestMultivariate = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_155_Hotell1_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_154_Hotell2_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator137 = New System.Windows.Forms.ToolStripSeparator()
        Me.MethodComparisonMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BlandAltman82MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem20 = New System.Windows.Forms.ToolStripSeparator()
        Me.Doe2Ld2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuAnalysisTwoWayTables = New System.Windows.Forms.ToolStripMenuItem()
        Me.CrossTabs1bMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_166_FreqTables_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator93 = New System.Windows.Forms.ToolStripSeparator()
        Me.CochQ1dMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LogLin1eMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ManHan1bMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem79 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuAnalysisFindProc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem26 = New System.Windows.Forms.ToolStripSeparator()
        Me.ClustHeapMapMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuGraphicsDendrograms = New System.Windows.Forms.ToolStripMenuItem()
        Me.HCluster2MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClustHeapMap2MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuGraphicsHeatMaps = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClustHeapMap3MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem96 = New System.Windows.Forms.ToolStripSeparator()
        Me.SurfacePlot3MenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_075_ContourPlot3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Help_PASSHomeHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Support = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_PurchaseInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Output = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_OutputGallery = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Spreadsheet = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContactMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContactMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContactMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GuideMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.GuideMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuWindowSubItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PagesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SourceMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemA = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemC = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemTwo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel2 = New RENLEVO1.PanelNC()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.FavoritesButton = New RENLEVO1.DropDownButtonOrange()
        Me.RecentButton = New RENLEVO1.DropDownButtonOrange()
        Me.CurrentButton = New RENLEVO1.DropDownButtonOrange()
        Me.ButtonFiller = New RENLEVO1.ButtonOrange()
        Me.CboNavigateCats = New RENLEVO1.ComboBoxNC()
        Me.CloseButton = New RENLEVO1.ButtonOrange()
        Me.ContactButton1 = New RENLEVO1.ButtonOrange()
        Me.ContactButton2 = New RENLEVO1.ButtonOrange()
        Me.ContactButton3 = New RENLEVO1.ButtonOrange()
        Me.ContentPanel = New RENLEVO1.PanelNC()
        Me.FilterLbl = New RENLEVO1.LabelNC()
        Me.GuideButton1 = New RENLEVO1.ButtonOrange()
        Me.GuideButton2 = New RENLEVO1.ButtonOrange()
        Me.LinkLabel = New RENLEVO1.LabelNC()
        Me.ListPanel = New RENLEVO1.PanelNC()
        Me.MainButtonStrip = New System.Windows.Forms.FlowLayoutPanel()
        Me.MainTopPnl = New RENLEVO1.PanelNC()
        Me.PASSHelpLinkLbl = New RENLEVO1.LabelNC()
        Me.PrimaryFocusControl = New RENLEVO1.PanelNC()
        Me.PrintButton = New RENLEVO1.ButtonOrange()
        Me.ProcKeyword = New RENLEVO1.ComboBoxNC()
        Me.SaveButton = New RENLEVO1.ButtonOrange()
        Me.SecondaryFocusControl = New RENLEVO1.PanelNC()
        Me.TV1 = New System.Windows.Forms.TreeView()
        Me.btnCategories = New RENLEVO1.ButtonOrange()
        Me.btnFavorites = New RENLEVO1.ButtonOrange()
        Me.btnTextSearch = New RENLEVO1.ButtonOrange()
        Me.cmdBack = New RENLEVO1.ButtonOrange()
        Me.cmdCurrents = New RENLEVO1.ButtonOrange()
        Me.cmdFwd = New RENLEVO1.ButtonOrange()
        Me.AboutButton = New RENLEVO1.ButtonOrange()
        Me.ActionButton = New RENLEVO1.ButtonOrange()
        Me.CancelButton = New RENLEVO1.ButtonOrange()
        Me.ClickButtonB = New RENLEVO1.ButtonOrange()
        Me.FifthButton = New RENLEVO1.ButtonOrange()
        Me.HomeButton = New RENLEVO1.ButtonOrange()
        Me.NewButton = New RENLEVO1.ButtonOrange()
        Me.OkButton = New RENLEVO1.ButtonOrange()
        Me.OpenButton = New RENLEVO1.ButtonOrange()
        Me.SecondaryButton = New RENLEVO1.ButtonOrange()
        Me.SidePanel = New RENLEVO1.PanelNC()
        Me.TertiaryButton = New RENLEVO1.ButtonOrange()
        Me.MainMenu.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_View, Me.Menu_Window, Me.Menu_Test, Me.Menu_Home, Me.Menu_Help, Me.Menu_Tools, Me.Menu_Graphics, Me.Menu_Analysis, Me.ContactMenuItem1, Me.ContactMenuItem2, Me.ContactMenuItem3, Me.GuideMenuItem1, Me.GuideMenuItem2, Me.MenuItemA, Me.MenuItemC})
        Me.MainMenu.Name = "MainMenu"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadSelectedToolStripMenuItem, Me.AddToFavoritesToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        '
        'ContextMenuStripLeftButtons
        '
        Me.ContextMenuStripLeftButtons.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExportMenuItem, Me.PagesMenuItem, Me.SourceMenuItem})
        Me.ContextMenuStripLeftButtons.Name = "ContextMenuStripLeftButtons"
        '
        'Menu_View
        '
        Me.Menu_View.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_View_ToolBar, Me.ToolStripSeparator50, Me.ProcedureDescriptionToolStripMenuItem, Me.Menu_View_List, Me.Menu_View_Tiles, Me.Menu_View_Icons, Me.ToolStripSeparator66, Me.Menu_View_Expand, Me.Menu_View_Collapse})
        Me.Menu_View.Name = "Menu_View"
        Me.Menu_View.Text = "View"
        '
        'Menu_Window
        '
        Me.Menu_Window.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSeparator51, Me.ToolStripSeparator54, Me.Menu_Window_Last1, Me.Menu_Window_Last2, Me.Menu_Window_Last3, Me.Menu_Window_Last4, Me.Menu_Window_Last5, Me.Menu_Window_Last6, Me.Menu_Window_Favorites, Me.Menu_Window_Recent, Me.Menu_Window_Separator, Me.Menu_Window_Separator2, Me.Menu_Window_PASSHome, Me.Menu_Window_Output, Me.Menu_Window_OutputGallery, Me.Menu_Window_OutputSaved1, Me.Menu_Window_OutputSaved2, Me.Menu_Window_OutputSaved3, Me.Menu_Window_OutputSaved4, Me.Menu_Window_OutputSaved5, Me.Menu_Window_Spreadsheet, Me.MenuWindowSubItem})
        Me.Menu_Window.Name = "Menu_Window"
        Me.Menu_Window.Text = "Window"
        '
        'ToolStripSeparator51
        '
        Me.ToolStripSeparator51.Name = "ToolStripSeparator51"
        '
        'ToolStripSeparator54
        '
        Me.ToolStripSeparator54.Name = "ToolStripSeparator54"
        '
        'Menu_Window_Last1
        '
        Me.Menu_Window_Last1.Name = "Menu_Window_Last1"
        Me.Menu_Window_Last1.Text = "Last1"
        '
        'Menu_Window_Last2
        '
        Me.Menu_Window_Last2.Name = "Menu_Window_Last2"
        Me.Menu_Window_Last2.Text = "Last2"
        '
        'Menu_Window_Last3
        '
        Me.Menu_Window_Last3.Name = "Menu_Window_Last3"
        Me.Menu_Window_Last3.Text = "Last3"
        '
        'Menu_Window_Last4
        '
        Me.Menu_Window_Last4.Name = "Menu_Window_Last4"
        Me.Menu_Window_Last4.Text = "Last4"
        '
        'Menu_Window_Last5
        '
        Me.Menu_Window_Last5.Name = "Menu_Window_Last5"
        Me.Menu_Window_Last5.Text = "Last5"
        '
        'Menu_Window_Last6
        '
        Me.Menu_Window_Last6.Name = "Menu_Window_Last6"
        Me.Menu_Window_Last6.Text = "Last6"
        '
        'Menu_Window_Favorites
        '
        Me.Menu_Window_Favorites.Name = "Menu_Window_Favorites"
        Me.Menu_Window_Favorites.Text = "Favorites"
        '
        'Menu_Window_Recent
        '
        Me.Menu_Window_Recent.Name = "Menu_Window_Recent"
        Me.Menu_Window_Recent.Text = "Recent"
        '
        'LoadSelectedToolStripMenuItem
        '
        Me.LoadSelectedToolStripMenuItem.Name = "LoadSelectedToolStripMenuItem"
        Me.LoadSelectedToolStripMenuItem.Text = "Load Selected"
        '
        'AddToFavoritesToolStripMenuItem
        '
        Me.AddToFavoritesToolStripMenuItem.Name = "AddToFavoritesToolStripMenuItem"
        Me.AddToFavoritesToolStripMenuItem.Text = "Add To Favorites"
        '
        'Menu_View_ToolBar
        '
        Me.Menu_View_ToolBar.Name = "Menu_View_ToolBar"
        Me.Menu_View_ToolBar.Text = "Tool Bar"
        '
        'ToolStripSeparator50
        '
        Me.ToolStripSeparator50.Name = "ToolStripSeparator50"
        '
        'ProcedureDescriptionToolStripMenuItem
        '
        Me.ProcedureDescriptionToolStripMenuItem.Name = "ProcedureDescriptionToolStripMenuItem"
        Me.ProcedureDescriptionToolStripMenuItem.Text = "Procedure Description"
        '
        'Menu_View_List
        '
        Me.Menu_View_List.Name = "Menu_View_List"
        Me.Menu_View_List.Text = "List"
        '
        'Menu_View_Tiles
        '
        Me.Menu_View_Tiles.Name = "Menu_View_Tiles"
        Me.Menu_View_Tiles.Text = "Tiles"
        '
        'Menu_View_Icons
        '
        Me.Menu_View_Icons.Name = "Menu_View_Icons"
        Me.Menu_View_Icons.Text = "Icons"
        '
        'ToolStripSeparator66
        '
        Me.ToolStripSeparator66.Name = "ToolStripSeparator66"
        '
        'Menu_View_Expand
        '
        Me.Menu_View_Expand.Name = "Menu_View_Expand"
        Me.Menu_View_Expand.Text = "Expand"
        '
        'Menu_View_Collapse
        '
        Me.Menu_View_Collapse.Name = "Menu_View_Collapse"
        Me.Menu_View_Collapse.Text = "Collapse"
        '
        'P_186_MeansTwoPoissonRatio
        '
        Me.P_186_MeansTwoPoissonRatio.Name = "P_186_MeansTwoPoissonRatio"
        Me.P_186_MeansTwoPoissonRatio.Text = "Means Two Poisson Ratio"
        '
        'P_185_MeansTwoPoissonDiff
        '
        Me.P_185_MeansTwoPoissonDiff.Name = "P_185_MeansTwoPoissonDiff"
        Me.P_185_MeansTwoPoissonDiff.Text = "Means Two Poisson Diff"
        '
        'Menu_Test
        '
        Me.Menu_Test.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_186_MeansTwoPoissonRatio, Me.P_185_MeansTwoPoissonDiff})
        Me.Menu_Test.Name = "Menu_Test"
        Me.Menu_Test.Text = "Test"
        '
        'Menu_Window_Separator
        '
        Me.Menu_Window_Separator.Name = "Menu_Window_Separator"
        '
        'Menu_Home
        '
        Me.Menu_Home.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Home_Options, Me.ToolStripMenuItem1, Me.Menu_Home_Exit})
        Me.Menu_Home.Name = "Menu_Home"
        Me.Menu_Home.Text = "Home"
        '
        'Menu_Home_Options
        '
        Me.Menu_Home_Options.Name = "Menu_Home_Options"
        Me.Menu_Home_Options.Text = "Options"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        '
        'Menu_Home_Exit
        '
        Me.Menu_Home_Exit.Name = "Menu_Home_Exit"
        Me.Menu_Home_Exit.Text = "Exit"
        '
        'Menu_Help
        '
        Me.Menu_Help.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Help_About, Me.Menu_Help_LicenseKey, Me.ToolStripMenuItem4, Me.Menu_Help_MoreHelp, Me.Menu_Help_Updates, Me.Menu_Help_Citation, Me.Menu_Help_ContactUs, Me.ToolStripMenuItem6, Me.ToolStripMenuItem7, Me.ToolStripMenuItem5, Me.Menu_Help_Videos_Navigator, Me.Menu_Help_Videos_GettingStarted, Me.ToolStripSeparator49, Me.Menu_Help_Videos_AllVideos, Me.Menu_Help_GettingStartedWindow, Me.Menu_Help_DemoVideo, Me.Menu_Help_FeaturesVideo, Me.Menu_Help_PASSHomeHelp, Me.Menu_Help_Support, Me.Menu_Help_PurchaseInfo, Me.MenuItemTwo})
        Me.Menu_Help.Name = "Menu_Help"
        Me.Menu_Help.Text = "Help"
        '
        'Menu_Help_About
        '
        Me.Menu_Help_About.Name = "Menu_Help_About"
        Me.Menu_Help_About.Text = "About"
        '
        'Menu_Help_LicenseKey
        '
        Me.Menu_Help_LicenseKey.Name = "Menu_Help_LicenseKey"
        Me.Menu_Help_LicenseKey.Text = "License Key"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        '
        'Menu_Help_MoreHelp
        '
        Me.Menu_Help_MoreHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Help_MoreHelp_QuickStart, Me.Menu_Help_MoreHelp_References})
        Me.Menu_Help_MoreHelp.Name = "Menu_Help_MoreHelp"
        Me.Menu_Help_MoreHelp.Text = "More Help"
        '
        'Menu_Help_MoreHelp_QuickStart
        '
        Me.Menu_Help_MoreHelp_QuickStart.Name = "Menu_Help_MoreHelp_QuickStart"
        Me.Menu_Help_MoreHelp_QuickStart.Text = "Quick Start"
        '
        'Menu_Help_MoreHelp_References
        '
        Me.Menu_Help_MoreHelp_References.Name = "Menu_Help_MoreHelp_References"
        Me.Menu_Help_MoreHelp_References.Text = "References"
        '
        'Menu_Help_Updates
        '
        Me.Menu_Help_Updates.Name = "Menu_Help_Updates"
        Me.Menu_Help_Updates.Text = "Updates"
        '
        'Menu_Help_Citation
        '
        Me.Menu_Help_Citation.Name = "Menu_Help_Citation"
        Me.Menu_Help_Citation.Text = "Citation"
        '
        'Menu_Window_Separator2
        '
        Me.Menu_Window_Separator2.Name = "Menu_Window_Separator2"
        '
        'Menu_Window_OutputSaved1
        '
        Me.Menu_Window_OutputSaved1.Name = "Menu_Window_OutputSaved1"
        Me.Menu_Window_OutputSaved1.Text = "Output Saved1"
        Me.Menu_Window_OutputSaved1.Visible = False
        '
        'Menu_Window_OutputSaved2
        '
        Me.Menu_Window_OutputSaved2.Name = "Menu_Window_OutputSaved2"
        Me.Menu_Window_OutputSaved2.Text = "Output Saved2"
        Me.Menu_Window_OutputSaved2.Visible = False
        '
        'Menu_Window_OutputSaved3
        '
        Me.Menu_Window_OutputSaved3.Name = "Menu_Window_OutputSaved3"
        Me.Menu_Window_OutputSaved3.Text = "Output Saved3"
        Me.Menu_Window_OutputSaved3.Visible = False
        '
        'Menu_Window_OutputSaved4
        '
        Me.Menu_Window_OutputSaved4.Name = "Menu_Window_OutputSaved4"
        Me.Menu_Window_OutputSaved4.Text = "Output Saved4"
        Me.Menu_Window_OutputSaved4.Visible = False
        '
        'Menu_Window_OutputSaved5
        '
        Me.Menu_Window_OutputSaved5.Name = "Menu_Window_OutputSaved5"
        Me.Menu_Window_OutputSaved5.Text = "Output Saved5"
        Me.Menu_Window_OutputSaved5.Visible = False
        '
        'Menu_Window_PASSHome
        '
        Me.Menu_Window_PASSHome.Name = "Menu_Window_PASSHome"
        Me.Menu_Window_PASSHome.Text = "Home"
        '
        'Menu_Help_ContactUs
        '
        Me.Menu_Help_ContactUs.Name = "Menu_Help_ContactUs"
        Me.Menu_Help_ContactUs.Text = "Contact Us"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        '
        'Menu_Tools
        '
        Me.Menu_Tools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Tools_Calculators, Me.Menu_Tools_Macros, Me.Menu_Tools_Data, Me.Menu_Tools_BoxCoxTransformation, Me.Menu_Tools_ClustRand})
        Me.Menu_Tools.Name = "Menu_Tools"
        Me.Menu_Tools.Text = "Tools"
        '
        'Menu_Tools_Calculators
        '
        Me.Menu_Tools_Calculators.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_072_ProbCalc, Me.ToolStripMenuItem71, Me.P_138_ChiSquareESCalc, Me.P_144_ORPropCalc, Me.P_137_SDCalc, Me.P_139_SurvParmConvTool_1})
        Me.Menu_Tools_Calculators.Name = "Menu_Tools_Calculators"
        Me.Menu_Tools_Calculators.Text = "Calculators"
        '
        'P_072_ProbCalc
        '
        Me.P_072_ProbCalc.Name = "P_072_ProbCalc"
        Me.P_072_ProbCalc.Text = "Prob Calc"
        '
        'ToolStripMenuItem71
        '
        Me.ToolStripMenuItem71.Name = "ToolStripMenuItem71"
        '
        'P_138_ChiSquareESCalc
        '
        Me.P_138_ChiSquareESCalc.Name = "P_138_ChiSquareESCalc"
        Me.P_138_ChiSquareESCalc.Text = "Chi Square ES Calc"
        '
        'P_144_ORPropCalc
        '
        Me.P_144_ORPropCalc.Name = "P_144_ORPropCalc"
        Me.P_144_ORPropCalc.Text = "OR Prop Calc"
        '
        'P_137_SDCalc
        '
        Me.P_137_SDCalc.Name = "P_137_SDCalc"
        Me.P_137_SDCalc.Text = "SD Calc"
        '
        'P_139_SurvParmConvTool_1
        '
        Me.P_139_SurvParmConvTool_1.Name = "P_139_SurvParmConvTool_1"
        Me.P_139_SurvParmConvTool_1.Text = "Surv Parm Conv Tool"
        '
        'Menu_Tools_Macros
        '
        Me.Menu_Tools_Macros.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_200_MacroHome, Me.Menu_Tools_Macros_Play, Me.ToolStripSeparator47, Me.ToolStripMenuItem3})
        Me.Menu_Tools_Macros.Name = "Menu_Tools_Macros"
        Me.Menu_Tools_Macros.Text = "Macros"
        '
        'P_200_MacroHome
        '
        Me.P_200_MacroHome.Name = "P_200_MacroHome"
        Me.P_200_MacroHome.Text = "Macro Home"
        '
        'Menu_Tools_Macros_Play
        '
        Me.Menu_Tools_Macros_Play.Name = "Menu_Tools_Macros_Play"
        Me.Menu_Tools_Macros_Play.Text = "Play"
        '
        'ToolStripSeparator47
        '
        Me.ToolStripSeparator47.Name = "ToolStripSeparator47"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Text = "3"
        '
        'Menu_Help_Videos_Navigator
        '
        Me.Menu_Help_Videos_Navigator.Name = "Menu_Help_Videos_Navigator"
        Me.Menu_Help_Videos_Navigator.Text = "Videos Navigator"
        '
        'Menu_Help_Videos_GettingStarted
        '
        Me.Menu_Help_Videos_GettingStarted.Name = "Menu_Help_Videos_GettingStarted"
        Me.Menu_Help_Videos_GettingStarted.Text = "Videos Getting Started"
        '
        'ToolStripSeparator49
        '
        Me.ToolStripSeparator49.Name = "ToolStripSeparator49"
        '
        'Menu_Help_Videos_AllVideos
        '
        Me.Menu_Help_Videos_AllVideos.Name = "Menu_Help_Videos_AllVideos"
        Me.Menu_Help_Videos_AllVideos.Text = "Videos All Videos"
        '
        'Menu_Help_GettingStartedWindow
        '
        Me.Menu_Help_GettingStartedWindow.Name = "Menu_Help_GettingStartedWindow"
        Me.Menu_Help_GettingStartedWindow.Text = "Getting Started Window"
        '
        'Menu_Help_DemoVideo
        '
        Me.Menu_Help_DemoVideo.Name = "Menu_Help_DemoVideo"
        Me.Menu_Help_DemoVideo.Text = "Demo Video"
        '
        'Menu_Help_FeaturesVideo
        '
        Me.Menu_Help_FeaturesVideo.Name = "Menu_Help_FeaturesVideo"
        Me.Menu_Help_FeaturesVideo.Text = "Features Video"
        '
        'Menu_Graphics
        '
        Me.Menu_Graphics.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Graphics_BarCharts, Me.Menu_Graphics_BoxPlots, Me.Menu_Graphics_Circular, Me.Menu_Graphics_Contour, Me.Menu_Graphics_CurveFitting, Me.Menu_Graphics_DensityPlots, Me.Menu_Graphics_DotPlots, Me.Menu_Graphics_ErrorBarCharts, Me.Menu_Graphics_Forecasting, Me.Menu_Graphics_ForestPlots, Me.Menu_Graphics_Histograms, Me.Menu_Graphics_LinePlots, Me.Menu_Graphics_PercentilePlots, Me.Menu_Graphics_ProbabilityPlots, Me.Menu_Graphics_QCCharts, Me.Menu_Graphics_ROC, Me.Menu_Graphics_ScatterPlots, Me.Menu_Graphics_StemLeaf, Me.Menu_Graphics_SurfacePlots, Me.Menu_Graphics_TimeSeries, Me.Menu_Graphics_3DPlots, Me.Menu_Graphics_FindProc, Me.Menu_Graphics_Dendrograms, Me.Menu_Graphics_HeatMaps, Me.MenuGraphicsDendrograms, Me.MenuGraphicsHeatMaps})
        Me.Menu_Graphics.Name = "Menu_Graphics"
        Me.Menu_Graphics.Text = "Graphics"
        '
        'Menu_Graphics_BarCharts
        '
        Me.Menu_Graphics_BarCharts.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_087_BarChart, Me.P_109_BarChart2, Me.ToolStripMenuItem33, Me.P_309_3DBarChart, Me.P_310_3DBarChart2, Me.ToolStripSeparator38, Me.P_063_ParetoCharts_3, Me.P_307_BlandAltman7})
        Me.Menu_Graphics_BarCharts.Name = "Menu_Graphics_BarCharts"
        Me.Menu_Graphics_BarCharts.Text = "Bar Charts"
        '
        'P_087_BarChart
        '
        Me.P_087_BarChart.Name = "P_087_BarChart"
        Me.P_087_BarChart.Text = "Bar Chart"
        '
        'P_109_BarChart2
        '
        Me.P_109_BarChart2.Name = "P_109_BarChart2"
        Me.P_109_BarChart2.Text = "Bar Chart2"
        '
        'ToolStripMenuItem33
        '
        Me.ToolStripMenuItem33.Name = "ToolStripMenuItem33"
        '
        'P_309_3DBarChart
        '
        Me.P_309_3DBarChart.Name = "P_309_3DBarChart"
        Me.P_309_3DBarChart.Text = "3 D Bar Chart"
        '
        'P_310_3DBarChart2
        '
        Me.P_310_3DBarChart2.Name = "P_310_3DBarChart2"
        Me.P_310_3DBarChart2.Text = "3 D Bar Chart2"
        '
        'ToolStripSeparator38
        '
        Me.ToolStripSeparator38.Name = "ToolStripSeparator38"
        '
        'P_063_ParetoCharts_3
        '
        Me.P_063_ParetoCharts_3.Name = "P_063_ParetoCharts_3"
        Me.P_063_ParetoCharts_3.Text = "Pareto Charts"
        '
        'P_307_BlandAltman7
        '
        Me.P_307_BlandAltman7.Name = "P_307_BlandAltman7"
        Me.P_307_BlandAltman7.Text = "Bland Altman7"
        '
        'Menu_Graphics_BoxPlots
        '
        Me.Menu_Graphics_BoxPlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_074_BoxPlot, Me.P_110_BoxPlot2, Me.ToolStripMenuItem38, Me.P_116_CombPlot_1, Me.P_117_CombPlot2_1, Me.ToolStripMenuItem40})
        Me.Menu_Graphics_BoxPlots.Name = "Menu_Graphics_BoxPlots"
        Me.Menu_Graphics_BoxPlots.Text = "Box Plots"
        '
        'P_074_BoxPlot
        '
        Me.P_074_BoxPlot.Name = "P_074_BoxPlot"
        Me.P_074_BoxPlot.Text = "Box Plot"
        '
        'P_110_BoxPlot2
        '
        Me.P_110_BoxPlot2.Name = "P_110_BoxPlot2"
        Me.P_110_BoxPlot2.Text = "Box Plot2"
        '
        'ToolStripMenuItem38
        '
        Me.ToolStripMenuItem38.Name = "ToolStripMenuItem38"
        '
        'P_116_CombPlot_1
        '
        Me.P_116_CombPlot_1.Name = "P_116_CombPlot_1"
        Me.P_116_CombPlot_1.Text = "Comb Plot"
        '
        'P_117_CombPlot2_1
        '
        Me.P_117_CombPlot2_1.Name = "P_117_CombPlot2_1"
        Me.P_117_CombPlot2_1.Text = "Comb Plot2"
        '
        'ToolStripMenuItem40
        '
        Me.ToolStripMenuItem40.Name = "ToolStripMenuItem40"
        '
        'Menu_Graphics_Circular
        '
        Me.Menu_Graphics_Circular.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_261_Circular_2, Me.P_261_Circular_3, Me.ToolStripMenuItem69, Me.P_089_PieChart_2})
        Me.Menu_Graphics_Circular.Name = "Menu_Graphics_Circular"
        Me.Menu_Graphics_Circular.Text = "Circular"
        '
        'P_261_Circular_2
        '
        Me.P_261_Circular_2.Name = "P_261_Circular_2"
        Me.P_261_Circular_2.Text = "Circular"
        '
        'P_261_Circular_3
        '
        Me.P_261_Circular_3.Name = "P_261_Circular_3"
        Me.P_261_Circular_3.Text = "Circular"
        '
        'ToolStripMenuItem69
        '
        Me.ToolStripMenuItem69.Name = "ToolStripMenuItem69"
        '
        'P_089_PieChart_2
        '
        Me.P_089_PieChart_2.Name = "P_089_PieChart_2"
        Me.P_089_PieChart_2.Text = "Pie Chart"
        '
        'Menu_Graphics_Contour
        '
        Me.Menu_Graphics_Contour.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_075_ContourPlot, Me.ToolStripMenuItem24, Me.P_092_3DSurfacePlot_1b, Me.P_028_RSReg1b})
        Me.Menu_Graphics_Contour.Name = "Menu_Graphics_Contour"
        Me.Menu_Graphics_Contour.Text = "Contour"
        '
        'P_075_ContourPlot
        '
        Me.P_075_ContourPlot.Name = "P_075_ContourPlot"
        Me.P_075_ContourPlot.Text = "Contour Plot"
        '
        'ToolStripMenuItem24
        '
        Me.ToolStripMenuItem24.Name = "ToolStripMenuItem24"
        '
        'P_092_3DSurfacePlot_1b
        '
        Me.P_092_3DSurfacePlot_1b.Name = "P_092_3DSurfacePlot_1b"
        Me.P_092_3DSurfacePlot_1b.Text = "3 D Surface Plot"
        '
        'P_028_RSReg1b
        '
        Me.P_028_RSReg1b.Name = "P_028_RSReg1b"
        Me.P_028_RSReg1b.Text = "RS Reg1b"
        '
        'Menu_Graphics_CurveFitting
        '
        Me.Menu_Graphics_CurveFitting.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_177_CurveFitGen_2, Me.P_306_MicMent2, Me.ToolStripSeparator30, Me.P_019_ScatPlotMatCF_2, Me.ToolStripMenuItem27, Me.P_011_FunctionPlot_1, Me.ToolStripMenuItem42})
        Me.Menu_Graphics_CurveFitting.Name = "Menu_Graphics_CurveFitting"
        Me.Menu_Graphics_CurveFitting.Text = "Curve Fitting"
        '
        'P_177_CurveFitGen_2
        '
        Me.P_177_CurveFitGen_2.Name = "P_177_CurveFitGen_2"
        Me.P_177_CurveFitGen_2.Text = "Curve Fit Gen"
        '
        'P_306_MicMent2
        '
        Me.P_306_MicMent2.Name = "P_306_MicMent2"
        Me.P_306_MicMent2.Text = "Mic Ment2"
        '
        'ToolStripSeparator30
        '
        Me.ToolStripSeparator30.Name = "ToolStripSeparator30"
        '
        'P_019_ScatPlotMatCF_2
        '
        Me.P_019_ScatPlotMatCF_2.Name = "P_019_ScatPlotMatCF_2"
        Me.P_019_ScatPlotMatCF_2.Text = "Scat Plot Mat CF"
        '
        'ToolStripMenuItem27
        '
        Me.ToolStripMenuItem27.Name = "ToolStripMenuItem27"
        '
        'P_011_FunctionPlot_1
        '
        Me.P_011_FunctionPlot_1.Name = "P_011_FunctionPlot_1"
        Me.P_011_FunctionPlot_1.Text = "Function Plot"
        '
        'ToolStripMenuItem42
        '
        Me.ToolStripMenuItem42.Name = "ToolStripMenuItem42"
        '
        'Menu_Graphics_DensityPlots
        '
        Me.Menu_Graphics_DensityPlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_082_DensityPlot, Me.P_114_DensityPlot2, Me.ToolStripMenuItem41, Me.P_116_CombPlot_2, Me.P_117_CombPlot2_2})
        Me.Menu_Graphics_DensityPlots.Name = "Menu_Graphics_DensityPlots"
        Me.Menu_Graphics_DensityPlots.Text = "Density Plots"
        '
        'P_082_DensityPlot
        '
        Me.P_082_DensityPlot.Name = "P_082_DensityPlot"
        Me.P_082_DensityPlot.Text = "Density Plot"
        '
        'P_114_DensityPlot2
        '
        Me.P_114_DensityPlot2.Name = "P_114_DensityPlot2"
        Me.P_114_DensityPlot2.Text = "Density Plot2"
        '
        'ToolStripMenuItem41
        '
        Me.ToolStripMenuItem41.Name = "ToolStripMenuItem41"
        '
        'P_116_CombPlot_2
        '
        Me.P_116_CombPlot_2.Name = "P_116_CombPlot_2"
        Me.P_116_CombPlot_2.Text = "Comb Plot"
        '
        'P_117_CombPlot2_2
        '
        Me.P_117_CombPlot2_2.Name = "P_117_CombPlot2_2"
        Me.P_117_CombPlot2_2.Text = "Comb Plot2"
        '
        'Menu_Graphics_DotPlots
        '
        Me.Menu_Graphics_DotPlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_076_DotPlot, Me.P_112_DotPlot2, Me.ToolStripSeparator6, Me.P_116_CombPlot_3, Me.P_117_CombPlot2_3, Me.ToolStripSeparator29})
        Me.Menu_Graphics_DotPlots.Name = "Menu_Graphics_DotPlots"
        Me.Menu_Graphics_DotPlots.Text = "Dot Plots"
        '
        'P_076_DotPlot
        '
        Me.P_076_DotPlot.Name = "P_076_DotPlot"
        Me.P_076_DotPlot.Text = "Dot Plot"
        '
        'P_112_DotPlot2
        '
        Me.P_112_DotPlot2.Name = "P_112_DotPlot2"
        Me.P_112_DotPlot2.Text = "Dot Plot2"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        '
        'P_116_CombPlot_3
        '
        Me.P_116_CombPlot_3.Name = "P_116_CombPlot_3"
        Me.P_116_CombPlot_3.Text = "Comb Plot"
        '
        'P_117_CombPlot2_3
        '
        Me.P_117_CombPlot2_3.Name = "P_117_CombPlot2_3"
        Me.P_117_CombPlot2_3.Text = "Comb Plot2"
        '
        'ToolStripSeparator29
        '
        Me.ToolStripSeparator29.Name = "ToolStripSeparator29"
        '
        'Menu_Graphics_ErrorBarCharts
        '
        Me.Menu_Graphics_ErrorBarCharts.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_088_ErrorBarCharts, Me.P_111_ErrorBarCharts2, Me.ToolStripSeparator28, Me.P_391_ErrorBarChartsSum, Me.P_392_ErrorBarCharts2Sum, Me.ToolStripSeparator7, Me.P_387_ScatPlotError_2, Me.P_388_ScatPlotErrorSummary_2, Me.ToolStripSeparator68, Me.P_116_CombPlot_4, Me.P_117_CombPlot2_4, Me.ToolStripSeparator21})
        Me.Menu_Graphics_ErrorBarCharts.Name = "Menu_Graphics_ErrorBarCharts"
        Me.Menu_Graphics_ErrorBarCharts.Text = "Error Bar Charts"
        '
        'P_088_ErrorBarCharts
        '
        Me.P_088_ErrorBarCharts.Name = "P_088_ErrorBarCharts"
        Me.P_088_ErrorBarCharts.Text = "Error Bar Charts"
        '
        'P_111_ErrorBarCharts2
        '
        Me.P_111_ErrorBarCharts2.Name = "P_111_ErrorBarCharts2"
        Me.P_111_ErrorBarCharts2.Text = "Error Bar Charts2"
        '
        'ToolStripSeparator28
        '
        Me.ToolStripSeparator28.Name = "ToolStripSeparator28"
        '
        'P_391_ErrorBarChartsSum
        '
        Me.P_391_ErrorBarChartsSum.Name = "P_391_ErrorBarChartsSum"
        Me.P_391_ErrorBarChartsSum.Text = "Error Bar Charts Sum"
        '
        'P_392_ErrorBarCharts2Sum
        '
        Me.P_392_ErrorBarCharts2Sum.Name = "P_392_ErrorBarCharts2Sum"
        Me.P_392_ErrorBarCharts2Sum.Text = "Error Bar Charts2 Sum"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        '
        'P_387_ScatPlotError_2
        '
        Me.P_387_ScatPlotError_2.Name = "P_387_ScatPlotError_2"
        Me.P_387_ScatPlotError_2.Text = "Scat Plot Error"
        '
        'P_388_ScatPlotErrorSummary_2
        '
        Me.P_388_ScatPlotErrorSummary_2.Name = "P_388_ScatPlotErrorSummary_2"
        Me.P_388_ScatPlotErrorSummary_2.Text = "Scat Plot Error Summary"
        '
        'ToolStripSeparator68
        '
        Me.ToolStripSeparator68.Name = "ToolStripSeparator68"
        '
        'P_116_CombPlot_4
        '
        Me.P_116_CombPlot_4.Name = "P_116_CombPlot_4"
        Me.P_116_CombPlot_4.Text = "Comb Plot"
        '
        'P_117_CombPlot2_4
        '
        Me.P_117_CombPlot2_4.Name = "P_117_CombPlot2_4"
        Me.P_117_CombPlot2_4.Text = "Comb Plot2"
        '
        'ToolStripSeparator21
        '
        Me.ToolStripSeparator21.Name = "ToolStripSeparator21"
        '
        'Menu_Graphics_Forecasting
        '
        Me.Menu_Graphics_Forecasting.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Graphics_Forecasting_Autocorr, Me.Menu_Graphics_Forecasting_Crosscorr, Me.Menu_Graphics_Forecasting_Data, Me.Menu_Graphics_Forecasting_Decomp, Me.Menu_Graphics_Forecasting_Forecast, Me.Menu_Graphics_Forecasting_PartialAutocorr, Me.Menu_Graphics_Forecasting_Periodograms, Me.Menu_Graphics_Forecasting_Runs, Me.Menu_Graphics_Forecasting_SerialCorrelation, Me.Menu_Graphics_Forecasting_Spectrum})
        Me.Menu_Graphics_Forecasting.Name = "Menu_Graphics_Forecasting"
        Me.Menu_Graphics_Forecasting.Text = "Forecasting"
        '
        'Menu_Graphics_Forecasting_Autocorr
        '
        Me.Menu_Graphics_Forecasting_Autocorr.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_035_AutoCorr_2, Me.ToolStripMenuItem10, Me.P_034_ARIMA_2, Me.P_036_AutoARMA_2, Me.P_043_TSARMA_2})
        Me.Menu_Graphics_Forecasting_Autocorr.Name = "Menu_Graphics_Forecasting_Autocorr"
        Me.Menu_Graphics_Forecasting_Autocorr.Text = "Autocorr"
        '
        'P_035_AutoCorr_2
        '
        Me.P_035_AutoCorr_2.Name = "P_035_AutoCorr_2"
        Me.P_035_AutoCorr_2.Text = "Auto Corr"
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        '
        'P_034_ARIMA_2
        '
        Me.P_034_ARIMA_2.Name = "P_034_ARIMA_2"
        Me.P_034_ARIMA_2.Text = "ARIMA"
        '
        'P_036_AutoARMA_2
        '
        Me.P_036_AutoARMA_2.Name = "P_036_AutoARMA_2"
        Me.P_036_AutoARMA_2.Text = "Auto ARMA"
        '
        'P_043_TSARMA_2
        '
        Me.P_043_TSARMA_2.Name = "P_043_TSARMA_2"
        Me.P_043_TSARMA_2.Text = "TSARMA"
        '
        'Menu_Graphics_Forecasting_Crosscorr
        '
        Me.Menu_Graphics_Forecasting_Crosscorr.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_037_CrossCorr_2})
        Me.Menu_Graphics_Forecasting_Crosscorr.Name = "Menu_Graphics_Forecasting_Crosscorr"
        Me.Menu_Graphics_Forecasting_Crosscorr.Text = "Crosscorr"
        '
        'P_037_CrossCorr_2
        '
        Me.P_037_CrossCorr_2.Name = "P_037_CrossCorr_2"
        Me.P_037_CrossCorr_2.Text = "Cross Corr"
        '
        'Menu_Graphics_Forecasting_Data
        '
        Me.Menu_Graphics_Forecasting_Data.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_035_AutoCorr_4, Me.P_037_CrossCorr_3, Me.P_042_TSSA_3, Me.P_043_TSARMA_3})
        Me.Menu_Graphics_Forecasting_Data.Name = "Menu_Graphics_Forecasting_Data"
        Me.Menu_Graphics_Forecasting_Data.Text = "Data"
        '
        'P_035_AutoCorr_4
        '
        Me.P_035_AutoCorr_4.Name = "P_035_AutoCorr_4"
        Me.P_035_AutoCorr_4.Text = "Auto Corr"
        '
        'P_037_CrossCorr_3
        '
        Me.P_037_CrossCorr_3.Name = "P_037_CrossCorr_3"
        Me.P_037_CrossCorr_3.Text = "Cross Corr"
        '
        'P_042_TSSA_3
        '
        Me.P_042_TSSA_3.Name = "P_042_TSSA_3"
        Me.P_042_TSSA_3.Text = "TSSA"
        '
        'P_043_TSARMA_3
        '
        Me.P_043_TSARMA_3.Name = "P_043_TSARMA_3"
        Me.P_043_TSARMA_3.Text = "TSARMA"
        '
        'Menu_Graphics_Forecasting_Decomp
        '
        Me.Menu_Graphics_Forecasting_Decomp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_038_TSDecomp_3})
        Me.Menu_Graphics_Forecasting_Decomp.Name = "Menu_Graphics_Forecasting_Decomp"
        Me.Menu_Graphics_Forecasting_Decomp.Text = "Decomp"
        '
        'P_038_TSDecomp_3
        '
        Me.P_038_TSDecomp_3.Name = "P_038_TSDecomp_3"
        Me.P_038_TSDecomp_3.Text = "TS Decomp"
        '
        'Menu_Graphics_Forecasting_Forecast
        '
        Me.Menu_Graphics_Forecasting_Forecast.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_034_ARIMA_3, Me.P_036_AutoARMA_3, Me.P_038_TSDecomp_2, Me.P_039_TSESH_2, Me.P_040_TSEST_2, Me.P_041_TSESTS_2, Me.P_333_LagPlot_2})
        Me.Menu_Graphics_Forecasting_Forecast.Name = "Menu_Graphics_Forecasting_Forecast"
        Me.Menu_Graphics_Forecasting_Forecast.Text = "Forecast"
        '
        'P_034_ARIMA_3
        '
        Me.P_034_ARIMA_3.Name = "P_034_ARIMA_3"
        Me.P_034_ARIMA_3.Text = "ARIMA"
        '
        'P_036_AutoARMA_3
        '
        Me.P_036_AutoARMA_3.Name = "P_036_AutoARMA_3"
        Me.P_036_AutoARMA_3.Text = "Auto ARMA"
        '
        'P_038_TSDecomp_2
        '
        Me.P_038_TSDecomp_2.Name = "P_038_TSDecomp_2"
        Me.P_038_TSDecomp_2.Text = "TS Decomp"
        '
        'P_039_TSESH_2
        '
        Me.P_039_TSESH_2.Name = "P_039_TSESH_2"
        Me.P_039_TSESH_2.Text = "TSESH"
        '
        'P_040_TSEST_2
        '
        Me.P_040_TSEST_2.Name = "P_040_TSEST_2"
        Me.P_040_TSEST_2.Text = "TSEST"
        '
        'P_041_TSESTS_2
        '
        Me.P_041_TSESTS_2.Name = "P_041_TSESTS_2"
        Me.P_041_TSESTS_2.Text = "TSESTS"
        '
        'P_333_LagPlot_2
        '
        Me.P_333_LagPlot_2.Name = "P_333_LagPlot_2"
        Me.P_333_LagPlot_2.Text = "Lag Plot"
        '
        'Menu_Graphics_Forecasting_PartialAutocorr
        '
        Me.Menu_Graphics_Forecasting_PartialAutocorr.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_035_AutoCorr_3})
        Me.Menu_Graphics_Forecasting_PartialAutocorr.Name = "Menu_Graphics_Forecasting_PartialAutocorr"
        Me.Menu_Graphics_Forecasting_PartialAutocorr.Text = "Partial Autocorr"
        '
        'P_035_AutoCorr_3
        '
        Me.P_035_AutoCorr_3.Name = "P_035_AutoCorr_3"
        Me.P_035_AutoCorr_3.Text = "Auto Corr"
        '
        'Menu_Graphics_Forecasting_Periodograms
        '
        Me.Menu_Graphics_Forecasting_Periodograms.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_042_TSSA_4})
        Me.Menu_Graphics_Forecasting_Periodograms.Name = "Menu_Graphics_Forecasting_Periodograms"
        Me.Menu_Graphics_Forecasting_Periodograms.Text = "Periodograms"
        '
        'P_042_TSSA_4
        '
        Me.P_042_TSSA_4.Name = "P_042_TSSA_4"
        Me.P_042_TSSA_4.Text = "TSSA"
        '
        'Menu_Graphics_Forecasting_Runs
        '
        Me.Menu_Graphics_Forecasting_Runs.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_334_RunsAnalysis_3})
        Me.Menu_Graphics_Forecasting_Runs.Name = "Menu_Graphics_Forecasting_Runs"
        Me.Menu_Graphics_Forecasting_Runs.Text = "Runs"
        '
        'P_334_RunsAnalysis_3
        '
        Me.P_334_RunsAnalysis_3.Name = "P_334_RunsAnalysis_3"
        Me.P_334_RunsAnalysis_3.Text = "Runs Analysis"
        '
        'Menu_Graphics_Forecasting_SerialCorrelation
        '
        Me.Menu_Graphics_Forecasting_SerialCorrelation.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_153_LinReg1c, Me.ToolStripMenuItem86, Me.P_157_MultReg1c, Me.P_382_BasMultReg1e, Me.P_286_MultRegSC1e, Me.P_158_RobReg1c, Me.P_159_SubSel2})
        Me.Menu_Graphics_Forecasting_SerialCorrelation.Name = "Menu_Graphics_Forecasting_SerialCorrelation"
        Me.Menu_Graphics_Forecasting_SerialCorrelation.Text = "Serial Correlation"
        '
        'P_153_LinReg1c
        '
        Me.P_153_LinReg1c.Name = "P_153_LinReg1c"
        Me.P_153_LinReg1c.Text = "Lin Reg1c"
        '
        'ToolStripMenuItem86
        '
        Me.ToolStripMenuItem86.Name = "ToolStripMenuItem86"
        '
        'P_157_MultReg1c
        '
        Me.P_157_MultReg1c.Name = "P_157_MultReg1c"
        Me.P_157_MultReg1c.Text = "Mult Reg1c"
        '
        'P_382_BasMultReg1e
        '
        Me.P_382_BasMultReg1e.Name = "P_382_BasMultReg1e"
        Me.P_382_BasMultReg1e.Text = "Bas Mult Reg1e"
        '
        'P_286_MultRegSC1e
        '
        Me.P_286_MultRegSC1e.Name = "P_286_MultRegSC1e"
        Me.P_286_MultRegSC1e.Text = "Mult Reg SC1e"
        '
        'P_158_RobReg1c
        '
        Me.P_158_RobReg1c.Name = "P_158_RobReg1c"
        Me.P_158_RobReg1c.Text = "Rob Reg1c"
        '
        'P_159_SubSel2
        '
        Me.P_159_SubSel2.Name = "P_159_SubSel2"
        Me.P_159_SubSel2.Text = "Sub Sel2"
        '
        'Menu_Graphics_Forecasting_Spectrum
        '
        Me.Menu_Graphics_Forecasting_Spectrum.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_042_TSSA_2, Me.P_043_TSARMA_4})
        Me.Menu_Graphics_Forecasting_Spectrum.Name = "Menu_Graphics_Forecasting_Spectrum"
        Me.Menu_Graphics_Forecasting_Spectrum.Text = "Spectrum"
        '
        'P_042_TSSA_2
        '
        Me.P_042_TSSA_2.Name = "P_042_TSSA_2"
        Me.P_042_TSSA_2.Text = "TSSA"
        '
        'P_043_TSARMA_4
        '
        Me.P_043_TSARMA_4.Name = "P_043_TSARMA_4"
        Me.P_043_TSARMA_4.Text = "TSARMA"
        '
        'Menu_Graphics_ForestPlots
        '
        Me.Menu_Graphics_ForestPlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_179_MetaCProp_2, Me.P_181_MetaHazRat_2, Me.P_180_MetaMeans_2, Me.P_178_MetaProp_2, Me.P_011_FunctionPlot_3, Me.ToolStripMenuItem39})
        Me.Menu_Graphics_ForestPlots.Name = "Menu_Graphics_ForestPlots"
        Me.Menu_Graphics_ForestPlots.Text = "Forest Plots"
        '
        'P_179_MetaCProp_2
        '
        Me.P_179_MetaCProp_2.Name = "P_179_MetaCProp_2"
        Me.P_179_MetaCProp_2.Text = "Meta C Prop"
        '
        'P_181_MetaHazRat_2
        '
        Me.P_181_MetaHazRat_2.Name = "P_181_MetaHazRat_2"
        Me.P_181_MetaHazRat_2.Text = "Meta Haz Rat"
        '
        'P_180_MetaMeans_2
        '
        Me.P_180_MetaMeans_2.Name = "P_180_MetaMeans_2"
        Me.P_180_MetaMeans_2.Text = "Meta Means"
        '
        'P_178_MetaProp_2
        '
        Me.P_178_MetaProp_2.Name = "P_178_MetaProp_2"
        Me.P_178_MetaProp_2.Text = "Meta Prop"
        '
        'P_011_FunctionPlot_3
        '
        Me.P_011_FunctionPlot_3.Name = "P_011_FunctionPlot_3"
        Me.P_011_FunctionPlot_3.Text = "Function Plot"
        '
        'ToolStripMenuItem39
        '
        Me.ToolStripMenuItem39.Name = "ToolStripMenuItem39"
        '
        'Menu_Graphics_Histograms
        '
        Me.Menu_Graphics_Histograms.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_078_Histogram, Me.P_176_HistogramComp, Me.P_115_HistogramComp2, Me.ToolStripMenuItem70, Me.P_116_CombPlot_5, Me.P_117_CombPlot2_5, Me.ToolStripMenuItem73, Me.P_261_Circular_4, Me.P_330_Capability3, Me.P_150_KapMeier_2})
        Me.Menu_Graphics_Histograms.Name = "Menu_Graphics_Histograms"
        Me.Menu_Graphics_Histograms.Text = "Histograms"
        '
        'P_078_Histogram
        '
        Me.P_078_Histogram.Name = "P_078_Histogram"
        Me.P_078_Histogram.Text = "Histogram"
        '
        'P_176_HistogramComp
        '
        Me.P_176_HistogramComp.Name = "P_176_HistogramComp"
        Me.P_176_HistogramComp.Text = "Histogram Comp"
        '
        'P_115_HistogramComp2
        '
        Me.P_115_HistogramComp2.Name = "P_115_HistogramComp2"
        Me.P_115_HistogramComp2.Text = "Histogram Comp2"
        '
        'ToolStripMenuItem70
        '
        Me.ToolStripMenuItem70.Name = "ToolStripMenuItem70"
        '
        'P_116_CombPlot_5
        '
        Me.P_116_CombPlot_5.Name = "P_116_CombPlot_5"
        Me.P_116_CombPlot_5.Text = "Comb Plot"
        '
        'P_117_CombPlot2_5
        '
        Me.P_117_CombPlot2_5.Name = "P_117_CombPlot2_5"
        Me.P_117_CombPlot2_5.Text = "Comb Plot2"
        '
        'ToolStripMenuItem73
        '
        Me.ToolStripMenuItem73.Name = "ToolStripMenuItem73"
        '
        'P_261_Circular_4
        '
        Me.P_261_Circular_4.Name = "P_261_Circular_4"
        Me.P_261_Circular_4.Text = "Circular"
        '
        'P_330_Capability3
        '
        Me.P_330_Capability3.Name = "P_330_Capability3"
        Me.P_330_Capability3.Text = "Capability3"
        '
        'P_150_KapMeier_2
        '
        Me.P_150_KapMeier_2.Name = "P_150_KapMeier_2"
        Me.P_150_KapMeier_2.Text = "Kap Meier"
        '
        'Menu_Graphics_LinePlots
        '
        Me.Menu_Graphics_LinePlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_118_LinePlot, Me.P_119_LinePlot2, Me.ToolStripSeparator41, Me.P_314_3DLineChart, Me.P_315_3DLineChart2, Me.ToolStripSeparator9, Me.P_120_MosaicPlots})
        Me.Menu_Graphics_LinePlots.Name = "Menu_Graphics_LinePlots"
        Me.Menu_Graphics_LinePlots.Text = "Line Plots"
        '
        'P_118_LinePlot
        '
        Me.P_118_LinePlot.Name = "P_118_LinePlot"
        Me.P_118_LinePlot.Text = "Line Plot"
        '
        'P_119_LinePlot2
        '
        Me.P_119_LinePlot2.Name = "P_119_LinePlot2"
        Me.P_119_LinePlot2.Text = "Line Plot2"
        '
        'ToolStripSeparator41
        '
        Me.ToolStripSeparator41.Name = "ToolStripSeparator41"
        '
        'P_314_3DLineChart
        '
        Me.P_314_3DLineChart.Name = "P_314_3DLineChart"
        Me.P_314_3DLineChart.Text = "3 D Line Chart"
        '
        'P_315_3DLineChart2
        '
        Me.P_315_3DLineChart2.Name = "P_315_3DLineChart2"
        Me.P_315_3DLineChart2.Text = "3 D Line Chart2"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        '
        'P_120_MosaicPlots
        '
        Me.P_120_MosaicPlots.Name = "P_120_MosaicPlots"
        Me.P_120_MosaicPlots.Text = "Mosaic Plots"
        '
        'Menu_Graphics_PercentilePlots
        '
        Me.Menu_Graphics_PercentilePlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_079_PctPlot, Me.P_113_PctPlot2, Me.ToolStripSeparator31, Me.P_116_CombPlot_6, Me.P_117_CombPlot2_6, Me.P_089_PieChart_1, Me.ToolStripMenuItem63})
        Me.Menu_Graphics_PercentilePlots.Name = "Menu_Graphics_PercentilePlots"
        Me.Menu_Graphics_PercentilePlots.Text = "Percentile Plots"
        '
        'P_079_PctPlot
        '
        Me.P_079_PctPlot.Name = "P_079_PctPlot"
        Me.P_079_PctPlot.Text = "Pct Plot"
        '
        'P_113_PctPlot2
        '
        Me.P_113_PctPlot2.Name = "P_113_PctPlot2"
        Me.P_113_PctPlot2.Text = "Pct Plot2"
        '
        'ToolStripSeparator31
        '
        Me.ToolStripSeparator31.Name = "ToolStripSeparator31"
        '
        'P_116_CombPlot_6
        '
        Me.P_116_CombPlot_6.Name = "P_116_CombPlot_6"
        Me.P_116_CombPlot_6.Text = "Comb Plot"
        '
        'P_117_CombPlot2_6
        '
        Me.P_117_CombPlot2_6.Name = "P_117_CombPlot2_6"
        Me.P_117_CombPlot2_6.Text = "Comb Plot2"
        '
        'P_089_PieChart_1
        '
        Me.P_089_PieChart_1.Name = "P_089_PieChart_1"
        Me.P_089_PieChart_1.Text = "Pie Chart"
        '
        'ToolStripMenuItem63
        '
        Me.ToolStripMenuItem63.Name = "ToolStripMenuItem63"
        '
        'Menu_Graphics_ProbabilityPlots
        '
        Me.Menu_Graphics_ProbabilityPlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_340_NormProbPlot, Me.P_341_WeibullProbPlot, Me.ToolStripSeparator26, Me.P_345_ChiSquareProbPlot, Me.P_343_ExponentialProbPlot, Me.P_344_GammaProbPlot, Me.P_346_HalfNormalProbPlot, Me.P_347_LognormalProbPlot, Me.P_342_UniformProbPlot, Me.ToolStripMenuItem80, Me.P_348_ProbPlotCompare})
        Me.Menu_Graphics_ProbabilityPlots.Name = "Menu_Graphics_ProbabilityPlots"
        Me.Menu_Graphics_ProbabilityPlots.Text = "Probability Plots"
        '
        'P_340_NormProbPlot
        '
        Me.P_340_NormProbPlot.Name = "P_340_NormProbPlot"
        Me.P_340_NormProbPlot.Text = "Norm Prob Plot"
        '
        'P_341_WeibullProbPlot
        '
        Me.P_341_WeibullProbPlot.Name = "P_341_WeibullProbPlot"
        Me.P_341_WeibullProbPlot.Text = "Weibull Prob Plot"
        '
        'ToolStripSeparator26
        '
        Me.ToolStripSeparator26.Name = "ToolStripSeparator26"
        '
        'P_345_ChiSquareProbPlot
        '
        Me.P_345_ChiSquareProbPlot.Name = "P_345_ChiSquareProbPlot"
        Me.P_345_ChiSquareProbPlot.Text = "Chi Square Prob Plot"
        '
        'P_343_ExponentialProbPlot
        '
        Me.P_343_ExponentialProbPlot.Name = "P_343_ExponentialProbPlot"
        Me.P_343_ExponentialProbPlot.Text = "Exponential Prob Plot"
        '
        'P_344_GammaProbPlot
        '
        Me.P_344_GammaProbPlot.Name = "P_344_GammaProbPlot"
        Me.P_344_GammaProbPlot.Text = "Gamma Prob Plot"
        '
        'P_346_HalfNormalProbPlot
        '
        Me.P_346_HalfNormalProbPlot.Name = "P_346_HalfNormalProbPlot"
        Me.P_346_HalfNormalProbPlot.Text = "Half Normal Prob Plot"
        '
        'P_347_LognormalProbPlot
        '
        Me.P_347_LognormalProbPlot.Name = "P_347_LognormalProbPlot"
        Me.P_347_LognormalProbPlot.Text = "Lognormal Prob Plot"
        '
        'P_342_UniformProbPlot
        '
        Me.P_342_UniformProbPlot.Name = "P_342_UniformProbPlot"
        Me.P_342_UniformProbPlot.Text = "Uniform Prob Plot"
        '
        'ToolStripMenuItem80
        '
        Me.ToolStripMenuItem80.Name = "ToolStripMenuItem80"
        '
        'P_348_ProbPlotCompare
        '
        Me.P_348_ProbPlotCompare.Name = "P_348_ProbPlotCompare"
        Me.P_348_ProbPlotCompare.Text = "Prob Plot Compare"
        '
        'Menu_Graphics_QCCharts
        '
        Me.Menu_Graphics_QCCharts.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_321_XbarRChart1, Me.P_322_XbarSChart1, Me.P_323_XbarChart1, Me.ToolStripMenuItem43, Me.P_324_RChart1, Me.P_325_sChart1, Me.ToolStripMenuItem81, Me.P_326_CUSUMChart1, Me.P_327_MoveAveChart1, Me.P_328_EWMAChart1, Me.ToolStripMenuItem82, Me.P_329_IndMoveRangeChart1, Me.P_187_LevJenChart_2, Me.ToolStripMenuItem83, Me.P_352_PChart1, Me.P_353_NPChart1, Me.P_354_CChart1, Me.P_355_UChart1, Me.ToolStripMenuItem84, Me.P_330_Capability1, Me.P_333_LagPlot_3, Me.P_063_ParetoCharts_2, Me.P_334_RunsAnalysis_4})
        Me.Menu_Graphics_QCCharts.Name = "Menu_Graphics_QCCharts"
        Me.Menu_Graphics_QCCharts.Text = "QC Charts"
        '
        'P_321_XbarRChart1
        '
        Me.P_321_XbarRChart1.Name = "P_321_XbarRChart1"
        Me.P_321_XbarRChart1.Text = "Xbar R Chart1"
        '
        'P_322_XbarSChart1
        '
        Me.P_322_XbarSChart1.Name = "P_322_XbarSChart1"
        Me.P_322_XbarSChart1.Text = "Xbar S Chart1"
        '
        'P_323_XbarChart1
        '
        Me.P_323_XbarChart1.Name = "P_323_XbarChart1"
        Me.P_323_XbarChart1.Text = "Xbar Chart1"
        '
        'ToolStripMenuItem43
        '
        Me.ToolStripMenuItem43.Name = "ToolStripMenuItem43"
        '
        'P_324_RChart1
        '
        Me.P_324_RChart1.Name = "P_324_RChart1"
        Me.P_324_RChart1.Text = "R Chart1"
        '
        'P_325_sChart1
        '
        Me.P_325_sChart1.Name = "P_325_sChart1"
        Me.P_325_sChart1.Text = "s Chart1"
        '
        'ToolStripMenuItem81
        '
        Me.ToolStripMenuItem81.Name = "ToolStripMenuItem81"
        '
        'P_326_CUSUMChart1
        '
        Me.P_326_CUSUMChart1.Name = "P_326_CUSUMChart1"
        Me.P_326_CUSUMChart1.Text = "CUSUM Chart1"
        '
        'P_327_MoveAveChart1
        '
        Me.P_327_MoveAveChart1.Name = "P_327_MoveAveChart1"
        Me.P_327_MoveAveChart1.Text = "Move Ave Chart1"
        '
        'P_328_EWMAChart1
        '
        Me.P_328_EWMAChart1.Name = "P_328_EWMAChart1"
        Me.P_328_EWMAChart1.Text = "EWMA Chart1"
        '
        'ToolStripMenuItem82
        '
        Me.ToolStripMenuItem82.Name = "ToolStripMenuItem82"
        '
        'P_329_IndMoveRangeChart1
        '
        Me.P_329_IndMoveRangeChart1.Name = "P_329_IndMoveRangeChart1"
        Me.P_329_IndMoveRangeChart1.Text = "Ind Move Range Chart1"
        '
        'P_187_LevJenChart_2
        '
        Me.P_187_LevJenChart_2.Name = "P_187_LevJenChart_2"
        Me.P_187_LevJenChart_2.Text = "Lev Jen Chart"
        '
        'ToolStripMenuItem83
        '
        Me.ToolStripMenuItem83.Name = "ToolStripMenuItem83"
        '
        'P_352_PChart1
        '
        Me.P_352_PChart1.Name = "P_352_PChart1"
        Me.P_352_PChart1.Text = "P Chart1"
        '
        'P_353_NPChart1
        '
        Me.P_353_NPChart1.Name = "P_353_NPChart1"
        Me.P_353_NPChart1.Text = "NP Chart1"
        '
        'P_354_CChart1
        '
        Me.P_354_CChart1.Name = "P_354_CChart1"
        Me.P_354_CChart1.Text = "C Chart1"
        '
        'P_355_UChart1
        '
        Me.P_355_UChart1.Name = "P_355_UChart1"
        Me.P_355_UChart1.Text = "U Chart1"
        '
        'ToolStripMenuItem84
        '
        Me.ToolStripMenuItem84.Name = "ToolStripMenuItem84"
        '
        'P_330_Capability1
        '
        Me.P_330_Capability1.Name = "P_330_Capability1"
        Me.P_330_Capability1.Text = "Capability1"
        '
        'P_333_LagPlot_3
        '
        Me.P_333_LagPlot_3.Name = "P_333_LagPlot_3"
        Me.P_333_LagPlot_3.Text = "Lag Plot"
        '
        'P_063_ParetoCharts_2
        '
        Me.P_063_ParetoCharts_2.Name = "P_063_ParetoCharts_2"
        Me.P_063_ParetoCharts_2.Text = "Pareto Charts"
        '
        'P_334_RunsAnalysis_4
        '
        Me.P_334_RunsAnalysis_4.Name = "P_334_RunsAnalysis_4"
        Me.P_334_RunsAnalysis_4.Text = "Runs Analysis"
        '
        'Menu_Graphics_ROC
        '
        Me.Menu_Graphics_ROC.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_377_ROC_One1c, Me.ToolStripSeparator25, Me.P_379_TwoROCpaired2, Me.P_378_TwoROCIndGrp2, Me.ToolStripSeparator130, Me.P_182_ROCCurve_2, Me.ToolStripMenuItem48})
        Me.Menu_Graphics_ROC.Name = "Menu_Graphics_ROC"
        Me.Menu_Graphics_ROC.Text = "ROC"
        '
        'P_377_ROC_One1c
        '
        Me.P_377_ROC_One1c.Name = "P_377_ROC_One1c"
        Me.P_377_ROC_One1c.Text = "ROC One1c"
        '
        'ToolStripSeparator25
        '
        Me.ToolStripSeparator25.Name = "ToolStripSeparator25"
        '
        'P_379_TwoROCpaired2
        '
        Me.P_379_TwoROCpaired2.Name = "P_379_TwoROCpaired2"
        Me.P_379_TwoROCpaired2.Text = "Two RO Cpaired2"
        '
        'P_378_TwoROCIndGrp2
        '
        Me.P_378_TwoROCIndGrp2.Name = "P_378_TwoROCIndGrp2"
        Me.P_378_TwoROCIndGrp2.Text = "Two ROC Ind Grp2"
        '
        'ToolStripSeparator130
        '
        Me.ToolStripSeparator130.Name = "ToolStripSeparator130"
        '
        'P_182_ROCCurve_2
        '
        Me.P_182_ROCCurve_2.Name = "P_182_ROCCurve_2"
        Me.P_182_ROCCurve_2.Text = "ROC Curve"
        '
        'ToolStripMenuItem48
        '
        Me.ToolStripMenuItem48.Name = "ToolStripMenuItem48"
        '
        'Menu_Graphics_ScatterPlots
        '
        Me.Menu_Graphics_ScatterPlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_081_ScatPlot, Me.P_091_3DScatPlot_1, Me.ToolStripMenuItem54, Me.P_387_ScatPlotError_1, Me.P_388_ScatPlotErrorSummary_1, Me.ToolStripMenuItem44, Me.P_107_ScatPlotMat, Me.P_019_ScatPlotMatCF_3, Me.ToolStripSeparator67, Me.P_333_LagPlot_1})
        Me.Menu_Graphics_ScatterPlots.Name = "Menu_Graphics_ScatterPlots"
        Me.Menu_Graphics_ScatterPlots.Text = "Scatter Plots"
        '
        'P_081_ScatPlot
        '
        Me.P_081_ScatPlot.Name = "P_081_ScatPlot"
        Me.P_081_ScatPlot.Text = "Scat Plot"
        '
        'P_091_3DScatPlot_1
        '
        Me.P_091_3DScatPlot_1.Name = "P_091_3DScatPlot_1"
        Me.P_091_3DScatPlot_1.Text = "3 D Scat Plot"
        '
        'ToolStripMenuItem54
        '
        Me.ToolStripMenuItem54.Name = "ToolStripMenuItem54"
        '
        'P_387_ScatPlotError_1
        '
        Me.P_387_ScatPlotError_1.Name = "P_387_ScatPlotError_1"
        Me.P_387_ScatPlotError_1.Text = "Scat Plot Error"
        '
        'P_388_ScatPlotErrorSummary_1
        '
        Me.P_388_ScatPlotErrorSummary_1.Name = "P_388_ScatPlotErrorSummary_1"
        Me.P_388_ScatPlotErrorSummary_1.Text = "Scat Plot Error Summary"
        '
        'ToolStripMenuItem44
        '
        Me.ToolStripMenuItem44.Name = "ToolStripMenuItem44"
        '
        'P_107_ScatPlotMat
        '
        Me.P_107_ScatPlotMat.Name = "P_107_ScatPlotMat"
        Me.P_107_ScatPlotMat.Text = "Scat Plot Mat"
        '
        'P_019_ScatPlotMatCF_3
        '
        Me.P_019_ScatPlotMatCF_3.Name = "P_019_ScatPlotMatCF_3"
        Me.P_019_ScatPlotMatCF_3.Text = "Scat Plot Mat CF"
        '
        'ToolStripSeparator67
        '
        Me.ToolStripSeparator67.Name = "ToolStripSeparator67"
        '
        'P_333_LagPlot_1
        '
        Me.P_333_LagPlot_1.Name = "P_333_LagPlot_1"
        Me.P_333_LagPlot_1.Text = "Lag Plot"
        '
        'Menu_Graphics_StemLeaf
        '
        Me.Menu_Graphics_StemLeaf.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_319_StemLeaf0, Me.P_320_StemLeafBB3})
        Me.Menu_Graphics_StemLeaf.Name = "Menu_Graphics_StemLeaf"
        Me.Menu_Graphics_StemLeaf.Text = "Stem Leaf"
        '
        'P_319_StemLeaf0
        '
        Me.P_319_StemLeaf0.Name = "P_319_StemLeaf0"
        Me.P_319_StemLeaf0.Text = "Stem Leaf0"
        '
        'P_320_StemLeafBB3
        '
        Me.P_320_StemLeafBB3.Name = "P_320_StemLeafBB3"
        Me.P_320_StemLeafBB3.Text = "Stem Leaf BB3"
        '
        'Menu_Graphics_SurfacePlots
        '
        Me.Menu_Graphics_SurfacePlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_092_3DSurfacePlot_2, Me.ToolStripMenuItem15, Me.P_075_ContourPlot2, Me.P_028_RSReg1c, Me.ToolStripSeparator8})
        Me.Menu_Graphics_SurfacePlots.Name = "Menu_Graphics_SurfacePlots"
        Me.Menu_Graphics_SurfacePlots.Text = "Surface Plots"
        '
        'P_092_3DSurfacePlot_2
        '
        Me.P_092_3DSurfacePlot_2.Name = "P_092_3DSurfacePlot_2"
        Me.P_092_3DSurfacePlot_2.Text = "3 D Surface Plot"
        '
        'ToolStripMenuItem15
        '
        Me.ToolStripMenuItem15.Name = "ToolStripMenuItem15"
        '
        'P_075_ContourPlot2
        '
        Me.P_075_ContourPlot2.Name = "P_075_ContourPlot2"
        Me.P_075_ContourPlot2.Text = "Contour Plot2"
        '
        'P_028_RSReg1c
        '
        Me.P_028_RSReg1c.Name = "P_028_RSReg1c"
        Me.P_028_RSReg1c.Text = "RS Reg1c"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        '
        'Menu_Graphics_TimeSeries
        '
        Me.Menu_Graphics_TimeSeries.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Graphics_TimeSeries_Autocorr, Me.Menu_Graphics_TimeSeries_Crosscorr2, Me.Menu_Graphics_TimeSeries_Data, Me.Menu_Graphics_TimeSeries_Decomp, Me.Menu_Graphics_TimeSeries_Forecast, Me.Menu_Graphics_TimeSeries_PartialAutocorr, Me.Menu_Graphics_TimeSeries_Periodograms, Me.Menu_Graphics_TimeSeries_Runs, Me.Menu_Graphics_TimeSeries_SerialCorrelation, Me.Menu_Graphics_TimeSeries_Spectrum})
        Me.Menu_Graphics_TimeSeries.Name = "Menu_Graphics_TimeSeries"
        Me.Menu_Graphics_TimeSeries.Text = "Time Series"
        '
        'Menu_Graphics_TimeSeries_Autocorr
        '
        Me.Menu_Graphics_TimeSeries_Autocorr.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_035_AutoCorr_2b, Me.ToolStripSeparator48, Me.P_034_ARIMA_2b, Me.P_036_AutoARMA_2b, Me.P_043_TSARMA_2b})
        Me.Menu_Graphics_TimeSeries_Autocorr.Name = "Menu_Graphics_TimeSeries_Autocorr"
        Me.Menu_Graphics_TimeSeries_Autocorr.Text = "Autocorr"
        '
        'P_035_AutoCorr_2b
        '
        Me.P_035_AutoCorr_2b.Name = "P_035_AutoCorr_2b"
        Me.P_035_AutoCorr_2b.Text = "Auto Corr"
        '
        'ToolStripSeparator48
        '
        Me.ToolStripSeparator48.Name = "ToolStripSeparator48"
        '
        'P_034_ARIMA_2b
        '
        Me.P_034_ARIMA_2b.Name = "P_034_ARIMA_2b"
        Me.P_034_ARIMA_2b.Text = "ARIMA"
        '
        'P_036_AutoARMA_2b
        '
        Me.P_036_AutoARMA_2b.Name = "P_036_AutoARMA_2b"
        Me.P_036_AutoARMA_2b.Text = "Auto ARMA"
        '
        'P_043_TSARMA_2b
        '
        Me.P_043_TSARMA_2b.Name = "P_043_TSARMA_2b"
        Me.P_043_TSARMA_2b.Text = "TSARMA"
        '
        'Menu_Graphics_TimeSeries_Crosscorr2
        '
        Me.Menu_Graphics_TimeSeries_Crosscorr2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_037_CrossCorr_2b})
        Me.Menu_Graphics_TimeSeries_Crosscorr2.Name = "Menu_Graphics_TimeSeries_Crosscorr2"
        Me.Menu_Graphics_TimeSeries_Crosscorr2.Text = "Crosscorr2"
        '
        'P_037_CrossCorr_2b
        '
        Me.P_037_CrossCorr_2b.Name = "P_037_CrossCorr_2b"
        Me.P_037_CrossCorr_2b.Text = "Cross Corr"
        '
        'Menu_Graphics_TimeSeries_Data
        '
        Me.Menu_Graphics_TimeSeries_Data.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_035_AutoCorr_4b, Me.P_037_CrossCorr_3b, Me.P_042_TSSA_3b, Me.P_043_TSARMA_3b})
        Me.Menu_Graphics_TimeSeries_Data.Name = "Menu_Graphics_TimeSeries_Data"
        Me.Menu_Graphics_TimeSeries_Data.Text = "Data"
        '
        'P_035_AutoCorr_4b
        '
        Me.P_035_AutoCorr_4b.Name = "P_035_AutoCorr_4b"
        Me.P_035_AutoCorr_4b.Text = "Auto Corr"
        '
        'P_037_CrossCorr_3b
        '
        Me.P_037_CrossCorr_3b.Name = "P_037_CrossCorr_3b"
        Me.P_037_CrossCorr_3b.Text = "Cross Corr"
        '
        'P_042_TSSA_3b
        '
        Me.P_042_TSSA_3b.Name = "P_042_TSSA_3b"
        Me.P_042_TSSA_3b.Text = "TSSA"
        '
        'P_043_TSARMA_3b
        '
        Me.P_043_TSARMA_3b.Name = "P_043_TSARMA_3b"
        Me.P_043_TSARMA_3b.Text = "TSARMA"
        '
        'Menu_Graphics_TimeSeries_Decomp
        '
        Me.Menu_Graphics_TimeSeries_Decomp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_038_TSDecomp_3b})
        Me.Menu_Graphics_TimeSeries_Decomp.Name = "Menu_Graphics_TimeSeries_Decomp"
        Me.Menu_Graphics_TimeSeries_Decomp.Text = "Decomp"
        '
        'P_038_TSDecomp_3b
        '
        Me.P_038_TSDecomp_3b.Name = "P_038_TSDecomp_3b"
        Me.P_038_TSDecomp_3b.Text = "TS Decomp"
        '
        'Menu_Graphics_TimeSeries_Forecast
        '
        Me.Menu_Graphics_TimeSeries_Forecast.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_034_ARIMA_3b, Me.P_036_AutoARMA_3b, Me.P_038_TSDecomp_2b, Me.P_039_TSESH_2b, Me.P_040_TSEST_2b, Me.P_041_TSESTS_2b, Me.P_333_LagPlot_2b})
        Me.Menu_Graphics_TimeSeries_Forecast.Name = "Menu_Graphics_TimeSeries_Forecast"
        Me.Menu_Graphics_TimeSeries_Forecast.Text = "Forecast"
        '
        'P_034_ARIMA_3b
        '
        Me.P_034_ARIMA_3b.Name = "P_034_ARIMA_3b"
        Me.P_034_ARIMA_3b.Text = "ARIMA"
        '
        'P_036_AutoARMA_3b
        '
        Me.P_036_AutoARMA_3b.Name = "P_036_AutoARMA_3b"
        Me.P_036_AutoARMA_3b.Text = "Auto ARMA"
        '
        'P_038_TSDecomp_2b
        '
        Me.P_038_TSDecomp_2b.Name = "P_038_TSDecomp_2b"
        Me.P_038_TSDecomp_2b.Text = "TS Decomp"
        '
        'P_039_TSESH_2b
        '
        Me.P_039_TSESH_2b.Name = "P_039_TSESH_2b"
        Me.P_039_TSESH_2b.Text = "TSESH"
        '
        'P_040_TSEST_2b
        '
        Me.P_040_TSEST_2b.Name = "P_040_TSEST_2b"
        Me.P_040_TSEST_2b.Text = "TSEST"
        '
        'P_041_TSESTS_2b
        '
        Me.P_041_TSESTS_2b.Name = "P_041_TSESTS_2b"
        Me.P_041_TSESTS_2b.Text = "TSESTS"
        '
        'P_333_LagPlot_2b
        '
        Me.P_333_LagPlot_2b.Name = "P_333_LagPlot_2b"
        Me.P_333_LagPlot_2b.Text = "Lag Plot"
        '
        'Menu_Graphics_TimeSeries_PartialAutocorr
        '
        Me.Menu_Graphics_TimeSeries_PartialAutocorr.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_035_AutoCorr_3b})
        Me.Menu_Graphics_TimeSeries_PartialAutocorr.Name = "Menu_Graphics_TimeSeries_PartialAutocorr"
        Me.Menu_Graphics_TimeSeries_PartialAutocorr.Text = "Partial Autocorr"
        '
        'P_035_AutoCorr_3b
        '
        Me.P_035_AutoCorr_3b.Name = "P_035_AutoCorr_3b"
        Me.P_035_AutoCorr_3b.Text = "Auto Corr"
        '
        'Menu_Graphics_TimeSeries_Periodograms
        '
        Me.Menu_Graphics_TimeSeries_Periodograms.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_042_TSSA_4b})
        Me.Menu_Graphics_TimeSeries_Periodograms.Name = "Menu_Graphics_TimeSeries_Periodograms"
        Me.Menu_Graphics_TimeSeries_Periodograms.Text = "Periodograms"
        '
        'P_042_TSSA_4b
        '
        Me.P_042_TSSA_4b.Name = "P_042_TSSA_4b"
        Me.P_042_TSSA_4b.Text = "TSSA"
        '
        'Menu_Graphics_TimeSeries_Runs
        '
        Me.Menu_Graphics_TimeSeries_Runs.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_334_RunsAnalysis_3b})
        Me.Menu_Graphics_TimeSeries_Runs.Name = "Menu_Graphics_TimeSeries_Runs"
        Me.Menu_Graphics_TimeSeries_Runs.Text = "Runs"
        '
        'P_334_RunsAnalysis_3b
        '
        Me.P_334_RunsAnalysis_3b.Name = "P_334_RunsAnalysis_3b"
        Me.P_334_RunsAnalysis_3b.Text = "Runs Analysis"
        '
        'Menu_Graphics_TimeSeries_SerialCorrelation
        '
        Me.Menu_Graphics_TimeSeries_SerialCorrelation.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_153_LinReg1c2, Me.ToolStripSeparator131, Me.P_157_MultReg1c2, Me.P_382_BasMultReg1e2, Me.P_286_MultRegSC1e2, Me.P_158_RobReg1c2, Me.P_159_SubSel2b})
        Me.Menu_Graphics_TimeSeries_SerialCorrelation.Name = "Menu_Graphics_TimeSeries_SerialCorrelation"
        Me.Menu_Graphics_TimeSeries_SerialCorrelation.Text = "Serial Correlation"
        '
        'P_153_LinReg1c2
        '
        Me.P_153_LinReg1c2.Name = "P_153_LinReg1c2"
        Me.P_153_LinReg1c2.Text = "Lin Reg1c2"
        '
        'ToolStripSeparator131
        '
        Me.ToolStripSeparator131.Name = "ToolStripSeparator131"
        '
        'P_157_MultReg1c2
        '
        Me.P_157_MultReg1c2.Name = "P_157_MultReg1c2"
        Me.P_157_MultReg1c2.Text = "Mult Reg1c2"
        '
        'P_382_BasMultReg1e2
        '
        Me.P_382_BasMultReg1e2.Name = "P_382_BasMultReg1e2"
        Me.P_382_BasMultReg1e2.Text = "Bas Mult Reg1e2"
        '
        'P_286_MultRegSC1e2
        '
        Me.P_286_MultRegSC1e2.Name = "P_286_MultRegSC1e2"
        Me.P_286_MultRegSC1e2.Text = "Mult Reg SC1e2"
        '
        'P_158_RobReg1c2
        '
        Me.P_158_RobReg1c2.Name = "P_158_RobReg1c2"
        Me.P_158_RobReg1c2.Text = "Rob Reg1c2"
        '
        'P_159_SubSel2b
        '
        Me.P_159_SubSel2b.Name = "P_159_SubSel2b"
        Me.P_159_SubSel2b.Text = "Sub Sel2b"
        '
        'Menu_Graphics_TimeSeries_Spectrum
        '
        Me.Menu_Graphics_TimeSeries_Spectrum.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_042_TSSA_2b, Me.P_043_TSARMA_4b, Me.ToolStripSeparator63})
        Me.Menu_Graphics_TimeSeries_Spectrum.Name = "Menu_Graphics_TimeSeries_Spectrum"
        Me.Menu_Graphics_TimeSeries_Spectrum.Text = "Spectrum"
        '
        'P_042_TSSA_2b
        '
        Me.P_042_TSSA_2b.Name = "P_042_TSSA_2b"
        Me.P_042_TSSA_2b.Text = "TSSA"
        '
        'P_043_TSARMA_4b
        '
        Me.P_043_TSARMA_4b.Name = "P_043_TSARMA_4b"
        Me.P_043_TSARMA_4b.Text = "TSARMA"
        '
        'ToolStripSeparator63
        '
        Me.ToolStripSeparator63.Name = "ToolStripSeparator63"
        '
        'Menu_Graphics_3DPlots
        '
        Me.Menu_Graphics_3DPlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_091_3DScatPlot_2, Me.P_092_3DSurfacePlot_1, Me.ToolStripSeparator43, Me.P_309_3DBarChart_2, Me.P_310_3DBarChart2_2, Me.ToolStripSeparator42, Me.P_314_3DLineChart_2, Me.P_315_3DLineChart2_2, Me.ToolStripSeparator57})
        Me.Menu_Graphics_3DPlots.Name = "Menu_Graphics_3DPlots"
        Me.Menu_Graphics_3DPlots.Text = "3 D Plots"
        '
        'P_091_3DScatPlot_2
        '
        Me.P_091_3DScatPlot_2.Name = "P_091_3DScatPlot_2"
        Me.P_091_3DScatPlot_2.Text = "3 D Scat Plot"
        '
        'P_092_3DSurfacePlot_1
        '
        Me.P_092_3DSurfacePlot_1.Name = "P_092_3DSurfacePlot_1"
        Me.P_092_3DSurfacePlot_1.Text = "3 D Surface Plot"
        '
        'ToolStripSeparator43
        '
        Me.ToolStripSeparator43.Name = "ToolStripSeparator43"
        '
        'P_309_3DBarChart_2
        '
        Me.P_309_3DBarChart_2.Name = "P_309_3DBarChart_2"
        Me.P_309_3DBarChart_2.Text = "3 D Bar Chart"
        '
        'P_310_3DBarChart2_2
        '
        Me.P_310_3DBarChart2_2.Name = "P_310_3DBarChart2_2"
        Me.P_310_3DBarChart2_2.Text = "3 D Bar Chart2"
        '
        'ToolStripSeparator42
        '
        Me.ToolStripSeparator42.Name = "ToolStripSeparator42"
        '
        'P_314_3DLineChart_2
        '
        Me.P_314_3DLineChart_2.Name = "P_314_3DLineChart_2"
        Me.P_314_3DLineChart_2.Text = "3 D Line Chart"
        '
        'P_315_3DLineChart2_2
        '
        Me.P_315_3DLineChart2_2.Name = "P_315_3DLineChart2_2"
        Me.P_315_3DLineChart2_2.Text = "3 D Line Chart2"
        '
        'ToolStripSeparator57
        '
        Me.ToolStripSeparator57.Name = "ToolStripSeparator57"
        '
        'Menu_Graphics_FindProc
        '
        Me.Menu_Graphics_FindProc.Name = "Menu_Graphics_FindProc"
        Me.Menu_Graphics_FindProc.Text = "Find Proc"
        '
        'Menu_Tools_Data
        '
        Me.Menu_Tools_Data.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Tools_DataMatching})
        Me.Menu_Tools_Data.Name = "Menu_Tools_Data"
        Me.Menu_Tools_Data.Text = "Data"
        '
        'Menu_Tools_BoxCoxTransformation
        '
        Me.Menu_Tools_BoxCoxTransformation.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_300_BoxCoxSingle3, Me.P_301_BoxCoxMultiGroup3, Me.P_302_BoxCoxLinReg3, Me.ToolStripSeparator23, Me.P_260_DataMerge, Me.ToolStripMenuItem76, Me.P_093_DataReport, Me.P_023_DataScreening, Me.P_311_GrubbsTest1c, Me.ToolStripMenuItem72, Me.P_287_DataSim, Me.ToolStripMenuItem74})
        Me.Menu_Tools_BoxCoxTransformation.Name = "Menu_Tools_BoxCoxTransformation"
        Me.Menu_Tools_BoxCoxTransformation.Text = "Box Cox Transformation"
        '
        'P_300_BoxCoxSingle3
        '
        Me.P_300_BoxCoxSingle3.Name = "P_300_BoxCoxSingle3"
        Me.P_300_BoxCoxSingle3.Text = "Box Cox Single3"
        '
        'P_301_BoxCoxMultiGroup3
        '
        Me.P_301_BoxCoxMultiGroup3.Name = "P_301_BoxCoxMultiGroup3"
        Me.P_301_BoxCoxMultiGroup3.Text = "Box Cox Multi Group3"
        '
        'P_302_BoxCoxLinReg3
        '
        Me.P_302_BoxCoxLinReg3.Name = "P_302_BoxCoxLinReg3"
        Me.P_302_BoxCoxLinReg3.Text = "Box Cox Lin Reg3"
        '
        'ToolStripSeparator23
        '
        Me.ToolStripSeparator23.Name = "ToolStripSeparator23"
        '
        'P_260_DataMerge
        '
        Me.P_260_DataMerge.Name = "P_260_DataMerge"
        Me.P_260_DataMerge.Text = "Data Merge"
        '
        'ToolStripMenuItem76
        '
        Me.ToolStripMenuItem76.Name = "ToolStripMenuItem76"
        '
        'P_093_DataReport
        '
        Me.P_093_DataReport.Name = "P_093_DataReport"
        Me.P_093_DataReport.Text = "Data Report"
        '
        'P_023_DataScreening
        '
        Me.P_023_DataScreening.Name = "P_023_DataScreening"
        Me.P_023_DataScreening.Text = "Data Screening"
        '
        'P_311_GrubbsTest1c
        '
        Me.P_311_GrubbsTest1c.Name = "P_311_GrubbsTest1c"
        Me.P_311_GrubbsTest1c.Text = "Grubbs Test1c"
        '
        'ToolStripMenuItem72
        '
        Me.ToolStripMenuItem72.Name = "ToolStripMenuItem72"
        '
        'P_287_DataSim
        '
        Me.P_287_DataSim.Name = "P_287_DataSim"
        Me.P_287_DataSim.Text = "Data Sim"
        '
        'ToolStripMenuItem74
        '
        Me.ToolStripMenuItem74.Name = "ToolStripMenuItem74"
        '
        'Menu_Tools_DataMatching
        '
        Me.Menu_Tools_DataMatching.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_299_DataMatchGreedy, Me.P_297_DataMatchOptimal, Me.ToolStripSeparator157, Me.P_298_PropensityStrat, Me.ToolStripMenuItem77, Me.P_397_DescStatSumList2})
        Me.Menu_Tools_DataMatching.Name = "Menu_Tools_DataMatching"
        Me.Menu_Tools_DataMatching.Text = "Data Matching"
        '
        'P_299_DataMatchGreedy
        '
        Me.P_299_DataMatchGreedy.Name = "P_299_DataMatchGreedy"
        Me.P_299_DataMatchGreedy.Text = "Data Match Greedy"
        '
        'P_297_DataMatchOptimal
        '
        Me.P_297_DataMatchOptimal.Name = "P_297_DataMatchOptimal"
        Me.P_297_DataMatchOptimal.Text = "Data Match Optimal"
        '
        'ToolStripSeparator157
        '
        Me.ToolStripSeparator157.Name = "ToolStripSeparator157"
        '
        'P_298_PropensityStrat
        '
        Me.P_298_PropensityStrat.Name = "P_298_PropensityStrat"
        Me.P_298_PropensityStrat.Text = "Propensity Strat"
        '
        'ToolStripMenuItem77
        '
        Me.ToolStripMenuItem77.Name = "ToolStripMenuItem77"
        '
        'P_397_DescStatSumList2
        '
        Me.P_397_DescStatSumList2.Name = "P_397_DescStatSumList2"
        Me.P_397_DescStatSumList2.Text = "Desc Stat Sum List2"
        '
        'Menu_Tools_ClustRand
        '
        Me.Menu_Tools_ClustRand.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_424_ClustMeans_2, Me.P_425_ClustProps_2, Me.P_426_ClustRates_2, Me.ToolStripSeparator153, Me.P_184_TimeCalc_2})
        Me.Menu_Tools_ClustRand.Name = "Menu_Tools_ClustRand"
        Me.Menu_Tools_ClustRand.Text = "Clust Rand"
        '
        'P_424_ClustMeans_2
        '
        Me.P_424_ClustMeans_2.Name = "P_424_ClustMeans_2"
        Me.P_424_ClustMeans_2.Text = "Clust Means"
        '
        'P_425_ClustProps_2
        '
        Me.P_425_ClustProps_2.Name = "P_425_ClustProps_2"
        Me.P_425_ClustProps_2.Text = "Clust Props"
        '
        'P_426_ClustRates_2
        '
        Me.P_426_ClustRates_2.Name = "P_426_ClustRates_2"
        Me.P_426_ClustRates_2.Text = "Clust Rates"
        '
        'ToolStripSeparator153
        '
        Me.ToolStripSeparator153.Name = "ToolStripSeparator153"
        '
        'P_184_TimeCalc_2
        '
        Me.P_184_TimeCalc_2.Name = "P_184_TimeCalc_2"
        Me.P_184_TimeCalc_2.Text = "Time Calc"
        '
        'Menu_Analysis
        '
        Me.Menu_Analysis.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Analysis_ANOVA, Me.Menu_Analysis_MASSAppraisal, Me.Menu_Analysis_Clustering, Me.Menu_Analysis_Correlation, Me.Menu_Analysis_DiagnosticTests, Me.Menu_Analysis_DistFit, Me.Menu_Analysis_Forecasting, Me.Menu_Analysis_ItemAnalysis, Me.Menu_Analysis_MetaAnal, Me.Menu_Analysis_MethodComp, Me.Menu_Analysis_MixedModels, Me.Menu_Analysis_Multivariate, Me.Menu_Analysis_NonDetects, Me.Menu_Analysis_Nonparametrics, Me.Menu_Analysis_OperRes, Me.Menu_Analysis_Proportions, Me.Menu_Analysis_QC, Me.Menu_Analysis_RefIntervals, Me.Menu_Analysis_Regression, Me.Menu_Analysis_ROC, Me.Menu_Analysis_Survey, Me.Menu_Analysis_Survival, Me.Menu_Analysis_TimeSeries, Me.Menu_Analysis_TTest, Me.Menu_Analysis_TwoWayTables, Me.Menu_Analysis_FindProc, Me.Menu_Analysis_CurveFitting, Me.Menu_Analysis_DescriptiveStats, Me.Menu_Analysis_DOE, Me.Menu_Analysis_Reliability, Me.menuAnalysisRoc, Me.menuAnalysisSurvey, Me.MenuAnalysisTwoWayTables, Me.MenuAnalysisFindProc, Me.ToolStripMenuItem26, Me.ClustHeapMapMenuItem})
        Me.Menu_Analysis.Name = "Menu_Analysis"
        Me.Menu_Analysis.Text = "Analysis"
        '
        'Menu_Analysis_ANOVA
        '
        Me.Menu_Analysis_ANOVA.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_005_ANOVA1W_1, Me.P_301_BoxCox1Way, Me.ToolStripMenuItem66, Me.P_430_ANCOVA2G_1, Me.P_429_ANCOVA1W_1, Me.ToolStripSeparator155, Me.P_001_ANOVA, Me.Glm, Me.P_427_GLMFF, Me.P_108_RMANOVA, Me.ToolStripSeparator1, Me.P_004_MANOVA_2, Me.ToolStripSeparator2, Me.Doe2Ld, Me.P_262_NonDetects_1, Me.ToolStripSeparator22, Me.Auc})
        Me.Menu_Analysis_ANOVA.Name = "Menu_Analysis_ANOVA"
        Me.Menu_Analysis_ANOVA.Text = "ANOVA"
        '
        'P_005_ANOVA1W_1
        '
        Me.P_005_ANOVA1W_1.Name = "P_005_ANOVA1W_1"
        Me.P_005_ANOVA1W_1.Text = "ANOVA1 W"
        '
        'P_301_BoxCox1Way
        '
        Me.P_301_BoxCox1Way.Name = "P_301_BoxCox1Way"
        Me.P_301_BoxCox1Way.Text = "Box Cox1 Way"
        '
        'ToolStripMenuItem66
        '
        Me.ToolStripMenuItem66.Name = "ToolStripMenuItem66"
        '
        'P_430_ANCOVA2G_1
        '
        Me.P_430_ANCOVA2G_1.Name = "P_430_ANCOVA2G_1"
        Me.P_430_ANCOVA2G_1.Text = "ANCOVA2 G"
        '
        'P_429_ANCOVA1W_1
        '
        Me.P_429_ANCOVA1W_1.Name = "P_429_ANCOVA1W_1"
        Me.P_429_ANCOVA1W_1.Text = "ANCOVA1 W"
        '
        'ToolStripSeparator155
        '
        Me.ToolStripSeparator155.Name = "ToolStripSeparator155"
        '
        'P_001_ANOVA
        '
        Me.P_001_ANOVA.Name = "P_001_ANOVA"
        Me.P_001_ANOVA.Text = "ANOVA"
        '
        'Glm
        '
        Me.Glm.Name = "P_002_Glm"
        Me.Glm.Text = "Glm"
        '
        'P_427_GLMFF
        '
        Me.P_427_GLMFF.Name = "P_427_GLMFF"
        Me.P_427_GLMFF.Text = "GLMFF"
        '
        'P_108_RMANOVA
        '
        Me.P_108_RMANOVA.Name = "P_108_RMANOVA"
        Me.P_108_RMANOVA.Text = "RMANOVA"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'P_004_MANOVA_2
        '
        Me.P_004_MANOVA_2.Name = "P_004_MANOVA_2"
        Me.P_004_MANOVA_2.Text = "MANOVA"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'Doe2Ld
        '
        Me.Doe2Ld.Name = "P_027_Doe2Ld"
        Me.Doe2Ld.Text = "Doe2 Ld"
        '
        'P_262_NonDetects_1
        '
        Me.P_262_NonDetects_1.Name = "P_262_NonDetects_1"
        Me.P_262_NonDetects_1.Text = "Non Detects"
        '
        'ToolStripSeparator22
        '
        Me.ToolStripSeparator22.Name = "ToolStripSeparator22"
        '
        'Auc
        '
        Me.Auc.Name = "P_106_Auc"
        Me.Auc.Text = "Auc"
        '
        'Menu_Analysis_MASSAppraisal
        '
        Me.Menu_Analysis_MASSAppraisal.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_370_AppRatios1a, Me.P_372_HybridMdl1b, Me.P_371_CompSales1b, Me.ToolStripMenuItem19, Me.P_024_DescStat_2, Me.P_393_DescTables_2, Me.P_397_DSSList, Me.ToolStripMenuItem64, Me.P_153_LinReg1b, Me.ToolStripSeparator100, Me.P_373_MultRegApp1d, Me.P_382_BasMultReg1d, Me.P_157_MultReg_2, Me.P_286_MultRegSC1d, Me.ToolStripSeparator94, Me.P_015_NonLinReg_3, Me.ToolStripSeparator97, Me.P_096_AppraisalRatio, Me.P_136_Comparables, Me.P_171_Hybrid_1, Me.ToolStripSeparator27})
        Me.Menu_Analysis_MASSAppraisal.Name = "Menu_Analysis_MASSAppraisal"
        Me.Menu_Analysis_MASSAppraisal.Text = "MASS Appraisal"
        '
        'P_370_AppRatios1a
        '
        Me.P_370_AppRatios1a.Name = "P_370_AppRatios1a"
        Me.P_370_AppRatios1a.Text = "App Ratios1a"
        '
        'P_372_HybridMdl1b
        '
        Me.P_372_HybridMdl1b.Name = "P_372_HybridMdl1b"
        Me.P_372_HybridMdl1b.Text = "Hybrid Mdl1b"
        '
        'P_371_CompSales1b
        '
        Me.P_371_CompSales1b.Name = "P_371_CompSales1b"
        Me.P_371_CompSales1b.Text = "Comp Sales1b"
        '
        'ToolStripMenuItem19
        '
        Me.ToolStripMenuItem19.Name = "ToolStripMenuItem19"
        '
        'P_024_DescStat_2
        '
        Me.P_024_DescStat_2.Name = "P_024_DescStat_2"
        Me.P_024_DescStat_2.Text = "Desc Stat"
        '
        'P_393_DescTables_2
        '
        Me.P_393_DescTables_2.Name = "P_393_DescTables_2"
        Me.P_393_DescTables_2.Text = "Desc Tables"
        '
        'P_397_DSSList
        '
        Me.P_397_DSSList.Name = "P_397_DSSList"
        Me.P_397_DSSList.Text = "DSS List"
        '
        'ToolStripMenuItem64
        '
        Me.ToolStripMenuItem64.Name = "ToolStripMenuItem64"
        '
        'P_153_LinReg1b
        '
        Me.P_153_LinReg1b.Name = "P_153_LinReg1b"
        Me.P_153_LinReg1b.Text = "Lin Reg1b"
        '
        'ToolStripSeparator100
        '
        Me.ToolStripSeparator100.Name = "ToolStripSeparator100"
        '
        'P_373_MultRegApp1d
        '
        Me.P_373_MultRegApp1d.Name = "P_373_MultRegApp1d"
        Me.P_373_MultRegApp1d.Text = "Mult Reg App1d"
        '
        'P_382_BasMultReg1d
        '
        Me.P_382_BasMultReg1d.Name = "P_382_BasMultReg1d"
        Me.P_382_BasMultReg1d.Text = "Bas Mult Reg1d"
        '
        'P_157_MultReg_2
        '
        Me.P_157_MultReg_2.Name = "P_157_MultReg_2"
        Me.P_157_MultReg_2.Text = "Mult Reg"
        '
        'P_286_MultRegSC1d
        '
        Me.P_286_MultRegSC1d.Name = "P_286_MultRegSC1d"
        Me.P_286_MultRegSC1d.Text = "Mult Reg SC1d"
        '
        'ToolStripSeparator94
        '
        Me.ToolStripSeparator94.Name = "ToolStripSeparator94"
        '
        'P_015_NonLinReg_3
        '
        Me.P_015_NonLinReg_3.Name = "P_015_NonLinReg_3"
        Me.P_015_NonLinReg_3.Text = "Non Lin Reg"
        '
        'ToolStripSeparator97
        '
        Me.ToolStripSeparator97.Name = "ToolStripSeparator97"
        '
        'P_096_AppraisalRatio
        '
        Me.P_096_AppraisalRatio.Name = "P_096_AppraisalRatio"
        Me.P_096_AppraisalRatio.Text = "Appraisal Ratio"
        '
        'P_136_Comparables
        '
        Me.P_136_Comparables.Name = "P_136_Comparables"
        Me.P_136_Comparables.Text = "Comparables"
        '
        'P_171_Hybrid_1
        '
        Me.P_171_Hybrid_1.Name = "P_171_Hybrid_1"
        Me.P_171_Hybrid_1.Text = "Hybrid"
        '
        'ToolStripSeparator27
        '
        Me.ToolStripSeparator27.Name = "ToolStripSeparator27"
        '
        'Menu_Analysis_Clustering
        '
        Me.Menu_Analysis_Clustering.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_007_FCluster, Me.P_006_HCluster_1, Me.P_008_KCluster, Me.P_009_MCluster, Me.P_010_RCluster})
        Me.Menu_Analysis_Clustering.Name = "Menu_Analysis_Clustering"
        Me.Menu_Analysis_Clustering.Text = "Clustering"
        '
        'P_007_FCluster
        '
        Me.P_007_FCluster.Name = "P_007_FCluster"
        Me.P_007_FCluster.Text = "F Cluster"
        '
        'P_006_HCluster_1
        '
        Me.P_006_HCluster_1.Name = "P_006_HCluster_1"
        Me.P_006_HCluster_1.Text = "H Cluster"
        '
        'P_008_KCluster
        '
        Me.P_008_KCluster.Name = "P_008_KCluster"
        Me.P_008_KCluster.Text = "K Cluster"
        '
        'P_009_MCluster
        '
        Me.P_009_MCluster.Name = "P_009_MCluster"
        Me.P_009_MCluster.Text = "M Cluster"
        '
        'P_010_RCluster
        '
        Me.P_010_RCluster.Name = "P_010_RCluster"
        Me.P_010_RCluster.Text = "R Cluster"
        '
        'Menu_Analysis_Correlation
        '
        Me.Menu_Analysis_Correlation.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_374_Corr1f, Me.P_153_LinReg_2, Me.P_056_CorrMat_1, Me.P_303_PtBiserialCorr9, Me.P_302_BoxCoxLinReg1, Me.P_049_ItemAn1d, Me.P_307_BlandAltman81, Me.P_121_LinsCCC, Me.P_398_CircCorr1a, Me.P_394_FracPolyReg, Me.P_306_MicMent1, Me.P_397_DSSL2, Me.P_424_ClustMeans_3, Me.P_300_BoxCox_1, Me.P_311_OutlierTest, Me.P_331_NormalityTests, Me.Doe2LoadItem, Me.P_028_RSReg_1})
        Me.Menu_Analysis_Correlation.Name = "Menu_Analysis_Correlation"
        Me.Menu_Analysis_Correlation.Text = "Correlation"
        '
        'P_374_Corr1f
        '
        Me.P_374_Corr1f.Name = "P_374_Corr1f"
        Me.P_374_Corr1f.Text = "Corr1f"
        '
        'P_153_LinReg_2
        '
        Me.P_153_LinReg_2.Name = "P_153_LinReg_2"
        Me.P_153_LinReg_2.Text = "Lin Reg"
        '
        'P_056_CorrMat_1
        '
        Me.P_056_CorrMat_1.Name = "P_056_CorrMat_1"
        Me.P_056_CorrMat_1.Text = "Corr Mat"
        '
        'P_303_PtBiserialCorr9
        '
        Me.P_303_PtBiserialCorr9.Name = "P_303_PtBiserialCorr9"
        Me.P_303_PtBiserialCorr9.Text = "Pt Biserial Corr9"
        '
        'P_302_BoxCoxLinReg1
        '
        Me.P_302_BoxCoxLinReg1.Name = "P_302_BoxCoxLinReg1"
        Me.P_302_BoxCoxLinReg1.Text = "Box Cox Lin Reg1"
        '
        'P_049_ItemAn1d
        '
        Me.P_049_ItemAn1d.Name = "P_049_ItemAn1d"
        Me.P_049_ItemAn1d.Text = "Item An1d"
        '
        'P_307_BlandAltman81
        '
        Me.P_307_BlandAltman81.Name = "P_307_BlandAltman81"
        Me.P_307_BlandAltman81.Text = "Bland Altman81"
        '
        'P_121_LinsCCC
        '
        Me.P_121_LinsCCC.Name = "P_121_LinsCCC"
        Me.P_121_LinsCCC.Text = "Lins CCC"
        '
        'P_398_CircCorr1a
        '
        Me.P_398_CircCorr1a.Name = "P_398_CircCorr1a"
        Me.P_398_CircCorr1a.Text = "Circ Corr1a"
        '
        'P_394_FracPolyReg
        '
        Me.P_394_FracPolyReg.Name = "P_394_FracPolyReg"
        Me.P_394_FracPolyReg.Text = "Frac Poly Reg"
        '
        'P_306_MicMent1
        '
        Me.P_306_MicMent1.Name = "P_306_MicMent1"
        Me.P_306_MicMent1.Text = "Mic Ment1"
        '
        'P_397_DSSL2
        '
        Me.P_397_DSSL2.Name = "P_397_DSSL2"
        Me.P_397_DSSL2.Text = "DSSL2"
        '
        'P_424_ClustMeans_3
        '
        Me.P_424_ClustMeans_3.Name = "P_424_ClustMeans_3"
        Me.P_424_ClustMeans_3.Text = "Clust Means"
        '
        'P_300_BoxCox_1
        '
        Me.P_300_BoxCox_1.Name = "P_300_BoxCox_1"
        Me.P_300_BoxCox_1.Text = "Box Cox"
        '
        'P_311_OutlierTest
        '
        Me.P_311_OutlierTest.Name = "P_311_OutlierTest"
        Me.P_311_OutlierTest.Text = "Outlier Test"
        '
        'P_331_NormalityTests
        '
        Me.P_331_NormalityTests.Name = "P_331_NormalityTests"
        Me.P_331_NormalityTests.Text = "Normality Tests"
        '
        'Doe2LoadItem
        '
        Me.Doe2LoadItem.Name = "P_027_Doe2LoadItem"
        Me.Doe2LoadItem.Text = "Doe2 Load"
        '
        'P_028_RSReg_1
        '
        Me.P_028_RSReg_1.Name = "P_028_RSReg_1"
        Me.P_028_RSReg_1.Text = "RS Reg"
        '
        'Menu_Analysis_DiagnosticTests
        '
        Me.Menu_Analysis_DiagnosticTests.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_172_BinDiagSingle1a, Me.P_175_BinDiagClus1a, Me.P_173_BinDiag2Sam1a, Me.P_174_BinDiagPair1a, Me.ToolStripSeparator118, Me.P_377_ROC_One1b, Me.ToolStripSeparator113, Me.P_379_TwoROCpaired1b, Me.P_378_TwoROCIndGrp1b, Me.ToolStripSeparator114, Me.P_182_ROC1c})
        Me.Menu_Analysis_DiagnosticTests.Name = "Menu_Analysis_DiagnosticTests"
        Me.Menu_Analysis_DiagnosticTests.Text = "Diagnostic Tests"
        '
        'P_172_BinDiagSingle1a
        '
        Me.P_172_BinDiagSingle1a.Name = "P_172_BinDiagSingle1a"
        Me.P_172_BinDiagSingle1a.Text = "Bin Diag Single1a"
        '
        'P_175_BinDiagClus1a
        '
        Me.P_175_BinDiagClus1a.Name = "P_175_BinDiagClus1a"
        Me.P_175_BinDiagClus1a.Text = "Bin Diag Clus1a"
        '
        'P_173_BinDiag2Sam1a
        '
        Me.P_173_BinDiag2Sam1a.Name = "P_173_BinDiag2Sam1a"
        Me.P_173_BinDiag2Sam1a.Text = "Bin Diag2 Sam1a"
        '
        'P_174_BinDiagPair1a
        '
        Me.P_174_BinDiagPair1a.Name = "P_174_BinDiagPair1a"
        Me.P_174_BinDiagPair1a.Text = "Bin Diag Pair1a"
        '
        'ToolStripSeparator118
        '
        Me.ToolStripSeparator118.Name = "ToolStripSeparator118"
        '
        'P_377_ROC_One1b
        '
        Me.P_377_ROC_One1b.Name = "P_377_ROC_One1b"
        Me.P_377_ROC_One1b.Text = "ROC One1b"
        '
        'ToolStripSeparator113
        '
        Me.ToolStripSeparator113.Name = "ToolStripSeparator113"
        '
        'P_379_TwoROCpaired1b
        '
        Me.P_379_TwoROCpaired1b.Name = "P_379_TwoROCpaired1b"
        Me.P_379_TwoROCpaired1b.Text = "Two RO Cpaired1b"
        '
        'P_378_TwoROCIndGrp1b
        '
        Me.P_378_TwoROCIndGrp1b.Name = "P_378_TwoROCIndGrp1b"
        Me.P_378_TwoROCIndGrp1b.Text = "Two ROC Ind Grp1b"
        '
        'ToolStripSeparator114
        '
        Me.ToolStripSeparator114.Name = "ToolStripSeparator114"
        '
        'P_182_ROC1c
        '
        Me.P_182_ROC1c.Name = "P_182_ROC1c"
        Me.P_182_ROC1c.Text = "ROC1c"
        '
        'Menu_Analysis_DistFit
        '
        Me.Menu_Analysis_DistFit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_101_BetaFit1c, Me.P_102_DistFit1f, Me.P_100_GammaFit1d, Me.ToolStripSeparator101, Me.P_311_GrubbsTest1a, Me.P_331_NormTest, Me.ToolStripSeparator115, Me.ToolStripMenuItem92, Me.P_340_PPNorm, Me.P_341_PPWei, Me.ToolStripSeparator46, Me.P_345_PPCS, Me.P_343_PPEx, Me.P_344_PPGam, Me.P_346_PPHalfNorm, Me.P_347_PPLN, Me.P_342_PPUni, Me.ToolStripSeparator116, Me.P_348_PPComp, Me.ToolStripSeparator92})
        Me.Menu_Analysis_DistFit.Name = "Menu_Analysis_DistFit"
        Me.Menu_Analysis_DistFit.Text = "Dist Fit"
        '
        'P_101_BetaFit1c
        '
        Me.P_101_BetaFit1c.Name = "P_101_BetaFit1c"
        Me.P_101_BetaFit1c.Text = "Beta Fit1c"
        '
        'P_102_DistFit1f
        '
        Me.P_102_DistFit1f.Name = "P_102_DistFit1f"
        Me.P_102_DistFit1f.Text = "Dist Fit1f"
        '
        'P_100_GammaFit1d
        '
        Me.P_100_GammaFit1d.Name = "P_100_GammaFit1d"
        Me.P_100_GammaFit1d.Text = "Gamma Fit1d"
        '
        'ToolStripSeparator101
        '
        Me.ToolStripSeparator101.Name = "ToolStripSeparator101"
        '
        'P_311_GrubbsTest1a
        '
        Me.P_311_GrubbsTest1a.Name = "P_311_GrubbsTest1a"
        Me.P_311_GrubbsTest1a.Text = "Grubbs Test1a"
        '
        'P_331_NormTest
        '
        Me.P_331_NormTest.Name = "P_331_NormTest"
        Me.P_331_NormTest.Text = "Norm Test"
        '
        'ToolStripSeparator115
        '
        Me.ToolStripSeparator115.Name = "ToolStripSeparator115"
        '
        'ToolStripMenuItem92
        '
        Me.ToolStripMenuItem92.Name = "ToolStripMenuItem92"
        Me.ToolStripMenuItem92.Text = "92"
        '
        'P_340_PPNorm
        '
        Me.P_340_PPNorm.Name = "P_340_PPNorm"
        Me.P_340_PPNorm.Text = "PP Norm"
        '
        'P_341_PPWei
        '
        Me.P_341_PPWei.Name = "P_341_PPWei"
        Me.P_341_PPWei.Text = "PP Wei"
        '
        'ToolStripSeparator46
        '
        Me.ToolStripSeparator46.Name = "ToolStripSeparator46"
        '
        'P_345_PPCS
        '
        Me.P_345_PPCS.Name = "P_345_PPCS"
        Me.P_345_PPCS.Text = "PPCS"
        '
        'P_343_PPEx
        '
        Me.P_343_PPEx.Name = "P_343_PPEx"
        Me.P_343_PPEx.Text = "PP Ex"
        '
        'P_344_PPGam
        '
        Me.P_344_PPGam.Name = "P_344_PPGam"
        Me.P_344_PPGam.Text = "PP Gam"
        '
        'P_346_PPHalfNorm
        '
        Me.P_346_PPHalfNorm.Name = "P_346_PPHalfNorm"
        Me.P_346_PPHalfNorm.Text = "PP Half Norm"
        '
        'P_347_PPLN
        '
        Me.P_347_PPLN.Name = "P_347_PPLN"
        Me.P_347_PPLN.Text = "PPLN"
        '
        'P_342_PPUni
        '
        Me.P_342_PPUni.Name = "P_342_PPUni"
        Me.P_342_PPUni.Text = "PP Uni"
        '
        'ToolStripSeparator116
        '
        Me.ToolStripSeparator116.Name = "ToolStripSeparator116"
        '
        'P_348_PPComp
        '
        Me.P_348_PPComp.Name = "P_348_PPComp"
        Me.P_348_PPComp.Text = "PP Comp"
        '
        'ToolStripSeparator92
        '
        Me.ToolStripSeparator92.Name = "ToolStripSeparator92"
        '
        'Menu_Analysis_Forecasting
        '
        Me.Menu_Analysis_Forecasting.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_034_ARIMA_1, Me.P_036_AutoARMA_1, Me.P_043_TSARMA_1, Me.ToolStripMenuItem17, Me.P_035_AutoCorr_1, Me.P_037_CrossCorr_1, Me.P_042_TSSA_1, Me.ToolStripMenuItem18, Me.P_038_TSDecomp_1, Me.P_039_TSESH_1, Me.P_040_TSEST_1, Me.P_041_TSESTS_1, Me.ToolStripSeparator45, Me.P_318_PReg, Me.ToolStripMenuItem65, Me.P_334_RunsAnalysis_1})
        Me.Menu_Analysis_Forecasting.Name = "Menu_Analysis_Forecasting"
        Me.Menu_Analysis_Forecasting.Text = "Forecasting"
        '
        'P_034_ARIMA_1
        '
        Me.P_034_ARIMA_1.Name = "P_034_ARIMA_1"
        Me.P_034_ARIMA_1.Text = "ARIMA"
        '
        'P_036_AutoARMA_1
        '
        Me.P_036_AutoARMA_1.Name = "P_036_AutoARMA_1"
        Me.P_036_AutoARMA_1.Text = "Auto ARMA"
        '
        'P_043_TSARMA_1
        '
        Me.P_043_TSARMA_1.Name = "P_043_TSARMA_1"
        Me.P_043_TSARMA_1.Text = "TSARMA"
        '
        'ToolStripMenuItem17
        '
        Me.ToolStripMenuItem17.Name = "ToolStripMenuItem17"
        '
        'P_035_AutoCorr_1
        '
        Me.P_035_AutoCorr_1.Name = "P_035_AutoCorr_1"
        Me.P_035_AutoCorr_1.Text = "Auto Corr"
        '
        'P_037_CrossCorr_1
        '
        Me.P_037_CrossCorr_1.Name = "P_037_CrossCorr_1"
        Me.P_037_CrossCorr_1.Text = "Cross Corr"
        '
        'P_042_TSSA_1
        '
        Me.P_042_TSSA_1.Name = "P_042_TSSA_1"
        Me.P_042_TSSA_1.Text = "TSSA"
        '
        'ToolStripMenuItem18
        '
        Me.ToolStripMenuItem18.Name = "ToolStripMenuItem18"
        '
        'P_038_TSDecomp_1
        '
        Me.P_038_TSDecomp_1.Name = "P_038_TSDecomp_1"
        Me.P_038_TSDecomp_1.Text = "TS Decomp"
        '
        'P_039_TSESH_1
        '
        Me.P_039_TSESH_1.Name = "P_039_TSESH_1"
        Me.P_039_TSESH_1.Text = "TSESH"
        '
        'P_040_TSEST_1
        '
        Me.P_040_TSEST_1.Name = "P_040_TSEST_1"
        Me.P_040_TSEST_1.Text = "TSEST"
        '
        'P_041_TSESTS_1
        '
        Me.P_041_TSESTS_1.Name = "P_041_TSESTS_1"
        Me.P_041_TSESTS_1.Text = "TSESTS"
        '
        'ToolStripSeparator45
        '
        Me.ToolStripSeparator45.Name = "ToolStripSeparator45"
        '
        'P_318_PReg
        '
        Me.P_318_PReg.Name = "P_318_PReg"
        Me.P_318_PReg.Text = "P Reg"
        '
        'ToolStripMenuItem65
        '
        Me.ToolStripMenuItem65.Name = "ToolStripMenuItem65"
        '
        'P_334_RunsAnalysis_1
        '
        Me.P_334_RunsAnalysis_1.Name = "P_334_RunsAnalysis_1"
        Me.P_334_RunsAnalysis_1.Text = "Runs Analysis"
        '
        'Menu_Analysis_ItemAnalysis
        '
        Me.Menu_Analysis_ItemAnalysis.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_049_ItemAn1b, Me.P_050_IRA1b, Me.ToolStripMenuItem16})
        Me.Menu_Analysis_ItemAnalysis.Name = "Menu_Analysis_ItemAnalysis"
        Me.Menu_Analysis_ItemAnalysis.Text = "Item Analysis"
        '
        'P_049_ItemAn1b
        '
        Me.P_049_ItemAn1b.Name = "P_049_ItemAn1b"
        Me.P_049_ItemAn1b.Text = "Item An1b"
        '
        'P_050_IRA1b
        '
        Me.P_050_IRA1b.Name = "P_050_IRA1b"
        Me.P_050_IRA1b.Text = "IRA1b"
        '
        'ToolStripMenuItem16
        '
        Me.ToolStripMenuItem16.Name = "ToolStripMenuItem16"
        '
        'Menu_Analysis_MetaAnal
        '
        Me.Menu_Analysis_MetaAnal.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_179_MetaCProp_1, Me.P_181_MetaHazRat_1, Me.P_180_MetaMeans_1, Me.P_178_MetaProp_1})
        Me.Menu_Analysis_MetaAnal.Name = "Menu_Analysis_MetaAnal"
        Me.Menu_Analysis_MetaAnal.Text = "Meta Anal"
        '
        'P_179_MetaCProp_1
        '
        Me.P_179_MetaCProp_1.Name = "P_179_MetaCProp_1"
        Me.P_179_MetaCProp_1.Text = "Meta C Prop"
        '
        'P_181_MetaHazRat_1
        '
        Me.P_181_MetaHazRat_1.Name = "P_181_MetaHazRat_1"
        Me.P_181_MetaHazRat_1.Text = "Meta Haz Rat"
        '
        'P_180_MetaMeans_1
        '
        Me.P_180_MetaMeans_1.Name = "P_180_MetaMeans_1"
        Me.P_180_MetaMeans_1.Text = "Meta Means"
        '
        'P_178_MetaProp_1
        '
        Me.P_178_MetaProp_1.Name = "P_178_MetaProp_1"
        Me.P_178_MetaProp_1.Text = "Meta Prop"
        '
        'Menu_Analysis_MethodComp
        '
        Me.Menu_Analysis_MethodComp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_307_BlandAlt1a, Me.ToolStripSeparator82, Me.P_308_DemReg1b, Me.P_395_PasBabReg1b, Me.ToolStripSeparator111, Me.P_121_LinsCCC1b, Me.ToolStripSeparator83, Me.P_311_Grubbs1b, Me.P_331_NormTest1b})
        Me.Menu_Analysis_MethodComp.Name = "Menu_Analysis_MethodComp"
        Me.Menu_Analysis_MethodComp.Text = "Method Comp"
        '
        'P_307_BlandAlt1a
        '
        Me.P_307_BlandAlt1a.Name = "P_307_BlandAlt1a"
        Me.P_307_BlandAlt1a.Text = "Bland Alt1a"
        '
        'ToolStripSeparator82
        '
        Me.ToolStripSeparator82.Name = "ToolStripSeparator82"
        '
        'P_308_DemReg1b
        '
        Me.P_308_DemReg1b.Name = "P_308_DemReg1b"
        Me.P_308_DemReg1b.Text = "Dem Reg1b"
        '
        'P_395_PasBabReg1b
        '
        Me.P_395_PasBabReg1b.Name = "P_395_PasBabReg1b"
        Me.P_395_PasBabReg1b.Text = "Pas Bab Reg1b"
        '
        'ToolStripSeparator111
        '
        Me.ToolStripSeparator111.Name = "ToolStripSeparator111"
        '
        'P_121_LinsCCC1b
        '
        Me.P_121_LinsCCC1b.Name = "P_121_LinsCCC1b"
        Me.P_121_LinsCCC1b.Text = "Lins CCC1b"
        '
        'ToolStripSeparator83
        '
        Me.ToolStripSeparator83.Name = "ToolStripSeparator83"
        '
        'P_311_Grubbs1b
        '
        Me.P_311_Grubbs1b.Name = "P_311_Grubbs1b"
        Me.P_311_Grubbs1b.Text = "Grubbs1b"
        '
        'P_331_NormTest1b
        '
        Me.P_331_NormTest1b.Name = "P_331_NormTest1b"
        Me.P_331_NormTest1b.Text = "Norm Test1b"
        '
        'Menu_Analysis_MixedModels
        '
        Me.Menu_Analysis_MixedModels.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_288_MixModGen, Me.P_201_MixModNoRM, Me.P_202_MixModRM, Me.P_203_MixModRC_1})
        Me.Menu_Analysis_MixedModels.Name = "Menu_Analysis_MixedModels"
        Me.Menu_Analysis_MixedModels.Text = "Mixed Models"
        '
        'P_288_MixModGen
        '
        Me.P_288_MixModGen.Name = "P_288_MixModGen"
        Me.P_288_MixModGen.Text = "Mix Mod Gen"
        '
        'P_201_MixModNoRM
        '
        Me.P_201_MixModNoRM.Name = "P_201_MixModNoRM"
        Me.P_201_MixModNoRM.Text = "Mix Mod No RM"
        '
        'P_202_MixModRM
        '
        Me.P_202_MixModRM.Name = "P_202_MixModRM"
        Me.P_202_MixModRM.Text = "Mix Mod RM"
        '
        'P_203_MixModRC_1
        '
        Me.P_203_MixModRC_1.Name = "P_203_MixModRC_1"
        Me.P_203_MixModRC_1.Text = "Mix Mod RC"
        '
        'Menu_Analysis_Multivariate
        '
        Me.Menu_Analysis_Multivariate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_048_Factor, Me.PrincipalComponents, Me.ToolStripSeparator112, Me.P_044_CanCorr_1, Me.EstimatedCovariance, Me.ToolStripMenuItem22, Me.P_046_Discrim_1, Me.P_155_Hotell1_1, Me.P_154_Hotell2_1, Me.P_004_MANOVA_1, Me.ToolStripMenuItem23, Me.P_045_CorrespondenceAnalysis, Me.P_003_LogLin1b, Me.P_052_MultidimensionalScaling, Me.ToolStripMenuItem21})
        Me.Menu_Analysis_Multivariate.Name = "Menu_Analysis_Multivariate"
        Me.Menu_Analysis_Multivariate.Text = "Multivariate"
        '
        'P_048_Factor
        '
        Me.P_048_Factor.Name = "P_048_Factor"
        Me.P_048_Factor.Text = "Factor"
        '
        'PrincipalComponents
        '
        Me.PrincipalComponents.Name = "P_053_PrincipalComponents"
        Me.PrincipalComponents.Text = "Principal Components"
        '
        'ToolStripSeparator112
        '
        Me.ToolStripSeparator112.Name = "ToolStripSeparator112"
        '
        'P_044_CanCorr_1
        '
        Me.P_044_CanCorr_1.Name = "P_044_CanCorr_1"
        Me.P_044_CanCorr_1.Text = "Can Corr"
        '
        'EstimatedCovariance
        '
        Me.EstimatedCovariance.Name = "P_047_EstimatedCovariance"
        Me.EstimatedCovariance.Text = "Estimated Covariance"
        '
        'ToolStripMenuItem22
        '
        Me.ToolStripMenuItem22.Name = "ToolStripMenuItem22"
        '
        'P_046_Discrim_1
        '
        Me.P_046_Discrim_1.Name = "P_046_Discrim_1"
        Me.P_046_Discrim_1.Text = "Discrim"
        '
        'P_155_Hotell1_1
        '
        Me.P_155_Hotell1_1.Name = "P_155_Hotell1_1"
        Me.P_155_Hotell1_1.Text = "Hotell1"
        '
        'P_154_Hotell2_1
        '
        Me.P_154_Hotell2_1.Name = "P_154_Hotell2_1"
        Me.P_154_Hotell2_1.Text = "Hotell2"
        '
        'P_004_MANOVA_1
        '
        Me.P_004_MANOVA_1.Name = "P_004_MANOVA_1"
        Me.P_004_MANOVA_1.Text = "MANOVA"
        '
        'ToolStripMenuItem23
        '
        Me.ToolStripMenuItem23.Name = "ToolStripMenuItem23"
        '
        'P_045_CorrespondenceAnalysis
        '
        Me.P_045_CorrespondenceAnalysis.Name = "P_045_CorrespondenceAnalysis"
        Me.P_045_CorrespondenceAnalysis.Text = "Correspondence Analysis"
        '
        'P_003_LogLin1b
        '
        Me.P_003_LogLin1b.Name = "P_003_LogLin1b"
        Me.P_003_LogLin1b.Text = "Log Lin1b"
        '
        'P_052_MultidimensionalScaling
        '
        Me.P_052_MultidimensionalScaling.Name = "P_052_MultidimensionalScaling"
        Me.P_052_MultidimensionalScaling.Text = "Multidimensional Scaling"
        '
        'ToolStripMenuItem21
        '
        Me.ToolStripMenuItem21.Name = "ToolStripMenuItem21"
        '
        'Menu_Analysis_NonDetects
        '
        Me.Menu_Analysis_NonDetects.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_262_NDAnova1e, Me.P_263_NDReg1b})
        Me.Menu_Analysis_NonDetects.Name = "Menu_Analysis_NonDetects"
        Me.Menu_Analysis_NonDetects.Text = "Non Detects"
        '
        'P_262_NDAnova1e
        '
        Me.P_262_NDAnova1e.Name = "P_262_NDAnova1e"
        Me.P_262_NDAnova1e.Text = "ND Anova1e"
        '
        'P_263_NDReg1b
        '
        Me.P_263_NDReg1b.Name = "P_263_NDReg1b"
        Me.P_263_NDReg1b.Text = "ND Reg1b"
        '
        'Menu_Analysis_Nonparametrics
        '
        Me.Menu_Analysis_Nonparametrics.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_305_CochransQ_2, Me.P_005_OneWay23, Me.P_147_CumInc_2, Me.ToolStripSeparator132, Me.P_005_OneWay2, Me.P_005_OneWay4, Me.ToolStripSeparator133, Me.P_001_ANOVA2, Me.ToolStripSeparator44, Me.P_150_KapMeier_5, Me.Menu_Analysis_Nonparametrics_KTau, Me.Menu_Analysis_Nonparametrics_KS, Me.Menu_Analysis_Nonparametrics_MWU, Me.Menu_Analysis_Nonparametrics_McNemar, Me.Menu_Analysis_Nonparametrics_Rand, Me.Menu_Analysis_Nonparametrics_ROC, Me.Menu_Analysis_Nonparametrics_Sign, Me.Menu_Analysis_Nonparametrics_Spearman, Me.Menu_Analysis_Nonparametrics_Wilcoxon, Me.menuAnalysisNonparametricsMwu, Me.menuAnalysisNonparametricsMcNemar, Me.menuAnalysisNonparametricsRand, Me.menuAnalysisNonparametricsRoc, Me.menuAnalysisNonparametricsSign, Me.menuAnalysisNonparametricsSpearman, Me.menuAnalysisNonparametricsWilcoxon})
        Me.Menu_Analysis_Nonparametrics.Name = "Menu_Analysis_Nonparametrics"
        Me.Menu_Analysis_Nonparametrics.Text = "Nonparametrics"
        '
        'P_305_CochransQ_2
        '
        Me.P_305_CochransQ_2.Name = "P_305_CochransQ_2"
        Me.P_305_CochransQ_2.Text = "Cochrans Q"
        '
        'P_005_OneWay23
        '
        Me.P_005_OneWay23.Name = "P_005_OneWay23"
        Me.P_005_OneWay23.Text = "One Way23"
        '
        'P_147_CumInc_2
        '
        Me.P_147_CumInc_2.Name = "P_147_CumInc_2"
        Me.P_147_CumInc_2.Text = "Cum Inc"
        '
        'ToolStripSeparator132
        '
        Me.ToolStripSeparator132.Name = "ToolStripSeparator132"
        '
        'P_005_OneWay2
        '
        Me.P_005_OneWay2.Name = "P_005_OneWay2"
        Me.P_005_OneWay2.Text = "One Way2"
        '
        'P_005_OneWay4
        '
        Me.P_005_OneWay4.Name = "P_005_OneWay4"
        Me.P_005_OneWay4.Text = "One Way4"
        '
        'ToolStripSeparator133
        '
        Me.ToolStripSeparator133.Name = "ToolStripSeparator133"
        '
        'P_001_ANOVA2
        '
        Me.P_001_ANOVA2.Name = "P_001_ANOVA2"
        Me.P_001_ANOVA2.Text = "ANOVA2"
        '
        'ToolStripSeparator44
        '
        Me.ToolStripSeparator44.Name = "ToolStripSeparator44"
        '
        'P_150_KapMeier_5
        '
        Me.P_150_KapMeier_5.Name = "P_150_KapMeier_5"
        Me.P_150_KapMeier_5.Text = "Kap Meier"
        '
        'Menu_Analysis_Nonparametrics_KTau
        '
        Me.Menu_Analysis_Nonparametrics_KTau.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_374_Corr1h, Me.P_164_CrossTabs1c})
        Me.Menu_Analysis_Nonparametrics_KTau.Name = "Menu_Analysis_Nonparametrics_KTau"
        Me.Menu_Analysis_Nonparametrics_KTau.Text = "K Tau"
        '
        'P_374_Corr1h
        '
        Me.P_374_Corr1h.Name = "P_374_Corr1h"
        Me.P_374_Corr1h.Text = "Corr1h"
        '
        'P_164_CrossTabs1c
        '
        Me.P_164_CrossTabs1c.Name = "P_164_CrossTabs1c"
        Me.P_164_CrossTabs1c.Text = "Cross Tabs1c"
        '
        'Menu_Analysis_Nonparametrics_KS
        '
        Me.Menu_Analysis_Nonparametrics_KS.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_012_TTest2_3, Me.ToolStripMenuItem85, Me.P_024_DescStat_1b, Me.P_331_NormalityTests_2, Me.P_186_TolInt_1b, Me.P_005_ANOVA1W_2, Me.ToolStripSeparator117, Me.P_150_KapMeier_5b, Me.ToolStripMenuItem75})
        Me.Menu_Analysis_Nonparametrics_KS.Name = "Menu_Analysis_Nonparametrics_KS"
        Me.Menu_Analysis_Nonparametrics_KS.Text = "KS"
        '
        'P_012_TTest2_3
        '
        Me.P_012_TTest2_3.Name = "P_012_TTest2_3"
        Me.P_012_TTest2_3.Text = "T Test2"
        '
        'ToolStripMenuItem85
        '
        Me.ToolStripMenuItem85.Name = "ToolStripMenuItem85"
        '
        'P_024_DescStat_1b
        '
        Me.P_024_DescStat_1b.Name = "P_024_DescStat_1b"
        Me.P_024_DescStat_1b.Text = "Desc Stat"
        '
        'P_331_NormalityTests_2
        '
        Me.P_331_NormalityTests_2.Name = "P_331_NormalityTests_2"
        Me.P_331_NormalityTests_2.Text = "Normality Tests"
        '
        'P_186_TolInt_1b
        '
        Me.P_186_TolInt_1b.Name = "P_186_TolInt_1b"
        Me.P_186_TolInt_1b.Text = "Tol Int"
        '
        'P_005_ANOVA1W_2
        '
        Me.P_005_ANOVA1W_2.Name = "P_005_ANOVA1W_2"
        Me.P_005_ANOVA1W_2.Text = "ANOVA1 W"
        '
        'ToolStripSeparator117
        '
        Me.ToolStripSeparator117.Name = "ToolStripSeparator117"
        '
        'P_150_KapMeier_5b
        '
        Me.P_150_KapMeier_5b.Name = "P_150_KapMeier_5b"
        Me.P_150_KapMeier_5b.Text = "Kap Meier"
        '
        'ToolStripMenuItem75
        '
        Me.ToolStripMenuItem75.Name = "ToolStripMenuItem75"
        '
        'Menu_Analysis_Nonparametrics_MWU
        '
        Me.Menu_Analysis_Nonparametrics_MWU.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_012_TTest2_2, Me.P_316_TTest2NI2, Me.P_414_TTest2NI_2, Me.P_317_TTestEQ2, Me.ToolStripSeparator141, Me.P_415_CrossOverNI_2, Me.P_416_CrossOverSup_2, Me.P_417_CrossOverEq_2})
        Me.Menu_Analysis_Nonparametrics_MWU.Name = "Menu_Analysis_Nonparametrics_MWU"
        Me.Menu_Analysis_Nonparametrics_MWU.Text = "MWU"
        '
        'P_012_TTest2_2
        '
        Me.P_012_TTest2_2.Name = "P_012_TTest2_2"
        Me.P_012_TTest2_2.Text = "T Test2"
        '
        'P_316_TTest2NI2
        '
        Me.P_316_TTest2NI2.Name = "P_316_TTest2NI2"
        Me.P_316_TTest2NI2.Text = "T Test2 NI2"
        '
        'P_414_TTest2NI_2
        '
        Me.P_414_TTest2NI_2.Name = "P_414_TTest2NI_2"
        Me.P_414_TTest2NI_2.Text = "T Test2 NI"
        '
        'P_317_TTestEQ2
        '
        Me.P_317_TTestEQ2.Name = "P_317_TTestEQ2"
        Me.P_317_TTestEQ2.Text = "T Test EQ2"
        '
        'ToolStripSeparator141
        '
        Me.ToolStripSeparator141.Name = "ToolStripSeparator141"
        '
        'P_415_CrossOverNI_2
        '
        Me.P_415_CrossOverNI_2.Name = "P_415_CrossOverNI_2"
        Me.P_415_CrossOverNI_2.Text = "Cross Over NI"
        '
        'P_416_CrossOverSup_2
        '
        Me.P_416_CrossOverSup_2.Name = "P_416_CrossOverSup_2"
        Me.P_416_CrossOverSup_2.Text = "Cross Over Sup"
        '
        'P_417_CrossOverEq_2
        '
        Me.P_417_CrossOverEq_2.Name = "P_417_CrossOverEq_2"
        Me.P_417_CrossOverEq_2.Text = "Cross Over Eq"
        '
        'Menu_Analysis_Nonparametrics_McNemar
        '
        Me.Menu_Analysis_Nonparametrics_McNemar.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_339_McNemar_2, Me.P_164_CrossTabs1d, Me.P_305_CochransQ_3, Me.ToolStripSeparator37, Me.ToolStripMenuItem11})
        Me.Menu_Analysis_Nonparametrics_McNemar.Name = "Menu_Analysis_Nonparametrics_McNemar"
        Me.Menu_Analysis_Nonparametrics_McNemar.Text = "Mc Nemar"
        '
        'P_339_McNemar_2
        '
        Me.P_339_McNemar_2.Name = "P_339_McNemar_2"
        Me.P_339_McNemar_2.Text = "Mc Nemar"
        '
        'P_164_CrossTabs1d
        '
        Me.P_164_CrossTabs1d.Name = "P_164_CrossTabs1d"
        Me.P_164_CrossTabs1d.Text = "Cross Tabs1d"
        '
        'P_305_CochransQ_3
        '
        Me.P_305_CochransQ_3.Name = "P_305_CochransQ_3"
        Me.P_305_CochransQ_3.Text = "Cochrans Q"
        '
        'ToolStripSeparator37
        '
        Me.ToolStripSeparator37.Name = "ToolStripSeparator37"
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        '
        'Menu_Analysis_Nonparametrics_Rand
        '
        Me.Menu_Analysis_Nonparametrics_Rand.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_051_1STTest123, Me.P_021_PrdTTest123, Me.P_012_2STtest123, Me.ToolStripSeparator126, Me.P_153_LinReg123, Me.ToolStripSeparator123, Me.P_177_CFGen12, Me.P_306_MicMen122, Me.ToolStripSeparator124, Me.P_155_Hotel1s123, Me.P_154_Hotel2123, Me.ToolStripSeparator125, Me.P_150_KapMir123})
        Me.Menu_Analysis_Nonparametrics_Rand.Name = "Menu_Analysis_Nonparametrics_Rand"
        Me.Menu_Analysis_Nonparametrics_Rand.Text = "Rand"
        '
        'P_051_1STTest123
        '
        Me.P_051_1STTest123.Name = "P_051_1STTest123"
        Me.P_051_1STTest123.Text = "1 ST Test123"
        '
        'P_021_PrdTTest123
        '
        Me.P_021_PrdTTest123.Name = "P_021_PrdTTest123"
        Me.P_021_PrdTTest123.Text = "Prd T Test123"
        '
        'P_012_2STtest123
        '
        Me.P_012_2STtest123.Name = "P_012_2STtest123"
        Me.P_012_2STtest123.Text = "2 S Ttest123"
        '
        'ToolStripSeparator126
        '
        Me.ToolStripSeparator126.Name = "ToolStripSeparator126"
        '
        'P_153_LinReg123
        '
        Me.P_153_LinReg123.Name = "P_153_LinReg123"
        Me.P_153_LinReg123.Text = "Lin Reg123"
        '
        'ToolStripSeparator123
        '
        Me.ToolStripSeparator123.Name = "ToolStripSeparator123"
        '
        'P_177_CFGen12
        '
        Me.P_177_CFGen12.Name = "P_177_CFGen12"
        Me.P_177_CFGen12.Text = "CF Gen12"
        '
        'P_306_MicMen122
        '
        Me.P_306_MicMen122.Name = "P_306_MicMen122"
        Me.P_306_MicMen122.Text = "Mic Men122"
        '
        'ToolStripSeparator124
        '
        Me.ToolStripSeparator124.Name = "ToolStripSeparator124"
        '
        'P_155_Hotel1s123
        '
        Me.P_155_Hotel1s123.Name = "P_155_Hotel1s123"
        Me.P_155_Hotel1s123.Text = "Hotel1s123"
        '
        'P_154_Hotel2123
        '
        Me.P_154_Hotel2123.Name = "P_154_Hotel2123"
        Me.P_154_Hotel2123.Text = "Hotel2123"
        '
        'ToolStripSeparator125
        '
        Me.ToolStripSeparator125.Name = "ToolStripSeparator125"
        '
        'P_150_KapMir123
        '
        Me.P_150_KapMir123.Name = "P_150_KapMir123"
        Me.P_150_KapMir123.Text = "Kap Mir123"
        '
        'Menu_Analysis_Nonparametrics_ROC
        '
        Me.Menu_Analysis_Nonparametrics_ROC.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_377_ROC_One1d, Me.P_379_TwoROCpaired_2, Me.P_378_TwoROCIndGrp_2, Me.P_334_RunsAnalysis_5, Me.ToolStripMenuItem78})
        Me.Menu_Analysis_Nonparametrics_ROC.Name = "Menu_Analysis_Nonparametrics_ROC"
        Me.Menu_Analysis_Nonparametrics_ROC.Text = "ROC"
        '
        'P_377_ROC_One1d
        '
        Me.P_377_ROC_One1d.Name = "P_377_ROC_One1d"
        Me.P_377_ROC_One1d.Text = "ROC One1d"
        '
        'P_379_TwoROCpaired_2
        '
        Me.P_379_TwoROCpaired_2.Name = "P_379_TwoROCpaired_2"
        Me.P_379_TwoROCpaired_2.Text = "Two RO Cpaired"
        '
        'P_378_TwoROCIndGrp_2
        '
        Me.P_378_TwoROCIndGrp_2.Name = "P_378_TwoROCIndGrp_2"
        Me.P_378_TwoROCIndGrp_2.Text = "Two ROC Ind Grp"
        '
        'P_334_RunsAnalysis_5
        '
        Me.P_334_RunsAnalysis_5.Name = "P_334_RunsAnalysis_5"
        Me.P_334_RunsAnalysis_5.Text = "Runs Analysis"
        '
        'ToolStripMenuItem78
        '
        Me.ToolStripMenuItem78.Name = "ToolStripMenuItem78"
        '
        'Menu_Analysis_Nonparametrics_Sign
        '
        Me.Menu_Analysis_Nonparametrics_Sign.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_051_TTest23, Me.P_021_PairTest23})
        Me.Menu_Analysis_Nonparametrics_Sign.Name = "Menu_Analysis_Nonparametrics_Sign"
        Me.Menu_Analysis_Nonparametrics_Sign.Text = "Sign"
        '
        'P_051_TTest23
        '
        Me.P_051_TTest23.Name = "P_051_TTest23"
        Me.P_051_TTest23.Text = "T Test23"
        '
        'P_021_PairTest23
        '
        Me.P_021_PairTest23.Name = "P_021_PairTest23"
        Me.P_021_PairTest23.Text = "Pair Test23"
        '
        'Menu_Analysis_Nonparametrics_Spearman
        '
        Me.Menu_Analysis_Nonparametrics_Spearman.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_374_Corr1g, Me.P_056_CorrMat_2, Me.P_153_LinReg_3, Me.ToolStripSeparator127})
        Me.Menu_Analysis_Nonparametrics_Spearman.Name = "Menu_Analysis_Nonparametrics_Spearman"
        Me.Menu_Analysis_Nonparametrics_Spearman.Text = "Spearman"
        '
        'P_374_Corr1g
        '
        Me.P_374_Corr1g.Name = "P_374_Corr1g"
        Me.P_374_Corr1g.Text = "Corr1g"
        '
        'P_056_CorrMat_2
        '
        Me.P_056_CorrMat_2.Name = "P_056_CorrMat_2"
        Me.P_056_CorrMat_2.Text = "Corr Mat"
        '
        'P_153_LinReg_3
        '
        Me.P_153_LinReg_3.Name = "P_153_LinReg_3"
        Me.P_153_LinReg_3.Text = "Lin Reg"
        '
        'ToolStripSeparator127
        '
        Me.ToolStripSeparator127.Name = "ToolStripSeparator127"
        '
        'Menu_Analysis_Nonparametrics_Wilcoxon
        '
        Me.Menu_Analysis_Nonparametrics_Wilcoxon.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_051_TTest1_2, Me.P_411_TTest1NI_2, Me.P_412_TTest1Sup_2, Me.P_413_TTest1Eq_2, Me.ToolStripSeparator142, Me.P_021_TTestPaired_2, Me.P_313_TTestPairedNI_2, Me.P_410_TTestPairedSup_2, Me.P_312_TTestPairedEq_2, Me.ToolStripSeparator105})
        Me.Menu_Analysis_Nonparametrics_Wilcoxon.Name = "Menu_Analysis_Nonparametrics_Wilcoxon"
        Me.Menu_Analysis_Nonparametrics_Wilcoxon.Text = "Wilcoxon"
        '
        'P_051_TTest1_2
        '
        Me.P_051_TTest1_2.Name = "P_051_TTest1_2"
        Me.P_051_TTest1_2.Text = "T Test1"
        '
        'P_411_TTest1NI_2
        '
        Me.P_411_TTest1NI_2.Name = "P_411_TTest1NI_2"
        Me.P_411_TTest1NI_2.Text = "T Test1 NI"
        '
        'P_412_TTest1Sup_2
        '
        Me.P_412_TTest1Sup_2.Name = "P_412_TTest1Sup_2"
        Me.P_412_TTest1Sup_2.Text = "T Test1 Sup"
        '
        'P_413_TTest1Eq_2
        '
        Me.P_413_TTest1Eq_2.Name = "P_413_TTest1Eq_2"
        Me.P_413_TTest1Eq_2.Text = "T Test1 Eq"
        '
        'ToolStripSeparator142
        '
        Me.ToolStripSeparator142.Name = "ToolStripSeparator142"
        '
        'P_021_TTestPaired_2
        '
        Me.P_021_TTestPaired_2.Name = "P_021_TTestPaired_2"
        Me.P_021_TTestPaired_2.Text = "T Test Paired"
        '
        'P_313_TTestPairedNI_2
        '
        Me.P_313_TTestPairedNI_2.Name = "P_313_TTestPairedNI_2"
        Me.P_313_TTestPairedNI_2.Text = "T Test Paired NI"
        '
        'P_410_TTestPairedSup_2
        '
        Me.P_410_TTestPairedSup_2.Name = "P_410_TTestPairedSup_2"
        Me.P_410_TTestPairedSup_2.Text = "T Test Paired Sup"
        '
        'P_312_TTestPairedEq_2
        '
        Me.P_312_TTestPairedEq_2.Name = "P_312_TTestPairedEq_2"
        Me.P_312_TTestPairedEq_2.Text = "T Test Paired Eq"
        '
        'ToolStripSeparator105
        '
        Me.ToolStripSeparator105.Name = "ToolStripSeparator105"
        '
        'Menu_Analysis_OperRes
        '
        Me.Menu_Analysis_OperRes.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_361_LP, Me.P_084_LinProg, Me.P_362_MILP, Me.P_363_QP, Me.ToolStripSeparator5, Me.P_365_Assign, Me.P_368_MF, Me.P_369_MCCF, Me.P_366_MST, Me.P_367_SR, Me.P_364_Transport, Me.P_380_Transship})
        Me.Menu_Analysis_OperRes.Name = "Menu_Analysis_OperRes"
        Me.Menu_Analysis_OperRes.Text = "Oper Res"
        '
        'P_361_LP
        '
        Me.P_361_LP.Name = "P_361_LP"
        Me.P_361_LP.Text = "LP"
        '
        'P_084_LinProg
        '
        Me.P_084_LinProg.Name = "P_084_LinProg"
        Me.P_084_LinProg.Text = "Lin Prog"
        '
        'P_362_MILP
        '
        Me.P_362_MILP.Name = "P_362_MILP"
        Me.P_362_MILP.Text = "MILP"
        '
        'P_363_QP
        '
        Me.P_363_QP.Name = "P_363_QP"
        Me.P_363_QP.Text = "QP"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        '
        'P_365_Assign
        '
        Me.P_365_Assign.Name = "P_365_Assign"
        Me.P_365_Assign.Text = "Assign"
        '
        'P_368_MF
        '
        Me.P_368_MF.Name = "P_368_MF"
        Me.P_368_MF.Text = "MF"
        '
        'P_369_MCCF
        '
        Me.P_369_MCCF.Name = "P_369_MCCF"
        Me.P_369_MCCF.Text = "MCCF"
        '
        'P_366_MST
        '
        Me.P_366_MST.Name = "P_366_MST"
        Me.P_366_MST.Text = "MST"
        '
        'P_367_SR
        '
        Me.P_367_SR.Name = "P_367_SR"
        Me.P_367_SR.Text = "SR"
        '
        'P_364_Transport
        '
        Me.P_364_Transport.Name = "P_364_Transport"
        Me.P_364_Transport.Text = "Transport"
        '
        'P_380_Transship
        '
        Me.P_380_Transship.Name = "P_380_Transship"
        Me.P_380_Transship.Text = "Transship"
        '
        'Menu_Analysis_Proportions
        '
        Me.Menu_Analysis_Proportions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Analysis_Proportions_One, Me.Menu_Analysis_Proportions_Two, Me.Menu_Analysis_Proportions_Mult})
        Me.Menu_Analysis_Proportions.Name = "Menu_Analysis_Proportions"
        Me.Menu_Analysis_Proportions.Text = "Proportions"
        '
        'Menu_Analysis_Proportions_One
        '
        Me.Menu_Analysis_Proportions_One.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_057_Prop1, Me.ToolStripMenuItem88, Me.P_418_Prop1NI, Me.P_419_Prop1Sup, Me.P_420_Prop1Eq, Me.ToolStripSeparator24})
        Me.Menu_Analysis_Proportions_One.Name = "Menu_Analysis_Proportions_One"
        Me.Menu_Analysis_Proportions_One.Text = "One"
        '
        'P_057_Prop1
        '
        Me.P_057_Prop1.Name = "P_057_Prop1"
        Me.P_057_Prop1.Text = "Prop1"
        '
        'ToolStripMenuItem88
        '
        Me.ToolStripMenuItem88.Name = "ToolStripMenuItem88"
        '
        'P_418_Prop1NI
        '
        Me.P_418_Prop1NI.Name = "P_418_Prop1NI"
        Me.P_418_Prop1NI.Text = "Prop1 NI"
        '
        'P_419_Prop1Sup
        '
        Me.P_419_Prop1Sup.Name = "P_419_Prop1Sup"
        Me.P_419_Prop1Sup.Text = "Prop1 Sup"
        '
        'P_420_Prop1Eq
        '
        Me.P_420_Prop1Eq.Name = "P_420_Prop1Eq"
        Me.P_420_Prop1Eq.Text = "Prop1 Eq"
        '
        'ToolStripSeparator24
        '
        Me.ToolStripSeparator24.Name = "ToolStripSeparator24"
        '
        'Menu_Analysis_Proportions_Two
        '
        Me.Menu_Analysis_Proportions_Two.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_332_Prop2, Me.ToolStripMenuItem89, Me.P_335_Prop2NI, Me.P_336_Prop2Sup, Me.P_338_Prop2Eq, Me.P_337_Prop2TwoSided, Me.ToolStripSeparator160, Me.P_425_ClustProps_3, Me.P_426_ClustRates_3, Me.Menu_Analysis_Proportions_TwoCorr})
        Me.Menu_Analysis_Proportions_Two.Name = "Menu_Analysis_Proportions_Two"
        Me.Menu_Analysis_Proportions_Two.Text = "Two"
        '
        'P_332_Prop2
        '
        Me.P_332_Prop2.Name = "P_332_Prop2"
        Me.P_332_Prop2.Text = "Prop2"
        '
        'ToolStripMenuItem89
        '
        Me.ToolStripMenuItem89.Name = "ToolStripMenuItem89"
        '
        'P_335_Prop2NI
        '
        Me.P_335_Prop2NI.Name = "P_335_Prop2NI"
        Me.P_335_Prop2NI.Text = "Prop2 NI"
        '
        'P_336_Prop2Sup
        '
        Me.P_336_Prop2Sup.Name = "P_336_Prop2Sup"
        Me.P_336_Prop2Sup.Text = "Prop2 Sup"
        '
        'P_338_Prop2Eq
        '
        Me.P_338_Prop2Eq.Name = "P_338_Prop2Eq"
        Me.P_338_Prop2Eq.Text = "Prop2 Eq"
        '
        'P_337_Prop2TwoSided
        '
        Me.P_337_Prop2TwoSided.Name = "P_337_Prop2TwoSided"
        Me.P_337_Prop2TwoSided.Text = "Prop2 Two Sided"
        '
        'ToolStripSeparator160
        '
        Me.ToolStripSeparator160.Name = "ToolStripSeparator160"
        '
        'P_425_ClustProps_3
        '
        Me.P_425_ClustProps_3.Name = "P_425_ClustProps_3"
        Me.P_425_ClustProps_3.Text = "Clust Props"
        '
        'P_426_ClustRates_3
        '
        Me.P_426_ClustRates_3.Name = "P_426_ClustRates_3"
        Me.P_426_ClustRates_3.Text = "Clust Rates"
        '
        'Menu_Analysis_Proportions_TwoCorr
        '
        Me.Menu_Analysis_Proportions_TwoCorr.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_339_McNemar, Me.ToolStripMenuItem91, Me.P_351_CPropNI, Me.P_349_CpropSup, Me.P_350_CPropEQ, Me.ToolStripSeparator55})
        Me.Menu_Analysis_Proportions_TwoCorr.Name = "Menu_Analysis_Proportions_TwoCorr"
        Me.Menu_Analysis_Proportions_TwoCorr.Text = "Two Corr"
        '
        'P_339_McNemar
        '
        Me.P_339_McNemar.Name = "P_339_McNemar"
        Me.P_339_McNemar.Text = "Mc Nemar"
        '
        'ToolStripMenuItem91
        '
        Me.ToolStripMenuItem91.Name = "ToolStripMenuItem91"
        '
        'P_351_CPropNI
        '
        Me.P_351_CPropNI.Name = "P_351_CPropNI"
        Me.P_351_CPropNI.Text = "C Prop NI"
        '
        'P_349_CpropSup
        '
        Me.P_349_CpropSup.Name = "P_349_CpropSup"
        Me.P_349_CpropSup.Text = "Cprop Sup"
        '
        'P_350_CPropEQ
        '
        Me.P_350_CPropEQ.Name = "P_350_CPropEQ"
        Me.P_350_CPropEQ.Text = "C Prop EQ"
        '
        'ToolStripSeparator55
        '
        Me.ToolStripSeparator55.Name = "ToolStripSeparator55"
        '
        'Menu_Analysis_Proportions_Mult
        '
        Me.Menu_Analysis_Proportions_Mult.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_164_CrossTab_2, Me.P_166_FreqTables_2, Me.ToolStripMenuItem34, Me.P_305_CochransQ_1, Me.P_003_LogLin_2, Me.P_070_MHTest_1})
        Me.Menu_Analysis_Proportions_Mult.Name = "Menu_Analysis_Proportions_Mult"
        Me.Menu_Analysis_Proportions_Mult.Text = "Mult"
        '
        'P_164_CrossTab_2
        '
        Me.P_164_CrossTab_2.Name = "P_164_CrossTab_2"
        Me.P_164_CrossTab_2.Text = "Cross Tab"
        '
        'P_166_FreqTables_2
        '
        Me.P_166_FreqTables_2.Name = "P_166_FreqTables_2"
        Me.P_166_FreqTables_2.Text = "Freq Tables"
        '
        'ToolStripMenuItem34
        '
        Me.ToolStripMenuItem34.Name = "ToolStripMenuItem34"
        '
        'P_305_CochransQ_1
        '
        Me.P_305_CochransQ_1.Name = "P_305_CochransQ_1"
        Me.P_305_CochransQ_1.Text = "Cochrans Q"
        '
        'P_003_LogLin_2
        '
        Me.P_003_LogLin_2.Name = "P_003_LogLin_2"
        Me.P_003_LogLin_2.Text = "Log Lin"
        '
        'P_070_MHTest_1
        '
        Me.P_070_MHTest_1.Name = "P_070_MHTest_1"
        Me.P_070_MHTest_1.Text = "MH Test"
        '
        'Menu_Analysis_QC
        '
        Me.Menu_Analysis_QC.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_321_XbarRChart2, Me.P_322_XbarSChart2, Me.P_323_XbarChart2, Me.ToolStripSeparator58, Me.P_324_RChart2, Me.P_325_sChart2, Me.ToolStripSeparator59, Me.P_326_CUSUMChart2, Me.P_328_EWMAChart2, Me.P_327_MoveAveChart2, Me.ToolStripSeparator60, Me.P_329_IndMoveRangeChart2, Me.P_187_LevJenChart2, Me.ToolStripSeparator61, Me.P_352_PChart2, Me.P_353_NPChart2, Me.P_354_CChart2, Me.P_355_UChart2, Me.ToolStripSeparator62, Me.P_334_RunsAnalysis_2, Me.P_330_Capability2, Me.P_333_LagPlot_4, Me.P_063_ParetoCharts2, Me.P_085_RRStudy, Me.P_186_TolInt_2, Me.ToolStripSeparator98, Me.P_375_AccSamp1a, Me.P_376_AccptSamOCC1a, Me.ToolStripSeparator99})
        Me.Menu_Analysis_QC.Name = "Menu_Analysis_QC"
        Me.Menu_Analysis_QC.Text = "QC"
        '
        'P_321_XbarRChart2
        '
        Me.P_321_XbarRChart2.Name = "P_321_XbarRChart2"
        Me.P_321_XbarRChart2.Text = "Xbar R Chart2"
        '
        'P_322_XbarSChart2
        '
        Me.P_322_XbarSChart2.Name = "P_322_XbarSChart2"
        Me.P_322_XbarSChart2.Text = "Xbar S Chart2"
        '
        'P_323_XbarChart2
        '
        Me.P_323_XbarChart2.Name = "P_323_XbarChart2"
        Me.P_323_XbarChart2.Text = "Xbar Chart2"
        '
        'ToolStripSeparator58
        '
        Me.ToolStripSeparator58.Name = "ToolStripSeparator58"
        '
        'P_324_RChart2
        '
        Me.P_324_RChart2.Name = "P_324_RChart2"
        Me.P_324_RChart2.Text = "R Chart2"
        '
        'P_325_sChart2
        '
        Me.P_325_sChart2.Name = "P_325_sChart2"
        Me.P_325_sChart2.Text = "s Chart2"
        '
        'ToolStripSeparator59
        '
        Me.ToolStripSeparator59.Name = "ToolStripSeparator59"
        '
        'P_326_CUSUMChart2
        '
        Me.P_326_CUSUMChart2.Name = "P_326_CUSUMChart2"
        Me.P_326_CUSUMChart2.Text = "CUSUM Chart2"
        '
        'P_328_EWMAChart2
        '
        Me.P_328_EWMAChart2.Name = "P_328_EWMAChart2"
        Me.P_328_EWMAChart2.Text = "EWMA Chart2"
        '
        'P_327_MoveAveChart2
        '
        Me.P_327_MoveAveChart2.Name = "P_327_MoveAveChart2"
        Me.P_327_MoveAveChart2.Text = "Move Ave Chart2"
        '
        'ToolStripSeparator60
        '
        Me.ToolStripSeparator60.Name = "ToolStripSeparator60"
        '
        'P_329_IndMoveRangeChart2
        '
        Me.P_329_IndMoveRangeChart2.Name = "P_329_IndMoveRangeChart2"
        Me.P_329_IndMoveRangeChart2.Text = "Ind Move Range Chart2"
        '
        'P_187_LevJenChart2
        '
        Me.P_187_LevJenChart2.Name = "P_187_LevJenChart2"
        Me.P_187_LevJenChart2.Text = "Lev Jen Chart2"
        '
        'ToolStripSeparator61
        '
        Me.ToolStripSeparator61.Name = "ToolStripSeparator61"
        '
        'P_352_PChart2
        '
        Me.P_352_PChart2.Name = "P_352_PChart2"
        Me.P_352_PChart2.Text = "P Chart2"
        '
        'P_353_NPChart2
        '
        Me.P_353_NPChart2.Name = "P_353_NPChart2"
        Me.P_353_NPChart2.Text = "NP Chart2"
        '
        'P_354_CChart2
        '
        Me.P_354_CChart2.Name = "P_354_CChart2"
        Me.P_354_CChart2.Text = "C Chart2"
        '
        'P_355_UChart2
        '
        Me.P_355_UChart2.Name = "P_355_UChart2"
        Me.P_355_UChart2.Text = "U Chart2"
        '
        'ToolStripSeparator62
        '
        Me.ToolStripSeparator62.Name = "ToolStripSeparator62"
        '
        'P_334_RunsAnalysis_2
        '
        Me.P_334_RunsAnalysis_2.Name = "P_334_RunsAnalysis_2"
        Me.P_334_RunsAnalysis_2.Text = "Runs Analysis"
        '
        'P_330_Capability2
        '
        Me.P_330_Capability2.Name = "P_330_Capability2"
        Me.P_330_Capability2.Text = "Capability2"
        '
        'P_333_LagPlot_4
        '
        Me.P_333_LagPlot_4.Name = "P_333_LagPlot_4"
        Me.P_333_LagPlot_4.Text = "Lag Plot"
        '
        'P_063_ParetoCharts2
        '
        Me.P_063_ParetoCharts2.Name = "P_063_ParetoCharts2"
        Me.P_063_ParetoCharts2.Text = "Pareto Charts2"
        '
        'P_085_RRStudy
        '
        Me.P_085_RRStudy.Name = "P_085_RRStudy"
        Me.P_085_RRStudy.Text = "RR Study"
        '
        'P_186_TolInt_2
        '
        Me.P_186_TolInt_2.Name = "P_186_TolInt_2"
        Me.P_186_TolInt_2.Text = "Tol Int"
        '
        'ToolStripSeparator98
        '
        Me.ToolStripSeparator98.Name = "ToolStripSeparator98"
        '
        'P_375_AccSamp1a
        '
        Me.P_375_AccSamp1a.Name = "P_375_AccSamp1a"
        Me.P_375_AccSamp1a.Text = "Acc Samp1a"
        '
        'P_376_AccptSamOCC1a
        '
        Me.P_376_AccptSamOCC1a.Name = "P_376_AccptSamOCC1a"
        Me.P_376_AccptSamOCC1a.Text = "Accpt Sam OCC1a"
        '
        'ToolStripSeparator99
        '
        Me.ToolStripSeparator99.Name = "ToolStripSeparator99"
        '
        'Menu_Analysis_RefIntervals
        '
        Me.Menu_Analysis_RefIntervals.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_399_RefInt1a, Me.P_356_RefIntOneX1a, Me.ToolStripSeparator108, Me.P_396_PassBabMedReg, Me.ToolStripSeparator104, Me.P_186_TolInt1d})
        Me.Menu_Analysis_RefIntervals.Name = "Menu_Analysis_RefIntervals"
        Me.Menu_Analysis_RefIntervals.Text = "Ref Intervals"
        '
        'P_399_RefInt1a
        '
        Me.P_399_RefInt1a.Name = "P_399_RefInt1a"
        Me.P_399_RefInt1a.Text = "Ref Int1a"
        '
        'P_356_RefIntOneX1a
        '
        Me.P_356_RefIntOneX1a.Name = "P_356_RefIntOneX1a"
        Me.P_356_RefIntOneX1a.Text = "Ref Int One X1a"
        '
        'ToolStripSeparator108
        '
        Me.ToolStripSeparator108.Name = "ToolStripSeparator108"
        '
        'P_396_PassBabMedReg
        '
        Me.P_396_PassBabMedReg.Name = "P_396_PassBabMedReg"
        Me.P_396_PassBabMedReg.Text = "Pass Bab Med Reg"
        '
        'ToolStripSeparator104
        '
        Me.ToolStripSeparator104.Name = "ToolStripSeparator104"
        '
        'P_186_TolInt1d
        '
        Me.P_186_TolInt1d.Name = "P_186_TolInt1d"
        Me.P_186_TolInt1d.Text = "Tol Int1d"
        '
        'Menu_Analysis_Regression
        '
        Me.Menu_Analysis_Regression.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Analysis_Regression_Linear, Me.Menu_Analysis_Regression_Multiple, Me.Menu_Analysis_Regression_Logistic, Me.Menu_Analysis_Regression_Cox, Me.Menu_Analysis_Regression_Count, Me.Menu_Analysis_Regression_MethodComp, Me.Menu_Analysis_Regression_Nonlinear, Me.Menu_Analysis_Regression_Survival, Me.Menu_Analysis_Regression_Subset, Me.Menu_Analysis_Regression_TimeSeries, Me.menuAnalysisRegressionSubset, Me.menuAnalysisRegressionTimeSeries})
        Me.Menu_Analysis_Regression.Name = "Menu_Analysis_Regression"
        Me.Menu_Analysis_Regression.Text = "Regression"
        '
        'Menu_Analysis_Regression_Linear
        '
        Me.Menu_Analysis_Regression_Linear.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_153_LinReg1, Me.P_302_BoxCoxLReg1, Me.P_396_PasBabReg21})
        Me.Menu_Analysis_Regression_Linear.Name = "Menu_Analysis_Regression_Linear"
        Me.Menu_Analysis_Regression_Linear.Text = "Linear"
        '
        'P_153_LinReg1
        '
        Me.P_153_LinReg1.Name = "P_153_LinReg1"
        Me.P_153_LinReg1.Text = "Lin Reg1"
        '
        'P_302_BoxCoxLReg1
        '
        Me.P_302_BoxCoxLReg1.Name = "P_302_BoxCoxLReg1"
        Me.P_302_BoxCoxLReg1.Text = "Box Cox L Reg1"
        '
        'P_396_PasBabReg21
        '
        Me.P_396_PasBabReg21.Name = "P_396_PasBabReg21"
        Me.P_396_PasBabReg21.Text = "Pas Bab Reg21"
        '
        'Menu_Analysis_Regression_Multiple
        '
        Me.Menu_Analysis_Regression_Multiple.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_157_MultReg1, Me.P_382_BasMultReg1, Me.ToolStripSeparator75, Me.P_098_PrinCompR1, Me.P_263_NonDetReg1, Me.P_028_RSReg1, Me.P_097_RidR1, Me.P_158_RobReg1, Me.ToolStripSeparator76, Me.P_373_MultRegApp1, Me.P_286_MultRegSC1c, Me.ToolStripSeparator154, Me.P_430_ANCOVA2G_2, Me.P_429_ANCOVA1W_2, Me.P_427_GLMFF2, Me.ToolStripSeparator71, Me.P_156_MR20131})
        Me.Menu_Analysis_Regression_Multiple.Name = "Menu_Analysis_Regression_Multiple"
        Me.Menu_Analysis_Regression_Multiple.Text = "Multiple"
        '
        'P_157_MultReg1
        '
        Me.P_157_MultReg1.Name = "P_157_MultReg1"
        Me.P_157_MultReg1.Text = "Mult Reg1"
        '
        'P_382_BasMultReg1
        '
        Me.P_382_BasMultReg1.Name = "P_382_BasMultReg1"
        Me.P_382_BasMultReg1.Text = "Bas Mult Reg1"
        '
        'ToolStripSeparator75
        '
        Me.ToolStripSeparator75.Name = "ToolStripSeparator75"
        '
        'P_098_PrinCompR1
        '
        Me.P_098_PrinCompR1.Name = "P_098_PrinCompR1"
        Me.P_098_PrinCompR1.Text = "Prin Comp R1"
        '
        'P_263_NonDetReg1
        '
        Me.P_263_NonDetReg1.Name = "P_263_NonDetReg1"
        Me.P_263_NonDetReg1.Text = "Non Det Reg1"
        '
        'P_028_RSReg1
        '
        Me.P_028_RSReg1.Name = "P_028_RSReg1"
        Me.P_028_RSReg1.Text = "RS Reg1"
        '
        'P_097_RidR1
        '
        Me.P_097_RidR1.Name = "P_097_RidR1"
        Me.P_097_RidR1.Text = "Rid R1"
        '
        'P_158_RobReg1
        '
        Me.P_158_RobReg1.Name = "P_158_RobReg1"
        Me.P_158_RobReg1.Text = "Rob Reg1"
        '
        'ToolStripSeparator76
        '
        Me.ToolStripSeparator76.Name = "ToolStripSeparator76"
        '
        'P_373_MultRegApp1
        '
        Me.P_373_MultRegApp1.Name = "P_373_MultRegApp1"
        Me.P_373_MultRegApp1.Text = "Mult Reg App1"
        '
        'P_286_MultRegSC1c
        '
        Me.P_286_MultRegSC1c.Name = "P_286_MultRegSC1c"
        Me.P_286_MultRegSC1c.Text = "Mult Reg SC1c"
        '
        'ToolStripSeparator154
        '
        Me.ToolStripSeparator154.Name = "ToolStripSeparator154"
        '
        'P_430_ANCOVA2G_2
        '
        Me.P_430_ANCOVA2G_2.Name = "P_430_ANCOVA2G_2"
        Me.P_430_ANCOVA2G_2.Text = "ANCOVA2 G"
        '
        'P_429_ANCOVA1W_2
        '
        Me.P_429_ANCOVA1W_2.Name = "P_429_ANCOVA1W_2"
        Me.P_429_ANCOVA1W_2.Text = "ANCOVA1 W"
        '
        'P_427_GLMFF2
        '
        Me.P_427_GLMFF2.Name = "P_427_GLMFF2"
        Me.P_427_GLMFF2.Text = "GLMFF2"
        '
        'ToolStripSeparator71
        '
        Me.ToolStripSeparator71.Name = "ToolStripSeparator71"
        '
        'P_156_MR20131
        '
        Me.P_156_MR20131.Name = "P_156_MR20131"
        Me.P_156_MR20131.Text = "MR20131"
        '
        'Menu_Analysis_Regression_Logistic
        '
        Me.Menu_Analysis_Regression_Logistic.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_390_LogReg1, Me.P_381_ConLogReg1, Me.ToolStripSeparator74, Me.P_046_Discrim1, Me.P_083_Probit1a, Me.ToolStripSeparator70, Me.P_161_LogReg20091})
        Me.Menu_Analysis_Regression_Logistic.Name = "Menu_Analysis_Regression_Logistic"
        Me.Menu_Analysis_Regression_Logistic.Text = "Logistic"
        '
        'P_390_LogReg1
        '
        Me.P_390_LogReg1.Name = "P_390_LogReg1"
        Me.P_390_LogReg1.Text = "Log Reg1"
        '
        'P_381_ConLogReg1
        '
        Me.P_381_ConLogReg1.Name = "P_381_ConLogReg1"
        Me.P_381_ConLogReg1.Text = "Con Log Reg1"
        '
        'ToolStripSeparator74
        '
        Me.ToolStripSeparator74.Name = "ToolStripSeparator74"
        '
        'P_046_Discrim1
        '
        Me.P_046_Discrim1.Name = "P_046_Discrim1"
        Me.P_046_Discrim1.Text = "Discrim1"
        '
        'P_083_Probit1a
        '
        Me.P_083_Probit1a.Name = "P_083_Probit1a"
        Me.P_083_Probit1a.Text = "Probit1a"
        '
        'ToolStripSeparator70
        '
        Me.ToolStripSeparator70.Name = "ToolStripSeparator70"
        '
        'P_161_LogReg20091
        '
        Me.P_161_LogReg20091.Name = "P_161_LogReg20091"
        Me.P_161_LogReg20091.Text = "Log Reg20091"
        '
        'Menu_Analysis_Regression_Cox
        '
        Me.Menu_Analysis_Regression_Cox.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_162_CoxReg1a, Me.P_103_WeiReg1a, Me.ToolStripSeparator79, Me.P_421_CoxRegNI_2, Me.P_422_CoxRegSup_2, Me.P_423_CoxRegEq_2, Me.ToolStripSeparator138, Me.P_083_Probit1b, Me.ToolStripSeparator72})
        Me.Menu_Analysis_Regression_Cox.Name = "Menu_Analysis_Regression_Cox"
        Me.Menu_Analysis_Regression_Cox.Text = "Cox"
        '
        'P_162_CoxReg1a
        '
        Me.P_162_CoxReg1a.Name = "P_162_CoxReg1a"
        Me.P_162_CoxReg1a.Text = "Cox Reg1a"
        '
        'P_103_WeiReg1a
        '
        Me.P_103_WeiReg1a.Name = "P_103_WeiReg1a"
        Me.P_103_WeiReg1a.Text = "Wei Reg1a"
        '
        'ToolStripSeparator79
        '
        Me.ToolStripSeparator79.Name = "ToolStripSeparator79"
        '
        'P_421_CoxRegNI_2
        '
        Me.P_421_CoxRegNI_2.Name = "P_421_CoxRegNI_2"
        Me.P_421_CoxRegNI_2.Text = "Cox Reg NI"
        '
        'P_422_CoxRegSup_2
        '
        Me.P_422_CoxRegSup_2.Name = "P_422_CoxRegSup_2"
        Me.P_422_CoxRegSup_2.Text = "Cox Reg Sup"
        '
        'P_423_CoxRegEq_2
        '
        Me.P_423_CoxRegEq_2.Name = "P_423_CoxRegEq_2"
        Me.P_423_CoxRegEq_2.Text = "Cox Reg Eq"
        '
        'ToolStripSeparator138
        '
        Me.ToolStripSeparator138.Name = "ToolStripSeparator138"
        '
        'P_083_Probit1b
        '
        Me.P_083_Probit1b.Name = "P_083_Probit1b"
        Me.P_083_Probit1b.Text = "Probit1b"
        '
        'ToolStripSeparator72
        '
        Me.ToolStripSeparator72.Name = "ToolStripSeparator72"
        '
        'Menu_Analysis_Regression_Count
        '
        Me.Menu_Analysis_Regression_Count.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_160_PoiReg1, Me.P_389_ZIPoiReg1, Me.ToolStripSeparator107, Me.P_383_NegBinReg1, Me.P_386_ZINBReg1, Me.ToolStripSeparator77, Me.P_384_GeoReg1})
        Me.Menu_Analysis_Regression_Count.Name = "Menu_Analysis_Regression_Count"
        Me.Menu_Analysis_Regression_Count.Text = "Count"
        '
        'P_160_PoiReg1
        '
        Me.P_160_PoiReg1.Name = "P_160_PoiReg1"
        Me.P_160_PoiReg1.Text = "Poi Reg1"
        '
        'P_389_ZIPoiReg1
        '
        Me.P_389_ZIPoiReg1.Name = "P_389_ZIPoiReg1"
        Me.P_389_ZIPoiReg1.Text = "ZI Poi Reg1"
        '
        'ToolStripSeparator107
        '
        Me.ToolStripSeparator107.Name = "ToolStripSeparator107"
        '
        'P_383_NegBinReg1
        '
        Me.P_383_NegBinReg1.Name = "P_383_NegBinReg1"
        Me.P_383_NegBinReg1.Text = "Neg Bin Reg1"
        '
        'P_386_ZINBReg1
        '
        Me.P_386_ZINBReg1.Name = "P_386_ZINBReg1"
        Me.P_386_ZINBReg1.Text = "ZINB Reg1"
        '
        'ToolStripSeparator77
        '
        Me.ToolStripSeparator77.Name = "ToolStripSeparator77"
        '
        'P_384_GeoReg1
        '
        Me.P_384_GeoReg1.Name = "P_384_GeoReg1"
        Me.P_384_GeoReg1.Text = "Geo Reg1"
        '
        'Menu_Analysis_Regression_MethodComp
        '
        Me.Menu_Analysis_Regression_MethodComp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_308_DemReg1, Me.P_395_PasBabReg11, Me.P_263_NDReg1c})
        Me.Menu_Analysis_Regression_MethodComp.Name = "Menu_Analysis_Regression_MethodComp"
        Me.Menu_Analysis_Regression_MethodComp.Text = "Method Comp"
        '
        'P_308_DemReg1
        '
        Me.P_308_DemReg1.Name = "P_308_DemReg1"
        Me.P_308_DemReg1.Text = "Dem Reg1"
        '
        'P_395_PasBabReg11
        '
        Me.P_395_PasBabReg11.Name = "P_395_PasBabReg11"
        Me.P_395_PasBabReg11.Text = "Pas Bab Reg11"
        '
        'P_263_NDReg1c
        '
        Me.P_263_NDReg1c.Name = "P_263_NDReg1c"
        Me.P_263_NDReg1c.Text = "ND Reg1c"
        '
        'Menu_Analysis_Regression_Nonlinear
        '
        Me.Menu_Analysis_Regression_Nonlinear.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_015_NonLinReg1, Me.ToolStripSeparator80, Me.P_177_CurveFitGen1b, Me.P_306_MicMent1b, Me.P_020_CurveFitSumFunc1b, Me.ToolStripSeparator73, Me.P_394_FracPoly1b, Me.P_017_CurveFitRPF1b, Me.P_018_CurveFitRPS1b, Me.P_318_HarmReg1b, Me.ToolStripSeparator81, Me.P_013_RatioPolyFitM1b, Me.P_014_RatioPolySearchM1b})
        Me.Menu_Analysis_Regression_Nonlinear.Name = "Menu_Analysis_Regression_Nonlinear"
        Me.Menu_Analysis_Regression_Nonlinear.Text = "Nonlinear"
        '
        'P_015_NonLinReg1
        '
        Me.P_015_NonLinReg1.Name = "P_015_NonLinReg1"
        Me.P_015_NonLinReg1.Text = "Non Lin Reg1"
        '
        'ToolStripSeparator80
        '
        Me.ToolStripSeparator80.Name = "ToolStripSeparator80"
        '
        'P_177_CurveFitGen1b
        '
        Me.P_177_CurveFitGen1b.Name = "P_177_CurveFitGen1b"
        Me.P_177_CurveFitGen1b.Text = "Curve Fit Gen1b"
        '
        'P_306_MicMent1b
        '
        Me.P_306_MicMent1b.Name = "P_306_MicMent1b"
        Me.P_306_MicMent1b.Text = "Mic Ment1b"
        '
        'P_020_CurveFitSumFunc1b
        '
        Me.P_020_CurveFitSumFunc1b.Name = "P_020_CurveFitSumFunc1b"
        Me.P_020_CurveFitSumFunc1b.Text = "Curve Fit Sum Func1b"
        '
        'ToolStripSeparator73
        '
        Me.ToolStripSeparator73.Name = "ToolStripSeparator73"
        '
        'P_394_FracPoly1b
        '
        Me.P_394_FracPoly1b.Name = "P_394_FracPoly1b"
        Me.P_394_FracPoly1b.Text = "Frac Poly1b"
        '
        'P_017_CurveFitRPF1b
        '
        Me.P_017_CurveFitRPF1b.Name = "P_017_CurveFitRPF1b"
        Me.P_017_CurveFitRPF1b.Text = "Curve Fit RPF1b"
        '
        'P_018_CurveFitRPS1b
        '
        Me.P_018_CurveFitRPS1b.Name = "P_018_CurveFitRPS1b"
        Me.P_018_CurveFitRPS1b.Text = "Curve Fit RPS1b"
        '
        'P_318_HarmReg1b
        '
        Me.P_318_HarmReg1b.Name = "P_318_HarmReg1b"
        Me.P_318_HarmReg1b.Text = "Harm Reg1b"
        '
        'ToolStripSeparator81
        '
        Me.ToolStripSeparator81.Name = "ToolStripSeparator81"
        '
        'P_013_RatioPolyFitM1b
        '
        Me.P_013_RatioPolyFitM1b.Name = "P_013_RatioPolyFitM1b"
        Me.P_013_RatioPolyFitM1b.Text = "Ratio Poly Fit M1b"
        '
        'P_014_RatioPolySearchM1b
        '
        Me.P_014_RatioPolySearchM1b.Name = "P_014_RatioPolySearchM1b"
        Me.P_014_RatioPolySearchM1b.Text = "Ratio Poly Search M1b"
        '
        'Menu_Analysis_Regression_Survival
        '
        Me.Menu_Analysis_Regression_Survival.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_162_CoxReg1, Me.P_103_WeiReg1, Me.ToolStripSeparator139, Me.P_421_CoxRegNI_3, Me.P_422_CoxRegSup_3, Me.P_423_CoxRegEq_3, Me.ToolStripSeparator78, Me.P_083_Probit1c})
        Me.Menu_Analysis_Regression_Survival.Name = "Menu_Analysis_Regression_Survival"
        Me.Menu_Analysis_Regression_Survival.Text = "Survival"
        '
        'P_162_CoxReg1
        '
        Me.P_162_CoxReg1.Name = "P_162_CoxReg1"
        Me.P_162_CoxReg1.Text = "Cox Reg1"
        '
        'P_103_WeiReg1
        '
        Me.P_103_WeiReg1.Name = "P_103_WeiReg1"
        Me.P_103_WeiReg1.Text = "Wei Reg1"
        '
        'ToolStripSeparator139
        '
        Me.ToolStripSeparator139.Name = "ToolStripSeparator139"
        '
        'P_421_CoxRegNI_3
        '
        Me.P_421_CoxRegNI_3.Name = "P_421_CoxRegNI_3"
        Me.P_421_CoxRegNI_3.Text = "Cox Reg NI"
        '
        'P_422_CoxRegSup_3
        '
        Me.P_422_CoxRegSup_3.Name = "P_422_CoxRegSup_3"
        Me.P_422_CoxRegSup_3.Text = "Cox Reg Sup"
        '
        'P_423_CoxRegEq_3
        '
        Me.P_423_CoxRegEq_3.Name = "P_423_CoxRegEq_3"
        Me.P_423_CoxRegEq_3.Text = "Cox Reg Eq"
        '
        'ToolStripSeparator78
        '
        Me.ToolStripSeparator78.Name = "ToolStripSeparator78"
        '
        'P_083_Probit1c
        '
        Me.P_083_Probit1c.Name = "P_083_Probit1c"
        Me.P_083_Probit1c.Text = "Probit1c"
        '
        'Menu_Analysis_Regression_Subset
        '
        Me.Menu_Analysis_Regression_Subset.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_159_SubSel, Me.P_381_CLR0, Me.P_384_GeoReg0, Me.P_383_NegBinReg0})
        Me.Menu_Analysis_Regression_Subset.Name = "Menu_Analysis_Regression_Subset"
        Me.Menu_Analysis_Regression_Subset.Text = "Subset"
        '
        'P_159_SubSel
        '
        Me.P_159_SubSel.Name = "P_159_SubSel"
        Me.P_159_SubSel.Text = "Sub Sel"
        '
        'P_381_CLR0
        '
        Me.P_381_CLR0.Name = "P_381_CLR0"
        Me.P_381_CLR0.Text = "CLR0"
        '
        'P_384_GeoReg0
        '
        Me.P_384_GeoReg0.Name = "P_384_GeoReg0"
        Me.P_384_GeoReg0.Text = "Geo Reg0"
        '
        'P_383_NegBinReg0
        '
        Me.P_383_NegBinReg0.Name = "P_383_NegBinReg0"
        Me.P_383_NegBinReg0.Text = "Neg Bin Reg0"
        '
        'Menu_Analysis_Regression_TimeSeries
        '
        Me.Menu_Analysis_Regression_TimeSeries.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_318_HarmReg1, Me.P_385_TSLS1b, Me.P_421_CoxRegNI_4, Me.P_422_CoxRegSup_4, Me.P_423_CoxRegEq_4, Me.P_426_ClustRates_5, Me.P_139_SurvParmConvTool1d})
        Me.Menu_Analysis_Regression_TimeSeries.Name = "Menu_Analysis_Regression_TimeSeries"
        Me.Menu_Analysis_Regression_TimeSeries.Text = "Time Series"
        '
        'P_318_HarmReg1
        '
        Me.P_318_HarmReg1.Name = "P_318_HarmReg1"
        Me.P_318_HarmReg1.Text = "Harm Reg1"
        '
        'P_385_TSLS1b
        '
        Me.P_385_TSLS1b.Name = "P_385_TSLS1b"
        Me.P_385_TSLS1b.Text = "TSLS1b"
        '
        'P_421_CoxRegNI_4
        '
        Me.P_421_CoxRegNI_4.Name = "P_421_CoxRegNI_4"
        Me.P_421_CoxRegNI_4.Text = "Cox Reg NI"
        '
        'P_422_CoxRegSup_4
        '
        Me.P_422_CoxRegSup_4.Name = "P_422_CoxRegSup_4"
        Me.P_422_CoxRegSup_4.Text = "Cox Reg Sup"
        '
        'P_423_CoxRegEq_4
        '
        Me.P_423_CoxRegEq_4.Name = "P_423_CoxRegEq_4"
        Me.P_423_CoxRegEq_4.Text = "Cox Reg Eq"
        '
        'P_426_ClustRates_5
        '
        Me.P_426_ClustRates_5.Name = "P_426_ClustRates_5"
        Me.P_426_ClustRates_5.Text = "Clust Rates"
        '
        'P_139_SurvParmConvTool1d
        '
        Me.P_139_SurvParmConvTool1d.Name = "P_139_SurvParmConvTool1d"
        Me.P_139_SurvParmConvTool1d.Text = "Surv Parm Conv Tool1d"
        '
        'Menu_Analysis_ROC
        '
        Me.Menu_Analysis_ROC.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_377_ROC_One1a, Me.P_379_TwoROCpaired, Me.P_378_TwoROCIndGrp, Me.P_182_ROC1b})
        Me.Menu_Analysis_ROC.Name = "Menu_Analysis_ROC"
        Me.Menu_Analysis_ROC.Text = "ROC"
        '
        'P_377_ROC_One1a
        '
        Me.P_377_ROC_One1a.Name = "P_377_ROC_One1a"
        Me.P_377_ROC_One1a.Text = "ROC One1a"
        '
        'P_379_TwoROCpaired
        '
        Me.P_379_TwoROCpaired.Name = "P_379_TwoROCpaired"
        Me.P_379_TwoROCpaired.Text = "Two RO Cpaired"
        '
        'P_378_TwoROCIndGrp
        '
        Me.P_378_TwoROCIndGrp.Name = "P_378_TwoROCIndGrp"
        Me.P_378_TwoROCIndGrp.Text = "Two ROC Ind Grp"
        '
        'P_182_ROC1b
        '
        Me.P_182_ROC1b.Name = "P_182_ROC1b"
        Me.P_182_ROC1b.Text = "ROC1b"
        '
        'Menu_Analysis_Survey
        '
        Me.Menu_Analysis_Survey.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_164_ConTables1a, Me.P_166_FreqTables1g, Me.P_305_CochransQ1g, Me.P_393_SummaryTables1f, Me.P_397_SumLists123, Me.P_424_ClustMeans_4, Me.P_425_ClustProps_4, Me.P_426_ClustRates_4, Me.ToolStripSeparator120, Me.P_003_LogLin1f, Me.ToolStripSeparator121, Me.P_049_ItemAnal1f, Me.ToolStripSeparator102, Me.P_023_Screen1b, Me.ToolStripSeparator122, Me.P_165_DescTablesRetired})
        Me.Menu_Analysis_Survey.Name = "Menu_Analysis_Survey"
        Me.Menu_Analysis_Survey.Text = "Survey"
        '
        'P_164_ConTables1a
        '
        Me.P_164_ConTables1a.Name = "P_164_ConTables1a"
        Me.P_164_ConTables1a.Text = "Con Tables1a"
        '
        'P_166_FreqTables1g
        '
        Me.P_166_FreqTables1g.Name = "P_166_FreqTables1g"
        Me.P_166_FreqTables1g.Text = "Freq Tables1g"
        '
        'P_305_CochransQ1g
        '
        Me.P_305_CochransQ1g.Name = "P_305_CochransQ1g"
        Me.P_305_CochransQ1g.Text = "Cochrans Q1g"
        '
        'P_393_SummaryTables1f
        '
        Me.P_393_SummaryTables1f.Name = "P_393_SummaryTables1f"
        Me.P_393_SummaryTables1f.Text = "Summary Tables1f"
        '
        'P_397_SumLists123
        '
        Me.P_397_SumLists123.Name = "P_397_SumLists123"
        Me.P_397_SumLists123.Text = "Sum Lists123"
        '
        'P_424_ClustMeans_4
        '
        Me.P_424_ClustMeans_4.Name = "P_424_ClustMeans_4"
        Me.P_424_ClustMeans_4.Text = "Clust Means"
        '
        'P_425_ClustProps_4
        '
        Me.P_425_ClustProps_4.Name = "P_425_ClustProps_4"
        Me.P_425_ClustProps_4.Text = "Clust Props"
        '
        'P_426_ClustRates_4
        '
        Me.P_426_ClustRates_4.Name = "P_426_ClustRates_4"
        Me.P_426_ClustRates_4.Text = "Clust Rates"
        '
        'ToolStripSeparator120
        '
        Me.ToolStripSeparator120.Name = "ToolStripSeparator120"
        '
        'P_003_LogLin1f
        '
        Me.P_003_LogLin1f.Name = "P_003_LogLin1f"
        Me.P_003_LogLin1f.Text = "Log Lin1f"
        '
        'ToolStripSeparator121
        '
        Me.ToolStripSeparator121.Name = "ToolStripSeparator121"
        '
        'P_049_ItemAnal1f
        '
        Me.P_049_ItemAnal1f.Name = "P_049_ItemAnal1f"
        Me.P_049_ItemAnal1f.Text = "Item Anal1f"
        '
        'ToolStripSeparator102
        '
        Me.ToolStripSeparator102.Name = "ToolStripSeparator102"
        '
        'P_023_Screen1b
        '
        Me.P_023_Screen1b.Name = "P_023_Screen1b"
        Me.P_023_Screen1b.Text = "Screen1b"
        '
        'ToolStripSeparator122
        '
        Me.ToolStripSeparator122.Name = "ToolStripSeparator122"
        '
        'P_165_DescTablesRetired
        '
        Me.P_165_DescTablesRetired.Name = "P_165_DescTablesRetired"
        Me.P_165_DescTablesRetired.Text = "Desc Tables Retired"
        '
        'Menu_Analysis_Survival
        '
        Me.Menu_Analysis_Survival.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_147_CumInc, Me.P_150_KapMeier_1, Me.P_151_LifeTable, Me.ToolStripMenuItem35, Me.P_162_CoxReg_2, Me.P_103_WeibullReg_2, Me.ToolStripMenuItem36, Me.P_421_CoxRegNI, Me.P_422_CoxRegSup, Me.P_423_CoxRegEq, Me.ToolStripSeparator56, Me.P_101_BetaFit, Me.P_102_WeibullFit, Me.P_100_GammaFit, Me.ToolStripMenuItem37, Me.P_070_MHTest_2, Me.P_083_Probit_1, Me.MenuSpacer, Me.P_186_TolInt_3, Me.ToolStripSeparator129, Me.P_426_ClustRates_6, Me.P_139_SurvParmConvTool_2, Me.P_184_TimeCalc_1, Me.ToolStripMenuItem25})
        Me.Menu_Analysis_Survival.Name = "Menu_Analysis_Survival"
        Me.Menu_Analysis_Survival.Text = "Survival"
        '
        'P_147_CumInc
        '
        Me.P_147_CumInc.Name = "P_147_CumInc"
        Me.P_147_CumInc.Text = "Cum Inc"
        '
        'P_150_KapMeier_1
        '
        Me.P_150_KapMeier_1.Name = "P_150_KapMeier_1"
        Me.P_150_KapMeier_1.Text = "Kap Meier"
        '
        'P_151_LifeTable
        '
        Me.P_151_LifeTable.Name = "P_151_LifeTable"
        Me.P_151_LifeTable.Text = "Life Table"
        '
        'ToolStripMenuItem35
        '
        Me.ToolStripMenuItem35.Name = "ToolStripMenuItem35"
        '
        'P_162_CoxReg_2
        '
        Me.P_162_CoxReg_2.Name = "P_162_CoxReg_2"
        Me.P_162_CoxReg_2.Text = "Cox Reg"
        '
        'P_103_WeibullReg_2
        '
        Me.P_103_WeibullReg_2.Name = "P_103_WeibullReg_2"
        Me.P_103_WeibullReg_2.Text = "Weibull Reg"
        '
        'ToolStripMenuItem36
        '
        Me.ToolStripMenuItem36.Name = "ToolStripMenuItem36"
        '
        'P_421_CoxRegNI
        '
        Me.P_421_CoxRegNI.Name = "P_421_CoxRegNI"
        Me.P_421_CoxRegNI.Text = "Cox Reg NI"
        '
        'P_422_CoxRegSup
        '
        Me.P_422_CoxRegSup.Name = "P_422_CoxRegSup"
        Me.P_422_CoxRegSup.Text = "Cox Reg Sup"
        '
        'P_423_CoxRegEq
        '
        Me.P_423_CoxRegEq.Name = "P_423_CoxRegEq"
        Me.P_423_CoxRegEq.Text = "Cox Reg Eq"
        '
        'ToolStripSeparator56
        '
        Me.ToolStripSeparator56.Name = "ToolStripSeparator56"
        '
        'P_101_BetaFit
        '
        Me.P_101_BetaFit.Name = "P_101_BetaFit"
        Me.P_101_BetaFit.Text = "Beta Fit"
        '
        'P_102_WeibullFit
        '
        Me.P_102_WeibullFit.Name = "P_102_WeibullFit"
        Me.P_102_WeibullFit.Text = "Weibull Fit"
        '
        'P_100_GammaFit
        '
        Me.P_100_GammaFit.Name = "P_100_GammaFit"
        Me.P_100_GammaFit.Text = "Gamma Fit"
        '
        'ToolStripMenuItem37
        '
        Me.ToolStripMenuItem37.Name = "ToolStripMenuItem37"
        '
        'P_070_MHTest_2
        '
        Me.P_070_MHTest_2.Name = "P_070_MHTest_2"
        Me.P_070_MHTest_2.Text = "MH Test"
        '
        'P_083_Probit_1
        '
        Me.P_083_Probit_1.Name = "P_083_Probit_1"
        Me.P_083_Probit_1.Text = "Probit"
        '
        'MenuSpacer
        '
        Me.MenuSpacer.Name = "MenuSpacer"
        '
        'P_186_TolInt_3
        '
        Me.P_186_TolInt_3.Name = "P_186_TolInt_3"
        Me.P_186_TolInt_3.Text = "Tol Int"
        '
        'ToolStripSeparator129
        '
        Me.ToolStripSeparator129.Name = "ToolStripSeparator129"
        '
        'P_426_ClustRates_6
        '
        Me.P_426_ClustRates_6.Name = "P_426_ClustRates_6"
        Me.P_426_ClustRates_6.Text = "Clust Rates"
        '
        'P_139_SurvParmConvTool_2
        '
        Me.P_139_SurvParmConvTool_2.Name = "P_139_SurvParmConvTool_2"
        Me.P_139_SurvParmConvTool_2.Text = "Surv Parm Conv Tool"
        '
        'P_184_TimeCalc_1
        '
        Me.P_184_TimeCalc_1.Name = "P_184_TimeCalc_1"
        Me.P_184_TimeCalc_1.Text = "Time Calc"
        '
        'ToolStripMenuItem25
        '
        Me.ToolStripMenuItem25.Name = "ToolStripMenuItem25"
        '
        'Menu_Analysis_TimeSeries
        '
        Me.Menu_Analysis_TimeSeries.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_034_AIRMA1b, Me.P_036_AutoARMA1b, Me.P_043_TheoARMA1b, Me.ToolStripSeparator84, Me.P_035_AutoCorr1b, Me.P_037_CrossCorr1b, Me.P_042_SpecAnalysis1b, Me.ToolStripSeparator85, Me.P_038_Decomp1b, Me.P_039_ExpSmth1b, Me.P_040_ExpSmthTrnd1b, Me.P_041_ExpSmthTrndSeas1b, Me.ToolStripSeparator86, Me.P_318_HarmReg1d, Me.ToolStripSeparator87, Me.P_334_Runs1c})
        Me.Menu_Analysis_TimeSeries.Name = "Menu_Analysis_TimeSeries"
        Me.Menu_Analysis_TimeSeries.Text = "Time Series"
        '
        'P_034_AIRMA1b
        '
        Me.P_034_AIRMA1b.Name = "P_034_AIRMA1b"
        Me.P_034_AIRMA1b.Text = "AIRMA1b"
        '
        'P_036_AutoARMA1b
        '
        Me.P_036_AutoARMA1b.Name = "P_036_AutoARMA1b"
        Me.P_036_AutoARMA1b.Text = "Auto ARMA1b"
        '
        'P_043_TheoARMA1b
        '
        Me.P_043_TheoARMA1b.Name = "P_043_TheoARMA1b"
        Me.P_043_TheoARMA1b.Text = "Theo ARMA1b"
        '
        'ToolStripSeparator84
        '
        Me.ToolStripSeparator84.Name = "ToolStripSeparator84"
        '
        'P_035_AutoCorr1b
        '
        Me.P_035_AutoCorr1b.Name = "P_035_AutoCorr1b"
        Me.P_035_AutoCorr1b.Text = "Auto Corr1b"
        '
        'P_037_CrossCorr1b
        '
        Me.P_037_CrossCorr1b.Name = "P_037_CrossCorr1b"
        Me.P_037_CrossCorr1b.Text = "Cross Corr1b"
        '
        'P_042_SpecAnalysis1b
        '
        Me.P_042_SpecAnalysis1b.Name = "P_042_SpecAnalysis1b"
        Me.P_042_SpecAnalysis1b.Text = "Spec Analysis1b"
        '
        'ToolStripSeparator85
        '
        Me.ToolStripSeparator85.Name = "ToolStripSeparator85"
        '
        'P_038_Decomp1b
        '
        Me.P_038_Decomp1b.Name = "P_038_Decomp1b"
        Me.P_038_Decomp1b.Text = "Decomp1b"
        '
        'P_039_ExpSmth1b
        '
        Me.P_039_ExpSmth1b.Name = "P_039_ExpSmth1b"
        Me.P_039_ExpSmth1b.Text = "Exp Smth1b"
        '
        'P_040_ExpSmthTrnd1b
        '
        Me.P_040_ExpSmthTrnd1b.Name = "P_040_ExpSmthTrnd1b"
        Me.P_040_ExpSmthTrnd1b.Text = "Exp Smth Trnd1b"
        '
        'P_041_ExpSmthTrndSeas1b
        '
        Me.P_041_ExpSmthTrndSeas1b.Name = "P_041_ExpSmthTrndSeas1b"
        Me.P_041_ExpSmthTrndSeas1b.Text = "Exp Smth Trnd Seas1b"
        '
        'ToolStripSeparator86
        '
        Me.ToolStripSeparator86.Name = "ToolStripSeparator86"
        '
        'P_318_HarmReg1d
        '
        Me.P_318_HarmReg1d.Name = "P_318_HarmReg1d"
        Me.P_318_HarmReg1d.Text = "Harm Reg1d"
        '
        'ToolStripSeparator87
        '
        Me.ToolStripSeparator87.Name = "ToolStripSeparator87"
        '
        'P_334_Runs1c
        '
        Me.P_334_Runs1c.Name = "P_334_Runs1c"
        Me.P_334_Runs1c.Text = "Runs1c"
        '
        'Menu_Analysis_TTest
        '
        Me.Menu_Analysis_TTest.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Analysis_TTest_One, Me.Menu_Analysis_TTest_Paired, Me.Menu_Analysis_TTest_Two, Me.Menu_Analysis_TTest_Crossover, Me.Menu_Analysis_TTest_Multivariate, Me.MenuAnalysisTTestTwo, Me.MenuAnalysisTTestCrossover, Me.MenuAnalysisTTestMultivariate})
        Me.Menu_Analysis_TTest.Name = "Menu_Analysis_TTest"
        Me.Menu_Analysis_TTest.Text = "T Test"
        '
        'Menu_Analysis_TTest_One
        '
        Me.Menu_Analysis_TTest_One.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_051_TTest1_1, Me.ToolStripMenuItem87, Me.P_411_TTest1NI, Me.P_412_TTest1Sup, Me.P_413_TTest1Eq})
        Me.Menu_Analysis_TTest_One.Name = "Menu_Analysis_TTest_One"
        Me.Menu_Analysis_TTest_One.Text = "One"
        '
        'P_051_TTest1_1
        '
        Me.P_051_TTest1_1.Name = "P_051_TTest1_1"
        Me.P_051_TTest1_1.Text = "T Test1"
        '
        'ToolStripMenuItem87
        '
        Me.ToolStripMenuItem87.Name = "ToolStripMenuItem87"
        '
        'P_411_TTest1NI
        '
        Me.P_411_TTest1NI.Name = "P_411_TTest1NI"
        Me.P_411_TTest1NI.Text = "T Test1 NI"
        '
        'P_412_TTest1Sup
        '
        Me.P_412_TTest1Sup.Name = "P_412_TTest1Sup"
        Me.P_412_TTest1Sup.Text = "T Test1 Sup"
        '
        'P_413_TTest1Eq
        '
        Me.P_413_TTest1Eq.Name = "P_413_TTest1Eq"
        Me.P_413_TTest1Eq.Text = "T Test1 Eq"
        '
        'Menu_Analysis_TTest_Paired
        '
        Me.Menu_Analysis_TTest_Paired.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_021_TTestPaired_1, Me.P_313_PairedTNI, Me.P_410_PairedTSup, Me.P_312_PairedTEq})
        Me.Menu_Analysis_TTest_Paired.Name = "Menu_Analysis_TTest_Paired"
        Me.Menu_Analysis_TTest_Paired.Text = "Paired"
        '
        'P_021_TTestPaired_1
        '
        Me.P_021_TTestPaired_1.Name = "P_021_TTestPaired_1"
        Me.P_021_TTestPaired_1.Text = "T Test Paired"
        '
        'P_313_PairedTNI
        '
        Me.P_313_PairedTNI.Name = "P_313_PairedTNI"
        Me.P_313_PairedTNI.Text = "Paired TNI"
        '
        'P_410_PairedTSup
        '
        Me.P_410_PairedTSup.Name = "P_410_PairedTSup"
        Me.P_410_PairedTSup.Text = "Paired T Sup"
        '
        'P_312_PairedTEq
        '
        Me.P_312_PairedTEq.Name = "P_312_PairedTEq"
        Me.P_312_PairedTEq.Text = "Paired T Eq"
        '
        'Menu_Analysis_TTest_Two
        '
        Me.Menu_Analysis_TTest_Two.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_012_TTest2_1, Me.P_016_TTest2MSD, Me.P_316_TTest2NI, Me.P_414_TTest2NI, Me.P_317_TTestEQ, Me.P_400_TTest2GS_1, Me.P_430_ANCOVA2G_3, Me.P_301_BoxCox1Way_2})
        Me.Menu_Analysis_TTest_Two.Name = "Menu_Analysis_TTest_Two"
        Me.Menu_Analysis_TTest_Two.Text = "Two"
        '
        'P_012_TTest2_1
        '
        Me.P_012_TTest2_1.Name = "P_012_TTest2_1"
        Me.P_012_TTest2_1.Text = "T Test2"
        '
        'P_016_TTest2MSD
        '
        Me.P_016_TTest2MSD.Name = "P_016_TTest2MSD"
        Me.P_016_TTest2MSD.Text = "T Test2 MSD"
        '
        'P_316_TTest2NI
        '
        Me.P_316_TTest2NI.Name = "P_316_TTest2NI"
        Me.P_316_TTest2NI.Text = "T Test2 NI"
        '
        'P_414_TTest2NI
        '
        Me.P_414_TTest2NI.Name = "P_414_TTest2NI"
        Me.P_414_TTest2NI.Text = "T Test2 NI"
        '
        'P_317_TTestEQ
        '
        Me.P_317_TTestEQ.Name = "P_317_TTestEQ"
        Me.P_317_TTestEQ.Text = "T Test EQ"
        '
        'P_400_TTest2GS_1
        '
        Me.P_400_TTest2GS_1.Name = "P_400_TTest2GS_1"
        Me.P_400_TTest2GS_1.Text = "T Test2 GS"
        '
        'P_430_ANCOVA2G_3
        '
        Me.P_430_ANCOVA2G_3.Name = "P_430_ANCOVA2G_3"
        Me.P_430_ANCOVA2G_3.Text = "ANCOVA2 G"
        '
        'P_301_BoxCox1Way_2
        '
        Me.P_301_BoxCox1Way_2.Name = "P_301_BoxCox1Way_2"
        Me.P_301_BoxCox1Way_2.Text = "Box Cox1 Way"
        '
        'Menu_Analysis_TTest_Crossover
        '
        Me.Menu_Analysis_TTest_Crossover.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_415_CrossOverNI, Me.P_416_CrossOverSup, Me.P_417_CrossOverEq})
        Me.Menu_Analysis_TTest_Crossover.Name = "Menu_Analysis_TTest_Crossover"
        Me.Menu_Analysis_TTest_Crossover.Text = "Crossover"
        '
        'P_415_CrossOverNI
        '
        Me.P_415_CrossOverNI.Name = "P_415_CrossOverNI"
        Me.P_415_CrossOverNI.Text = "Cross Over NI"
        '
        'P_416_CrossOverSup
        '
        Me.P_416_CrossOverSup.Name = "P_416_CrossOverSup"
        Me.P_416_CrossOverSup.Text = "Cross Over Sup"
        '
        'P_417_CrossOverEq
        '
        Me.P_417_CrossOverEq.Name = "P_417_CrossOverEq"
        Me.P_417_CrossOverEq.Text = "Cross Over Eq"
        '
        'Menu_Analysis_TTest_Multivariate
        '
        Me.Menu_Analysis_TTest_Multivariate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MethodComparisonToolStripMenuItem, Me.P_307_BlandAltman82})
        Me.Menu_Analysis_TTest_Multivariate.Name = "Menu_Analysis_TTest_Multivariate"
        Me.Menu_Analysis_TTest_Multivariate.Text = "Multivariate"
        '
        'MethodComparisonToolStripMenuItem
        '
        Me.MethodComparisonToolStripMenuItem.Name = "MethodComparisonToolStripMenuItem"
        Me.MethodComparisonToolStripMenuItem.Text = "Method Comparison"
        '
        'P_307_BlandAltman82
        '
        Me.P_307_BlandAltman82.Name = "P_307_BlandAltman82"
        Me.P_307_BlandAltman82.Text = "Bland Altman82"
        '
        'Menu_Analysis_TwoWayTables
        '
        Me.Menu_Analysis_TwoWayTables.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_164_CrossTabs1b, Me.P_305_CochQ1d, Me.P_003_LogLin1e, Me.P_070_ManHan1b})
        Me.Menu_Analysis_TwoWayTables.Name = "Menu_Analysis_TwoWayTables"
        Me.Menu_Analysis_TwoWayTables.Text = "Two Way Tables"
        '
        'P_164_CrossTabs1b
        '
        Me.P_164_CrossTabs1b.Name = "P_164_CrossTabs1b"
        Me.P_164_CrossTabs1b.Text = "Cross Tabs1b"
        '
        'P_305_CochQ1d
        '
        Me.P_305_CochQ1d.Name = "P_305_CochQ1d"
        Me.P_305_CochQ1d.Text = "Coch Q1d"
        '
        'P_003_LogLin1e
        '
        Me.P_003_LogLin1e.Name = "P_003_LogLin1e"
        Me.P_003_LogLin1e.Text = "Log Lin1e"
        '
        'P_070_ManHan1b
        '
        Me.P_070_ManHan1b.Name = "P_070_ManHan1b"
        Me.P_070_ManHan1b.Text = "Man Han1b"
        '
        'Menu_Analysis_FindProc
        '
        Me.Menu_Analysis_FindProc.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_282_ClustHeapMap})
        Me.Menu_Analysis_FindProc.Name = "Menu_Analysis_FindProc"
        Me.Menu_Analysis_FindProc.Text = "Find Proc"
        '
        'P_282_ClustHeapMap
        '
        Me.P_282_ClustHeapMap.Name = "P_282_ClustHeapMap"
        Me.P_282_ClustHeapMap.Text = "Clust Heap Map"
        '
        'Menu_Graphics_Dendrograms
        '
        Me.Menu_Graphics_Dendrograms.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_006_HCluster_2, Me.P_282_ClustHeapMap_2})
        Me.Menu_Graphics_Dendrograms.Name = "Menu_Graphics_Dendrograms"
        Me.Menu_Graphics_Dendrograms.Text = "Dendrograms"
        '
        'P_006_HCluster_2
        '
        Me.P_006_HCluster_2.Name = "P_006_HCluster_2"
        Me.P_006_HCluster_2.Text = "H Cluster"
        '
        'P_282_ClustHeapMap_2
        '
        Me.P_282_ClustHeapMap_2.Name = "P_282_ClustHeapMap_2"
        Me.P_282_ClustHeapMap_2.Text = "Clust Heap Map"
        '
        'Menu_Graphics_HeatMaps
        '
        Me.Menu_Graphics_HeatMaps.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_282_ClustHeapMap_3, Me.P_092_3DSurfacePlot_3, Me.ptBiserialCorr9MenuItem, Me.toolStripSeparator109, Me.boxCoxLinReg1MenuItem, Me.toolStripSeparator35, Me.P_044_CanCorr_2, Me.itemAn1dMenuItem, Me.toolStripSeparator34, Me.blandAltman81MenuItem, Me.linsCccMenuItem, Me.toolStripSeparator103, Me.circCorr1aMenuItem})
        Me.Menu_Graphics_HeatMaps.Name = "Menu_Graphics_HeatMaps"
        Me.Menu_Graphics_HeatMaps.Text = "Heat Maps"
        '
        'P_282_ClustHeapMap_3
        '
        Me.P_282_ClustHeapMap_3.Name = "P_282_ClustHeapMap_3"
        Me.P_282_ClustHeapMap_3.Text = "Clust Heap Map"
        '
        'P_092_3DSurfacePlot_3
        '
        Me.P_092_3DSurfacePlot_3.Name = "P_092_3DSurfacePlot_3"
        Me.P_092_3DSurfacePlot_3.Text = "3 D Surface Plot"
        '
        'ptBiserialCorr9MenuItem
        '
        Me.ptBiserialCorr9MenuItem.Name = "P_303_ptBiserialCorr9MenuItem"
        Me.ptBiserialCorr9MenuItem.Text = "pt Biserial Corr9"
        '
        'toolStripSeparator109
        '
        Me.toolStripSeparator109.Name = "toolStripSeparator109"
        '
        'boxCoxLinReg1MenuItem
        '
        Me.boxCoxLinReg1MenuItem.Name = "P_302_boxCoxLinReg1MenuItem"
        Me.boxCoxLinReg1MenuItem.Text = "box Cox Lin Reg1"
        '
        'toolStripSeparator35
        '
        Me.toolStripSeparator35.Name = "toolStripSeparator35"
        '
        'P_044_CanCorr_2
        '
        Me.P_044_CanCorr_2.Name = "P_044_CanCorr_2"
        Me.P_044_CanCorr_2.Text = "Can Corr"
        '
        'itemAn1dMenuItem
        '
        Me.itemAn1dMenuItem.Name = "P_049_itemAn1dMenuItem"
        Me.itemAn1dMenuItem.Text = "item An1d"
        '
        'toolStripSeparator34
        '
        Me.toolStripSeparator34.Name = "toolStripSeparator34"
        '
        'blandAltman81MenuItem
        '
        Me.blandAltman81MenuItem.Name = "P_307_blandAltman81MenuItem"
        Me.blandAltman81MenuItem.Text = "bland Altman81"
        '
        'linsCccMenuItem
        '
        Me.linsCccMenuItem.Name = "P_121_linsCccMenuItem"
        Me.linsCccMenuItem.Text = "lins Ccc"
        '
        'toolStripSeparator103
        '
        Me.toolStripSeparator103.Name = "toolStripSeparator103"
        '
        'circCorr1aMenuItem
        '
        Me.circCorr1aMenuItem.Name = "P_398_circCorr1aMenuItem"
        Me.circCorr1aMenuItem.Text = "circ Corr1a"
        '
        'Menu_Analysis_CurveFitting
        '
        Me.Menu_Analysis_CurveFitting.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_177_CurveFitGen_1, Me.fracPolyRegMenuItem, Me.micMent1MenuItem, Me.P_017_CurveFitRPF, Me.P_018_CurveFitRPS, Me.P_020_CurveFitSF, Me.toolStripSeparator110, Me.P_356_RefInt, Me.toolStripSeparator3, Me.P_015_NonLinReg_1, Me.P_013_CurveFitRPFM, Me.P_014_CurveFitRPSM, Me.toolStripSeparator4, Me.P_011_FunctionPlot_2, Me.P_019_ScatPlotMatCF_1, Me.separator4})
        Me.Menu_Analysis_CurveFitting.Name = "Menu_Analysis_CurveFitting"
        Me.Menu_Analysis_CurveFitting.Text = "Curve Fitting"
        '
        'P_177_CurveFitGen_1
        '
        Me.P_177_CurveFitGen_1.Name = "P_177_CurveFitGen_1"
        Me.P_177_CurveFitGen_1.Text = "Curve Fit Gen"
        '
        'fracPolyRegMenuItem
        '
        Me.fracPolyRegMenuItem.Name = "P_394_fracPolyRegMenuItem"
        Me.fracPolyRegMenuItem.Text = "frac Poly Reg"
        '
        'micMent1MenuItem
        '
        Me.micMent1MenuItem.Name = "P_306_micMent1MenuItem"
        Me.micMent1MenuItem.Text = "mic Ment1"
        '
        'P_017_CurveFitRPF
        '
        Me.P_017_CurveFitRPF.Name = "P_017_CurveFitRPF"
        Me.P_017_CurveFitRPF.Text = "Curve Fit RPF"
        '
        'P_018_CurveFitRPS
        '
        Me.P_018_CurveFitRPS.Name = "P_018_CurveFitRPS"
        Me.P_018_CurveFitRPS.Text = "Curve Fit RPS"
        '
        'P_020_CurveFitSF
        '
        Me.P_020_CurveFitSF.Name = "P_020_CurveFitSF"
        Me.P_020_CurveFitSF.Text = "Curve Fit SF"
        '
        'toolStripSeparator110
        '
        Me.toolStripSeparator110.Name = "toolStripSeparator110"
        '
        'P_356_RefInt
        '
        Me.P_356_RefInt.Name = "P_356_RefInt"
        Me.P_356_RefInt.Text = "Ref Int"
        '
        'toolStripSeparator3
        '
        Me.toolStripSeparator3.Name = "toolStripSeparator3"
        '
        'P_015_NonLinReg_1
        '
        Me.P_015_NonLinReg_1.Name = "P_015_NonLinReg_1"
        Me.P_015_NonLinReg_1.Text = "Non Lin Reg"
        '
        'P_013_CurveFitRPFM
        '
        Me.P_013_CurveFitRPFM.Name = "P_013_CurveFitRPFM"
        Me.P_013_CurveFitRPFM.Text = "Curve Fit RPFM"
        '
        'P_014_CurveFitRPSM
        '
        Me.P_014_CurveFitRPSM.Name = "P_014_CurveFitRPSM"
        Me.P_014_CurveFitRPSM.Text = "Curve Fit RPSM"
        '
        'toolStripSeparator4
        '
        Me.toolStripSeparator4.Name = "toolStripSeparator4"
        '
        'P_011_FunctionPlot_2
        '
        Me.P_011_FunctionPlot_2.Name = "P_011_FunctionPlot_2"
        Me.P_011_FunctionPlot_2.Text = "Function Plot"
        '
        'P_019_ScatPlotMatCF_1
        '
        Me.P_019_ScatPlotMatCF_1.Name = "P_019_ScatPlotMatCF_1"
        Me.P_019_ScatPlotMatCF_1.Text = "Scat Plot Mat CF"
        '
        'separator4
        '
        Me.separator4.Name = "separator4"
        '
        'Menu_Analysis_DescriptiveStats
        '
        Me.Menu_Analysis_DescriptiveStats.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_024_DescStat_1, Me.P_393_DescTables_1, Me.dssl2MenuItem, Me.toolStripMenuItem9, Me.clustMeans3MenuItem, Me.toolStripSeparator158, Me.P_164_CrossTab_1, Me.P_166_FreqTables_1, Me.toolStripMenuItem68, Me.boxCox1MenuItem, Me.P_023_DataScreening_1, Me.P_287_DataSim_2, Me.toolStripMenuItem29, Me.outlierTestMenuItem, Me.normalityTestsMenuItem, Me.toolStripSeparator64, Me.AucMenuItem, Me.P_261_Circular_1, Me.ToleranceIntervalMenuItem, Me.toolStripSeparator69, Me.P_165_DescTables_1})
        Me.Menu_Analysis_DescriptiveStats.Name = "Menu_Analysis_DescriptiveStats"
        Me.Menu_Analysis_DescriptiveStats.Text = "Descriptive Stats"
        '
        'P_024_DescStat_1
        '
        Me.P_024_DescStat_1.Name = "P_024_DescStat_1"
        Me.P_024_DescStat_1.Text = "Desc Stat"
        '
        'P_393_DescTables_1
        '
        Me.P_393_DescTables_1.Name = "P_393_DescTables_1"
        Me.P_393_DescTables_1.Text = "Desc Tables"
        '
        'dssl2MenuItem
        '
        Me.dssl2MenuItem.Name = "P_397_dssl2MenuItem"
        Me.dssl2MenuItem.Text = "dssl2"
        '
        'toolStripMenuItem9
        '
        Me.toolStripMenuItem9.Name = "toolStripMenuItem9"
        '
        'clustMeans3MenuItem
        '
        Me.clustMeans3MenuItem.Name = "P_424_clustMeans3MenuItem"
        Me.clustMeans3MenuItem.Text = "clust Means3"
        '
        'toolStripSeparator158
        '
        Me.toolStripSeparator158.Name = "toolStripSeparator158"
        '
        'P_164_CrossTab_1
        '
        Me.P_164_CrossTab_1.Name = "P_164_CrossTab_1"
        Me.P_164_CrossTab_1.Text = "Cross Tab"
        '
        'P_166_FreqTables_1
        '
        Me.P_166_FreqTables_1.Name = "P_166_FreqTables_1"
        Me.P_166_FreqTables_1.Text = "Freq Tables"
        '
        'toolStripMenuItem68
        '
        Me.toolStripMenuItem68.Name = "toolStripMenuItem68"
        '
        'boxCox1MenuItem
        '
        Me.boxCox1MenuItem.Name = "P_300_boxCox1MenuItem"
        Me.boxCox1MenuItem.Text = "box Cox1"
        '
        'P_023_DataScreening_1
        '
        Me.P_023_DataScreening_1.Name = "P_023_DataScreening_1"
        Me.P_023_DataScreening_1.Text = "Data Screening"
        '
        'P_287_DataSim_2
        '
        Me.P_287_DataSim_2.Name = "P_287_DataSim_2"
        Me.P_287_DataSim_2.Text = "Data Sim"
        '
        'toolStripMenuItem29
        '
        Me.toolStripMenuItem29.Name = "toolStripMenuItem29"
        '
        'outlierTestMenuItem
        '
        Me.outlierTestMenuItem.Name = "P_311_outlierTestMenuItem"
        Me.outlierTestMenuItem.Text = "outlier Test"
        '
        'normalityTestsMenuItem
        '
        Me.normalityTestsMenuItem.Name = "P_331_normalityTestsMenuItem"
        Me.normalityTestsMenuItem.Text = "normality Tests"
        '
        'toolStripSeparator64
        '
        Me.toolStripSeparator64.Name = "toolStripSeparator64"
        '
        'AucMenuItem
        '
        Me.AucMenuItem.Name = "P_106_AucMenuItem"
        Me.AucMenuItem.Text = "Auc"
        '
        'P_261_Circular_1
        '
        Me.P_261_Circular_1.Name = "P_261_Circular_1"
        Me.P_261_Circular_1.Text = "Circular"
        '
        'ToleranceIntervalMenuItem
        '
        Me.ToleranceIntervalMenuItem.Name = "P_186_ToleranceIntervalMenuItem"
        Me.ToleranceIntervalMenuItem.Text = "Tolerance Interval"
        '
        'toolStripSeparator69
        '
        Me.toolStripSeparator69.Name = "toolStripSeparator69"
        '
        'P_165_DescTables_1
        '
        Me.P_165_DescTables_1.Name = "P_165_DescTables_1"
        Me.P_165_DescTables_1.Text = "Desc Tables"
        '
        'Menu_Analysis_DOE
        '
        Me.Menu_Analysis_DOE.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_304_RandLists, Me.toolStripSeparator32, Me.DoeBibliographyMenuItem, Me.P_029_DOEFF, Me.P_099_DOELS, Me.P_030_DOERS, Me.P_031_DOESD, Me.P_032_DOET, Me.DoeTwoLevelMenuItem, Me.toolStripMenuItem12, Me.P_086_DOEDG, Me.toolStripMenuItem13, Me.P_105_DOEDO, Me.toolStripMenuItem14, Me.normalityTests2MenuItem, Me.tolInt1bMenuItem, Me.anova1W2MenuItem, Me.kapMeier5bMenuItem})
        Me.Menu_Analysis_DOE.Name = "Menu_Analysis_DOE"
        Me.Menu_Analysis_DOE.Text = "DOE"
        '
        'P_304_RandLists
        '
        Me.P_304_RandLists.Name = "P_304_RandLists"
        Me.P_304_RandLists.Text = "Rand Lists"
        '
        'toolStripSeparator32
        '
        Me.toolStripSeparator32.Name = "toolStripSeparator32"
        '
        'DoeBibliographyMenuItem
        '
        Me.DoeBibliographyMenuItem.Name = "DoeBibliographyMenuItem"
        Me.DoeBibliographyMenuItem.Text = "Doe Bibliography"
        '
        'P_029_DOEFF
        '
        Me.P_029_DOEFF.Name = "P_029_DOEFF"
        Me.P_029_DOEFF.Text = "DOEFF"
        '
        'P_099_DOELS
        '
        Me.P_099_DOELS.Name = "P_099_DOELS"
        Me.P_099_DOELS.Text = "DOELS"
        '
        'P_030_DOERS
        '
        Me.P_030_DOERS.Name = "P_030_DOERS"
        Me.P_030_DOERS.Text = "DOERS"
        '
        'P_031_DOESD
        '
        Me.P_031_DOESD.Name = "P_031_DOESD"
        Me.P_031_DOESD.Text = "DOESD"
        '
        'P_032_DOET
        '
        Me.P_032_DOET.Name = "P_032_DOET"
        Me.P_032_DOET.Text = "DOET"
        '
        'DoeTwoLevelMenuItem
        '
        Me.DoeTwoLevelMenuItem.Name = "DoeTwoLevelMenuItem"
        Me.DoeTwoLevelMenuItem.Text = "Doe Two Level"
        '
        'toolStripMenuItem12
        '
        Me.toolStripMenuItem12.Name = "toolStripMenuItem12"
        '
        'P_086_DOEDG
        '
        Me.P_086_DOEDG.Name = "P_086_DOEDG"
        Me.P_086_DOEDG.Text = "DOEDG"
        '
        'toolStripMenuItem13
        '
        Me.toolStripMenuItem13.Name = "toolStripMenuItem13"
        '
        'P_105_DOEDO
        '
        Me.P_105_DOEDO.Name = "P_105_DOEDO"
        Me.P_105_DOEDO.Text = "DOEDO"
        '
        'toolStripMenuItem14
        '
        Me.toolStripMenuItem14.Name = "toolStripMenuItem14"
        '
        'normalityTests2MenuItem
        '
        Me.normalityTests2MenuItem.Name = "P_331_normalityTests2MenuItem"
        Me.normalityTests2MenuItem.Text = "normality Tests2"
        '
        'tolInt1bMenuItem
        '
        Me.tolInt1bMenuItem.Name = "P_186_tolInt1bMenuItem"
        Me.tolInt1bMenuItem.Text = "tol Int1b"
        '
        'anova1W2MenuItem
        '
        Me.anova1W2MenuItem.Name = "P_005_anova1W2MenuItem"
        Me.anova1W2MenuItem.Text = "anova1 W2"
        '
        'kapMeier5bMenuItem
        '
        Me.kapMeier5bMenuItem.Name = "P_150_kapMeier5bMenuItem"
        Me.kapMeier5bMenuItem.Text = "kap Meier5b"
        '
        'menuAnalysisNonparametricsMwu
        '
        Me.menuAnalysisNonparametricsMwu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tTest2_2MenuItem, Me.tTest2Ni2MenuItem, Me.tTest2Ni2_2MenuItem, Me.tTestEq2MenuItem, Me.P_145_CrossOver_2, Me.crossOverNi2MenuItem, Me.crossOverSup2MenuItem, Me.crossOverEq2MenuItem})
        Me.menuAnalysisNonparametricsMwu.Name = "menuAnalysisNonparametricsMwu"
        Me.menuAnalysisNonparametricsMwu.Text = "Mwu"
        '
        'tTest2_2MenuItem
        '
        Me.tTest2_2MenuItem.Name = "P_012_tTest2_2MenuItem"
        Me.tTest2_2MenuItem.Text = "t Test2 2"
        '
        'tTest2Ni2MenuItem
        '
        Me.tTest2Ni2MenuItem.Name = "P_316_tTest2Ni2MenuItem"
        Me.tTest2Ni2MenuItem.Text = "t Test2 Ni2"
        '
        'tTest2Ni2_2MenuItem
        '
        Me.tTest2Ni2_2MenuItem.Name = "P_414_tTest2Ni2_2MenuItem"
        Me.tTest2Ni2_2MenuItem.Text = "t Test2 Ni2 2"
        '
        'tTestEq2MenuItem
        '
        Me.tTestEq2MenuItem.Name = "P_317_tTestEq2MenuItem"
        Me.tTestEq2MenuItem.Text = "t Test Eq2"
        '
        'P_145_CrossOver_2
        '
        Me.P_145_CrossOver_2.Name = "P_145_CrossOver_2"
        Me.P_145_CrossOver_2.Text = "Cross Over"
        '
        'crossOverNi2MenuItem
        '
        Me.crossOverNi2MenuItem.Name = "P_415_crossOverNi2MenuItem"
        Me.crossOverNi2MenuItem.Text = "cross Over Ni2"
        '
        'crossOverSup2MenuItem
        '
        Me.crossOverSup2MenuItem.Name = "P_416_crossOverSup2MenuItem"
        Me.crossOverSup2MenuItem.Text = "cross Over Sup2"
        '
        'crossOverEq2MenuItem
        '
        Me.crossOverEq2MenuItem.Name = "P_417_crossOverEq2MenuItem"
        Me.crossOverEq2MenuItem.Text = "cross Over Eq2"
        '
        'menuAnalysisNonparametricsMcNemar
        '
        Me.menuAnalysisNonparametricsMcNemar.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mcNemar2MenuItem, Me.crossTabs1dMenuItem, Me.cochransQ3MenuItem, Me.P_262_NonDetects_2})
        Me.menuAnalysisNonparametricsMcNemar.Name = "menuAnalysisNonparametricsMcNemar"
        Me.menuAnalysisNonparametricsMcNemar.Text = "Mc Nemar"
        '
        'mcNemar2MenuItem
        '
        Me.mcNemar2MenuItem.Name = "P_339_mcNemar2MenuItem"
        Me.mcNemar2MenuItem.Text = "mc Nemar2"
        '
        'crossTabs1dMenuItem
        '
        Me.crossTabs1dMenuItem.Name = "P_164_crossTabs1dMenuItem"
        Me.crossTabs1dMenuItem.Text = "cross Tabs1d"
        '
        'cochransQ3MenuItem
        '
        Me.cochransQ3MenuItem.Name = "P_305_cochransQ3MenuItem"
        Me.cochransQ3MenuItem.Text = "cochrans Q3"
        '
        'P_262_NonDetects_2
        '
        Me.P_262_NonDetects_2.Name = "P_262_NonDetects_2"
        Me.P_262_NonDetects_2.Text = "Non Detects"
        '
        'menuAnalysisNonparametricsRand
        '
        Me.menuAnalysisNonparametricsRand.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tTest1StMenuItem, Me.prdTTest123MenuItem, Me.twoSttest123MenuItem, Me.linReg123MenuItem, Me.cfGen12MenuItem, Me.micMen122MenuItem, Me.hotel1s123MenuItem, Me.hotel2123MenuItem, Me.kapMir123MenuItem})
        Me.menuAnalysisNonparametricsRand.Name = "menuAnalysisNonparametricsRand"
        Me.menuAnalysisNonparametricsRand.Text = "Rand"
        '
        'tTest1StMenuItem
        '
        Me.tTest1StMenuItem.Name = "P_051_tTest1StMenuItem"
        Me.tTest1StMenuItem.Text = "t Test1 St"
        '
        'prdTTest123MenuItem
        '
        Me.prdTTest123MenuItem.Name = "P_021_prdTTest123MenuItem"
        Me.prdTTest123MenuItem.Text = "prd T Test123"
        '
        'twoSttest123MenuItem
        '
        Me.twoSttest123MenuItem.Name = "P_012_twoSttest123MenuItem"
        Me.twoSttest123MenuItem.Text = "two Sttest123"
        '
        'linReg123MenuItem
        '
        Me.linReg123MenuItem.Name = "P_153_linReg123MenuItem"
        Me.linReg123MenuItem.Text = "lin Reg123"
        '
        'cfGen12MenuItem
        '
        Me.cfGen12MenuItem.Name = "P_177_cfGen12MenuItem"
        Me.cfGen12MenuItem.Text = "cf Gen12"
        '
        'micMen122MenuItem
        '
        Me.micMen122MenuItem.Name = "P_306_micMen122MenuItem"
        Me.micMen122MenuItem.Text = "mic Men122"
        '
        'hotel1s123MenuItem
        '
        Me.hotel1s123MenuItem.Name = "P_155_hotel1s123MenuItem"
        Me.hotel1s123MenuItem.Text = "hotel1s123"
        '
        'hotel2123MenuItem
        '
        Me.hotel2123MenuItem.Name = "P_154_hotel2123MenuItem"
        Me.hotel2123MenuItem.Text = "hotel2123"
        '
        'kapMir123MenuItem
        '
        Me.kapMir123MenuItem.Name = "P_150_kapMir123MenuItem"
        Me.kapMir123MenuItem.Text = "kap Mir123"
        '
        'menuAnalysisNonparametricsRoc
        '
        Me.menuAnalysisNonparametricsRoc.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.rocOne1dMenuItem, Me.twoRocPaired2bMenuItem, Me.twoRocIndGrp2bMenuItem, Me.runsAnalysis5MenuItem})
        Me.menuAnalysisNonparametricsRoc.Name = "menuAnalysisNonparametricsRoc"
        Me.menuAnalysisNonparametricsRoc.Text = "Roc"
        '
        'rocOne1dMenuItem
        '
        Me.rocOne1dMenuItem.Name = "P_377_rocOne1dMenuItem"
        Me.rocOne1dMenuItem.Text = "roc One1d"
        '
        'twoRocPaired2bMenuItem
        '
        Me.twoRocPaired2bMenuItem.Name = "P_379_twoRocPaired2bMenuItem"
        Me.twoRocPaired2bMenuItem.Text = "two Roc Paired2b"
        '
        'twoRocIndGrp2bMenuItem
        '
        Me.twoRocIndGrp2bMenuItem.Name = "P_378_twoRocIndGrp2bMenuItem"
        Me.twoRocIndGrp2bMenuItem.Text = "two Roc Ind Grp2b"
        '
        'runsAnalysis5MenuItem
        '
        Me.runsAnalysis5MenuItem.Name = "P_334_runsAnalysis5MenuItem"
        Me.runsAnalysis5MenuItem.Text = "runs Analysis5"
        '
        'menuAnalysisNonparametricsSign
        '
        Me.menuAnalysisNonparametricsSign.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tTest23MenuItem, Me.pairTest23MenuItem})
        Me.menuAnalysisNonparametricsSign.Name = "menuAnalysisNonparametricsSign"
        Me.menuAnalysisNonparametricsSign.Text = "Sign"
        '
        'tTest23MenuItem
        '
        Me.tTest23MenuItem.Name = "P_051_tTest23MenuItem"
        Me.tTest23MenuItem.Text = "t Test23"
        '
        'pairTest23MenuItem
        '
        Me.pairTest23MenuItem.Name = "P_021_pairTest23MenuItem"
        Me.pairTest23MenuItem.Text = "pair Test23"
        '
        'menuAnalysisNonparametricsSpearman
        '
        Me.menuAnalysisNonparametricsSpearman.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.corr1gMenuItem, Me.corrMat2MenuItem, Me.linReg3MenuItem})
        Me.menuAnalysisNonparametricsSpearman.Name = "menuAnalysisNonparametricsSpearman"
        Me.menuAnalysisNonparametricsSpearman.Text = "Spearman"
        '
        'corr1gMenuItem
        '
        Me.corr1gMenuItem.Name = "P_374_corr1gMenuItem"
        Me.corr1gMenuItem.Text = "corr1g"
        '
        'corrMat2MenuItem
        '
        Me.corrMat2MenuItem.Name = "P_056_corrMat2MenuItem"
        Me.corrMat2MenuItem.Text = "corr Mat2"
        '
        'linReg3MenuItem
        '
        Me.linReg3MenuItem.Name = "P_153_linReg3MenuItem"
        Me.linReg3MenuItem.Text = "lin Reg3"
        '
        'menuAnalysisNonparametricsWilcoxon
        '
        Me.menuAnalysisNonparametricsWilcoxon.Name = "menuAnalysisNonparametricsWilcoxon"
        Me.menuAnalysisNonparametricsWilcoxon.Text = "Wilcoxon"
        '
        'menuAnalysisRegressionSubset
        '
        Me.menuAnalysisRegressionSubset.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_054_APReg, Me.P_061_SWReg, Me.subSelMenuItem, Me.P_058_VarSel, Me.toolStripMenuItem32, Me.clr0MenuItem, Me.P_162_CoxReg_3, Me.P_046_Discrim_3, Me.geoReg0MenuItem, Me.P_390_LogReg_2, Me.negBinReg0MenuItem, Me.P_160_PoiReg_2})
        Me.menuAnalysisRegressionSubset.Name = "menuAnalysisRegressionSubset"
        Me.menuAnalysisRegressionSubset.Text = "Subset"
        '
        'P_054_APReg
        '
        Me.P_054_APReg.Name = "P_054_APReg"
        Me.P_054_APReg.Text = "AP Reg"
        '
        'P_061_SWReg
        '
        Me.P_061_SWReg.Name = "P_061_SWReg"
        Me.P_061_SWReg.Text = "SW Reg"
        '
        'subSelMenuItem
        '
        Me.subSelMenuItem.Name = "P_159_subSelMenuItem"
        Me.subSelMenuItem.Text = "sub Sel"
        '
        'P_058_VarSel
        '
        Me.P_058_VarSel.Name = "P_058_VarSel"
        Me.P_058_VarSel.Text = "Var Sel"
        '
        'toolStripMenuItem32
        '
        Me.toolStripMenuItem32.Name = "toolStripMenuItem32"
        '
        'clr0MenuItem
        '
        Me.clr0MenuItem.Name = "P_381_clr0MenuItem"
        Me.clr0MenuItem.Text = "clr0"
        '
        'P_162_CoxReg_3
        '
        Me.P_162_CoxReg_3.Name = "P_162_CoxReg_3"
        Me.P_162_CoxReg_3.Text = "Cox Reg"
        '
        'P_046_Discrim_3
        '
        Me.P_046_Discrim_3.Name = "P_046_Discrim_3"
        Me.P_046_Discrim_3.Text = "Discrim"
        '
        'geoReg0MenuItem
        '
        Me.geoReg0MenuItem.Name = "P_384_geoReg0MenuItem"
        Me.geoReg0MenuItem.Text = "geo Reg0"
        '
        'P_390_LogReg_2
        '
        Me.P_390_LogReg_2.Name = "P_390_LogReg_2"
        Me.P_390_LogReg_2.Text = "Log Reg"
        '
        'negBinReg0MenuItem
        '
        Me.negBinReg0MenuItem.Name = "P_383_negBinReg0MenuItem"
        Me.negBinReg0MenuItem.Text = "neg Bin Reg0"
        '
        'P_160_PoiReg_2
        '
        Me.P_160_PoiReg_2.Name = "P_160_PoiReg_2"
        Me.P_160_PoiReg_2.Text = "Poi Reg"
        '
        'menuAnalysisRegressionTimeSeries
        '
        Me.menuAnalysisRegressionTimeSeries.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_286_MultRegSC1, Me.harmReg1MenuItem, Me.toolStripSeparator96, Me.tsls1bMenuItem})
        Me.menuAnalysisRegressionTimeSeries.Name = "menuAnalysisRegressionTimeSeries"
        Me.menuAnalysisRegressionTimeSeries.Text = "Time Series"
        '
        'P_286_MultRegSC1
        '
        Me.P_286_MultRegSC1.Name = "P_286_MultRegSC1"
        Me.P_286_MultRegSC1.Text = "Mult Reg SC1"
        '
        'harmReg1MenuItem
        '
        Me.harmReg1MenuItem.Name = "P_318_harmReg1MenuItem"
        Me.harmReg1MenuItem.Text = "harm Reg1"
        '
        'toolStripSeparator96
        '
        Me.toolStripSeparator96.Name = "toolStripSeparator96"
        '
        'tsls1bMenuItem
        '
        Me.tsls1bMenuItem.Name = "P_385_tsls1bMenuItem"
        Me.tsls1bMenuItem.Text = "tsls1b"
        '
        'Menu_Analysis_Reliability
        '
        Me.Menu_Analysis_Reliability.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_147_CumInc1b, Me.P_150_KapMeier1b, Me.P_151_LifeTable1b, Me.toolStripSeparator88, Me.P_162_CoxReg1d, Me.P_103_WeibullReg1d, Me.toolStripSeparator140, Me.coxRegNi4MenuItem, Me.coxRegSup4MenuItem, Me.coxRegEq4MenuItem, Me.toolStripSeparator89, Me.P_101_BetaFit1b, Me.P_102_WeibullFit1b, Me.P_100_GammaFit1b, Me.toolStripSeparator90, Me.P_070_MHTest1b, Me.P_083_Probit1e, Me.toolStripSeparator91, Me.TolIntOneB, Me.toolStripSeparator128, Me.clustRates5MenuItem, Me.survParmConvTool1dMenuItem, Me.P_184_TimeCalc1b})
        Me.Menu_Analysis_Reliability.Name = "Menu_Analysis_Reliability"
        Me.Menu_Analysis_Reliability.Text = "Reliability"
        '
        'P_147_CumInc1b
        '
        Me.P_147_CumInc1b.Name = "P_147_CumInc1b"
        Me.P_147_CumInc1b.Text = "Cum Inc1b"
        '
        'P_150_KapMeier1b
        '
        Me.P_150_KapMeier1b.Name = "P_150_KapMeier1b"
        Me.P_150_KapMeier1b.Text = "Kap Meier1b"
        '
        'P_151_LifeTable1b
        '
        Me.P_151_LifeTable1b.Name = "P_151_LifeTable1b"
        Me.P_151_LifeTable1b.Text = "Life Table1b"
        '
        'toolStripSeparator88
        '
        Me.toolStripSeparator88.Name = "toolStripSeparator88"
        '
        'P_162_CoxReg1d
        '
        Me.P_162_CoxReg1d.Name = "P_162_CoxReg1d"
        Me.P_162_CoxReg1d.Text = "Cox Reg1d"
        '
        'P_103_WeibullReg1d
        '
        Me.P_103_WeibullReg1d.Name = "P_103_WeibullReg1d"
        Me.P_103_WeibullReg1d.Text = "Weibull Reg1d"
        '
        'toolStripSeparator140
        '
        Me.toolStripSeparator140.Name = "toolStripSeparator140"
        '
        'coxRegNi4MenuItem
        '
        Me.coxRegNi4MenuItem.Name = "P_421_coxRegNi4MenuItem"
        Me.coxRegNi4MenuItem.Text = "cox Reg Ni4"
        '
        'coxRegSup4MenuItem
        '
        Me.coxRegSup4MenuItem.Name = "P_422_coxRegSup4MenuItem"
        Me.coxRegSup4MenuItem.Text = "cox Reg Sup4"
        '
        'coxRegEq4MenuItem
        '
        Me.coxRegEq4MenuItem.Name = "P_423_coxRegEq4MenuItem"
        Me.coxRegEq4MenuItem.Text = "cox Reg Eq4"
        '
        'toolStripSeparator89
        '
        Me.toolStripSeparator89.Name = "toolStripSeparator89"
        '
        'P_101_BetaFit1b
        '
        Me.P_101_BetaFit1b.Name = "P_101_BetaFit1b"
        Me.P_101_BetaFit1b.Text = "Beta Fit1b"
        '
        'P_102_WeibullFit1b
        '
        Me.P_102_WeibullFit1b.Name = "P_102_WeibullFit1b"
        Me.P_102_WeibullFit1b.Text = "Weibull Fit1b"
        '
        'P_100_GammaFit1b
        '
        Me.P_100_GammaFit1b.Name = "P_100_GammaFit1b"
        Me.P_100_GammaFit1b.Text = "Gamma Fit1b"
        '
        'toolStripSeparator90
        '
        Me.toolStripSeparator90.Name = "toolStripSeparator90"
        '
        'P_070_MHTest1b
        '
        Me.P_070_MHTest1b.Name = "P_070_MHTest1b"
        Me.P_070_MHTest1b.Text = "MH Test1b"
        '
        'P_083_Probit1e
        '
        Me.P_083_Probit1e.Name = "P_083_Probit1e"
        Me.P_083_Probit1e.Text = "Probit1e"
        '
        'toolStripSeparator91
        '
        Me.toolStripSeparator91.Name = "toolStripSeparator91"
        '
        'TolIntOneB
        '
        Me.TolIntOneB.Name = "P_186_TolIntOneB"
        Me.TolIntOneB.Text = "Tol Int One B"
        '
        'toolStripSeparator128
        '
        Me.toolStripSeparator128.Name = "toolStripSeparator128"
        '
        'clustRates5MenuItem
        '
        Me.clustRates5MenuItem.Name = "P_426_clustRates5MenuItem"
        Me.clustRates5MenuItem.Text = "clust Rates5"
        '
        'survParmConvTool1dMenuItem
        '
        Me.survParmConvTool1dMenuItem.Name = "P_139_survParmConvTool1dMenuItem"
        Me.survParmConvTool1dMenuItem.Text = "surv Parm Conv Tool1d"
        '
        'P_184_TimeCalc1b
        '
        Me.P_184_TimeCalc1b.Name = "P_184_TimeCalc1b"
        Me.P_184_TimeCalc1b.Text = "Time Calc1b"
        '
        'menuAnalysisRoc
        '
        Me.menuAnalysisRoc.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.rocOne1aMenuItem, Me.toolStripSeparator106, Me.twoRocPairedMenuItem, Me.twoRocIndGrpMenuItem, Me.toolStripSeparator95, Me.roc1bMenuItem, Me.toolStripMenuItem30})
        Me.menuAnalysisRoc.Name = "menuAnalysisRoc"
        Me.menuAnalysisRoc.Text = "Roc"
        '
        'rocOne1aMenuItem
        '
        Me.rocOne1aMenuItem.Name = "P_377_rocOne1aMenuItem"
        Me.rocOne1aMenuItem.Text = "roc One1a"
        '
        'toolStripSeparator106
        '
        Me.toolStripSeparator106.Name = "toolStripSeparator106"
        '
        'twoRocPairedMenuItem
        '
        Me.twoRocPairedMenuItem.Name = "P_379_twoRocPairedMenuItem"
        Me.twoRocPairedMenuItem.Text = "two Roc Paired"
        '
        'twoRocIndGrpMenuItem
        '
        Me.twoRocIndGrpMenuItem.Name = "P_378_twoRocIndGrpMenuItem"
        Me.twoRocIndGrpMenuItem.Text = "two Roc Ind Grp"
        '
        'toolStripSeparator95
        '
        Me.toolStripSeparator95.Name = "toolStripSeparator95"
        '
        'roc1bMenuItem
        '
        Me.roc1bMenuItem.Name = "P_182_roc1bMenuItem"
        Me.roc1bMenuItem.Text = "roc1b"
        '
        'toolStripMenuItem30
        '
        Me.toolStripMenuItem30.Name = "toolStripMenuItem30"
        '
        'menuAnalysisSurvey
        '
        Me.menuAnalysisSurvey.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.conTables1aMenuItem, Me.freqTables1gMenuItem, Me.cochransQ1gMenuItem, Me.toolStripSeparator119, Me.summaryTables1fMenuItem, Me.sumLists123MenuItem, Me.toolStripSeparator159, Me.clustMeans4MenuItem, Me.clustProps4MenuItem, Me.ToolStripSeparator134, Me.PairedTNiMenuItem, Me.PairedTSupMenuItem, Me.PairedTEqMenuItem})
        Me.menuAnalysisSurvey.Name = "menuAnalysisSurvey"
        Me.menuAnalysisSurvey.Text = "Survey"
        '
        'conTables1aMenuItem
        '
        Me.conTables1aMenuItem.Name = "P_164_conTables1aMenuItem"
        Me.conTables1aMenuItem.Text = "con Tables1a"
        '
        'freqTables1gMenuItem
        '
        Me.freqTables1gMenuItem.Name = "P_166_freqTables1gMenuItem"
        Me.freqTables1gMenuItem.Text = "freq Tables1g"
        '
        'cochransQ1gMenuItem
        '
        Me.cochransQ1gMenuItem.Name = "P_305_cochransQ1gMenuItem"
        Me.cochransQ1gMenuItem.Text = "cochrans Q1g"
        '
        'toolStripSeparator119
        '
        Me.toolStripSeparator119.Name = "toolStripSeparator119"
        '
        'summaryTables1fMenuItem
        '
        Me.summaryTables1fMenuItem.Name = "P_393_summaryTables1fMenuItem"
        Me.summaryTables1fMenuItem.Text = "summary Tables1f"
        '
        'sumLists123MenuItem
        '
        Me.sumLists123MenuItem.Name = "P_397_sumLists123MenuItem"
        Me.sumLists123MenuItem.Text = "sum Lists123"
        '
        'toolStripSeparator159
        '
        Me.toolStripSeparator159.Name = "toolStripSeparator159"
        '
        'clustMeans4MenuItem
        '
        Me.clustMeans4MenuItem.Name = "P_424_clustMeans4MenuItem"
        Me.clustMeans4MenuItem.Text = "clust Means4"
        '
        'clustProps4MenuItem
        '
        Me.clustProps4MenuItem.Name = "P_425_clustProps4MenuItem"
        Me.clustProps4MenuItem.Text = "clust Props4"
        '
        'ToolStripSeparator134
        '
        Me.ToolStripSeparator134.Name = "ToolStripSeparator134"
        '
        'PairedTNiMenuItem
        '
        Me.PairedTNiMenuItem.Name = "P_313_PairedTNiMenuItem"
        Me.PairedTNiMenuItem.Text = "Paired T Ni"
        '
        'PairedTSupMenuItem
        '
        Me.PairedTSupMenuItem.Name = "P_410_PairedTSupMenuItem"
        Me.PairedTSupMenuItem.Text = "Paired T Sup"
        '
        'PairedTEqMenuItem
        '
        Me.PairedTEqMenuItem.Name = "P_312_PairedTEqMenuItem"
        Me.PairedTEqMenuItem.Text = "Paired T Eq"
        '
        'MenuAnalysisTTestTwo
        '
        Me.MenuAnalysisTTestTwo.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TTest2_1MenuItem, Me.TTest2MsdMenuItem, Me.ToolStripSeparator39, Me.TTest2NiMenuItem, Me.TTest2Ni2bMenuItem, Me.TTestEqMenuItem, Me.ToolStripSeparator135, Me.TTest2Gs1MenuItem, Me.ToolStripSeparator136, Me.Ancova2g3MenuItem, Me.BoxCox1Way2MenuItem, Me.ToolStripSeparator40})
        Me.MenuAnalysisTTestTwo.Name = "MenuAnalysisTTestTwo"
        Me.MenuAnalysisTTestTwo.Text = "Two"
        '
        'TTest2_1MenuItem
        '
        Me.TTest2_1MenuItem.Name = "P_012_TTest2_1MenuItem"
        Me.TTest2_1MenuItem.Text = "T Test2 1"
        '
        'TTest2MsdMenuItem
        '
        Me.TTest2MsdMenuItem.Name = "P_016_TTest2MsdMenuItem"
        Me.TTest2MsdMenuItem.Text = "T Test2 Msd"
        '
        'ToolStripSeparator39
        '
        Me.ToolStripSeparator39.Name = "ToolStripSeparator39"
        '
        'TTest2NiMenuItem
        '
        Me.TTest2NiMenuItem.Name = "P_316_TTest2NiMenuItem"
        Me.TTest2NiMenuItem.Text = "T Test2 Ni"
        '
        'TTest2Ni2bMenuItem
        '
        Me.TTest2Ni2bMenuItem.Name = "P_414_TTest2Ni2bMenuItem"
        Me.TTest2Ni2bMenuItem.Text = "T Test2 Ni2b"
        '
        'TTestEqMenuItem
        '
        Me.TTestEqMenuItem.Name = "P_317_TTestEqMenuItem"
        Me.TTestEqMenuItem.Text = "T Test Eq"
        '
        'ToolStripSeparator135
        '
        Me.ToolStripSeparator135.Name = "ToolStripSeparator135"
        '
        'TTest2Gs1MenuItem
        '
        Me.TTest2Gs1MenuItem.Name = "P_400_TTest2Gs1MenuItem"
        Me.TTest2Gs1MenuItem.Text = "T Test2 Gs1"
        '
        'ToolStripSeparator136
        '
        Me.ToolStripSeparator136.Name = "ToolStripSeparator136"
        '
        'Ancova2g3MenuItem
        '
        Me.Ancova2g3MenuItem.Name = "P_430_Ancova2g3MenuItem"
        Me.Ancova2g3MenuItem.Text = "Ancova2g3"
        '
        'BoxCox1Way2MenuItem
        '
        Me.BoxCox1Way2MenuItem.Name = "P_301_BoxCox1Way2MenuItem"
        Me.BoxCox1Way2MenuItem.Text = "Box Cox1 Way2"
        '
        'ToolStripSeparator40
        '
        Me.ToolStripSeparator40.Name = "ToolStripSeparator40"
        '
        'MenuAnalysisTTestCrossover
        '
        Me.MenuAnalysisTTestCrossover.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_145_CrossOver, Me.ToolStripMenuItem90, Me.CrossOverNiMenuItem, Me.CrossOverSupMenuItem, Me.CrossOverEqMenuItem, Me.ToolStripSeparator36})
        Me.MenuAnalysisTTestCrossover.Name = "MenuAnalysisTTestCrossover"
        Me.MenuAnalysisTTestCrossover.Text = "Crossover"
        '
        'P_145_CrossOver
        '
        Me.P_145_CrossOver.Name = "P_145_CrossOver"
        Me.P_145_CrossOver.Text = "Cross Over"
        '
        'ToolStripMenuItem90
        '
        Me.ToolStripMenuItem90.Name = "ToolStripMenuItem90"
        '
        'CrossOverNiMenuItem
        '
        Me.CrossOverNiMenuItem.Name = "P_415_CrossOverNiMenuItem"
        Me.CrossOverNiMenuItem.Text = "Cross Over Ni"
        '
        'CrossOverSupMenuItem
        '
        Me.CrossOverSupMenuItem.Name = "P_416_CrossOverSupMenuItem"
        Me.CrossOverSupMenuItem.Text = "Cross Over Sup"
        '
        'CrossOverEqMenuItem
        '
        Me.CrossOverEqMenuItem.Name = "P_417_CrossOverEqMenuItem"
        Me.CrossOverEqMenuItem.Text = "Cross Over Eq"
        '
        'ToolStripSeparator36
        '
        Me.ToolStripSeparator36.Name = "ToolStripSeparator36"
        '
        'MenuAnalysisTTestMultivariate
        '
        Me.MenuAnalysisTTestMultivariate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_155_Hotell1_2, Me.P_154_Hotell2_2, Me.ToolStripSeparator137, Me.MethodComparisonMenuItem, Me.BlandAltman82MenuItem, Me.ToolStripMenuItem20, Me.Doe2Ld2})
        Me.MenuAnalysisTTestMultivariate.Name = "MenuAnalysisTTestMultivariate"
        Me.MenuAnalysisTTestMultivariate.Text = "Multivariate"
        '
        'P_155_Hotell1_2
        '
        Me.P_155_Hotell1_2.Name = "P_155_Hotell1_2"
        Me.P_155_Hotell1_2.Text = "Hotell1"
        '
        'P_154_Hotell2_2
        '
        Me.P_154_Hotell2_2.Name = "P_154_Hotell2_2"
        Me.P_154_Hotell2_2.Text = "Hotell2"
        '
        'ToolStripSeparator137
        '
        Me.ToolStripSeparator137.Name = "ToolStripSeparator137"
        '
        'MethodComparisonMenuItem
        '
        Me.MethodComparisonMenuItem.Name = "MethodComparisonMenuItem"
        Me.MethodComparisonMenuItem.Text = "Method Comparison"
        '
        'BlandAltman82MenuItem
        '
        Me.BlandAltman82MenuItem.Name = "P_307_BlandAltman82MenuItem"
        Me.BlandAltman82MenuItem.Text = "Bland Altman82"
        '
        'ToolStripMenuItem20
        '
        Me.ToolStripMenuItem20.Name = "ToolStripMenuItem20"
        '
        'Doe2Ld2
        '
        Me.Doe2Ld2.Name = "P_027_Doe2Ld2"
        Me.Doe2Ld2.Text = "Doe2 Ld2"
        '
        'MenuAnalysisTwoWayTables
        '
        Me.MenuAnalysisTwoWayTables.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CrossTabs1bMenuItem, Me.P_166_FreqTables_3, Me.ToolStripSeparator93, Me.CochQ1dMenuItem, Me.LogLin1eMenuItem, Me.ManHan1bMenuItem, Me.ToolStripMenuItem79})
        Me.MenuAnalysisTwoWayTables.Name = "MenuAnalysisTwoWayTables"
        Me.MenuAnalysisTwoWayTables.Text = "Two Way Tables"
        '
        'CrossTabs1bMenuItem
        '
        Me.CrossTabs1bMenuItem.Name = "P_164_CrossTabs1bMenuItem"
        Me.CrossTabs1bMenuItem.Text = "Cross Tabs1b"
        '
        'P_166_FreqTables_3
        '
        Me.P_166_FreqTables_3.Name = "P_166_FreqTables_3"
        Me.P_166_FreqTables_3.Text = "Freq Tables"
        '
        'ToolStripSeparator93
        '
        Me.ToolStripSeparator93.Name = "ToolStripSeparator93"
        '
        'CochQ1dMenuItem
        '
        Me.CochQ1dMenuItem.Name = "P_305_CochQ1dMenuItem"
        Me.CochQ1dMenuItem.Text = "Coch Q1d"
        '
        'LogLin1eMenuItem
        '
        Me.LogLin1eMenuItem.Name = "P_003_LogLin1eMenuItem"
        Me.LogLin1eMenuItem.Text = "Log Lin1e"
        '
        'ManHan1bMenuItem
        '
        Me.ManHan1bMenuItem.Name = "P_070_ManHan1bMenuItem"
        Me.ManHan1bMenuItem.Text = "Man Han1b"
        '
        'ToolStripMenuItem79
        '
        Me.ToolStripMenuItem79.Name = "ToolStripMenuItem79"
        '
        'MenuAnalysisFindProc
        '
        Me.MenuAnalysisFindProc.Name = "MenuAnalysisFindProc"
        Me.MenuAnalysisFindProc.Text = "Find Proc"
        '
        'ToolStripMenuItem26
        '
        Me.ToolStripMenuItem26.Name = "ToolStripMenuItem26"
        '
        'ClustHeapMapMenuItem
        '
        Me.ClustHeapMapMenuItem.Name = "P_282_ClustHeapMapMenuItem"
        Me.ClustHeapMapMenuItem.Text = "Clust Heap Map"
        '
        'MenuGraphicsDendrograms
        '
        Me.MenuGraphicsDendrograms.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HCluster2MenuItem, Me.ClustHeapMap2MenuItem})
        Me.MenuGraphicsDendrograms.Name = "MenuGraphicsDendrograms"
        Me.MenuGraphicsDendrograms.Text = "Dendrograms"
        '
        'HCluster2MenuItem
        '
        Me.HCluster2MenuItem.Name = "P_006_HCluster2MenuItem"
        Me.HCluster2MenuItem.Text = "H Cluster2"
        '
        'ClustHeapMap2MenuItem
        '
        Me.ClustHeapMap2MenuItem.Name = "P_282_ClustHeapMap2MenuItem"
        Me.ClustHeapMap2MenuItem.Text = "Clust Heap Map2"
        '
        'MenuGraphicsHeatMaps
        '
        Me.MenuGraphicsHeatMaps.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ClustHeapMap3MenuItem, Me.ToolStripMenuItem96, Me.SurfacePlot3MenuItem, Me.P_075_ContourPlot3, Me.ToolStripSeparator10})
        Me.MenuGraphicsHeatMaps.Name = "MenuGraphicsHeatMaps"
        Me.MenuGraphicsHeatMaps.Text = "Heat Maps"
        '
        'ClustHeapMap3MenuItem
        '
        Me.ClustHeapMap3MenuItem.Name = "P_282_ClustHeapMap3MenuItem"
        Me.ClustHeapMap3MenuItem.Text = "Clust Heap Map3"
        '
        'ToolStripMenuItem96
        '
        Me.ToolStripMenuItem96.Name = "ToolStripMenuItem96"
        '
        'SurfacePlot3MenuItem
        '
        Me.SurfacePlot3MenuItem.Name = "P_092_SurfacePlot3MenuItem"
        Me.SurfacePlot3MenuItem.Text = "Surface Plot3"
        '
        'P_075_ContourPlot3
        '
        Me.P_075_ContourPlot3.Name = "P_075_ContourPlot3"
        Me.P_075_ContourPlot3.Text = "Contour Plot3"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        '
        'Menu_Help_PASSHomeHelp
        '
        Me.Menu_Help_PASSHomeHelp.Name = "Menu_Help_PASSHomeHelp"
        Me.Menu_Help_PASSHomeHelp.Text = "Home Help"
        '
        'Menu_Help_Support
        '
        Me.Menu_Help_Support.Name = "Menu_Help_Support"
        Me.Menu_Help_Support.Text = "Support"
        '
        'Menu_Help_PurchaseInfo
        '
        Me.Menu_Help_PurchaseInfo.Name = "Menu_Help_PurchaseInfo"
        Me.Menu_Help_PurchaseInfo.Text = "Purchase Info"
        '
        'Menu_Window_Output
        '
        Me.Menu_Window_Output.Name = "Menu_Window_Output"
        Me.Menu_Window_Output.Text = "Output"
        '
        'Menu_Window_OutputGallery
        '
        Me.Menu_Window_OutputGallery.Name = "Menu_Window_OutputGallery"
        Me.Menu_Window_OutputGallery.Text = "Output Gallery"
        '
        'Menu_Window_Spreadsheet
        '
        Me.Menu_Window_Spreadsheet.Name = "Menu_Window_Spreadsheet"
        Me.Menu_Window_Spreadsheet.Text = "Spreadsheet"
        '
        'ContactMenuItem1
        '
        Me.ContactMenuItem1.Name = "ContactMenuItem1"
        Me.ContactMenuItem1.Text = "Contact1"
        '
        'ContactMenuItem2
        '
        Me.ContactMenuItem2.Name = "ContactMenuItem2"
        Me.ContactMenuItem2.Text = "Contact2"
        '
        'ContactMenuItem3
        '
        Me.ContactMenuItem3.Name = "ContactMenuItem3"
        Me.ContactMenuItem3.Text = "Contact3"
        '
        'ExportMenuItem
        '
        Me.ExportMenuItem.Name = "ExportMenuItem"
        Me.ExportMenuItem.Text = "Add to Favorites"
        '
        'GuideMenuItem1
        '
        Me.GuideMenuItem1.Name = "GuideMenuItem1"
        Me.GuideMenuItem1.Text = "Guide1"
        '
        'GuideMenuItem2
        '
        Me.GuideMenuItem2.Name = "GuideMenuItem2"
        Me.GuideMenuItem2.Text = "Guide2"
        '
        'MenuWindowSubItem
        '
        Me.MenuWindowSubItem.Name = "MenuWindowSubItem"
        Me.MenuWindowSubItem.Text = "Sub Item"
        '
        'PagesMenuItem
        '
        Me.PagesMenuItem.Name = "PagesMenuItem"
        Me.PagesMenuItem.Text = "Open"
        '
        'SourceMenuItem
        '
        Me.SourceMenuItem.Name = "SourceMenuItem"
        Me.SourceMenuItem.Text = "Help"
        '
        'MenuItemA
        '
        Me.MenuItemA.Name = "MenuItemA"
        Me.MenuItemA.Text = "Menu Item A"
        '
        'MenuItemC
        '
        Me.MenuItemC.Name = "MenuItemC"
        Me.MenuItemC.Text = "Menu Item C"
        '
        'MenuItemTwo
        '
        Me.MenuItemTwo.Name = "MenuItemTwo"
        Me.MenuItemTwo.Text = "Feedback"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Panel1.Controls.Add(Me.TV1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ListPanel)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ContentPanel)
        Me.SplitContainer1.Panel2.Controls.Add(Me.MainTopPnl)
        '
        'TV1
        '
        Me.TV1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TV1.Name = "TV1"
        '
        'MainTopPnl: the procedure lists' drop-downs, the search box and the list styles
        '
        Me.MainTopPnl.Dock = System.Windows.Forms.DockStyle.Top
        Me.MainTopPnl.Height = 68
        Me.MainTopPnl.Name = "MainTopPnl"
        Me.MainTopPnl.Controls.AddRange(New System.Windows.Forms.Control() {Me.FavoritesButton, Me.RecentButton, Me.CurrentButton, Me.CboNavigateCats, Me.btnTextSearch, Me.cmdBack, Me.cmdFwd, Me.cmdCurrents, Me.ActionButton})
        '
        'FavoritesButton
        '
        Me.FavoritesButton.Location = New System.Drawing.Point(4, 4)
        Me.FavoritesButton.Size = New System.Drawing.Size(90, 28)
        Me.FavoritesButton.Name = "FavoritesButton"
        Me.FavoritesButton.Text = "Favorites"
        Me.FavoritesButton.ContextMenuStrip = Me.FavoritesList
        '
        'RecentButton
        '
        Me.RecentButton.Location = New System.Drawing.Point(98, 4)
        Me.RecentButton.Size = New System.Drawing.Size(90, 28)
        Me.RecentButton.Name = "RecentButton"
        Me.RecentButton.Text = "Recent"
        Me.RecentButton.ContextMenuStrip = Me.RecentList
        '
        'CurrentButton
        '
        Me.CurrentButton.Location = New System.Drawing.Point(192, 4)
        Me.CurrentButton.Size = New System.Drawing.Size(90, 28)
        Me.CurrentButton.Name = "CurrentButton"
        Me.CurrentButton.Text = "Current"
        Me.CurrentButton.ContextMenuStrip = Me.CurrentsList
        '
        'CboNavigateCats
        '
        Me.CboNavigateCats.Location = New System.Drawing.Point(290, 6)
        Me.CboNavigateCats.Size = New System.Drawing.Size(220, 24)
        Me.CboNavigateCats.Name = "CboNavigateCats"
        '
        'btnTextSearch
        '
        Me.btnTextSearch.Location = New System.Drawing.Point(514, 4)
        Me.btnTextSearch.Size = New System.Drawing.Size(80, 28)
        Me.btnTextSearch.Name = "btnTextSearch"
        Me.btnTextSearch.Text = "Search"
        '
        'cmdBack
        '
        Me.cmdBack.Location = New System.Drawing.Point(4, 36)
        Me.cmdBack.Size = New System.Drawing.Size(80, 28)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.Text = "List"
        '
        'cmdFwd
        '
        Me.cmdFwd.Location = New System.Drawing.Point(88, 36)
        Me.cmdFwd.Size = New System.Drawing.Size(80, 28)
        Me.cmdFwd.Name = "cmdFwd"
        Me.cmdFwd.Text = "Tiles"
        '
        'cmdCurrents
        '
        Me.cmdCurrents.Location = New System.Drawing.Point(172, 36)
        Me.cmdCurrents.Size = New System.Drawing.Size(80, 28)
        Me.cmdCurrents.Name = "cmdCurrents"
        Me.cmdCurrents.Text = "Icons"
        '
        'ActionButton
        '
        Me.ActionButton.Location = New System.Drawing.Point(256, 36)
        Me.ActionButton.Size = New System.Drawing.Size(90, 28)
        Me.ActionButton.Name = "ActionButton"
        Me.ActionButton.Text = "Tool Bar"
        '
        'ContentPanel: the tool bar
        '
        Me.ContentPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ContentPanel.Height = 36
        Me.ContentPanel.Name = "ContentPanel"
        Me.ContentPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.PrintButton, Me.SaveButton, Me.CloseButton, Me.SecondaryButton, Me.OkButton, Me.FifthButton, Me.TertiaryButton})
        '
        'PrintButton
        '
        Me.PrintButton.Location = New System.Drawing.Point(4, 4)
        Me.PrintButton.Size = New System.Drawing.Size(90, 28)
        Me.PrintButton.Name = "PrintButton"
        Me.PrintButton.Text = "Output"
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(98, 4)
        Me.SaveButton.Size = New System.Drawing.Size(90, 28)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Text = "Gallery"
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(192, 4)
        Me.CloseButton.Size = New System.Drawing.Size(90, 28)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Text = "Data"
        '
        'SecondaryButton
        '
        Me.SecondaryButton.Location = New System.Drawing.Point(286, 4)
        Me.SecondaryButton.Size = New System.Drawing.Size(90, 28)
        Me.SecondaryButton.Name = "SecondaryButton"
        Me.SecondaryButton.Text = "Help"
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(380, 4)
        Me.OkButton.Size = New System.Drawing.Size(90, 28)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Text = "Support"
        '
        'FifthButton
        '
        Me.FifthButton.Location = New System.Drawing.Point(474, 4)
        Me.FifthButton.Size = New System.Drawing.Size(90, 28)
        Me.FifthButton.Name = "FifthButton"
        Me.FifthButton.Text = "Purchase"
        '
        'TertiaryButton
        '
        Me.TertiaryButton.Location = New System.Drawing.Point(568, 4)
        Me.TertiaryButton.Size = New System.Drawing.Size(90, 28)
        Me.TertiaryButton.Name = "TertiaryButton"
        Me.TertiaryButton.Text = "Feedback"
        '
        'ListPanel: the procedures of the chosen list
        '
        Me.ListPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListPanel.Name = "ListPanel"
        Me.ListPanel.Controls.Add(Me.MainButtonStrip)
        Me.ListPanel.Controls.Add(Me.LinkLabel)
        Me.MainButtonStrip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainButtonStrip.AutoScroll = True
        Me.MainButtonStrip.Name = "MainButtonStrip"
        Me.LinkLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.LinkLabel.Name = "LinkLabel"
        '
        'The list buttons' patterns, which the code copies, and controls no window shows
        '
        Me.ButtonFiller.ContextMenuStrip = Me.ContextMenuStripLeftButtons
        Me.ButtonFiller.Size = New System.Drawing.Size(90, 28)
        Me.btnFavorites.Size = New System.Drawing.Size(90, 28)
        Me.btnCategories.Size = New System.Drawing.Size(90, 28)
        '
        'PassForm
        '
        Me.ClientSize = New System.Drawing.Size(1130, 830)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.MainMenu)
        Me.MainMenuStrip = Me.MainMenu
        Me.Name = "PassForm"
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
End Namespace
