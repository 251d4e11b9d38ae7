' Declares, for one part of the partial form class, the menu item fields that its analysis menus
' use. Each field is WithEvents, so any method of the class with a matching Handles clause is
' bound to whichever item the field holds. Until a field is assigned it is Nothing, and those
' handlers get no events.
Namespace FENBEFEN
Partial Public NotInheritable Class OutputFrm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Friend fields are visible only inside this assembly, while the Public ones are also
    ''' reachable from other assemblies, so renaming or removing a Public field can break outside
    ''' code.
    ''' </summary>
    Friend WithEvents p050IRA1b As ToolStripMenuItem
    Public WithEvents Menu_Analysis_MetaAnal As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_179_MetaCProp_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_181_MetaHazRat_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_180_MetaMeans_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_178_MetaProp_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisMethodComp As ToolStripMenuItem
    Friend WithEvents p307BlandAlt1a As ToolStripMenuItem
    Friend WithEvents p308DemReg1b As ToolStripMenuItem
    Friend WithEvents p395PasBabReg1b As ToolStripMenuItem
    Friend WithEvents p121LinsCCC1b As ToolStripMenuItem
    Friend WithEvents p311Grubbs1b As ToolStripMenuItem
    Friend WithEvents p331NormTest1b As ToolStripMenuItem
    Friend WithEvents menuAnalysisMixedModels As ToolStripMenuItem
    Friend WithEvents p288MixModGen As ToolStripMenuItem
    Friend WithEvents p201MixModNoRM As ToolStripMenuItem
    Friend WithEvents p202MixModRM As ToolStripMenuItem
    Friend WithEvents p203MixModRC1 As ToolStripMenuItem
    ''' <summary>
    ''' Assigning a new item to a WithEvents field, even at run time, moves its Handles-bound
    ''' handlers from the old item to the new one.
    ''' </summary>
    Public WithEvents Menu_Analysis_Multivariate As ToolStripMenuItem
    Public WithEvents P_048_Factor As ToolStripMenuItem
    Public WithEvents PcaMenuItem As ToolStripMenuItem
    Public WithEvents P_044_CanCorr_1 As ToolStripMenuItem
    Public WithEvents EstimatedCovarianceMenuItem As ToolStripMenuItem
    Public WithEvents P_046_Discrim_1 As ToolStripMenuItem
    Public WithEvents P_155_Hotell1_1 As ToolStripMenuItem
    Public WithEvents P_154_Hotell2_1 As ToolStripMenuItem
    Public WithEvents P_004_MANOVA_1 As ToolStripMenuItem
    Public WithEvents CorrespondenceMenuItem As ToolStripMenuItem
    Friend WithEvents p003LogLin1b As ToolStripMenuItem
    Public WithEvents MdsMenuItem As ToolStripMenuItem
    Friend WithEvents menuAnalysisNonDetects As ToolStripMenuItem
    Friend WithEvents p262NDAnova1e As ToolStripMenuItem
    Friend WithEvents p263NDReg1b As ToolStripMenuItem
    Friend WithEvents menuAnalysisNonparametrics As ToolStripMenuItem
    Public WithEvents P_305_CochransQ_2 As ToolStripMenuItem
    Friend WithEvents p005OneWay23 As ToolStripMenuItem
    Friend WithEvents p147CumInc2 As ToolStripMenuItem
    ''' <summary>
    ''' These fields share a name stem, but each holds a separate item with its own events, so a
    ''' handler must name each one it should serve.
    ''' </summary>
    Friend WithEvents p005OneWay2 As ToolStripMenuItem
    Friend WithEvents p005OneWay4 As ToolStripMenuItem
    Public WithEvents P_001_ANOVA2 As ToolStripMenuItem
    Friend WithEvents p150KapMeier5 As ToolStripMenuItem
    Friend WithEvents menuAnalysisNonparametricsKTau As ToolStripMenuItem
    Friend WithEvents p374Corr1h As ToolStripMenuItem
    Friend WithEvents p164CrossTabs1c As ToolStripMenuItem
    Friend WithEvents menuAnalysisNonparametricsKS As ToolStripMenuItem
    Friend WithEvents p012TTest23 As ToolStripMenuItem
End Class
End Namespace
