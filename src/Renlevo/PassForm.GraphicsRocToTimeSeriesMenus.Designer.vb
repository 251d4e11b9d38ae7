Namespace Renlevo
Partial Class PassForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents moveAveChart1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ewmaChart1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem82 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents indMoveRangeChart1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_187_LevJenChart_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem83 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents pChart1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents npChart1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cChart1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents uChart1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem84 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents capability1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lagPlot3MenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_063_ParetoCharts_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents runsAnalysis4MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsRoc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents rocOne1cMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator25 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents twoRocPaired2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents twoRocIndGrp2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator130 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents rocCurve2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem48 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuGraphicsScatterPlots As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_081_ScatPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents threeDScatPlot1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem54 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents scatPlotError1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents scatPlotErrorSummary1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem44 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents scatPlotMatMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents scatPlotMatCf3MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator67 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_333_LagPlot_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsStemLeaf As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents stemLeaf0MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents stemLeafBb3MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsSurfacePlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents surfacePlot2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents contourPlot2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents rsReg1cMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuGraphicsTimeSeries As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsTimeSeriesAutocorr As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_035_AutoCorr_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator48 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_034_ARIMA_2b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_036_AutoARMA_2b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_043_TSARMA_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsTimeSeriesCrosscorr2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_037_CrossCorr_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsTimeSeriesData As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_035_AutoCorr_4b As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
