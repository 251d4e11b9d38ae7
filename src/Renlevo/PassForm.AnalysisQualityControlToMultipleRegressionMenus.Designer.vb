Namespace Renlevo
Partial Class PassForm
    Inherits System.Windows.Forms.Form

    Public WithEvents Menu_Analysis_QC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents xbarRChart2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents xbarSChart2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents xbarChart2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator58 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents rChart2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sChart2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator59 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cusumChart2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ewmaChart2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents moveAveChart2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator60 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents indMoveRangeChart2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_187_LevJenChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator61 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents pChart2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents npChart2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cChart2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents uChart2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator62 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents runsAnalysis2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents capability2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lagPlot4MenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_063_ParetoCharts2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_085_RRStudy As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_186_TolInt_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator98 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents accSamp1aMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents accptSamOcc1aMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator99 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuAnalysisRefIntervals As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents refInt1aMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents refIntOneX1aMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator108 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents passBabMedRegMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator104 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tolInt1dMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Regression As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Regression_Linear As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_153_LinReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents boxCoxLReg1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pasBabReg21MenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Regression_Multiple As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_157_MultReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents basMultReg1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator75 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_098_PrinCompR1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_263_NonDetReg1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_028_RSReg1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_097_RidR1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents robReg1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator76 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents multRegApp1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents multRegSc1cMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator154 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ancova2g2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ancova1w2MenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
