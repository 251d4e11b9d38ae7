Namespace Renlevo
Partial Class PanelFrm
    Inherits System.Windows.Forms.Form

    Public WithEvents Menu_Analysis_DescriptiveStats As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_024_DescStat_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_393_DescTables_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDSSL2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem9b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuClustMeans3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem158 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_164_CrossTab_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_166_FreqTables_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem68b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuBoxCox1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_023_DataScreening_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_287_DataSim_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem29b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuOutlierTest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuNormalityTests As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem64b As System.Windows.Forms.ToolStripSeparator
    Public WithEvents AucItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_261_Circular_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToleranceIntervalItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem69b As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_165_DescTables_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_DOE As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_304_RandLists As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem32 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents DoeBibliographyItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_029_DOEFF As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_099_DOELS As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_030_DOERS As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_031_DOESD As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_032_DOET As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents DoeTwoLevelItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem12 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_086_DOEDG As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem13 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_105_DOEDO As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem14 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents DoeTwoLevelDesignItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_028_RSReg_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisDiagnosticTests As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuBinDiagSingle1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuBinDiagClus1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuBinDiag2Sam1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuBinDiagPair1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem118 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuROCOne1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem113 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuTwoROCPaired1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTwoROCIndGrp1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem114 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuROC1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisDistFit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuBetaFit1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDistFit1f As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGammaFit1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem101 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuGrubbsTest1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuNormTest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem115 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ToolStripMenuItem92 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPPNorm As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
