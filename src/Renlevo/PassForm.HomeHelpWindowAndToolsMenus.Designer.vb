Namespace Renlevo
Partial Class PassForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents CatRecent As RENLEVO1.ButtonOrange
    Friend WithEvents CustomizeFavorites As RENLEVO1.ButtonOrange
    Friend WithEvents PanelNC3 As RENLEVO1.PanelNC
    Friend WithEvents LabelNC2 As RENLEVO1.LabelNC
    Friend WithEvents Panel29 As RENLEVO1.PanelNC
    Friend WithEvents PanelCurvedNC1 As RENLEVO1.PanelCurvedNC
    Friend WithEvents Panel5 As RENLEVO1.PanelNC
    Friend WithEvents Panel6 As RENLEVO1.PanelNC
    Friend WithEvents PanelCurvedNC2 As RENLEVO1.PanelCurvedNC
    Friend WithEvents Panel8 As RENLEVO1.PanelNC
    Friend WithEvents Panel9 As RENLEVO1.PanelNC
    Friend WithEvents ToolTipNC1 As RENLEVO1.ToolTipNC
    Friend WithEvents ProcButtonListBase As RENLEVO1.ButtonOrange
    Public WithEvents CurrentButton As RENLEVO1.DropDownButtonOrange
    Friend WithEvents WebButton As RENLEVO1.ButtonOrange
    Friend WithEvents OptionsButton As RENLEVO1.ButtonOrange
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Public WithEvents P_186_MeansTwoPoissonRatio As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_185_MeansTwoPoissonDiff As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuTest As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Window_Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuHome As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuHomeOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuHomeExit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Help As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Help_PASSHomeHelp As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Help_About As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Help_Support As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Help_LicenseKey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Menu_Help_PurchaseInfo As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Help_MoreHelp As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Help_MoreHelp_QuickStart As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Help_MoreHelp_References As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Help_Updates As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Help_Citation As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Window_Output As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Window_OutputGallery As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Window_Spreadsheet As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Window_Separator2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Menu_Window_OutputSaved1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Window_OutputSaved2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Window_OutputSaved3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Window_OutputSaved4 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Window_OutputSaved5 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Window_PASSHome As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuHelpContactUs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Menu_Tools As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Tools_Calculators As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_072_ProbCalc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem71 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_138_ChiSquareESCalc As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_144_ORPropCalc As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_137_SDCalc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SurvParmConvToolMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Tools_Macros As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_200_MacroHome As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
