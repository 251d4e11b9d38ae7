Namespace FENBEFEN
Partial Class PassForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents menuAnalysisRegressionSubset As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_054_APReg As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_061_SWReg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents subSelMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_058_VarSel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem32 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents clr0MenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_162_CoxReg_3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_046_Discrim_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents geoReg0MenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_390_LogReg_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents negBinReg0MenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_160_PoiReg_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisRegressionTimeSeries As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_286_MultRegSC1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents harmReg1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator96 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsls1bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Reliability As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_147_CumInc1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_150_KapMeier1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_151_LifeTable1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator88 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_162_CoxReg1d As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_103_WeibullReg1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator140 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents coxRegNi4MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents coxRegSup4MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents coxRegEq4MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator89 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_101_BetaFit1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_102_WeibullFit1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_100_GammaFit1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator90 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_070_MHTest1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_083_Probit1e As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator91 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents TolIntOneB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator128 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents clustRates5MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents survParmConvTool1dMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_184_TimeCalc1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisRoc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents rocOne1aMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator106 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents twoRocPairedMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents twoRocIndGrpMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator95 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents roc1bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem30 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuAnalysisSurvey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents conTables1aMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents freqTables1gMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cochransQ1gMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator119 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents summaryTables1fMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sumLists123MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator159 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents clustMeans4MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents clustProps4MenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
