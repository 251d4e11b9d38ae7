Namespace Renlevo
Partial Class PanelFrm
    Inherits System.Windows.Forms.Form

    Public WithEvents P_186_TolInt_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem98 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuAccSamp1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAcceptSamOCC1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem99 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuAnalysisRefIntervals As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuRefInt1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuRefIntOneX1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem108 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuPassBabMedReg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem104 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuTolInt1d As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Regression As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Regression_Linear As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_153_LinReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuBoxCoxLReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPasBabReg21 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Regression_Multiple As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_157_MultReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuBasMultReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem75b As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_098_PrinCompR1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_263_NonDetReg1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_028_RSReg1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_097_RidR1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuRobReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem76b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuMultRegApp1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuMultRegSC1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem154 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuANCOVA2G2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuANCOVA1W2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGLMFF2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem71b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuMR2013 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Regression_Logistic As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_390_LogReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuConLogReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem74b As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_046_Discrim1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuProbit1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem70b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuLogReg2009 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisRegressionCox As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCoxReg1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuWeiReg1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem79 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuCoxRegNI2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCoxRegSup2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCoxRegEq2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem138 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuProbit1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem72b As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Menu_Analysis_Regression_Count As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_160_PoiReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuZIPoiReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem107 As System.Windows.Forms.ToolStripSeparator
End Class
End Namespace
