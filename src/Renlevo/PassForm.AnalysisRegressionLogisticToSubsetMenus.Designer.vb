Namespace Renlevo
Partial NotInheritable Class PassForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents glmff2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator71 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mr20131MenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Regression_Logistic As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_390_LogReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents conLogReg1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator74 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_046_Discrim1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents probit1aMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator70 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents logReg20091MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisRegressionCox As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents coxReg1aMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents weiReg1aMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator79 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents coxRegNi2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents coxRegSup2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents coxRegEq2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator138 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents probit1bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator72 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Menu_Analysis_Regression_Count As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_160_PoiReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents zIPoiReg1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator107 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents negBinReg1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents zinbReg1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator77 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents geoReg1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisRegressionMethodComp As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_308_DemReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pasBabReg11MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ndReg1cMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Regression_Nonlinear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents nonLinReg1MenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator80 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_177_CurveFitGen1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents micMent1bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_020_CurveFitSumFunc1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator73 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents fracPoly1bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_017_CurveFitRPF1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_018_CurveFitRPS1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents harmReg1bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator81 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_013_RatioPolyFitM1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_014_RatioPolySearchM1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Regression_Survival As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_162_CoxReg1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_103_WeiReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator139 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents coxRegNi3MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents coxRegSup3MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents coxRegEq3MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator78 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents probit1cMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisRegressionSubset As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
