Namespace Renlevo
Partial Class OutputFrm
    Inherits System.Windows.Forms.Form

    Friend WithEvents toolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents labelNC2 As RENLEVO1.LabelNC
    Friend WithEvents outputCollectionButton As RENLEVO1.ButtonOrange
    Friend WithEvents menuFileClear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuFileCloseWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuEditFont As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuFileNewWindow As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents toolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents toolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents panelNC1 As RENLEVO1.PanelNC
    Friend WithEvents toolStripMenuItem8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolStripMenuItem11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuEditShowBigPic As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents contextMenuEditUndo As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents contextMenuEditRedo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents toolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents toolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents contextMenuEditFont As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents contextMenuEditDelete As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents contextMenuEditSelectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents contextMenuEditInsertBreak As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents toolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents contextMenuEditFind As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents contextMenuEditReplace As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents contextMenuTreeViewExpandHeadings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents contextMenuTreeViewCollapseHeadings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFilePageSetup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFileCreatePageBreaks As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents panelNC2 As RENLEVO1.PanelNC
    Public WithEvents Menu_Tools As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Tools_Calculators As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_072_ProbCalc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem71 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents P_138_ChiSquareESCalc As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_144_ORPropCalc As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_137_SDCalc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p139SurvParmConvTool1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Tools_Macros As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
