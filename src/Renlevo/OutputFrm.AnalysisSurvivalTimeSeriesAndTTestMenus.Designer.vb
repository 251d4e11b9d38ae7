Namespace Renlevo
Partial Class OutputFrm
        Inherits System.Windows.Forms.Form

    Friend WithEvents p424ClustMeans4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p425ClustProps4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p426ClustRates4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator120 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p003LogLin1f As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator121 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p049ItemAnal1f As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator102 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p023Screen1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator122 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p165DescTablesRetired As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Survival As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_147_CumInc As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_150_KapMeier_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_151_LifeTable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem35 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_162_CoxReg_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_103_WeibullReg_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem36 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p421CoxRegNI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p422CoxRegSup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p423CoxRegEq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator56 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_101_BetaFit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_102_WeibullFit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_100_GammaFit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem37 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_070_MHTest_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_083_Probit_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSpacer As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_186_TolInt_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator129 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p426ClustRates6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p139SurvParmConvTool2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_184_TimeCalc_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem25 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Menu_Analysis_TimeSeries As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_034_AIRMA1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_036_AutoARMA1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_043_TheoARMA1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator84 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_035_AutoCorr1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_037_CrossCorr1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_042_SpecAnalysis1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator85 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_038_Decomp1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_039_ExpSmth1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_040_ExpSmthTrnd1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_041_ExpSmthTrndSeas1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator86 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p318HarmReg1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator87 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p334Runs1c As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_TTest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisTTestOne As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p051TTest1_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem87 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p411TTest1NI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p412TTest1Sup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p413TTest1Eq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisTTestPaired As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
