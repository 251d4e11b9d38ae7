Namespace Renlevo
Partial Class PanelFrm
    Inherits System.Windows.Forms.Form

    Friend WithEvents separatorToolStripMenuItem63 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Menu_Graphics_ProbabilityPlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuNormProbPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuWeibullProbPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem26 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuChiSquareProbPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuExponentialProbPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGammaProbPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHalfNormalProbPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuLognormalProbPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUniformProbPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem80 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuProbPlotCompare As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Graphics_QCCharts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuXbarRChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuXbarSChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuXbarChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem43 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuRChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem81 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuCUSUMChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuMoveAveChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuEWMAChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem82 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuIndMoveRangeChart1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_187_LevJenChart_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem83 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuPChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuNPChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem84 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuCapability1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuLagPlot3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_063_ParetoCharts_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuRunsAnalysis4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsROC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuROCOne1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem25 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuTwoROCPaired2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTwoROCIndGrp2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem130 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuROCCurve2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem48 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuGraphicsScatterPlots As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_081_ScatPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu3DScatPlot1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem54b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuScatPlotError1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuScatPlotErrorSummary1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem44 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuScatPlotMat As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
