Namespace FENBEFEN
Partial Public NotInheritable Class OutputFrm
    Inherits System.Windows.Forms.Form

    Friend WithEvents menuFileRecent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolBarPanel As RENLEVO1.PanelNC
    Friend WithEvents saveButton As RENLEVO1.ButtonOrange
    Friend WithEvents printButton As RENLEVO1.ButtonOrange
    Friend WithEvents findButton As RENLEVO1.ButtonOrange
    Friend WithEvents nextPageButton As RENLEVO1.ButtonOrange
    Friend WithEvents prevPageButton As RENLEVO1.ButtonOrange
    Friend WithEvents copyButton As RENLEVO1.ButtonOrange
    Friend WithEvents passHomeButton As RENLEVO1.ButtonOrange
    Friend WithEvents btnSpreadsheet As RENLEVO1.ButtonOrange
    Friend WithEvents splitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents treeView1 As System.Windows.Forms.TreeView
    Private WithEvents rulerBar1 As TXTextControl.RulerBar
    Friend WithEvents showBookmarksButton As RENLEVO1.ButtonOrange
    Friend WithEvents trackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents statusBarPanel As RENLEVO1.PanelNC
    Friend WithEvents zoomMinusButton As RENLEVO1.ButtonNC
    Friend WithEvents zoomPlusButton As RENLEVO1.ButtonNC
    Friend WithEvents panel9 As RENLEVO1.PanelNC
    Friend WithEvents expandOutNavButton As RENLEVO1.ButtonOrange
    Friend WithEvents label7 As RENLEVO1.LabelNC
    Friend WithEvents collapseOutNavButton As RENLEVO1.ButtonOrange
    Friend WithEvents closeOutNavButton As RENLEVO1.ButtonOrange
    Friend WithEvents fillWindowButton2 As RENLEVO1.ButtonOrange
    Friend WithEvents toolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents dontFillWindowButton As RENLEVO1.ButtonOrange
    Friend WithEvents zoomPercentBox1 As RENLEVO1.ComboBoxNC
    Friend WithEvents timer1 As System.Windows.Forms.Timer
    Friend WithEvents pageLabel As RENLEVO1.LabelNC
End Class
End Namespace
