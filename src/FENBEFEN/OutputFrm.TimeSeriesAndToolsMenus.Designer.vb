Namespace FENBEFEN
Partial Class OutputFrm
    Inherits System.Windows.Forms.Form

    Friend WithEvents menuGraphicsTimeSeriesData As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_035_AutoCorr_4b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_037_CrossCorr_3b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_042_TSSA_3b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p043TSARMA3b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsTimeSeriesDecomp As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_038_TSDecomp_3b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsTimeSeriesForecast As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p034ARIMA3b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_036_AutoARMA_3b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_038_TSDecomp_2b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_039_TSESH_2b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_040_TSEST_2b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_041_TSESTS_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p333LagPlot2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsTimeSeriesPartialAutocorr As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_035_AutoCorr_3b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsTimeSeriesPeriodograms As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_042_TSSA_4b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsTimeSeriesRuns As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p334RunsAnalysis3b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsTimeSeriesSerialCorrelation As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_153_LinReg1c2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator131 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p157MultReg1c2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p382BasMultReg1e2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p286MultRegSC1e2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p158RobReg1c2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p159SubSel2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsTimeSeriesSpectrum As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_042_TSSA_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p043TSARMA4b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator63 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuGraphics3DPlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p091ScatPlot3D2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p092SurfacePlot1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator43 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p309BarChart3D2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p310BarChart2_3D2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator42 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p314LineChart3D2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p315LineChart2_3D2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator57 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuGraphicsFindProc As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Tools_Data As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuToolsBoxCoxTransformation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p300BoxCoxSingle3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p301BoxCoxMultiGroup3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p302BoxCoxLinReg3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator33 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_260_DataMerge As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem76 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_093_DataReport As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_023_DataScreening As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p311GrubbsTest1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem72 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_287_DataSim As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem74 As System.Windows.Forms.ToolStripSeparator
End Class
End Namespace
