Namespace FENBEFEN
Partial Public NotInheritable Class OutputFrm
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    Friend WithEvents p116CombPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p117CombPlot2_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsDotPlots As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_076_DotPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p112DotPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p116CombPlot3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p117CombPlot2_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator29 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuGraphicsErrorBarCharts As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_088_ErrorBarCharts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p111ErrorBarCharts2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator28 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_391_ErrorBarChartsSum As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p392ErrorBarCharts2Sum As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p387ScatPlotError2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p388ScatPlotErrorSummary2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator68 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p116CombPlot4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p117CombPlot2_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator21 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Menu_Graphics_Forecasting As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsForecastingAutocorr As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_035_AutoCorr_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_034_ARIMA_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_036_AutoARMA_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_043_TSARMA_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsForecastingCrosscorr As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_037_CrossCorr_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsForecastingData As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_035_AutoCorr_4 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_037_CrossCorr_3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_042_TSSA_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p043TSARMA3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsForecastingDecomp As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_038_TSDecomp_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsForecastingForecast As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p034ARIMA3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_036_AutoARMA_3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_038_TSDecomp_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_039_TSESH_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_040_TSEST_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_041_TSESTS_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p333LagPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsForecastingPartialAutocorr As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_035_AutoCorr_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsForecastingPeriodograms As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_042_TSSA_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsForecastingRuns As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p334RunsAnalysis3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsForecastingSerialCorrelation As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_153_LinReg1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem86 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p157MultReg1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p382BasMultReg1e As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p286MultRegSC1e As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p158RobReg1c As System.Windows.Forms.ToolStripMenuItem
#End Region 
End Class
End Namespace
