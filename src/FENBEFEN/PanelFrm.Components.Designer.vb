Namespace FENBEFEN
Partial Public NotInheritable Class PanelFrm
    Inherits System.Windows.Forms.Form

    ' Controls the code uses and no other part of the class declares.
    Friend WithEvents MainSplitter As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainerA As RENLEVO1.SplitContainerNC
    Friend WithEvents AboutMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ApplyButton As RENLEVO1.ButtonOrange
    Friend WithEvents ButtonA As RENLEVO1.ButtonNC
    Friend WithEvents ButtonOrangeA As RENLEVO1.ButtonOrange
    Friend WithEvents ButtonOrangeA2 As RENLEVO1.ButtonOrange
    Friend WithEvents ButtonOrangeB As RENLEVO1.ButtonOrange
    Friend WithEvents ButtonOrangeB2 As RENLEVO1.ButtonOrange
    Friend WithEvents ButtonOrangeC As RENLEVO1.ButtonOrange
    Friend WithEvents ButtonOrangeC2 As RENLEVO1.ButtonOrange
    Friend WithEvents ButtonOrangeD As RENLEVO1.ButtonOrange
    Friend WithEvents ButtonOrangeE As RENLEVO1.ButtonOrange
    Friend WithEvents ButtonOrangeF As RENLEVO1.ButtonOrange
    Friend WithEvents ButtonOrangeG As RENLEVO1.ButtonOrange
    Friend WithEvents ButtonOrangeH As RENLEVO1.ButtonOrange
    Friend WithEvents ButtonOrangeI As RENLEVO1.ButtonOrange
    Friend WithEvents ButtonOrangeJ As RENLEVO1.ButtonOrange
    Friend WithEvents ButtonOrangeK As RENLEVO1.ButtonOrange
    Friend WithEvents ButtonOrangeL As RENLEVO1.ButtonOrange
    Friend WithEvents ButtonOrangeM As RENLEVO1.ButtonOrange
    Friend WithEvents ButtonOrangeN As RENLEVO1.ButtonOrange
    Friend WithEvents ButtonOrangeO As RENLEVO1.ButtonOrange
    Friend Shadows WithEvents CancelButton As RENLEVO1.ButtonOrange
    Friend WithEvents CaptionLabel As RENLEVO1.LabelNC
    Friend WithEvents CheckedListBox As System.Windows.Forms.CheckedListBox
    Friend WithEvents ClickMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClickMenuItemE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseButton As RENLEVO1.ButtonOrange
    Friend Shadows WithEvents ContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CurvedPanelBottom As RENLEVO1.PanelCurvedNC
    Friend WithEvents CurvedPanelLeft As RENLEVO1.PanelCurvedNC
    Friend WithEvents CurvedPanelRight As RENLEVO1.PanelCurvedNC
    Friend WithEvents EditMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EnabledCheckBox As RENLEVO1.CheckBoxNC
    Friend WithEvents ExitMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportButton As RENLEVO1.ButtonOrange
    Friend WithEvents FilterComboBox As RENLEVO1.ComboBoxNC
    Friend WithEvents FooterPanel2 As RENLEVO1.PanelNC
    Friend WithEvents FooterPanel3 As RENLEVO1.PanelNC
    Friend WithEvents GreenButton As RENLEVO1.ButtonGreen
    Friend WithEvents HeaderPanel As RENLEVO1.PanelNC
    Friend Shadows WithEvents HelpButton As RENLEVO1.ButtonOrange
    Friend WithEvents HelpMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HostPanel As RENLEVO1.PanelNC
    Friend WithEvents MainPanel2 As RENLEVO1.PanelNC
    Friend WithEvents MenuEntry08 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuEntry14 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemN As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemO As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemQ As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NavButton As RENLEVO1.ButtonNC
    Friend WithEvents OpenButton As RENLEVO1.ButtonOrange
    Friend WithEvents OpenMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PanelA As RENLEVO1.PanelNC
    Friend WithEvents PanelC As RENLEVO1.PanelNC
    Friend WithEvents PanelCurvedD As RENLEVO1.PanelCurvedNC
    Friend WithEvents PanelD As RENLEVO1.PanelNC
    Friend WithEvents PanelI As RENLEVO1.PanelNC
    Friend WithEvents PictureBox As RENLEVO1.PictureBoxNC
    Friend WithEvents PreviewPanel As RENLEVO1.PanelNC
    Friend WithEvents PrintButton As RENLEVO1.ButtonOrange
    Friend WithEvents RedButton As RENLEVO1.ButtonRed
    Friend WithEvents SaveButton As RENLEVO1.ButtonOrange
    Friend WithEvents SaveMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SearchTextBox As RENLEVO1.TextBoxNC
    Friend WithEvents SecondaryMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectionCheckBox As RENLEVO1.CheckBoxNC
    Friend WithEvents SeparatorE As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SettingsButton As RENLEVO1.ButtonOrange
    Friend WithEvents SidePanel2 As RENLEVO1.PanelNC
    Friend WithEvents StatusLabel2 As RENLEVO1.LabelNC
    Friend WithEvents SubtitleLabel As RENLEVO1.LabelNC
    Friend WithEvents TitleLabel As RENLEVO1.LabelNC
    Friend WithEvents ViewMenu As System.Windows.Forms.ToolStripMenuItem

    Friend Function GetAboutMenu() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_Run_RunProc
    End Function

    Friend Function GetAboutMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return AboutMenuItem
    End Function

    Friend Function GetApplyButton() As RENLEVO1.ButtonOrange
        Return ApplyButton
    End Function

    Friend Function GetButtonA() As RENLEVO1.ButtonNC
        Return ButtonA
    End Function

    Friend Function GetButtonOrangeA() As RENLEVO1.ButtonOrange
        Return ButtonOrangeA
    End Function

    Friend Function GetButtonOrangeA2() As RENLEVO1.ButtonOrange
        Return ButtonOrangeA2
    End Function

    Friend Function GetButtonOrangeB() As RENLEVO1.ButtonOrange
        Return ButtonOrangeB
    End Function

    Friend Function GetButtonOrangeB2() As RENLEVO1.ButtonOrange
        Return ButtonOrangeB2
    End Function

    Friend Function GetButtonOrangeC() As RENLEVO1.ButtonOrange
        Return ButtonOrangeC
    End Function

    Friend Function GetButtonOrangeC2() As RENLEVO1.ButtonOrange
        Return ButtonOrangeC2
    End Function

    Friend Function GetButtonOrangeD() As RENLEVO1.ButtonOrange
        Return ButtonOrangeD
    End Function

    Friend Function GetButtonOrangeE() As RENLEVO1.ButtonOrange
        Return ButtonOrangeE
    End Function

    Friend Function GetButtonOrangeF() As RENLEVO1.ButtonOrange
        Return ButtonOrangeF
    End Function

    Friend Function GetButtonOrangeG() As RENLEVO1.ButtonOrange
        Return ButtonOrangeG
    End Function

    Friend Function GetButtonOrangeH() As RENLEVO1.ButtonOrange
        Return ButtonOrangeH
    End Function

    Friend Function GetButtonOrangeI() As RENLEVO1.ButtonOrange
        Return ButtonOrangeI
    End Function

    Friend Function GetButtonOrangeJ() As RENLEVO1.ButtonOrange
        Return ButtonOrangeJ
    End Function

    Friend Function GetButtonOrangeK() As RENLEVO1.ButtonOrange
        Return ButtonOrangeK
    End Function

    Friend Function GetButtonOrangeL() As RENLEVO1.ButtonOrange
        Return ButtonOrangeL
    End Function

    Friend Function GetButtonOrangeM() As RENLEVO1.ButtonOrange
        Return ButtonOrangeM
    End Function

    Friend Function GetButtonOrangeN() As RENLEVO1.ButtonOrange
        Return ButtonOrangeN
    End Function

    Friend Function GetButtonOrangeO() As RENLEVO1.ButtonOrange
        Return ButtonOrangeO
    End Function

    Friend Function GetCancelButton() As RENLEVO1.ButtonOrange
        Return CancelButton
    End Function

    Friend Function GetCaptionLabel() As RENLEVO1.LabelNC
        Return CaptionLabel
    End Function

    Friend Function GetCheckedListBox() As System.Windows.Forms.CheckedListBox
        Return CheckedListBox
    End Function

    Friend Function GetClickMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return ClickMenuItem
    End Function

    Friend Function GetClickMenuItemE() As System.Windows.Forms.ToolStripMenuItem
        Return ClickMenuItemE
    End Function

    Friend Function GetCloseButton() As RENLEVO1.ButtonOrange
        Return CloseButton
    End Function

    Friend Function GetContextMenuStrip() As System.Windows.Forms.ContextMenuStrip
        Return ContextMenuStrip
    End Function

    Friend Function GetCurvedPanelBottom() As RENLEVO1.PanelCurvedNC
        Return CurvedPanelBottom
    End Function

    Friend Function GetCurvedPanelLeft() As RENLEVO1.PanelCurvedNC
        Return CurvedPanelLeft
    End Function

    Friend Function GetCurvedPanelRight() As RENLEVO1.PanelCurvedNC
        Return CurvedPanelRight
    End Function

    Friend Function GetEditMenu() As System.Windows.Forms.ToolStripMenuItem
        Return EditMenu
    End Function

    Friend Function GetEnabledCheckBox() As RENLEVO1.CheckBoxNC
        Return EnabledCheckBox
    End Function

    Friend Function GetExitMenu() As System.Windows.Forms.ToolStripMenuItem
        Return ExitMenu
    End Function

    Friend Function GetExportButton() As RENLEVO1.ButtonOrange
        Return ExportButton
    End Function

    Friend Function GetFilterComboBox() As RENLEVO1.ComboBoxNC
        Return FilterComboBox
    End Function

    Friend Function GetFooterPanel2() As RENLEVO1.PanelNC
        Return FooterPanel2
    End Function

    Friend Function GetFooterPanel3() As RENLEVO1.PanelNC
        Return FooterPanel3
    End Function

    Friend Function GetGreenButton() As RENLEVO1.ButtonGreen
        Return GreenButton
    End Function

    Friend Function GetHeaderPanel() As RENLEVO1.PanelNC
        Return HeaderPanel
    End Function

    Friend Function GetHelpButton() As RENLEVO1.ButtonOrange
        Return HelpButton
    End Function

    Friend Function GetHelpMenu() As System.Windows.Forms.ToolStripMenuItem
        Return HelpMenu
    End Function

    Friend Function GetHostPanel() As RENLEVO1.PanelNC
        Return HostPanel
    End Function

    Friend Function GetOptionsMenu() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_File_Options
    End Function

    Friend Function GetMainPanel2() As RENLEVO1.PanelNC
        Return MainPanel2
    End Function

    Friend Function GetMainSplitter() As System.Windows.Forms.SplitContainer
        Return MainSplitter
    End Function

    Friend Function GetMenuEntry08() As System.Windows.Forms.ToolStripMenuItem
        Return MenuEntry08
    End Function

    Friend Function GetRecentMenu() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_File_Recent
    End Function

    Friend Function GetAutoSaveSettingsMenu() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_File_AutoSaveSettings
    End Function

    Friend Function GetMenuEntry14() As System.Windows.Forms.ToolStripMenuItem
        Return MenuEntry14
    End Function

    Friend Function GetMenuItemB() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItemB
    End Function

    Friend Function GetMenuItemC() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItemC
    End Function

    Friend Function GetMenuItemF() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItemF
    End Function

    Friend Function GetMenuItemL() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItemL
    End Function

    Friend Function GetMenuItemM() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItemM
    End Function

    Friend Function GetMenuItemN() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItemN
    End Function

    Friend Function GetMenuItemO() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItemO
    End Function

    Friend Function GetAbortMenu() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_Run_Abort
    End Function

    Friend Function GetMenuItemP() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItemP
    End Function

    Friend Function GetMenuItemQ() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItemQ
    End Function

    Friend Function GetMenuItemR() As System.Windows.Forms.ToolStripMenuItem
        Return MenuItemR
    End Function

    Friend Function GetLoadExampleMenu() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_File_LoadExample
    End Function

    Friend Function GetNavButton() As RENLEVO1.ButtonNC
        Return NavButton
    End Function

    Friend Function GetOpenButton() As RENLEVO1.ButtonOrange
        Return OpenButton
    End Function

    Friend Function GetOpenMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return OpenMenuItem
    End Function

    Friend Function GetPanelA() As RENLEVO1.PanelNC
        Return PanelA
    End Function

    Friend Function GetPanelC() As RENLEVO1.PanelNC
        Return PanelC
    End Function

    Friend Function GetPanelCurvedD() As RENLEVO1.PanelCurvedNC
        Return PanelCurvedD
    End Function

    Friend Function GetPanelD() As RENLEVO1.PanelNC
        Return PanelD
    End Function

    Friend Function GetPanelI() As RENLEVO1.PanelNC
        Return PanelI
    End Function

    Friend Function GetPictureBox() As RENLEVO1.PictureBoxNC
        Return PictureBox
    End Function

    Friend Function GetPreviewPanel() As RENLEVO1.PanelNC
        Return PreviewPanel
    End Function

    Friend Function GetPrintButton() As RENLEVO1.ButtonOrange
        Return PrintButton
    End Function

    Friend Function GetRedButton() As RENLEVO1.ButtonRed
        Return RedButton
    End Function

    Friend Function GetSaveButton() As RENLEVO1.ButtonOrange
        Return SaveButton
    End Function

    Friend Function GetSaveMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return SaveMenuItem
    End Function

    Friend Function GetSearchTextBox() As RENLEVO1.TextBoxNC
        Return SearchTextBox
    End Function

    Friend Function GetSecondaryMenuItem() As System.Windows.Forms.ToolStripMenuItem
        Return SecondaryMenuItem
    End Function

    Friend Function GetSelectionCheckBox() As RENLEVO1.CheckBoxNC
        Return SelectionCheckBox
    End Function

    Friend Function GetSeparatorE() As System.Windows.Forms.ToolStripSeparator
        Return SeparatorE
    End Function

    Friend Function GetSettingsButton() As RENLEVO1.ButtonOrange
        Return SettingsButton
    End Function

    Friend Function GetSidePanel2() As RENLEVO1.PanelNC
        Return SidePanel2
    End Function

    Friend Function GetSplitContainerA() As RENLEVO1.SplitContainerNC
        Return SplitContainerA
    End Function

    Friend Function GetStatusLabel2() As RENLEVO1.LabelNC
        Return StatusLabel2
    End Function

    Friend Function GetSubtitleLabel() As RENLEVO1.LabelNC
        Return SubtitleLabel
    End Function

    Friend Function GetTitleLabel() As RENLEVO1.LabelNC
        Return TitleLabel
    End Function

    Friend Function GetToolTip() As System.Windows.Forms.ToolTip
        Return ToolTip1
    End Function

    Friend Function GetCloseMenu() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_File_Close
    End Function

    Friend Function GetViewMenu() As System.Windows.Forms.ToolStripMenuItem
        Return ViewMenu
    End Function

    Friend Function GetRunMenu() As System.Windows.Forms.ToolStripMenuItem
        Return Menu_Run
    End Function

    Friend Sub SetButtonA(ByVal value As RENLEVO1.ButtonNC)
        ButtonA = value
    End Sub

    Friend Sub SetButtonOrangeO(ByVal value As RENLEVO1.ButtonOrange)
        ButtonOrangeO = value
    End Sub

    Friend Sub SetMainPanel(ByVal value As RENLEVO1.PanelNC)
        MainPanel2 = value
    End Sub

    Friend Sub SetToolTip(ByVal value As System.Windows.Forms.ToolTip)
        ToolTip1 = value
    End Sub

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Manual makes the form open at whatever Location is set before it is shown; without it,
        ' Windows chooses the position.
        StartPosition = Windows.Forms.FormStartPosition.Manual
        ' Both menus take the font of the item GetAboutMenuItem returns, so they match the
        ' program's other menus.
        RecentList.Font = GetAboutMenuItem().Font
        FavoritesList.Font = GetAboutMenuItem().Font

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on an explicit Dispose, never from the finalizer.
            If disposing Then
                If _components IsNot Nothing Then
                    _components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
        Me.RichTextBox_Notes = New System.Windows.Forms.RichTextBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.Context_Edit_Spreadsheet = New System.Windows.Forms.ContextMenuStrip()
        Me.RecentList = New System.Windows.Forms.ContextMenuStrip()
        Me.FavoritesList = New System.Windows.Forms.ContextMenuStrip()
        Me.CurrentsList = New System.Windows.Forms.ContextMenuStrip()
        Me.Menu_File = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_New = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_Open = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_Close = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_File_SaveTemplate = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_File_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Run = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Run_RunProc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem53 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem57 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Help_GuideMe = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Run_Abort = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_LoadExample = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_ToolBar = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View_ProcInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_About = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Support = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_LicenseKey = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_MoreHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_MoreHelp_References = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Help_Citation = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Help_Updates = New System.Windows.Forms.ToolStripMenuItem()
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
        Me.Menu_File_Options = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_UpdateNotes = New System.Windows.Forms.ToolStripMenuItem()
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
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Videos_ProcWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Help_Videos_GettingStarted = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Help_Videos_AllVideos = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_GettingStartedWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_View_HelpCenter = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Videos_GraphicsIntroduction = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Videos_PlotFillsColorsGradients = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Videos_PlotAxesGridLines = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Videos_PlotGroupsSymbols = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Videos_PlotLegends = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Videos_PlotTitlesLabels = New System.Windows.Forms.ToolStripMenuItem()
        Me.Spreadsheet_Menu_Undo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Spreadsheet_Menu_Redo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Spreadsheet_Menu_Separator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Spreadsheet_Menu_Cut = New System.Windows.Forms.ToolStripMenuItem()
        Me.Spreadsheet_Menu_Copy = New System.Windows.Forms.ToolStripMenuItem()
        Me.Spreadsheet_Menu_Paste = New System.Windows.Forms.ToolStripMenuItem()
        Me.Spreadsheet_Menu_Separator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Spreadsheet_Menu_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.Spreadsheet_Menu_Reset = New System.Windows.Forms.ToolStripMenuItem()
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
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_116_CombPlot_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_117_CombPlot2_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator29 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Graphics_ErrorBarCharts = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_088_ErrorBarCharts = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_111_ErrorBarCharts2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator28 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_391_ErrorBarChartsSum = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_392_ErrorBarCharts2Sum = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator47 = New System.Windows.Forms.ToolStripSeparator()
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
        Me.ToolStripSeparator49 = New System.Windows.Forms.ToolStripSeparator()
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
        Me.Menu_File_AutoSaveSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_Recent = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Run_OutputSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Run_CreatePageBreaks = New System.Windows.Forms.ToolStripMenuItem()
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
        Me.P_002_GLM = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_427_GLMFF = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_108_RMANOVA = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_004_MANOVA_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_027_DOE2LD_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_262_NonDetects_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator22 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_106_AUC_1 = New System.Windows.Forms.ToolStripMenuItem()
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
        Me.ToolStripSeparator109 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_302_BoxCoxLinReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator35 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_044_CanCorr_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_049_ItemAn1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator34 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_307_BlandAltman81 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_121_LinsCCC = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator103 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_398_CircCorr1a = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_CurveFitting = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_177_CurveFitGen_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_394_FracPolyReg = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_306_MicMent1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_017_CurveFitRPF = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_018_CurveFitRPS = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_020_CurveFitSF = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator110 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_356_RefInt = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_015_NonLinReg_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_013_CurveFitRPFM = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_014_CurveFitRPSM = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_011_FunctionPlot_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_019_ScatPlotMatCF_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Separator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_DescriptiveStats = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_024_DescStat_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_393_DescTables_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_397_DSSL2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_424_ClustMeans_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator158 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_164_CrossTab_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_166_FreqTables_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem68 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_300_BoxCox_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_023_DataScreening_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_287_DataSim_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem29 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_311_OutlierTest = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_331_NormalityTests = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator64 = New System.Windows.Forms.ToolStripSeparator()
        Me.AucItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_261_Circular_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToleranceIntervalItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator69 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_165_DescTables_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_DOE = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_304_RandLists = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator32 = New System.Windows.Forms.ToolStripSeparator()
        Me.DoeBibliographyItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_029_DOEFF = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_099_DOELS = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_030_DOERS = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_031_DOESD = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_032_DOET = New System.Windows.Forms.ToolStripMenuItem()
        Me.DoeTwoLevelItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_086_DOEDG = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem13 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_105_DOEDO = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem14 = New System.Windows.Forms.ToolStripSeparator()
        Me.DoeTwoLevelDesignItem = New System.Windows.Forms.ToolStripMenuItem()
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
        Me.P_053_PCA = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator112 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_044_CanCorr_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_047_ECov = New System.Windows.Forms.ToolStripMenuItem()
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
        Me.P_054_APReg = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_061_SWReg = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_159_SubSel = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_058_VarSel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem32 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_381_CLR0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_162_CoxReg_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_046_Discrim_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_384_GeoReg0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_390_LogReg_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_383_NegBinReg0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_160_PoiReg_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Regression_TimeSeries = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_286_MultRegSC1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_318_HarmReg1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator96 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_385_TSLS1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Analysis_Reliability = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_147_CumInc1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_150_KapMeier1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_151_LifeTable1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator88 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_162_CoxReg1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_103_WeibullReg1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator140 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_421_CoxRegNI_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_422_CoxRegSup_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_423_CoxRegEq_4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator89 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_101_BetaFit1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_102_WeibullFit1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_100_GammaFit1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator90 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_070_MHTest1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_083_Probit1e = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator91 = New System.Windows.Forms.ToolStripSeparator()
        Me.TolIntAltItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator128 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_426_ClustRates_5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_139_SurvParmConvTool1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_184_TimeCalc1b = New System.Windows.Forms.ToolStripMenuItem()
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
        Me.ToleranceIntervalMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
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
        Me.ToolStripSeparator137 = New System.Windows.Forms.ToolStripSeparator()
        Me.MethodComparisonToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_307_BlandAltman82 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem20 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Analysis_TwoWayTables = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_164_CrossTabs1b = New System.Windows.Forms.ToolStripMenuItem()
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
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuFileNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuFileOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuFileClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuFileSaveTemplate = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuRun = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuRunProc = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem53 = New System.Windows.Forms.ToolStripSeparator()
        Me.separatorToolStripMenuItem57 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuHelpGuideMe = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem22b = New System.Windows.Forms.ToolStripSeparator()
        Me.P_046_Discrim_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_155_Hotell1_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_154_Hotell2_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_004_MANOVA_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem23b = New System.Windows.Forms.ToolStripSeparator()
        Me.CorrespondenceAnalysisItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuLogLin1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.MultidimensionalScalingItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem21b = New System.Windows.Forms.ToolStripSeparator()
        Me.menuAnalysisNonDetects = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuNDAnova1e = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuNDReg1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisNonparametrics = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_305_CochransQ_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuOneWay23 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCumInc2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem132 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuOneWay2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuOneWay4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem133 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_001_ANOVA2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem44b = New System.Windows.Forms.ToolStripSeparator()
        Me.menuKapMeier5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuNonparamKTau = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCorr1h = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCrossTabs1c = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuNonparamKS = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuTTest2_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem85 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuDescStat1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuNormalityTests2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuTolInt1b2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuANOVA1W2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem117 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuKapMeier5b = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem75 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuMWU = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuTTest2_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuTTest2NI2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuTTest2NI2b = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuTTestEQ2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem141 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_145_CrossOver_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCrossOverNI2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCrossOverSup2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCrossOverEq2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuNonparamMcNemar = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuMcNemar2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCrossTabs1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCochransQ3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem37 = New System.Windows.Forms.ToolStripSeparator()
        Me.P_262_NonDetects_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem11 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuNonparamRand = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem36b = New System.Windows.Forms.ToolStripSeparator()
        Me.menuAnalysisTTestMultivariate = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_155_Hotell1_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_154_Hotell2_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem137 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuMethodComparison = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuBlandAltman82 = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem20 = New System.Windows.Forms.ToolStripSeparator()
        Me.Doe2ldItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAnalysisTwoWayTables = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCrossTabs1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_166_FreqTables_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem93 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuCochQ1d = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuLogLin1e = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuManHan1b = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem79b = New System.Windows.Forms.ToolStripSeparator()
        Me.menuAnalysisFindProc = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem26b = New System.Windows.Forms.ToolStripSeparator()
        Me.menuClustHeapMap = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsDendrograms = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHCluster2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuClustHeapMap2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGraphicsHeatMaps = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuClustHeapMap3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem96b = New System.Windows.Forms.ToolStripSeparator()
        Me.menu3DSurfacePlot3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.P_075_ContourPlot3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.separatorToolStripMenuItem4b = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Help_ThisProc = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_GuideMe_Start = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_GuideMe_Forward = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_GuideMe_Backward = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_LoadExample = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_ProcWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_PurchaseInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Videos_ThisProcVideo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_DemoVideo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_FeaturesVideo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_PASSHome = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Output = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_OutputGallery = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Spreadsheet = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_MoreHelp_QuickStart = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClickMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClickMenuItemE = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuEntry08 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuEntry14 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemB = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemC = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemF = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemL = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemM = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemN = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemO = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemP = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemQ = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemR = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SecondaryMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorE = New System.Windows.Forms.ToolStripSeparator()
        Me.ViewMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentButton = New RENLEVO1.DropDownButtonOrange()
        Me.FavoritesButton = New RENLEVO1.DropDownButtonOrange()
        Me.CurrentButton = New RENLEVO1.DropDownButtonOrange()
        Me.MainSplitter = New System.Windows.Forms.SplitContainer()
        Me.SplitContainerA = New RENLEVO1.SplitContainerNC()
        Me.ApplyButton = New RENLEVO1.ButtonOrange()
        Me.ButtonA = New RENLEVO1.ButtonNC()
        Me.ButtonOrangeA = New RENLEVO1.ButtonOrange()
        Me.ButtonOrangeA2 = New RENLEVO1.ButtonOrange()
        Me.ButtonOrangeB = New RENLEVO1.ButtonOrange()
        Me.ButtonOrangeB2 = New RENLEVO1.ButtonOrange()
        Me.ButtonOrangeC = New RENLEVO1.ButtonOrange()
        Me.ButtonOrangeC2 = New RENLEVO1.ButtonOrange()
        Me.ButtonOrangeD = New RENLEVO1.ButtonOrange()
        Me.ButtonOrangeE = New RENLEVO1.ButtonOrange()
        Me.ButtonOrangeF = New RENLEVO1.ButtonOrange()
        Me.ButtonOrangeG = New RENLEVO1.ButtonOrange()
        Me.ButtonOrangeH = New RENLEVO1.ButtonOrange()
        Me.ButtonOrangeI = New RENLEVO1.ButtonOrange()
        Me.ButtonOrangeJ = New RENLEVO1.ButtonOrange()
        Me.ButtonOrangeK = New RENLEVO1.ButtonOrange()
        Me.ButtonOrangeL = New RENLEVO1.ButtonOrange()
        Me.ButtonOrangeM = New RENLEVO1.ButtonOrange()
        Me.ButtonOrangeN = New RENLEVO1.ButtonOrange()
        Me.ButtonOrangeO = New RENLEVO1.ButtonOrange()
        Me.CancelButton = New RENLEVO1.ButtonOrange()
        Me.CaptionLabel = New RENLEVO1.LabelNC()
        Me.CheckedListBox = New System.Windows.Forms.CheckedListBox()
        Me.CloseButton = New RENLEVO1.ButtonOrange()
        Me.CurvedPanelBottom = New RENLEVO1.PanelCurvedNC()
        Me.CurvedPanelLeft = New RENLEVO1.PanelCurvedNC()
        Me.CurvedPanelRight = New RENLEVO1.PanelCurvedNC()
        Me.EnabledCheckBox = New RENLEVO1.CheckBoxNC()
        Me.ExportButton = New RENLEVO1.ButtonOrange()
        Me.FilterComboBox = New RENLEVO1.ComboBoxNC()
        Me.FooterPanel2 = New RENLEVO1.PanelNC()
        Me.FooterPanel3 = New RENLEVO1.PanelNC()
        Me.GreenButton = New RENLEVO1.ButtonGreen()
        Me.HeaderPanel = New RENLEVO1.PanelNC()
        Me.HelpButton = New RENLEVO1.ButtonOrange()
        Me.HostPanel = New RENLEVO1.PanelNC()
        Me.MainPanel2 = New RENLEVO1.PanelNC()
        Me.NavButton = New RENLEVO1.ButtonNC()
        Me.OpenButton = New RENLEVO1.ButtonOrange()
        Me.PanelA = New RENLEVO1.PanelNC()
        Me.PanelC = New RENLEVO1.PanelNC()
        Me.PanelCurvedD = New RENLEVO1.PanelCurvedNC()
        Me.PanelD = New RENLEVO1.PanelNC()
        Me.PanelI = New RENLEVO1.PanelNC()
        Me.PictureBox = New RENLEVO1.PictureBoxNC()
        Me.PreviewPanel = New RENLEVO1.PanelNC()
        Me.PrintButton = New RENLEVO1.ButtonOrange()
        Me.RedButton = New RENLEVO1.ButtonRed()
        Me.SaveButton = New RENLEVO1.ButtonOrange()
        Me.SearchTextBox = New RENLEVO1.TextBoxNC()
        Me.SelectionCheckBox = New RENLEVO1.CheckBoxNC()
        Me.SettingsButton = New RENLEVO1.ButtonOrange()
        Me.SidePanel2 = New RENLEVO1.PanelNC()
        Me.StatusLabel2 = New RENLEVO1.LabelNC()
        Me.SubtitleLabel = New RENLEVO1.LabelNC()
        Me.TitleLabel = New RENLEVO1.LabelNC()
        Me.ContextMenuStrip = New System.Windows.Forms.ContextMenuStrip()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.MainSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplitter.Panel1.SuspendLayout()
        Me.MainSplitter.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_File, Me.Menu_Run, Me.Menu_Help, Me.Menu_Window, Me.Menu_UpdateNotes, Me.Menu_Tools, Me.Menu_Graphics, Me.Menu_Analysis, Me.EditMenu, Me.ExitMenu, Me.MenuEntry08, Me.MenuEntry14})
        Me.MenuStrip1.Name = "MenuStrip1"
        '
        'Context_Edit_Spreadsheet
        '
        Me.Context_Edit_Spreadsheet.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Spreadsheet_Menu_Undo, Me.Spreadsheet_Menu_Redo, Me.Spreadsheet_Menu_Separator1, Me.Spreadsheet_Menu_Cut, Me.Spreadsheet_Menu_Copy, Me.Spreadsheet_Menu_Paste, Me.Spreadsheet_Menu_Separator2, Me.Spreadsheet_Menu_Delete, Me.Spreadsheet_Menu_Reset})
        Me.Context_Edit_Spreadsheet.Name = "Context_Edit_Spreadsheet"
        '
        'Menu_File
        '
        Me.Menu_File.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_File_New, Me.Menu_File_Open, Me.Menu_File_Close, Me.MenuSeparator1, Me.Menu_File_SaveTemplate, Me.MenuSeparator2, Me.Menu_File_Exit, Me.Menu_File_LoadExample, Me.Menu_File_Options, Me.ToolStripMenuItem6, Me.Menu_File_AutoSaveSettings, Me.Menu_File_Recent, Me.ToolStripMenuItem8})
        Me.Menu_File.Name = "Menu_File"
        Me.Menu_File.Text = "File"
        '
        'Menu_File_New
        '
        Me.Menu_File_New.Name = "Menu_File_New"
        Me.Menu_File_New.Text = "New"
        '
        'Menu_File_Open
        '
        Me.Menu_File_Open.Name = "Menu_File_Open"
        Me.Menu_File_Open.Text = "Open"
        '
        'Menu_File_Close
        '
        Me.Menu_File_Close.Name = "Menu_File_Close"
        Me.Menu_File_Close.Text = "Close"
        '
        'MenuSeparator1
        '
        Me.MenuSeparator1.Name = "MenuSeparator1"
        '
        'Menu_File_SaveTemplate
        '
        Me.Menu_File_SaveTemplate.Name = "Menu_File_SaveTemplate"
        Me.Menu_File_SaveTemplate.Text = "Save Template"
        '
        'MenuSeparator2
        '
        Me.MenuSeparator2.Name = "MenuSeparator2"
        '
        'Menu_File_Exit
        '
        Me.Menu_File_Exit.Name = "Menu_File_Exit"
        Me.Menu_File_Exit.Text = "Exit"
        '
        'Menu_Run
        '
        Me.Menu_Run.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Run_RunProc, Me.Menu_Run_Abort, Me.ToolStripMenuItem53, Me.Menu_Run_OutputSettings, Me.ToolStripMenuItem57, Me.Menu_Run_CreatePageBreaks})
        Me.Menu_Run.Name = "Menu_Run"
        Me.Menu_Run.Text = "Run"
        '
        'Menu_Run_RunProc
        '
        Me.Menu_Run_RunProc.Name = "Menu_Run_RunProc"
        Me.Menu_Run_RunProc.Text = "Run Proc"
        '
        'ToolStripMenuItem53
        '
        Me.ToolStripMenuItem53.Name = "ToolStripMenuItem53"
        '
        'ToolStripMenuItem57
        '
        Me.ToolStripMenuItem57.Name = "ToolStripMenuItem57"
        '
        'Menu_Help_GuideMe
        '
        Me.Menu_Help_GuideMe.Name = "Menu_Help_GuideMe"
        Me.Menu_Help_GuideMe.Text = "Guide Me"
        '
        'Menu_Run_Abort
        '
        Me.Menu_Run_Abort.Name = "Menu_Run_Abort"
        Me.Menu_Run_Abort.Text = "Abort"
        '
        'Menu_File_LoadExample
        '
        Me.Menu_File_LoadExample.Name = "Menu_File_LoadExample"
        Me.Menu_File_LoadExample.Text = "Load Example"
        '
        'ViewToolStripMenuItem
        '
        Me.ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
        Me.ViewToolStripMenuItem.Text = "View"
        '
        'Menu_View_ToolBar
        '
        Me.Menu_View_ToolBar.Name = "Menu_View_ToolBar"
        Me.Menu_View_ToolBar.Text = "Tool Bar"
        '
        'Menu_View_ProcInfo
        '
        Me.Menu_View_ProcInfo.Name = "Menu_View_ProcInfo"
        Me.Menu_View_ProcInfo.Text = "Proc Info"
        '
        'Menu_Help
        '
        Me.Menu_Help.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Help_GuideMe, Me.Menu_Help_About, Me.Menu_Help_Support, Me.Menu_Help_LicenseKey, Me.Menu_Help_MoreHelp, Me.Menu_Help_Citation, Me.ToolStripMenuItem4, Me.Menu_Help_Updates, Me.Menu_Help_ContactUs, Me.ToolStripMenuItem2, Me.Menu_Help_Videos_ProcWindow, Me.ToolStripSeparator17, Me.Menu_Help_Videos_GettingStarted, Me.ToolStripSeparator18, Me.Menu_Help_Videos_AllVideos, Me.Menu_Help_GettingStartedWindow, Me.ToolStripSeparator19, Me.Menu_View_HelpCenter, Me.Menu_Help_Videos_GraphicsIntroduction, Me.Menu_Help_Videos_PlotFillsColorsGradients, Me.Menu_Help_Videos_PlotAxesGridLines, Me.Menu_Help_Videos_PlotGroupsSymbols, Me.Menu_Help_Videos_PlotLegends, Me.Menu_Help_Videos_PlotTitlesLabels, Me.menuHelpGuideMe, Me.Menu_Help_ThisProc, Me.Menu_Help_LoadExample, Me.Menu_Help_ProcWindow, Me.Menu_Help_PurchaseInfo, Me.Menu_Help_Videos_ThisProcVideo, Me.Menu_Help_DemoVideo, Me.Menu_Help_FeaturesVideo})
        Me.Menu_Help.Name = "Menu_Help"
        Me.Menu_Help.Text = "Help"
        '
        'Menu_Help_About
        '
        Me.Menu_Help_About.Name = "Menu_Help_About"
        Me.Menu_Help_About.Text = "About"
        '
        'Menu_Help_Support
        '
        Me.Menu_Help_Support.Name = "Menu_Help_Support"
        Me.Menu_Help_Support.Text = "Support"
        '
        'Menu_Help_LicenseKey
        '
        Me.Menu_Help_LicenseKey.Name = "Menu_Help_LicenseKey"
        Me.Menu_Help_LicenseKey.Text = "License Key"
        '
        'Menu_Help_MoreHelp
        '
        Me.Menu_Help_MoreHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Help_MoreHelp_References, Me.ToolStripMenuItem3, Me.Menu_Help_MoreHelp_QuickStart})
        Me.Menu_Help_MoreHelp.Name = "Menu_Help_MoreHelp"
        Me.Menu_Help_MoreHelp.Text = "More Help"
        '
        'Menu_Help_MoreHelp_References
        '
        Me.Menu_Help_MoreHelp_References.Name = "Menu_Help_MoreHelp_References"
        Me.Menu_Help_MoreHelp_References.Text = "References"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        '
        'Menu_Help_Citation
        '
        Me.Menu_Help_Citation.Name = "Menu_Help_Citation"
        Me.Menu_Help_Citation.Text = "Citation"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        '
        'Menu_Help_Updates
        '
        Me.Menu_Help_Updates.Name = "Menu_Help_Updates"
        Me.Menu_Help_Updates.Text = "Updates"
        '
        'Menu_Window
        '
        Me.Menu_Window.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem5, Me.Menu_Window_Separator2, Me.Menu_Window_Favorites, Me.Menu_Window_Recent, Me.Menu_Window_Separator, Me.Menu_Window_Last1, Me.Menu_Window_Last2, Me.Menu_Window_Last3, Me.Menu_Window_Last4, Me.Menu_Window_Last5, Me.Menu_Window_Last6, Me.Menu_Window_PASSHome, Me.Menu_Window_Output, Me.Menu_Window_OutputGallery, Me.ToolStripSeparator54, Me.Menu_Window_OutputSaved1, Me.Menu_Window_OutputSaved2, Me.Menu_Window_OutputSaved3, Me.Menu_Window_OutputSaved4, Me.Menu_Window_OutputSaved5, Me.Menu_Window_Spreadsheet})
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
        'Menu_File_Options
        '
        Me.Menu_File_Options.Name = "Menu_File_Options"
        Me.Menu_File_Options.Text = "Options"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        '
        'Menu_UpdateNotes
        '
        Me.Menu_UpdateNotes.Name = "Menu_UpdateNotes"
        Me.Menu_UpdateNotes.Text = "Update Notes"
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
        Me.Menu_Tools_Macros.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_200_MacroHome, Me.Menu_Tools_Macros_Play, Me.ToolStripSeparator16, Me.ToolStripMenuItem1})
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
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Text = "1"
        '
        'Menu_Help_Videos_ProcWindow
        '
        Me.Menu_Help_Videos_ProcWindow.Name = "Menu_Help_Videos_ProcWindow"
        Me.Menu_Help_Videos_ProcWindow.Text = "Videos Proc Window"
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        '
        'Menu_Help_Videos_GettingStarted
        '
        Me.Menu_Help_Videos_GettingStarted.Name = "Menu_Help_Videos_GettingStarted"
        Me.Menu_Help_Videos_GettingStarted.Text = "Videos Getting Started"
        '
        'ToolStripSeparator18
        '
        Me.ToolStripSeparator18.Name = "ToolStripSeparator18"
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
        'ToolStripSeparator19
        '
        Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
        '
        'Menu_View_HelpCenter
        '
        Me.Menu_View_HelpCenter.Name = "Menu_View_HelpCenter"
        Me.Menu_View_HelpCenter.Text = "Help Center"
        '
        'Menu_Help_Videos_GraphicsIntroduction
        '
        Me.Menu_Help_Videos_GraphicsIntroduction.Name = "Menu_Help_Videos_GraphicsIntroduction"
        Me.Menu_Help_Videos_GraphicsIntroduction.Text = "Videos Graphics Introduction"
        '
        'Menu_Help_Videos_PlotFillsColorsGradients
        '
        Me.Menu_Help_Videos_PlotFillsColorsGradients.Name = "Menu_Help_Videos_PlotFillsColorsGradients"
        Me.Menu_Help_Videos_PlotFillsColorsGradients.Text = "Videos Plot Fills Colors Gradients"
        '
        'Menu_Help_Videos_PlotAxesGridLines
        '
        Me.Menu_Help_Videos_PlotAxesGridLines.Name = "Menu_Help_Videos_PlotAxesGridLines"
        Me.Menu_Help_Videos_PlotAxesGridLines.Text = "Videos Plot Axes Grid Lines"
        '
        'Menu_Help_Videos_PlotGroupsSymbols
        '
        Me.Menu_Help_Videos_PlotGroupsSymbols.Name = "Menu_Help_Videos_PlotGroupsSymbols"
        Me.Menu_Help_Videos_PlotGroupsSymbols.Text = "Videos Plot Groups Symbols"
        '
        'Menu_Help_Videos_PlotLegends
        '
        Me.Menu_Help_Videos_PlotLegends.Name = "Menu_Help_Videos_PlotLegends"
        Me.Menu_Help_Videos_PlotLegends.Text = "Videos Plot Legends"
        '
        'Menu_Help_Videos_PlotTitlesLabels
        '
        Me.Menu_Help_Videos_PlotTitlesLabels.Name = "Menu_Help_Videos_PlotTitlesLabels"
        Me.Menu_Help_Videos_PlotTitlesLabels.Text = "Videos Plot Titles Labels"
        '
        'Spreadsheet_Menu_Undo
        '
        Me.Spreadsheet_Menu_Undo.Name = "Spreadsheet_Menu_Undo"
        Me.Spreadsheet_Menu_Undo.Text = "Spreadsheet Menu Undo"
        '
        'Spreadsheet_Menu_Redo
        '
        Me.Spreadsheet_Menu_Redo.Name = "Spreadsheet_Menu_Redo"
        Me.Spreadsheet_Menu_Redo.Text = "Spreadsheet Menu Redo"
        '
        'Spreadsheet_Menu_Separator1
        '
        Me.Spreadsheet_Menu_Separator1.Name = "Spreadsheet_Menu_Separator1"
        '
        'Spreadsheet_Menu_Cut
        '
        Me.Spreadsheet_Menu_Cut.Name = "Spreadsheet_Menu_Cut"
        Me.Spreadsheet_Menu_Cut.Text = "Spreadsheet Menu Cut"
        '
        'Spreadsheet_Menu_Copy
        '
        Me.Spreadsheet_Menu_Copy.Name = "Spreadsheet_Menu_Copy"
        Me.Spreadsheet_Menu_Copy.Text = "Spreadsheet Menu Copy"
        '
        'Spreadsheet_Menu_Paste
        '
        Me.Spreadsheet_Menu_Paste.Name = "Spreadsheet_Menu_Paste"
        Me.Spreadsheet_Menu_Paste.Text = "Spreadsheet Menu Paste"
        '
        'Spreadsheet_Menu_Separator2
        '
        Me.Spreadsheet_Menu_Separator2.Name = "Spreadsheet_Menu_Separator2"
        '
        'Spreadsheet_Menu_Delete
        '
        Me.Spreadsheet_Menu_Delete.Name = "Spreadsheet_Menu_Delete"
        Me.Spreadsheet_Menu_Delete.Text = "Spreadsheet Menu Delete"
        '
        'Spreadsheet_Menu_Reset
        '
        Me.Spreadsheet_Menu_Reset.Name = "Spreadsheet_Menu_Reset"
        Me.Spreadsheet_Menu_Reset.Text = "Spreadsheet Menu Reset"
        '
        'Menu_Graphics
        '
        Me.Menu_Graphics.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Graphics_BarCharts, Me.Menu_Graphics_BoxPlots, Me.Menu_Graphics_Circular, Me.Menu_Graphics_Contour, Me.Menu_Graphics_CurveFitting, Me.Menu_Graphics_DensityPlots, Me.Menu_Graphics_DotPlots, Me.Menu_Graphics_ErrorBarCharts, Me.Menu_Graphics_Forecasting, Me.Menu_Graphics_ForestPlots, Me.Menu_Graphics_Histograms, Me.Menu_Graphics_LinePlots, Me.Menu_Graphics_PercentilePlots, Me.Menu_Graphics_ProbabilityPlots, Me.Menu_Graphics_QCCharts, Me.Menu_Graphics_ROC, Me.Menu_Graphics_ScatterPlots, Me.Menu_Graphics_StemLeaf, Me.Menu_Graphics_SurfacePlots, Me.Menu_Graphics_TimeSeries, Me.Menu_Graphics_3DPlots, Me.Menu_Graphics_FindProc, Me.Menu_Graphics_Dendrograms, Me.Menu_Graphics_HeatMaps, Me.menuGraphicsDendrograms, Me.menuGraphicsHeatMaps})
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
        Me.Menu_Graphics_DotPlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_076_DotPlot, Me.P_112_DotPlot2, Me.ToolStripSeparator5, Me.P_116_CombPlot_3, Me.P_117_CombPlot2_3, Me.ToolStripSeparator29})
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
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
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
        Me.Menu_Graphics_ErrorBarCharts.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_088_ErrorBarCharts, Me.P_111_ErrorBarCharts2, Me.ToolStripSeparator28, Me.P_391_ErrorBarChartsSum, Me.P_392_ErrorBarCharts2Sum, Me.ToolStripSeparator47, Me.P_387_ScatPlotError_2, Me.P_388_ScatPlotErrorSummary_2, Me.ToolStripSeparator68, Me.P_116_CombPlot_4, Me.P_117_CombPlot2_4, Me.ToolStripSeparator21})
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
        'ToolStripSeparator47
        '
        Me.ToolStripSeparator47.Name = "ToolStripSeparator47"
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
        Me.Menu_Graphics_SurfacePlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_092_3DSurfacePlot_2, Me.ToolStripMenuItem15, Me.P_075_ContourPlot2, Me.P_028_RSReg1c, Me.ToolStripSeparator49})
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
        'ToolStripSeparator49
        '
        Me.ToolStripSeparator49.Name = "ToolStripSeparator49"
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
        'Menu_File_AutoSaveSettings
        '
        Me.Menu_File_AutoSaveSettings.Name = "Menu_File_AutoSaveSettings"
        Me.Menu_File_AutoSaveSettings.Text = "Auto Save Settings"
        '
        'Menu_File_Recent
        '
        Me.Menu_File_Recent.Name = "Menu_File_Recent"
        Me.Menu_File_Recent.Text = "Recent"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        '
        'Menu_Run_OutputSettings
        '
        Me.Menu_Run_OutputSettings.Name = "Menu_Run_OutputSettings"
        Me.Menu_Run_OutputSettings.Text = "Output Settings"
        '
        'Menu_Run_CreatePageBreaks
        '
        Me.Menu_Run_CreatePageBreaks.Name = "Menu_Run_CreatePageBreaks"
        Me.Menu_Run_CreatePageBreaks.Text = "Create Page Breaks"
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
        Me.Menu_Analysis.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Analysis_ANOVA, Me.Menu_Analysis_MASSAppraisal, Me.Menu_Analysis_Clustering, Me.Menu_Analysis_Correlation, Me.Menu_Analysis_CurveFitting, Me.Menu_Analysis_DescriptiveStats, Me.Menu_Analysis_DOE, Me.Menu_Analysis_DiagnosticTests, Me.Menu_Analysis_DistFit, Me.Menu_Analysis_Forecasting, Me.Menu_Analysis_ItemAnalysis, Me.Menu_Analysis_MetaAnal, Me.Menu_Analysis_MethodComp, Me.Menu_Analysis_MixedModels, Me.Menu_Analysis_Multivariate, Me.Menu_Analysis_NonDetects, Me.Menu_Analysis_Nonparametrics, Me.Menu_Analysis_OperRes, Me.Menu_Analysis_Proportions, Me.Menu_Analysis_QC, Me.Menu_Analysis_RefIntervals, Me.Menu_Analysis_Regression, Me.Menu_Analysis_Reliability, Me.Menu_Analysis_ROC, Me.Menu_Analysis_Survey, Me.Menu_Analysis_Survival, Me.Menu_Analysis_TimeSeries, Me.Menu_Analysis_TTest, Me.Menu_Analysis_TwoWayTables, Me.Menu_Analysis_FindProc, Me.ToolStripMenuItem26, Me.P_282_ClustHeapMap, Me.menuAnalysisNonDetects, Me.menuAnalysisNonparametrics, Me.menuAnalysisTwoWayTables, Me.menuAnalysisFindProc, Me.separatorToolStripMenuItem26b})
        Me.Menu_Analysis.Name = "Menu_Analysis"
        Me.Menu_Analysis.Text = "Analysis"
        '
        'Menu_Analysis_ANOVA
        '
        Me.Menu_Analysis_ANOVA.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_005_ANOVA1W_1, Me.P_301_BoxCox1Way, Me.ToolStripMenuItem66, Me.P_430_ANCOVA2G_1, Me.P_429_ANCOVA1W_1, Me.ToolStripSeparator155, Me.P_001_ANOVA, Me.P_002_GLM, Me.P_427_GLMFF, Me.P_108_RMANOVA, Me.ToolStripSeparator1, Me.P_004_MANOVA_2, Me.ToolStripSeparator2, Me.P_027_DOE2LD_1, Me.P_262_NonDetects_1, Me.ToolStripSeparator22, Me.P_106_AUC_1})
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
        'P_002_GLM
        '
        Me.P_002_GLM.Name = "P_002_GLM"
        Me.P_002_GLM.Text = "GLM"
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
        'P_027_DOE2LD_1
        '
        Me.P_027_DOE2LD_1.Name = "P_027_DOE2LD_1"
        Me.P_027_DOE2LD_1.Text = "DOE2 LD"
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
        'P_106_AUC_1
        '
        Me.P_106_AUC_1.Name = "P_106_AUC_1"
        Me.P_106_AUC_1.Text = "AUC"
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
        Me.Menu_Analysis_Correlation.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_374_Corr1f, Me.P_153_LinReg_2, Me.P_056_CorrMat_1, Me.P_303_PtBiserialCorr9, Me.ToolStripSeparator109, Me.P_302_BoxCoxLinReg1, Me.ToolStripSeparator35, Me.P_044_CanCorr_2, Me.P_049_ItemAn1d, Me.ToolStripSeparator34, Me.P_307_BlandAltman81, Me.P_121_LinsCCC, Me.ToolStripSeparator103, Me.P_398_CircCorr1a})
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
        'ToolStripSeparator109
        '
        Me.ToolStripSeparator109.Name = "ToolStripSeparator109"
        '
        'P_302_BoxCoxLinReg1
        '
        Me.P_302_BoxCoxLinReg1.Name = "P_302_BoxCoxLinReg1"
        Me.P_302_BoxCoxLinReg1.Text = "Box Cox Lin Reg1"
        '
        'ToolStripSeparator35
        '
        Me.ToolStripSeparator35.Name = "ToolStripSeparator35"
        '
        'P_044_CanCorr_2
        '
        Me.P_044_CanCorr_2.Name = "P_044_CanCorr_2"
        Me.P_044_CanCorr_2.Text = "Can Corr"
        '
        'P_049_ItemAn1d
        '
        Me.P_049_ItemAn1d.Name = "P_049_ItemAn1d"
        Me.P_049_ItemAn1d.Text = "Item An1d"
        '
        'ToolStripSeparator34
        '
        Me.ToolStripSeparator34.Name = "ToolStripSeparator34"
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
        'ToolStripSeparator103
        '
        Me.ToolStripSeparator103.Name = "ToolStripSeparator103"
        '
        'P_398_CircCorr1a
        '
        Me.P_398_CircCorr1a.Name = "P_398_CircCorr1a"
        Me.P_398_CircCorr1a.Text = "Circ Corr1a"
        '
        'Menu_Analysis_CurveFitting
        '
        Me.Menu_Analysis_CurveFitting.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_177_CurveFitGen_1, Me.P_394_FracPolyReg, Me.P_306_MicMent1, Me.P_017_CurveFitRPF, Me.P_018_CurveFitRPS, Me.P_020_CurveFitSF, Me.ToolStripSeparator110, Me.P_356_RefInt, Me.ToolStripMenuItem7, Me.P_015_NonLinReg_1, Me.P_013_CurveFitRPFM, Me.P_014_CurveFitRPSM, Me.ToolStripSeparator3, Me.P_011_FunctionPlot_2, Me.P_019_ScatPlotMatCF_1, Me.Separator4})
        Me.Menu_Analysis_CurveFitting.Name = "Menu_Analysis_CurveFitting"
        Me.Menu_Analysis_CurveFitting.Text = "Curve Fitting"
        '
        'P_177_CurveFitGen_1
        '
        Me.P_177_CurveFitGen_1.Name = "P_177_CurveFitGen_1"
        Me.P_177_CurveFitGen_1.Text = "Curve Fit Gen"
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
        'ToolStripSeparator110
        '
        Me.ToolStripSeparator110.Name = "ToolStripSeparator110"
        '
        'P_356_RefInt
        '
        Me.P_356_RefInt.Name = "P_356_RefInt"
        Me.P_356_RefInt.Text = "Ref Int"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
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
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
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
        'Separator4
        '
        Me.Separator4.Name = "Separator4"
        '
        'Menu_Analysis_DescriptiveStats
        '
        Me.Menu_Analysis_DescriptiveStats.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_024_DescStat_1, Me.P_393_DescTables_1, Me.P_397_DSSL2, Me.ToolStripMenuItem9, Me.P_424_ClustMeans_3, Me.ToolStripSeparator158, Me.P_164_CrossTab_1, Me.P_166_FreqTables_1, Me.ToolStripMenuItem68, Me.P_300_BoxCox_1, Me.P_023_DataScreening_1, Me.P_287_DataSim_2, Me.ToolStripMenuItem29, Me.P_311_OutlierTest, Me.P_331_NormalityTests, Me.ToolStripSeparator64, Me.AucItem, Me.P_261_Circular_1, Me.ToleranceIntervalItem, Me.ToolStripSeparator69, Me.P_165_DescTables_1})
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
        'P_397_DSSL2
        '
        Me.P_397_DSSL2.Name = "P_397_DSSL2"
        Me.P_397_DSSL2.Text = "DSSL2"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        '
        'P_424_ClustMeans_3
        '
        Me.P_424_ClustMeans_3.Name = "P_424_ClustMeans_3"
        Me.P_424_ClustMeans_3.Text = "Clust Means"
        '
        'ToolStripSeparator158
        '
        Me.ToolStripSeparator158.Name = "ToolStripSeparator158"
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
        'ToolStripMenuItem68
        '
        Me.ToolStripMenuItem68.Name = "ToolStripMenuItem68"
        '
        'P_300_BoxCox_1
        '
        Me.P_300_BoxCox_1.Name = "P_300_BoxCox_1"
        Me.P_300_BoxCox_1.Text = "Box Cox"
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
        'ToolStripMenuItem29
        '
        Me.ToolStripMenuItem29.Name = "ToolStripMenuItem29"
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
        'ToolStripSeparator64
        '
        Me.ToolStripSeparator64.Name = "ToolStripSeparator64"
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
        'ToolStripSeparator69
        '
        Me.ToolStripSeparator69.Name = "ToolStripSeparator69"
        '
        'P_165_DescTables_1
        '
        Me.P_165_DescTables_1.Name = "P_165_DescTables_1"
        Me.P_165_DescTables_1.Text = "Desc Tables"
        '
        'Menu_Analysis_DOE
        '
        Me.Menu_Analysis_DOE.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_304_RandLists, Me.ToolStripSeparator32, Me.DoeBibliographyItem, Me.P_029_DOEFF, Me.P_099_DOELS, Me.P_030_DOERS, Me.P_031_DOESD, Me.P_032_DOET, Me.DoeTwoLevelItem, Me.ToolStripMenuItem12, Me.P_086_DOEDG, Me.ToolStripMenuItem13, Me.P_105_DOEDO, Me.ToolStripMenuItem14, Me.DoeTwoLevelDesignItem, Me.P_028_RSReg_1})
        Me.Menu_Analysis_DOE.Name = "Menu_Analysis_DOE"
        Me.Menu_Analysis_DOE.Text = "DOE"
        '
        'P_304_RandLists
        '
        Me.P_304_RandLists.Name = "P_304_RandLists"
        Me.P_304_RandLists.Text = "Rand Lists"
        '
        'ToolStripSeparator32
        '
        Me.ToolStripSeparator32.Name = "ToolStripSeparator32"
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
        'DoeTwoLevelItem
        '
        Me.DoeTwoLevelItem.Name = "DoeTwoLevelItem"
        Me.DoeTwoLevelItem.Text = "Doe Two Level"
        '
        'ToolStripMenuItem12
        '
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        '
        'P_086_DOEDG
        '
        Me.P_086_DOEDG.Name = "P_086_DOEDG"
        Me.P_086_DOEDG.Text = "DOEDG"
        '
        'ToolStripMenuItem13
        '
        Me.ToolStripMenuItem13.Name = "ToolStripMenuItem13"
        '
        'P_105_DOEDO
        '
        Me.P_105_DOEDO.Name = "P_105_DOEDO"
        Me.P_105_DOEDO.Text = "DOEDO"
        '
        'ToolStripMenuItem14
        '
        Me.ToolStripMenuItem14.Name = "ToolStripMenuItem14"
        '
        'DoeTwoLevelDesignItem
        '
        Me.DoeTwoLevelDesignItem.Name = "P_027_DoeTwoLevelDesignItem"
        Me.DoeTwoLevelDesignItem.Text = "Doe Two Level Design"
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
        Me.Menu_Analysis_Multivariate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_048_Factor, Me.P_053_PCA, Me.ToolStripSeparator112, Me.P_044_CanCorr_1, Me.P_047_ECov, Me.ToolStripMenuItem22, Me.ToolStripMenuItem23, Me.P_003_LogLin1b, Me.ToolStripMenuItem21})
        Me.Menu_Analysis_Multivariate.Name = "Menu_Analysis_Multivariate"
        Me.Menu_Analysis_Multivariate.Text = "Multivariate"
        '
        'P_048_Factor
        '
        Me.P_048_Factor.Name = "P_048_Factor"
        Me.P_048_Factor.Text = "Factor"
        '
        'P_053_PCA
        '
        Me.P_053_PCA.Name = "P_053_PCA"
        Me.P_053_PCA.Text = "PCA"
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
        'P_047_ECov
        '
        Me.P_047_ECov.Name = "P_047_ECov"
        Me.P_047_ECov.Text = "E Cov"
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
        Me.Menu_Analysis_Regression.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Analysis_Regression_Linear, Me.Menu_Analysis_Regression_Multiple, Me.Menu_Analysis_Regression_Logistic, Me.Menu_Analysis_Regression_Cox, Me.Menu_Analysis_Regression_Count, Me.Menu_Analysis_Regression_MethodComp, Me.Menu_Analysis_Regression_Nonlinear, Me.Menu_Analysis_Regression_Survival, Me.Menu_Analysis_Regression_Subset, Me.Menu_Analysis_Regression_TimeSeries})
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
        Me.Menu_Analysis_Regression_Subset.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_054_APReg, Me.P_061_SWReg, Me.P_159_SubSel, Me.P_058_VarSel, Me.ToolStripMenuItem32, Me.P_381_CLR0, Me.P_162_CoxReg_3, Me.P_046_Discrim_3, Me.P_384_GeoReg0, Me.P_390_LogReg_2, Me.P_383_NegBinReg0, Me.P_160_PoiReg_2})
        Me.Menu_Analysis_Regression_Subset.Name = "Menu_Analysis_Regression_Subset"
        Me.Menu_Analysis_Regression_Subset.Text = "Subset"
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
        'P_159_SubSel
        '
        Me.P_159_SubSel.Name = "P_159_SubSel"
        Me.P_159_SubSel.Text = "Sub Sel"
        '
        'P_058_VarSel
        '
        Me.P_058_VarSel.Name = "P_058_VarSel"
        Me.P_058_VarSel.Text = "Var Sel"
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
        'P_384_GeoReg0
        '
        Me.P_384_GeoReg0.Name = "P_384_GeoReg0"
        Me.P_384_GeoReg0.Text = "Geo Reg0"
        '
        'P_390_LogReg_2
        '
        Me.P_390_LogReg_2.Name = "P_390_LogReg_2"
        Me.P_390_LogReg_2.Text = "Log Reg"
        '
        'P_383_NegBinReg0
        '
        Me.P_383_NegBinReg0.Name = "P_383_NegBinReg0"
        Me.P_383_NegBinReg0.Text = "Neg Bin Reg0"
        '
        'P_160_PoiReg_2
        '
        Me.P_160_PoiReg_2.Name = "P_160_PoiReg_2"
        Me.P_160_PoiReg_2.Text = "Poi Reg"
        '
        'Menu_Analysis_Regression_TimeSeries
        '
        Me.Menu_Analysis_Regression_TimeSeries.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_286_MultRegSC1, Me.P_318_HarmReg1, Me.ToolStripSeparator96, Me.P_385_TSLS1b})
        Me.Menu_Analysis_Regression_TimeSeries.Name = "Menu_Analysis_Regression_TimeSeries"
        Me.Menu_Analysis_Regression_TimeSeries.Text = "Time Series"
        '
        'P_286_MultRegSC1
        '
        Me.P_286_MultRegSC1.Name = "P_286_MultRegSC1"
        Me.P_286_MultRegSC1.Text = "Mult Reg SC1"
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
        'Menu_Analysis_Reliability
        '
        Me.Menu_Analysis_Reliability.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_147_CumInc1b, Me.P_150_KapMeier1b, Me.P_151_LifeTable1b, Me.ToolStripSeparator88, Me.P_162_CoxReg1d, Me.P_103_WeibullReg1d, Me.ToolStripSeparator140, Me.P_421_CoxRegNI_4, Me.P_422_CoxRegSup_4, Me.P_423_CoxRegEq_4, Me.ToolStripSeparator89, Me.P_101_BetaFit1b, Me.P_102_WeibullFit1b, Me.P_100_GammaFit1b, Me.ToolStripSeparator90, Me.P_070_MHTest1b, Me.P_083_Probit1e, Me.ToolStripSeparator91, Me.TolIntAltItem, Me.ToolStripSeparator128, Me.P_426_ClustRates_5, Me.P_139_SurvParmConvTool1d, Me.P_184_TimeCalc1b})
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
        'ToolStripSeparator88
        '
        Me.ToolStripSeparator88.Name = "ToolStripSeparator88"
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
        'ToolStripSeparator90
        '
        Me.ToolStripSeparator90.Name = "ToolStripSeparator90"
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
        'ToolStripSeparator91
        '
        Me.ToolStripSeparator91.Name = "ToolStripSeparator91"
        '
        'TolIntAltItem
        '
        Me.TolIntAltItem.Name = "P_186_TolIntAltItem"
        Me.TolIntAltItem.Text = "Tol Int Alt"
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
        'P_184_TimeCalc1b
        '
        Me.P_184_TimeCalc1b.Name = "P_184_TimeCalc1b"
        Me.P_184_TimeCalc1b.Text = "Time Calc1b"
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
        Me.Menu_Analysis_Survival.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_147_CumInc, Me.P_150_KapMeier_1, Me.P_151_LifeTable, Me.ToolStripMenuItem35, Me.P_162_CoxReg_2, Me.P_103_WeibullReg_2, Me.ToolStripMenuItem36, Me.P_421_CoxRegNI, Me.P_422_CoxRegSup, Me.P_423_CoxRegEq, Me.ToolStripSeparator56, Me.P_101_BetaFit, Me.P_102_WeibullFit, Me.P_100_GammaFit, Me.ToolStripMenuItem37, Me.P_070_MHTest_2, Me.P_083_Probit_1, Me.MenuSpacer, Me.ToleranceIntervalMenuItem3, Me.ToolStripSeparator129, Me.P_426_ClustRates_6, Me.P_139_SurvParmConvTool_2, Me.P_184_TimeCalc_1, Me.ToolStripMenuItem25})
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
        'ToleranceIntervalMenuItem3
        '
        Me.ToleranceIntervalMenuItem3.Name = "P_186_ToleranceIntervalMenuItem3"
        Me.ToleranceIntervalMenuItem3.Text = "Tolerance Interval3"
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
        Me.Menu_Analysis_TTest.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Analysis_TTest_One, Me.Menu_Analysis_TTest_Paired, Me.Menu_Analysis_TTest_Two, Me.Menu_Analysis_TTest_Crossover, Me.Menu_Analysis_TTest_Multivariate, Me.ToolStripSeparator137, Me.MethodComparisonToolStripMenuItem, Me.P_307_BlandAltman82, Me.ToolStripMenuItem20, Me.menuAnalysisTTestMultivariate})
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
        Me.Menu_Analysis_TTest_Multivariate.Name = "Menu_Analysis_TTest_Multivariate"
        Me.Menu_Analysis_TTest_Multivariate.Text = "Multivariate"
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
        'Menu_Analysis_TwoWayTables
        '
        Me.Menu_Analysis_TwoWayTables.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_164_CrossTabs1b, Me.ToolStripSeparator93, Me.P_305_CochQ1d, Me.P_003_LogLin1e, Me.P_070_ManHan1b, Me.ToolStripMenuItem79})
        Me.Menu_Analysis_TwoWayTables.Name = "Menu_Analysis_TwoWayTables"
        Me.Menu_Analysis_TwoWayTables.Text = "Two Way Tables"
        '
        'P_164_CrossTabs1b
        '
        Me.P_164_CrossTabs1b.Name = "P_164_CrossTabs1b"
        Me.P_164_CrossTabs1b.Text = "Cross Tabs1b"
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
        Me.Menu_Graphics_HeatMaps.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_282_ClustHeapMap_3, Me.ToolStripMenuItem96, Me.P_092_3DSurfacePlot_3, Me.ToolStripSeparator4})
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
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        '
        'menuFile
        '
        Me.menuFile.Name = "menuFile"
        Me.menuFile.Text = "File"
        '
        'menuFileNew
        '
        Me.menuFileNew.Name = "menuFileNew"
        Me.menuFileNew.Text = "New"
        '
        'menuFileOpen
        '
        Me.menuFileOpen.Name = "menuFileOpen"
        Me.menuFileOpen.Text = "Open"
        '
        'menuFileClose
        '
        Me.menuFileClose.Name = "menuFileClose"
        Me.menuFileClose.Text = "Close"
        '
        'menuFileSaveTemplate
        '
        Me.menuFileSaveTemplate.Name = "menuFileSaveTemplate"
        Me.menuFileSaveTemplate.Text = "Save Template"
        '
        'menuFileExit
        '
        Me.menuFileExit.Name = "menuFileExit"
        Me.menuFileExit.Text = "Exit"
        '
        'menuRun
        '
        Me.menuRun.Name = "menuRun"
        Me.menuRun.Text = "Run"
        '
        'menuRunProc
        '
        Me.menuRunProc.Name = "menuRunProc"
        Me.menuRunProc.Text = "Proc"
        '
        'separatorToolStripMenuItem53
        '
        Me.separatorToolStripMenuItem53.Name = "separatorToolStripMenuItem53"
        '
        'separatorToolStripMenuItem57
        '
        Me.separatorToolStripMenuItem57.Name = "separatorToolStripMenuItem57"
        '
        'menuHelpGuideMe
        '
        Me.menuHelpGuideMe.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.separatorToolStripMenuItem22b, Me.P_046_Discrim_1, Me.P_155_Hotell1_1, Me.P_154_Hotell2_1, Me.P_004_MANOVA_1, Me.separatorToolStripMenuItem23b, Me.CorrespondenceAnalysisItem, Me.menuLogLin1b, Me.MultidimensionalScalingItem, Me.separatorToolStripMenuItem21b, Me.Menu_Help_GuideMe_Start, Me.Menu_Help_GuideMe_Forward, Me.Menu_Help_GuideMe_Backward})
        Me.menuHelpGuideMe.Name = "menuHelpGuideMe"
        Me.menuHelpGuideMe.Text = "Guide Me"
        '
        'separatorToolStripMenuItem22b
        '
        Me.separatorToolStripMenuItem22b.Name = "separatorToolStripMenuItem22b"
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
        'separatorToolStripMenuItem23b
        '
        Me.separatorToolStripMenuItem23b.Name = "separatorToolStripMenuItem23b"
        '
        'CorrespondenceAnalysisItem
        '
        Me.CorrespondenceAnalysisItem.Name = "P_045_CorrespondenceAnalysisItem"
        Me.CorrespondenceAnalysisItem.Text = "Correspondence Analysis"
        '
        'menuLogLin1b
        '
        Me.menuLogLin1b.Name = "P_003_menuLogLin1b"
        Me.menuLogLin1b.Text = "Log Lin1b"
        '
        'MultidimensionalScalingItem
        '
        Me.MultidimensionalScalingItem.Name = "P_052_MultidimensionalScalingItem"
        Me.MultidimensionalScalingItem.Text = "Multidimensional Scaling"
        '
        'separatorToolStripMenuItem21b
        '
        Me.separatorToolStripMenuItem21b.Name = "separatorToolStripMenuItem21b"
        '
        'menuAnalysisNonDetects
        '
        Me.menuAnalysisNonDetects.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuNDAnova1e, Me.menuNDReg1b})
        Me.menuAnalysisNonDetects.Name = "menuAnalysisNonDetects"
        Me.menuAnalysisNonDetects.Text = "Non Detects"
        '
        'menuNDAnova1e
        '
        Me.menuNDAnova1e.Name = "P_262_menuNDAnova1e"
        Me.menuNDAnova1e.Text = "ND Anova1e"
        '
        'menuNDReg1b
        '
        Me.menuNDReg1b.Name = "P_263_menuNDReg1b"
        Me.menuNDReg1b.Text = "ND Reg1b"
        '
        'menuAnalysisNonparametrics
        '
        Me.menuAnalysisNonparametrics.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Analysis_Nonparametrics_KTau, Me.Menu_Analysis_Nonparametrics_KS, Me.Menu_Analysis_Nonparametrics_MWU, Me.Menu_Analysis_Nonparametrics_McNemar, Me.Menu_Analysis_Nonparametrics_Rand, Me.Menu_Analysis_Nonparametrics_ROC, Me.Menu_Analysis_Nonparametrics_Sign, Me.Menu_Analysis_Nonparametrics_Spearman, Me.Menu_Analysis_Nonparametrics_Wilcoxon, Me.P_305_CochransQ_2})
        Me.menuAnalysisNonparametrics.Name = "menuAnalysisNonparametrics"
        Me.menuAnalysisNonparametrics.Text = "Nonparametrics"
        '
        'P_305_CochransQ_2
        '
        Me.P_305_CochransQ_2.Name = "P_305_CochransQ_2"
        Me.P_305_CochransQ_2.Text = "Cochrans Q"
        '
        'menuOneWay23
        '
        Me.menuOneWay23.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuCumInc2, Me.separatorToolStripMenuItem132})
        Me.menuOneWay23.Name = "menuOneWay23"
        Me.menuOneWay23.Text = "3"
        '
        'menuCumInc2
        '
        Me.menuCumInc2.Name = "menuCumInc2"
        Me.menuCumInc2.Text = "Cum Inc2"
        '
        'separatorToolStripMenuItem132
        '
        Me.separatorToolStripMenuItem132.Name = "separatorToolStripMenuItem132"
        '
        'menuOneWay2
        '
        Me.menuOneWay2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuOneWay23, Me.menuOneWay4, Me.separatorToolStripMenuItem133, Me.P_001_ANOVA2, Me.separatorToolStripMenuItem44b})
        Me.menuOneWay2.Name = "menuOneWay2"
        Me.menuOneWay2.Text = "One Way2"
        '
        'menuOneWay4
        '
        Me.menuOneWay4.Name = "menuOneWay4"
        Me.menuOneWay4.Text = "One Way4"
        '
        'separatorToolStripMenuItem133
        '
        Me.separatorToolStripMenuItem133.Name = "separatorToolStripMenuItem133"
        '
        'P_001_ANOVA2
        '
        Me.P_001_ANOVA2.Name = "P_001_ANOVA2"
        Me.P_001_ANOVA2.Text = "ANOVA2"
        '
        'separatorToolStripMenuItem44b
        '
        Me.separatorToolStripMenuItem44b.Name = "separatorToolStripMenuItem44b"
        '
        'menuKapMeier5
        '
        Me.menuKapMeier5.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuNonparamKTau, Me.menuCorr1h, Me.menuCrossTabs1c, Me.menuNonparamKS, Me.menuTTest2_3, Me.separatorToolStripMenuItem85, Me.menuDescStat1b, Me.menuNormalityTests2, Me.menuTolInt1b2, Me.menuANOVA1W2, Me.separatorToolStripMenuItem117, Me.menuKapMeier5b, Me.separatorToolStripMenuItem75, Me.menuMWU, Me.menuTTest2_2})
        Me.menuKapMeier5.Name = "menuKapMeier5"
        Me.menuKapMeier5.Text = "Kap Meier5"
        '
        'menuNonparamKTau
        '
        Me.menuNonparamKTau.Name = "menuNonparamKTau"
        Me.menuNonparamKTau.Text = "Nonparam K Tau"
        '
        'menuCorr1h
        '
        Me.menuCorr1h.Name = "menuCorr1h"
        Me.menuCorr1h.Text = "Corr1h"
        '
        'menuCrossTabs1c
        '
        Me.menuCrossTabs1c.Name = "menuCrossTabs1c"
        Me.menuCrossTabs1c.Text = "Cross Tabs1c"
        '
        'menuNonparamKS
        '
        Me.menuNonparamKS.Name = "menuNonparamKS"
        Me.menuNonparamKS.Text = "Nonparam KS"
        '
        'menuTTest2_3
        '
        Me.menuTTest2_3.Name = "menuTTest2_3"
        Me.menuTTest2_3.Text = "3"
        '
        'separatorToolStripMenuItem85
        '
        Me.separatorToolStripMenuItem85.Name = "separatorToolStripMenuItem85"
        '
        'menuDescStat1b
        '
        Me.menuDescStat1b.Name = "menuDescStat1b"
        Me.menuDescStat1b.Text = "Desc Stat1b"
        '
        'menuNormalityTests2
        '
        Me.menuNormalityTests2.Name = "menuNormalityTests2"
        Me.menuNormalityTests2.Text = "Normality Tests2"
        '
        'menuTolInt1b2
        '
        Me.menuTolInt1b2.Name = "menuTolInt1b2"
        Me.menuTolInt1b2.Text = "Tol Int1b2"
        '
        'menuANOVA1W2
        '
        Me.menuANOVA1W2.Name = "menuANOVA1W2"
        Me.menuANOVA1W2.Text = "ANOVA1 W2"
        '
        'separatorToolStripMenuItem117
        '
        Me.separatorToolStripMenuItem117.Name = "separatorToolStripMenuItem117"
        '
        'menuKapMeier5b
        '
        Me.menuKapMeier5b.Name = "menuKapMeier5b"
        Me.menuKapMeier5b.Text = "b"
        '
        'separatorToolStripMenuItem75
        '
        Me.separatorToolStripMenuItem75.Name = "separatorToolStripMenuItem75"
        '
        'menuMWU
        '
        Me.menuMWU.Name = "menuMWU"
        Me.menuMWU.Text = "MWU"
        '
        'menuTTest2_2
        '
        Me.menuTTest2_2.Name = "menuTTest2_2"
        Me.menuTTest2_2.Text = "2"
        '
        'menuTTest2NI2
        '
        Me.menuTTest2NI2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuTTest2NI2b})
        Me.menuTTest2NI2.Name = "menuTTest2NI2"
        Me.menuTTest2NI2.Text = "T Test2 NI2"
        '
        'menuTTest2NI2b
        '
        Me.menuTTest2NI2b.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuTTestEQ2, Me.separatorToolStripMenuItem141, Me.P_145_CrossOver_2, Me.menuCrossOverNI2, Me.menuCrossOverSup2, Me.menuCrossOverEq2, Me.menuNonparamMcNemar, Me.menuMcNemar2, Me.menuCrossTabs1d, Me.menuCochransQ3, Me.separatorToolStripMenuItem37, Me.P_262_NonDetects_2, Me.separatorToolStripMenuItem11, Me.menuNonparamRand, Me.separatorToolStripMenuItem36b})
        Me.menuTTest2NI2b.Name = "menuTTest2NI2b"
        Me.menuTTest2NI2b.Text = "b"
        '
        'menuTTestEQ2
        '
        Me.menuTTestEQ2.Name = "menuTTestEQ2"
        Me.menuTTestEQ2.Text = "T Test EQ2"
        '
        'separatorToolStripMenuItem141
        '
        Me.separatorToolStripMenuItem141.Name = "separatorToolStripMenuItem141"
        '
        'P_145_CrossOver_2
        '
        Me.P_145_CrossOver_2.Name = "P_145_CrossOver_2"
        Me.P_145_CrossOver_2.Text = "Cross Over"
        '
        'menuCrossOverNI2
        '
        Me.menuCrossOverNI2.Name = "menuCrossOverNI2"
        Me.menuCrossOverNI2.Text = "Cross Over NI2"
        '
        'menuCrossOverSup2
        '
        Me.menuCrossOverSup2.Name = "menuCrossOverSup2"
        Me.menuCrossOverSup2.Text = "Cross Over Sup2"
        '
        'menuCrossOverEq2
        '
        Me.menuCrossOverEq2.Name = "menuCrossOverEq2"
        Me.menuCrossOverEq2.Text = "Cross Over Eq2"
        '
        'menuNonparamMcNemar
        '
        Me.menuNonparamMcNemar.Name = "menuNonparamMcNemar"
        Me.menuNonparamMcNemar.Text = "Nonparam Mc Nemar"
        '
        'menuMcNemar2
        '
        Me.menuMcNemar2.Name = "menuMcNemar2"
        Me.menuMcNemar2.Text = "Mc Nemar2"
        '
        'menuCrossTabs1d
        '
        Me.menuCrossTabs1d.Name = "menuCrossTabs1d"
        Me.menuCrossTabs1d.Text = "Cross Tabs1d"
        '
        'menuCochransQ3
        '
        Me.menuCochransQ3.Name = "menuCochransQ3"
        Me.menuCochransQ3.Text = "Cochrans Q3"
        '
        'separatorToolStripMenuItem37
        '
        Me.separatorToolStripMenuItem37.Name = "separatorToolStripMenuItem37"
        '
        'P_262_NonDetects_2
        '
        Me.P_262_NonDetects_2.Name = "P_262_NonDetects_2"
        Me.P_262_NonDetects_2.Text = "Non Detects"
        '
        'separatorToolStripMenuItem11
        '
        Me.separatorToolStripMenuItem11.Name = "separatorToolStripMenuItem11"
        '
        'menuNonparamRand
        '
        Me.menuNonparamRand.Name = "menuNonparamRand"
        Me.menuNonparamRand.Text = "Nonparam Rand"
        '
        'separatorToolStripMenuItem36b
        '
        Me.separatorToolStripMenuItem36b.Name = "separatorToolStripMenuItem36b"
        '
        'menuAnalysisTTestMultivariate
        '
        Me.menuAnalysisTTestMultivariate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P_155_Hotell1_2, Me.P_154_Hotell2_2, Me.separatorToolStripMenuItem137, Me.menuMethodComparison, Me.menuBlandAltman82, Me.separatorToolStripMenuItem20, Me.Doe2ldItem})
        Me.menuAnalysisTTestMultivariate.Name = "menuAnalysisTTestMultivariate"
        Me.menuAnalysisTTestMultivariate.Text = "Multivariate"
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
        'separatorToolStripMenuItem137
        '
        Me.separatorToolStripMenuItem137.Name = "separatorToolStripMenuItem137"
        '
        'menuMethodComparison
        '
        Me.menuMethodComparison.Name = "menuMethodComparison"
        Me.menuMethodComparison.Text = "Method Comparison"
        '
        'menuBlandAltman82
        '
        Me.menuBlandAltman82.Name = "P_307_menuBlandAltman82"
        Me.menuBlandAltman82.Text = "Bland Altman82"
        '
        'separatorToolStripMenuItem20
        '
        Me.separatorToolStripMenuItem20.Name = "separatorToolStripMenuItem20"
        '
        'Doe2ldItem
        '
        Me.Doe2ldItem.Name = "P_027_Doe2ldItem"
        Me.Doe2ldItem.Text = "Doe2ld"
        '
        'menuAnalysisTwoWayTables
        '
        Me.menuAnalysisTwoWayTables.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuCrossTabs1b, Me.P_166_FreqTables_3, Me.separatorToolStripMenuItem93, Me.menuCochQ1d, Me.menuLogLin1e, Me.menuManHan1b, Me.separatorToolStripMenuItem79b})
        Me.menuAnalysisTwoWayTables.Name = "menuAnalysisTwoWayTables"
        Me.menuAnalysisTwoWayTables.Text = "Two Way Tables"
        '
        'menuCrossTabs1b
        '
        Me.menuCrossTabs1b.Name = "P_164_menuCrossTabs1b"
        Me.menuCrossTabs1b.Text = "Cross Tabs1b"
        '
        'P_166_FreqTables_3
        '
        Me.P_166_FreqTables_3.Name = "P_166_FreqTables_3"
        Me.P_166_FreqTables_3.Text = "Freq Tables"
        '
        'separatorToolStripMenuItem93
        '
        Me.separatorToolStripMenuItem93.Name = "separatorToolStripMenuItem93"
        '
        'menuCochQ1d
        '
        Me.menuCochQ1d.Name = "P_305_menuCochQ1d"
        Me.menuCochQ1d.Text = "Coch Q1d"
        '
        'menuLogLin1e
        '
        Me.menuLogLin1e.Name = "P_003_menuLogLin1e"
        Me.menuLogLin1e.Text = "Log Lin1e"
        '
        'menuManHan1b
        '
        Me.menuManHan1b.Name = "P_070_menuManHan1b"
        Me.menuManHan1b.Text = "Man Han1b"
        '
        'separatorToolStripMenuItem79b
        '
        Me.separatorToolStripMenuItem79b.Name = "separatorToolStripMenuItem79b"
        '
        'menuAnalysisFindProc
        '
        Me.menuAnalysisFindProc.Name = "menuAnalysisFindProc"
        Me.menuAnalysisFindProc.Text = "Find Proc"
        '
        'separatorToolStripMenuItem26b
        '
        Me.separatorToolStripMenuItem26b.Name = "separatorToolStripMenuItem26b"
        '
        'menuClustHeapMap
        '
        Me.menuClustHeapMap.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuClustHeapMap2, Me.menuClustHeapMap3, Me.separatorToolStripMenuItem96b, Me.menu3DSurfacePlot3, Me.P_075_ContourPlot3, Me.separatorToolStripMenuItem4b})
        Me.menuClustHeapMap.Name = "menuClustHeapMap"
        Me.menuClustHeapMap.Text = "Clust Heap Map"
        '
        'menuGraphicsDendrograms
        '
        Me.menuGraphicsDendrograms.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuHCluster2})
        Me.menuGraphicsDendrograms.Name = "menuGraphicsDendrograms"
        Me.menuGraphicsDendrograms.Text = "Dendrograms"
        '
        'menuHCluster2
        '
        Me.menuHCluster2.Name = "P_006_menuHCluster2"
        Me.menuHCluster2.Text = "H Cluster2"
        '
        'menuClustHeapMap2
        '
        Me.menuClustHeapMap2.Name = "menuClustHeapMap2"
        Me.menuClustHeapMap2.Text = "2"
        '
        'menuGraphicsHeatMaps
        '
        Me.menuGraphicsHeatMaps.Name = "menuGraphicsHeatMaps"
        Me.menuGraphicsHeatMaps.Text = "Heat Maps"
        '
        'menuClustHeapMap3
        '
        Me.menuClustHeapMap3.Name = "menuClustHeapMap3"
        Me.menuClustHeapMap3.Text = "3"
        '
        'separatorToolStripMenuItem96b
        '
        Me.separatorToolStripMenuItem96b.Name = "separatorToolStripMenuItem96b"
        '
        'menu3DSurfacePlot3
        '
        Me.menu3DSurfacePlot3.Name = "menu3DSurfacePlot3"
        Me.menu3DSurfacePlot3.Text = "3 D Surface Plot3"
        '
        'P_075_ContourPlot3
        '
        Me.P_075_ContourPlot3.Name = "P_075_ContourPlot3"
        Me.P_075_ContourPlot3.Text = "Contour Plot3"
        '
        'separatorToolStripMenuItem4b
        '
        Me.separatorToolStripMenuItem4b.Name = "separatorToolStripMenuItem4b"
        '
        'Menu_Help_ThisProc
        '
        Me.Menu_Help_ThisProc.Name = "Menu_Help_ThisProc"
        Me.Menu_Help_ThisProc.Text = "This Proc"
        '
        'Menu_Help_GuideMe_Start
        '
        Me.Menu_Help_GuideMe_Start.Name = "Menu_Help_GuideMe_Start"
        Me.Menu_Help_GuideMe_Start.Text = "Start"
        '
        'Menu_Help_GuideMe_Forward
        '
        Me.Menu_Help_GuideMe_Forward.Name = "Menu_Help_GuideMe_Forward"
        Me.Menu_Help_GuideMe_Forward.Text = "Forward"
        '
        'Menu_Help_GuideMe_Backward
        '
        Me.Menu_Help_GuideMe_Backward.Name = "Menu_Help_GuideMe_Backward"
        Me.Menu_Help_GuideMe_Backward.Text = "Backward"
        '
        'Menu_Help_LoadExample
        '
        Me.Menu_Help_LoadExample.Name = "Menu_Help_LoadExample"
        Me.Menu_Help_LoadExample.Text = "Load Example"
        '
        'Menu_Help_ProcWindow
        '
        Me.Menu_Help_ProcWindow.Name = "Menu_Help_ProcWindow"
        Me.Menu_Help_ProcWindow.Text = "Proc Window"
        '
        'Menu_Help_PurchaseInfo
        '
        Me.Menu_Help_PurchaseInfo.Name = "Menu_Help_PurchaseInfo"
        Me.Menu_Help_PurchaseInfo.Text = "Purchase Info"
        '
        'Menu_Help_Videos_ThisProcVideo
        '
        Me.Menu_Help_Videos_ThisProcVideo.Name = "Menu_Help_Videos_ThisProcVideo"
        Me.Menu_Help_Videos_ThisProcVideo.Text = "Videos This Proc Video"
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
        Me.Menu_Window_Spreadsheet.Text = "Spreadsheet"
        '
        'Menu_Help_MoreHelp_QuickStart
        '
        Me.Menu_Help_MoreHelp_QuickStart.Name = "Menu_Help_MoreHelp_QuickStart"
        Me.Menu_Help_MoreHelp_QuickStart.Text = "Quick Start"
        '
        'AboutMenuItem
        '
        Me.AboutMenuItem.Name = "AboutMenuItem"
        Me.AboutMenuItem.Text = "About"
        '
        'ClickMenuItem
        '
        Me.ClickMenuItem.Name = "ClickMenuItem"
        Me.ClickMenuItem.Text = "Click"
        '
        'ClickMenuItemE
        '
        Me.ClickMenuItemE.Name = "ClickMenuItemE"
        Me.ClickMenuItemE.Text = "Click Menu Item E"
        '
        'EditMenu
        '
        Me.EditMenu.Name = "EditMenu"
        Me.EditMenu.Text = "Edit Menu"
        '
        'ExitMenu
        '
        Me.ExitMenu.Name = "ExitMenu"
        Me.ExitMenu.Text = "Options"
        '
        'HelpMenu
        '
        Me.HelpMenu.Name = "HelpMenu"
        Me.HelpMenu.Text = "Help Menu"
        '
        'MenuEntry08
        '
        Me.MenuEntry08.Name = "MenuEntry08"
        Me.MenuEntry08.Text = "Entry08"
        '
        'MenuEntry14
        '
        Me.MenuEntry14.Name = "MenuEntry14"
        Me.MenuEntry14.Text = "Entry14"
        '
        'MenuItemB
        '
        Me.MenuItemB.Name = "MenuItemB"
        Me.MenuItemB.Text = "Menu Item B"
        '
        'MenuItemC
        '
        Me.MenuItemC.Name = "MenuItemC"
        Me.MenuItemC.Text = "Menu Item C"
        '
        'MenuItemF
        '
        Me.MenuItemF.Name = "MenuItemF"
        Me.MenuItemF.Text = "Menu Item F"
        '
        'MenuItemL
        '
        Me.MenuItemL.Name = "MenuItemL"
        Me.MenuItemL.Text = "Menu Item L"
        '
        'MenuItemM
        '
        Me.MenuItemM.Name = "MenuItemM"
        Me.MenuItemM.Text = "Menu Item M"
        '
        'MenuItemN
        '
        Me.MenuItemN.Name = "MenuItemN"
        Me.MenuItemN.Text = "Menu Item N"
        '
        'MenuItemO
        '
        Me.MenuItemO.Name = "MenuItemO"
        Me.MenuItemO.Text = "Menu Item O"
        '
        'MenuItemP
        '
        Me.MenuItemP.Name = "MenuItemP"
        Me.MenuItemP.Text = "Menu Item P"
        '
        'MenuItemQ
        '
        Me.MenuItemQ.Name = "MenuItemQ"
        Me.MenuItemQ.Text = "Menu Item Q"
        '
        'MenuItemR
        '
        Me.MenuItemR.Name = "MenuItemR"
        Me.MenuItemR.Text = "Menu Item R"
        '
        'OpenMenuItem
        '
        Me.OpenMenuItem.Name = "OpenMenuItem"
        Me.OpenMenuItem.Text = "Open"
        '
        'SaveMenuItem
        '
        Me.SaveMenuItem.Name = "SaveMenuItem"
        Me.SaveMenuItem.Text = "Save"
        '
        'SecondaryMenuItem
        '
        Me.SecondaryMenuItem.Name = "SecondaryMenuItem"
        Me.SecondaryMenuItem.Text = "Secondary"
        '
        'SeparatorE
        '
        Me.SeparatorE.Name = "SeparatorE"
        '
        'ViewMenu
        '
        Me.ViewMenu.Name = "ViewMenu"
        Me.ViewMenu.Text = "View Menu"
        '
        'MainSplitter
        '
        Me.MainSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitter.Name = "MainSplitter"
        Me.MainSplitter.Panel1.Controls.Add(Me.SplitContainerA)
        ' The bar over the header holds the button that collapses the header and brings it back.
        Me.MainSplitter.Panel1.Controls.Add(Me.PanelCurvedD)
        Me.MainSplitter.Panel2.Controls.Add(Me.MainPanel2)
        '
        'RecentButton
        '
        Me.RecentButton.Location = New System.Drawing.Point(88, 4)
        Me.RecentButton.Size = New System.Drawing.Size(80, 28)
        Me.RecentButton.Name = "RecentButton"
        Me.RecentButton.Text = "Recent"
        Me.RecentButton.ContextMenuStrip = Me.RecentList
        '
        'FavoritesButton
        '
        Me.FavoritesButton.Location = New System.Drawing.Point(172, 4)
        Me.FavoritesButton.Size = New System.Drawing.Size(80, 28)
        Me.FavoritesButton.Name = "FavoritesButton"
        Me.FavoritesButton.Text = "Favorites"
        Me.FavoritesButton.ContextMenuStrip = Me.FavoritesList
        '
        'CurrentButton
        '
        Me.CurrentButton.Location = New System.Drawing.Point(256, 4)
        Me.CurrentButton.Size = New System.Drawing.Size(80, 28)
        Me.CurrentButton.Name = "CurrentButton"
        Me.CurrentButton.Text = "Current"
        Me.CurrentButton.ContextMenuStrip = Me.CurrentsList
        '
        'SplitContainerA
        '
        Me.SplitContainerA.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerA.Name = "SplitContainerA"
        Me.SplitContainerA.Orientation = System.Windows.Forms.Orientation.Horizontal
        ' The tab bar keeps the height the load restores; the options host takes what the window adds.
        Me.SplitContainerA.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainerA.Panel1.Controls.Add(Me.HeaderPanel)
        Me.SplitContainerA.Panel2.Controls.Add(Me.HostPanel)
        Me.RichTextBox_Notes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextBox_Notes.Name = "RichTextBox_Notes"
        '
        'ApplyButton
        '
        Me.ApplyButton.Location = New System.Drawing.Point(286, 2)
        Me.ApplyButton.Size = New System.Drawing.Size(90, 28)
        Me.ApplyButton.Name = "ApplyButton"
        '
        'ButtonA
        '
        Me.ButtonA.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonA.Name = "ButtonA"
        Me.ButtonA.Text = "Header"
        '
        'ButtonOrangeA
        '
        Me.ButtonOrangeA.Location = New System.Drawing.Point(474, 2)
        Me.ButtonOrangeA.Size = New System.Drawing.Size(90, 28)
        Me.ButtonOrangeA.Name = "ButtonOrangeA"
        '
        'ButtonOrangeA2
        '
        Me.ButtonOrangeA2.Location = New System.Drawing.Point(568, 2)
        Me.ButtonOrangeA2.Size = New System.Drawing.Size(90, 28)
        Me.ButtonOrangeA2.Name = "ButtonOrangeA2"
        '
        'ButtonOrangeB
        '
        Me.ButtonOrangeB.Location = New System.Drawing.Point(662, 2)
        Me.ButtonOrangeB.Size = New System.Drawing.Size(90, 28)
        Me.ButtonOrangeB.Name = "ButtonOrangeB"
        '
        'ButtonOrangeB2
        '
        Me.ButtonOrangeB2.Location = New System.Drawing.Point(756, 2)
        Me.ButtonOrangeB2.Size = New System.Drawing.Size(90, 28)
        Me.ButtonOrangeB2.Name = "ButtonOrangeB2"
        '
        'ButtonOrangeC
        '
        Me.ButtonOrangeC.Location = New System.Drawing.Point(850, 2)
        Me.ButtonOrangeC.Size = New System.Drawing.Size(90, 28)
        Me.ButtonOrangeC.Name = "ButtonOrangeC"
        '
        'ButtonOrangeC2
        '
        Me.ButtonOrangeC2.Location = New System.Drawing.Point(944, 2)
        Me.ButtonOrangeC2.Size = New System.Drawing.Size(90, 28)
        Me.ButtonOrangeC2.Name = "ButtonOrangeC2"
        '
        'ButtonOrangeD
        '
        Me.ButtonOrangeD.Location = New System.Drawing.Point(1038, 2)
        Me.ButtonOrangeD.Size = New System.Drawing.Size(90, 28)
        Me.ButtonOrangeD.Name = "ButtonOrangeD"
        '
        'ButtonOrangeE
        '
        Me.ButtonOrangeE.Location = New System.Drawing.Point(1132, 2)
        Me.ButtonOrangeE.Size = New System.Drawing.Size(90, 28)
        Me.ButtonOrangeE.Name = "ButtonOrangeE"
        '
        'ButtonOrangeF
        '
        Me.ButtonOrangeF.Location = New System.Drawing.Point(1226, 2)
        Me.ButtonOrangeF.Size = New System.Drawing.Size(90, 28)
        Me.ButtonOrangeF.Name = "ButtonOrangeF"
        '
        'ButtonOrangeG
        '
        Me.ButtonOrangeG.Location = New System.Drawing.Point(1320, 2)
        Me.ButtonOrangeG.Size = New System.Drawing.Size(90, 28)
        Me.ButtonOrangeG.Name = "ButtonOrangeG"
        '
        'ButtonOrangeH
        '
        Me.ButtonOrangeH.Location = New System.Drawing.Point(1414, 2)
        Me.ButtonOrangeH.Size = New System.Drawing.Size(90, 28)
        Me.ButtonOrangeH.Name = "ButtonOrangeH"
        '
        'ButtonOrangeI
        '
        Me.ButtonOrangeI.Location = New System.Drawing.Point(1508, 2)
        Me.ButtonOrangeI.Size = New System.Drawing.Size(90, 28)
        Me.ButtonOrangeI.Name = "ButtonOrangeI"
        '
        'ButtonOrangeJ
        '
        Me.ButtonOrangeJ.Location = New System.Drawing.Point(1602, 2)
        Me.ButtonOrangeJ.Size = New System.Drawing.Size(90, 28)
        Me.ButtonOrangeJ.Name = "ButtonOrangeJ"
        '
        'ButtonOrangeK
        '
        Me.ButtonOrangeK.Location = New System.Drawing.Point(1696, 2)
        Me.ButtonOrangeK.Size = New System.Drawing.Size(90, 28)
        Me.ButtonOrangeK.Name = "ButtonOrangeK"
        '
        'ButtonOrangeL
        '
        Me.ButtonOrangeL.Location = New System.Drawing.Point(518, 4)
        Me.ButtonOrangeL.Size = New System.Drawing.Size(80, 28)
        Me.ButtonOrangeL.Name = "ButtonOrangeL"
        Me.ButtonOrangeL.Text = "Purchase"
        '
        'ButtonOrangeM
        '
        Me.ButtonOrangeM.Location = New System.Drawing.Point(1884, 2)
        Me.ButtonOrangeM.Size = New System.Drawing.Size(90, 28)
        Me.ButtonOrangeM.Name = "ButtonOrangeM"
        '
        'ButtonOrangeN
        '
        Me.ButtonOrangeN.Location = New System.Drawing.Point(454, 4)
        Me.ButtonOrangeN.Size = New System.Drawing.Size(60, 28)
        Me.ButtonOrangeN.Name = "ButtonOrangeN"
        Me.ButtonOrangeN.Text = "Help"
        '
        'ButtonOrangeO
        '
        Me.ButtonOrangeO.Location = New System.Drawing.Point(2072, 2)
        Me.ButtonOrangeO.Size = New System.Drawing.Size(90, 28)
        Me.ButtonOrangeO.Name = "ButtonOrangeO"
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(340, 4)
        Me.CancelButton.Size = New System.Drawing.Size(110, 28)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Text = "Add to Favorites"
        '
        'CaptionLabel
        '
        Me.CaptionLabel.Location = New System.Drawing.Point(2260, 2)
        Me.CaptionLabel.Size = New System.Drawing.Size(120, 20)
        Me.CaptionLabel.Name = "CaptionLabel"
        '
        'CheckedListBox
        '
        Me.CheckedListBox.Location = New System.Drawing.Point(2384, 2)
        Me.CheckedListBox.Size = New System.Drawing.Size(120, 28)
        Me.CheckedListBox.Name = "CheckedListBox"
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(2508, 2)
        Me.CloseButton.Size = New System.Drawing.Size(90, 28)
        Me.CloseButton.Name = "CloseButton"
        '
        'CurvedPanelBottom
        '
        Me.CurvedPanelBottom.Location = New System.Drawing.Point(4, 40)
        Me.CurvedPanelBottom.Size = New System.Drawing.Size(200, 28)
        Me.CurvedPanelBottom.Name = "CurvedPanelBottom"
        ' The tabs' template: the first tab takes its place.
        Me.CurvedPanelBottom.Visible = False
        '
        'CurvedPanelLeft
        '
        Me.CurvedPanelLeft.Location = New System.Drawing.Point(2706, 2)
        Me.CurvedPanelLeft.Size = New System.Drawing.Size(100, 28)
        Me.CurvedPanelLeft.Name = "CurvedPanelLeft"
        '
        'CurvedPanelRight
        '
        Me.CurvedPanelRight.Location = New System.Drawing.Point(2810, 2)
        Me.CurvedPanelRight.Size = New System.Drawing.Size(100, 28)
        Me.CurvedPanelRight.Name = "CurvedPanelRight"
        '
        'EnabledCheckBox
        '
        Me.EnabledCheckBox.Location = New System.Drawing.Point(2914, 2)
        Me.EnabledCheckBox.Size = New System.Drawing.Size(120, 24)
        Me.EnabledCheckBox.Name = "EnabledCheckBox"
        '
        'ExportButton
        '
        Me.ExportButton.Location = New System.Drawing.Point(3038, 2)
        Me.ExportButton.Size = New System.Drawing.Size(90, 28)
        Me.ExportButton.Name = "ExportButton"
        '
        'FilterComboBox
        '
        Me.FilterComboBox.Location = New System.Drawing.Point(3132, 2)
        Me.FilterComboBox.Size = New System.Drawing.Size(160, 24)
        Me.FilterComboBox.Name = "FilterComboBox"
        '
        'FooterPanel2
        '
        Me.FooterPanel2.Location = New System.Drawing.Point(3296, 2)
        Me.FooterPanel2.Size = New System.Drawing.Size(100, 28)
        Me.FooterPanel2.Name = "FooterPanel2"
        '
        'FooterPanel3
        '
        Me.FooterPanel3.Location = New System.Drawing.Point(3400, 2)
        Me.FooterPanel3.Size = New System.Drawing.Size(100, 28)
        Me.FooterPanel3.Name = "FooterPanel3"
        '
        'GreenButton
        '
        Me.GreenButton.Location = New System.Drawing.Point(4, 4)
        Me.GreenButton.Size = New System.Drawing.Size(80, 28)
        Me.GreenButton.Name = "GreenButton"
        Me.GreenButton.Text = "Run"
        '
        'HeaderPanel
        '
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HeaderPanel.Name = "HeaderPanel"
        '
        'HelpButton
        '
        Me.HelpButton.Location = New System.Drawing.Point(3598, 2)
        Me.HelpButton.Size = New System.Drawing.Size(90, 28)
        Me.HelpButton.Name = "HelpButton"
        '
        'HostPanel
        '
        Me.HostPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HostPanel.Name = "HostPanel"
        '
        'MainPanel2
        '
        Me.MainPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel2.Name = "MainPanel2"
        '
        'NavButton
        '
        Me.NavButton.Location = New System.Drawing.Point(3796, 2)
        Me.NavButton.Size = New System.Drawing.Size(90, 28)
        Me.NavButton.Name = "NavButton"
        '
        'OpenButton
        '
        Me.OpenButton.Location = New System.Drawing.Point(3890, 2)
        Me.OpenButton.Size = New System.Drawing.Size(90, 28)
        Me.OpenButton.Name = "OpenButton"
        '
        'PanelA
        '
        Me.PanelA.Location = New System.Drawing.Point(3984, 2)
        Me.PanelA.Size = New System.Drawing.Size(100, 28)
        Me.PanelA.Name = "PanelA"
        '
        'PanelC
        '
        Me.PanelC.Location = New System.Drawing.Point(4088, 2)
        Me.PanelC.Size = New System.Drawing.Size(100, 28)
        Me.PanelC.Name = "PanelC"
        '
        'PanelCurvedD
        '
        Me.PanelCurvedD.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelCurvedD.Name = "PanelCurvedD"
        Me.PanelCurvedD.Controls.Add(Me.ButtonA)
        '
        'PanelD
        '
        Me.PanelD.Location = New System.Drawing.Point(4296, 2)
        Me.PanelD.Size = New System.Drawing.Size(100, 28)
        Me.PanelD.Name = "PanelD"
        '
        'PanelI
        '
        Me.PanelI.Location = New System.Drawing.Point(4400, 2)
        Me.PanelI.Size = New System.Drawing.Size(100, 28)
        Me.PanelI.Name = "PanelI"
        '
        'PictureBox
        '
        Me.PictureBox.Location = New System.Drawing.Point(4504, 2)
        Me.PictureBox.Size = New System.Drawing.Size(32, 28)
        Me.PictureBox.Name = "PictureBox"
        '
        'PreviewPanel
        '
        Me.PreviewPanel.Location = New System.Drawing.Point(4540, 2)
        Me.PreviewPanel.Size = New System.Drawing.Size(100, 28)
        Me.PreviewPanel.Name = "PreviewPanel"
        '
        'PrintButton
        '
        Me.PrintButton.Location = New System.Drawing.Point(4644, 2)
        Me.PrintButton.Size = New System.Drawing.Size(90, 28)
        Me.PrintButton.Name = "PrintButton"
        '
        'RedButton
        '
        Me.RedButton.Location = New System.Drawing.Point(4, 4)
        Me.RedButton.Size = New System.Drawing.Size(80, 28)
        Me.RedButton.Name = "RedButton"
        Me.RedButton.Text = "Abort"
        Me.RedButton.Visible = False
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(4832, 2)
        Me.SaveButton.Size = New System.Drawing.Size(90, 28)
        Me.SaveButton.Name = "SaveButton"
        '
        'SearchTextBox
        '
        Me.SearchTextBox.Location = New System.Drawing.Point(4926, 2)
        Me.SearchTextBox.Size = New System.Drawing.Size(160, 24)
        Me.SearchTextBox.Name = "SearchTextBox"
        '
        'SelectionCheckBox
        '
        Me.SelectionCheckBox.Location = New System.Drawing.Point(5090, 2)
        Me.SelectionCheckBox.Size = New System.Drawing.Size(120, 24)
        Me.SelectionCheckBox.Name = "SelectionCheckBox"
        '
        'SettingsButton
        '
        Me.SettingsButton.Location = New System.Drawing.Point(5214, 2)
        Me.SettingsButton.Size = New System.Drawing.Size(90, 28)
        Me.SettingsButton.Name = "SettingsButton"
        '
        'SidePanel2
        '
        Me.SidePanel2.Location = New System.Drawing.Point(5308, 2)
        Me.SidePanel2.Size = New System.Drawing.Size(100, 28)
        Me.SidePanel2.Name = "SidePanel2"
        '
        'StatusLabel2
        '
        Me.StatusLabel2.Location = New System.Drawing.Point(5412, 2)
        Me.StatusLabel2.Size = New System.Drawing.Size(120, 20)
        Me.StatusLabel2.Name = "StatusLabel2"
        '
        'SubtitleLabel
        '
        Me.SubtitleLabel.Location = New System.Drawing.Point(5536, 2)
        Me.SubtitleLabel.Size = New System.Drawing.Size(120, 20)
        Me.SubtitleLabel.Name = "SubtitleLabel"
        '
        'TitleLabel
        '
        Me.TitleLabel.Location = New System.Drawing.Point(5660, 2)
        Me.TitleLabel.Size = New System.Drawing.Size(120, 20)
        Me.TitleLabel.Name = "TitleLabel"
        Me.HeaderPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.GreenButton, Me.RedButton, Me.RecentButton, Me.FavoritesButton, Me.CurrentButton, Me.CancelButton, Me.ButtonOrangeN, Me.ButtonOrangeL, Me.CurvedPanelBottom})
        Me.MainPanel2.Controls.Add(Me.RichTextBox_Notes)
        '
        'PanelFrm
        '
        Me.ClientSize = New System.Drawing.Size(1130, 830)
        Me.Controls.Add(Me.MainSplitter)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "PanelFrm"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.MainSplitter.Panel1.ResumeLayout(False)
        Me.MainSplitter.Panel2.ResumeLayout(False)
        CType(Me.MainSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
End Namespace
