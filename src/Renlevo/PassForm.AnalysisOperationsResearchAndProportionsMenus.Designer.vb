Namespace Renlevo
Partial Class PassForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents tTest1_2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tTest1Ni2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tTest1Sup2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tTest1Eq2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator142 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tTestPaired2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pairedTNi2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pairedTSup2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pairedTEq2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator105 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Menu_Analysis_OperRes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lpMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_084_LinProg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents milpMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents qpMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents assignMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mfMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mccfMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mstMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents srMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents transportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents transshipMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Proportions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisProportionsOne As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_057_Prop1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem88 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents prop1NiMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents prop1SupMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents prop1EqMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator24 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuAnalysisProportionsTwo As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_332_Prop2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem89 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents prop2NiMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents prop2SupMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents prop2EqMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents prop2TwoSidedMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator160 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents clustProps3MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents clustRates3MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisProportionsTwoCorr As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_339_McNemar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem91 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cPropNiMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cpropSupMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cPropEqMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator55 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuAnalysisProportionsMult As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_164_CrossTab_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_166_FreqTables_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem34 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_305_CochransQ_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_003_LogLin_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_070_MHTest_1 As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
