Namespace FENBEFEN
Partial Class OutputFrm
    Inherits System.Windows.Forms.Form

    Friend WithEvents toolStripMenuItem81 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p326CUSUMChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p327MoveAveChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p328EWMAChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem82 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p329IndMoveRangeChart1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_187_LevJenChart_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem83 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p352PChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p353NPChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p354CChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p355UChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem84Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p330Capability1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p333LagPlot3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_063_ParetoCharts_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p334RunsAnalysis4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsROC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p377ROCOne1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator25 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p379TwoROCPaired2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p378TwoROCIndGrp2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator130 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p182ROCCurve2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem48 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuGraphicsScatterPlots As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_081_ScatPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p091ScatPlot3D1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem54 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p387ScatPlotError1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p388ScatPlotErrorSummary1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem44 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p107ScatPlotMat As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p019ScatPlotMatCF3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator67 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_333_LagPlot_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsStemLeaf As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p319StemLeaf0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p320StemLeafBB3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsSurfacePlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p092SurfacePlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p075ContourPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p028RSReg1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator23 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuGraphicsTimeSeries As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsTimeSeriesAutocorr As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_035_AutoCorr_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator48 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_034_ARIMA_2b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_036_AutoARMA_2b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_043_TSARMA_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsTimeSeriesCrosscorr2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_037_CrossCorr_2b As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
