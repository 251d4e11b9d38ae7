Namespace FENBEFEN
Partial NotInheritable Class OutputFrm
    Inherits System.Windows.Forms.Form

    Public WithEvents P_200_MacroHome As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Tools_Macros_Play As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents panelHelp As RENLEVO1.PanelNC
    Friend WithEvents btnShowHideToolbar As RENLEVO1.ButtonOrange
    Friend WithEvents btnHelp As RENLEVO1.ButtonOrange
    Friend WithEvents btnHelpVideos As RENLEVO1.ButtonOrange
    Public WithEvents Menu_Help_DemoVideo As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Help_FeaturesVideo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator47 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHelpVideosOutputWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHelpVideosGettingStarted As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator49 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuHelpVideosAllVideos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHelpGettingStartedWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnPurchase As RENLEVO1.ButtonOrange
    Public WithEvents Menu_Graphics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsBarCharts As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_087_BarChart As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_109_BarChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem33 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_309_3DBarChart As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_310_3DBarChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator38 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_063_ParetoCharts_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p307BlandAltman7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsBoxPlots As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_074_BoxPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p110BoxPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem38 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p116CombPlot1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p117CombPlot2_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem40 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuGraphicsCircular As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p261Circular2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p261Circular3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem69 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_089_PieChart_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsContour As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_075_ContourPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem24 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p092SurfacePlot1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p028RSReg1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsCurveFitting As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_177_CurveFitGen_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p306MicMent2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator30 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_019_ScatPlotMatCF_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem27 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_011_FunctionPlot_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem42 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuGraphicsDensityPlots As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_082_DensityPlot As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_114_DensityPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem41 As System.Windows.Forms.ToolStripSeparator
End Class
End Namespace
