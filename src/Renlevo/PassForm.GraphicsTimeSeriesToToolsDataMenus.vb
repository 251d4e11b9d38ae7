' Declares the WithEvents fields that hold PassForm's ToolStripMenuItem and ToolStripSeparator
' controls, and the form's other partial parts share these same fields. PassForm is a sealed Form.
' Every field starts as Nothing and stays so until some code assigns it. Because each field is
' WithEvents, a method with a Handles clause naming one is attached to whatever object the field
' holds, and assigning a new object moves that handler from the old item to the new one.
Namespace Renlevo
Partial Public NotInheritable Class PassForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A Public field like this can be read and replaced from other assemblies, and replacing it
    ''' rebinds its Handles-clause handlers to the new item.
    ''' </summary>
    Public WithEvents P_037_CrossCorr_3b As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_042_TSSA_3b As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' A Friend field like this is reachable only from code in the same assembly, unlike the Public
    ''' ones around it.
    ''' </summary>
    Friend WithEvents tsArma3bMenuItem As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' The order of these declarations sets nothing about menu layout; an item shows under another
    ''' only after it is added to that item's DropDownItems.
    ''' </summary>
    Friend WithEvents menuGraphicsTimeSeriesDecomp As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_038_TSDecomp_3b As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents menuGraphicsTimeSeriesForecast As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents arima3bMenuItem As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_036_AutoARMA_3b As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_038_TSDecomp_2b As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_039_TSESH_2b As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_040_TSEST_2b As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_041_TSESTS_2b As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents lagPlot2bMenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents menuGraphicsTimeSeriesPartialAutocorr As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_035_AutoCorr_3b As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents menuGraphicsTimeSeriesPeriodograms As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_042_TSSA_4b As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents menuGraphicsTimeSeriesRuns As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents runsAnalysis3bMenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents menuGraphicsTimeSeriesSerialCorrelation As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_153_LinReg1c2 As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' A separator still inherits ToolStripItem events such as Click, so a Handles clause can bind
    ''' to it like to the menu items.
    ''' </summary>
    Friend WithEvents toolStripSeparator131 As System.Windows.Forms.ToolStripSeparator

    Friend WithEvents multReg1c2MenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents basMultReg1e2MenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents multRegSc1e2MenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents robReg1c2MenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents subSel2bMenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents menuGraphicsTimeSeriesSpectrum As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_042_TSSA_2b As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents tsArma4bMenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents toolStripSeparator63 As System.Windows.Forms.ToolStripSeparator

    Friend WithEvents menuGraphics3dPlots As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents threeDScatPlot2MenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents surfacePlot1MenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents toolStripSeparator43 As System.Windows.Forms.ToolStripSeparator

    Friend WithEvents threeDBarChart2Menu2MenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents threeDBarChart2_2MenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents toolStripSeparator42 As System.Windows.Forms.ToolStripSeparator

    Friend WithEvents threeDLineChart2Menu2MenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents threeDLineChart2_2MenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents toolStripSeparator57 As System.Windows.Forms.ToolStripSeparator

    Friend WithEvents menuGraphicsFindProc As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents Menu_Tools_Data As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents menuToolsBoxCoxTransformation As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents boxCoxSingle3MenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents boxCoxMultiGroup3MenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents boxCoxLinReg3MenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents toolStripSeparator23 As System.Windows.Forms.ToolStripSeparator

    Public WithEvents P_260_DataMerge As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' This field is typed ToolStripSeparator, as are toolStripMenuItem72 and toolStripMenuItem74,
    ''' so it has no ToolStripMenuItem members such as DropDownItems or Checked.
    ''' </summary>
    Friend WithEvents toolStripMenuItem76 As System.Windows.Forms.ToolStripSeparator

    Public WithEvents P_093_DataReport As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_023_DataScreening As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents grubbsTest1cMenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents toolStripMenuItem72 As System.Windows.Forms.ToolStripSeparator

    Public WithEvents P_287_DataSim As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents toolStripMenuItem74 As System.Windows.Forms.ToolStripSeparator

    Friend WithEvents menuToolsDataMatching As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' A WithEvents field compiles to a property, so every assignment runs the handler rewiring;
    ''' setting it to Nothing detaches its Handles-clause handlers from the old item.
    ''' </summary>
    Public WithEvents P_299_DataMatchGreedy As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
