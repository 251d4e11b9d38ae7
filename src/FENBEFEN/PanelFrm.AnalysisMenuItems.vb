' Declares the menu item and separator fields that hold the analysis menu's entries, as one part
' of a partial form class. Each field is WithEvents, so any method in the class with a Handles
' clause naming one of them is subscribed to whatever object the field holds. Reassigning a field
' moves those subscriptions to the new object. Nothing here creates or arranges the items. Each
' field stays Nothing until other code assigns it, so handler binding and any lookup through a
' field only work after that assignment.
Namespace FENBEFEN
Partial Public NotInheritable Class PanelFrm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Separators carry no command of their own; they are fields only so that code can reach them,
    ''' for example to show or hide a group divider.
    ''' </summary>
    Friend WithEvents separatorToolStripMenuItem22b As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Public fields like this one can be reached from outside the assembly, while Friend ones stay
    ''' inside it, so changing the modifier changes who may reassign the field and so detach its
    ''' handlers.
    ''' </summary>
    Public WithEvents P_046_Discrim_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_155_Hotell1_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_154_Hotell2_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_004_MANOVA_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem23b As System.Windows.Forms.ToolStripSeparator
    Public WithEvents CorrespondenceAnalysisItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuLogLin1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MultidimensionalScalingItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem21b As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Declaration order here has no effect on where an item appears. Its position, and its nesting
    ''' under a parent item, come from the order in which items are added to a
    ''' ToolStripItemCollection.
    ''' </summary>
    Friend WithEvents menuAnalysisNonDetects As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuNDAnova1e As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuNDReg1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisNonparametrics As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_305_CochransQ_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOneWay23 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCumInc2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem132 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuOneWay2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOneWay4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem133 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_001_ANOVA2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem44b As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuKapMeier5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuNonparamKTau As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCorr1h As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCrossTabs1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuNonparamKS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTest2_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem85 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuDescStat1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuNormalityTests2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTolInt1b2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuANOVA1W2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem117 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuKapMeier5b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem75 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuMWU As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTest2_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTest2NI2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTest2NI2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTTestEQ2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem141 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_145_CrossOver_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCrossOverNI2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCrossOverSup2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCrossOverEq2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuNonparamMcNemar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuMcNemar2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCrossTabs1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCochransQ3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem37 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_262_NonDetects_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem11 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Renaming any of these fields breaks Handles clauses and other references that use the old
    ''' name, because WithEvents binding is resolved by field name at compile time.
    ''' </summary>
    Friend WithEvents menuNonparamRand As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
