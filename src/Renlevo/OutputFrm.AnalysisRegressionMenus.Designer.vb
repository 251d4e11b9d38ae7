Namespace Renlevo
Partial NotInheritable Class OutputFrm
    Inherits System.Windows.Forms.Form

    Friend WithEvents _p430ANCOVA2G2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _p429ANCOVA1W2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _p427GLMFF2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _toolStripSeparator71 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _p156MR2013_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Regression_Logistic As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_390_LogReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _p381ConLogReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _toolStripSeparator74 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_046_Discrim1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _p083Probit1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _toolStripSeparator70 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _p161LogReg20091 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _menuAnalysisRegressionCox As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _p162CoxReg1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _p103WeiReg1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _toolStripSeparator79 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _p421CoxRegNI2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _p422CoxRegSup2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _p423CoxRegEq2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _toolStripSeparator138 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _p083Probit1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _toolStripSeparator72 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Menu_Analysis_Regression_Count As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_160_PoiReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _p389ZIPoiReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _toolStripSeparator107 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _p383NegBinReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _p386ZINBReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _toolStripSeparator77 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _p384GeoReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _menuAnalysisRegressionMethodComp As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_308_DemReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _p395PasBabReg11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _p263NDReg1c As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Regression_Nonlinear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _p015NonLinReg1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _toolStripSeparator80 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_177_CurveFitGen1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _p306MicMent1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_020_CurveFitSumFunc1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _toolStripSeparator73 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _p394FracPoly1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_017_CurveFitRPF1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_018_CurveFitRPS1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _p318HarmReg1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _toolStripSeparator81 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_013_RatioPolyFitM1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_014_RatioPolySearchM1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Regression_Survival As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_162_CoxReg1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_103_WeiReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _toolStripSeparator139 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _p421CoxRegNI3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _p422CoxRegSup3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _p423CoxRegEq3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _toolStripSeparator78 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _p083Probit1c As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
