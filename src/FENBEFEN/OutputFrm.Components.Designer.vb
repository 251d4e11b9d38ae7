Namespace FENBEFEN
Partial Public NotInheritable Class OutputFrm
    Inherits System.Windows.Forms.Form

    ' Controls the code uses and no other part of the class declares.
    Friend WithEvents ApplyButton As RENLEVO1.ButtonOrange
    Friend WithEvents AutoSaveTimer As System.Windows.Forms.Timer
    Friend WithEvents BackButton As RENLEVO1.ButtonOrange
    Friend WithEvents BrowseButton As RENLEVO1.ButtonOrange
    Friend Shadows WithEvents CancelButton As RENLEVO1.ButtonOrange
    Friend WithEvents ClearButton As RENLEVO1.ButtonOrange
    Friend WithEvents CollapseButton As RENLEVO1.ButtonOrange
    Friend WithEvents CommentPanel As RENLEVO1.PanelNC
    Friend WithEvents ContentSplitter As System.Windows.Forms.SplitContainer
    Friend WithEvents CopyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CutMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ExitButton As RENLEVO1.ButtonOrange
    Friend WithEvents ExitMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FitPageMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FitWidthMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FooterPanel2 As RENLEVO1.PanelNC
    Friend WithEvents FormatComboBox As RENLEVO1.ComboBoxNC
    Friend Shadows WithEvents HelpButton As RENLEVO1.ButtonOrange
    Friend WithEvents HelpMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HintToolTip As RENLEVO1.ToolTipNC
    Friend WithEvents LogoPictureBox As RENLEVO1.PictureBoxNC
    Friend WithEvents MainPanel As RENLEVO1.PanelNC
    Friend WithEvents NavigationPanel As RENLEVO1.PanelNC
    Friend WithEvents NavigationTree As System.Windows.Forms.TreeView
    Friend WithEvents NextButton As RENLEVO1.ButtonOrange
    Friend WithEvents OkButton As RENLEVO1.ButtonOrange
    Friend WithEvents OpenInNewWindowMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OutputHelpButton As RENLEVO1.ButtonOrange
    Friend WithEvents PageContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PasteMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PreviewButton As RENLEVO1.ButtonOrange
    Friend WithEvents PurchaseButton As RENLEVO1.ButtonOrange
    Friend WithEvents RefreshButton As RENLEVO1.ButtonOrange
    Friend WithEvents RefreshTimer As System.Windows.Forms.Timer
    Friend WithEvents RefreshTimer2 As System.Windows.Forms.Timer
    Friend WithEvents ResetButton As RENLEVO1.ButtonOrange
    Friend WithEvents RulerBar As TXTextControl.RulerBar
    Friend WithEvents RulerPanel As RENLEVO1.PanelNC
    Friend WithEvents SearchPanel As RENLEVO1.PanelNC
    Friend WithEvents SettingsButton As RENLEVO1.ButtonOrange
    Friend WithEvents ShortcutButton As RENLEVO1.ButtonOrange
    Friend WithEvents ShortcutMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowGridCheckBox As RENLEVO1.CheckBoxNC
    Friend WithEvents StatusLabel As RENLEVO1.LabelNC
    Friend WithEvents TitleLabel As RENLEVO1.LabelNC
    Friend WithEvents Zoom100MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom125MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom150MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom200MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom50MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom75MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZoomInButton As RENLEVO1.ButtonOrange
    Friend WithEvents ZoomMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZoomTrackBar As System.Windows.Forms.TrackBar
    Friend WithEvents Button As RENLEVO1.ButtonOrange
    Friend WithEvents FirstButton As RENLEVO1.ButtonOrange
    Friend WithEvents FirstPanel As RENLEVO1.PanelNC
    ''' <summary>The panel under the report text, docked to fill behind it when the report is reset.</summary>
    Friend WithEvents SecondPanel As RENLEVO1.PanelNC
    Public WithEvents Menu_Help_ReleaseNotes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FourthPanel As RENLEVO1.PanelNC
    Friend WithEvents MenuItem104 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem113 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem122 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem132 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem145 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem156 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem57 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem69 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem72 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem87 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem92 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SecondButton As RENLEVO1.ButtonOrange
    Friend WithEvents SecondMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Separator73 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Separator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ThirdLabel As RENLEVO1.LabelNC
    Friend WithEvents WindowMenuItemOne As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WindowSeparatorFour As System.Windows.Forms.ToolStripSeparator

    Friend Function GetButton() As RENLEVO1.ButtonOrange
        Return Button
    End Function

    Friend Function GetOutputToGalleryMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_File_OutputToGallery
    End Function

    Friend Function GetFirstButton() As RENLEVO1.ButtonOrange
        Return FirstButton
    End Function

    Friend Function GetFitToWidthHeightMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_View_FittoWidthHeight
    End Function

    Friend Function GetFirstPanel() As RENLEVO1.PanelNC
        Return FirstPanel
    End Function

    Friend Function GetSecondPanel() As RENLEVO1.PanelNC
        Return SecondPanel
    End Function

    ''' <summary>The tree of the report's targets (its sections and tables).</summary>
    Friend Function GetTreeView() As System.Windows.Forms.TreeView
        Return NavigationTree
    End Function

    Friend Function GetTargetsTreeView() As System.Windows.Forms.TreeView
        Return NavigationTree
    End Function

    Friend Function GetCollapseTreeviewMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_View_CollapseTreeview
    End Function

    Friend Function GetFourthPanel() As RENLEVO1.PanelNC
        Return FourthPanel
    End Function

    Friend Function GetMenuItem104() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItem104
    End Function

    Friend Function GetMenuItem113() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItem113
    End Function

    Friend Function GetClearMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_File_Clear
    End Function

    Friend Function GetMenuItem122() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItem122
    End Function

    Friend Function GetMenuItem132() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItem132
    End Function

    Friend Function GetMenuItem145() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItem145
    End Function

    Friend Function GetMenuItem156() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItem156
    End Function

    Friend Function GetPageSetupMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_File_PageSetup
    End Function

    Friend Function GetCreatePageBreaksMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_File_CreatePageBreaks
    End Function

    Friend Function GetCloseWindowMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_File_CloseWindow
    End Function

    Friend Function GetFontMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_Edit_Font
    End Function

    Friend Function GetNewWindowMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_File_NewWindow
    End Function

    Friend Function GetMenuItem57() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItem57
    End Function

    Friend Function GetMenuItem69() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItem69
    End Function

    Friend Function GetMenuItem72() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItem72
    End Function

    Friend Function GetMenuItem87() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItem87
    End Function

    Friend Function GetMenuItem92() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItem92
    End Function

    Friend Function GetSecondButton() As RENLEVO1.ButtonOrange
        Return SecondButton
    End Function

    Friend Function GetSecondMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return SecondMenuItem
    End Function

    Friend Function GetSeparator4() As System.Windows.Forms.ToolStripSeparator
        Return separator4
    End Function

    Friend Function GetSeparator73() As System.Windows.Forms.ToolStripSeparator
        Return Separator73
    End Function

    Friend Function GetSeparator8() As System.Windows.Forms.ToolStripSeparator
        Return Separator8
    End Function

    Friend Function GetAutoAddToGalleryMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_File_AutoAddToGallery
    End Function

    Friend Function GetThirdLabel() As RENLEVO1.LabelNC
        Return ThirdLabel
    End Function

    Friend Function GetExpandTreeviewMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_View_ExpandTreeview
    End Function

    Friend Function GetWindowMenuItemOne() As System.Windows.Forms.ToolStripMenuItem
        Return WindowMenuItemOne
    End Function

    Friend Function GetWindowSeparatorFour() As System.Windows.Forms.ToolStripSeparator
        Return WindowSeparatorFour
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Me.MainMenu = New System.Windows.Forms.MenuStrip()
        Me.ContextMenu_Edit = New System.Windows.Forms.ContextMenuStrip()
        Me.ContextMenu_TreeView = New System.Windows.Forms.ContextMenuStrip()
        Me.contextMenuTreeView = New System.Windows.Forms.ContextMenuStrip()
        Me.menuFileRecent = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_Save = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_SaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_Export = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuItem6 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_File_OutputOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_PrintPreview = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_Print = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuItem10 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Edit = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Edit_Undo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Edit_Redo = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Edit_Cut = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Edit_Copy = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Edit_Paste = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuItem9 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Edit_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Edit_SelectAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuItem13 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Edit_Find = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Edit_Replace = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_Normal = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_PageLayout = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuItem8 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_View_StatusBar = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_HorizontalRuler = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuItem19 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_View_Zoom = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_Zoom_25 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_Zoom_50 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_Zoom_75 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_Zoom_100 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_Zoom_125 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_Zoom_150 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_Zoom_200 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_OpenInNewWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_File_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenu_Edit_Cut = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenu_Edit_Copy = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenu_Edit_Paste = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_Recent = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_PrevPage = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_NextPage = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_NavPane = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Edit_InsertBreak = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenu_TreeView_GotoLocation = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenu_TreeView_CopySection = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenu_TreeView_DeleteSection = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenu_TreeView_CutSection = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_Open = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_ToolBar = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_Maintain = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_FittoWidth = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_FittoWidthHeight = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenu_Edit_ShowBigPic = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_MoreHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_MoreHelp_QuickStart = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_MoreHelp_References = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator51 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Help_Support = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Citation = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_About = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Help_LicenseKey = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Updates = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_ReleaseNotes = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Window_Separator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Window_OutputSaved1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_OutputSaved2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_OutputSaved3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_OutputSaved4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_OutputSaved5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator54 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Window_Favorites = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Recent = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Separator = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Window_Last1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Last2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Last3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Last4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Last5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Last6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_ContactUs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_View_ExpandTreeview = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_CollapseTreeview = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_OutputToGallery = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_AutoAddToGallery = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_File_Clear = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_File_CloseWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Edit_Font = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_File_NewWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Edit_ShowBigPic = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenu_Edit_Undo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenu_Edit_Redo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.ContextMenu_Edit_Font = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.ContextMenu_Edit_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenu_Edit_SelectAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenu_Edit_InsertBreak = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.ContextMenu_Edit_Find = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenu_Edit_Replace = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripSeparator()
        Me.ContextMenu_TreeView_ExpandHeadings = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenu_TreeView_CollapseHeadings = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_PageSetup = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_CreatePageBreaks = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Tools = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Tools_Calculators = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_072_ProbCalc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem71 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_138_ChiSquareESCalc = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_144_ORPropCalc = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_137_SDCalc = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_139_SurvParmConvTool_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Tools_Macros = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Videos_OutputWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Videos_GettingStarted = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Videos_AllVideos = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_GettingStartedWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_BarCharts = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_307_BlandAltman7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_BoxPlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_110_BoxPlot2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_116_CombPlot_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_117_CombPlot2_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Circular = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_261_Circular_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_261_Circular_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Contour = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_092_3DSurfacePlot_1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_028_RSReg1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_CurveFitting = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_306_MicMent2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_DensityPlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_116_CombPlot_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_117_CombPlot2_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_DotPlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_112_DotPlot2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_116_CombPlot_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_117_CombPlot2_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_ErrorBarCharts = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_111_ErrorBarCharts2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_392_ErrorBarCharts2Sum = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_387_ScatPlotError_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_388_ScatPlotErrorSummary_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_116_CombPlot_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_117_CombPlot2_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Forecasting_Autocorr = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Forecasting_Crosscorr = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Forecasting_Data = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_043_TSARMA_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Forecasting_Decomp = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Forecasting_Forecast = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_034_ARIMA_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_333_LagPlot_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Forecasting_PartialAutocorr = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Forecasting_Periodograms = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Forecasting_Runs = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_334_RunsAnalysis_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Forecasting_SerialCorrelation = New System.Windows.Forms.ToolStripMenuItem()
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
        Me.ToolStripSeparator20 = New System.Windows.Forms.ToolStripSeparator()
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
        Me.P_326_CUSUMChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_327_MoveAveChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_328_EWMAChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_329_IndMoveRangeChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_352_PChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_353_NPChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_354_CChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_355_UChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem84 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_330_Capability1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_333_LagPlot_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_334_RunsAnalysis_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_ROC = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_377_ROC_One1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_379_TwoROCpaired2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_378_TwoROCIndGrp2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_182_ROCCurve_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_ScatterPlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_091_3DScatPlot_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_387_ScatPlotError_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_388_ScatPlotErrorSummary_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_107_ScatPlotMat = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_019_ScatPlotMatCF_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_StemLeaf = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_319_StemLeaf0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_320_StemLeafBB3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_SurfacePlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_092_3DSurfacePlot_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_075_ContourPlot2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_028_RSReg1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_Autocorr = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_Crosscorr2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_Data = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_043_TSARMA_3b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_Decomp = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_Forecast = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_034_ARIMA_3b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_333_LagPlot_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_PartialAutocorr = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_Periodograms = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_Runs = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_334_RunsAnalysis_3b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_SerialCorrelation = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_157_MultReg1c2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_382_BasMultReg1e2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_286_MultRegSC1e2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_158_RobReg1c2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_159_SubSel2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_TimeSeries_Spectrum = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_043_TSARMA_4b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_3DPlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_091_3DScatPlot_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_092_3DSurfacePlot_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_309_3DBarChart_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_310_3DBarChart2_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_314_3DLineChart_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_315_3DLineChart2_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_FindProc = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Tools_BoxCoxTransformation = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_300_BoxCoxSingle3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_301_BoxCoxMultiGroup3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_302_BoxCoxLinReg3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_311_GrubbsTest1c = New System.Windows.Forms.ToolStripMenuItem()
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
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_004_MANOVA_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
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
        Me.Menu_Analysis_DiagnosticTests = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_172_BinDiagSingle1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_175_BinDiagClus1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_173_BinDiag2Sam1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_174_BinDiagPair1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_377_ROC_One1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_379_TwoROCpaired1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_378_TwoROCIndGrp1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_182_ROC1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_DistFit = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_101_BetaFit1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_102_DistFit1f = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_100_GammaFit1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_311_GrubbsTest1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_331_NormTest = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_340_PPNorm = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_341_PPWei = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_345_PPCS = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_343_PPEx = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_344_PPGam = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_346_PPHalfNorm = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_347_PPLN = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_342_PPUni = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_348_PPComp = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_318_PReg = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_334_RunsAnalysis_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_ItemAnalysis = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_049_ItemAn1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_050_IRA1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem16 = New System.Windows.Forms.ToolStripSeparator()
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
        Me.ToolStripSeparator112 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem22 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem23 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_003_LogLin1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem21 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_NonDetects = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_262_NDAnova1e = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_263_NDReg1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Nonparametrics = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_005_OneWay23 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_147_CumInc_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator132 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_005_OneWay2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_005_OneWay4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator133 = New System.Windows.Forms.ToolStripSeparator()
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
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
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
        Me.ToolStripSeparator66 = New System.Windows.Forms.ToolStripSeparator()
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
        Me.P_321_XbarRChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_322_XbarSChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_323_XbarChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_324_RChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_325_sChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_326_CUSUMChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_328_EWMAChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_327_MoveAveChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_329_IndMoveRangeChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_352_PChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_353_NPChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_354_CChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_355_UChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_334_RunsAnalysis_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_330_Capability2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_333_LagPlot_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_375_AccSamp1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_376_AccptSamOCC1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_RefIntervals = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_399_RefInt1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_356_RefIntOneX1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_396_PassBabMedReg = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_186_TolInt1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_302_BoxCoxLReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_396_PasBabReg21 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_382_BasMultReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_158_RobReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_373_MultRegApp1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_286_MultRegSC1c = New System.Windows.Forms.ToolStripMenuItem()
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
        Me.ToolStripMenuItem32 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_381_CLR0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_384_GeoReg0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_383_NegBinReg0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Regression_TimeSeries = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_318_HarmReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator96 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_385_TSLS1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator88 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator140 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_421_CoxRegNI_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_422_CoxRegSup_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_423_CoxRegEq_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator89 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator90 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator91 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator128 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_426_ClustRates_5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_139_SurvParmConvTool1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_ROC = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_377_ROC_One1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator106 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_379_TwoROCpaired = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_378_TwoROCIndGrp = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator95 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_182_ROC1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem30 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_Survey = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_164_ConTables1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_166_FreqTables1g = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_305_CochransQ1g = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator119 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_393_SummaryTables1f = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_397_SumLists123 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator159 = New System.Windows.Forms.ToolStripSeparator()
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
        Me.ToolStripSeparator134 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_313_PairedTNI = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_410_PairedTSup = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_312_PairedTEq = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_TTest_Two = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_012_TTest2_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_016_TTest2MSD = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator39 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_316_TTest2NI = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_414_TTest2NI = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_317_TTestEQ = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator135 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_400_TTest2GS_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator136 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_430_ANCOVA2G_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_301_BoxCox1Way_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator40 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_TTest_Crossover = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_145_CrossOver = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem90 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_415_CrossOverNI = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_416_CrossOverSup = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_417_CrossOverEq = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator36 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_TTest_Multivariate = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_155_Hotell1_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_154_Hotell2_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator137 = New System.Windows.Forms.ToolStripSeparator()
        Me.MethodComparisonToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_307_BlandAltman82 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem20 = New System.Windows.Forms.ToolStripSeparator()
        Me.DoE2ldMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_TwoWayTables = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_164_CrossTabs1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_166_FreqTables_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator93 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_305_CochQ1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_003_LogLin1e = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_070_ManHan1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem79 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_FindProc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem26 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_282_ClustHeapMap = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_Dendrograms = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_006_HCluster_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_282_ClustHeapMap_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics_HeatMaps = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_282_ClustHeapMap_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem96 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_092_3DSurfacePlot_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_075_ContourPlot3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator50 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuViewPrevPage = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuViewNextPage = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuViewNavPane = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuEditInsertBreak = New System.Windows.Forms.ToolStripMenuItem()
        Me.contextMenuTreeViewGotoLocation = New System.Windows.Forms.ToolStripMenuItem()
        Me.contextMenuTreeViewCopySection = New System.Windows.Forms.ToolStripMenuItem()
        Me.contextMenuTreeViewDeleteSection = New System.Windows.Forms.ToolStripMenuItem()
        Me.contextMenuTreeViewCutSection = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuFileOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuViewToolBar = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuViewMaintain = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuViewFitToWidth = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.EditMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.SearchSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ReplaceSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.HelpMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContactSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.CheckSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ViewMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_200_MacroHome = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Tools_Macros_Play = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_DemoVideo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_FeaturesVideo = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator47 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHelpVideosOutputWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHelpVideosGettingStarted = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator49 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuHelpVideosAllVideos = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHelpGettingStartedWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Graphics = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsBarCharts = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_087_BarChart = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_109_BarChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem33 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_309_3DBarChart = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_310_3DBarChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator38 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_063_ParetoCharts_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p307BlandAltman7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsBoxPlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_074_BoxPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.p110BoxPlot2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem38 = New System.Windows.Forms.ToolStripSeparator()
        Me.p116CombPlot1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p117CombPlot2_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem40 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuGraphicsCircular = New System.Windows.Forms.ToolStripMenuItem()
        Me.p261Circular2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p261Circular3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem69 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_089_PieChart_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsContour = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_075_ContourPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem24 = New System.Windows.Forms.ToolStripSeparator()
        Me.p092SurfacePlot1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.p028RSReg1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsCurveFitting = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_177_CurveFitGen_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p306MicMent2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator30 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_019_ScatPlotMatCF_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem27 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_011_FunctionPlot_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem42 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuGraphicsDensityPlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_082_DensityPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_114_DensityPlot2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem41 = New System.Windows.Forms.ToolStripSeparator()
        Me.p050IRA1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_MetaAnal = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_179_MetaCProp_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_181_MetaHazRat_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_180_MetaMeans_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_178_MetaProp_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisMethodComp = New System.Windows.Forms.ToolStripMenuItem()
        Me.p307BlandAlt1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.p308DemReg1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.p395PasBabReg1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.p121LinsCCC1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.p311Grubbs1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.p331NormTest1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisMixedModels = New System.Windows.Forms.ToolStripMenuItem()
        Me.p288MixModGen = New System.Windows.Forms.ToolStripMenuItem()
        Me.p201MixModNoRM = New System.Windows.Forms.ToolStripMenuItem()
        Me.p202MixModRM = New System.Windows.Forms.ToolStripMenuItem()
        Me.p203MixModRC1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Multivariate = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_048_Factor = New System.Windows.Forms.ToolStripMenuItem()
        Me.PcaMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_044_CanCorr_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.EstimatedCovarianceMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_046_Discrim_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_155_Hotell1_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_154_Hotell2_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_004_MANOVA_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CorrespondenceMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.p003LogLin1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.MdsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisNonDetects = New System.Windows.Forms.ToolStripMenuItem()
        Me.p262NDAnova1e = New System.Windows.Forms.ToolStripMenuItem()
        Me.p263NDReg1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisNonparametrics = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_305_CochransQ_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p005OneWay23 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p147CumInc2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p005OneWay2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p005OneWay4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_001_ANOVA2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p150KapMeier5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisNonparametricsKTau = New System.Windows.Forms.ToolStripMenuItem()
        Me.p374Corr1h = New System.Windows.Forms.ToolStripMenuItem()
        Me.p164CrossTabs1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisNonparametricsKS = New System.Windows.Forms.ToolStripMenuItem()
        Me.p012TTest23 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p116CombPlot2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p117CombPlot2_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsDotPlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_076_DotPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.p112DotPlot2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator()
        Me.p116CombPlot3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p117CombPlot2_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator29 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuGraphicsErrorBarCharts = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_088_ErrorBarCharts = New System.Windows.Forms.ToolStripMenuItem()
        Me.p111ErrorBarCharts2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator28 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_391_ErrorBarChartsSum = New System.Windows.Forms.ToolStripMenuItem()
        Me.p392ErrorBarCharts2Sum = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator()
        Me.p387ScatPlotError2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p388ScatPlotErrorSummary2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator68 = New System.Windows.Forms.ToolStripSeparator()
        Me.p116CombPlot4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p117CombPlot2_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator21 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Graphics_Forecasting = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsForecastingAutocorr = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_035_AutoCorr_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_034_ARIMA_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_036_AutoARMA_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_043_TSARMA_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsForecastingCrosscorr = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_037_CrossCorr_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsForecastingData = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_035_AutoCorr_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_037_CrossCorr_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_042_TSSA_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p043TSARMA3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsForecastingDecomp = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_038_TSDecomp_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsForecastingForecast = New System.Windows.Forms.ToolStripMenuItem()
        Me.p034ARIMA3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_036_AutoARMA_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_038_TSDecomp_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_039_TSESH_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_040_TSEST_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_041_TSESTS_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p333LagPlot2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsForecastingPartialAutocorr = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_035_AutoCorr_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsForecastingPeriodograms = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_042_TSSA_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsForecastingRuns = New System.Windows.Forms.ToolStripMenuItem()
        Me.p334RunsAnalysis3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsForecastingSerialCorrelation = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_153_LinReg1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem86 = New System.Windows.Forms.ToolStripSeparator()
        Me.p157MultReg1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.p382BasMultReg1e = New System.Windows.Forms.ToolStripMenuItem()
        Me.p286MultRegSC1e = New System.Windows.Forms.ToolStripMenuItem()
        Me.p158RobReg1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.p024DescStat1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.p331NormalityTests2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p186TolInt1b2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p005ANOVA1W2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p150KapMeier5b = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisNonparametricsMWU = New System.Windows.Forms.ToolStripMenuItem()
        Me.p012TTest22 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p316TTest2NI2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p414TTest2NI2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p317TTestEQ2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_145_CrossOver_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p415CrossOverNI2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p416CrossOverSup2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p417CrossOverEq2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisNonparametricsMcNemar = New System.Windows.Forms.ToolStripMenuItem()
        Me.p339McNemar2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p164CrossTabs1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.p305CochransQ3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_262_NonDetects_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisNonparametricsRand = New System.Windows.Forms.ToolStripMenuItem()
        Me.p051_1STTest123 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p021PrdTTest123 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p012_2STtest123 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p153LinReg123 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p177CFGen12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p306MicMen122 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p155Hotel1s123 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p154Hotel2123 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p150KapMir123 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisNonparametricsROC = New System.Windows.Forms.ToolStripMenuItem()
        Me.p377ROCOne1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.p379TwoROCPaired2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.p378TwoROCIndGrp2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.p334RunsAnalysis5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisNonparametricsSign = New System.Windows.Forms.ToolStripMenuItem()
        Me.p051TTest23 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p021PairTest23 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisNonparametricsSpearman = New System.Windows.Forms.ToolStripMenuItem()
        Me.p374Corr1g = New System.Windows.Forms.ToolStripMenuItem()
        Me.p056CorrMat2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p153LinReg3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem81 = New System.Windows.Forms.ToolStripSeparator()
        Me.p326CUSUMChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p327MoveAveChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p328EWMAChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem82 = New System.Windows.Forms.ToolStripSeparator()
        Me.p329IndMoveRangeChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_187_LevJenChart_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem83 = New System.Windows.Forms.ToolStripSeparator()
        Me.p352PChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p353NPChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p354CChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p355UChart1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem84Separator = New System.Windows.Forms.ToolStripSeparator()
        Me.p330Capability1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p333LagPlot3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_063_ParetoCharts_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p334RunsAnalysis4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsROC = New System.Windows.Forms.ToolStripMenuItem()
        Me.p377ROCOne1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator25 = New System.Windows.Forms.ToolStripSeparator()
        Me.p379TwoROCPaired2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p378TwoROCIndGrp2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator130 = New System.Windows.Forms.ToolStripSeparator()
        Me.p182ROCCurve2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem48 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuGraphicsScatterPlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_081_ScatPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.p091ScatPlot3D1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem54 = New System.Windows.Forms.ToolStripSeparator()
        Me.p387ScatPlotError1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p388ScatPlotErrorSummary1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem44 = New System.Windows.Forms.ToolStripSeparator()
        Me.p107ScatPlotMat = New System.Windows.Forms.ToolStripMenuItem()
        Me.p019ScatPlotMatCF3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator67 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_333_LagPlot_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsStemLeaf = New System.Windows.Forms.ToolStripMenuItem()
        Me.p319StemLeaf0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p320StemLeafBB3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsSurfacePlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.p092SurfacePlot2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem15 = New System.Windows.Forms.ToolStripSeparator()
        Me.p075ContourPlot2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p028RSReg1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator23 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuGraphicsTimeSeries = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsTimeSeriesAutocorr = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_035_AutoCorr_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator48 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_034_ARIMA_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_036_AutoARMA_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_043_TSARMA_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsTimeSeriesCrosscorr2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_037_CrossCorr_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.p083Probit1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisRegressionSubset = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_054_APReg = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_061_SWReg = New System.Windows.Forms.ToolStripMenuItem()
        Me.p159SubSel = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_058_VarSel = New System.Windows.Forms.ToolStripMenuItem()
        Me.p381CLR0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_162_CoxReg_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_046_Discrim_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p384GeoReg0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_390_LogReg_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p383NegBinReg0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_160_PoiReg_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisRegressionTimeSeries = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_286_MultRegSC1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p318HarmReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p385TSLS1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Reliability = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_147_CumInc1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_150_KapMeier1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_151_LifeTable1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_162_CoxReg1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_103_WeibullReg1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.p421CoxRegNI4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p422CoxRegSup4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p423CoxRegEq4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_101_BetaFit1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_102_WeibullFit1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_100_GammaFit1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_070_MHTest1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_083_Probit1e = New System.Windows.Forms.ToolStripMenuItem()
        Me.TolInt1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.p426ClustRates5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p139SurvParmConvTool1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_184_TimeCalc1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisROC = New System.Windows.Forms.ToolStripMenuItem()
        Me.p377ROCOne1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.p379TwoROCPaired = New System.Windows.Forms.ToolStripMenuItem()
        Me.p378TwoROCIndGrp = New System.Windows.Forms.ToolStripMenuItem()
        Me.p182ROC1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisSurvey = New System.Windows.Forms.ToolStripMenuItem()
        Me.p164ConTables1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.p166FreqTables1g = New System.Windows.Forms.ToolStripMenuItem()
        Me.p305CochransQ1g = New System.Windows.Forms.ToolStripMenuItem()
        Me.p393SummaryTables1f = New System.Windows.Forms.ToolStripMenuItem()
        Me.p397SumLists123 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p424ClustMeans4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsTimeSeriesData = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_035_AutoCorr_4b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_037_CrossCorr_3b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_042_TSSA_3b = New System.Windows.Forms.ToolStripMenuItem()
        Me.p043TSARMA3b = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsTimeSeriesDecomp = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_038_TSDecomp_3b = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsTimeSeriesForecast = New System.Windows.Forms.ToolStripMenuItem()
        Me.p034ARIMA3b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_036_AutoARMA_3b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_038_TSDecomp_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_039_TSESH_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_040_TSEST_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_041_TSESTS_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.p333LagPlot2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsTimeSeriesPartialAutocorr = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_035_AutoCorr_3b = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsTimeSeriesPeriodograms = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_042_TSSA_4b = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsTimeSeriesRuns = New System.Windows.Forms.ToolStripMenuItem()
        Me.p334RunsAnalysis3b = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsTimeSeriesSerialCorrelation = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_153_LinReg1c2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator131 = New System.Windows.Forms.ToolStripSeparator()
        Me.p157MultReg1c2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p382BasMultReg1e2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p286MultRegSC1e2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p158RobReg1c2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p159SubSel2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsTimeSeriesSpectrum = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_042_TSSA_2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.p043TSARMA4b = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator63 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuGraphics3DPlots = New System.Windows.Forms.ToolStripMenuItem()
        Me.p091ScatPlot3D2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p092SurfacePlot1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator43 = New System.Windows.Forms.ToolStripSeparator()
        Me.p309BarChart3D2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p310BarChart2_3D2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator42 = New System.Windows.Forms.ToolStripSeparator()
        Me.p314LineChart3D2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p315LineChart2_3D2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator57 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuGraphicsFindProc = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Tools_Data = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuToolsBoxCoxTransformation = New System.Windows.Forms.ToolStripMenuItem()
        Me.p300BoxCoxSingle3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p301BoxCoxMultiGroup3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p302BoxCoxLinReg3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator33 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_260_DataMerge = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem76 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_093_DataReport = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_023_DataScreening = New System.Windows.Forms.ToolStripMenuItem()
        Me.p311GrubbsTest1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem72 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_287_DataSim = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem74 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_153_LinReg_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_056_CorrMat_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p303PtBiserialCorr9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator109 = New System.Windows.Forms.ToolStripSeparator()
        Me.p302BoxCoxLinReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator35 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_044_CanCorr_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p049ItemAn1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator34 = New System.Windows.Forms.ToolStripSeparator()
        Me.p307BlandAltman81 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p121LinsCCC = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator103 = New System.Windows.Forms.ToolStripSeparator()
        Me.p398CircCorr1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_CurveFitting = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_177_CurveFitGen_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p394FracPolyReg = New System.Windows.Forms.ToolStripMenuItem()
        Me.p306MicMent1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_017_CurveFitRPF = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_018_CurveFitRPS = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_020_CurveFitSF = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator110 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_356_RefInt = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_015_NonLinReg_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_013_CurveFitRPFM = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_014_CurveFitRPSM = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_011_FunctionPlot_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_019_ScatPlotMatCF_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.separator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_DescriptiveStats = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_024_DescStat_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_393_DescTables_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p397DSSL2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.p424ClustMeans3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator158 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_164_CrossTab_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_166_FreqTables_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem68 = New System.Windows.Forms.ToolStripSeparator()
        Me.p300BoxCox1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_023_DataScreening_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_287_DataSim_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem29 = New System.Windows.Forms.ToolStripSeparator()
        Me.p311OutlierTest = New System.Windows.Forms.ToolStripMenuItem()
        Me.p331NormalityTests = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator64 = New System.Windows.Forms.ToolStripSeparator()
        Me.AucItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_261_Circular_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToleranceIntervalItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator69 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_165_DescTables_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_DOE = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_304_RandLists = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator32 = New System.Windows.Forms.ToolStripSeparator()
        Me.DoeBibliographyItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_029_DOEFF = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_099_DOELS = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_030_DOERS = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_031_DOESD = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_032_DOET = New System.Windows.Forms.ToolStripMenuItem()
        Me.Doe2LevelItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_086_DOEDG = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem13 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_105_DOEDO = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem14 = New System.Windows.Forms.ToolStripSeparator()
        Me.Doe2Ld2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_028_RSReg_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisDiagnosticTests = New System.Windows.Forms.ToolStripMenuItem()
        Me.p172BinDiagSingle1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.p175BinDiagClus1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.p173BinDiag2Sam1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.p174BinDiagPair1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator118 = New System.Windows.Forms.ToolStripSeparator()
        Me.p377ROCOne1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator113 = New System.Windows.Forms.ToolStripSeparator()
        Me.p379TwoROCPaired1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.p378TwoROCIndGrp1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator114 = New System.Windows.Forms.ToolStripSeparator()
        Me.p182ROC1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisDistFit = New System.Windows.Forms.ToolStripMenuItem()
        Me.p101BetaFit1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.p102DistFit1f = New System.Windows.Forms.ToolStripMenuItem()
        Me.p100GammaFit1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator101 = New System.Windows.Forms.ToolStripSeparator()
        Me.p311GrubbsTest1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.p331NormTest = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator115 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem92 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p340PPNorm = New System.Windows.Forms.ToolStripMenuItem()
        Me.p341PPWei = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator46 = New System.Windows.Forms.ToolStripSeparator()
        Me.p345PPCS = New System.Windows.Forms.ToolStripMenuItem()
        Me.p343PPEx = New System.Windows.Forms.ToolStripMenuItem()
        Me.p344PPGam = New System.Windows.Forms.ToolStripMenuItem()
        Me.p346PPHalfNorm = New System.Windows.Forms.ToolStripMenuItem()
        Me.p347PPLN = New System.Windows.Forms.ToolStripMenuItem()
        Me.p342PPUni = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator116 = New System.Windows.Forms.ToolStripSeparator()
        Me.p348PPComp = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator92 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_Forecasting = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_034_ARIMA_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_036_AutoARMA_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_043_TSARMA_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem17 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_035_AutoCorr_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_037_CrossCorr_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_042_TSSA_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem18 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_038_TSDecomp_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_039_TSESH_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_040_TSEST_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_041_TSESTS_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator45 = New System.Windows.Forms.ToolStripSeparator()
        Me.p318PReg = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuItem65 = New System.Windows.Forms.ToolStripSeparator()
        Me.p334RunsAnalysis1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisItemAnalysis = New System.Windows.Forms.ToolStripMenuItem()
        Me.p049ItemAn1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_OutputHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_003_LogLin_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_070_MHTest_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_QC = New System.Windows.Forms.ToolStripMenuItem()
        Me.p321XbarRChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p322XbarSChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p323XbarChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator58 = New System.Windows.Forms.ToolStripSeparator()
        Me.p324RChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p325SChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator59 = New System.Windows.Forms.ToolStripSeparator()
        Me.p326CUSUMChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p328EWMAChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p327MoveAveChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator60 = New System.Windows.Forms.ToolStripSeparator()
        Me.p329IndMoveRangeChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_187_LevJenChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator61 = New System.Windows.Forms.ToolStripSeparator()
        Me.p352PChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p353NPChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p354CChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p355UChart2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator62 = New System.Windows.Forms.ToolStripSeparator()
        Me.p334RunsAnalysis2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p330Capability2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p333LagPlot4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_063_ParetoCharts2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_085_RRStudy = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToleranceIntervalMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator98 = New System.Windows.Forms.ToolStripSeparator()
        Me.p375AccSamp1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.p376AccptSamOCC1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator99 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuAnalysisRefIntervals = New System.Windows.Forms.ToolStripMenuItem()
        Me.p399RefInt1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.p356RefIntOneX1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator108 = New System.Windows.Forms.ToolStripSeparator()
        Me.p396PassBabMedReg = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator104 = New System.Windows.Forms.ToolStripSeparator()
        Me.p186TolInt1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Regression = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Regression_Linear = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_153_LinReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p302BoxCoxLReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p396PasBabReg21 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Regression_Multiple = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_157_MultReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p382BasMultReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator75 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_098_PrinCompR1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_263_NonDetReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_028_RSReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RidgeRegressionMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.p158RobReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator76 = New System.Windows.Forms.ToolStripSeparator()
        Me.p373MultRegApp1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.p286MultRegSC1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator154 = New System.Windows.Forms.ToolStripSeparator()
        Me.p430ANCOVA2G2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_PurchaseInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_PASSHome = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Output = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_OutputGallery = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Spreadsheet = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CutMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FitPageMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FitWidthMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShortcutMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ZoomMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem104 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem113 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem122 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem132 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem145 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem156 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem57 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem69 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem72 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem87 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem92 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SecondMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Separator73 = New System.Windows.Forms.ToolStripSeparator()
        Me.Separator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.WindowMenuItemOne = New System.Windows.Forms.ToolStripMenuItem()
        Me.WindowSeparatorFour = New System.Windows.Forms.ToolStripSeparator()
        Me.saveButton = New RENLEVO1.ButtonOrange()
        Me.printButton = New RENLEVO1.ButtonOrange()
        Me.nextPageButton = New RENLEVO1.ButtonOrange()
        Me.prevPageButton = New RENLEVO1.ButtonOrange()
        Me.copyButton = New RENLEVO1.ButtonOrange()
        Me.textControl1 = New TXTextControl.TextControl()
        Me.RecentButton = New RENLEVO1.DropDownButtonOrange()
        Me.FavoritesButton = New RENLEVO1.DropDownButtonOrange()
        Me.CurrentButton = New RENLEVO1.DropDownButtonOrange()
        Me.ApplyButton = New RENLEVO1.ButtonOrange()
        Me.AutoSaveTimer = New System.Windows.Forms.Timer(Me._components)
        Me.BackButton = New RENLEVO1.ButtonOrange()
        Me.BrowseButton = New RENLEVO1.ButtonOrange()
        Me.CancelButton = New RENLEVO1.ButtonOrange()
        Me.ClearButton = New RENLEVO1.ButtonOrange()
        Me.CollapseButton = New RENLEVO1.ButtonOrange()
        Me.CommentPanel = New RENLEVO1.PanelNC()
        Me.ContentSplitter = New System.Windows.Forms.SplitContainer()
        Me.ExitButton = New RENLEVO1.ButtonOrange()
        Me.FooterPanel2 = New RENLEVO1.PanelNC()
        Me.FormatComboBox = New RENLEVO1.ComboBoxNC()
        Me.HelpButton = New RENLEVO1.ButtonOrange()
        Me.HintToolTip = New RENLEVO1.ToolTipNC()
        Me.LogoPictureBox = New RENLEVO1.PictureBoxNC()
        Me.MainPanel = New RENLEVO1.PanelNC()
        Me.NavigationPanel = New RENLEVO1.PanelNC()
        Me.NavigationTree = New System.Windows.Forms.TreeView()
        Me.NextButton = New RENLEVO1.ButtonOrange()
        Me.OkButton = New RENLEVO1.ButtonOrange()
        Me.OutputHelpButton = New RENLEVO1.ButtonOrange()
        Me.PreviewButton = New RENLEVO1.ButtonOrange()
        Me.PurchaseButton = New RENLEVO1.ButtonOrange()
        Me.RefreshButton = New RENLEVO1.ButtonOrange()
        Me.RefreshTimer = New System.Windows.Forms.Timer(Me._components)
        Me.RefreshTimer2 = New System.Windows.Forms.Timer(Me._components)
        Me.ResetButton = New RENLEVO1.ButtonOrange()
        Me.RulerBar = New TXTextControl.RulerBar()
        Me.RulerPanel = New RENLEVO1.PanelNC()
        Me.SearchPanel = New RENLEVO1.PanelNC()
        Me.SettingsButton = New RENLEVO1.ButtonOrange()
        Me.ShortcutButton = New RENLEVO1.ButtonOrange()
        Me.ShowGridCheckBox = New RENLEVO1.CheckBoxNC()
        Me.StatusLabel = New RENLEVO1.LabelNC()
        Me.TitleLabel = New RENLEVO1.LabelNC()
        Me.ZoomInButton = New RENLEVO1.ButtonOrange()
        Me.ZoomTrackBar = New System.Windows.Forms.TrackBar()
        Me.Button = New RENLEVO1.ButtonOrange()
        Me.FirstButton = New RENLEVO1.ButtonOrange()
        Me.FirstPanel = New RENLEVO1.PanelNC()
        Me.SecondPanel = New RENLEVO1.PanelNC()
        Me.FourthPanel = New RENLEVO1.PanelNC()
        Me.SecondButton = New RENLEVO1.ButtonOrange()
        Me.ThirdLabel = New RENLEVO1.LabelNC()
        Me.EditContextMenu = New System.Windows.Forms.ContextMenuStrip()
        Me.PageContextMenu = New System.Windows.Forms.ContextMenuStrip()
        ' The handlers' names for the menu items they serve.
        Me.OpenInNewWindowMenuItem = Me.Menu_File_OpenInNewWindow
        Me.SaveItem = Me.Menu_File_Save
        Me.ExitMenuItem = Me.Menu_File_Exit
        Me.UndoItem = Me.Menu_Edit_Undo
        Me.RedoItem = Me.Menu_Edit_Redo
        Me.CutItem = Me.Menu_Edit_Cut
        Me.Zoom50MenuItem = Me.Menu_View_Zoom_50
        Me.Zoom75MenuItem = Me.Menu_View_Zoom_75
        Me.Zoom100MenuItem = Me.Menu_View_Zoom_100
        Me.Zoom125MenuItem = Me.Menu_View_Zoom_125
        Me.Zoom150MenuItem = Me.Menu_View_Zoom_150
        Me.Zoom200MenuItem = Me.Menu_View_Zoom_200
        Me.MainMenu.SuspendLayout()
        CType(Me.ContentSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContentSplitter.Panel1.SuspendLayout()
        Me.ContentSplitter.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_File, Me.Menu_Edit, Me.Menu_View, Me.Menu_Analysis, Me.Menu_Graphics, Me.Menu_Tools, Me.Menu_Window, Me.Menu_Help})
        Me.MainMenu.Name = "MainMenu"
        '
        'ContextMenu_Edit
        '
        Me.ContextMenu_Edit.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContextMenu_Edit_Cut, Me.ContextMenu_Edit_Copy, Me.ContextMenu_Edit_Paste})
        Me.ContextMenu_Edit.Name = "ContextMenu_Edit"
        '
        'ContextMenu_TreeView
        '
        Me.ContextMenu_TreeView.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContextMenu_TreeView_GotoLocation, Me.ContextMenu_TreeView_CopySection, Me.ContextMenu_TreeView_DeleteSection, Me.ContextMenu_TreeView_CutSection})
        Me.ContextMenu_TreeView.Name = "ContextMenu_TreeView"
        '
        'contextMenuTreeView
        '
        Me.contextMenuTreeView.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.contextMenuTreeViewGotoLocation, Me.contextMenuTreeViewCopySection, Me.contextMenuTreeViewDeleteSection, Me.contextMenuTreeViewCutSection})
        Me.contextMenuTreeView.Name = "contextMenuTreeView"
        '
        'menuFileRecent
        '
        Me.menuFileRecent.Name = "menuFileRecent"
        Me.menuFileRecent.Text = "Recent"
        '
        'Menu_File
        '
        Me.Menu_File.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_File_Open, Me.Menu_File_OpenInNewWindow, Me.Menu_File_Recent, Me.separator4, Me.Menu_File_Save, Me.Menu_File_SaveAs, Me.Menu_File_Export, Me.menuItem6, Me.Menu_File_PageSetup, Me.Menu_File_PrintPreview, Me.Menu_File_Print, Me.menuItem10, Me.Menu_File_OutputOptions, Me.Menu_File_OutputToGallery, Me.Menu_File_AutoAddToGallery, Me.Menu_File_CreatePageBreaks, Me.toolStripMenuItem1, Me.Menu_File_Clear, Me.Menu_File_NewWindow, Me.Menu_File_CloseWindow, Me.ToolStripMenuItem7, Me.Menu_File_Exit})
        Me.Menu_File.Name = "Menu_File"
        Me.Menu_File.Text = "File"
        '
        'Menu_File_Save
        '
        Me.Menu_File_Save.Name = "Menu_File_Save"
        Me.Menu_File_Save.Text = "Save"
        '
        'Menu_File_SaveAs
        '
        Me.Menu_File_SaveAs.Name = "Menu_File_SaveAs"
        Me.Menu_File_SaveAs.Text = "Save As"
        '
        'Menu_File_Export
        '
        Me.Menu_File_Export.Name = "Menu_File_Export"
        Me.Menu_File_Export.Text = "Export"
        '
        'menuItem6
        '
        Me.menuItem6.Name = "menuItem6"
        '
        'Menu_File_OutputOptions
        '
        Me.Menu_File_OutputOptions.Name = "Menu_File_OutputOptions"
        Me.Menu_File_OutputOptions.Text = "Output Options"
        '
        'Menu_File_PrintPreview
        '
        Me.Menu_File_PrintPreview.Name = "Menu_File_PrintPreview"
        Me.Menu_File_PrintPreview.Text = "Print Preview"
        '
        'Menu_File_Print
        '
        Me.Menu_File_Print.Name = "Menu_File_Print"
        Me.Menu_File_Print.Text = "Print"
        '
        'menuItem10
        '
        Me.menuItem10.Name = "menuItem10"
        '
        'Menu_Edit
        '
        Me.Menu_Edit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Edit_Undo, Me.Menu_Edit_Redo, Me.menuItem4, Me.Menu_Edit_Cut, Me.Menu_Edit_Copy, Me.Menu_Edit_Paste, Me.Menu_Edit_Delete, Me.Menu_Edit_SelectAll, Me.menuItem9, Me.Menu_Edit_Find, Me.Menu_Edit_Replace, Me.menuItem13, Me.Menu_Edit_InsertBreak, Me.Menu_Edit_Font})
        Me.Menu_Edit.Name = "Menu_Edit"
        Me.Menu_Edit.Text = "Edit"
        '
        'Menu_Edit_Undo
        '
        Me.Menu_Edit_Undo.Name = "Menu_Edit_Undo"
        Me.Menu_Edit_Undo.Text = "Undo"
        '
        'Menu_Edit_Redo
        '
        Me.Menu_Edit_Redo.Name = "Menu_Edit_Redo"
        Me.Menu_Edit_Redo.Text = "Redo"
        '
        'menuItem4
        '
        Me.menuItem4.Name = "menuItem4"
        '
        'Menu_Edit_Cut
        '
        Me.Menu_Edit_Cut.Name = "Menu_Edit_Cut"
        Me.Menu_Edit_Cut.Text = "Cut"
        '
        'Menu_Edit_Copy
        '
        Me.Menu_Edit_Copy.Name = "Menu_Edit_Copy"
        Me.Menu_Edit_Copy.Text = "Copy"
        '
        'Menu_Edit_Paste
        '
        Me.Menu_Edit_Paste.Name = "Menu_Edit_Paste"
        Me.Menu_Edit_Paste.Text = "Paste"
        '
        'menuItem9
        '
        Me.menuItem9.Name = "menuItem9"
        '
        'Menu_Edit_Delete
        '
        Me.Menu_Edit_Delete.Name = "Menu_Edit_Delete"
        Me.Menu_Edit_Delete.Text = "Delete"
        '
        'Menu_Edit_SelectAll
        '
        Me.Menu_Edit_SelectAll.Name = "Menu_Edit_SelectAll"
        Me.Menu_Edit_SelectAll.Text = "Select All"
        '
        'menuItem13
        '
        Me.menuItem13.Name = "menuItem13"
        '
        'Menu_Edit_Find
        '
        Me.Menu_Edit_Find.Name = "Menu_Edit_Find"
        Me.Menu_Edit_Find.Text = "Find"
        '
        'Menu_Edit_Replace
        '
        Me.Menu_Edit_Replace.Name = "Menu_Edit_Replace"
        Me.Menu_Edit_Replace.Text = "Replace"
        '
        'Menu_View
        '
        Me.Menu_View.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_View_Normal, Me.Menu_View_PageLayout, Me.menuItem8, Me.Menu_View_ToolBar, Me.Menu_View_StatusBar, Me.Menu_View_HorizontalRuler, Me.Menu_View_NavPane, Me.menuItem19, Me.Menu_View_Zoom, Me.Menu_View_Maintain, Me.Menu_View_FittoWidth, Me.Menu_View_FittoWidthHeight, Me.ContactSeparator, Me.Menu_View_PrevPage, Me.Menu_View_NextPage, Me.WindowSeparatorFour, Me.Menu_View_ExpandTreeview, Me.Menu_View_CollapseTreeview})
        Me.Menu_View.Name = "Menu_View"
        Me.Menu_View.Text = "View"
        '
        'Menu_View_Normal
        '
        Me.Menu_View_Normal.Name = "Menu_View_Normal"
        Me.Menu_View_Normal.Text = "Normal"
        '
        'Menu_View_PageLayout
        '
        Me.Menu_View_PageLayout.Name = "Menu_View_PageLayout"
        Me.Menu_View_PageLayout.Text = "Page Layout"
        '
        'menuItem8
        '
        Me.menuItem8.Name = "menuItem8"
        '
        'Menu_View_StatusBar
        '
        Me.Menu_View_StatusBar.Name = "Menu_View_StatusBar"
        Me.Menu_View_StatusBar.Text = "Status Bar"
        '
        'Menu_View_HorizontalRuler
        '
        Me.Menu_View_HorizontalRuler.Name = "Menu_View_HorizontalRuler"
        Me.Menu_View_HorizontalRuler.Text = "Horizontal Ruler"
        '
        'menuItem19
        '
        Me.menuItem19.Name = "menuItem19"
        '
        'Menu_View_Zoom
        '
        Me.Menu_View_Zoom.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_View_Zoom_25, Me.Menu_View_Zoom_50, Me.Menu_View_Zoom_75, Me.Menu_View_Zoom_100, Me.Menu_View_Zoom_125, Me.Menu_View_Zoom_150, Me.Menu_View_Zoom_200})
        Me.Menu_View_Zoom.Name = "Menu_View_Zoom"
        Me.Menu_View_Zoom.Text = "Zoom"
        '
        'Menu_View_Zoom_25
        '
        Me.Menu_View_Zoom_25.Name = "Menu_View_Zoom_25"
        Me.Menu_View_Zoom_25.Text = "25"
        '
        'Menu_View_Zoom_50
        '
        Me.Menu_View_Zoom_50.Name = "Menu_View_Zoom_50"
        Me.Menu_View_Zoom_50.Text = "50"
        '
        'Menu_View_Zoom_75
        '
        Me.Menu_View_Zoom_75.Name = "Menu_View_Zoom_75"
        Me.Menu_View_Zoom_75.Text = "75"
        '
        'Menu_View_Zoom_100
        '
        Me.Menu_View_Zoom_100.Name = "Menu_View_Zoom_100"
        Me.Menu_View_Zoom_100.Text = "100"
        '
        'Menu_View_Zoom_125
        '
        Me.Menu_View_Zoom_125.Name = "Menu_View_Zoom_125"
        Me.Menu_View_Zoom_125.Text = "125"
        '
        'Menu_View_Zoom_150
        '
        Me.Menu_View_Zoom_150.Name = "Menu_View_Zoom_150"
        Me.Menu_View_Zoom_150.Text = "150"
        '
        'Menu_View_Zoom_200
        '
        Me.Menu_View_Zoom_200.Name = "Menu_View_Zoom_200"
        Me.Menu_View_Zoom_200.Text = "200"
        '
        'Menu_File_OpenInNewWindow
        '
        Me.Menu_File_OpenInNewWindow.Name = "Menu_File_OpenInNewWindow"
        Me.Menu_File_OpenInNewWindow.Text = "Open In New Window"
        '
        'toolStripMenuItem1
        '
        Me.toolStripMenuItem1.Name = "toolStripMenuItem1"
        '
        'Menu_File_Exit
        '
        Me.Menu_File_Exit.Name = "Menu_File_Exit"
        Me.Menu_File_Exit.Text = "Exit"
        '
        'ContextMenu_Edit_Cut
        '
        Me.ContextMenu_Edit_Cut.Name = "ContextMenu_Edit_Cut"
        Me.ContextMenu_Edit_Cut.Text = "Cut"
        '
        'ContextMenu_Edit_Copy
        '
        Me.ContextMenu_Edit_Copy.Name = "ContextMenu_Edit_Copy"
        Me.ContextMenu_Edit_Copy.Text = "Copy"
        '
        'ContextMenu_Edit_Paste
        '
        Me.ContextMenu_Edit_Paste.Name = "ContextMenu_Edit_Paste"
        Me.ContextMenu_Edit_Paste.Text = "Paste"
        '
        'Menu_File_Recent
        '
        Me.Menu_File_Recent.Name = "Menu_File_Recent"
        Me.Menu_File_Recent.Text = "Recent"
        '
        'Menu_View_PrevPage
        '
        Me.Menu_View_PrevPage.Name = "Menu_View_PrevPage"
        Me.Menu_View_PrevPage.Text = "Previous Page"
        '
        'Menu_View_NextPage
        '
        Me.Menu_View_NextPage.Name = "Menu_View_NextPage"
        Me.Menu_View_NextPage.Text = "Next Page"
        '
        'Menu_View_NavPane
        '
        Me.Menu_View_NavPane.Name = "Menu_View_NavPane"
        Me.Menu_View_NavPane.Text = "Navigation Pane"
        '
        'Menu_Edit_InsertBreak
        '
        Me.Menu_Edit_InsertBreak.Name = "Menu_Edit_InsertBreak"
        Me.Menu_Edit_InsertBreak.Text = "Insert Break"
        '
        'ContextMenu_TreeView_GotoLocation
        '
        Me.ContextMenu_TreeView_GotoLocation.Name = "ContextMenu_TreeView_GotoLocation"
        Me.ContextMenu_TreeView_GotoLocation.Text = "Goto Location"
        '
        'ContextMenu_TreeView_CopySection
        '
        Me.ContextMenu_TreeView_CopySection.Name = "ContextMenu_TreeView_CopySection"
        Me.ContextMenu_TreeView_CopySection.Text = "Copy Section"
        '
        'ContextMenu_TreeView_DeleteSection
        '
        Me.ContextMenu_TreeView_DeleteSection.Name = "ContextMenu_TreeView_DeleteSection"
        Me.ContextMenu_TreeView_DeleteSection.Text = "Delete Section"
        '
        'ContextMenu_TreeView_CutSection
        '
        Me.ContextMenu_TreeView_CutSection.Name = "ContextMenu_TreeView_CutSection"
        Me.ContextMenu_TreeView_CutSection.Text = "Cut Section"
        '
        'Menu_File_Open
        '
        Me.Menu_File_Open.Name = "Menu_File_Open"
        Me.Menu_File_Open.Text = "Open"
        '
        'Menu_View_ToolBar
        '
        Me.Menu_View_ToolBar.Name = "Menu_View_ToolBar"
        Me.Menu_View_ToolBar.Text = "Toolbar"
        '
        'Menu_View_Maintain
        '
        Me.Menu_View_Maintain.Name = "Menu_View_Maintain"
        Me.Menu_View_Maintain.Text = "Maintain Zoom"
        '
        'Menu_View_FittoWidth
        '
        Me.Menu_View_FittoWidth.Name = "Menu_View_FittoWidth"
        Me.Menu_View_FittoWidth.Text = "Fit to Width"
        '
        'Menu_View_FittoWidthHeight
        '
        Me.Menu_View_FittoWidthHeight.Name = "Menu_View_FittoWidthHeight"
        Me.Menu_View_FittoWidthHeight.Text = "Fit to Width and Height"
        '
        'ContextMenu_Edit_ShowBigPic
        '
        Me.ContextMenu_Edit_ShowBigPic.Name = "ContextMenu_Edit_ShowBigPic"
        Me.ContextMenu_Edit_ShowBigPic.Text = "Context Menu Edit Show Big Pic"
        '
        'Menu_Help
        '
        Me.Menu_Help.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Help_OutputHelp, Me.Menu_Help_MoreHelp, Me.ToolStripMenuItem4, Me.Menu_Help_DemoVideo, Me.Menu_Help_FeaturesVideo, Me.ToolStripMenuItem2, Me.Menu_Help_Support, Me.Menu_Help_Updates, Me.Menu_Help_ReleaseNotes, Me.Menu_Help_PurchaseInfo, Me.Menu_Help_LicenseKey, Me.Menu_Help_Citation, Me.ToolStripMenuItem6, Me.Menu_Help_About})
        Me.Menu_Help.Name = "Menu_Help"
        Me.Menu_Help.Text = "Help"
        '
        'Menu_Help_MoreHelp
        '
        Me.Menu_Help_MoreHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Help_MoreHelp_QuickStart, Me.Menu_Help_MoreHelp_References, Me.ToolStripSeparator51})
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
        'ToolStripSeparator51
        '
        Me.ToolStripSeparator51.Name = "ToolStripSeparator51"
        '
        'Menu_Help_Support
        '
        Me.Menu_Help_Support.Name = "Menu_Help_Support"
        Me.Menu_Help_Support.Text = "Support"
        '
        'Menu_Help_Citation
        '
        Me.Menu_Help_Citation.Name = "Menu_Help_Citation"
        Me.Menu_Help_Citation.Text = "Citation"
        '
        'Menu_Help_About
        '
        Me.Menu_Help_About.Name = "Menu_Help_About"
        Me.Menu_Help_About.Text = "About"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        '
        'Menu_Help_LicenseKey
        '
        Me.Menu_Help_LicenseKey.Name = "Menu_Help_LicenseKey"
        Me.Menu_Help_LicenseKey.Text = "License Key"
        '
        'Menu_Help_Updates
        '
        Me.Menu_Help_Updates.Name = "Menu_Help_Updates"
        Me.Menu_Help_Updates.Text = "Updates"
        Me.Menu_Help_ReleaseNotes.Name = "Menu_Help_ReleaseNotes"
        Me.Menu_Help_ReleaseNotes.Text = "Release Notes"
        '
        'Menu_Window
        '
        Me.Menu_Window.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Window_PASSHome, Me.Menu_Window_Spreadsheet, Me.Menu_Window_Output, Me.Menu_Window_OutputGallery})
        Me.Menu_Window.Name = "Menu_Window"
        Me.Menu_Window.Text = "Window"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        '
        'Menu_Window_Separator2
        '
        Me.Menu_Window_Separator2.Name = "Menu_Window_Separator2"
        '
        'Menu_Window_OutputSaved1
        '
        Me.Menu_Window_OutputSaved1.Name = "Menu_Window_OutputSaved1"
        Me.Menu_Window_OutputSaved1.Text = "Output Saved1"
        '
        'Menu_Window_OutputSaved2
        '
        Me.Menu_Window_OutputSaved2.Name = "Menu_Window_OutputSaved2"
        Me.Menu_Window_OutputSaved2.Text = "Output Saved2"
        '
        'Menu_Window_OutputSaved3
        '
        Me.Menu_Window_OutputSaved3.Name = "Menu_Window_OutputSaved3"
        Me.Menu_Window_OutputSaved3.Text = "Output Saved3"
        '
        'Menu_Window_OutputSaved4
        '
        Me.Menu_Window_OutputSaved4.Name = "Menu_Window_OutputSaved4"
        Me.Menu_Window_OutputSaved4.Text = "Output Saved4"
        '
        'Menu_Window_OutputSaved5
        '
        Me.Menu_Window_OutputSaved5.Name = "Menu_Window_OutputSaved5"
        Me.Menu_Window_OutputSaved5.Text = "Output Saved5"
        '
        'ToolStripSeparator54
        '
        Me.ToolStripSeparator54.Name = "ToolStripSeparator54"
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
        'Menu_Window_Separator
        '
        Me.Menu_Window_Separator.Name = "Menu_Window_Separator"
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
        'Menu_Help_ContactUs
        '
        Me.Menu_Help_ContactUs.Name = "Menu_Help_ContactUs"
        Me.Menu_Help_ContactUs.Text = "Contact Us"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        '
        'Menu_View_ExpandTreeview
        '
        Me.Menu_View_ExpandTreeview.Name = "Menu_View_ExpandTreeview"
        Me.Menu_View_ExpandTreeview.Text = "Expand Treeview"
        '
        'Menu_View_CollapseTreeview
        '
        Me.Menu_View_CollapseTreeview.Name = "Menu_View_CollapseTreeview"
        Me.Menu_View_CollapseTreeview.Text = "Collapse Treeview"
        '
        'Menu_File_OutputToGallery
        '
        Me.Menu_File_OutputToGallery.Name = "Menu_File_OutputToGallery"
        Me.Menu_File_OutputToGallery.Text = "Output To Gallery"
        '
        'Menu_File_AutoAddToGallery
        '
        Me.Menu_File_AutoAddToGallery.Name = "Menu_File_AutoAddToGallery"
        Me.Menu_File_AutoAddToGallery.Text = "Auto Add To Gallery"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        '
        'Menu_File_Clear
        '
        Me.Menu_File_Clear.Name = "Menu_File_Clear"
        Me.Menu_File_Clear.Text = "Clear"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        '
        'Menu_File_CloseWindow
        '
        Me.Menu_File_CloseWindow.Name = "Menu_File_CloseWindow"
        Me.Menu_File_CloseWindow.Text = "Close Window"
        '
        'Menu_Edit_Font
        '
        Me.Menu_Edit_Font.Name = "Menu_Edit_Font"
        Me.Menu_Edit_Font.Text = "Font"
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        '
        'Menu_File_NewWindow
        '
        Me.Menu_File_NewWindow.Name = "Menu_File_NewWindow"
        Me.Menu_File_NewWindow.Text = "New Window"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        '
        'Menu_Edit_ShowBigPic
        '
        Me.Menu_Edit_ShowBigPic.Name = "Menu_Edit_ShowBigPic"
        Me.Menu_Edit_ShowBigPic.Text = "Show Big Pic"
        '
        'ContextMenu_Edit_Undo
        '
        Me.ContextMenu_Edit_Undo.Name = "ContextMenu_Edit_Undo"
        Me.ContextMenu_Edit_Undo.Text = "Context Menu Edit Undo"
        '
        'ContextMenu_Edit_Redo
        '
        Me.ContextMenu_Edit_Redo.Name = "ContextMenu_Edit_Redo"
        Me.ContextMenu_Edit_Redo.Text = "Context Menu Edit Redo"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        '
        'ContextMenu_Edit_Font
        '
        Me.ContextMenu_Edit_Font.Name = "ContextMenu_Edit_Font"
        Me.ContextMenu_Edit_Font.Text = "Context Menu Edit Font"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        '
        'ContextMenu_Edit_Delete
        '
        Me.ContextMenu_Edit_Delete.Name = "ContextMenu_Edit_Delete"
        Me.ContextMenu_Edit_Delete.Text = "Context Menu Edit Delete"
        '
        'ContextMenu_Edit_SelectAll
        '
        Me.ContextMenu_Edit_SelectAll.Name = "ContextMenu_Edit_SelectAll"
        Me.ContextMenu_Edit_SelectAll.Text = "Context Menu Edit Select All"
        '
        'ContextMenu_Edit_InsertBreak
        '
        Me.ContextMenu_Edit_InsertBreak.Name = "ContextMenu_Edit_InsertBreak"
        Me.ContextMenu_Edit_InsertBreak.Text = "Context Menu Edit Insert Break"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        '
        'ContextMenu_Edit_Find
        '
        Me.ContextMenu_Edit_Find.Name = "ContextMenu_Edit_Find"
        Me.ContextMenu_Edit_Find.Text = "Context Menu Edit Find"
        '
        'ContextMenu_Edit_Replace
        '
        Me.ContextMenu_Edit_Replace.Name = "ContextMenu_Edit_Replace"
        Me.ContextMenu_Edit_Replace.Text = "Context Menu Edit Replace"
        '
        'ToolStripMenuItem12
        '
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        '
        'ContextMenu_TreeView_ExpandHeadings
        '
        Me.ContextMenu_TreeView_ExpandHeadings.Name = "ContextMenu_TreeView_ExpandHeadings"
        Me.ContextMenu_TreeView_ExpandHeadings.Text = "Context Menu Tree View Expand Headings"
        '
        'ContextMenu_TreeView_CollapseHeadings
        '
        Me.ContextMenu_TreeView_CollapseHeadings.Name = "ContextMenu_TreeView_CollapseHeadings"
        Me.ContextMenu_TreeView_CollapseHeadings.Text = "Context Menu Tree View Collapse Headings"
        '
        'Menu_File_PageSetup
        '
        Me.Menu_File_PageSetup.Name = "Menu_File_PageSetup"
        Me.Menu_File_PageSetup.Text = "Page Setup"
        '
        'Menu_File_CreatePageBreaks
        '
        Me.Menu_File_CreatePageBreaks.Name = "Menu_File_CreatePageBreaks"
        Me.Menu_File_CreatePageBreaks.Text = "Create Page Breaks"
        '
        'Menu_Tools
        '
        Me.Menu_Tools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Tools_Calculators, Me.Menu_Tools_Macros, Me.Menu_Tools_BoxCoxTransformation, Me.Menu_Tools_ClustRand, Me.Menu_Tools_Data})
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
        Me.Menu_Tools_Macros.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_200_MacroHome, Me.Menu_Tools_Macros_Play})
        Me.Menu_Tools_Macros.Name = "Menu_Tools_Macros"
        Me.Menu_Tools_Macros.Text = "Macros"
        '
        'Menu_Help_Videos_OutputWindow
        '
        Me.Menu_Help_Videos_OutputWindow.Name = "Menu_Help_Videos_OutputWindow"
        Me.Menu_Help_Videos_OutputWindow.Text = "Videos Output Window"
        '
        'Menu_Help_Videos_GettingStarted
        '
        Me.Menu_Help_Videos_GettingStarted.Name = "Menu_Help_Videos_GettingStarted"
        Me.Menu_Help_Videos_GettingStarted.Text = "Videos Getting Started"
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
        'Menu_Graphics_BarCharts
        '
        Me.Menu_Graphics_BarCharts.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_307_BlandAltman7})
        Me.Menu_Graphics_BarCharts.Name = "Menu_Graphics_BarCharts"
        Me.Menu_Graphics_BarCharts.Text = "Bar Charts"
        '
        'P_307_BlandAltman7
        '
        Me.P_307_BlandAltman7.Name = "P_307_BlandAltman7"
        Me.P_307_BlandAltman7.Text = "Bland Altman7"
        '
        'Menu_Graphics_BoxPlots
        '
        Me.Menu_Graphics_BoxPlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_110_BoxPlot2, Me.P_116_CombPlot_1, Me.P_117_CombPlot2_1})
        Me.Menu_Graphics_BoxPlots.Name = "Menu_Graphics_BoxPlots"
        Me.Menu_Graphics_BoxPlots.Text = "Box Plots"
        '
        'P_110_BoxPlot2
        '
        Me.P_110_BoxPlot2.Name = "P_110_BoxPlot2"
        Me.P_110_BoxPlot2.Text = "Box Plot2"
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
        'Menu_Graphics_Circular
        '
        Me.Menu_Graphics_Circular.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_261_Circular_2, Me.P_261_Circular_3})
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
        'Menu_Graphics_Contour
        '
        Me.Menu_Graphics_Contour.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_092_3DSurfacePlot_1b, Me.P_028_RSReg1b})
        Me.Menu_Graphics_Contour.Name = "Menu_Graphics_Contour"
        Me.Menu_Graphics_Contour.Text = "Contour"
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
        Me.Menu_Graphics_CurveFitting.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_306_MicMent2})
        Me.Menu_Graphics_CurveFitting.Name = "Menu_Graphics_CurveFitting"
        Me.Menu_Graphics_CurveFitting.Text = "Curve Fitting"
        '
        'P_306_MicMent2
        '
        Me.P_306_MicMent2.Name = "P_306_MicMent2"
        Me.P_306_MicMent2.Text = "Mic Ment2"
        '
        'Menu_Graphics_DensityPlots
        '
        Me.Menu_Graphics_DensityPlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_116_CombPlot_2, Me.P_117_CombPlot2_2})
        Me.Menu_Graphics_DensityPlots.Name = "Menu_Graphics_DensityPlots"
        Me.Menu_Graphics_DensityPlots.Text = "Density Plots"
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
        Me.Menu_Graphics_DotPlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_112_DotPlot2, Me.P_116_CombPlot_3, Me.P_117_CombPlot2_3})
        Me.Menu_Graphics_DotPlots.Name = "Menu_Graphics_DotPlots"
        Me.Menu_Graphics_DotPlots.Text = "Dot Plots"
        '
        'P_112_DotPlot2
        '
        Me.P_112_DotPlot2.Name = "P_112_DotPlot2"
        Me.P_112_DotPlot2.Text = "Dot Plot2"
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
        'Menu_Graphics_ErrorBarCharts
        '
        Me.Menu_Graphics_ErrorBarCharts.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_111_ErrorBarCharts2, Me.P_392_ErrorBarCharts2Sum, Me.P_387_ScatPlotError_2, Me.P_388_ScatPlotErrorSummary_2, Me.P_116_CombPlot_4, Me.P_117_CombPlot2_4})
        Me.Menu_Graphics_ErrorBarCharts.Name = "Menu_Graphics_ErrorBarCharts"
        Me.Menu_Graphics_ErrorBarCharts.Text = "Error Bar Charts"
        '
        'P_111_ErrorBarCharts2
        '
        Me.P_111_ErrorBarCharts2.Name = "P_111_ErrorBarCharts2"
        Me.P_111_ErrorBarCharts2.Text = "Error Bar Charts2"
        '
        'P_392_ErrorBarCharts2Sum
        '
        Me.P_392_ErrorBarCharts2Sum.Name = "P_392_ErrorBarCharts2Sum"
        Me.P_392_ErrorBarCharts2Sum.Text = "Error Bar Charts2 Sum"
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
        'Menu_Graphics_Forecasting_Autocorr
        '
        Me.Menu_Graphics_Forecasting_Autocorr.Name = "Menu_Graphics_Forecasting_Autocorr"
        Me.Menu_Graphics_Forecasting_Autocorr.Text = "Autocorr"
        '
        'Menu_Graphics_Forecasting_Crosscorr
        '
        Me.Menu_Graphics_Forecasting_Crosscorr.Name = "Menu_Graphics_Forecasting_Crosscorr"
        Me.Menu_Graphics_Forecasting_Crosscorr.Text = "Crosscorr"
        '
        'Menu_Graphics_Forecasting_Data
        '
        Me.Menu_Graphics_Forecasting_Data.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_043_TSARMA_3})
        Me.Menu_Graphics_Forecasting_Data.Name = "Menu_Graphics_Forecasting_Data"
        Me.Menu_Graphics_Forecasting_Data.Text = "Data"
        '
        'P_043_TSARMA_3
        '
        Me.P_043_TSARMA_3.Name = "P_043_TSARMA_3"
        Me.P_043_TSARMA_3.Text = "TSARMA"
        '
        'Menu_Graphics_Forecasting_Decomp
        '
        Me.Menu_Graphics_Forecasting_Decomp.Name = "Menu_Graphics_Forecasting_Decomp"
        Me.Menu_Graphics_Forecasting_Decomp.Text = "Decomp"
        '
        'Menu_Graphics_Forecasting_Forecast
        '
        Me.Menu_Graphics_Forecasting_Forecast.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_034_ARIMA_3, Me.P_333_LagPlot_2})
        Me.Menu_Graphics_Forecasting_Forecast.Name = "Menu_Graphics_Forecasting_Forecast"
        Me.Menu_Graphics_Forecasting_Forecast.Text = "Forecast"
        '
        'P_034_ARIMA_3
        '
        Me.P_034_ARIMA_3.Name = "P_034_ARIMA_3"
        Me.P_034_ARIMA_3.Text = "ARIMA"
        '
        'P_333_LagPlot_2
        '
        Me.P_333_LagPlot_2.Name = "P_333_LagPlot_2"
        Me.P_333_LagPlot_2.Text = "Lag Plot"
        '
        'Menu_Graphics_Forecasting_PartialAutocorr
        '
        Me.Menu_Graphics_Forecasting_PartialAutocorr.Name = "Menu_Graphics_Forecasting_PartialAutocorr"
        Me.Menu_Graphics_Forecasting_PartialAutocorr.Text = "Partial Autocorr"
        '
        'Menu_Graphics_Forecasting_Periodograms
        '
        Me.Menu_Graphics_Forecasting_Periodograms.Name = "Menu_Graphics_Forecasting_Periodograms"
        Me.Menu_Graphics_Forecasting_Periodograms.Text = "Periodograms"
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
        Me.Menu_Graphics_Forecasting_SerialCorrelation.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_157_MultReg1c, Me.P_382_BasMultReg1e, Me.P_286_MultRegSC1e, Me.P_158_RobReg1c, Me.P_159_SubSel2})
        Me.Menu_Graphics_Forecasting_SerialCorrelation.Name = "Menu_Graphics_Forecasting_SerialCorrelation"
        Me.Menu_Graphics_Forecasting_SerialCorrelation.Text = "Serial Correlation"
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
        Me.Menu_Graphics_LinePlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_118_LinePlot, Me.P_119_LinePlot2, Me.ToolStripSeparator41, Me.P_314_3DLineChart, Me.P_315_3DLineChart2, Me.ToolStripSeparator20, Me.P_120_MosaicPlots})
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
        'ToolStripSeparator20
        '
        Me.ToolStripSeparator20.Name = "ToolStripSeparator20"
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
        Me.Menu_Graphics_QCCharts.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_321_XbarRChart1, Me.P_322_XbarSChart1, Me.P_323_XbarChart1, Me.ToolStripMenuItem43, Me.P_324_RChart1, Me.P_325_sChart1, Me.P_326_CUSUMChart1, Me.P_327_MoveAveChart1, Me.P_328_EWMAChart1, Me.P_329_IndMoveRangeChart1, Me.P_352_PChart1, Me.P_353_NPChart1, Me.P_354_CChart1, Me.P_355_UChart1, Me.ToolStripMenuItem84, Me.P_330_Capability1, Me.P_333_LagPlot_3, Me.P_334_RunsAnalysis_4})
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
        'P_329_IndMoveRangeChart1
        '
        Me.P_329_IndMoveRangeChart1.Name = "P_329_IndMoveRangeChart1"
        Me.P_329_IndMoveRangeChart1.Text = "Ind Move Range Chart1"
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
        'P_334_RunsAnalysis_4
        '
        Me.P_334_RunsAnalysis_4.Name = "P_334_RunsAnalysis_4"
        Me.P_334_RunsAnalysis_4.Text = "Runs Analysis"
        '
        'Menu_Graphics_ROC
        '
        Me.Menu_Graphics_ROC.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_377_ROC_One1c, Me.P_379_TwoROCpaired2, Me.P_378_TwoROCIndGrp2, Me.P_182_ROCCurve_2})
        Me.Menu_Graphics_ROC.Name = "Menu_Graphics_ROC"
        Me.Menu_Graphics_ROC.Text = "ROC"
        '
        'P_377_ROC_One1c
        '
        Me.P_377_ROC_One1c.Name = "P_377_ROC_One1c"
        Me.P_377_ROC_One1c.Text = "ROC One1c"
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
        'P_182_ROCCurve_2
        '
        Me.P_182_ROCCurve_2.Name = "P_182_ROCCurve_2"
        Me.P_182_ROCCurve_2.Text = "ROC Curve"
        '
        'Menu_Graphics_ScatterPlots
        '
        Me.Menu_Graphics_ScatterPlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_091_3DScatPlot_1, Me.P_387_ScatPlotError_1, Me.P_388_ScatPlotErrorSummary_1, Me.P_107_ScatPlotMat, Me.P_019_ScatPlotMatCF_3})
        Me.Menu_Graphics_ScatterPlots.Name = "Menu_Graphics_ScatterPlots"
        Me.Menu_Graphics_ScatterPlots.Text = "Scatter Plots"
        '
        'P_091_3DScatPlot_1
        '
        Me.P_091_3DScatPlot_1.Name = "P_091_3DScatPlot_1"
        Me.P_091_3DScatPlot_1.Text = "3 D Scat Plot"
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
        Me.Menu_Graphics_SurfacePlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_092_3DSurfacePlot_2, Me.P_075_ContourPlot2, Me.P_028_RSReg1c})
        Me.Menu_Graphics_SurfacePlots.Name = "Menu_Graphics_SurfacePlots"
        Me.Menu_Graphics_SurfacePlots.Text = "Surface Plots"
        '
        'P_092_3DSurfacePlot_2
        '
        Me.P_092_3DSurfacePlot_2.Name = "P_092_3DSurfacePlot_2"
        Me.P_092_3DSurfacePlot_2.Text = "3 D Surface Plot"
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
        'Menu_Graphics_TimeSeries
        '
        Me.Menu_Graphics_TimeSeries.Name = "Menu_Graphics_TimeSeries"
        Me.Menu_Graphics_TimeSeries.Text = "Time Series"
        '
        'Menu_Graphics_TimeSeries_Autocorr
        '
        Me.Menu_Graphics_TimeSeries_Autocorr.Name = "Menu_Graphics_TimeSeries_Autocorr"
        Me.Menu_Graphics_TimeSeries_Autocorr.Text = "Autocorr"
        '
        'Menu_Graphics_TimeSeries_Crosscorr2
        '
        Me.Menu_Graphics_TimeSeries_Crosscorr2.Name = "Menu_Graphics_TimeSeries_Crosscorr2"
        Me.Menu_Graphics_TimeSeries_Crosscorr2.Text = "Crosscorr2"
        '
        'Menu_Graphics_TimeSeries_Data
        '
        Me.Menu_Graphics_TimeSeries_Data.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_043_TSARMA_3b})
        Me.Menu_Graphics_TimeSeries_Data.Name = "Menu_Graphics_TimeSeries_Data"
        Me.Menu_Graphics_TimeSeries_Data.Text = "Data"
        '
        'P_043_TSARMA_3b
        '
        Me.P_043_TSARMA_3b.Name = "P_043_TSARMA_3b"
        Me.P_043_TSARMA_3b.Text = "TSARMA"
        '
        'Menu_Graphics_TimeSeries_Decomp
        '
        Me.Menu_Graphics_TimeSeries_Decomp.Name = "Menu_Graphics_TimeSeries_Decomp"
        Me.Menu_Graphics_TimeSeries_Decomp.Text = "Decomp"
        '
        'Menu_Graphics_TimeSeries_Forecast
        '
        Me.Menu_Graphics_TimeSeries_Forecast.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_034_ARIMA_3b, Me.P_333_LagPlot_2b})
        Me.Menu_Graphics_TimeSeries_Forecast.Name = "Menu_Graphics_TimeSeries_Forecast"
        Me.Menu_Graphics_TimeSeries_Forecast.Text = "Forecast"
        '
        'P_034_ARIMA_3b
        '
        Me.P_034_ARIMA_3b.Name = "P_034_ARIMA_3b"
        Me.P_034_ARIMA_3b.Text = "ARIMA"
        '
        'P_333_LagPlot_2b
        '
        Me.P_333_LagPlot_2b.Name = "P_333_LagPlot_2b"
        Me.P_333_LagPlot_2b.Text = "Lag Plot"
        '
        'Menu_Graphics_TimeSeries_PartialAutocorr
        '
        Me.Menu_Graphics_TimeSeries_PartialAutocorr.Name = "Menu_Graphics_TimeSeries_PartialAutocorr"
        Me.Menu_Graphics_TimeSeries_PartialAutocorr.Text = "Partial Autocorr"
        '
        'Menu_Graphics_TimeSeries_Periodograms
        '
        Me.Menu_Graphics_TimeSeries_Periodograms.Name = "Menu_Graphics_TimeSeries_Periodograms"
        Me.Menu_Graphics_TimeSeries_Periodograms.Text = "Periodograms"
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
        Me.Menu_Graphics_TimeSeries_SerialCorrelation.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_157_MultReg1c2, Me.P_382_BasMultReg1e2, Me.P_286_MultRegSC1e2, Me.P_158_RobReg1c2, Me.P_159_SubSel2b})
        Me.Menu_Graphics_TimeSeries_SerialCorrelation.Name = "Menu_Graphics_TimeSeries_SerialCorrelation"
        Me.Menu_Graphics_TimeSeries_SerialCorrelation.Text = "Serial Correlation"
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
        Me.Menu_Graphics_TimeSeries_Spectrum.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_043_TSARMA_4b})
        Me.Menu_Graphics_TimeSeries_Spectrum.Name = "Menu_Graphics_TimeSeries_Spectrum"
        Me.Menu_Graphics_TimeSeries_Spectrum.Text = "Spectrum"
        '
        'P_043_TSARMA_4b
        '
        Me.P_043_TSARMA_4b.Name = "P_043_TSARMA_4b"
        Me.P_043_TSARMA_4b.Text = "TSARMA"
        '
        'Menu_Graphics_3DPlots
        '
        Me.Menu_Graphics_3DPlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_091_3DScatPlot_2, Me.P_092_3DSurfacePlot_1, Me.P_309_3DBarChart_2, Me.P_310_3DBarChart2_2, Me.P_314_3DLineChart_2, Me.P_315_3DLineChart2_2})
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
        'Menu_Graphics_FindProc
        '
        Me.Menu_Graphics_FindProc.Name = "Menu_Graphics_FindProc"
        Me.Menu_Graphics_FindProc.Text = "Find Proc"
        '
        'Menu_Tools_BoxCoxTransformation
        '
        Me.Menu_Tools_BoxCoxTransformation.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_300_BoxCoxSingle3, Me.P_301_BoxCoxMultiGroup3, Me.P_302_BoxCoxLinReg3, Me.P_311_GrubbsTest1c})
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
        'P_311_GrubbsTest1c
        '
        Me.P_311_GrubbsTest1c.Name = "P_311_GrubbsTest1c"
        Me.P_311_GrubbsTest1c.Text = "Grubbs Test1c"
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
        Me.Menu_Analysis.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Analysis_ANOVA, Me.Menu_Analysis_MASSAppraisal, Me.Menu_Analysis_Clustering, Me.Menu_Analysis_Correlation, Me.Menu_Analysis_DiagnosticTests, Me.Menu_Analysis_DistFit, Me.Menu_Analysis_ItemAnalysis, Me.Menu_Analysis_MethodComp, Me.Menu_Analysis_MixedModels, Me.Menu_Analysis_NonDetects, Me.Menu_Analysis_Nonparametrics, Me.Menu_Analysis_OperRes, Me.Menu_Analysis_Proportions, Me.Menu_Analysis_RefIntervals, Me.Menu_Analysis_ROC, Me.Menu_Analysis_Survey, Me.Menu_Analysis_Survival, Me.Menu_Analysis_TimeSeries, Me.Menu_Analysis_TTest, Me.Menu_Analysis_TwoWayTables, Me.Menu_Analysis_FindProc, Me.ToolStripMenuItem26, Me.P_282_ClustHeapMap, Me.Menu_Analysis_MetaAnal, Me.menuAnalysisMethodComp, Me.menuAnalysisMixedModels, Me.Menu_Analysis_Multivariate, Me.menuAnalysisNonDetects, Me.menuAnalysisNonparametrics, Me.Menu_Analysis_Reliability, Me.menuAnalysisROC, Me.menuAnalysisSurvey, Me.Menu_Analysis_CurveFitting, Me.Menu_Analysis_DescriptiveStats, Me.Menu_Analysis_DOE, Me.menuAnalysisDiagnosticTests, Me.menuAnalysisDistFit, Me.Menu_Analysis_Forecasting, Me.menuAnalysisItemAnalysis, Me.Menu_Analysis_QC, Me.menuAnalysisRefIntervals, Me.Menu_Analysis_Regression})
        Me.Menu_Analysis.Name = "Menu_Analysis"
        Me.Menu_Analysis.Text = "Analysis"
        '
        'Menu_Analysis_ANOVA
        '
        Me.Menu_Analysis_ANOVA.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_005_ANOVA1W_1, Me.P_301_BoxCox1Way, Me.ToolStripMenuItem66, Me.P_430_ANCOVA2G_1, Me.P_429_ANCOVA1W_1, Me.ToolStripSeparator155, Me.P_001_ANOVA, Me.Glm, Me.P_427_GLMFF, Me.P_108_RMANOVA, Me.ToolStripSeparator2, Me.P_004_MANOVA_2, Me.ToolStripSeparator11, Me.Doe2Ld, Me.P_262_NonDetects_1, Me.ToolStripSeparator22, Me.Auc})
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
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'P_004_MANOVA_2
        '
        Me.P_004_MANOVA_2.Name = "P_004_MANOVA_2"
        Me.P_004_MANOVA_2.Text = "MANOVA"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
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
        Me.Menu_Analysis_Correlation.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_374_Corr1f, Me.P_303_PtBiserialCorr9, Me.P_302_BoxCoxLinReg1, Me.P_049_ItemAn1d, Me.P_307_BlandAltman81, Me.P_121_LinsCCC, Me.P_398_CircCorr1a, Me.P_394_FracPolyReg, Me.P_306_MicMent1, Me.P_397_DSSL2, Me.P_424_ClustMeans_3, Me.P_300_BoxCox_1, Me.P_311_OutlierTest, Me.P_331_NormalityTests})
        Me.Menu_Analysis_Correlation.Name = "Menu_Analysis_Correlation"
        Me.Menu_Analysis_Correlation.Text = "Correlation"
        '
        'P_374_Corr1f
        '
        Me.P_374_Corr1f.Name = "P_374_Corr1f"
        Me.P_374_Corr1f.Text = "Corr1f"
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
        'Menu_Analysis_DiagnosticTests
        '
        Me.Menu_Analysis_DiagnosticTests.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_172_BinDiagSingle1a, Me.P_175_BinDiagClus1a, Me.P_173_BinDiag2Sam1a, Me.P_174_BinDiagPair1a, Me.P_377_ROC_One1b, Me.P_379_TwoROCpaired1b, Me.P_378_TwoROCIndGrp1b, Me.P_182_ROC1c})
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
        'P_377_ROC_One1b
        '
        Me.P_377_ROC_One1b.Name = "P_377_ROC_One1b"
        Me.P_377_ROC_One1b.Text = "ROC One1b"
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
        'P_182_ROC1c
        '
        Me.P_182_ROC1c.Name = "P_182_ROC1c"
        Me.P_182_ROC1c.Text = "ROC1c"
        '
        'Menu_Analysis_DistFit
        '
        Me.Menu_Analysis_DistFit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_101_BetaFit1c, Me.P_102_DistFit1f, Me.P_100_GammaFit1d, Me.P_311_GrubbsTest1a, Me.P_331_NormTest, Me.P_340_PPNorm, Me.P_341_PPWei, Me.P_345_PPCS, Me.P_343_PPEx, Me.P_344_PPGam, Me.P_346_PPHalfNorm, Me.P_347_PPLN, Me.P_342_PPUni, Me.P_348_PPComp, Me.P_318_PReg, Me.P_334_RunsAnalysis_1})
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
        'P_348_PPComp
        '
        Me.P_348_PPComp.Name = "P_348_PPComp"
        Me.P_348_PPComp.Text = "PP Comp"
        '
        'P_318_PReg
        '
        Me.P_318_PReg.Name = "P_318_PReg"
        Me.P_318_PReg.Text = "P Reg"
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
        Me.Menu_Analysis_MixedModels.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_288_MixModGen, Me.P_201_MixModNoRM, Me.P_202_MixModRM, Me.P_203_MixModRC_1, Me.ToolStripSeparator112, Me.ToolStripMenuItem22, Me.ToolStripMenuItem23, Me.P_003_LogLin1b, Me.ToolStripMenuItem21})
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
        'ToolStripSeparator112
        '
        Me.ToolStripSeparator112.Name = "ToolStripSeparator112"
        '
        'ToolStripMenuItem22
        '
        Me.ToolStripMenuItem22.Name = "ToolStripMenuItem22"
        '
        'ToolStripMenuItem23
        '
        Me.ToolStripMenuItem23.Name = "ToolStripMenuItem23"
        '
        'P_003_LogLin1b
        '
        Me.P_003_LogLin1b.Name = "P_003_LogLin1b"
        Me.P_003_LogLin1b.Text = "Log Lin1b"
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
        Me.Menu_Analysis_Nonparametrics.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_005_OneWay23, Me.P_147_CumInc_2, Me.ToolStripSeparator132, Me.P_005_OneWay2, Me.P_005_OneWay4, Me.ToolStripSeparator133, Me.ToolStripSeparator44, Me.P_150_KapMeier_5})
        Me.Menu_Analysis_Nonparametrics.Name = "Menu_Analysis_Nonparametrics"
        Me.Menu_Analysis_Nonparametrics.Text = "Nonparametrics"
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
        Me.Menu_Analysis_Nonparametrics_McNemar.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_339_McNemar_2, Me.P_164_CrossTabs1d, Me.P_305_CochransQ_3, Me.ToolStripSeparator37, Me.ToolStripSeparator16})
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
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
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
        Me.Menu_Analysis_OperRes.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_361_LP, Me.P_084_LinProg, Me.P_362_MILP, Me.P_363_QP, Me.ToolStripSeparator66, Me.P_365_Assign, Me.P_368_MF, Me.P_369_MCCF, Me.P_366_MST, Me.P_367_SR, Me.P_364_Transport, Me.P_380_Transship})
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
        'ToolStripSeparator66
        '
        Me.ToolStripSeparator66.Name = "ToolStripSeparator66"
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
        Me.Menu_Analysis_Proportions_Mult.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_164_CrossTab_2, Me.P_166_FreqTables_2, Me.ToolStripMenuItem34, Me.P_305_CochransQ_1, Me.P_321_XbarRChart2, Me.P_322_XbarSChart2, Me.P_323_XbarChart2, Me.P_324_RChart2, Me.P_325_sChart2, Me.P_326_CUSUMChart2, Me.P_328_EWMAChart2, Me.P_327_MoveAveChart2, Me.P_329_IndMoveRangeChart2, Me.P_352_PChart2, Me.P_353_NPChart2, Me.P_354_CChart2, Me.P_355_UChart2, Me.P_334_RunsAnalysis_2, Me.P_330_Capability2, Me.P_333_LagPlot_4, Me.P_375_AccSamp1a, Me.P_376_AccptSamOCC1a})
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
        'P_329_IndMoveRangeChart2
        '
        Me.P_329_IndMoveRangeChart2.Name = "P_329_IndMoveRangeChart2"
        Me.P_329_IndMoveRangeChart2.Text = "Ind Move Range Chart2"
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
        'Menu_Analysis_RefIntervals
        '
        Me.Menu_Analysis_RefIntervals.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_399_RefInt1a, Me.P_356_RefIntOneX1a, Me.P_396_PassBabMedReg, Me.P_186_TolInt1d, Me.P_302_BoxCoxLReg1, Me.P_396_PasBabReg21, Me.P_382_BasMultReg1, Me.P_158_RobReg1, Me.P_373_MultRegApp1, Me.P_286_MultRegSC1c, Me.P_430_ANCOVA2G_2, Me.P_429_ANCOVA1W_2, Me.P_427_GLMFF2, Me.ToolStripSeparator71, Me.P_156_MR20131})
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
        'P_396_PassBabMedReg
        '
        Me.P_396_PassBabMedReg.Name = "P_396_PassBabMedReg"
        Me.P_396_PassBabMedReg.Text = "Pass Bab Med Reg"
        '
        'P_186_TolInt1d
        '
        Me.P_186_TolInt1d.Name = "P_186_TolInt1d"
        Me.P_186_TolInt1d.Text = "Tol Int1d"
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
        'P_382_BasMultReg1
        '
        Me.P_382_BasMultReg1.Name = "P_382_BasMultReg1"
        Me.P_382_BasMultReg1.Text = "Bas Mult Reg1"
        '
        'P_158_RobReg1
        '
        Me.P_158_RobReg1.Name = "P_158_RobReg1"
        Me.P_158_RobReg1.Text = "Rob Reg1"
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
        Me.Menu_Analysis_Regression_Subset.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_159_SubSel, Me.ToolStripMenuItem32, Me.P_381_CLR0, Me.P_384_GeoReg0, Me.P_383_NegBinReg0})
        Me.Menu_Analysis_Regression_Subset.Name = "Menu_Analysis_Regression_Subset"
        Me.Menu_Analysis_Regression_Subset.Text = "Subset"
        '
        'P_159_SubSel
        '
        Me.P_159_SubSel.Name = "P_159_SubSel"
        Me.P_159_SubSel.Text = "Sub Sel"
        '
        'ToolStripMenuItem32
        '
        Me.ToolStripMenuItem32.Name = "ToolStripMenuItem32"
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
        Me.Menu_Analysis_Regression_TimeSeries.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_318_HarmReg1, Me.ToolStripSeparator96, Me.P_385_TSLS1b, Me.ToolStripSeparator88, Me.ToolStripSeparator140, Me.P_421_CoxRegNI_4, Me.P_422_CoxRegSup_4, Me.P_423_CoxRegEq_4, Me.ToolStripSeparator89, Me.ToolStripSeparator90, Me.ToolStripSeparator91, Me.ToolStripSeparator128, Me.P_426_ClustRates_5, Me.P_139_SurvParmConvTool1d})
        Me.Menu_Analysis_Regression_TimeSeries.Name = "Menu_Analysis_Regression_TimeSeries"
        Me.Menu_Analysis_Regression_TimeSeries.Text = "Time Series"
        '
        'P_318_HarmReg1
        '
        Me.P_318_HarmReg1.Name = "P_318_HarmReg1"
        Me.P_318_HarmReg1.Text = "Harm Reg1"
        '
        'ToolStripSeparator96
        '
        Me.ToolStripSeparator96.Name = "ToolStripSeparator96"
        '
        'P_385_TSLS1b
        '
        Me.P_385_TSLS1b.Name = "P_385_TSLS1b"
        Me.P_385_TSLS1b.Text = "TSLS1b"
        '
        'ToolStripSeparator88
        '
        Me.ToolStripSeparator88.Name = "ToolStripSeparator88"
        '
        'ToolStripSeparator140
        '
        Me.ToolStripSeparator140.Name = "ToolStripSeparator140"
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
        'ToolStripSeparator89
        '
        Me.ToolStripSeparator89.Name = "ToolStripSeparator89"
        '
        'ToolStripSeparator90
        '
        Me.ToolStripSeparator90.Name = "ToolStripSeparator90"
        '
        'ToolStripSeparator91
        '
        Me.ToolStripSeparator91.Name = "ToolStripSeparator91"
        '
        'ToolStripSeparator128
        '
        Me.ToolStripSeparator128.Name = "ToolStripSeparator128"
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
        Me.Menu_Analysis_ROC.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_377_ROC_One1a, Me.ToolStripSeparator106, Me.P_379_TwoROCpaired, Me.P_378_TwoROCIndGrp, Me.ToolStripSeparator95, Me.P_182_ROC1b, Me.ToolStripMenuItem30})
        Me.Menu_Analysis_ROC.Name = "Menu_Analysis_ROC"
        Me.Menu_Analysis_ROC.Text = "ROC"
        '
        'P_377_ROC_One1a
        '
        Me.P_377_ROC_One1a.Name = "P_377_ROC_One1a"
        Me.P_377_ROC_One1a.Text = "ROC One1a"
        '
        'ToolStripSeparator106
        '
        Me.ToolStripSeparator106.Name = "ToolStripSeparator106"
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
        'ToolStripSeparator95
        '
        Me.ToolStripSeparator95.Name = "ToolStripSeparator95"
        '
        'P_182_ROC1b
        '
        Me.P_182_ROC1b.Name = "P_182_ROC1b"
        Me.P_182_ROC1b.Text = "ROC1b"
        '
        'ToolStripMenuItem30
        '
        Me.ToolStripMenuItem30.Name = "ToolStripMenuItem30"
        '
        'Menu_Analysis_Survey
        '
        Me.Menu_Analysis_Survey.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_164_ConTables1a, Me.P_166_FreqTables1g, Me.P_305_CochransQ1g, Me.ToolStripSeparator119, Me.P_393_SummaryTables1f, Me.P_397_SumLists123, Me.ToolStripSeparator159, Me.P_424_ClustMeans_4, Me.P_425_ClustProps_4, Me.P_426_ClustRates_4, Me.ToolStripSeparator120, Me.P_003_LogLin1f, Me.ToolStripSeparator121, Me.P_049_ItemAnal1f, Me.ToolStripSeparator102, Me.P_023_Screen1b, Me.ToolStripSeparator122, Me.P_165_DescTablesRetired})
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
        'ToolStripSeparator119
        '
        Me.ToolStripSeparator119.Name = "ToolStripSeparator119"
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
        'ToolStripSeparator159
        '
        Me.ToolStripSeparator159.Name = "ToolStripSeparator159"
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
        Me.Menu_Analysis_TTest.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Analysis_TTest_One, Me.Menu_Analysis_TTest_Paired, Me.Menu_Analysis_TTest_Two, Me.Menu_Analysis_TTest_Crossover, Me.Menu_Analysis_TTest_Multivariate})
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
        Me.Menu_Analysis_TTest_Paired.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_021_TTestPaired_1, Me.ToolStripSeparator134, Me.P_313_PairedTNI, Me.P_410_PairedTSup, Me.P_312_PairedTEq})
        Me.Menu_Analysis_TTest_Paired.Name = "Menu_Analysis_TTest_Paired"
        Me.Menu_Analysis_TTest_Paired.Text = "Paired"
        '
        'P_021_TTestPaired_1
        '
        Me.P_021_TTestPaired_1.Name = "P_021_TTestPaired_1"
        Me.P_021_TTestPaired_1.Text = "T Test Paired"
        '
        'ToolStripSeparator134
        '
        Me.ToolStripSeparator134.Name = "ToolStripSeparator134"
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
        Me.Menu_Analysis_TTest_Two.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_012_TTest2_1, Me.P_016_TTest2MSD, Me.ToolStripSeparator39, Me.P_316_TTest2NI, Me.P_414_TTest2NI, Me.P_317_TTestEQ, Me.ToolStripSeparator135, Me.P_400_TTest2GS_1, Me.ToolStripSeparator136, Me.P_430_ANCOVA2G_3, Me.P_301_BoxCox1Way_2, Me.ToolStripSeparator40})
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
        'ToolStripSeparator39
        '
        Me.ToolStripSeparator39.Name = "ToolStripSeparator39"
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
        'ToolStripSeparator135
        '
        Me.ToolStripSeparator135.Name = "ToolStripSeparator135"
        '
        'P_400_TTest2GS_1
        '
        Me.P_400_TTest2GS_1.Name = "P_400_TTest2GS_1"
        Me.P_400_TTest2GS_1.Text = "T Test2 GS"
        '
        'ToolStripSeparator136
        '
        Me.ToolStripSeparator136.Name = "ToolStripSeparator136"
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
        'ToolStripSeparator40
        '
        Me.ToolStripSeparator40.Name = "ToolStripSeparator40"
        '
        'Menu_Analysis_TTest_Crossover
        '
        Me.Menu_Analysis_TTest_Crossover.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_145_CrossOver, Me.ToolStripMenuItem90, Me.P_415_CrossOverNI, Me.P_416_CrossOverSup, Me.P_417_CrossOverEq, Me.ToolStripSeparator36})
        Me.Menu_Analysis_TTest_Crossover.Name = "Menu_Analysis_TTest_Crossover"
        Me.Menu_Analysis_TTest_Crossover.Text = "Crossover"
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
        'ToolStripSeparator36
        '
        Me.ToolStripSeparator36.Name = "ToolStripSeparator36"
        '
        'Menu_Analysis_TTest_Multivariate
        '
        Me.Menu_Analysis_TTest_Multivariate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_155_Hotell1_2, Me.P_154_Hotell2_2, Me.ToolStripSeparator137, Me.MethodComparisonToolStripMenuItem, Me.P_307_BlandAltman82, Me.ToolStripMenuItem20, Me.DoE2ldMenu})
        Me.Menu_Analysis_TTest_Multivariate.Name = "Menu_Analysis_TTest_Multivariate"
        Me.Menu_Analysis_TTest_Multivariate.Text = "Multivariate"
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
        'ToolStripMenuItem20
        '
        Me.ToolStripMenuItem20.Name = "ToolStripMenuItem20"
        '
        'DoE2ldMenu
        '
        Me.DoE2ldMenu.Name = "P_027_DoE2ldMenu"
        Me.DoE2ldMenu.Text = "Do E2ld Menu"
        '
        'Menu_Analysis_TwoWayTables
        '
        Me.Menu_Analysis_TwoWayTables.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_164_CrossTabs1b, Me.P_166_FreqTables_3, Me.ToolStripSeparator93, Me.P_305_CochQ1d, Me.P_003_LogLin1e, Me.P_070_ManHan1b, Me.ToolStripMenuItem79})
        Me.Menu_Analysis_TwoWayTables.Name = "Menu_Analysis_TwoWayTables"
        Me.Menu_Analysis_TwoWayTables.Text = "Two Way Tables"
        '
        'P_164_CrossTabs1b
        '
        Me.P_164_CrossTabs1b.Name = "P_164_CrossTabs1b"
        Me.P_164_CrossTabs1b.Text = "Cross Tabs1b"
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
        'ToolStripMenuItem79
        '
        Me.ToolStripMenuItem79.Name = "ToolStripMenuItem79"
        '
        'Menu_Analysis_FindProc
        '
        Me.Menu_Analysis_FindProc.Name = "Menu_Analysis_FindProc"
        Me.Menu_Analysis_FindProc.Text = "Find Proc"
        '
        'ToolStripMenuItem26
        '
        Me.ToolStripMenuItem26.Name = "ToolStripMenuItem26"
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
        Me.Menu_Graphics_HeatMaps.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_282_ClustHeapMap_3, Me.ToolStripMenuItem96, Me.P_092_3DSurfacePlot_3, Me.P_075_ContourPlot3, Me.ToolStripSeparator50})
        Me.Menu_Graphics_HeatMaps.Name = "Menu_Graphics_HeatMaps"
        Me.Menu_Graphics_HeatMaps.Text = "Heat Maps"
        '
        'P_282_ClustHeapMap_3
        '
        Me.P_282_ClustHeapMap_3.Name = "P_282_ClustHeapMap_3"
        Me.P_282_ClustHeapMap_3.Text = "Clust Heap Map"
        '
        'ToolStripMenuItem96
        '
        Me.ToolStripMenuItem96.Name = "ToolStripMenuItem96"
        '
        'P_092_3DSurfacePlot_3
        '
        Me.P_092_3DSurfacePlot_3.Name = "P_092_3DSurfacePlot_3"
        Me.P_092_3DSurfacePlot_3.Text = "3 D Surface Plot"
        '
        'P_075_ContourPlot3
        '
        Me.P_075_ContourPlot3.Name = "P_075_ContourPlot3"
        Me.P_075_ContourPlot3.Text = "Contour Plot3"
        '
        'ToolStripSeparator50
        '
        Me.ToolStripSeparator50.Name = "ToolStripSeparator50"
        '
        'menuViewPrevPage
        '
        Me.menuViewPrevPage.Name = "menuViewPrevPage"
        Me.menuViewPrevPage.Text = "Prev Page"
        '
        'menuViewNextPage
        '
        Me.menuViewNextPage.Name = "menuViewNextPage"
        Me.menuViewNextPage.Text = "Next Page"
        '
        'toolStripSeparator5
        '
        Me.toolStripSeparator5.Name = "toolStripSeparator5"
        '
        'menuViewNavPane
        '
        Me.menuViewNavPane.Name = "menuViewNavPane"
        Me.menuViewNavPane.Text = "Nav Pane"
        '
        'menuEditInsertBreak
        '
        Me.menuEditInsertBreak.Name = "menuEditInsertBreak"
        Me.menuEditInsertBreak.Text = "Insert Break"
        '
        'contextMenuTreeViewGotoLocation
        '
        Me.contextMenuTreeViewGotoLocation.Name = "contextMenuTreeViewGotoLocation"
        Me.contextMenuTreeViewGotoLocation.Text = "context Menu Tree View Goto Location"
        '
        'contextMenuTreeViewCopySection
        '
        Me.contextMenuTreeViewCopySection.Name = "contextMenuTreeViewCopySection"
        Me.contextMenuTreeViewCopySection.Text = "context Menu Tree View Copy Section"
        '
        'contextMenuTreeViewDeleteSection
        '
        Me.contextMenuTreeViewDeleteSection.Name = "contextMenuTreeViewDeleteSection"
        Me.contextMenuTreeViewDeleteSection.Text = "context Menu Tree View Delete Section"
        '
        'contextMenuTreeViewCutSection
        '
        Me.contextMenuTreeViewCutSection.Name = "contextMenuTreeViewCutSection"
        Me.contextMenuTreeViewCutSection.Text = "context Menu Tree View Cut Section"
        '
        'menuFileOpen
        '
        Me.menuFileOpen.Name = "menuFileOpen"
        Me.menuFileOpen.Text = "Open"
        '
        'menuViewToolBar
        '
        Me.menuViewToolBar.Name = "menuViewToolBar"
        Me.menuViewToolBar.Text = "Tool Bar"
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        '
        'menuViewMaintain
        '
        Me.menuViewMaintain.Name = "menuViewMaintain"
        Me.menuViewMaintain.Text = "Maintain"
        '
        'menuViewFitToWidth
        '
        Me.menuViewFitToWidth.Name = "menuViewFitToWidth"
        Me.menuViewFitToWidth.Text = "Fit To Width"
        '
        'FileMenu
        '
        Me.FileMenu.Name = "FileMenu"
        Me.FileMenu.Text = "File Menu"
        '
        'FileSeparator
        '
        Me.FileSeparator.Name = "FileSeparator"
        '
        'ExitSeparator
        '
        Me.ExitSeparator.Name = "ExitSeparator"
        '
        'EditMenu
        '
        Me.EditMenu.Name = "EditMenu"
        Me.EditMenu.Text = "Edit Menu"
        '
        'EditSeparator
        '
        Me.EditSeparator.Name = "EditSeparator"
        '
        'SearchSeparator
        '
        Me.SearchSeparator.Name = "SearchSeparator"
        '
        'ReplaceSeparator
        '
        Me.ReplaceSeparator.Name = "ReplaceSeparator"
        '
        'HelpMenu
        '
        Me.HelpMenu.Name = "HelpMenu"
        Me.HelpMenu.Text = "Help Menu"
        '
        'ContactSeparator
        '
        Me.ContactSeparator.Name = "ContactSeparator"
        '
        'CheckSeparator
        '
        Me.CheckSeparator.Name = "CheckSeparator"
        '
        'ViewMenu
        '
        Me.ViewMenu.Name = "ViewMenu"
        Me.ViewMenu.Text = "View Menu"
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
        'toolStripSeparator47
        '
        Me.toolStripSeparator47.Name = "toolStripSeparator47"
        '
        'toolStripMenuItem3
        '
        Me.toolStripMenuItem3.Name = "toolStripMenuItem3"
        Me.toolStripMenuItem3.Text = "tool Strip3"
        '
        'menuHelpVideosOutputWindow
        '
        Me.menuHelpVideosOutputWindow.Name = "menuHelpVideosOutputWindow"
        Me.menuHelpVideosOutputWindow.Text = "Videos Output Window"
        '
        'menuHelpVideosGettingStarted
        '
        Me.menuHelpVideosGettingStarted.Name = "menuHelpVideosGettingStarted"
        Me.menuHelpVideosGettingStarted.Text = "Videos Getting Started"
        '
        'toolStripSeparator49
        '
        Me.toolStripSeparator49.Name = "toolStripSeparator49"
        '
        'menuHelpVideosAllVideos
        '
        Me.menuHelpVideosAllVideos.Name = "menuHelpVideosAllVideos"
        Me.menuHelpVideosAllVideos.Text = "Videos All Videos"
        '
        'menuHelpGettingStartedWindow
        '
        Me.menuHelpGettingStartedWindow.Name = "menuHelpGettingStartedWindow"
        Me.menuHelpGettingStartedWindow.Text = "Getting Started Window"
        '
        'Menu_Graphics
        '
        Me.Menu_Graphics.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Graphics_BarCharts, Me.Menu_Graphics_BoxPlots, Me.Menu_Graphics_Circular, Me.Menu_Graphics_Contour, Me.Menu_Graphics_CurveFitting, Me.Menu_Graphics_DensityPlots, Me.Menu_Graphics_DotPlots, Me.Menu_Graphics_ErrorBarCharts, Me.Menu_Graphics_ForestPlots, Me.Menu_Graphics_Histograms, Me.Menu_Graphics_LinePlots, Me.Menu_Graphics_PercentilePlots, Me.Menu_Graphics_ProbabilityPlots, Me.Menu_Graphics_QCCharts, Me.Menu_Graphics_ROC, Me.Menu_Graphics_ScatterPlots, Me.Menu_Graphics_StemLeaf, Me.Menu_Graphics_SurfacePlots, Me.Menu_Graphics_TimeSeries, Me.Menu_Graphics_3DPlots, Me.Menu_Graphics_FindProc, Me.Menu_Graphics_Dendrograms, Me.Menu_Graphics_HeatMaps, Me.menuGraphicsBarCharts, Me.menuGraphicsBoxPlots, Me.menuGraphicsCircular, Me.menuGraphicsContour, Me.menuGraphicsCurveFitting, Me.menuGraphicsDensityPlots, Me.menuGraphicsDotPlots, Me.menuGraphicsErrorBarCharts, Me.Menu_Graphics_Forecasting, Me.menuGraphicsROC, Me.menuGraphicsScatterPlots, Me.menuGraphicsStemLeaf, Me.menuGraphicsSurfacePlots, Me.menuGraphicsTimeSeries, Me.menuGraphics3DPlots, Me.menuGraphicsFindProc})
        Me.Menu_Graphics.Name = "Menu_Graphics"
        Me.Menu_Graphics.Text = "Graphics"
        '
        'menuGraphicsBarCharts
        '
        Me.menuGraphicsBarCharts.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_087_BarChart, Me.P_109_BarChart2, Me.toolStripMenuItem33, Me.P_309_3DBarChart, Me.P_310_3DBarChart2, Me.toolStripSeparator38, Me.P_063_ParetoCharts_3, Me.p307BlandAltman7})
        Me.menuGraphicsBarCharts.Name = "menuGraphicsBarCharts"
        Me.menuGraphicsBarCharts.Text = "Bar Charts"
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
        'toolStripMenuItem33
        '
        Me.toolStripMenuItem33.Name = "toolStripMenuItem33"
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
        'toolStripSeparator38
        '
        Me.toolStripSeparator38.Name = "toolStripSeparator38"
        '
        'P_063_ParetoCharts_3
        '
        Me.P_063_ParetoCharts_3.Name = "P_063_ParetoCharts_3"
        Me.P_063_ParetoCharts_3.Text = "Pareto Charts"
        '
        'p307BlandAltman7
        '
        Me.p307BlandAltman7.Name = "P_307_BlandAltman7"
        Me.p307BlandAltman7.Text = "Bland Altman7"
        '
        'menuGraphicsBoxPlots
        '
        Me.menuGraphicsBoxPlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_074_BoxPlot, Me.p110BoxPlot2, Me.toolStripMenuItem38, Me.p116CombPlot1, Me.p117CombPlot2_1, Me.toolStripMenuItem40})
        Me.menuGraphicsBoxPlots.Name = "menuGraphicsBoxPlots"
        Me.menuGraphicsBoxPlots.Text = "Box Plots"
        '
        'P_074_BoxPlot
        '
        Me.P_074_BoxPlot.Name = "P_074_BoxPlot"
        Me.P_074_BoxPlot.Text = "Box Plot"
        '
        'p110BoxPlot2
        '
        Me.p110BoxPlot2.Name = "P_110_BoxPlot2"
        Me.p110BoxPlot2.Text = "Box Plot2"
        '
        'toolStripMenuItem38
        '
        Me.toolStripMenuItem38.Name = "toolStripMenuItem38"
        '
        'p116CombPlot1
        '
        Me.p116CombPlot1.Name = "P_116_CombPlot1"
        Me.p116CombPlot1.Text = "Comb Plot1"
        '
        'p117CombPlot2_1
        '
        Me.p117CombPlot2_1.Name = "P_117_CombPlot2_1"
        Me.p117CombPlot2_1.Text = "Comb Plot2 1"
        '
        'toolStripMenuItem40
        '
        Me.toolStripMenuItem40.Name = "toolStripMenuItem40"
        '
        'menuGraphicsCircular
        '
        Me.menuGraphicsCircular.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p261Circular2, Me.p261Circular3, Me.toolStripMenuItem69, Me.P_089_PieChart_2})
        Me.menuGraphicsCircular.Name = "menuGraphicsCircular"
        Me.menuGraphicsCircular.Text = "Circular"
        '
        'p261Circular2
        '
        Me.p261Circular2.Name = "P_261_Circular2"
        Me.p261Circular2.Text = "Circular2"
        '
        'p261Circular3
        '
        Me.p261Circular3.Name = "P_261_Circular3"
        Me.p261Circular3.Text = "Circular3"
        '
        'toolStripMenuItem69
        '
        Me.toolStripMenuItem69.Name = "toolStripMenuItem69"
        '
        'P_089_PieChart_2
        '
        Me.P_089_PieChart_2.Name = "P_089_PieChart_2"
        Me.P_089_PieChart_2.Text = "Pie Chart"
        '
        'menuGraphicsContour
        '
        Me.menuGraphicsContour.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_075_ContourPlot, Me.toolStripMenuItem24, Me.p092SurfacePlot1b, Me.p028RSReg1b})
        Me.menuGraphicsContour.Name = "menuGraphicsContour"
        Me.menuGraphicsContour.Text = "Contour"
        '
        'P_075_ContourPlot
        '
        Me.P_075_ContourPlot.Name = "P_075_ContourPlot"
        Me.P_075_ContourPlot.Text = "Contour Plot"
        '
        'toolStripMenuItem24
        '
        Me.toolStripMenuItem24.Name = "toolStripMenuItem24"
        '
        'p092SurfacePlot1b
        '
        Me.p092SurfacePlot1b.Name = "P_092_SurfacePlot1b"
        Me.p092SurfacePlot1b.Text = "Surface Plot1b"
        '
        'p028RSReg1b
        '
        Me.p028RSReg1b.Name = "P_028_RSReg1b"
        Me.p028RSReg1b.Text = "RS Reg1b"
        '
        'menuGraphicsCurveFitting
        '
        Me.menuGraphicsCurveFitting.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_177_CurveFitGen_2, Me.p306MicMent2, Me.toolStripSeparator30, Me.P_019_ScatPlotMatCF_2, Me.toolStripMenuItem27, Me.P_011_FunctionPlot_1, Me.toolStripMenuItem42})
        Me.menuGraphicsCurveFitting.Name = "menuGraphicsCurveFitting"
        Me.menuGraphicsCurveFitting.Text = "Curve Fitting"
        '
        'P_177_CurveFitGen_2
        '
        Me.P_177_CurveFitGen_2.Name = "P_177_CurveFitGen_2"
        Me.P_177_CurveFitGen_2.Text = "Curve Fit Gen"
        '
        'p306MicMent2
        '
        Me.p306MicMent2.Name = "P_306_MicMent2"
        Me.p306MicMent2.Text = "Mic Ment2"
        '
        'toolStripSeparator30
        '
        Me.toolStripSeparator30.Name = "toolStripSeparator30"
        '
        'P_019_ScatPlotMatCF_2
        '
        Me.P_019_ScatPlotMatCF_2.Name = "P_019_ScatPlotMatCF_2"
        Me.P_019_ScatPlotMatCF_2.Text = "Scat Plot Mat CF"
        '
        'toolStripMenuItem27
        '
        Me.toolStripMenuItem27.Name = "toolStripMenuItem27"
        '
        'P_011_FunctionPlot_1
        '
        Me.P_011_FunctionPlot_1.Name = "P_011_FunctionPlot_1"
        Me.P_011_FunctionPlot_1.Text = "Function Plot"
        '
        'toolStripMenuItem42
        '
        Me.toolStripMenuItem42.Name = "toolStripMenuItem42"
        '
        'menuGraphicsDensityPlots
        '
        Me.menuGraphicsDensityPlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_082_DensityPlot, Me.P_114_DensityPlot2, Me.toolStripMenuItem41, Me.p050IRA1b})
        Me.menuGraphicsDensityPlots.Name = "menuGraphicsDensityPlots"
        Me.menuGraphicsDensityPlots.Text = "Density Plots"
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
        'toolStripMenuItem41
        '
        Me.toolStripMenuItem41.Name = "toolStripMenuItem41"
        '
        'p050IRA1b
        '
        Me.p050IRA1b.Name = "P_050_IRA1b"
        Me.p050IRA1b.Text = "IRA1b"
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
        'menuAnalysisMethodComp
        '
        Me.menuAnalysisMethodComp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p307BlandAlt1a, Me.p308DemReg1b, Me.p395PasBabReg1b, Me.p121LinsCCC1b, Me.p311Grubbs1b, Me.p331NormTest1b})
        Me.menuAnalysisMethodComp.Name = "menuAnalysisMethodComp"
        Me.menuAnalysisMethodComp.Text = "Method Comp"
        '
        'p307BlandAlt1a
        '
        Me.p307BlandAlt1a.Name = "P_307_BlandAlt1a"
        Me.p307BlandAlt1a.Text = "Bland Alt1a"
        '
        'p308DemReg1b
        '
        Me.p308DemReg1b.Name = "P_308_DemReg1b"
        Me.p308DemReg1b.Text = "Dem Reg1b"
        '
        'p395PasBabReg1b
        '
        Me.p395PasBabReg1b.Name = "P_395_PasBabReg1b"
        Me.p395PasBabReg1b.Text = "Pas Bab Reg1b"
        '
        'p121LinsCCC1b
        '
        Me.p121LinsCCC1b.Name = "P_121_LinsCCC1b"
        Me.p121LinsCCC1b.Text = "Lins CCC1b"
        '
        'p311Grubbs1b
        '
        Me.p311Grubbs1b.Name = "P_311_Grubbs1b"
        Me.p311Grubbs1b.Text = "Grubbs1b"
        '
        'p331NormTest1b
        '
        Me.p331NormTest1b.Name = "P_331_NormTest1b"
        Me.p331NormTest1b.Text = "Norm Test1b"
        '
        'menuAnalysisMixedModels
        '
        Me.menuAnalysisMixedModels.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p288MixModGen, Me.p201MixModNoRM, Me.p202MixModRM, Me.p203MixModRC1})
        Me.menuAnalysisMixedModels.Name = "menuAnalysisMixedModels"
        Me.menuAnalysisMixedModels.Text = "Mixed Models"
        '
        'p288MixModGen
        '
        Me.p288MixModGen.Name = "P_288_MixModGen"
        Me.p288MixModGen.Text = "Mix Mod Gen"
        '
        'p201MixModNoRM
        '
        Me.p201MixModNoRM.Name = "P_201_MixModNoRM"
        Me.p201MixModNoRM.Text = "Mix Mod No RM"
        '
        'p202MixModRM
        '
        Me.p202MixModRM.Name = "P_202_MixModRM"
        Me.p202MixModRM.Text = "Mix Mod RM"
        '
        'p203MixModRC1
        '
        Me.p203MixModRC1.Name = "P_203_MixModRC1"
        Me.p203MixModRC1.Text = "Mix Mod RC1"
        '
        'Menu_Analysis_Multivariate
        '
        Me.Menu_Analysis_Multivariate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_048_Factor, Me.PcaMenuItem, Me.P_044_CanCorr_1, Me.EstimatedCovarianceMenuItem, Me.P_046_Discrim_1, Me.P_155_Hotell1_1, Me.P_154_Hotell2_1, Me.P_004_MANOVA_1, Me.CorrespondenceMenuItem, Me.p003LogLin1b, Me.MdsMenuItem})
        Me.Menu_Analysis_Multivariate.Name = "Menu_Analysis_Multivariate"
        Me.Menu_Analysis_Multivariate.Text = "Multivariate"
        '
        'P_048_Factor
        '
        Me.P_048_Factor.Name = "P_048_Factor"
        Me.P_048_Factor.Text = "Factor"
        '
        'PcaMenuItem
        '
        Me.PcaMenuItem.Name = "P_053_PcaMenuItem"
        Me.PcaMenuItem.Text = "Pca"
        '
        'P_044_CanCorr_1
        '
        Me.P_044_CanCorr_1.Name = "P_044_CanCorr_1"
        Me.P_044_CanCorr_1.Text = "Can Corr"
        '
        'EstimatedCovarianceMenuItem
        '
        Me.EstimatedCovarianceMenuItem.Name = "P_047_EstimatedCovarianceMenuItem"
        Me.EstimatedCovarianceMenuItem.Text = "Estimated Covariance"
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
        'CorrespondenceMenuItem
        '
        Me.CorrespondenceMenuItem.Name = "P_045_CorrespondenceMenuItem"
        Me.CorrespondenceMenuItem.Text = "Correspondence"
        '
        'p003LogLin1b
        '
        Me.p003LogLin1b.Name = "P_003_LogLin1b"
        Me.p003LogLin1b.Text = "Log Lin1b"
        '
        'MdsMenuItem
        '
        Me.MdsMenuItem.Name = "P_052_MdsMenuItem"
        Me.MdsMenuItem.Text = "Mds"
        '
        'menuAnalysisNonDetects
        '
        Me.menuAnalysisNonDetects.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p262NDAnova1e, Me.p263NDReg1b})
        Me.menuAnalysisNonDetects.Name = "menuAnalysisNonDetects"
        Me.menuAnalysisNonDetects.Text = "Non Detects"
        '
        'p262NDAnova1e
        '
        Me.p262NDAnova1e.Name = "P_262_NDAnova1e"
        Me.p262NDAnova1e.Text = "ND Anova1e"
        '
        'p263NDReg1b
        '
        Me.p263NDReg1b.Name = "P_263_NDReg1b"
        Me.p263NDReg1b.Text = "ND Reg1b"
        '
        'menuAnalysisNonparametrics
        '
        Me.menuAnalysisNonparametrics.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Analysis_Nonparametrics_KTau, Me.Menu_Analysis_Nonparametrics_KS, Me.Menu_Analysis_Nonparametrics_MWU, Me.Menu_Analysis_Nonparametrics_McNemar, Me.Menu_Analysis_Nonparametrics_Rand, Me.Menu_Analysis_Nonparametrics_ROC, Me.Menu_Analysis_Nonparametrics_Sign, Me.Menu_Analysis_Nonparametrics_Spearman, Me.Menu_Analysis_Nonparametrics_Wilcoxon, Me.P_305_CochransQ_2, Me.p005OneWay23, Me.p147CumInc2, Me.p005OneWay2, Me.p005OneWay4, Me.P_001_ANOVA2, Me.p150KapMeier5, Me.menuAnalysisNonparametricsKTau, Me.menuAnalysisNonparametricsKS, Me.menuAnalysisNonparametricsMWU, Me.menuAnalysisNonparametricsMcNemar, Me.menuAnalysisNonparametricsRand, Me.menuAnalysisNonparametricsROC, Me.menuAnalysisNonparametricsSign, Me.menuAnalysisNonparametricsSpearman})
        Me.menuAnalysisNonparametrics.Name = "menuAnalysisNonparametrics"
        Me.menuAnalysisNonparametrics.Text = "Nonparametrics"
        '
        'P_305_CochransQ_2
        '
        Me.P_305_CochransQ_2.Name = "P_305_CochransQ_2"
        Me.P_305_CochransQ_2.Text = "Cochrans Q"
        '
        'p005OneWay23
        '
        Me.p005OneWay23.Name = "P_005_OneWay23"
        Me.p005OneWay23.Text = "One Way23"
        '
        'p147CumInc2
        '
        Me.p147CumInc2.Name = "P_147_CumInc2"
        Me.p147CumInc2.Text = "Cum Inc2"
        '
        'p005OneWay2
        '
        Me.p005OneWay2.Name = "P_005_OneWay2"
        Me.p005OneWay2.Text = "One Way2"
        '
        'p005OneWay4
        '
        Me.p005OneWay4.Name = "P_005_OneWay4"
        Me.p005OneWay4.Text = "One Way4"
        '
        'P_001_ANOVA2
        '
        Me.P_001_ANOVA2.Name = "P_001_ANOVA2"
        Me.P_001_ANOVA2.Text = "ANOVA2"
        '
        'p150KapMeier5
        '
        Me.p150KapMeier5.Name = "P_150_KapMeier5"
        Me.p150KapMeier5.Text = "Kap Meier5"
        '
        'menuAnalysisNonparametricsKTau
        '
        Me.menuAnalysisNonparametricsKTau.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p374Corr1h, Me.p164CrossTabs1c})
        Me.menuAnalysisNonparametricsKTau.Name = "menuAnalysisNonparametricsKTau"
        Me.menuAnalysisNonparametricsKTau.Text = "K Tau"
        '
        'p374Corr1h
        '
        Me.p374Corr1h.Name = "P_374_Corr1h"
        Me.p374Corr1h.Text = "Corr1h"
        '
        'p164CrossTabs1c
        '
        Me.p164CrossTabs1c.Name = "P_164_CrossTabs1c"
        Me.p164CrossTabs1c.Text = "Cross Tabs1c"
        '
        'menuAnalysisNonparametricsKS
        '
        Me.menuAnalysisNonparametricsKS.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p012TTest23, Me.p116CombPlot2, Me.p117CombPlot2_2})
        Me.menuAnalysisNonparametricsKS.Name = "menuAnalysisNonparametricsKS"
        Me.menuAnalysisNonparametricsKS.Text = "KS"
        '
        'p012TTest23
        '
        Me.p012TTest23.Name = "P_012_TTest23"
        Me.p012TTest23.Text = "T Test23"
        '
        'p116CombPlot2
        '
        Me.p116CombPlot2.Name = "P_116_CombPlot2"
        Me.p116CombPlot2.Text = "Comb Plot2"
        '
        'p117CombPlot2_2
        '
        Me.p117CombPlot2_2.Name = "P_117_CombPlot2_2"
        Me.p117CombPlot2_2.Text = "Comb Plot2 2"
        '
        'menuGraphicsDotPlots
        '
        Me.menuGraphicsDotPlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_076_DotPlot, Me.p112DotPlot2, Me.toolStripSeparator17, Me.p116CombPlot3, Me.p117CombPlot2_3, Me.toolStripSeparator29})
        Me.menuGraphicsDotPlots.Name = "menuGraphicsDotPlots"
        Me.menuGraphicsDotPlots.Text = "Dot Plots"
        '
        'P_076_DotPlot
        '
        Me.P_076_DotPlot.Name = "P_076_DotPlot"
        Me.P_076_DotPlot.Text = "Dot Plot"
        '
        'p112DotPlot2
        '
        Me.p112DotPlot2.Name = "P_112_DotPlot2"
        Me.p112DotPlot2.Text = "Dot Plot2"
        '
        'toolStripSeparator17
        '
        Me.toolStripSeparator17.Name = "toolStripSeparator17"
        '
        'p116CombPlot3
        '
        Me.p116CombPlot3.Name = "P_116_CombPlot3"
        Me.p116CombPlot3.Text = "Comb Plot3"
        '
        'p117CombPlot2_3
        '
        Me.p117CombPlot2_3.Name = "P_117_CombPlot2_3"
        Me.p117CombPlot2_3.Text = "Comb Plot2 3"
        '
        'toolStripSeparator29
        '
        Me.toolStripSeparator29.Name = "toolStripSeparator29"
        '
        'menuGraphicsErrorBarCharts
        '
        Me.menuGraphicsErrorBarCharts.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_088_ErrorBarCharts, Me.p111ErrorBarCharts2, Me.toolStripSeparator28, Me.P_391_ErrorBarChartsSum, Me.p392ErrorBarCharts2Sum, Me.toolStripSeparator18, Me.p387ScatPlotError2, Me.p388ScatPlotErrorSummary2, Me.toolStripSeparator68, Me.p116CombPlot4, Me.p117CombPlot2_4, Me.toolStripSeparator21})
        Me.menuGraphicsErrorBarCharts.Name = "menuGraphicsErrorBarCharts"
        Me.menuGraphicsErrorBarCharts.Text = "Error Bar Charts"
        '
        'P_088_ErrorBarCharts
        '
        Me.P_088_ErrorBarCharts.Name = "P_088_ErrorBarCharts"
        Me.P_088_ErrorBarCharts.Text = "Error Bar Charts"
        '
        'p111ErrorBarCharts2
        '
        Me.p111ErrorBarCharts2.Name = "P_111_ErrorBarCharts2"
        Me.p111ErrorBarCharts2.Text = "Error Bar Charts2"
        '
        'toolStripSeparator28
        '
        Me.toolStripSeparator28.Name = "toolStripSeparator28"
        '
        'P_391_ErrorBarChartsSum
        '
        Me.P_391_ErrorBarChartsSum.Name = "P_391_ErrorBarChartsSum"
        Me.P_391_ErrorBarChartsSum.Text = "Error Bar Charts Sum"
        '
        'p392ErrorBarCharts2Sum
        '
        Me.p392ErrorBarCharts2Sum.Name = "P_392_ErrorBarCharts2Sum"
        Me.p392ErrorBarCharts2Sum.Text = "Error Bar Charts2 Sum"
        '
        'toolStripSeparator18
        '
        Me.toolStripSeparator18.Name = "toolStripSeparator18"
        '
        'p387ScatPlotError2
        '
        Me.p387ScatPlotError2.Name = "P_387_ScatPlotError2"
        Me.p387ScatPlotError2.Text = "Scat Plot Error2"
        '
        'p388ScatPlotErrorSummary2
        '
        Me.p388ScatPlotErrorSummary2.Name = "P_388_ScatPlotErrorSummary2"
        Me.p388ScatPlotErrorSummary2.Text = "Scat Plot Error Summary2"
        '
        'toolStripSeparator68
        '
        Me.toolStripSeparator68.Name = "toolStripSeparator68"
        '
        'p116CombPlot4
        '
        Me.p116CombPlot4.Name = "P_116_CombPlot4"
        Me.p116CombPlot4.Text = "Comb Plot4"
        '
        'p117CombPlot2_4
        '
        Me.p117CombPlot2_4.Name = "P_117_CombPlot2_4"
        Me.p117CombPlot2_4.Text = "Comb Plot2 4"
        '
        'toolStripSeparator21
        '
        Me.toolStripSeparator21.Name = "toolStripSeparator21"
        '
        'Menu_Graphics_Forecasting
        '
        Me.Menu_Graphics_Forecasting.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Graphics_Forecasting_Autocorr, Me.Menu_Graphics_Forecasting_Crosscorr, Me.Menu_Graphics_Forecasting_Data, Me.Menu_Graphics_Forecasting_Decomp, Me.Menu_Graphics_Forecasting_Forecast, Me.Menu_Graphics_Forecasting_PartialAutocorr, Me.Menu_Graphics_Forecasting_Periodograms, Me.Menu_Graphics_Forecasting_Runs, Me.Menu_Graphics_Forecasting_SerialCorrelation, Me.Menu_Graphics_Forecasting_Spectrum, Me.menuGraphicsForecastingAutocorr, Me.menuGraphicsForecastingCrosscorr, Me.menuGraphicsForecastingData, Me.menuGraphicsForecastingDecomp, Me.menuGraphicsForecastingForecast, Me.menuGraphicsForecastingPartialAutocorr, Me.menuGraphicsForecastingPeriodograms, Me.menuGraphicsForecastingRuns, Me.menuGraphicsForecastingSerialCorrelation})
        Me.Menu_Graphics_Forecasting.Name = "Menu_Graphics_Forecasting"
        Me.Menu_Graphics_Forecasting.Text = "Forecasting"
        '
        'menuGraphicsForecastingAutocorr
        '
        Me.menuGraphicsForecastingAutocorr.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_035_AutoCorr_2, Me.toolStripSeparator19, Me.P_034_ARIMA_2, Me.P_036_AutoARMA_2, Me.P_043_TSARMA_2})
        Me.menuGraphicsForecastingAutocorr.Name = "menuGraphicsForecastingAutocorr"
        Me.menuGraphicsForecastingAutocorr.Text = "Autocorr"
        '
        'P_035_AutoCorr_2
        '
        Me.P_035_AutoCorr_2.Name = "P_035_AutoCorr_2"
        Me.P_035_AutoCorr_2.Text = "Auto Corr"
        '
        'toolStripSeparator19
        '
        Me.toolStripSeparator19.Name = "toolStripSeparator19"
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
        'menuGraphicsForecastingCrosscorr
        '
        Me.menuGraphicsForecastingCrosscorr.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_037_CrossCorr_2})
        Me.menuGraphicsForecastingCrosscorr.Name = "menuGraphicsForecastingCrosscorr"
        Me.menuGraphicsForecastingCrosscorr.Text = "Crosscorr"
        '
        'P_037_CrossCorr_2
        '
        Me.P_037_CrossCorr_2.Name = "P_037_CrossCorr_2"
        Me.P_037_CrossCorr_2.Text = "Cross Corr"
        '
        'menuGraphicsForecastingData
        '
        Me.menuGraphicsForecastingData.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_035_AutoCorr_4, Me.P_037_CrossCorr_3, Me.P_042_TSSA_3, Me.p043TSARMA3})
        Me.menuGraphicsForecastingData.Name = "menuGraphicsForecastingData"
        Me.menuGraphicsForecastingData.Text = "Data"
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
        'p043TSARMA3
        '
        Me.p043TSARMA3.Name = "P_043_TSARMA3"
        Me.p043TSARMA3.Text = "TSARMA3"
        '
        'menuGraphicsForecastingDecomp
        '
        Me.menuGraphicsForecastingDecomp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_038_TSDecomp_3})
        Me.menuGraphicsForecastingDecomp.Name = "menuGraphicsForecastingDecomp"
        Me.menuGraphicsForecastingDecomp.Text = "Decomp"
        '
        'P_038_TSDecomp_3
        '
        Me.P_038_TSDecomp_3.Name = "P_038_TSDecomp_3"
        Me.P_038_TSDecomp_3.Text = "TS Decomp"
        '
        'menuGraphicsForecastingForecast
        '
        Me.menuGraphicsForecastingForecast.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p034ARIMA3, Me.P_036_AutoARMA_3, Me.P_038_TSDecomp_2, Me.P_039_TSESH_2, Me.P_040_TSEST_2, Me.P_041_TSESTS_2, Me.p333LagPlot2})
        Me.menuGraphicsForecastingForecast.Name = "menuGraphicsForecastingForecast"
        Me.menuGraphicsForecastingForecast.Text = "Forecast"
        '
        'p034ARIMA3
        '
        Me.p034ARIMA3.Name = "P_034_ARIMA3"
        Me.p034ARIMA3.Text = "ARIMA3"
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
        'p333LagPlot2
        '
        Me.p333LagPlot2.Name = "P_333_LagPlot2"
        Me.p333LagPlot2.Text = "Lag Plot2"
        '
        'menuGraphicsForecastingPartialAutocorr
        '
        Me.menuGraphicsForecastingPartialAutocorr.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_035_AutoCorr_3})
        Me.menuGraphicsForecastingPartialAutocorr.Name = "menuGraphicsForecastingPartialAutocorr"
        Me.menuGraphicsForecastingPartialAutocorr.Text = "Partial Autocorr"
        '
        'P_035_AutoCorr_3
        '
        Me.P_035_AutoCorr_3.Name = "P_035_AutoCorr_3"
        Me.P_035_AutoCorr_3.Text = "Auto Corr"
        '
        'menuGraphicsForecastingPeriodograms
        '
        Me.menuGraphicsForecastingPeriodograms.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_042_TSSA_4})
        Me.menuGraphicsForecastingPeriodograms.Name = "menuGraphicsForecastingPeriodograms"
        Me.menuGraphicsForecastingPeriodograms.Text = "Periodograms"
        '
        'P_042_TSSA_4
        '
        Me.P_042_TSSA_4.Name = "P_042_TSSA_4"
        Me.P_042_TSSA_4.Text = "TSSA"
        '
        'menuGraphicsForecastingRuns
        '
        Me.menuGraphicsForecastingRuns.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p334RunsAnalysis3})
        Me.menuGraphicsForecastingRuns.Name = "menuGraphicsForecastingRuns"
        Me.menuGraphicsForecastingRuns.Text = "Runs"
        '
        'p334RunsAnalysis3
        '
        Me.p334RunsAnalysis3.Name = "P_334_RunsAnalysis3"
        Me.p334RunsAnalysis3.Text = "Runs Analysis3"
        '
        'menuGraphicsForecastingSerialCorrelation
        '
        Me.menuGraphicsForecastingSerialCorrelation.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_153_LinReg1c, Me.toolStripMenuItem86, Me.p157MultReg1c, Me.p382BasMultReg1e, Me.p286MultRegSC1e, Me.p158RobReg1c, Me.p024DescStat1b, Me.p331NormalityTests2, Me.p186TolInt1b2, Me.p005ANOVA1W2, Me.p150KapMeier5b})
        Me.menuGraphicsForecastingSerialCorrelation.Name = "menuGraphicsForecastingSerialCorrelation"
        Me.menuGraphicsForecastingSerialCorrelation.Text = "Serial Correlation"
        '
        'P_153_LinReg1c
        '
        Me.P_153_LinReg1c.Name = "P_153_LinReg1c"
        Me.P_153_LinReg1c.Text = "Lin Reg1c"
        '
        'toolStripMenuItem86
        '
        Me.toolStripMenuItem86.Name = "toolStripMenuItem86"
        '
        'p157MultReg1c
        '
        Me.p157MultReg1c.Name = "P_157_MultReg1c"
        Me.p157MultReg1c.Text = "Mult Reg1c"
        '
        'p382BasMultReg1e
        '
        Me.p382BasMultReg1e.Name = "P_382_BasMultReg1e"
        Me.p382BasMultReg1e.Text = "Bas Mult Reg1e"
        '
        'p286MultRegSC1e
        '
        Me.p286MultRegSC1e.Name = "P_286_MultRegSC1e"
        Me.p286MultRegSC1e.Text = "Mult Reg SC1e"
        '
        'p158RobReg1c
        '
        Me.p158RobReg1c.Name = "P_158_RobReg1c"
        Me.p158RobReg1c.Text = "Rob Reg1c"
        '
        'p024DescStat1b
        '
        Me.p024DescStat1b.Name = "P_024_DescStat1b"
        Me.p024DescStat1b.Text = "Desc Stat1b"
        '
        'p331NormalityTests2
        '
        Me.p331NormalityTests2.Name = "P_331_NormalityTests2"
        Me.p331NormalityTests2.Text = "Normality Tests2"
        '
        'p186TolInt1b2
        '
        Me.p186TolInt1b2.Name = "P_186_TolInt1b2"
        Me.p186TolInt1b2.Text = "Tol Int1b2"
        '
        'p005ANOVA1W2
        '
        Me.p005ANOVA1W2.Name = "P_005_ANOVA1W2"
        Me.p005ANOVA1W2.Text = "ANOVA1 W2"
        '
        'p150KapMeier5b
        '
        Me.p150KapMeier5b.Name = "P_150_KapMeier5b"
        Me.p150KapMeier5b.Text = "Kap Meier5b"
        '
        'menuAnalysisNonparametricsMWU
        '
        Me.menuAnalysisNonparametricsMWU.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p012TTest22, Me.p316TTest2NI2, Me.p414TTest2NI2, Me.p317TTestEQ2, Me.P_145_CrossOver_2, Me.p415CrossOverNI2, Me.p416CrossOverSup2, Me.p417CrossOverEq2})
        Me.menuAnalysisNonparametricsMWU.Name = "menuAnalysisNonparametricsMWU"
        Me.menuAnalysisNonparametricsMWU.Text = "MWU"
        '
        'p012TTest22
        '
        Me.p012TTest22.Name = "P_012_TTest22"
        Me.p012TTest22.Text = "T Test22"
        '
        'p316TTest2NI2
        '
        Me.p316TTest2NI2.Name = "P_316_TTest2NI2"
        Me.p316TTest2NI2.Text = "T Test2 NI2"
        '
        'p414TTest2NI2
        '
        Me.p414TTest2NI2.Name = "P_414_TTest2NI2"
        Me.p414TTest2NI2.Text = "T Test2 NI2"
        '
        'p317TTestEQ2
        '
        Me.p317TTestEQ2.Name = "P_317_TTestEQ2"
        Me.p317TTestEQ2.Text = "T Test EQ2"
        '
        'P_145_CrossOver_2
        '
        Me.P_145_CrossOver_2.Name = "P_145_CrossOver_2"
        Me.P_145_CrossOver_2.Text = "Cross Over"
        '
        'p415CrossOverNI2
        '
        Me.p415CrossOverNI2.Name = "P_415_CrossOverNI2"
        Me.p415CrossOverNI2.Text = "Cross Over NI2"
        '
        'p416CrossOverSup2
        '
        Me.p416CrossOverSup2.Name = "P_416_CrossOverSup2"
        Me.p416CrossOverSup2.Text = "Cross Over Sup2"
        '
        'p417CrossOverEq2
        '
        Me.p417CrossOverEq2.Name = "P_417_CrossOverEq2"
        Me.p417CrossOverEq2.Text = "Cross Over Eq2"
        '
        'menuAnalysisNonparametricsMcNemar
        '
        Me.menuAnalysisNonparametricsMcNemar.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p339McNemar2, Me.p164CrossTabs1d, Me.p305CochransQ3, Me.P_262_NonDetects_2})
        Me.menuAnalysisNonparametricsMcNemar.Name = "menuAnalysisNonparametricsMcNemar"
        Me.menuAnalysisNonparametricsMcNemar.Text = "Mc Nemar"
        '
        'p339McNemar2
        '
        Me.p339McNemar2.Name = "P_339_McNemar2"
        Me.p339McNemar2.Text = "Mc Nemar2"
        '
        'p164CrossTabs1d
        '
        Me.p164CrossTabs1d.Name = "P_164_CrossTabs1d"
        Me.p164CrossTabs1d.Text = "Cross Tabs1d"
        '
        'p305CochransQ3
        '
        Me.p305CochransQ3.Name = "P_305_CochransQ3"
        Me.p305CochransQ3.Text = "Cochrans Q3"
        '
        'P_262_NonDetects_2
        '
        Me.P_262_NonDetects_2.Name = "P_262_NonDetects_2"
        Me.P_262_NonDetects_2.Text = "Non Detects"
        '
        'menuAnalysisNonparametricsRand
        '
        Me.menuAnalysisNonparametricsRand.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p051_1STTest123, Me.p021PrdTTest123, Me.p012_2STtest123, Me.p153LinReg123, Me.p177CFGen12, Me.p306MicMen122, Me.p155Hotel1s123, Me.p154Hotel2123, Me.p150KapMir123})
        Me.menuAnalysisNonparametricsRand.Name = "menuAnalysisNonparametricsRand"
        Me.menuAnalysisNonparametricsRand.Text = "Rand"
        '
        'p051_1STTest123
        '
        Me.p051_1STTest123.Name = "P_051_1STTest123"
        Me.p051_1STTest123.Text = "1 ST Test123"
        '
        'p021PrdTTest123
        '
        Me.p021PrdTTest123.Name = "P_021_PrdTTest123"
        Me.p021PrdTTest123.Text = "Prd T Test123"
        '
        'p012_2STtest123
        '
        Me.p012_2STtest123.Name = "P_012_2STtest123"
        Me.p012_2STtest123.Text = "2 S Ttest123"
        '
        'p153LinReg123
        '
        Me.p153LinReg123.Name = "P_153_LinReg123"
        Me.p153LinReg123.Text = "Lin Reg123"
        '
        'p177CFGen12
        '
        Me.p177CFGen12.Name = "P_177_CFGen12"
        Me.p177CFGen12.Text = "CF Gen12"
        '
        'p306MicMen122
        '
        Me.p306MicMen122.Name = "P_306_MicMen122"
        Me.p306MicMen122.Text = "Mic Men122"
        '
        'p155Hotel1s123
        '
        Me.p155Hotel1s123.Name = "P_155_Hotel1s123"
        Me.p155Hotel1s123.Text = "Hotel1s123"
        '
        'p154Hotel2123
        '
        Me.p154Hotel2123.Name = "P_154_Hotel2123"
        Me.p154Hotel2123.Text = "Hotel2123"
        '
        'p150KapMir123
        '
        Me.p150KapMir123.Name = "P_150_KapMir123"
        Me.p150KapMir123.Text = "Kap Mir123"
        '
        'menuAnalysisNonparametricsROC
        '
        Me.menuAnalysisNonparametricsROC.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p377ROCOne1d, Me.p379TwoROCPaired2b, Me.p378TwoROCIndGrp2b, Me.p334RunsAnalysis5})
        Me.menuAnalysisNonparametricsROC.Name = "menuAnalysisNonparametricsROC"
        Me.menuAnalysisNonparametricsROC.Text = "ROC"
        '
        'p377ROCOne1d
        '
        Me.p377ROCOne1d.Name = "P_377_ROCOne1d"
        Me.p377ROCOne1d.Text = "ROC One1d"
        '
        'p379TwoROCPaired2b
        '
        Me.p379TwoROCPaired2b.Name = "P_379_TwoROCPaired2b"
        Me.p379TwoROCPaired2b.Text = "Two ROC Paired2b"
        '
        'p378TwoROCIndGrp2b
        '
        Me.p378TwoROCIndGrp2b.Name = "P_378_TwoROCIndGrp2b"
        Me.p378TwoROCIndGrp2b.Text = "Two ROC Ind Grp2b"
        '
        'p334RunsAnalysis5
        '
        Me.p334RunsAnalysis5.Name = "P_334_RunsAnalysis5"
        Me.p334RunsAnalysis5.Text = "Runs Analysis5"
        '
        'menuAnalysisNonparametricsSign
        '
        Me.menuAnalysisNonparametricsSign.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p051TTest23, Me.p021PairTest23})
        Me.menuAnalysisNonparametricsSign.Name = "menuAnalysisNonparametricsSign"
        Me.menuAnalysisNonparametricsSign.Text = "Sign"
        '
        'p051TTest23
        '
        Me.p051TTest23.Name = "P_051_TTest23"
        Me.p051TTest23.Text = "T Test23"
        '
        'p021PairTest23
        '
        Me.p021PairTest23.Name = "P_021_PairTest23"
        Me.p021PairTest23.Text = "Pair Test23"
        '
        'menuAnalysisNonparametricsSpearman
        '
        Me.menuAnalysisNonparametricsSpearman.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p374Corr1g, Me.p056CorrMat2, Me.p153LinReg3, Me.toolStripMenuItem81, Me.p326CUSUMChart1, Me.p327MoveAveChart1, Me.p328EWMAChart1, Me.toolStripMenuItem82, Me.p329IndMoveRangeChart1, Me.P_187_LevJenChart_2, Me.toolStripMenuItem83, Me.p352PChart1, Me.p353NPChart1, Me.p354CChart1, Me.p355UChart1, Me.ToolStripMenuItem84Separator, Me.p330Capability1, Me.p333LagPlot3, Me.P_063_ParetoCharts_2, Me.p334RunsAnalysis4})
        Me.menuAnalysisNonparametricsSpearman.Name = "menuAnalysisNonparametricsSpearman"
        Me.menuAnalysisNonparametricsSpearman.Text = "Spearman"
        '
        'p374Corr1g
        '
        Me.p374Corr1g.Name = "P_374_Corr1g"
        Me.p374Corr1g.Text = "Corr1g"
        '
        'p056CorrMat2
        '
        Me.p056CorrMat2.Name = "P_056_CorrMat2"
        Me.p056CorrMat2.Text = "Corr Mat2"
        '
        'p153LinReg3
        '
        Me.p153LinReg3.Name = "P_153_LinReg3"
        Me.p153LinReg3.Text = "Lin Reg3"
        '
        'toolStripMenuItem81
        '
        Me.toolStripMenuItem81.Name = "toolStripMenuItem81"
        '
        'p326CUSUMChart1
        '
        Me.p326CUSUMChart1.Name = "P_326_CUSUMChart1"
        Me.p326CUSUMChart1.Text = "CUSUM Chart1"
        '
        'p327MoveAveChart1
        '
        Me.p327MoveAveChart1.Name = "P_327_MoveAveChart1"
        Me.p327MoveAveChart1.Text = "Move Ave Chart1"
        '
        'p328EWMAChart1
        '
        Me.p328EWMAChart1.Name = "P_328_EWMAChart1"
        Me.p328EWMAChart1.Text = "EWMA Chart1"
        '
        'toolStripMenuItem82
        '
        Me.toolStripMenuItem82.Name = "toolStripMenuItem82"
        '
        'p329IndMoveRangeChart1
        '
        Me.p329IndMoveRangeChart1.Name = "P_329_IndMoveRangeChart1"
        Me.p329IndMoveRangeChart1.Text = "Ind Move Range Chart1"
        '
        'P_187_LevJenChart_2
        '
        Me.P_187_LevJenChart_2.Name = "P_187_LevJenChart_2"
        Me.P_187_LevJenChart_2.Text = "Lev Jen Chart"
        '
        'toolStripMenuItem83
        '
        Me.toolStripMenuItem83.Name = "toolStripMenuItem83"
        '
        'p352PChart1
        '
        Me.p352PChart1.Name = "P_352_PChart1"
        Me.p352PChart1.Text = "P Chart1"
        '
        'p353NPChart1
        '
        Me.p353NPChart1.Name = "P_353_NPChart1"
        Me.p353NPChart1.Text = "NP Chart1"
        '
        'p354CChart1
        '
        Me.p354CChart1.Name = "P_354_CChart1"
        Me.p354CChart1.Text = "C Chart1"
        '
        'p355UChart1
        '
        Me.p355UChart1.Name = "P_355_UChart1"
        Me.p355UChart1.Text = "U Chart1"
        '
        'ToolStripMenuItem84Separator
        '
        Me.ToolStripMenuItem84Separator.Name = "ToolStripMenuItem84Separator"
        '
        'p330Capability1
        '
        Me.p330Capability1.Name = "P_330_Capability1"
        Me.p330Capability1.Text = "Capability1"
        '
        'p333LagPlot3
        '
        Me.p333LagPlot3.Name = "P_333_LagPlot3"
        Me.p333LagPlot3.Text = "Lag Plot3"
        '
        'P_063_ParetoCharts_2
        '
        Me.P_063_ParetoCharts_2.Name = "P_063_ParetoCharts_2"
        Me.P_063_ParetoCharts_2.Text = "Pareto Charts"
        '
        'p334RunsAnalysis4
        '
        Me.p334RunsAnalysis4.Name = "P_334_RunsAnalysis4"
        Me.p334RunsAnalysis4.Text = "Runs Analysis4"
        '
        'menuGraphicsROC
        '
        Me.menuGraphicsROC.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p377ROCOne1c, Me.toolStripSeparator25, Me.p379TwoROCPaired2, Me.p378TwoROCIndGrp2, Me.toolStripSeparator130, Me.p182ROCCurve2, Me.toolStripMenuItem48})
        Me.menuGraphicsROC.Name = "menuGraphicsROC"
        Me.menuGraphicsROC.Text = "ROC"
        '
        'p377ROCOne1c
        '
        Me.p377ROCOne1c.Name = "P_377_ROCOne1c"
        Me.p377ROCOne1c.Text = "ROC One1c"
        '
        'toolStripSeparator25
        '
        Me.toolStripSeparator25.Name = "toolStripSeparator25"
        '
        'p379TwoROCPaired2
        '
        Me.p379TwoROCPaired2.Name = "P_379_TwoROCPaired2"
        Me.p379TwoROCPaired2.Text = "Two ROC Paired2"
        '
        'p378TwoROCIndGrp2
        '
        Me.p378TwoROCIndGrp2.Name = "P_378_TwoROCIndGrp2"
        Me.p378TwoROCIndGrp2.Text = "Two ROC Ind Grp2"
        '
        'toolStripSeparator130
        '
        Me.toolStripSeparator130.Name = "toolStripSeparator130"
        '
        'p182ROCCurve2
        '
        Me.p182ROCCurve2.Name = "P_182_ROCCurve2"
        Me.p182ROCCurve2.Text = "ROC Curve2"
        '
        'toolStripMenuItem48
        '
        Me.toolStripMenuItem48.Name = "toolStripMenuItem48"
        '
        'menuGraphicsScatterPlots
        '
        Me.menuGraphicsScatterPlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_081_ScatPlot, Me.p091ScatPlot3D1, Me.toolStripMenuItem54, Me.p387ScatPlotError1, Me.p388ScatPlotErrorSummary1, Me.toolStripMenuItem44, Me.p107ScatPlotMat, Me.p019ScatPlotMatCF3, Me.toolStripSeparator67, Me.P_333_LagPlot_1})
        Me.menuGraphicsScatterPlots.Name = "menuGraphicsScatterPlots"
        Me.menuGraphicsScatterPlots.Text = "Scatter Plots"
        '
        'P_081_ScatPlot
        '
        Me.P_081_ScatPlot.Name = "P_081_ScatPlot"
        Me.P_081_ScatPlot.Text = "Scat Plot"
        '
        'p091ScatPlot3D1
        '
        Me.p091ScatPlot3D1.Name = "P_091_ScatPlot3D1"
        Me.p091ScatPlot3D1.Text = "Scat Plot3 D1"
        '
        'toolStripMenuItem54
        '
        Me.toolStripMenuItem54.Name = "toolStripMenuItem54"
        '
        'p387ScatPlotError1
        '
        Me.p387ScatPlotError1.Name = "P_387_ScatPlotError1"
        Me.p387ScatPlotError1.Text = "Scat Plot Error1"
        '
        'p388ScatPlotErrorSummary1
        '
        Me.p388ScatPlotErrorSummary1.Name = "P_388_ScatPlotErrorSummary1"
        Me.p388ScatPlotErrorSummary1.Text = "Scat Plot Error Summary1"
        '
        'toolStripMenuItem44
        '
        Me.toolStripMenuItem44.Name = "toolStripMenuItem44"
        '
        'p107ScatPlotMat
        '
        Me.p107ScatPlotMat.Name = "P_107_ScatPlotMat"
        Me.p107ScatPlotMat.Text = "Scat Plot Mat"
        '
        'p019ScatPlotMatCF3
        '
        Me.p019ScatPlotMatCF3.Name = "P_019_ScatPlotMatCF3"
        Me.p019ScatPlotMatCF3.Text = "Scat Plot Mat CF3"
        '
        'toolStripSeparator67
        '
        Me.toolStripSeparator67.Name = "toolStripSeparator67"
        '
        'P_333_LagPlot_1
        '
        Me.P_333_LagPlot_1.Name = "P_333_LagPlot_1"
        Me.P_333_LagPlot_1.Text = "Lag Plot"
        '
        'menuGraphicsStemLeaf
        '
        Me.menuGraphicsStemLeaf.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p319StemLeaf0, Me.p320StemLeafBB3})
        Me.menuGraphicsStemLeaf.Name = "menuGraphicsStemLeaf"
        Me.menuGraphicsStemLeaf.Text = "Stem Leaf"
        '
        'p319StemLeaf0
        '
        Me.p319StemLeaf0.Name = "P_319_StemLeaf0"
        Me.p319StemLeaf0.Text = "Stem Leaf0"
        '
        'p320StemLeafBB3
        '
        Me.p320StemLeafBB3.Name = "P_320_StemLeafBB3"
        Me.p320StemLeafBB3.Text = "Stem Leaf BB3"
        '
        'menuGraphicsSurfacePlots
        '
        Me.menuGraphicsSurfacePlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p092SurfacePlot2, Me.toolStripMenuItem15, Me.p075ContourPlot2, Me.p028RSReg1c, Me.toolStripSeparator23})
        Me.menuGraphicsSurfacePlots.Name = "menuGraphicsSurfacePlots"
        Me.menuGraphicsSurfacePlots.Text = "Surface Plots"
        '
        'p092SurfacePlot2
        '
        Me.p092SurfacePlot2.Name = "P_092_SurfacePlot2"
        Me.p092SurfacePlot2.Text = "Surface Plot2"
        '
        'toolStripMenuItem15
        '
        Me.toolStripMenuItem15.Name = "toolStripMenuItem15"
        '
        'p075ContourPlot2
        '
        Me.p075ContourPlot2.Name = "P_075_ContourPlot2"
        Me.p075ContourPlot2.Text = "Contour Plot2"
        '
        'p028RSReg1c
        '
        Me.p028RSReg1c.Name = "P_028_RSReg1c"
        Me.p028RSReg1c.Text = "RS Reg1c"
        '
        'toolStripSeparator23
        '
        Me.toolStripSeparator23.Name = "toolStripSeparator23"
        '
        'menuGraphicsTimeSeries
        '
        Me.menuGraphicsTimeSeries.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Graphics_TimeSeries_Autocorr, Me.Menu_Graphics_TimeSeries_Crosscorr2, Me.Menu_Graphics_TimeSeries_Data, Me.Menu_Graphics_TimeSeries_Decomp, Me.Menu_Graphics_TimeSeries_Forecast, Me.Menu_Graphics_TimeSeries_PartialAutocorr, Me.Menu_Graphics_TimeSeries_Periodograms, Me.Menu_Graphics_TimeSeries_Runs, Me.Menu_Graphics_TimeSeries_SerialCorrelation, Me.Menu_Graphics_TimeSeries_Spectrum, Me.menuGraphicsTimeSeriesAutocorr, Me.menuGraphicsTimeSeriesCrosscorr2, Me.menuGraphicsTimeSeriesData, Me.menuGraphicsTimeSeriesDecomp, Me.menuGraphicsTimeSeriesForecast, Me.menuGraphicsTimeSeriesPartialAutocorr, Me.menuGraphicsTimeSeriesPeriodograms, Me.menuGraphicsTimeSeriesRuns, Me.menuGraphicsTimeSeriesSerialCorrelation, Me.menuGraphicsTimeSeriesSpectrum})
        Me.menuGraphicsTimeSeries.Name = "menuGraphicsTimeSeries"
        Me.menuGraphicsTimeSeries.Text = "Time Series"
        '
        'menuGraphicsTimeSeriesAutocorr
        '
        Me.menuGraphicsTimeSeriesAutocorr.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_035_AutoCorr_2b, Me.toolStripSeparator48, Me.P_034_ARIMA_2b, Me.P_036_AutoARMA_2b, Me.P_043_TSARMA_2b})
        Me.menuGraphicsTimeSeriesAutocorr.Name = "menuGraphicsTimeSeriesAutocorr"
        Me.menuGraphicsTimeSeriesAutocorr.Text = "Autocorr"
        '
        'P_035_AutoCorr_2b
        '
        Me.P_035_AutoCorr_2b.Name = "P_035_AutoCorr_2b"
        Me.P_035_AutoCorr_2b.Text = "Auto Corr"
        '
        'toolStripSeparator48
        '
        Me.toolStripSeparator48.Name = "toolStripSeparator48"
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
        'menuGraphicsTimeSeriesCrosscorr2
        '
        Me.menuGraphicsTimeSeriesCrosscorr2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_037_CrossCorr_2b, Me.p083Probit1c})
        Me.menuGraphicsTimeSeriesCrosscorr2.Name = "menuGraphicsTimeSeriesCrosscorr2"
        Me.menuGraphicsTimeSeriesCrosscorr2.Text = "Crosscorr2"
        '
        'P_037_CrossCorr_2b
        '
        Me.P_037_CrossCorr_2b.Name = "P_037_CrossCorr_2b"
        Me.P_037_CrossCorr_2b.Text = "Cross Corr"
        '
        'p083Probit1c
        '
        Me.p083Probit1c.Name = "P_083_Probit1c"
        Me.p083Probit1c.Text = "Probit1c"
        '
        'menuAnalysisRegressionSubset
        '
        Me.menuAnalysisRegressionSubset.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_054_APReg, Me.P_061_SWReg, Me.p159SubSel, Me.P_058_VarSel, Me.p381CLR0, Me.P_162_CoxReg_3, Me.P_046_Discrim_3, Me.p384GeoReg0, Me.P_390_LogReg_2, Me.p383NegBinReg0, Me.P_160_PoiReg_2})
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
        'p159SubSel
        '
        Me.p159SubSel.Name = "P_159_SubSel"
        Me.p159SubSel.Text = "Sub Sel"
        '
        'P_058_VarSel
        '
        Me.P_058_VarSel.Name = "P_058_VarSel"
        Me.P_058_VarSel.Text = "Var Sel"
        '
        'p381CLR0
        '
        Me.p381CLR0.Name = "P_381_CLR0"
        Me.p381CLR0.Text = "CLR0"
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
        'p384GeoReg0
        '
        Me.p384GeoReg0.Name = "P_384_GeoReg0"
        Me.p384GeoReg0.Text = "Geo Reg0"
        '
        'P_390_LogReg_2
        '
        Me.P_390_LogReg_2.Name = "P_390_LogReg_2"
        Me.P_390_LogReg_2.Text = "Log Reg"
        '
        'p383NegBinReg0
        '
        Me.p383NegBinReg0.Name = "P_383_NegBinReg0"
        Me.p383NegBinReg0.Text = "Neg Bin Reg0"
        '
        'P_160_PoiReg_2
        '
        Me.P_160_PoiReg_2.Name = "P_160_PoiReg_2"
        Me.P_160_PoiReg_2.Text = "Poi Reg"
        '
        'menuAnalysisRegressionTimeSeries
        '
        Me.menuAnalysisRegressionTimeSeries.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_286_MultRegSC1, Me.p318HarmReg1, Me.p385TSLS1b})
        Me.menuAnalysisRegressionTimeSeries.Name = "menuAnalysisRegressionTimeSeries"
        Me.menuAnalysisRegressionTimeSeries.Text = "Time Series"
        '
        'P_286_MultRegSC1
        '
        Me.P_286_MultRegSC1.Name = "P_286_MultRegSC1"
        Me.P_286_MultRegSC1.Text = "Mult Reg SC1"
        '
        'p318HarmReg1
        '
        Me.p318HarmReg1.Name = "P_318_HarmReg1"
        Me.p318HarmReg1.Text = "Harm Reg1"
        '
        'p385TSLS1b
        '
        Me.p385TSLS1b.Name = "P_385_TSLS1b"
        Me.p385TSLS1b.Text = "TSLS1b"
        '
        'Menu_Analysis_Reliability
        '
        Me.Menu_Analysis_Reliability.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_147_CumInc1b, Me.P_150_KapMeier1b, Me.P_151_LifeTable1b, Me.P_162_CoxReg1d, Me.P_103_WeibullReg1d, Me.p421CoxRegNI4, Me.p422CoxRegSup4, Me.p423CoxRegEq4, Me.P_101_BetaFit1b, Me.P_102_WeibullFit1b, Me.P_100_GammaFit1b, Me.P_070_MHTest1b, Me.P_083_Probit1e, Me.TolInt1b, Me.p426ClustRates5, Me.p139SurvParmConvTool1d, Me.P_184_TimeCalc1b})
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
        'p421CoxRegNI4
        '
        Me.p421CoxRegNI4.Name = "P_421_CoxRegNI4"
        Me.p421CoxRegNI4.Text = "Cox Reg NI4"
        '
        'p422CoxRegSup4
        '
        Me.p422CoxRegSup4.Name = "P_422_CoxRegSup4"
        Me.p422CoxRegSup4.Text = "Cox Reg Sup4"
        '
        'p423CoxRegEq4
        '
        Me.p423CoxRegEq4.Name = "P_423_CoxRegEq4"
        Me.p423CoxRegEq4.Text = "Cox Reg Eq4"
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
        'TolInt1b
        '
        Me.TolInt1b.Name = "P_186_TolInt1b"
        Me.TolInt1b.Text = "Tol Int1b"
        '
        'p426ClustRates5
        '
        Me.p426ClustRates5.Name = "P_426_ClustRates5"
        Me.p426ClustRates5.Text = "Clust Rates5"
        '
        'p139SurvParmConvTool1d
        '
        Me.p139SurvParmConvTool1d.Name = "P_139_SurvParmConvTool1d"
        Me.p139SurvParmConvTool1d.Text = "Surv Parm Conv Tool1d"
        '
        'P_184_TimeCalc1b
        '
        Me.P_184_TimeCalc1b.Name = "P_184_TimeCalc1b"
        Me.P_184_TimeCalc1b.Text = "Time Calc1b"
        '
        'menuAnalysisROC
        '
        Me.menuAnalysisROC.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p377ROCOne1a, Me.p379TwoROCPaired, Me.p378TwoROCIndGrp, Me.p182ROC1b})
        Me.menuAnalysisROC.Name = "menuAnalysisROC"
        Me.menuAnalysisROC.Text = "ROC"
        '
        'p377ROCOne1a
        '
        Me.p377ROCOne1a.Name = "P_377_ROCOne1a"
        Me.p377ROCOne1a.Text = "ROC One1a"
        '
        'p379TwoROCPaired
        '
        Me.p379TwoROCPaired.Name = "P_379_TwoROCPaired"
        Me.p379TwoROCPaired.Text = "Two ROC Paired"
        '
        'p378TwoROCIndGrp
        '
        Me.p378TwoROCIndGrp.Name = "P_378_TwoROCIndGrp"
        Me.p378TwoROCIndGrp.Text = "Two ROC Ind Grp"
        '
        'p182ROC1b
        '
        Me.p182ROC1b.Name = "P_182_ROC1b"
        Me.p182ROC1b.Text = "ROC1b"
        '
        'menuAnalysisSurvey
        '
        Me.menuAnalysisSurvey.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p164ConTables1a, Me.p166FreqTables1g, Me.p305CochransQ1g, Me.p393SummaryTables1f, Me.p397SumLists123, Me.p424ClustMeans4})
        Me.menuAnalysisSurvey.Name = "menuAnalysisSurvey"
        Me.menuAnalysisSurvey.Text = "Survey"
        '
        'p164ConTables1a
        '
        Me.p164ConTables1a.Name = "P_164_ConTables1a"
        Me.p164ConTables1a.Text = "Con Tables1a"
        '
        'p166FreqTables1g
        '
        Me.p166FreqTables1g.Name = "P_166_FreqTables1g"
        Me.p166FreqTables1g.Text = "Freq Tables1g"
        '
        'p305CochransQ1g
        '
        Me.p305CochransQ1g.Name = "P_305_CochransQ1g"
        Me.p305CochransQ1g.Text = "Cochrans Q1g"
        '
        'p393SummaryTables1f
        '
        Me.p393SummaryTables1f.Name = "P_393_SummaryTables1f"
        Me.p393SummaryTables1f.Text = "Summary Tables1f"
        '
        'p397SumLists123
        '
        Me.p397SumLists123.Name = "P_397_SumLists123"
        Me.p397SumLists123.Text = "Sum Lists123"
        '
        'p424ClustMeans4
        '
        Me.p424ClustMeans4.Name = "P_424_ClustMeans4"
        Me.p424ClustMeans4.Text = "Clust Means4"
        '
        'menuGraphicsTimeSeriesData
        '
        Me.menuGraphicsTimeSeriesData.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_035_AutoCorr_4b, Me.P_037_CrossCorr_3b, Me.P_042_TSSA_3b, Me.p043TSARMA3b})
        Me.menuGraphicsTimeSeriesData.Name = "menuGraphicsTimeSeriesData"
        Me.menuGraphicsTimeSeriesData.Text = "Data"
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
        'p043TSARMA3b
        '
        Me.p043TSARMA3b.Name = "P_043_TSARMA3b"
        Me.p043TSARMA3b.Text = "TSARMA3b"
        '
        'menuGraphicsTimeSeriesDecomp
        '
        Me.menuGraphicsTimeSeriesDecomp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_038_TSDecomp_3b})
        Me.menuGraphicsTimeSeriesDecomp.Name = "menuGraphicsTimeSeriesDecomp"
        Me.menuGraphicsTimeSeriesDecomp.Text = "Decomp"
        '
        'P_038_TSDecomp_3b
        '
        Me.P_038_TSDecomp_3b.Name = "P_038_TSDecomp_3b"
        Me.P_038_TSDecomp_3b.Text = "TS Decomp"
        '
        'menuGraphicsTimeSeriesForecast
        '
        Me.menuGraphicsTimeSeriesForecast.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p034ARIMA3b, Me.P_036_AutoARMA_3b, Me.P_038_TSDecomp_2b, Me.P_039_TSESH_2b, Me.P_040_TSEST_2b, Me.P_041_TSESTS_2b, Me.p333LagPlot2b})
        Me.menuGraphicsTimeSeriesForecast.Name = "menuGraphicsTimeSeriesForecast"
        Me.menuGraphicsTimeSeriesForecast.Text = "Forecast"
        '
        'p034ARIMA3b
        '
        Me.p034ARIMA3b.Name = "P_034_ARIMA3b"
        Me.p034ARIMA3b.Text = "ARIMA3b"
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
        'p333LagPlot2b
        '
        Me.p333LagPlot2b.Name = "P_333_LagPlot2b"
        Me.p333LagPlot2b.Text = "Lag Plot2b"
        '
        'menuGraphicsTimeSeriesPartialAutocorr
        '
        Me.menuGraphicsTimeSeriesPartialAutocorr.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_035_AutoCorr_3b})
        Me.menuGraphicsTimeSeriesPartialAutocorr.Name = "menuGraphicsTimeSeriesPartialAutocorr"
        Me.menuGraphicsTimeSeriesPartialAutocorr.Text = "Partial Autocorr"
        '
        'P_035_AutoCorr_3b
        '
        Me.P_035_AutoCorr_3b.Name = "P_035_AutoCorr_3b"
        Me.P_035_AutoCorr_3b.Text = "Auto Corr"
        '
        'menuGraphicsTimeSeriesPeriodograms
        '
        Me.menuGraphicsTimeSeriesPeriodograms.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_042_TSSA_4b})
        Me.menuGraphicsTimeSeriesPeriodograms.Name = "menuGraphicsTimeSeriesPeriodograms"
        Me.menuGraphicsTimeSeriesPeriodograms.Text = "Periodograms"
        '
        'P_042_TSSA_4b
        '
        Me.P_042_TSSA_4b.Name = "P_042_TSSA_4b"
        Me.P_042_TSSA_4b.Text = "TSSA"
        '
        'menuGraphicsTimeSeriesRuns
        '
        Me.menuGraphicsTimeSeriesRuns.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p334RunsAnalysis3b})
        Me.menuGraphicsTimeSeriesRuns.Name = "menuGraphicsTimeSeriesRuns"
        Me.menuGraphicsTimeSeriesRuns.Text = "Runs"
        '
        'p334RunsAnalysis3b
        '
        Me.p334RunsAnalysis3b.Name = "P_334_RunsAnalysis3b"
        Me.p334RunsAnalysis3b.Text = "Runs Analysis3b"
        '
        'menuGraphicsTimeSeriesSerialCorrelation
        '
        Me.menuGraphicsTimeSeriesSerialCorrelation.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_153_LinReg1c2, Me.toolStripSeparator131, Me.p157MultReg1c2, Me.p382BasMultReg1e2, Me.p286MultRegSC1e2, Me.p158RobReg1c2, Me.p159SubSel2b})
        Me.menuGraphicsTimeSeriesSerialCorrelation.Name = "menuGraphicsTimeSeriesSerialCorrelation"
        Me.menuGraphicsTimeSeriesSerialCorrelation.Text = "Serial Correlation"
        '
        'P_153_LinReg1c2
        '
        Me.P_153_LinReg1c2.Name = "P_153_LinReg1c2"
        Me.P_153_LinReg1c2.Text = "Lin Reg1c2"
        '
        'toolStripSeparator131
        '
        Me.toolStripSeparator131.Name = "toolStripSeparator131"
        '
        'p157MultReg1c2
        '
        Me.p157MultReg1c2.Name = "P_157_MultReg1c2"
        Me.p157MultReg1c2.Text = "Mult Reg1c2"
        '
        'p382BasMultReg1e2
        '
        Me.p382BasMultReg1e2.Name = "P_382_BasMultReg1e2"
        Me.p382BasMultReg1e2.Text = "Bas Mult Reg1e2"
        '
        'p286MultRegSC1e2
        '
        Me.p286MultRegSC1e2.Name = "P_286_MultRegSC1e2"
        Me.p286MultRegSC1e2.Text = "Mult Reg SC1e2"
        '
        'p158RobReg1c2
        '
        Me.p158RobReg1c2.Name = "P_158_RobReg1c2"
        Me.p158RobReg1c2.Text = "Rob Reg1c2"
        '
        'p159SubSel2b
        '
        Me.p159SubSel2b.Name = "P_159_SubSel2b"
        Me.p159SubSel2b.Text = "Sub Sel2b"
        '
        'menuGraphicsTimeSeriesSpectrum
        '
        Me.menuGraphicsTimeSeriesSpectrum.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_042_TSSA_2b, Me.p043TSARMA4b, Me.toolStripSeparator63})
        Me.menuGraphicsTimeSeriesSpectrum.Name = "menuGraphicsTimeSeriesSpectrum"
        Me.menuGraphicsTimeSeriesSpectrum.Text = "Spectrum"
        '
        'P_042_TSSA_2b
        '
        Me.P_042_TSSA_2b.Name = "P_042_TSSA_2b"
        Me.P_042_TSSA_2b.Text = "TSSA"
        '
        'p043TSARMA4b
        '
        Me.p043TSARMA4b.Name = "P_043_TSARMA4b"
        Me.p043TSARMA4b.Text = "TSARMA4b"
        '
        'toolStripSeparator63
        '
        Me.toolStripSeparator63.Name = "toolStripSeparator63"
        '
        'menuGraphics3DPlots
        '
        Me.menuGraphics3DPlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p091ScatPlot3D2, Me.p092SurfacePlot1, Me.toolStripSeparator43, Me.p309BarChart3D2, Me.p310BarChart2_3D2, Me.toolStripSeparator42, Me.p314LineChart3D2, Me.p315LineChart2_3D2, Me.toolStripSeparator57})
        Me.menuGraphics3DPlots.Name = "menuGraphics3DPlots"
        Me.menuGraphics3DPlots.Text = "3 D Plots"
        '
        'p091ScatPlot3D2
        '
        Me.p091ScatPlot3D2.Name = "P_091_ScatPlot3D2"
        Me.p091ScatPlot3D2.Text = "Scat Plot3 D2"
        '
        'p092SurfacePlot1
        '
        Me.p092SurfacePlot1.Name = "P_092_SurfacePlot1"
        Me.p092SurfacePlot1.Text = "Surface Plot1"
        '
        'toolStripSeparator43
        '
        Me.toolStripSeparator43.Name = "toolStripSeparator43"
        '
        'p309BarChart3D2
        '
        Me.p309BarChart3D2.Name = "P_309_BarChart3D2"
        Me.p309BarChart3D2.Text = "Bar Chart3 D2"
        '
        'p310BarChart2_3D2
        '
        Me.p310BarChart2_3D2.Name = "P_310_BarChart2_3D2"
        Me.p310BarChart2_3D2.Text = "Bar Chart2 3 D2"
        '
        'toolStripSeparator42
        '
        Me.toolStripSeparator42.Name = "toolStripSeparator42"
        '
        'p314LineChart3D2
        '
        Me.p314LineChart3D2.Name = "P_314_LineChart3D2"
        Me.p314LineChart3D2.Text = "Line Chart3 D2"
        '
        'p315LineChart2_3D2
        '
        Me.p315LineChart2_3D2.Name = "P_315_LineChart2_3D2"
        Me.p315LineChart2_3D2.Text = "Line Chart2 3 D2"
        '
        'toolStripSeparator57
        '
        Me.toolStripSeparator57.Name = "toolStripSeparator57"
        '
        'menuGraphicsFindProc
        '
        Me.menuGraphicsFindProc.Name = "menuGraphicsFindProc"
        Me.menuGraphicsFindProc.Text = "Find Proc"
        '
        'Menu_Tools_Data
        '
        Me.Menu_Tools_Data.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Tools_DataMatching})
        Me.Menu_Tools_Data.Name = "Menu_Tools_Data"
        Me.Menu_Tools_Data.Text = "Data"
        '
        'menuToolsBoxCoxTransformation
        '
        Me.menuToolsBoxCoxTransformation.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p300BoxCoxSingle3, Me.p301BoxCoxMultiGroup3, Me.p302BoxCoxLinReg3, Me.toolStripSeparator33, Me.P_260_DataMerge, Me.toolStripMenuItem76, Me.P_093_DataReport, Me.P_023_DataScreening, Me.p311GrubbsTest1c, Me.toolStripMenuItem72, Me.P_287_DataSim, Me.toolStripMenuItem74, Me.P_153_LinReg_2, Me.P_056_CorrMat_1, Me.p303PtBiserialCorr9, Me.toolStripSeparator109, Me.p302BoxCoxLinReg1, Me.toolStripSeparator35, Me.P_044_CanCorr_2, Me.p049ItemAn1d, Me.toolStripSeparator34, Me.p307BlandAltman81, Me.p121LinsCCC, Me.toolStripSeparator103, Me.p398CircCorr1a})
        Me.menuToolsBoxCoxTransformation.Name = "menuToolsBoxCoxTransformation"
        Me.menuToolsBoxCoxTransformation.Text = "Box Cox Transformation"
        '
        'p300BoxCoxSingle3
        '
        Me.p300BoxCoxSingle3.Name = "p300BoxCoxSingle3"
        Me.p300BoxCoxSingle3.Text = "Box Cox Single3"
        '
        'p301BoxCoxMultiGroup3
        '
        Me.p301BoxCoxMultiGroup3.Name = "p301BoxCoxMultiGroup3"
        Me.p301BoxCoxMultiGroup3.Text = "Box Cox Multi Group3"
        '
        'p302BoxCoxLinReg3
        '
        Me.p302BoxCoxLinReg3.Name = "p302BoxCoxLinReg3"
        Me.p302BoxCoxLinReg3.Text = "Box Cox Lin Reg3"
        '
        'toolStripSeparator33
        '
        Me.toolStripSeparator33.Name = "toolStripSeparator33"
        '
        'P_260_DataMerge
        '
        Me.P_260_DataMerge.Name = "P_260_DataMerge"
        Me.P_260_DataMerge.Text = "Data Merge"
        '
        'toolStripMenuItem76
        '
        Me.toolStripMenuItem76.Name = "toolStripMenuItem76"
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
        'p311GrubbsTest1c
        '
        Me.p311GrubbsTest1c.Name = "p311GrubbsTest1c"
        Me.p311GrubbsTest1c.Text = "Grubbs Test1c"
        '
        'toolStripMenuItem72
        '
        Me.toolStripMenuItem72.Name = "toolStripMenuItem72"
        '
        'P_287_DataSim
        '
        Me.P_287_DataSim.Name = "P_287_DataSim"
        Me.P_287_DataSim.Text = "Data Sim"
        '
        'toolStripMenuItem74
        '
        Me.toolStripMenuItem74.Name = "toolStripMenuItem74"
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
        'p303PtBiserialCorr9
        '
        Me.p303PtBiserialCorr9.Name = "p303PtBiserialCorr9"
        Me.p303PtBiserialCorr9.Text = "Pt Biserial Corr9"
        '
        'toolStripSeparator109
        '
        Me.toolStripSeparator109.Name = "toolStripSeparator109"
        '
        'p302BoxCoxLinReg1
        '
        Me.p302BoxCoxLinReg1.Name = "p302BoxCoxLinReg1"
        Me.p302BoxCoxLinReg1.Text = "Box Cox Lin Reg1"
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
        'p049ItemAn1d
        '
        Me.p049ItemAn1d.Name = "p049ItemAn1d"
        Me.p049ItemAn1d.Text = "Item An1d"
        '
        'toolStripSeparator34
        '
        Me.toolStripSeparator34.Name = "toolStripSeparator34"
        '
        'p307BlandAltman81
        '
        Me.p307BlandAltman81.Name = "p307BlandAltman81"
        Me.p307BlandAltman81.Text = "Bland Altman81"
        '
        'p121LinsCCC
        '
        Me.p121LinsCCC.Name = "p121LinsCCC"
        Me.p121LinsCCC.Text = "Lins CCC"
        '
        'toolStripSeparator103
        '
        Me.toolStripSeparator103.Name = "toolStripSeparator103"
        '
        'p398CircCorr1a
        '
        Me.p398CircCorr1a.Name = "p398CircCorr1a"
        Me.p398CircCorr1a.Text = "Circ Corr1a"
        '
        'Menu_Analysis_CurveFitting
        '
        Me.Menu_Analysis_CurveFitting.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_177_CurveFitGen_1, Me.p394FracPolyReg, Me.p306MicMent1, Me.P_017_CurveFitRPF, Me.P_018_CurveFitRPS, Me.P_020_CurveFitSF, Me.toolStripSeparator110, Me.P_356_RefInt, Me.toolStripSeparator12, Me.P_015_NonLinReg_1, Me.P_013_CurveFitRPFM, Me.P_014_CurveFitRPSM, Me.toolStripSeparator13, Me.P_011_FunctionPlot_2, Me.P_019_ScatPlotMatCF_1})
        Me.Menu_Analysis_CurveFitting.Name = "Menu_Analysis_CurveFitting"
        Me.Menu_Analysis_CurveFitting.Text = "Curve Fitting"
        '
        'P_177_CurveFitGen_1
        '
        Me.P_177_CurveFitGen_1.Name = "P_177_CurveFitGen_1"
        Me.P_177_CurveFitGen_1.Text = "Curve Fit Gen"
        '
        'p394FracPolyReg
        '
        Me.p394FracPolyReg.Name = "P_394_FracPolyReg"
        Me.p394FracPolyReg.Text = "Frac Poly Reg"
        '
        'p306MicMent1
        '
        Me.p306MicMent1.Name = "P_306_MicMent1"
        Me.p306MicMent1.Text = "Mic Ment1"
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
        'toolStripSeparator12
        '
        Me.toolStripSeparator12.Name = "toolStripSeparator12"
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
        'toolStripSeparator13
        '
        Me.toolStripSeparator13.Name = "toolStripSeparator13"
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
        Me.Menu_Analysis_DescriptiveStats.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_024_DescStat_1, Me.P_393_DescTables_1, Me.p397DSSL2, Me.toolStripSeparator14, Me.p424ClustMeans3, Me.toolStripSeparator158, Me.P_164_CrossTab_1, Me.P_166_FreqTables_1, Me.toolStripMenuItem68, Me.p300BoxCox1, Me.P_023_DataScreening_1, Me.P_287_DataSim_2, Me.toolStripMenuItem29, Me.p311OutlierTest, Me.p331NormalityTests, Me.toolStripSeparator64, Me.AucItem, Me.P_261_Circular_1, Me.ToleranceIntervalItem, Me.toolStripSeparator69, Me.P_165_DescTables_1})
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
        'p397DSSL2
        '
        Me.p397DSSL2.Name = "P_397_DSSL2"
        Me.p397DSSL2.Text = "DSSL2"
        '
        'toolStripSeparator14
        '
        Me.toolStripSeparator14.Name = "toolStripSeparator14"
        '
        'p424ClustMeans3
        '
        Me.p424ClustMeans3.Name = "P_424_ClustMeans3"
        Me.p424ClustMeans3.Text = "Clust Means3"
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
        'p300BoxCox1
        '
        Me.p300BoxCox1.Name = "P_300_BoxCox1"
        Me.p300BoxCox1.Text = "Box Cox1"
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
        'p311OutlierTest
        '
        Me.p311OutlierTest.Name = "P_311_OutlierTest"
        Me.p311OutlierTest.Text = "Outlier Test"
        '
        'p331NormalityTests
        '
        Me.p331NormalityTests.Name = "P_331_NormalityTests"
        Me.p331NormalityTests.Text = "Normality Tests"
        '
        'toolStripSeparator64
        '
        Me.toolStripSeparator64.Name = "toolStripSeparator64"
        '
        'AucItem
        '
        Me.AucItem.Name = "P_106_AucItem"
        Me.AucItem.Text = "Auc"
        '
        'P_261_Circular_1
        '
        Me.P_261_Circular_1.Name = "P_261_Circular_1"
        Me.P_261_Circular_1.Text = "Circular"
        '
        'ToleranceIntervalItem
        '
        Me.ToleranceIntervalItem.Name = "P_186_ToleranceIntervalItem"
        Me.ToleranceIntervalItem.Text = "Tolerance Interval"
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
        Me.Menu_Analysis_DOE.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_304_RandLists, Me.toolStripSeparator32, Me.DoeBibliographyItem, Me.P_029_DOEFF, Me.P_099_DOELS, Me.P_030_DOERS, Me.P_031_DOESD, Me.P_032_DOET, Me.Doe2LevelItem, Me.toolStripSeparator15, Me.P_086_DOEDG, Me.toolStripMenuItem13, Me.P_105_DOEDO, Me.toolStripMenuItem14, Me.Doe2Ld2, Me.P_028_RSReg_1})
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
        'DoeBibliographyItem
        '
        Me.DoeBibliographyItem.Name = "DoeBibliographyItem"
        Me.DoeBibliographyItem.Text = "Doe Bibliography"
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
        'Doe2LevelItem
        '
        Me.Doe2LevelItem.Name = "Doe2LevelItem"
        Me.Doe2LevelItem.Text = "Doe2 Level"
        '
        'toolStripSeparator15
        '
        Me.toolStripSeparator15.Name = "toolStripSeparator15"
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
        'Doe2Ld2
        '
        Me.Doe2Ld2.Name = "P_027_Doe2Ld2"
        Me.Doe2Ld2.Text = "Doe2 Ld2"
        '
        'P_028_RSReg_1
        '
        Me.P_028_RSReg_1.Name = "P_028_RSReg_1"
        Me.P_028_RSReg_1.Text = "RS Reg"
        '
        'menuAnalysisDiagnosticTests
        '
        Me.menuAnalysisDiagnosticTests.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p172BinDiagSingle1a, Me.p175BinDiagClus1a, Me.p173BinDiag2Sam1a, Me.p174BinDiagPair1a, Me.toolStripSeparator118, Me.p377ROCOne1b, Me.toolStripSeparator113, Me.p379TwoROCPaired1b, Me.p378TwoROCIndGrp1b, Me.toolStripSeparator114, Me.p182ROC1c})
        Me.menuAnalysisDiagnosticTests.Name = "menuAnalysisDiagnosticTests"
        Me.menuAnalysisDiagnosticTests.Text = "Diagnostic Tests"
        '
        'p172BinDiagSingle1a
        '
        Me.p172BinDiagSingle1a.Name = "P_172_BinDiagSingle1a"
        Me.p172BinDiagSingle1a.Text = "Bin Diag Single1a"
        '
        'p175BinDiagClus1a
        '
        Me.p175BinDiagClus1a.Name = "P_175_BinDiagClus1a"
        Me.p175BinDiagClus1a.Text = "Bin Diag Clus1a"
        '
        'p173BinDiag2Sam1a
        '
        Me.p173BinDiag2Sam1a.Name = "P_173_BinDiag2Sam1a"
        Me.p173BinDiag2Sam1a.Text = "Bin Diag2 Sam1a"
        '
        'p174BinDiagPair1a
        '
        Me.p174BinDiagPair1a.Name = "P_174_BinDiagPair1a"
        Me.p174BinDiagPair1a.Text = "Bin Diag Pair1a"
        '
        'toolStripSeparator118
        '
        Me.toolStripSeparator118.Name = "toolStripSeparator118"
        '
        'p377ROCOne1b
        '
        Me.p377ROCOne1b.Name = "P_377_ROCOne1b"
        Me.p377ROCOne1b.Text = "ROC One1b"
        '
        'toolStripSeparator113
        '
        Me.toolStripSeparator113.Name = "toolStripSeparator113"
        '
        'p379TwoROCPaired1b
        '
        Me.p379TwoROCPaired1b.Name = "P_379_TwoROCPaired1b"
        Me.p379TwoROCPaired1b.Text = "Two ROC Paired1b"
        '
        'p378TwoROCIndGrp1b
        '
        Me.p378TwoROCIndGrp1b.Name = "P_378_TwoROCIndGrp1b"
        Me.p378TwoROCIndGrp1b.Text = "Two ROC Ind Grp1b"
        '
        'toolStripSeparator114
        '
        Me.toolStripSeparator114.Name = "toolStripSeparator114"
        '
        'p182ROC1c
        '
        Me.p182ROC1c.Name = "P_182_ROC1c"
        Me.p182ROC1c.Text = "ROC1c"
        '
        'menuAnalysisDistFit
        '
        Me.menuAnalysisDistFit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p101BetaFit1c, Me.p102DistFit1f, Me.p100GammaFit1d, Me.toolStripSeparator101, Me.p311GrubbsTest1a, Me.p331NormTest, Me.toolStripSeparator115, Me.ToolStripMenuItem92, Me.p340PPNorm, Me.p341PPWei, Me.toolStripSeparator46, Me.p345PPCS, Me.p343PPEx, Me.p344PPGam, Me.p346PPHalfNorm, Me.p347PPLN, Me.p342PPUni, Me.toolStripSeparator116, Me.p348PPComp, Me.toolStripSeparator92})
        Me.menuAnalysisDistFit.Name = "menuAnalysisDistFit"
        Me.menuAnalysisDistFit.Text = "Dist Fit"
        '
        'p101BetaFit1c
        '
        Me.p101BetaFit1c.Name = "P_101_BetaFit1c"
        Me.p101BetaFit1c.Text = "Beta Fit1c"
        '
        'p102DistFit1f
        '
        Me.p102DistFit1f.Name = "P_102_DistFit1f"
        Me.p102DistFit1f.Text = "Dist Fit1f"
        '
        'p100GammaFit1d
        '
        Me.p100GammaFit1d.Name = "P_100_GammaFit1d"
        Me.p100GammaFit1d.Text = "Gamma Fit1d"
        '
        'toolStripSeparator101
        '
        Me.toolStripSeparator101.Name = "toolStripSeparator101"
        '
        'p311GrubbsTest1a
        '
        Me.p311GrubbsTest1a.Name = "P_311_GrubbsTest1a"
        Me.p311GrubbsTest1a.Text = "Grubbs Test1a"
        '
        'p331NormTest
        '
        Me.p331NormTest.Name = "P_331_NormTest"
        Me.p331NormTest.Text = "Norm Test"
        '
        'toolStripSeparator115
        '
        Me.toolStripSeparator115.Name = "toolStripSeparator115"
        '
        'ToolStripMenuItem92
        '
        Me.ToolStripMenuItem92.Name = "ToolStripMenuItem92"
        Me.ToolStripMenuItem92.Text = "92"
        '
        'p340PPNorm
        '
        Me.p340PPNorm.Name = "P_340_PPNorm"
        Me.p340PPNorm.Text = "PP Norm"
        '
        'p341PPWei
        '
        Me.p341PPWei.Name = "P_341_PPWei"
        Me.p341PPWei.Text = "PP Wei"
        '
        'toolStripSeparator46
        '
        Me.toolStripSeparator46.Name = "toolStripSeparator46"
        '
        'p345PPCS
        '
        Me.p345PPCS.Name = "P_345_PPCS"
        Me.p345PPCS.Text = "PPCS"
        '
        'p343PPEx
        '
        Me.p343PPEx.Name = "P_343_PPEx"
        Me.p343PPEx.Text = "PP Ex"
        '
        'p344PPGam
        '
        Me.p344PPGam.Name = "P_344_PPGam"
        Me.p344PPGam.Text = "PP Gam"
        '
        'p346PPHalfNorm
        '
        Me.p346PPHalfNorm.Name = "P_346_PPHalfNorm"
        Me.p346PPHalfNorm.Text = "PP Half Norm"
        '
        'p347PPLN
        '
        Me.p347PPLN.Name = "P_347_PPLN"
        Me.p347PPLN.Text = "PPLN"
        '
        'p342PPUni
        '
        Me.p342PPUni.Name = "P_342_PPUni"
        Me.p342PPUni.Text = "PP Uni"
        '
        'toolStripSeparator116
        '
        Me.toolStripSeparator116.Name = "toolStripSeparator116"
        '
        'p348PPComp
        '
        Me.p348PPComp.Name = "P_348_PPComp"
        Me.p348PPComp.Text = "PP Comp"
        '
        'toolStripSeparator92
        '
        Me.toolStripSeparator92.Name = "toolStripSeparator92"
        '
        'Menu_Analysis_Forecasting
        '
        Me.Menu_Analysis_Forecasting.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_034_ARIMA_1, Me.P_036_AutoARMA_1, Me.P_043_TSARMA_1, Me.toolStripMenuItem17, Me.P_035_AutoCorr_1, Me.P_037_CrossCorr_1, Me.P_042_TSSA_1, Me.toolStripMenuItem18, Me.P_038_TSDecomp_1, Me.P_039_TSESH_1, Me.P_040_TSEST_1, Me.P_041_TSESTS_1, Me.toolStripSeparator45, Me.p318PReg, Me.toolStripMenuItem65, Me.p334RunsAnalysis1})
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
        'toolStripMenuItem17
        '
        Me.toolStripMenuItem17.Name = "toolStripMenuItem17"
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
        'toolStripMenuItem18
        '
        Me.toolStripMenuItem18.Name = "toolStripMenuItem18"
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
        'toolStripSeparator45
        '
        Me.toolStripSeparator45.Name = "toolStripSeparator45"
        '
        'p318PReg
        '
        Me.p318PReg.Name = "P_318_PReg"
        Me.p318PReg.Text = "P Reg"
        '
        'toolStripMenuItem65
        '
        Me.toolStripMenuItem65.Name = "toolStripMenuItem65"
        '
        'p334RunsAnalysis1
        '
        Me.p334RunsAnalysis1.Name = "P_334_RunsAnalysis1"
        Me.p334RunsAnalysis1.Text = "Runs Analysis1"
        '
        'menuAnalysisItemAnalysis
        '
        Me.menuAnalysisItemAnalysis.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p049ItemAn1b})
        Me.menuAnalysisItemAnalysis.Name = "menuAnalysisItemAnalysis"
        Me.menuAnalysisItemAnalysis.Text = "Item Analysis"
        '
        'p049ItemAn1b
        '
        Me.p049ItemAn1b.Name = "P_049_ItemAn1b"
        Me.p049ItemAn1b.Text = "Item An1b"
        '
        'Menu_Help_OutputHelp
        '
        Me.Menu_Help_OutputHelp.Name = "Menu_Help_OutputHelp"
        Me.Menu_Help_OutputHelp.Text = "Output Help"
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
        Me.Menu_Analysis_QC.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p321XbarRChart2, Me.p322XbarSChart2, Me.p323XbarChart2, Me.toolStripSeparator58, Me.p324RChart2, Me.p325SChart2, Me.toolStripSeparator59, Me.p326CUSUMChart2, Me.p328EWMAChart2, Me.p327MoveAveChart2, Me.toolStripSeparator60, Me.p329IndMoveRangeChart2, Me.P_187_LevJenChart2, Me.toolStripSeparator61, Me.p352PChart2, Me.p353NPChart2, Me.p354CChart2, Me.p355UChart2, Me.toolStripSeparator62, Me.p334RunsAnalysis2, Me.p330Capability2, Me.p333LagPlot4, Me.P_063_ParetoCharts2, Me.P_085_RRStudy, Me.ToleranceIntervalMenuItem, Me.toolStripSeparator98, Me.p375AccSamp1a, Me.p376AccptSamOCC1a, Me.toolStripSeparator99})
        Me.Menu_Analysis_QC.Name = "Menu_Analysis_QC"
        Me.Menu_Analysis_QC.Text = "QC"
        '
        'p321XbarRChart2
        '
        Me.p321XbarRChart2.Name = "P_321_XbarRChart2"
        Me.p321XbarRChart2.Text = "Xbar R Chart2"
        '
        'p322XbarSChart2
        '
        Me.p322XbarSChart2.Name = "P_322_XbarSChart2"
        Me.p322XbarSChart2.Text = "Xbar S Chart2"
        '
        'p323XbarChart2
        '
        Me.p323XbarChart2.Name = "P_323_XbarChart2"
        Me.p323XbarChart2.Text = "Xbar Chart2"
        '
        'toolStripSeparator58
        '
        Me.toolStripSeparator58.Name = "toolStripSeparator58"
        '
        'p324RChart2
        '
        Me.p324RChart2.Name = "P_324_RChart2"
        Me.p324RChart2.Text = "R Chart2"
        '
        'p325SChart2
        '
        Me.p325SChart2.Name = "P_325_SChart2"
        Me.p325SChart2.Text = "S Chart2"
        '
        'toolStripSeparator59
        '
        Me.toolStripSeparator59.Name = "toolStripSeparator59"
        '
        'p326CUSUMChart2
        '
        Me.p326CUSUMChart2.Name = "P_326_CUSUMChart2"
        Me.p326CUSUMChart2.Text = "CUSUM Chart2"
        '
        'p328EWMAChart2
        '
        Me.p328EWMAChart2.Name = "P_328_EWMAChart2"
        Me.p328EWMAChart2.Text = "EWMA Chart2"
        '
        'p327MoveAveChart2
        '
        Me.p327MoveAveChart2.Name = "P_327_MoveAveChart2"
        Me.p327MoveAveChart2.Text = "Move Ave Chart2"
        '
        'toolStripSeparator60
        '
        Me.toolStripSeparator60.Name = "toolStripSeparator60"
        '
        'p329IndMoveRangeChart2
        '
        Me.p329IndMoveRangeChart2.Name = "P_329_IndMoveRangeChart2"
        Me.p329IndMoveRangeChart2.Text = "Ind Move Range Chart2"
        '
        'P_187_LevJenChart2
        '
        Me.P_187_LevJenChart2.Name = "P_187_LevJenChart2"
        Me.P_187_LevJenChart2.Text = "Lev Jen Chart2"
        '
        'toolStripSeparator61
        '
        Me.toolStripSeparator61.Name = "toolStripSeparator61"
        '
        'p352PChart2
        '
        Me.p352PChart2.Name = "P_352_PChart2"
        Me.p352PChart2.Text = "P Chart2"
        '
        'p353NPChart2
        '
        Me.p353NPChart2.Name = "P_353_NPChart2"
        Me.p353NPChart2.Text = "NP Chart2"
        '
        'p354CChart2
        '
        Me.p354CChart2.Name = "P_354_CChart2"
        Me.p354CChart2.Text = "C Chart2"
        '
        'p355UChart2
        '
        Me.p355UChart2.Name = "P_355_UChart2"
        Me.p355UChart2.Text = "U Chart2"
        '
        'toolStripSeparator62
        '
        Me.toolStripSeparator62.Name = "toolStripSeparator62"
        '
        'p334RunsAnalysis2
        '
        Me.p334RunsAnalysis2.Name = "P_334_RunsAnalysis2"
        Me.p334RunsAnalysis2.Text = "Runs Analysis2"
        '
        'p330Capability2
        '
        Me.p330Capability2.Name = "P_330_Capability2"
        Me.p330Capability2.Text = "Capability2"
        '
        'p333LagPlot4
        '
        Me.p333LagPlot4.Name = "P_333_LagPlot4"
        Me.p333LagPlot4.Text = "Lag Plot4"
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
        'ToleranceIntervalMenuItem
        '
        Me.ToleranceIntervalMenuItem.Name = "P_186_ToleranceIntervalMenuItem"
        Me.ToleranceIntervalMenuItem.Text = "Tolerance Interval"
        '
        'toolStripSeparator98
        '
        Me.toolStripSeparator98.Name = "toolStripSeparator98"
        '
        'p375AccSamp1a
        '
        Me.p375AccSamp1a.Name = "P_375_AccSamp1a"
        Me.p375AccSamp1a.Text = "Acc Samp1a"
        '
        'p376AccptSamOCC1a
        '
        Me.p376AccptSamOCC1a.Name = "P_376_AccptSamOCC1a"
        Me.p376AccptSamOCC1a.Text = "Accpt Sam OCC1a"
        '
        'toolStripSeparator99
        '
        Me.toolStripSeparator99.Name = "toolStripSeparator99"
        '
        'menuAnalysisRefIntervals
        '
        Me.menuAnalysisRefIntervals.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.p399RefInt1a, Me.p356RefIntOneX1a, Me.toolStripSeparator108, Me.p396PassBabMedReg, Me.toolStripSeparator104, Me.p186TolInt1d})
        Me.menuAnalysisRefIntervals.Name = "menuAnalysisRefIntervals"
        Me.menuAnalysisRefIntervals.Text = "Ref Intervals"
        '
        'p399RefInt1a
        '
        Me.p399RefInt1a.Name = "P_399_RefInt1a"
        Me.p399RefInt1a.Text = "Ref Int1a"
        '
        'p356RefIntOneX1a
        '
        Me.p356RefIntOneX1a.Name = "P_356_RefIntOneX1a"
        Me.p356RefIntOneX1a.Text = "Ref Int One X1a"
        '
        'toolStripSeparator108
        '
        Me.toolStripSeparator108.Name = "toolStripSeparator108"
        '
        'p396PassBabMedReg
        '
        Me.p396PassBabMedReg.Name = "P_396_PassBabMedReg"
        Me.p396PassBabMedReg.Text = "Pass Bab Med Reg"
        '
        'toolStripSeparator104
        '
        Me.toolStripSeparator104.Name = "toolStripSeparator104"
        '
        'p186TolInt1d
        '
        Me.p186TolInt1d.Name = "P_186_TolInt1d"
        Me.p186TolInt1d.Text = "Tol Int1d"
        '
        'Menu_Analysis_Regression
        '
        Me.Menu_Analysis_Regression.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Analysis_Regression_Logistic, Me.Menu_Analysis_Regression_Cox, Me.Menu_Analysis_Regression_Count, Me.Menu_Analysis_Regression_MethodComp, Me.Menu_Analysis_Regression_Nonlinear, Me.Menu_Analysis_Regression_Survival, Me.Menu_Analysis_Regression_Subset, Me.Menu_Analysis_Regression_TimeSeries, Me.menuAnalysisRegressionSubset, Me.menuAnalysisRegressionTimeSeries, Me.Menu_Analysis_Regression_Linear, Me.Menu_Analysis_Regression_Multiple})
        Me.Menu_Analysis_Regression.Name = "Menu_Analysis_Regression"
        Me.Menu_Analysis_Regression.Text = "Regression"
        '
        'Menu_Analysis_Regression_Linear
        '
        Me.Menu_Analysis_Regression_Linear.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_153_LinReg1, Me.p302BoxCoxLReg1, Me.p396PasBabReg21})
        Me.Menu_Analysis_Regression_Linear.Name = "Menu_Analysis_Regression_Linear"
        Me.Menu_Analysis_Regression_Linear.Text = "Linear"
        '
        'P_153_LinReg1
        '
        Me.P_153_LinReg1.Name = "P_153_LinReg1"
        Me.P_153_LinReg1.Text = "Lin Reg1"
        '
        'p302BoxCoxLReg1
        '
        Me.p302BoxCoxLReg1.Name = "P_302_BoxCoxLReg1"
        Me.p302BoxCoxLReg1.Text = "Box Cox L Reg1"
        '
        'p396PasBabReg21
        '
        Me.p396PasBabReg21.Name = "P_396_PasBabReg21"
        Me.p396PasBabReg21.Text = "Pas Bab Reg21"
        '
        'Menu_Analysis_Regression_Multiple
        '
        Me.Menu_Analysis_Regression_Multiple.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_157_MultReg1, Me.p382BasMultReg1, Me.toolStripSeparator75, Me.P_098_PrinCompR1, Me.P_263_NonDetReg1, Me.P_028_RSReg1, Me.RidgeRegressionMenuItem, Me.p158RobReg1, Me.toolStripSeparator76, Me.p373MultRegApp1, Me.p286MultRegSC1c, Me.toolStripSeparator154, Me.p430ANCOVA2G2})
        Me.Menu_Analysis_Regression_Multiple.Name = "Menu_Analysis_Regression_Multiple"
        Me.Menu_Analysis_Regression_Multiple.Text = "Multiple"
        '
        'P_157_MultReg1
        '
        Me.P_157_MultReg1.Name = "P_157_MultReg1"
        Me.P_157_MultReg1.Text = "Mult Reg1"
        '
        'p382BasMultReg1
        '
        Me.p382BasMultReg1.Name = "P_382_BasMultReg1"
        Me.p382BasMultReg1.Text = "Bas Mult Reg1"
        '
        'toolStripSeparator75
        '
        Me.toolStripSeparator75.Name = "toolStripSeparator75"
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
        'RidgeRegressionMenuItem
        '
        Me.RidgeRegressionMenuItem.Name = "P_097_RidgeRegressionMenuItem"
        Me.RidgeRegressionMenuItem.Text = "Ridge Regression"
        '
        'p158RobReg1
        '
        Me.p158RobReg1.Name = "P_158_RobReg1"
        Me.p158RobReg1.Text = "Rob Reg1"
        '
        'toolStripSeparator76
        '
        Me.toolStripSeparator76.Name = "toolStripSeparator76"
        '
        'p373MultRegApp1
        '
        Me.p373MultRegApp1.Name = "P_373_MultRegApp1"
        Me.p373MultRegApp1.Text = "Mult Reg App1"
        '
        'p286MultRegSC1c
        '
        Me.p286MultRegSC1c.Name = "P_286_MultRegSC1c"
        Me.p286MultRegSC1c.Text = "Mult Reg SC1c"
        '
        'toolStripSeparator154
        '
        Me.toolStripSeparator154.Name = "toolStripSeparator154"
        '
        'p430ANCOVA2G2
        '
        Me.p430ANCOVA2G2.Name = "P_430_ANCOVA2G2"
        Me.p430ANCOVA2G2.Text = "ANCOVA2 G2"
        '
        'Menu_Help_PurchaseInfo
        '
        Me.Menu_Help_PurchaseInfo.Name = "Menu_Help_PurchaseInfo"
        Me.Menu_Help_PurchaseInfo.Text = "Purchase Info"
        '
        'Menu_Window_PASSHome
        '
        Me.Menu_Window_PASSHome.Name = "Menu_Window_PASSHome"
        Me.Menu_Window_PASSHome.Text = "Home"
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
        Me.Menu_Window_Spreadsheet.Text = "Data"
        '
        'CopyMenuItem
        '
        Me.CopyMenuItem.Name = "CopyMenuItem"
        Me.CopyMenuItem.Text = "Copy"
        '
        'CutMenuItem
        '
        Me.CutMenuItem.Name = "CutMenuItem"
        Me.CutMenuItem.Text = "Cut"
        '
        'FitPageMenuItem
        '
        Me.FitPageMenuItem.Name = "FitPageMenuItem"
        Me.FitPageMenuItem.Text = "Fit Page"
        '
        'FitWidthMenuItem
        '
        Me.FitWidthMenuItem.Name = "FitWidthMenuItem"
        Me.FitWidthMenuItem.Text = "Fit Width"
        '
        'HelpMenuItem
        '
        Me.HelpMenuItem.Name = "HelpMenuItem"
        Me.HelpMenuItem.Text = "Help"
        '
        'PasteMenuItem
        '
        Me.PasteMenuItem.Name = "PasteMenuItem"
        Me.PasteMenuItem.Text = "Paste"
        '
        'ShortcutMenuItem
        '
        Me.ShortcutMenuItem.Name = "ShortcutMenuItem"
        Me.ShortcutMenuItem.Text = "Shortcut"
        '
        'ZoomMenuItem
        '
        Me.ZoomMenuItem.Name = "ZoomMenuItem"
        Me.ZoomMenuItem.Text = "Zoom"
        '
        'MenuItem104
        '
        Me.MenuItem104.Name = "MenuItem104"
        Me.MenuItem104.Text = "104"
        '
        'MenuItem113
        '
        Me.MenuItem113.Name = "MenuItem113"
        Me.MenuItem113.Text = "113"
        '
        'MenuItem122
        '
        Me.MenuItem122.Name = "MenuItem122"
        Me.MenuItem122.Text = "122"
        '
        'MenuItem132
        '
        Me.MenuItem132.Name = "MenuItem132"
        Me.MenuItem132.Text = "132"
        '
        'MenuItem145
        '
        Me.MenuItem145.Name = "MenuItem145"
        Me.MenuItem145.Text = "145"
        '
        'MenuItem156
        '
        Me.MenuItem156.Name = "MenuItem156"
        Me.MenuItem156.Text = "156"
        '
        'MenuItem57
        '
        Me.MenuItem57.Name = "MenuItem57"
        Me.MenuItem57.Text = "57"
        '
        'MenuItem69
        '
        Me.MenuItem69.Name = "MenuItem69"
        Me.MenuItem69.Text = "69"
        '
        'MenuItem72
        '
        Me.MenuItem72.Name = "MenuItem72"
        Me.MenuItem72.Text = "72"
        '
        'MenuItem87
        '
        Me.MenuItem87.Name = "MenuItem87"
        Me.MenuItem87.Text = "87"
        '
        'MenuItem92
        '
        Me.MenuItem92.Name = "MenuItem92"
        Me.MenuItem92.Text = "92"
        '
        'SecondMenuItem
        '
        Me.SecondMenuItem.Name = "SecondMenuItem"
        Me.SecondMenuItem.Text = "Second"
        '
        'Separator73
        '
        Me.Separator73.Name = "Separator73"
        '
        'Separator8
        '
        Me.Separator8.Name = "Separator8"
        '
        'WindowMenuItemOne
        '
        Me.WindowMenuItemOne.Name = "WindowMenuItemOne"
        Me.WindowMenuItemOne.Text = "Window Menu Item One"
        '
        'WindowSeparatorFour
        '
        Me.WindowSeparatorFour.Name = "WindowSeparatorFour"
        '
        'ContentSplitter
        '
        Me.ContentSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentSplitter.Name = "ContentSplitter"
        Me.ContentSplitter.Panel1.Controls.Add(Me.NavigationTree)
        Me.ContentSplitter.Panel2.Controls.Add(Me.textControl1)
        Me.ContentSplitter.Panel2.Controls.Add(Me.RulerBar)
        Me.ContentSplitter.Panel2.Controls.Add(Me.MainPanel)
        Me.ContentSplitter.Panel2.Controls.Add(Me.SecondPanel)
        Me.ContentSplitter.Panel2.Controls.Add(Me.FooterPanel2)
        Me.SecondPanel.Name = "SecondPanel"
        '
        'saveButton
        '
        Me.saveButton.Location = New System.Drawing.Point(4, 2)
        Me.saveButton.Size = New System.Drawing.Size(90, 28)
        Me.saveButton.Name = "saveButton"
        '
        'printButton
        '
        Me.printButton.Location = New System.Drawing.Point(98, 2)
        Me.printButton.Size = New System.Drawing.Size(90, 28)
        Me.printButton.Name = "printButton"
        '
        'nextPageButton
        '
        Me.nextPageButton.Location = New System.Drawing.Point(192, 2)
        Me.nextPageButton.Size = New System.Drawing.Size(90, 28)
        Me.nextPageButton.Name = "nextPageButton"
        '
        'prevPageButton
        '
        Me.prevPageButton.Location = New System.Drawing.Point(286, 2)
        Me.prevPageButton.Size = New System.Drawing.Size(90, 28)
        Me.prevPageButton.Name = "prevPageButton"
        '
        'copyButton
        '
        Me.copyButton.Location = New System.Drawing.Point(380, 2)
        Me.copyButton.Size = New System.Drawing.Size(90, 28)
        Me.copyButton.Name = "copyButton"
        '
        'textControl1
        '
        Me.textControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.textControl1.Name = "textControl1"
        '
        'RecentButton
        '
        Me.RecentButton.Location = New System.Drawing.Point(474, 2)
        Me.RecentButton.Size = New System.Drawing.Size(90, 28)
        Me.RecentButton.Name = "RecentButton"
        '
        'FavoritesButton
        '
        Me.FavoritesButton.Location = New System.Drawing.Point(568, 2)
        Me.FavoritesButton.Size = New System.Drawing.Size(90, 28)
        Me.FavoritesButton.Name = "FavoritesButton"
        '
        'CurrentButton
        '
        Me.CurrentButton.Location = New System.Drawing.Point(662, 2)
        Me.CurrentButton.Size = New System.Drawing.Size(90, 28)
        Me.CurrentButton.Name = "CurrentButton"
        '
        'ApplyButton
        '
        Me.ApplyButton.Location = New System.Drawing.Point(756, 2)
        Me.ApplyButton.Size = New System.Drawing.Size(90, 28)
        Me.ApplyButton.Name = "ApplyButton"
        '
        'BackButton
        '
        Me.BackButton.Location = New System.Drawing.Point(850, 2)
        Me.BackButton.Size = New System.Drawing.Size(90, 28)
        Me.BackButton.Name = "BackButton"
        '
        'BrowseButton
        '
        Me.BrowseButton.Location = New System.Drawing.Point(944, 2)
        Me.BrowseButton.Size = New System.Drawing.Size(90, 28)
        Me.BrowseButton.Name = "BrowseButton"
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(1038, 2)
        Me.CancelButton.Size = New System.Drawing.Size(90, 28)
        Me.CancelButton.Name = "CancelButton"
        '
        'ClearButton
        '
        Me.ClearButton.Location = New System.Drawing.Point(1132, 2)
        Me.ClearButton.Size = New System.Drawing.Size(90, 28)
        Me.ClearButton.Name = "ClearButton"
        '
        'CollapseButton
        '
        Me.CollapseButton.Location = New System.Drawing.Point(1226, 2)
        Me.CollapseButton.Size = New System.Drawing.Size(90, 28)
        Me.CollapseButton.Name = "CollapseButton"
        '
        'CommentPanel
        '
        Me.CommentPanel.Location = New System.Drawing.Point(1320, 2)
        Me.CommentPanel.Size = New System.Drawing.Size(100, 28)
        Me.CommentPanel.Name = "CommentPanel"
        '
        'ExitButton
        '
        Me.ExitButton.Location = New System.Drawing.Point(384, 1)
        Me.ExitButton.Size = New System.Drawing.Size(28, 28)
        Me.ExitButton.Text = "+"
        Me.ExitButton.Name = "ExitButton"
        '
        'FooterPanel2
        '
        Me.FooterPanel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FooterPanel2.Height = 30
        Me.FooterPanel2.Controls.Add(Me.TitleLabel)
        Me.FooterPanel2.Controls.Add(Me.HelpButton)
        Me.FooterPanel2.Controls.Add(Me.ZoomTrackBar)
        Me.FooterPanel2.Controls.Add(Me.ExitButton)
        Me.FooterPanel2.Controls.Add(Me.FormatComboBox)
        Me.FooterPanel2.Name = "FooterPanel2"
        '
        'FormatComboBox
        '
        Me.FormatComboBox.Location = New System.Drawing.Point(416, 3)
        Me.FormatComboBox.Size = New System.Drawing.Size(70, 24)
        Me.FormatComboBox.Name = "FormatComboBox"
        '
        'HelpButton
        '
        Me.HelpButton.Location = New System.Drawing.Point(200, 1)
        Me.HelpButton.Size = New System.Drawing.Size(28, 28)
        Me.HelpButton.Text = "-"
        Me.HelpButton.Name = "HelpButton"
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.Location = New System.Drawing.Point(1880, 2)
        Me.LogoPictureBox.Size = New System.Drawing.Size(32, 28)
        Me.LogoPictureBox.Name = "LogoPictureBox"
        '
        'MainPanel
        '
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.MainPanel.Name = "MainPanel"
        '
        'NavigationPanel
        '
        Me.NavigationPanel.Location = New System.Drawing.Point(1916, 2)
        Me.NavigationPanel.Size = New System.Drawing.Size(100, 28)
        Me.NavigationPanel.Name = "NavigationPanel"
        '
        'NavigationTree
        '
        Me.NavigationTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NavigationTree.Name = "NavigationTree"
        '
        'NextButton
        '
        Me.NextButton.Location = New System.Drawing.Point(2020, 2)
        Me.NextButton.Size = New System.Drawing.Size(90, 28)
        Me.NextButton.Name = "NextButton"
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(2114, 2)
        Me.OkButton.Size = New System.Drawing.Size(90, 28)
        Me.OkButton.Name = "OkButton"
        '
        'OutputHelpButton
        '
        Me.OutputHelpButton.Location = New System.Drawing.Point(2208, 2)
        Me.OutputHelpButton.Size = New System.Drawing.Size(90, 28)
        Me.OutputHelpButton.Name = "OutputHelpButton"
        '
        'PreviewButton
        '
        Me.PreviewButton.Location = New System.Drawing.Point(2302, 2)
        Me.PreviewButton.Size = New System.Drawing.Size(90, 28)
        Me.PreviewButton.Name = "PreviewButton"
        '
        'PurchaseButton
        '
        Me.PurchaseButton.Location = New System.Drawing.Point(2396, 2)
        Me.PurchaseButton.Size = New System.Drawing.Size(90, 28)
        Me.PurchaseButton.Name = "PurchaseButton"
        '
        'RefreshButton
        '
        Me.RefreshButton.Location = New System.Drawing.Point(2490, 2)
        Me.RefreshButton.Size = New System.Drawing.Size(90, 28)
        Me.RefreshButton.Name = "RefreshButton"
        '
        'ResetButton
        '
        Me.ResetButton.Location = New System.Drawing.Point(2584, 2)
        Me.ResetButton.Size = New System.Drawing.Size(90, 28)
        Me.ResetButton.Name = "ResetButton"
        '
        'RulerBar
        '
        Me.RulerBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.RulerBar.Name = "RulerBar"
        '
        'RulerPanel
        '
        Me.RulerPanel.Location = New System.Drawing.Point(2678, 2)
        Me.RulerPanel.Size = New System.Drawing.Size(100, 28)
        Me.RulerPanel.Name = "RulerPanel"
        '
        'SearchPanel
        '
        Me.SearchPanel.Location = New System.Drawing.Point(2782, 2)
        Me.SearchPanel.Size = New System.Drawing.Size(100, 28)
        Me.SearchPanel.Name = "SearchPanel"
        '
        'SettingsButton
        '
        Me.SettingsButton.Location = New System.Drawing.Point(2886, 2)
        Me.SettingsButton.Size = New System.Drawing.Size(90, 28)
        Me.SettingsButton.Name = "SettingsButton"
        '
        'ShortcutButton
        '
        Me.ShortcutButton.Location = New System.Drawing.Point(2980, 2)
        Me.ShortcutButton.Size = New System.Drawing.Size(90, 28)
        Me.ShortcutButton.Name = "ShortcutButton"
        '
        'ShowGridCheckBox
        '
        Me.ShowGridCheckBox.Location = New System.Drawing.Point(3074, 2)
        Me.ShowGridCheckBox.Size = New System.Drawing.Size(120, 24)
        Me.ShowGridCheckBox.Name = "ShowGridCheckBox"
        '
        'StatusLabel
        '
        Me.StatusLabel.Location = New System.Drawing.Point(3198, 2)
        Me.StatusLabel.Size = New System.Drawing.Size(120, 20)
        Me.StatusLabel.Name = "StatusLabel"
        '
        'TitleLabel
        '
        Me.TitleLabel.Location = New System.Drawing.Point(4, 6)
        Me.TitleLabel.Size = New System.Drawing.Size(180, 20)
        Me.TitleLabel.Name = "TitleLabel"
        '
        'ZoomInButton
        '
        Me.ZoomInButton.Location = New System.Drawing.Point(3446, 2)
        Me.ZoomInButton.Size = New System.Drawing.Size(90, 28)
        Me.ZoomInButton.Name = "ZoomInButton"
        '
        'ZoomTrackBar
        '
        Me.ZoomTrackBar.Location = New System.Drawing.Point(230, 1)
        Me.ZoomTrackBar.Size = New System.Drawing.Size(150, 28)
        Me.ZoomTrackBar.Name = "ZoomTrackBar"
        Me.ZoomTrackBar.Minimum = 100
        Me.ZoomTrackBar.Maximum = 1900
        '
        'Button
        '
        Me.Button.Location = New System.Drawing.Point(3664, 2)
        Me.Button.Size = New System.Drawing.Size(90, 28)
        Me.Button.Name = "Button"
        '
        'FirstButton
        '
        Me.FirstButton.Location = New System.Drawing.Point(3758, 2)
        Me.FirstButton.Size = New System.Drawing.Size(90, 28)
        Me.FirstButton.Name = "FirstButton"
        '
        'FirstPanel
        '
        Me.FirstPanel.Location = New System.Drawing.Point(3852, 2)
        Me.FirstPanel.Size = New System.Drawing.Size(100, 28)
        Me.FirstPanel.Name = "FirstPanel"
        '
        'FourthPanel
        '
        Me.FourthPanel.Location = New System.Drawing.Point(3956, 2)
        Me.FourthPanel.Size = New System.Drawing.Size(100, 28)
        Me.FourthPanel.Name = "FourthPanel"
        '
        'SecondButton
        '
        Me.SecondButton.Location = New System.Drawing.Point(4060, 2)
        Me.SecondButton.Size = New System.Drawing.Size(90, 28)
        Me.SecondButton.Name = "SecondButton"
        '
        'ThirdLabel
        '
        Me.ThirdLabel.Location = New System.Drawing.Point(4154, 2)
        Me.ThirdLabel.Size = New System.Drawing.Size(120, 20)
        Me.ThirdLabel.Name = "ThirdLabel"
        Me.MainPanel.Controls.Add(Me.saveButton)
        Me.MainPanel.Controls.Add(Me.printButton)
        Me.MainPanel.Controls.Add(Me.nextPageButton)
        Me.MainPanel.Controls.Add(Me.prevPageButton)
        Me.MainPanel.Controls.Add(Me.copyButton)
        Me.MainPanel.Controls.Add(Me.RecentButton)
        Me.MainPanel.Controls.Add(Me.FavoritesButton)
        Me.MainPanel.Controls.Add(Me.CurrentButton)
        Me.MainPanel.Controls.Add(Me.ApplyButton)
        Me.MainPanel.Controls.Add(Me.BackButton)
        Me.MainPanel.Controls.Add(Me.BrowseButton)
        Me.MainPanel.Controls.Add(Me.CancelButton)
        Me.MainPanel.Controls.Add(Me.ClearButton)
        Me.MainPanel.Controls.Add(Me.CollapseButton)
        Me.MainPanel.Controls.Add(Me.CommentPanel)
        Me.MainPanel.Controls.Add(Me.LogoPictureBox)
        Me.MainPanel.Controls.Add(Me.NavigationPanel)
        Me.MainPanel.Controls.Add(Me.NextButton)
        Me.MainPanel.Controls.Add(Me.OkButton)
        Me.MainPanel.Controls.Add(Me.OutputHelpButton)
        Me.MainPanel.Controls.Add(Me.PreviewButton)
        Me.MainPanel.Controls.Add(Me.PurchaseButton)
        Me.MainPanel.Controls.Add(Me.RefreshButton)
        Me.MainPanel.Controls.Add(Me.ResetButton)
        Me.MainPanel.Controls.Add(Me.RulerPanel)
        Me.MainPanel.Controls.Add(Me.SearchPanel)
        Me.MainPanel.Controls.Add(Me.SettingsButton)
        Me.MainPanel.Controls.Add(Me.ShortcutButton)
        Me.MainPanel.Controls.Add(Me.ShowGridCheckBox)
        Me.MainPanel.Controls.Add(Me.StatusLabel)
        Me.MainPanel.Controls.Add(Me.ZoomInButton)
        Me.MainPanel.Controls.Add(Me.Button)
        Me.MainPanel.Controls.Add(Me.FirstButton)
        Me.MainPanel.Controls.Add(Me.FirstPanel)
        Me.MainPanel.Controls.Add(Me.FourthPanel)
        Me.MainPanel.Controls.Add(Me.SecondButton)
        Me.MainPanel.Controls.Add(Me.ThirdLabel)
        '
        'OutputFrm
        '
        Me.ClientSize = New System.Drawing.Size(1130, 830)
        Me.Controls.Add(Me.ContentSplitter)
        Me.Controls.Add(Me.MainMenu)
        Me.MainMenuStrip = Me.MainMenu
        Me.Name = "OutputFrm"
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.ContentSplitter.Panel1.ResumeLayout(False)
        Me.ContentSplitter.Panel2.ResumeLayout(False)
        CType(Me.ContentSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
End Namespace
