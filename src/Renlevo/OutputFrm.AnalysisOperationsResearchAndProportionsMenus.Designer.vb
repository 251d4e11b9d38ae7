Namespace Renlevo
Partial Class OutputFrm
    Inherits System.Windows.Forms.Form

    Friend WithEvents toolStripSeparator127 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuAnalysisNonparametricsWilcoxon As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p051TTest12 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p411TTest1NI2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p412TTest1Sup2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p413TTest1Eq2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator142 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p021TTestPaired2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p313TTestPairedNI2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p410TTestPairedSup2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p312TTestPairedEq2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator105 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Menu_Analysis_OperRes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p361LP As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_084_LinProg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p362MILP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p363QP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator66 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p365Assign As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p368MF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p369MCCF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p366MST As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p367SR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p364Transport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p380Transship As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Analysis_Proportions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisProportionsOne As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_057_Prop1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem88 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p418Prop1NI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p419Prop1Sup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p420Prop1Eq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator24 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuAnalysisProportionsTwo As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_332_Prop2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem89 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p335Prop2NI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p336Prop2Sup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p338Prop2Eq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p337Prop2TwoSided As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator160 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p425ClustProps3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p426ClustRates3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisProportionsTwoCorr As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_339_McNemar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem91 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p351CPropNI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p349CpropSup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p350CPropEQ As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator55 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuAnalysisProportionsMult As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_164_CrossTab_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_166_FreqTables_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem34 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_305_CochransQ_1 As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
