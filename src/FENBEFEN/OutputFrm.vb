Imports RENLEVO1
Imports TXTextControl

Imports Extreme.Statistics
Imports Extreme.Numerics

Imports System.Runtime.Serialization.Formatters

Namespace FENBEFEN
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class OutputFrm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Every control and menu entry is declared WithEvents, so a method can attach to it with a
    ''' Handles clause. Visual Basic wraps each WithEvents field in a property. Assigning a new
    ''' object to one of these fields detaches the Handles methods from the old instance and
    ''' attaches them to the new one. Assigning Nothing leaves those methods with no source.
    ''' </summary>
    Friend WithEvents menuStrip1 As System.Windows.Forms.MenuStrip
    ''' <summary>
    ''' Friend access lets any code in the same assembly read this field or assign a new object to
    ''' it, not only this form. Because the field is WithEvents, such an assignment made from
    ''' outside also moves this form's Handles methods onto the new object. A top-level item opens
    ''' its drop-down when clicked. The Enabled and Checked states of the entries under it can be
    ''' refreshed in its DropDownOpening event, which is raised every time before the list is shown.
    ''' </summary>
    Friend WithEvents Menu_File As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Save and Save As are separate items, each with its own Click event. A ShortcutKeys value set
    ''' on either one is handled by the form's command-key processing before the focused control's
    ''' KeyDown event. A disabled item does not answer its shortcut, so setting Enabled to False on
    ''' Save also switches off its key combination.
    ''' </summary>
    Friend WithEvents Menu_File_Save As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_File_SaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_File_Export As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A ToolStripSeparator has only one owner at a time, like any ToolStripItem. Each menu that
    ''' shows a dividing line needs its own separator instance, which is why so many numbered
    ''' separators exist.
    ''' </summary>
    Friend WithEvents menuItem6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_File_OutputOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_File_PrintPreview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_File_Print As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A drop-down does not hide a separator when the items beside it are hidden. If every entry
    ''' next to menuItem10 is made invisible, this line stays on screen. It can then end up at the
    ''' top or bottom of the list, or next to another separator, unless its own Visible property is
    ''' set as well.
    ''' </summary>
    Friend WithEvents menuItem10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Edit As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Undo and Redo here, and ContextMenu_Edit_Undo and ContextMenu_Edit_Redo, carry four
    ''' independent Enabled values. These declarations tie none of them to whether the text control
    ''' can actually undo or redo. Each one shows the right state only after code sets it, for
    ''' instance just before its menu opens.
    ''' </summary>
    Friend WithEvents Menu_Edit_Undo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Edit_Redo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItem4 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' A shortcut such as Ctrl+X assigned to Cut, Copy or Paste is taken by menu processing before
    ''' the focused control's KeyDown event. The item's Click handler then runs in place of whatever
    ''' the control would have done with those keys, so that handler has to carry out the clipboard
    ''' work itself.
    ''' </summary>
    Friend WithEvents Menu_Edit_Cut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Edit_Copy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Edit_Paste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItem9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Edit_Delete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Edit_SelectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItem13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Edit_Find As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Edit_Replace As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_View As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' ToolStripMenuItem has no built-in radio grouping. Checking Normal does not uncheck Page
    ''' Layout or the reverse, so any mutual exclusion between these two entries has to be set by
    ''' hand.
    ''' </summary>
    Friend WithEvents Menu_View_Normal As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The same layout choice is also offered by ViewPageLayoutButton and ViewContinuousButton, and
    ''' the ViewMode field further down holds a _PageView value. These are four separate pieces of
    ''' state. A change to one leaves the others as they were unless code copies the choice into
    ''' each of them.
    ''' </summary>
    Friend WithEvents Menu_View_PageLayout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItem8 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' When CheckOnClick is on, the item flips its own Checked value before it raises Click, so a
    ''' Click handler already sees the new state. CheckedChanged also fires when code assigns
    ''' Checked. A handler on that event therefore runs for programmatic changes too, while Click
    ''' runs only for a user's click or a PerformClick call.
    ''' </summary>
    Friend WithEvents Menu_View_StatusBar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_View_HorizontalRuler As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItem19 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' An item that has DropDownItems does not raise Click in response to its ShortcutKeys, because
    ''' menu key processing skips items with children. Key combinations for zooming therefore belong
    ''' on the individual level entries below this one, not on this parent.
    ''' </summary>
    Friend WithEvents Menu_View_Zoom As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' These seven zoom entries are independent items. Checking one leaves the others' Checked
    ''' state unchanged, so showing the current zoom as a single tick means clearing the rest
    ''' explicitly.
    ''' </summary>
    Friend WithEvents Menu_View_Zoom_25 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Nothing in these declarations reads the number in each zoom field name. An entry reaches a
    ''' particular level only through the handler code or the Tag value it is given. Renaming a
    ''' field changes nothing on screen, and changing its Text changes nothing in behavior:
    ''' Menu_View_Zoom_50 could show any caption and set any level.
    ''' </summary>
    Friend WithEvents Menu_View_Zoom_50 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_View_Zoom_75 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_View_Zoom_100 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_View_Zoom_125 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_View_Zoom_150 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_View_Zoom_200 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The order of field declarations has no effect on menu order. Item order comes from the order
    ''' in which items are added to each DropDownItems collection, which is why this File entry can
    ''' sit among the zoom fields.
    ''' </summary>
    Friend WithEvents Menu_File_OpenInNewWindow As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The name says menu item, but the declared type is ToolStripSeparator, so this object draws a
    ''' divider and offers no useful Click. The same holds for ToolStripMenuItem4,
    ''' ToolStripMenuItem5, ToolStripMenuItem7 and the other ToolStripMenuItem-numbered fields of
    ''' separator type further down. Only the As clause tells which kind a field is.
    ''' </summary>
    Friend WithEvents toolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Exit and Menu_File_CloseWindow are distinct items. If either one calls Close on the form,
    ''' FormClosing is raised and may cancel the close. The _isClosing field below is a plain
    ''' Boolean that does not follow that outcome. It changes only when code assigns it, so a
    ''' cancelled close leaves it at whatever value was set before.
    ''' </summary>
    Friend WithEvents Menu_File_Exit As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The context menu entries are separate objects from the matching Menu_Edit entries. Each one
    ''' raises its own Click event and keeps its own Enabled and Checked state. A handler or enable
    ''' rule written for one does not reach its twin unless both are listed.
    ''' </summary>
    Friend WithEvents ContextMenu_Edit As System.Windows.Forms.ContextMenuStrip
    ''' <summary>
    ''' A ContextMenuStrip is a component, not a child in the form's Controls collection. Disposing
    ''' the form disposes the controls it holds, but this strip is disposed with the form only if it
    ''' sits in the _components container or is disposed explicitly. Its Opening event runs before
    ''' each display and can be cancelled. Its SourceControl property reports which control it was
    ''' opened on.
    ''' </summary>
    Friend WithEvents ContextMenu_Edit_Cut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenu_Edit_Copy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenu_Edit_Paste As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Menu_File_Recent and Menu_Window_Recent are two different items that both carry Recent in
    ''' their names. Filling or clearing the entries under one does not touch the other. If both are
    ''' meant to show the same list, each needs its own child items created and added.
    ''' </summary>
    Friend WithEvents Menu_File_Recent As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' ButtonOrange comes from the imported RENLEVO1 namespace. WithEvents accepts it because it is
    ''' a class, and a Handles clause on this field can name only events that type declares. Writing
    ''' the namespace out keeps this line compiling even if another imported namespace later offered
    ''' a type of the same name. The unqualified declarations further down do not have that
    ''' protection.
    ''' </summary>
    Friend WithEvents Btn_Spreadsheet As RENLEVO1.ButtonOrange
    ''' <summary>
    ''' The previous-page and next-page menu items are separate instances from PrevPageButton and
    ''' NextPageButton. Each pair needs its own handler wiring and its own enable state.
    ''' </summary>
    Friend WithEvents Menu_View_PrevPage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_View_NextPage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_View_NavPane As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Menu_Edit_InsertBreak and ContextMenu_Edit_InsertBreak are twins. Both need wiring to the
    ''' same work. If inserting a break is allowed only in some states, each item's Enabled value
    ''' has to be set separately.
    ''' </summary>
    Friend WithEvents Menu_Edit_InsertBreak As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The tree's context menu uses its own set of items. The single-owner rule for ToolStripItem
    ''' keeps them from being shared with the Edit menu or the main menu.
    ''' </summary>
    Friend WithEvents ContextMenu_TreeView As System.Windows.Forms.ContextMenuStrip
    ''' <summary>
    ''' Right-clicking a TreeView node does not make it the selected node. When this menu opens,
    ''' SelectedNode still holds the node chosen earlier. Code that must act on the node under the
    ''' pointer has to find it itself, for example from the Node argument of NodeMouseClick, or with
    ''' GetNodeAt on the mouse position.
    ''' </summary>
    Friend WithEvents ContextMenu_TreeView_GotoLocation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenu_TreeView_CopySection As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Removing a TreeNode takes its whole branch with it, so every child and grandchild leaves the
    ''' tree together. A node that belongs to no tree can be added under another parent. Adding a
    ''' node that is still in a tree throws an ArgumentException, so a cut-and-paste of a section
    ''' has to remove the node before inserting it again.
    ''' </summary>
    Friend WithEvents ContextMenu_TreeView_DeleteSection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenu_TreeView_CutSection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_File_Open As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Menu_View_ToolBar and Btn_ShowHideToolbar are separate objects. Clicking the button leaves
    ''' the menu item's Checked value unchanged. A tick that should reflect what the button did has
    ''' to be set from the button's handler as well as from the menu's handler.
    ''' </summary>
    Friend WithEvents Menu_View_ToolBar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel_SeparatorTop As RENLEVO1.PanelNC
    ''' <summary>
    ''' Maintain, Fit to Width and Fit to Width and Height behave like the zoom items. Each is a
    ''' standalone ToolStripMenuItem with no automatic exclusion among the three.
    ''' </summary>
    Friend WithEvents Menu_View_Maintain As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Menu_View_FittoWidth and Menu_View_FittoWidthHeight sit beside the PageFit field, whose type
    ''' is _PageFit, and the Panel_Fit panel. The field does not follow the menu and the menu does
    ''' not follow the field. They stay in step only if each change assigns PageFit and also sets
    ''' every item's Checked value to match.
    ''' </summary>
    Friend WithEvents Menu_View_FittoWidth As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_View_FittoWidthHeight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel10 As RENLEVO1.PanelNC
    ''' <summary>
    ''' ContextMenu_Edit_ShowBigPic has a twin, Menu_Edit_ShowBigPic, declared further down. The two
    ''' are separate instances with separate Click events and separate Enabled values. A rule that
    ''' disables one in some state leaves the other usable until the same rule is applied there too.
    ''' </summary>
    Friend WithEvents ContextMenu_Edit_ShowBigPic As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProgressPanel As RENLEVO1.PanelNC
    Friend WithEvents ViewPageLayoutButton As RENLEVO1.ButtonOrange
    Friend WithEvents ViewContinuousButton As RENLEVO1.ButtonOrange
    Friend WithEvents LabelNC1 As RENLEVO1.LabelNC
    Friend WithEvents LabelView As RENLEVO1.LabelNC
    Friend WithEvents TreeProgressLabel As RENLEVO1.LabelNC
    ''' <summary>
    ''' A StatusStrip docks to the bottom of its parent by default and shows the ToolStripItems
    ''' placed in its Items collection. Assigning the _statusText field declared below changes no
    ''' item on the strip. The text appears only when code copies it into an item's Text.
    ''' </summary>
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents Panel_View As RENLEVO1.PanelNC
    Friend WithEvents Panel_Page As RENLEVO1.PanelNC
    Friend WithEvents PanelNC4 As RENLEVO1.PanelNC
    Friend WithEvents Panel_Fit As RENLEVO1.PanelNC
    Friend WithEvents Label1 As RENLEVO1.LabelNC
    Friend WithEvents Menu_Help As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_MoreHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_MoreHelp_QuickStart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_MoreHelp_References As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator51 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Help_Support As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Citation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_About As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Help_LicenseKey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Updates As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' ToolStripMenuItem is a class, so storing these Window items in the MnuWindow array copies
    ''' references, not items. Changing Text or Visible through an array element changes the entry
    ''' on screen. The array also keeps an item reachable after that item has been removed from the
    ''' menu.
    ''' </summary>
    Friend WithEvents Menu_Window As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Window_Separator2 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' The window menu holds exactly five saved-output slots here and six Last slots below. Showing
    ''' more entries of either kind needs more declared items or items created at run time.
    ''' </summary>
    Friend WithEvents Menu_Window_OutputSaved1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' If the Text of these slots is set from window titles or file names, a single ampersand in
    ''' that text becomes a mnemonic underline and disappears from the caption. Writing each &amp;
    ''' doubled, for example "Results &amp;&amp; Notes", shows one literal ampersand.
    ''' </summary>
    Friend WithEvents Menu_Window_OutputSaved2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_OutputSaved3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_OutputSaved4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_OutputSaved5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator54 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Window_Favorites As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Recent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Separator As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Last1 to Last6 are fixed instances. Unused slots stay in the menu unless their Visible
    ''' property is turned off.
    ''' </summary>
    Friend WithEvents Menu_Window_Last1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Visible on a ToolStripItem reads True only while the item is actually displayed. It
    ''' therefore returns False for every slot whenever the Window menu is closed, even for slots
    ''' set to show. Available reads back the value last assigned, which makes it the property to
    ''' test when deciding which Last slots are in use.
    ''' </summary>
    Friend WithEvents Menu_Window_Last2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Last3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Last4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Last5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Last6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_ContactUs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Menu_View_ExpandTreeview and ContextMenu_TreeView_ExpandHeadings are separate items, as are
    ''' the two collapse entries, and each needs its own wiring. On a large tree, expanding or
    ''' collapsing every node can cause many repaints. Calling BeginUpdate before ExpandAll or
    ''' CollapseAll and EndUpdate after it holds painting until the end.
    ''' </summary>
    Friend WithEvents Menu_View_ExpandTreeview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_View_CollapseTreeview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_File_OutputToGallery As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Any Checked value on Menu_File_AutoAddToGallery belongs to this window instance only.
    ''' Another output window has its own item with its own tick. None of these fields keeps the
    ''' value after the window is closed, so a lasting choice has to be saved somewhere else.
    ''' </summary>
    Friend WithEvents Menu_File_AutoAddToGallery As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LabelNC2 As RENLEVO1.LabelNC
    Friend WithEvents OutputCollectionButton As RENLEVO1.ButtonOrange
    Friend WithEvents Menu_File_Clear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_File_CloseWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Edit_Font As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Menu_File_NewWindow and Menu_File_OpenInNewWindow are different items. Each window built
    ''' from this class gets a full set of its own menu objects. A new window starts with every
    ''' Checked, Enabled and Visible value at the value its initialization assigns, not copied from
    ''' the window that opened it.
    ''' </summary>
    Friend WithEvents Menu_File_NewWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PanelNC1 As RENLEVO1.PanelNC
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Edit_ShowBigPic As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenu_Edit_Undo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenu_Edit_Redo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ContextMenu_Edit_Font As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ContextMenu_Edit_Delete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenu_Edit_SelectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenu_Edit_InsertBreak As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ContextMenu_Edit_Find As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenu_Edit_Replace As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ContextMenu_TreeView_ExpandHeadings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenu_TreeView_CollapseHeadings As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' If a PageSetupDialog is shown from this item, its Document, PageSettings or PrinterSettings
    ''' property must be set first. ShowDialog throws an ArgumentException when all three are empty.
    ''' </summary>
    Friend WithEvents Menu_File_PageSetup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_File_CreatePageBreaks As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PanelNC2 As RENLEVO1.PanelNC
    ''' <summary>
    ''' From this point some types are written without a namespace. They compile only while each
    ''' name resolves to a single type through the imports in effect. A type with the same name
    ''' added to RENLEVO1 or TXTextControl would make these declarations ambiguous.
    ''' </summary>
    Friend WithEvents Menu_Tools As ToolStripMenuItem
    ''' <summary>
    ''' None of this file's Imports lines names System.Windows.Forms, so short names such as
    ''' ToolStripMenuItem depend on imports declared outside this file. Extreme.Statistics and
    ''' Extreme.Numerics take part in name lookup here as well. A type of the same name added to
    ''' either of them could also make these lines ambiguous.
    ''' </summary>
    Friend WithEvents Menu_Tools_Calculators As ToolStripMenuItem
    ''' <summary>
    ''' Entries whose names differ only by a trailing suffix are distinct ToolStripMenuItem
    ''' instances. Examples are P_116_CombPlot_1 to _6, P_139_SurvParmConvTool_1 and _2, and
    ''' P_282_ClustHeapMap with _2 and _3. A ToolStripItem belongs to a single owner, so adding one
    ''' item to a second menu moves it out of the first. Every copy needs its own Click handler
    ''' wiring.
    ''' </summary>
    Friend WithEvents P_072_ProbCalc As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem71 As ToolStripSeparator
    Friend WithEvents P_138_ChiSquareESCalc As ToolStripMenuItem
    Friend WithEvents P_144_ORPropCalc As ToolStripMenuItem
    Friend WithEvents P_137_SDCalc As ToolStripMenuItem
    ''' <summary>
    ''' P_139_SurvParmConvTool_1 has counterparts named P_139_SurvParmConvTool_2 and
    ''' P_139_SurvParmConvTool1d further down. The last one drops the underscore, so a text search
    ''' for "SurvParmConvTool_" finds only two of the three copies.
    ''' </summary>
    Friend WithEvents P_139_SurvParmConvTool_1 As ToolStripMenuItem
    Friend WithEvents Menu_Tools_Macros As ToolStripMenuItem
    ''' <summary>
    ''' Panel_Help uses the short name PanelNC, while earlier panels are declared as
    ''' RENLEVO1.PanelNC. Both spellings name the same type only while RENLEVO1 is the sole imported
    ''' namespace that offers a PanelNC.
    ''' </summary>
    Friend WithEvents Panel_Help As PanelNC
    Friend WithEvents Btn_ShowHideToolbar As ButtonOrange
    Friend WithEvents Btn_Help As ButtonOrange
    Friend WithEvents Btn_HelpVideos As ButtonOrange
    Friend WithEvents Menu_Help_Videos_OutputWindow As ToolStripMenuItem
    Friend WithEvents Menu_Help_Videos_GettingStarted As ToolStripMenuItem
    Friend WithEvents Menu_Help_Videos_AllVideos As ToolStripMenuItem
    Friend WithEvents Menu_Help_GettingStartedWindow As ToolStripMenuItem
    Friend WithEvents Btn_Purchase As RENLEVO1.ButtonOrange
    ''' <summary>
    ''' P_307_BlandAltman7, P_307_BlandAltman81, P_307_BlandAltman82 and P_307_BlandAlt1a are four
    ''' distinct fields. They share only the prefix before the second underscore, so a search on the
    ''' full text of one name finds none of the others.
    ''' </summary>
    Friend WithEvents Menu_Graphics_BarCharts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_307_BlandAltman7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_BoxPlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_110_BoxPlot2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_116_CombPlot_1 to _6 and P_117_CombPlot2_1 to _6 make twelve separate items. One method
    ''' can serve all twelve by listing their Click events in a single Handles clause. Inside that
    ''' method the sender argument identifies the clicked copy, and comparing sender with a field
    ''' using Is tells the copies apart.
    ''' </summary>
    Friend WithEvents P_116_CombPlot_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_117_CombPlot2_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Circular As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_261_Circular_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_261_Circular_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Contour As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The suffixes in these names follow no single scheme. P_092_3DSurfacePlot_1, _1b, _2 and _3
    ''' all exist, beside P_028_RSReg1b and P_028_RSReg1c, which have no underscore before the
    ''' suffix. A search for every copy of an entry has to allow for each of these forms.
    ''' </summary>
    Friend WithEvents P_092_3DSurfacePlot_1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_028_RSReg1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_CurveFitting As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_306_MicMent2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_DensityPlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_116_CombPlot_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_117_CombPlot2_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_DotPlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_112_DotPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_116_CombPlot_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_117_CombPlot2_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_ErrorBarCharts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_111_ErrorBarCharts2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_392_ErrorBarCharts2Sum As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_387_ScatPlotError_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_388_ScatPlotErrorSummary_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_116_CombPlot_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_117_CombPlot2_4 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Each item under Menu_Graphics_Forecasting has a counterpart under Menu_Graphics_TimeSeries
    ''' whose name ends in b. Because they are separate instances, Text, Enabled and Visible set on
    ''' one copy do not carry over to the other.
    ''' </summary>
    Friend WithEvents Menu_Graphics_Forecasting_Autocorr As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Crosscorr As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Data As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_043_TSARMA_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Decomp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Forecast As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_034_ARIMA_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_333_LagPlot_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_PartialAutocorr As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Periodograms As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Runs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_334_RunsAnalysis_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_SerialCorrelation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_157_MultReg1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_382_BasMultReg1e As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_286_MultRegSC1e As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_158_RobReg1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_159_SubSel2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Spectrum As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_042_TSSA_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_043_TSARMA_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_ForestPlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_179_MetaCProp_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_181_MetaHazRat_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_180_MetaMeans_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_178_MetaProp_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_011_FunctionPlot_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem39 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Graphics_Histograms As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_078_Histogram As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_176_HistogramComp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_115_HistogramComp2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem70 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_116_CombPlot_5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_117_CombPlot2_5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem73 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_261_Circular_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_330_Capability3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_150_KapMeier_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_LinePlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_118_LinePlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_119_LinePlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator41 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_314_3DLineChart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_315_3DLineChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator20 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_120_MosaicPlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_PercentilePlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_079_PctPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_113_PctPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator31 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_116_CombPlot_6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_117_CombPlot2_6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_089_PieChart_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem63 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Graphics_ProbabilityPlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_340_NormProbPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_341_WeibullProbPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator26 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_345_ChiSquareProbPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_343_ExponentialProbPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_344_GammaProbPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_346_HalfNormalProbPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_347_LognormalProbPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_342_UniformProbPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem80 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_348_ProbPlotCompare As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A drop-down taller than the screen gets scroll arrows at its ends instead of wrapping into
    ''' extra columns. A long list of chart entries therefore stays in one column, and the lower
    ''' entries are reached only by scrolling.
    ''' </summary>
    Friend WithEvents Menu_Graphics_QCCharts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_321_XbarRChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_322_XbarSChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_323_XbarChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem43 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_324_RChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_325_sChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_326_CUSUMChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_327_MoveAveChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_328_EWMAChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_329_IndMoveRangeChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_352_PChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_353_NPChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_354_CChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_355_UChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem84 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_330_Capability1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_333_LagPlot_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_334_RunsAnalysis_4 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Menu_Graphics_ROC, Menu_Analysis_ROC and Menu_Analysis_Nonparametrics_ROC are three separate
    ''' parent items. P_377_ROC_One exists as 1a, 1b, 1c and 1d, four fields that each need their
    ''' own wiring. A change to one copy's Text or Enabled does not reach the other three.
    ''' </summary>
    Friend WithEvents Menu_Graphics_ROC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_377_ROC_One1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_379_TwoROCpaired2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_378_TwoROCIndGrp2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_182_ROCCurve_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_ScatterPlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_091_3DScatPlot_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_387_ScatPlotError_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_388_ScatPlotErrorSummary_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_107_ScatPlotMat As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_019_ScatPlotMatCF_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_StemLeaf As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_319_StemLeaf0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_320_StemLeafBB3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_SurfacePlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_092_3DSurfacePlot_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_075_ContourPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_028_RSReg1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_TimeSeries As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' This block mirrors the Menu_Graphics_Forecasting block item for item, with a b suffix on
    ''' each name. An item added, removed or renamed in one block does not appear in the other on
    ''' its own.
    ''' </summary>
    Friend WithEvents Menu_Graphics_TimeSeries_Autocorr As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Counterparts are matched by the stem of the name, not always by a trailing b. The submenus
    ''' replace Forecasting with TimeSeries, and Crosscorr pairs with Crosscorr2. P_157_MultReg1c,
    ''' P_382_BasMultReg1e, P_286_MultRegSC1e and P_158_RobReg1c pair with names ending in 2.
    ''' P_042_TSSA_2 has no counterpart declared in this block.
    ''' </summary>
    Friend WithEvents Menu_Graphics_TimeSeries_Crosscorr2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_TimeSeries_Data As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_043_TSARMA_3b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_TimeSeries_Decomp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_TimeSeries_Forecast As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_034_ARIMA_3b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_333_LagPlot_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_TimeSeries_PartialAutocorr As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_TimeSeries_Periodograms As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_TimeSeries_Runs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_334_RunsAnalysis_3b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_TimeSeries_SerialCorrelation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_157_MultReg1c2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_382_BasMultReg1e2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_286_MultRegSC1e2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_158_RobReg1c2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_159_SubSel2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_TimeSeries_Spectrum As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_043_TSARMA_4b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_3DPlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_091_3DScatPlot_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_092_3DSurfacePlot_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_309_3DBarChart_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_310_3DBarChart2_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_314_3DLineChart_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_315_3DLineChart2_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_FindProc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Tools_BoxCoxTransformation As ToolStripMenuItem
    Friend WithEvents P_300_BoxCoxSingle3 As ToolStripMenuItem
    Friend WithEvents P_301_BoxCoxMultiGroup3 As ToolStripMenuItem
    Friend WithEvents P_302_BoxCoxLinReg3 As ToolStripMenuItem
    Friend WithEvents P_311_GrubbsTest1c As ToolStripMenuItem
    Friend WithEvents Menu_Tools_DataMatching As ToolStripMenuItem
    Friend WithEvents P_299_DataMatchGreedy As ToolStripMenuItem
    Friend WithEvents P_297_DataMatchOptimal As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator157 As ToolStripSeparator
    Friend WithEvents P_298_PropensityStrat As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem77 As ToolStripSeparator
    Friend WithEvents P_397_DescStatSumList2 As ToolStripMenuItem
    Friend WithEvents Menu_Tools_ClustRand As ToolStripMenuItem
    Friend WithEvents P_424_ClustMeans_2 As ToolStripMenuItem
    Friend WithEvents P_425_ClustProps_2 As ToolStripMenuItem
    Friend WithEvents P_426_ClustRates_2 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator153 As ToolStripSeparator
    Friend WithEvents P_184_TimeCalc_2 As ToolStripMenuItem
    ''' <summary>
    ''' Setting Enabled to False on a parent item such as Menu_Analysis stops its drop-down from
    ''' opening, so no entry under it can be reached with the mouse. The children's own Enabled
    ''' values stay as they were and take effect again once the parent is enabled.
    ''' </summary>
    Friend WithEvents Menu_Analysis As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_ANOVA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_005_ANOVA1W_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_301_BoxCox1Way As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem66 As ToolStripSeparator
    Friend WithEvents P_430_ANCOVA2G_1 As ToolStripMenuItem
    Friend WithEvents P_429_ANCOVA1W_1 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator155 As ToolStripSeparator
    Friend WithEvents P_001_ANOVA As ToolStripMenuItem
    ''' <summary>
    ''' Glm, Auc and Doe2Ld are referred to in Handles clauses by exactly these spellings. Visual
    ''' Basic identifiers ignore letter case, so a new field named GLM or doe2ld would collide with
    ''' an existing one rather than declare a separate item. DoE2ldMenu further down is a different
    ''' name only because of its extra Menu ending.
    ''' </summary>
    Friend WithEvents Glm As ToolStripMenuItem
    Friend WithEvents P_427_GLMFF As ToolStripMenuItem
    Friend WithEvents P_108_RMANOVA As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents P_004_MANOVA_2 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As ToolStripSeparator
    Friend WithEvents Doe2Ld As ToolStripMenuItem
    Friend WithEvents P_262_NonDetects_1 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator22 As ToolStripSeparator
    Friend WithEvents Auc As ToolStripMenuItem
    Friend WithEvents Menu_Analysis_MASSAppraisal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_370_AppRatios1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_372_HybridMdl1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_371_CompSales1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_024_DescStat_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_393_DescTables_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_397_DSSList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem64 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_153_LinReg1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator100 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_373_MultRegApp1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_382_BasMultReg1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_157_MultReg_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_286_MultRegSC1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator94 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_015_NonLinReg_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator97 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_096_AppraisalRatio As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_136_Comparables As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_171_Hybrid_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator27 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_Clustering As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_007_FCluster As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_006_HCluster_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_008_KCluster As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_009_MCluster As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_010_RCluster As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Correlation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_374_Corr1f As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_303_PtBiserialCorr9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_302_BoxCoxLinReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_049_ItemAn1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_307_BlandAltman81 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_121_LinsCCC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_398_CircCorr1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_394_FracPolyReg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_306_MicMent1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_397_DSSL2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_424_ClustMeans_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_300_BoxCox_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_311_OutlierTest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_331_NormalityTests As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_DiagnosticTests As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_172_BinDiagSingle1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_175_BinDiagClus1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_173_BinDiag2Sam1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_174_BinDiagPair1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_377_ROC_One1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_379_TwoROCpaired1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_378_TwoROCIndGrp1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_182_ROC1c As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Entries here share their number prefix with probability-plot entries declared earlier.
    ''' P_340_PPNorm pairs with P_340_NormProbPlot, and P_348_PPComp with P_348_ProbPlotCompare,
    ''' while the rest of the names differ. Finding every copy of an entry is easier by its number
    ''' prefix than by the text after it.
    ''' </summary>
    Friend WithEvents Menu_Analysis_DistFit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_101_BetaFit1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_102_DistFit1f As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_100_GammaFit1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_311_GrubbsTest1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_331_NormTest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_340_PPNorm As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_341_PPWei As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_345_PPCS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_343_PPEx As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_344_PPGam As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_346_PPHalfNorm As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_347_PPLN As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_342_PPUni As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_348_PPComp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_318_PReg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_334_RunsAnalysis_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_ItemAnalysis As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_049_ItemAn1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_050_IRA1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_MethodComp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_307_BlandAlt1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator82 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_308_DemReg1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_395_PasBabReg1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator111 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_121_LinsCCC1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator83 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_311_Grubbs1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_331_NormTest1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_MixedModels As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_288_MixModGen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_201_MixModNoRM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_202_MixModRM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_203_MixModRC_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator112 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem22 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem23 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_003_LogLin1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem21 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_NonDetects As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_262_NDAnova1e As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_263_NDReg1b As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Each ToolStripMenuItem that receives DropDownItems creates its own ToolStripDropDown the
    ''' first time one is needed. A submenu nested inside another submenu opens only after the
    ''' pointer rests on its parent. From the keyboard it is reached with the Right arrow key.
    ''' </summary>
    Friend WithEvents Menu_Analysis_Nonparametrics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_005_OneWay23 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_147_CumInc_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator132 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_005_OneWay2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_005_OneWay4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator133 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator44 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_150_KapMeier_5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Nonparametrics_KTau As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_374_Corr1h As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_164_CrossTabs1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Nonparametrics_KS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_012_TTest2_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem85 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_024_DescStat_1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_331_NormalityTests_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_186_TolInt_1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_005_ANOVA1W_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator117 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_150_KapMeier_5b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem75 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_Nonparametrics_MWU As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_012_TTest2_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_316_TTest2NI2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_414_TTest2NI_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_317_TTestEQ2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator141 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_415_CrossOverNI_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_416_CrossOverSup_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_417_CrossOverEq_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Nonparametrics_McNemar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_339_McNemar_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_164_CrossTabs1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_305_CochransQ_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator37 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_Nonparametrics_Rand As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_051_1STTest123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_021_PrdTTest123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_012_2STtest123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator126 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_153_LinReg123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator123 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_177_CFGen12 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_306_MicMen122 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator124 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_155_Hotel1s123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_154_Hotel2123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator125 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_150_KapMir123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Nonparametrics_ROC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_377_ROC_One1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_379_TwoROCpaired_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_378_TwoROCIndGrp_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_334_RunsAnalysis_5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem78 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_Nonparametrics_Sign As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_051_TTest23 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_021_PairTest23 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Nonparametrics_Spearman As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_374_Corr1g As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_056_CorrMat_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_153_LinReg_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator127 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_Nonparametrics_Wilcoxon As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_051_TTest1_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_411_TTest1NI_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_412_TTest1Sup_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_413_TTest1Eq_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator142 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_021_TTestPaired_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_313_TTestPairedNI_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_410_TTestPairedSup_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_312_TTestPairedEq_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator105 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_OperRes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_361_LP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_084_LinProg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_362_MILP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_363_QP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator66 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_365_Assign As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_368_MF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_369_MCCF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_366_MST As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_367_SR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_364_Transport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_380_Transship As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Proportions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Proportions_One As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_057_Prop1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem88 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_418_Prop1NI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_419_Prop1Sup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_420_Prop1Eq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator24 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_Proportions_Two As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_332_Prop2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem89 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_335_Prop2NI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_336_Prop2Sup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_338_Prop2Eq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_337_Prop2TwoSided As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator160 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_425_ClustProps_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_426_ClustRates_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Proportions_TwoCorr As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_339_McNemar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem91 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_351_CPropNI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_349_CpropSup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_350_CPropEQ As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator55 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_Proportions_Mult As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_164_CrossTab_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_166_FreqTables_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem34 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_305_CochransQ_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_321_XbarRChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_322_XbarSChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_323_XbarChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_324_RChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_325_sChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_326_CUSUMChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_328_EWMAChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_327_MoveAveChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_329_IndMoveRangeChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_352_PChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_353_NPChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_354_CChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_355_UChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_334_RunsAnalysis_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_330_Capability2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_333_LagPlot_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_375_AccSamp1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_376_AccptSamOCC1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_RefIntervals As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_399_RefInt1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_356_RefIntOneX1a As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_396_PassBabMedReg and P_396_PasBabReg21 share a number prefix but spell the following text
    ''' differently, with a double s in one and a single s in the other. A search on either spelling
    ''' misses the other field.
    ''' </summary>
    Friend WithEvents P_396_PassBabMedReg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_186_TolInt1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_302_BoxCoxLReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_396_PasBabReg21 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_382_BasMultReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_158_RobReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_373_MultRegApp1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_286_MultRegSC1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_430_ANCOVA2G_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_429_ANCOVA1W_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_427_GLMFF2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator71 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_156_MR20131 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_083_Probit exists as Probit1a, Probit1b, Probit1c and Probit_1, four separate items. The
    ''' last one places an underscore before the suffix, unlike the other three, so it does not turn
    ''' up in a search for "Probit1".
    ''' </summary>
    Friend WithEvents Menu_Analysis_Regression_Logistic As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_390_LogReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_381_ConLogReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator74 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_046_Discrim1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_083_Probit1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator70 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_161_LogReg20091 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Regression_Cox As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_162_CoxReg1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_103_WeiReg1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator79 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_421_CoxRegNI_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_422_CoxRegSup_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_423_CoxRegEq_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator138 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_083_Probit1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator72 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_Regression_Count As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_160_PoiReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_389_ZIPoiReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator107 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_383_NegBinReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_386_ZINBReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator77 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_384_GeoReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Regression_MethodComp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_308_DemReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_395_PasBabReg11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_263_NDReg1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Regression_Nonlinear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_015_NonLinReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator80 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_177_CurveFitGen1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_306_MicMent1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_020_CurveFitSumFunc1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator73 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_394_FracPoly1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_017_CurveFitRPF1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_018_CurveFitRPS1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_318_HarmReg1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator81 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_013_RatioPolyFitM1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_014_RatioPolySearchM1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Regression_Survival As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_162_CoxReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_103_WeiReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator139 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_421_CoxRegNI has four copies: one without a suffix, and _2, _3 and _4. P_422_CoxRegSup and
    ''' P_423_CoxRegEq follow the same pattern. The copy without a suffix is declared after the
    ''' numbered ones, so reading from top to bottom meets _2, _3 and _4 first.
    ''' </summary>
    Friend WithEvents P_421_CoxRegNI_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_422_CoxRegSup_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_423_CoxRegEq_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator78 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_083_Probit1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Regression_Subset As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_159_SubSel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem32 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_381_CLR0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_384_GeoReg0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_383_NegBinReg0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Regression_TimeSeries As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_318_HarmReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator96 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_385_TSLS1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator88 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator140 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_421_CoxRegNI_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_422_CoxRegSup_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_423_CoxRegEq_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator89 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator90 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator91 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator128 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_426_ClustRates has five copies, _2 through _6, and no field without a suffix.
    ''' P_424_ClustMeans and P_425_ClustProps have three copies each, _2 to _4.
    ''' </summary>
    Friend WithEvents P_426_ClustRates_5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_139_SurvParmConvTool1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_ROC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_377_ROC_One1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator106 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_379_TwoROCpaired As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_378_TwoROCIndGrp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator95 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_182_ROC1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem30 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_Survey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_164_ConTables1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_166_FreqTables1g As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_305_CochransQ1g As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator119 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_393_SummaryTables1f As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_397_SumLists123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator159 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_424_ClustMeans_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_425_ClustProps_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_426_ClustRates_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator120 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_003_LogLin1f As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator121 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_049_ItemAnal1f As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator102 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_023_Screen1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator122 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_165_DescTablesRetired As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Survival As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_147_CumInc As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_150_KapMeier appears as _1, _2, _5 and _5b. P_150_KapMir123 shares the number prefix but
    ''' spells the text after it differently. Each of these five fields is its own item with its own
    ''' Click event.
    ''' </summary>
    Friend WithEvents P_150_KapMeier_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_151_LifeTable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem35 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_162_CoxReg_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_103_WeibullReg_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem36 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_421_CoxRegNI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_422_CoxRegSup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_423_CoxRegEq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator56 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_101_BetaFit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_102_WeibullFit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_100_GammaFit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem37 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_070_MHTest_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_083_Probit_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSpacer As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_186_TolInt_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator129 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_426_ClustRates_6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_139_SurvParmConvTool_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_184_TimeCalc_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem25 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_TimeSeries As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_034_AIRMA1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_036_AutoARMA1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_043_TheoARMA1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator84 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_035_AutoCorr1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_037_CrossCorr1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_042_SpecAnalysis1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator85 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_038_Decomp1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_039_ExpSmth1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_040_ExpSmthTrnd1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_041_ExpSmthTrndSeas1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator86 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_318_HarmReg1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator87 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_334_Runs1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_TTest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_TTest_One As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_051_TTest1_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem87 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_411_TTest1NI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_412_TTest1Sup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_413_TTest1Eq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_TTest_Paired As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_021_TTestPaired_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator134 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_313_PairedTNI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_410_PairedTSup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_312_PairedTEq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_TTest_Two As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_012_TTest2_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_016_TTest2MSD As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator39 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_316_TTest2NI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_414_TTest2NI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_317_TTestEQ As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator135 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_400_TTest2GS_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator136 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_430_ANCOVA2G_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_301_BoxCox1Way_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator40 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_TTest_Crossover As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_145_CrossOver As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem90 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_415_CrossOverNI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_416_CrossOverSup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_417_CrossOverEq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator36 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_TTest_Multivariate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_155_Hotell1_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_154_Hotell2_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator137 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' MethodComparisonToolStripMenuItem does not follow the Menu_Analysis_ naming used by its
    ''' neighbours. A search on that prefix misses it, although Menu_Analysis_MethodComp and
    ''' Menu_Analysis_Regression_MethodComp exist as separate items of their own.
    ''' </summary>
    Friend WithEvents MethodComparisonToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_307_BlandAltman82 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem20 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DoE2ldMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_TwoWayTables As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_164_CrossTabs1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_166_FreqTables_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator93 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_305_CochQ1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_003_LogLin1e As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_070_ManHan1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem79 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Menu_Analysis_FindProc and Menu_Graphics_FindProc are separate items in different menus. If
    ''' both are meant to start the same search, each must be listed in a Handles clause or wired to
    ''' a handler in code.
    ''' </summary>
    Friend WithEvents Menu_Analysis_FindProc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem26 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' The same heat map entry appears in three places as P_282_ClustHeapMap, _2 and _3. All three
    ''' must be wired for the entry to work from every menu.
    ''' </summary>
    Friend WithEvents P_282_ClustHeapMap As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Dendrograms As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_006_HCluster_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_282_ClustHeapMap_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_HeatMaps As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_282_ClustHeapMap_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem96 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_092_3DSurfacePlot_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_075_ContourPlot3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator50 As System.Windows.Forms.ToolStripSeparator

    ''' <summary>
    ''' The partly qualified name Reporting.DpiScaler.MenuState is looked up through the enclosing
    ''' namespaces and the imports. A new type or namespace named Reporting in any of them could
    ''' change what this refers to or make it ambiguous. If MenuState is a structure or enumeration,
    ''' the field starts at its default value; if it is a class, the field starts as Nothing.
    ''' </summary>
    Private _currentView As Reporting.DpiScaler.MenuState
    ''' <summary>
    ''' This public array is Nothing until something assigns it. Reading Length or indexing into it
    ''' before then throws a NullReferenceException.
    ''' </summary>
    Public MnuWindow As ToolStripMenuItem()

    ''' <summary>
    ''' All instance fields below start at their type's default value. Booleans start False, numbers
    ''' 0, and object references, arrays and strings Nothing. Each window instance keeps its own
    ''' copy of every field.
    ''' </summary>
    Private _isInitialized As Boolean
    ''' <summary>
    ''' An unassigned Point is Point.Empty, which is (0, 0). That value cannot be told apart from a
    ''' real location at the top-left corner.
    ''' </summary>
    Private _lastLocation As Point

    ''' <summary>
    ''' These flags start False and live on the instance, so two output windows never share them.
    ''' Because they are plain fields, setting one runs no code. A flag set before a step that may
    ''' throw stays set unless a Finally block clears it.
    ''' </summary>
    Private _isPageChanging As Boolean
    ''' <summary>
    ''' Assigning Checked on a zoom item raises CheckedChanged immediately, inside the assignment,
    ''' and only when the value actually changes. Moving the tick from 100 to 150 changes two items
    ''' and raises two events, while clearing the other five, already False, raises none. A flag set
    ''' before such an update and cleared after it lets a CheckedChanged handler tell these nested
    ''' calls from a user's choice.
    ''' </summary>
    Private _isZoomChanging As Boolean
    Private _isScrolling As Boolean
    ''' <summary>
    ''' Guard flags matter most when a step pumps messages. Application.DoEvents runs queued clicks,
    ''' timer ticks and paints before the current handler returns, so a second click can enter the
    ''' same or another handler halfway through the first. A flag checked on entry lets such a
    ''' handler return early instead of working on half-updated state.
    ''' </summary>
    Private _isRefreshing As Boolean
    Private _isClosing As Boolean

    ''' <summary>
    ''' A Public Boolean that reads False until something sets it. Any code holding a reference to
    ''' the form can change it without the form being told.
    ''' </summary>
    Public ProcNotRunning As Boolean

#Region "   Treeview Variables "

    ''' <summary>
    ''' VB arrays have a fixed length. Growing this one with ReDim Preserve allocates a new array
    ''' and copies the old elements into it. Any other variable still holding the old array will not
    ''' see items added afterward.
    ''' </summary>
    Public nodegroup() As TreeNode
    ''' <summary>
    ''' A node removed from its tree, or lost when the tree is cleared, keeps existing while this
    ''' field holds it. Its TreeView property becomes Nothing, so code that reaches the tree through
    ''' this node must check that first.
    ''' </summary>
    Public PreviousNode As TreeNode
    ''' <summary>
    ''' TargetChangedFlag is a separate Boolean, so it reflects a change in the target arrays only
    ''' after code compares them and sets it. Enumerable.SequenceEqual compares element by element
    ''' but throws ArgumentNullException when either array is Nothing, and both arrays start as
    ''' Nothing. Nothing and a zero-length array are different values, and any comparison has to
    ''' handle them deliberately.
    ''' </summary>
    Public TargetChangedFlag As Boolean
    ''' <summary>
    ''' Two string arrays with the same contents are still different objects. Is returns False for
    ''' them, so telling whether the targets changed needs an element-by-element comparison.
    ''' </summary>
    Public PreviousTargets As String()
    ''' <summary>
    ''' Writing PreviousTargets = CurrentTargets makes both fields refer to the same array. Later
    ''' writes into CurrentTargets' elements would then show through PreviousTargets as well.
    ''' Keeping an independent snapshot needs a copy, for example with Clone.
    ''' </summary>
    Public CurrentTargets As String()

#End Region

#Region "   Time Delay "

    ''' <summary>
    ''' TimeFlag, NumMilliSecs and LastTime are three independent public fields. Setting TimeFlag
    ''' neither starts a clock nor resets LastTime. A Long difference between two readings will not
    ''' overflow in practice. Assigning that difference to an Integer with CInt throws
    ''' OverflowException once it passes 2,147,483,647 ms, about 24.8 days.
    ''' </summary>
    Public TimeFlag As Boolean
    ''' <summary>
    ''' Stopwatch.ElapsedMilliseconds returns a Long, which matches this field and LastTime, so
    ''' readings are stored without conversion. For example, a reading of 1250 minus a stored 1000
    ''' gives an interval of 250 ms.
    ''' </summary>
    Public NumMilliSecs As Long
    ''' <summary>
    ''' Stopwatch readings keep growing while it runs and restart from 0 after Restart or Reset. A
    ''' value kept here from before a reset can exceed the next reading and produce a negative
    ''' difference.
    ''' </summary>
    Public LastTime As Long

#End Region

#Region "   View Variables "
    ''' <summary>
    ''' Once set, this Boolean stays True until code clears it. Nothing in the field resets it after
    ''' the new page format has been applied, so a check that runs twice without clearing the flag
    ''' acts twice.
    ''' </summary>
    Public PageFormatChanged As Boolean
    ''' <summary>
    ''' Both values start at 0.0. Used as a Double divisor before assignment, they produce Infinity
    ''' or NaN instead of throwing, and that result then passes silently into any size calculation
    ''' built on it.
    ''' </summary>
    Public HeightDivide As Double
    ''' <summary>
    ''' A width of 800 divided by WidthDivide while it is still 0.0 gives Double.PositiveInfinity,
    ''' and 0 divided by 0.0 gives NaN. Converting either result with CInt throws OverflowException.
    ''' The failure therefore appears at the conversion, away from the division that produced the
    ''' bad value.
    ''' </summary>
    Public WidthDivide As Double

    ''' <summary>
    ''' A stored modifier flag can go stale. If Ctrl is released while another window has focus,
    ''' this form receives no KeyUp and the field stays True. Control.ModifierKeys reads the
    ''' keyboard state at the moment it is called, so it does not depend on having seen every key
    ''' event.
    ''' </summary>
    Private _isCtrlHeld As Boolean

    ''' <summary>
    ''' Assigning a public field runs no code, unlike a property setter. Changing ViewMode or
    ''' PageFit from outside does not refresh the display by itself.
    ''' </summary>
    Public ViewMode As _PageView
    ''' <summary>
    ''' _PageView and _PageFit come from outside this file. If they are enumerations, ViewMode and
    ''' PageFit start at the value 0 whether or not a member has that value. Converting an Integer
    ''' to an enumeration type does no range check, so a value outside the declared members can also
    ''' be stored here without error.
    ''' </summary>
    Public PageFit As _PageFit

#End Region

    ''' <summary>
    ''' All three page counters start at 0 until the first page update, so a display built from them
    ''' before that shows zero.
    ''' </summary>
    Private _pageNumber As Integer
    ''' <summary>
    ''' These strings are Nothing until assigned. Calling an instance member such as Length or Trim
    ''' on them then throws a NullReferenceException. The &amp; operator and Len() accept Nothing
    ''' without error.
    ''' </summary>
    Private _statusText As String
    ''' <summary>
    ''' With both counters at their starting value of 0, the expression _currentPageIndex /
    ''' _totalPages gives NaN, because the / operator works in Double and does not throw. The
    ''' expression _currentPageIndex \ _totalPages, or Mod by _totalPages, throws
    ''' DivideByZeroException instead. Which operator is used decides whether an empty document
    ''' fails loudly or silently.
    ''' </summary>
    Private _totalPages As Integer
    ''' <summary>
    ''' If this index counts from 0 while displayed page numbers count from 1, the two differ by
    ''' one: index 0 is page 1, and the last index is _totalPages - 1. While _totalPages is still 0,
    ''' that last index is -1. A loop written as For i = 0 To _totalPages - 1 then runs zero times
    ''' rather than failing.
    ''' </summary>
    Private _currentPageIndex As Integer

End Class
End Namespace
