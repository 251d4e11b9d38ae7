Namespace Renlevo
Partial Class PanelFrm
    Inherits System.Windows.Forms.Form

    Friend WithEvents menuCoxRegEq4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem89b As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_101_BetaFit1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_102_WeibullFit1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_100_GammaFit1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem90 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_070_MHTest1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_083_Probit1e As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem91b As System.Windows.Forms.ToolStripSeparator
    Public WithEvents TolIntAltItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents separatorToolStripMenuItem128 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuClustRates5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSurvParmConvTool1d As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_184_TimeCalc1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisROC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuROCOne1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem106 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuTwoROCPaired As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTwoROCIndGrp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem95 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuROC1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem30b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuAnalysisSurvey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuConTables1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFreqTables1g As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCochransQ1g As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem119 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuSummaryTables1f As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSumLists123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem159 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuClustMeans4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuClustProps4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuClustRates4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem120 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuLogLin1f As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem121 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuItemAnal1f As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem102 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuScreen1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem122 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuDescTablesRetired As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Survival As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_147_CumInc As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_150_KapMeier_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_151_LifeTable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem35b As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_162_CoxReg_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_103_WeibullReg_2 As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents separatorToolStripMenuItem36 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuCoxRegNI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCoxRegSup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCoxRegEq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem56 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_101_BetaFit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_102_WeibullFit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_100_GammaFit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem37b As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_070_MHTest_2 As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
