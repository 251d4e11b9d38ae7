Namespace Renlevo
Partial Class PanelFrm
    Inherits System.Windows.Forms.Form

    Friend WithEvents separatorToolStripMenuItem6 As System.Windows.Forms.ToolStripSeparator

    Friend WithEvents menuUpdateNotes As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents Menu_Tools As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Tools_Calculators As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_072_ProbCalc As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents separatorToolStripMenuItem71 As System.Windows.Forms.ToolStripSeparator

    Public WithEvents P_138_ChiSquareESCalc As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_144_ORPropCalc As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents P_137_SDCalc As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents menuSurvParmConvTool As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents Menu_Tools_Macros As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_200_MacroHome As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Tools_Macros_Play As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents panelSolveForBase As RENLEVO1.PanelNC

    Friend WithEvents radioButtonBase As RENLEVO1.RadioButtonNC

    Friend WithEvents splitContainerNC1 As RENLEVO1.SplitContainerNC

    Friend WithEvents panelHelpCenterBack As RENLEVO1.PanelCurvedNC

    Friend WithEvents panelNC5 As RENLEVO1.PanelNC

    Friend WithEvents panelHelpCenterButtons As RENLEVO1.PanelNC

    Friend WithEvents panelGuideMeNew As RENLEVO1.PanelNC

    Friend WithEvents btnHelpCenterGuideMeStop As RENLEVO1.ButtonOrange

    Friend WithEvents btnHelpCenterGuideMeForward As RENLEVO1.ButtonOrange

    Friend WithEvents btnHelpCenterGuideMeBackward As RENLEVO1.ButtonOrange

    Friend WithEvents btnHelpCenterGuideMeMain As RENLEVO1.ButtonOrange

    Friend WithEvents panelNC1 As RENLEVO1.PanelNC

    Friend WithEvents labelNC3 As RENLEVO1.LabelNC

    Friend WithEvents btnHelpCenterQuickStart As RENLEVO1.ButtonOrange

    Friend WithEvents btnHelpCenterVideosAll As RENLEVO1.ButtonOrange

    Friend WithEvents btnHelpCenterVideosGettingStarted As RENLEVO1.ButtonOrange

    Friend WithEvents panelNC4 As RENLEVO1.PanelNC

    Friend WithEvents labelNC2 As RENLEVO1.LabelNC

    Friend WithEvents btnHelpCenterExampleTemplate As RENLEVO1.ButtonOrange

    Friend WithEvents btnHelpCenterValidation As RENLEVO1.ButtonOrange

    Friend WithEvents btnHelpCenterExamples As RENLEVO1.ButtonOrange

    Friend WithEvents btnHelpCenterDocumentation As RENLEVO1.ButtonOrange

    Friend WithEvents panelNC2 As RENLEVO1.PanelNC

    Friend WithEvents labelNC1 As RENLEVO1.LabelNC

    Friend WithEvents panelNotesBack As RENLEVO1.PanelCurvedNC

    Friend WithEvents panelNC6 As RENLEVO1.PanelNC

    Public WithEvents RichTextBox_Notes As System.Windows.Forms.RichTextBox

    Friend WithEvents panelCurvedInfo As RENLEVO1.PanelCurvedNC

    Friend WithEvents labelNC4 As RENLEVO1.LabelNC

    Friend WithEvents panelNC108 As RENLEVO1.PanelNC

    Friend WithEvents panelCurvedHelpCenter As RENLEVO1.PanelCurvedNC

    Friend WithEvents btnHelpCenterShow As RENLEVO1.ButtonNC

    Friend WithEvents panelHelp As RENLEVO1.PanelNC

    Friend WithEvents btnPurchase As RENLEVO1.ButtonOrange

    Friend WithEvents btnHelpVideos As RENLEVO1.ButtonOrange

    Friend WithEvents btnHelp As RENLEVO1.ButtonOrange

    Friend WithEvents btnShowHideToolbar As RENLEVO1.ButtonOrange

    Friend WithEvents separatorToolStripMenuItem16 As System.Windows.Forms.ToolStripSeparator

    Friend WithEvents menuToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
