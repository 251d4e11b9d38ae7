Namespace Renlevo
Partial Class PassForm
    Inherits System.Windows.Forms.Form

    Public WithEvents Menu_Tools_Macros_Play As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents panelHelp As RENLEVO1.PanelNC

    Friend WithEvents btnShowHideToolbar As RENLEVO1.ButtonOrange
    Friend WithEvents btnHelp As RENLEVO1.ButtonOrange
    Friend WithEvents btnHelpVideos As RENLEVO1.ButtonOrange
    Friend WithEvents toolStripSeparator47 As System.Windows.Forms.ToolStripSeparator

    Friend WithEvents toolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHelpVideosNavigator As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHelpVideosGettingStarted As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator49 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuHelpVideosAllVideos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHelpGettingStartedWindow As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents Menu_Help_DemoVideo As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents Menu_Help_FeaturesVideo As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents btnPurchase As RENLEVO1.ButtonOrange
    Friend WithEvents labelNC3 As RENLEVO1.LabelNC

    Friend WithEvents panelSearchButton As RENLEVO1.PanelNC

    Public WithEvents Menu_Graphics As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents menuGraphicsBarCharts As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_087_BarChart As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_109_BarChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem33 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_309_3DBarChart As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_310_3DBarChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator38 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_063_ParetoCharts_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents blandAltman7MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsBoxPlots As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_074_BoxPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents boxPlot2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem38 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents combPlot1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents combPlot2_1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem40 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuGraphicsCircular As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents circular2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents circular3MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem69 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_089_PieChart_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsContour As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_075_ContourPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem24 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents surfacePlot1bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents rsReg1bMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsCurveFitting As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_177_CurveFitGen_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents micMent2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator30 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_019_ScatPlotMatCF_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem27 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_011_FunctionPlot_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem42 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuGraphicsDensityPlots As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_082_DensityPlot As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_114_DensityPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem41 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents combPlot2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents combPlot2_2MenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
