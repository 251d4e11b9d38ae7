Namespace Renlevo
Partial Class PassForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents menuGraphicsForecastingSpectrum As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_042_TSSA_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsArma4MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsForestPlots As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_179_MetaCProp_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_181_MetaHazRat_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_180_MetaMeans_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_178_MetaProp_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_011_FunctionPlot_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem39 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuGraphicsHistograms As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_078_Histogram As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_176_HistogramComp As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_115_HistogramComp2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem70 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents combPlot5MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents combPlot2_5MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem73 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents circular4MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents capability3MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents kapMeier2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsLinePlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents linePlotMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents linePlot2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator41 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_314_3DLineChart As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_315_3DLineChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mosaicPlotsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsPercentilePlots As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_079_PctPlot As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_113_PctPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator31 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents combPlot6MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents combPlot2_6MenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_089_PieChart_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem63 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Menu_Graphics_ProbabilityPlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents normProbPlotMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents weibullProbPlotMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator26 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents chiSquareProbPlotMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents exponentialProbPlotMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents gammaProbPlotMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents halfNormalProbPlotMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lognormalProbPlotMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents uniformProbPlotMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem80 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents probPlotCompareMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Graphics_QCCharts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents xbarRChart1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents xbarSChart1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents xbarChart1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem43 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents rChart1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sChart1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem81 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cusumChart1MenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
