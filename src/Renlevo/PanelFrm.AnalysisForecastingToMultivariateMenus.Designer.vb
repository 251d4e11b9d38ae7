Namespace Renlevo
Partial Class PanelFrm
    Inherits System.Windows.Forms.Form

    Friend WithEvents _menuPPWei As ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem46 As ToolStripSeparator
    Friend WithEvents _menuPPCS As ToolStripMenuItem
    Friend WithEvents _menuPPEx As ToolStripMenuItem
    Friend WithEvents _menuPPGam As ToolStripMenuItem
    Friend WithEvents _menuPPHalfNorm As ToolStripMenuItem
    Friend WithEvents _menuPPLN As ToolStripMenuItem
    Friend WithEvents _menuPPUni As ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem116 As ToolStripSeparator
    Friend WithEvents _menuPPComp As ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem92 As ToolStripSeparator
    Public WithEvents Menu_Analysis_Forecasting As ToolStripMenuItem
    Public WithEvents P_034_ARIMA_1 As ToolStripMenuItem
    Public WithEvents P_036_AutoARMA_1 As ToolStripMenuItem
    Public WithEvents P_043_TSARMA_1 As ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem17 As ToolStripSeparator
    Public WithEvents P_035_AutoCorr_1 As ToolStripMenuItem
    Public WithEvents P_037_CrossCorr_1 As ToolStripMenuItem
    Public WithEvents P_042_TSSA_1 As ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem182 As ToolStripSeparator
    Public WithEvents P_038_TSDecomp_1 As ToolStripMenuItem
    Public WithEvents P_039_TSESH_1 As ToolStripMenuItem
    Public WithEvents P_040_TSEST_1 As ToolStripMenuItem
    Public WithEvents P_041_TSESTS_1 As ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem45 As ToolStripSeparator
    Friend WithEvents _menuPReg As ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem65 As ToolStripSeparator
    Friend WithEvents _menuRunsAnalysis1 As ToolStripMenuItem
    Friend WithEvents _menuAnalysisItemAnalysis As ToolStripMenuItem
    Friend WithEvents _menuItemAn1b As ToolStripMenuItem
    Friend WithEvents _menuIRA1b As ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem16b As ToolStripSeparator
    Public WithEvents Menu_Analysis_MetaAnal As ToolStripMenuItem
    Public WithEvents P_179_MetaCProp_1 As ToolStripMenuItem
    Public WithEvents P_181_MetaHazRat_1 As ToolStripMenuItem
    Public WithEvents P_180_MetaMeans_1 As ToolStripMenuItem
    Public WithEvents P_178_MetaProp_1 As ToolStripMenuItem
    Friend WithEvents _menuAnalysisMethodComp As ToolStripMenuItem
    Friend WithEvents _menuBlandAlt1a As ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem82b As ToolStripSeparator
    Friend WithEvents _menuDemReg1b As ToolStripMenuItem
    Friend WithEvents _menuPasBabReg1b As ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem111 As ToolStripSeparator
    Friend WithEvents _menuLinsCCC1b As ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem83b As ToolStripSeparator
    Friend WithEvents _menuGrubbs1b As ToolStripMenuItem
    Friend WithEvents _menuNormTest1b As ToolStripMenuItem
    Friend WithEvents _menuAnalysisMixedModels As ToolStripMenuItem
    Friend WithEvents _menuMixModGen As ToolStripMenuItem
    Friend WithEvents _menuMixModNoRM As ToolStripMenuItem
    Friend WithEvents _menuMixModRM As ToolStripMenuItem
    Friend WithEvents _menuMixModRC1 As ToolStripMenuItem
    Public WithEvents Menu_Analysis_Multivariate As ToolStripMenuItem
    Public WithEvents P_048_Factor As ToolStripMenuItem
    Public WithEvents P_053_PCA As ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem112 As ToolStripSeparator
    Public WithEvents P_044_CanCorr_1 As ToolStripMenuItem
    Public WithEvents P_047_ECov As ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem22b As ToolStripSeparator
End Class
End Namespace
