' Declares, in one part of the PanelFrm form, menu item and separator fields that the form's menu
' code can reference and handle. Every field is declared WithEvents, so a handler in this class
' that names a field in a Handles clause is attached when an object is assigned to that field and
' detached when the field is reassigned. The fields hold Nothing until an item is assigned, so any
' code that reads them must run after that assignment. Public fields can be reached from other
' assemblies, while Friend fields are limited to this assembly.
Namespace Renlevo
Partial Public NotInheritable Class PanelFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' If a different item is assigned to this WithEvents field, its Handles handlers move to the
    ''' new item; setting the field to Nothing detaches them.
    ''' </summary>
    Friend WithEvents menuGraphicsCircular As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCircular2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCircular3 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Separator fields are WithEvents too, but a ToolStripSeparator has no DropDownItems or
    ''' Checked property, so code that treats every field as a ToolStripMenuItem must skip these.
    ''' </summary>
    Friend WithEvents separatorToolStripMenuItem69 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Public rather than Friend, so code in another assembly can read or replace this item, and a
    ''' replacement from outside still rewires this class's Handles handlers.
    ''' </summary>
    Public WithEvents P_089_PieChart_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsContour As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_075_ContourPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem24 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menu3DSurfacePlot1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuRSReg1b2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsCurveFitting As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_177_CurveFitGen_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuMicMent2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem30 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_019_ScatPlotMatCF_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem27 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_011_FunctionPlot_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem42 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuGraphicsDensityPlots As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_082_DensityPlot As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_114_DensityPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem41 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuCombPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCombPlot2_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsDotPlots As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_076_DotPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDotPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuCombPlot3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCombPlot2_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem29 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuGraphicsErrorBarCharts As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_088_ErrorBarCharts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuErrorBarCharts2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem28 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_391_ErrorBarChartsSum As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuErrorBarCharts2Sum As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem47 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuScatPlotError2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuScatPlotErrorSummary2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem68 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuCombPlot4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCombPlot2_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem21 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Public like the P_ fields, so callers outside the assembly can reach this item and anything
    ''' added to its DropDownItems.
    ''' </summary>
    Public WithEvents Menu_Graphics_Forecasting As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuForecastingAutocorr As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_035_AutoCorr_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem10 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_034_ARIMA_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_036_AutoARMA_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_043_TSARMA_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuForecastingCrosscorr As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_037_CrossCorr_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuForecastingData As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_035_AutoCorr_2 and P_035_AutoCorr_4 are separate fields, so a Handles clause that names
    ''' one does not run for the other unless both are listed.
    ''' </summary>
    Public WithEvents P_035_AutoCorr_4 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_037_CrossCorr_3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_042_TSSA_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTSARMA3 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Because the class is Partial, every field here joins the single PanelFrm type at compile
    ''' time, so each name must stay unique across every declaration of that class.
    ''' </summary>
    Friend WithEvents menuForecastingDecomp As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
