' Declares the menu item and separator fields that make up part of the form's Analysis menu, as
' one piece of the partial PassForm class. Every field is declared WithEvents, so any method of
' the class whose Handles clause names a field is bound to whatever object that field holds.
' Assigning a new object to a field moves those handlers to it. Declaring a field does not create
' its item or place it in a menu, so each field stays Nothing until something assigns it.
Imports Microsoft.VisualBasic.PowerPacks
Imports System
Imports TXTextControl
Imports FarPoint.Win
Imports Nevron.GraphicsCore
Imports Nevron.Chart
Imports Nevron.Chart.WinForm

Namespace Renlevo
Partial Public NotInheritable Class PassForm
	Inherits System.Windows.Forms.Form

#Region "Top-Level Menu Options"
#Region "Analysis Menu"
    ''' <summary>
    ''' These Friend fields can be reached from any code in the same assembly but not from outside
    ''' it, so renaming or removing one only affects code in this project.
    ''' </summary>
    Friend WithEvents clustProps4MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents clustRates4MenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Separator fields such as this one are declared WithEvents like the items. They stay in the
    ''' order listed here only if the code that fills the menu adds them in that order, since
    ''' declaration order alone sets nothing.
    ''' </summary>
    Friend WithEvents toolStripSeparator120 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents logLin1fMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator121 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents itemAnal1fMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator102 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents screen1bMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator122 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents descTablesRetiredMenuItem As System.Windows.Forms.ToolStripMenuItem
	''' <summary>
	''' Public fields like this one can be reached from other assemblies as well. Turning one into
	''' Friend, or renaming it, can therefore break callers outside this project, so change these
	''' with more care than the Friend fields.
	''' </summary>
	Public WithEvents Menu_Analysis_Survival As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_147_CumInc As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_150_KapMeier_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_151_LifeTable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem35 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_162_CoxReg_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_103_WeibullReg_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem36 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' These three items sit between separators, so they appear as one group in the menu if they
    ''' are added in that order.
    ''' </summary>
    Friend WithEvents coxRegNiMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents coxRegSupMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents coxRegEqMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator56 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_101_BetaFit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_102_WeibullFit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_100_GammaFit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem37 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_070_MHTest_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_083_Probit_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSpacer As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_186_TolInt_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator129 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents clustRates6MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents survParmConvTool2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_184_TimeCalc_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem25 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Only the parent item is declared here. Its entries below become a submenu only once they are
    ''' added to this item's DropDownItems collection.
    ''' </summary>
    Public WithEvents Menu_Analysis_TimeSeries As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_034_AIRMA1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_036_AutoARMA1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_043_TheoARMA1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator84 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_035_AutoCorr1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_037_CrossCorr1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_042_SpecAnalysis1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator85 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_038_Decomp1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_039_ExpSmth1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_040_ExpSmthTrnd1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_041_ExpSmthTrndSeas1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator86 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents harmReg1dMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator87 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents runs1cMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The t-test items are nested one level deeper than the others, because this field is meant to
    ''' hold further submenu parents rather than plain commands.
    ''' </summary>
    Public WithEvents Menu_Analysis_TTest As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' This item and the paired item below it act as parents for the fields that follow each of
    ''' them.
    ''' </summary>
    Friend WithEvents menuAnalysisTTestOne As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tTest1_1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem87 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tTest1NiMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tTest1SupMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tTest1EqMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A Handles clause can only name fields declared WithEvents, so removing that keyword here
    ''' would stop any handler for this item from compiling.
    ''' </summary>
    Friend WithEvents menuAnalysisTTestPaired As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tTestPaired1MenuItem As System.Windows.Forms.ToolStripMenuItem
#End Region

#End Region

End Class
End Namespace
