' Declares the form's menu item fields for its regression, reliability, ROC and survey analysis
' entries. Each field uses WithEvents, so any method of the class that names the field in a
' Handles clause is wired to whichever item the field holds at that moment. None of the fields has
' an initialiser, so each stays Nothing until it is assigned, and its events cannot fire before
' then.
Namespace FENBEFEN
Partial Public NotInheritable Class OutputFrm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Assigning a new item to a WithEvents field detaches the Handles-bound handlers from the old
    ''' item and attaches them to the new one, so replacing the field value also moves the event
    ''' wiring.
    ''' </summary>
    Friend WithEvents p083Probit1c As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' The order of these declarations has no effect on where items appear; menu position follows
    ''' the order in which items are added to a parent's DropDownItems collection.
    ''' </summary>
    Friend WithEvents menuAnalysisRegressionSubset As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Public fields such as this one can be read or replaced from other assemblies, while Friend
    ''' fields are limited to this assembly, so changing a modifier changes which code can reach the
    ''' item.
    ''' </summary>
    Public WithEvents P_054_APReg As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_061_SWReg As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p159SubSel As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_058_VarSel As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p381CLR0 As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_162_CoxReg_3 As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_046_Discrim_3 As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p384GeoReg0 As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_390_LogReg_2 As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p383NegBinReg0 As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_160_PoiReg_2 As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Handles clauses and other references must use each field name exactly as declared here,
    ''' including the mixed prefixes and casing, or they will not compile.
    ''' </summary>
    Friend WithEvents menuAnalysisRegressionTimeSeries As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_286_MultRegSC1 As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p318HarmReg1 As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p385TSLS1b As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents Menu_Analysis_Reliability As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_147_CumInc1b As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_150_KapMeier1b As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_151_LifeTable1b As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_162_CoxReg1d As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_103_WeibullReg1d As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p421CoxRegNI4 As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p422CoxRegSup4 As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p423CoxRegEq4 As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_101_BetaFit1b As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_102_WeibullFit1b As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_100_GammaFit1b As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_070_MHTest1b As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_083_Probit1e As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents TolInt1b As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p426ClustRates5 As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p139SurvParmConvTool1d As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_184_TimeCalc1b As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents menuAnalysisROC As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p377ROCOne1a As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p379TwoROCPaired As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p378TwoROCIndGrp As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p182ROC1b As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents menuAnalysisSurvey As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p164ConTables1a As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p166FreqTables1g As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p305CochransQ1g As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p393SummaryTables1f As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents p397SumLists123 As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Like every field above, this is a bare field with no property wrapper, so code with access
    ''' can assign it directly and rebind its handlers.
    ''' </summary>
    Friend WithEvents p424ClustMeans4 As System.Windows.Forms.ToolStripMenuItem

#End Region
End Class
End Namespace
