Namespace Renlevo
Partial Class PanelFrm
    Inherits System.Windows.Forms.Form

    Friend WithEvents menuSTTest123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPrdTTest123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu2STtest123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem126 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuLinReg123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem123 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuCFGen12 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuMicMen122 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem124 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuHotel1s123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHotel2123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem125 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuKapMir123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuNonparamROC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuROCOne1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTwoROCPaired2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTwoROCIndGrp2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuRunsAnalysis5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem78 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuNonparamSign As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTest23 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPairTest23 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuNonparamSpearman As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCorr1g As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCorrMat2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuLinReg3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem127 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuNonparamWilcoxon As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTest1_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTest1NI2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTest1Sup2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTest1Eq2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem142 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuTTestPaired2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPairedTNI2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPairedTSup2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPairedTEq2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem105 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Menu_Analysis_OperRes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuLP As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_084_LinProg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuMILP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuQP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem66b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuAssign As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuMF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuMCCF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuMST As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTransport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTransship As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Proportions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuProportionsOne As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
