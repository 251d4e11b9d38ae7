Namespace FENBEFEN
Partial Public NotInheritable Class OutputFrm
    Inherits System.Windows.Forms.Form

    Public WithEvents textControl1 As TXTextControl.TextControl
    Friend WithEvents menuViewPrevPage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuViewNextPage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuViewNavPane As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuEditInsertBreak As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents RecentButton As RENLEVO1.DropDownButtonOrange
    Public WithEvents FavoritesButton As RENLEVO1.DropDownButtonOrange
    Friend WithEvents fillWindowBothButton As RENLEVO1.ButtonOrange
    Friend WithEvents contextMenuTreeView As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents contextMenuTreeViewGotoLocation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents contextMenuTreeViewCopySection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents contextMenuTreeViewDeleteSection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents timer2 As System.Windows.Forms.Timer
    Friend WithEvents timer3 As System.Windows.Forms.Timer
    Friend WithEvents contextMenuTreeViewCutSection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sendToCollectionButton As RENLEVO1.ButtonOrange
    Friend WithEvents autoAddChkBox As RENLEVO1.CheckBoxNC
    Friend WithEvents menuFileOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents outputWindowButton As RENLEVO1.ButtonOrange
    Friend WithEvents menuViewToolBar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents panel12 As RENLEVO1.PanelNC
    Friend WithEvents panelSeparatorTop As RENLEVO1.PanelNC
    Friend WithEvents panel4 As RENLEVO1.PanelNC
    Friend WithEvents panel13 As RENLEVO1.PanelNC
    Friend WithEvents panel17 As RENLEVO1.PanelNC
    Friend WithEvents panel16 As RENLEVO1.PanelNC
    Friend WithEvents panel15 As RENLEVO1.PanelNC
    Friend WithEvents panel14 As RENLEVO1.PanelNC
    Friend WithEvents panelNavPane As RENLEVO1.PanelNC
    Friend WithEvents pictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents panel1 As RENLEVO1.PanelNC
    Friend WithEvents panel27 As RENLEVO1.PanelNC
    Friend WithEvents panel28 As RENLEVO1.PanelNC
    Friend WithEvents panel2 As RENLEVO1.PanelNC
    Friend WithEvents panel3 As RENLEVO1.PanelNC
    Friend WithEvents toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuViewMaintain As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuViewFitToWidth As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
