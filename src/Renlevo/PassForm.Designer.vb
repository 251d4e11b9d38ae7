Namespace Renlevo
Partial Public NotInheritable Class PassForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents MenuWindowItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuWindowSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuWindowSeparator2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Menu_Window_Last1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Window_Last2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Window_Last3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Window_Last4 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Window_Last5 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Window_Last6 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Window_Favorites As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Window_Recent As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents FavoritesButton As RENLEVO1.DropDownButtonOrange
    Public WithEvents RecentButton As RENLEVO1.DropDownButtonOrange
    Friend WithEvents HeaderPanel As RENLEVO1.PanelNC
    Friend WithEvents PagesContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents FooterPanel As RENLEVO1.PanelNC
    Friend WithEvents TitleLabel As RENLEVO1.LabelNC
    Friend WithEvents SubtitleLabel As RENLEVO1.LabelNC
    Friend WithEvents StatusLabel As RENLEVO1.LabelNC
    Friend WithEvents DateLabel As RENLEVO1.LabelNC
    Friend WithEvents TimeLabel As RENLEVO1.LabelNC
    Friend WithEvents PageCountLabel As RENLEVO1.LabelNC
    Friend WithEvents NameLabel As RENLEVO1.LabelNC
    Friend WithEvents CodeLabel As RENLEVO1.LabelNC
    Friend WithEvents TotalLabel As RENLEVO1.LabelNC
    Friend WithEvents AmountLabel As RENLEVO1.LabelNC
    Friend WithEvents RefLabel As RENLEVO1.LabelNC
    Friend WithEvents NoteLabel As RENLEVO1.LabelNC
    Friend WithEvents DescriptionLabel As RENLEVO1.LabelNC
    Friend WithEvents ValueLabel As RENLEVO1.LabelNC
    Friend WithEvents UnitLabel As RENLEVO1.LabelNC
    Friend WithEvents ErrorLabel As RENLEVO1.LabelNC
    Friend WithEvents WarningLabel As RENLEVO1.LabelNC
    Friend WithEvents InfoLabel As RENLEVO1.LabelNC
    Friend WithEvents HintLabel As RENLEVO1.LabelNC
    Friend WithEvents CaptionLabel As RENLEVO1.LabelNC
    Friend WithEvents ModeLabel As RENLEVO1.LabelNC
    Friend WithEvents LevelLabel As RENLEVO1.LabelNC
    Friend WithEvents RoleLabel As RENLEVO1.LabelNC
    Friend WithEvents SourceLabel As RENLEVO1.LabelNC
    Friend WithEvents TargetLabel As RENLEVO1.LabelNC
    Friend WithEvents OwnerLabel As RENLEVO1.LabelNC
    Friend WithEvents GroupLabel As RENLEVO1.LabelNC
End Class
End Namespace
