Namespace Renlevo
Partial NotInheritable Class PanelFrm
    Inherits System.Windows.Forms.Form

    Friend WithEvents _menuNegBinReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _menuZINBReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem77b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _menuGeoReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _menuAnalysisRegressionMethodComp As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_308_DemReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _menuPasBabReg11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _menuNDReg1c As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Regression_Nonlinear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _menuNonLinReg1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem80b As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_177_CurveFitGen1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _menuMicMent1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_020_CurveFitSumFunc1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem73b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _menuFracPoly1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_017_CurveFitRPF1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_018_CurveFitRPS1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _menuHarmReg1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem81b As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_013_RatioPolyFitM1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_014_RatioPolySearchM1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Regression_Survival As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_162_CoxReg1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_103_WeiReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem139 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _menuCoxRegNI3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _menuCoxRegSup3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _menuCoxRegEq3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem78b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _menuProbit1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _menuAnalysisRegressionSubset As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_054_APReg As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_061_SWReg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _menuSubSel As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_058_VarSel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem32b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _menuCLR0 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_162_CoxReg_3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_046_Discrim_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _menuGeoReg0 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_390_LogReg_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _menuNegBinReg0 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_160_PoiReg_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _menuAnalysisRegressionTimeSeries As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_286_MultRegSC1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _menuHarmReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem96 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _menuTSLS1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Reliability As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_147_CumInc1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_150_KapMeier1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_151_LifeTable1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem88b As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_162_CoxReg1d As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_103_WeibullReg1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _separatorToolStripMenuItem140 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _menuCoxRegNI4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _menuCoxRegSup4 As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
