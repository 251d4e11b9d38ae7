' Holds the menu item fields that this part of the output form adds, each typed ToolStripMenuItem
' and declared WithEvents. Because they are WithEvents, any method of the class that names one of
' them in a Handles clause is hooked to that item's events each time the field is assigned, and
' unhooked from the previous item when the field is replaced.
Namespace FENBEFEN
Partial Public Class OutputFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each field stays Nothing until it is assigned; reading its members before then throws a
    ''' NullReferenceException, and no handler fires.
    ''' </summary>
    Friend WithEvents p024DescStat1b As ToolStripMenuItem
    Friend WithEvents p331NormalityTests2 As ToolStripMenuItem
    Friend WithEvents p186TolInt1b2 As ToolStripMenuItem
    Friend WithEvents p005ANOVA1W2 As ToolStripMenuItem
    Friend WithEvents p150KapMeier5b As ToolStripMenuItem
    Friend WithEvents menuAnalysisNonparametricsMWU As ToolStripMenuItem
    Friend WithEvents p012TTest22 As ToolStripMenuItem
    Friend WithEvents p316TTest2NI2 As ToolStripMenuItem
    Friend WithEvents p414TTest2NI2 As ToolStripMenuItem
    Friend WithEvents p317TTestEQ2 As ToolStripMenuItem
    ''' <summary>
    ''' Public rather than Friend, so code outside this assembly can also read or replace this item;
    ''' replacing it moves any Handles-bound handlers to the new item.
    ''' </summary>
    Public WithEvents P_145_CrossOver_2 As ToolStripMenuItem
    Friend WithEvents p415CrossOverNI2 As ToolStripMenuItem
    Friend WithEvents p416CrossOverSup2 As ToolStripMenuItem
    Friend WithEvents p417CrossOverEq2 As ToolStripMenuItem
    Friend WithEvents menuAnalysisNonparametricsMcNemar As ToolStripMenuItem
    Friend WithEvents p339McNemar2 As ToolStripMenuItem
    Friend WithEvents p164CrossTabs1d As ToolStripMenuItem
    Friend WithEvents p305CochransQ3 As ToolStripMenuItem
    ''' <summary>
    ''' Also Public, with the same reach as P_145_CrossOver_2.
    ''' </summary>
    Public WithEvents P_262_NonDetects_2 As ToolStripMenuItem
    Friend WithEvents menuAnalysisNonparametricsRand As ToolStripMenuItem
    Friend WithEvents p051_1STTest123 As ToolStripMenuItem
    Friend WithEvents p021PrdTTest123 As ToolStripMenuItem
    Friend WithEvents p012_2STtest123 As ToolStripMenuItem
    Friend WithEvents p153LinReg123 As ToolStripMenuItem
    Friend WithEvents p177CFGen12 As ToolStripMenuItem
    Friend WithEvents p306MicMen122 As ToolStripMenuItem
    Friend WithEvents p155Hotel1s123 As ToolStripMenuItem
    Friend WithEvents p154Hotel2123 As ToolStripMenuItem
    Friend WithEvents p150KapMir123 As ToolStripMenuItem
    Friend WithEvents menuAnalysisNonparametricsROC As ToolStripMenuItem
    Friend WithEvents p377ROCOne1d As ToolStripMenuItem
    Friend WithEvents p379TwoROCPaired2b As ToolStripMenuItem
    Friend WithEvents p378TwoROCIndGrp2b As ToolStripMenuItem
    Friend WithEvents p334RunsAnalysis5 As ToolStripMenuItem
    Friend WithEvents menuAnalysisNonparametricsSign As ToolStripMenuItem
    Friend WithEvents p051TTest23 As ToolStripMenuItem
    Friend WithEvents p021PairTest23 As ToolStripMenuItem
    Friend WithEvents menuAnalysisNonparametricsSpearman As ToolStripMenuItem
    Friend WithEvents p374Corr1g As ToolStripMenuItem
    Friend WithEvents p056CorrMat2 As ToolStripMenuItem
    Friend WithEvents p153LinReg3 As ToolStripMenuItem
End Class
End Namespace
