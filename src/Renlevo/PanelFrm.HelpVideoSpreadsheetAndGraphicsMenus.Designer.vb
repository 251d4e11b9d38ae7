Imports RENLEVO1

Namespace Renlevo
Partial Public NotInheritable Class PanelFrm
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "

    Friend WithEvents menuHelpVideosProcWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem172 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuHelpVideosGettingStarted As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuHelpVideosAllVideos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHelpGettingStartedWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuViewHelpCenter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHelpVideosGraphicsIntroduction As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnHelpCenterProcVideo As RENLEVO1.ButtonOrange
    Public WithEvents Menu_Help_Videos_ThisProcVideo As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Help_DemoVideo As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Help_FeaturesVideo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHelpVideosPlotFillsColorsGradients As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHelpVideosPlotAxesGridLines As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHelpVideosPlotGroupsSymbols As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHelpVideosPlotLegends As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHelpVideosPlotTitlesLabels As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnHelpCenterVideosGraphicsIntroduction As RENLEVO1.ButtonOrange
    Friend WithEvents btnHelpCenterExampleData As RENLEVO1.ButtonOrange
    Friend WithEvents spreadsheetContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents spreadsheetMenuUndo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents spreadsheetMenuRedo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents spreadsheetMenuSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents spreadsheetMenuCut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents spreadsheetMenuCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents spreadsheetMenuPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents spreadsheetMenuSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents spreadsheetMenuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents spreadsheetMenuReset As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents checkedListBoxBase As System.Windows.Forms.CheckedListBox
    Public WithEvents Menu_Graphics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsBarCharts As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_087_BarChart As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_109_BarChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem33 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_309_3DBarChart As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_310_3DBarChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem38 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_063_ParetoCharts_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuBlandAltman7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsBoxPlots As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_074_BoxPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuBoxPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem39 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuCombPlot1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCombPlot2_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem40 As System.Windows.Forms.ToolStripSeparator
#End Region

End Class
End Namespace
