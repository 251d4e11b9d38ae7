Namespace FENBEFEN
Partial Class PassForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents ToolStripSeparator134 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PairedTNiMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PairedTSupMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PairedTEqMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuAnalysisTTestTwo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TTest2_1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TTest2MsdMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator39 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TTest2NiMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TTest2Ni2bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TTestEqMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator135 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TTest2Gs1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator136 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Ancova2g3MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BoxCox1Way2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator40 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuAnalysisTTestCrossover As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_145_CrossOver As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem90 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CrossOverNiMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CrossOverSupMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CrossOverEqMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator36 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuAnalysisTTestMultivariate As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_155_Hotell1_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_154_Hotell2_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator137 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MethodComparisonMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BlandAltman82MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem20 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Doe2Ld2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuAnalysisTwoWayTables As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CrossTabs1bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_166_FreqTables_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator93 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CochQ1dMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LogLin1eMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ManHan1bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem79 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuAnalysisFindProc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem26 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ClustHeapMapMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuGraphicsDendrograms As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HCluster2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClustHeapMap2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuGraphicsHeatMaps As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClustHeapMap3MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem96 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SurfacePlot3MenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_075_ContourPlot3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
End Class
End Namespace
