' Declares, as part of the PassForm window class, the fields that hold its graphics-menu entries
' and the separators between them, grouped as dot plots, error bar charts and forecasting entries.
' Each field is WithEvents, so a method in the class can attach to that item's events with a
' Handles clause, and assigning a new object to the field moves that wiring to the new object. The
' fields start as Nothing, so each must be assigned before any of its members is read. Option
' Strict Off lets this file use late binding and implicit narrowing conversions.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.PowerPacks
Imports Renlevo.ProgramSettings
Imports Renlevo.RENLEVOSupport

Namespace Renlevo
Partial Public Class PassForm
Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	''' <summary>
	''' The Friend fields are reachable from any code in the same assembly, while the Public fields
	''' prefixed P_ can also be reached from other assemblies.
	''' </summary>
	Friend WithEvents menuGraphicsDotPlots As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_076_DotPlot As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents dotPlot2MenuItem As System.Windows.Forms.ToolStripMenuItem
	''' <summary>
	''' A ToolStripSeparator raises no Click event, so WithEvents on it only matters if a handler
	''' targets one of its other events.
	''' </summary>
	Friend WithEvents toolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents combPlot3MenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents combPlot2_3MenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripSeparator29 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents menuGraphicsErrorBarCharts As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_088_ErrorBarCharts As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents errorBarCharts2MenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripSeparator28 As System.Windows.Forms.ToolStripSeparator
	''' <summary>
	''' This is a separate object from P_088_ErrorBarCharts, so handlers and Enabled or Visible
	''' settings on one do not carry over to the other.
	''' </summary>
	Public WithEvents P_391_ErrorBarChartsSum As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents errorBarCharts2SumMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents scatPlotError2MenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents scatPlotErrorSummary2MenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripSeparator68 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents combPlot4MenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents combPlot2_4MenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripSeparator21 As System.Windows.Forms.ToolStripSeparator
	''' <summary>
	''' The order of these declarations does not set the order of the menu, which comes from the
	''' position of each item in the DropDownItems collection it is added to.
	''' </summary>
	Public WithEvents Menu_Graphics_Forecasting As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents menuGraphicsForecastingAutocorr As System.Windows.Forms.ToolStripMenuItem
	''' <summary>
	''' P_035_AutoCorr_2, _3 and _4 share a prefix but are three distinct items, so each one needs
	''' its own handler or a shared handler that lists all of them.
	''' </summary>
	Public WithEvents P_035_AutoCorr_2 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripMenuItem10 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents P_034_ARIMA_2 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_036_AutoARMA_2 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_043_TSARMA_2 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents menuGraphicsForecastingCrosscorr As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_037_CrossCorr_2 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents menuGraphicsForecastingData As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_035_AutoCorr_4 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_037_CrossCorr_3 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_042_TSSA_3 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents tsArma3MenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents menuGraphicsForecastingDecomp As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_038_TSDecomp_3 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents menuGraphicsForecastingForecast As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents arima3MenuItem As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_036_AutoARMA_3 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_038_TSDecomp_2 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_039_TSESH_2 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_040_TSEST_2 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_041_TSESTS_2 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents lagPlot2MenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents menuGraphicsForecastingPartialAutocorr As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_035_AutoCorr_3 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents menuGraphicsForecastingPeriodograms As System.Windows.Forms.ToolStripMenuItem
	''' <summary>
	''' Like the AutoCorr items, P_042_TSSA_3 and P_042_TSSA_4 are independent objects that happen
	''' to share a name prefix.
	''' </summary>
	Public WithEvents P_042_TSSA_4 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents menuGraphicsForecastingRuns As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents runsAnalysis3MenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents menuGraphicsForecastingSerialCorrelation As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents P_153_LinReg1c As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents toolStripMenuItem86 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents multReg1cMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents basMultReg1eMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents multRegSc1eMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents robReg1cMenuItem As System.Windows.Forms.ToolStripMenuItem
	''' <summary>
	''' All of these fields share one class scope with the other parts of the partial class, so
	''' adding an entry whose name matches an existing member fails to compile.
	''' </summary>
	Friend WithEvents subSel2MenuItem As System.Windows.Forms.ToolStripMenuItem
#End Region 
End Class
End Namespace
