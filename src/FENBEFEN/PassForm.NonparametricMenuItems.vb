' Declares menu item references for a sealed WinForms form and contains no logic. Each item is
' held in a field declared WithEvents, so a method in this class can receive an item's events
' through a Handles clause that names the field.
Namespace FENBEFEN
Partial Public NotInheritable Class PassForm
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    ''' <summary>
    ''' WithEvents fields rebind any Handles-bound handlers when they are reassigned: the old item
    ''' loses the handlers and the new item gains them. While the field is Nothing, no handler runs.
    ''' </summary>
    Friend WithEvents normalityTests2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tolInt1bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents anova1W2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents kapMeier5bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisNonparametricsMwu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tTest2_2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tTest2Ni2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tTest2Ni2_2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tTestEq2MenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' This field is Public, while most of its neighbours are Friend, so code outside the assembly
    ''' can read or replace this item. Narrowing it to Friend would break any such callers.
    ''' </summary>
    Public WithEvents P_145_CrossOver_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents crossOverNi2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents crossOverSup2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents crossOverEq2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisNonparametricsMcNemar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mcNemar2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents crossTabs1dMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cochransQ3MenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' This field is also Public rather than Friend, so the same outside access applies, and
    ''' changing its access level needs the same care.
    ''' </summary>
    Public WithEvents P_262_NonDetects_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisNonparametricsRand As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tTest1StMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents prdTTest123MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents twoSttest123MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents linReg123MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cfGen12MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents micMen122MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents hotel1s123MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents hotel2123MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents kapMir123MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisNonparametricsRoc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents rocOne1dMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents twoRocPaired2bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents twoRocIndGrp2bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents runsAnalysis5MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisNonparametricsSign As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tTest23MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pairTest23MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisNonparametricsSpearman As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents corr1gMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents corrMat2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents linReg3MenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' This is the last declaration in the region. Every field here has the same ToolStripMenuItem
    ''' type, so any of them can be passed wherever a ToolStripMenuItem or ToolStripItem is
    ''' expected.
    ''' </summary>
    Friend WithEvents menuAnalysisNonparametricsWilcoxon As System.Windows.Forms.ToolStripMenuItem
#End Region
End Class
End Namespace
