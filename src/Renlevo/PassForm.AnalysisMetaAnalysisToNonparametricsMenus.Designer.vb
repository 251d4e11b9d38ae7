Namespace Renlevo
Partial Class PassForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents ToolStripMenuItem16 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Menu_Analysis_MetaAnal As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_179_MetaCProp_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_181_MetaHazRat_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_180_MetaMeans_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_178_MetaProp_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuAnalysisMethodComp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BlandAlt1aMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator82 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DemReg1bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasBabReg1bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator111 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LinsCcc1bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator83 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Grubbs1bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NormTest1bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuAnalysisMixedModels As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MixModGenMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MixModNoRmMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MixModRmMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MixModRc1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Multivariate As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_048_Factor As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents PrincipalComponents As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator112 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_044_CanCorr_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents EstimatedCovariance As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem22 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_046_Discrim_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_155_Hotell1_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_154_Hotell2_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_004_MANOVA_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem23 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents CorrespondenceAnalysis As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LogLin1bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MultidimensionalScaling As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem21 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuAnalysisNonDetects As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NdAnova1eMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NdReg1bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuAnalysisNonparametrics As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_305_CochransQ_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OneWay23MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CumInc2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator132 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents OneWay2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OneWay4MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator133 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_001_ANOVA2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator44 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents KapMeier5MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuAnalysisNonparametricsKTau As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Corr1hMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CrossTabs1cMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuAnalysisNonparametricsKs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TTest2_3MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem85 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DescStat1bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NormalityTests2MenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
