Namespace Renlevo
Partial Class PanelFrm
    Inherits System.Windows.Forms.Form

    Public WithEvents P_083_Probit_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSpacer As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ToleranceIntervalMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem129 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuClustRates6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSurvParmConvTool2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_184_TimeCalc_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem25b As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Menu_Analysis_TimeSeries As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_034_AIRMA1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_036_AutoARMA1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_043_TheoARMA1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem84b As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_035_AutoCorr1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_037_CrossCorr1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_042_SpecAnalysis1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem85b As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_038_Decomp1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_039_ExpSmth1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_040_ExpSmthTrnd1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_041_ExpSmthTrndSeas1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem86b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuHarmReg1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem87 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuRuns1c As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_TTest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTestOne As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTest1_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem87b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuTTest1NI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTest1Sup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTest1Eq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTestPaired As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTestPaired1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem134 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuPairedTNI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPairedTSup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPairedTEq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTestTwo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTest2_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTest2MSD As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem39b2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuTTest2NI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTest2NI_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTestEQ As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem135 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuTTest2GS1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem136 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuANCOVA2G3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuBoxCox1Way2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem40b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuAnalysisTTestCrossover As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_145_CrossOver As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem90b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuCrossOverNI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCrossOverSup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCrossOverEq As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
