Namespace FENBEFEN
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class PanelFrm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Visual Basic wraps each WithEvents field in a property. Assigning a new control moves every
    ''' Handles-clause handler from the old control to the new one, and assigning Nothing unhooks
    ''' them all. Handlers attached with AddHandler are not moved and stay on the old control. The
    ''' class is NotInheritable, so these Friend fields are reached only through PanelFrm itself,
    ''' never through a subclass.
    ''' </summary>
    Friend WithEvents ToolbarPanel As RENLEVO1.PanelNC
    ''' <summary>
    ''' Field order in this list does not decide where an item appears. A ToolStripMenuItem shows
    ''' under whichever owner holds it in an Items or DropDownItems collection, in that collection's
    ''' order. Moving a declaration up or down therefore changes no menu, and two fields declared
    ''' side by side may sit in different menus. Go by the collection an item is added to, not by
    ''' its neighbours here.
    ''' </summary>
    Friend WithEvents Menu_File As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Menu_File_New, Menu_File_Open and Menu_File_Close are three objects, each with its own
    ''' Enabled, Visible and Text values. Disabling New, for example, leaves Open and Close enabled,
    ''' so code that wants a group of items to change together has to set each one.
    ''' </summary>
    Friend WithEvents Menu_File_New As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_File_Open As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_File_Close As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A ToolStripSeparator takes a slot in its owner's Items collection like any other item. If a
    ''' menu holds New, Open, Close and then this separator, the item after the separator is at
    ''' index 4, not 3. Code that reaches menu items by position has to count separators, or test
    ''' TypeOf item Is ToolStripSeparator and step over them.
    ''' </summary>
    Friend WithEvents MenuSeparator1 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' The File-menu template items and the Btn_*Template buttons are separate objects. Enabling,
    ''' hiding or relabelling one leaves the matching one unchanged.
    ''' </summary>
    Friend WithEvents Menu_File_SaveTemplate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSeparator2 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' A ToolStripMenuItem raises Click from the user only while it is Enabled. Setting
    ''' Menu_File_Exit.Enabled to False stops its handler from running on a click without unhooking
    ''' it. Setting it back to True restores the same handler with no new wiring.
    ''' </summary>
    Friend WithEvents Menu_File_Exit As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Menu_Run keeps its children in DropDownItems. While Menu_Run is disabled the user cannot
    ''' open it and so cannot reach Menu_Run_RunProc or Menu_Run_Abort. Their own Enabled values
    ''' stay as they were and take effect again once Menu_Run is enabled.
    ''' </summary>
    Friend WithEvents Menu_Run As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Run_RunProc As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' SpacerTop, ToolbarPanel and the other PanelNC fields are distinct instances of one type. One
    ''' handler whose Handles clause lists several of them runs for each, and only its sender
    ''' argument tells which one raised the event. A test such as sender Is SpacerTop picks the
    ''' case.
    ''' </summary>
    Friend WithEvents SpacerTop As RENLEVO1.PanelNC
    ''' <summary>
    ''' Despite the name, this and several other ToolStripMenuItemNN fields are ToolStripSeparator
    ''' objects, not menu items. Go by the declared type: casting one of them to ToolStripMenuItem
    ''' fails at run time. ToolStripMenuItem1 and ToolStripMenuItem92 are real menu items.
    ''' </summary>
    Friend WithEvents ToolStripMenuItem53 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem57 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Btn_SaveTemplate and Btn_NewTemplate have a third companion, Btn_OpenTemplate, declared
    ''' further down after PanelGrayBack. A search for the template buttons should take in all
    ''' three, and, by the note above, the File-menu template items as well.
    ''' </summary>
    Friend WithEvents Btn_SaveTemplate As RENLEVO1.ButtonOrange
    Friend WithEvents Btn_NewTemplate As RENLEVO1.ButtonOrange
    ''' <summary>
    ''' Each Btn_ field here is its own WithEvents field. A click on Btn_Spreadsheet runs only the
    ''' handlers whose Handles clause names Btn_Spreadsheet or that were added to that same object.
    ''' It does nothing to Btn_PASSHome or Btn_OutputWindow, even though all three share the
    ''' ButtonOrange type.
    ''' </summary>
    Friend WithEvents Btn_Spreadsheet As RENLEVO1.ButtonOrange
    Friend WithEvents Btn_PASSHome As RENLEVO1.ButtonOrange
    Friend WithEvents Btn_OutputWindow As RENLEVO1.ButtonOrange
    ''' <summary>
    ''' A ToolTip is a component, not a control. It is not in any Controls collection, so walking
    ''' the form's controls never finds it. Tips are set per control through it.
    ''' </summary>
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Menu_Help_GuideMe As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Btn_OutputCollection and Btn_OutputWindow differ only after the Output prefix, yet they are
    ''' separate buttons with separate event wiring. Renaming one leaves every Handles clause on the
    ''' other untouched.
    ''' </summary>
    Friend WithEvents Btn_OutputCollection As RENLEVO1.ButtonOrange
    ''' <summary>
    ''' PanelMenuStrip is declared as a RENLEVO1.PanelNC, not as a MenuStrip or any ToolStrip type.
    ''' As with the misnamed separators above, the declared type is what counts, and casting this
    ''' field to ToolStrip or MenuStrip fails at run time.
    ''' </summary>
    Friend WithEvents PanelMenuStrip As RENLEVO1.PanelNC
    Friend WithEvents Panel_SeparatorTop As RENLEVO1.PanelNC
    Friend WithEvents PanelGrayBack As RENLEVO1.PanelNC
    Friend WithEvents Btn_OpenTemplate As RENLEVO1.ButtonOrange
    ''' <summary>
    ''' SplitContainer1 is the System.Windows.Forms.SplitContainer, while SplitContainerNC1,
    ''' declared further down, is a RENLEVO1 type. They are different objects of different types, so
    ''' code written for one cannot simply be pointed at the other. A System SplitContainer takes
    ''' children only in Panel1 or Panel2, and adding a control straight to SplitContainer1.Controls
    ''' throws NotSupportedException.
    ''' </summary>
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    ''' <summary>
    ''' LabelBase through CheckBoxBase are single designer controls. A Handles clause on one of them
    ''' covers that one instance only, never the elements of the control arrays below, even when the
    ''' type is the same.
    ''' </summary>
    Friend WithEvents LabelBase As RENLEVO1.LabelNC
    Friend WithEvents TextBoxBase As RENLEVO1.TextBoxNC
    Friend WithEvents ComboBoxBase As RENLEVO1.ComboBoxNC
    Friend WithEvents ButtonBase As RENLEVO1.ButtonNC
    Friend WithEvents ListBoxBase As RENLEVO1.ListBoxNC
    Friend WithEvents CheckBoxBase As RENLEVO1.CheckBoxNC
    ''' <summary>
    ''' PanelCurvedNC and PanelNC are declared as different types. A loop variable or cast typed as
    ''' PanelNC cannot be assumed to accept PanelCurvedNC1, TabButtonBackBase or the other
    ''' PanelCurvedNC fields, so check the declared type of each before grouping them.
    ''' </summary>
    Friend WithEvents PanelCurvedNC1 As RENLEVO1.PanelCurvedNC
    ''' <summary>
    ''' PanelTopLabel1 is declared as a LabelNC despite its Panel prefix. Code that collects panels
    ''' by name prefix would pick it up wrongly, so select by type instead.
    ''' </summary>
    Friend WithEvents PanelTopLabel1 As RENLEVO1.LabelNC
    ''' <summary>
    ''' Btn_AddtoFavorites and Menu_Window_Favorites are different objects of different types.
    ''' Changing the text, image or enabled state of one leaves the other as it was, so a change
    ''' meant for both has to be made twice.
    ''' </summary>
    Friend WithEvents Btn_AddtoFavorites As RENLEVO1.ButtonOrange
    Friend WithEvents Panel_ProcTabs As RENLEVO1.PanelNC
    ''' <summary>
    ''' TabButtonBackBase and TabButtonBase are single instances with the same types as the elements
    ''' of the TabButtonPanel1 and TabButton1 arrays declared further down. Setting a property on
    ''' these two, such as a font or colour, does not reach the array elements, because each object
    ''' keeps its own property values.
    ''' </summary>
    Friend WithEvents TabButtonBackBase As RENLEVO1.PanelCurvedNC
    Friend WithEvents TabButtonBase As RENLEVO1.ButtonNC
    Friend WithEvents Panel_TabControlBack As RENLEVO1.PanelNC
    Friend WithEvents Panel_TabSectionBack As RENLEVO1.PanelNC
    Friend WithEvents PanelCurved_TabsLightGrayBack As RENLEVO1.PanelCurvedNC
    Friend WithEvents Panel_LeftBottom As RENLEVO1.PanelNC
    Friend WithEvents PanelNC14 As RENLEVO1.PanelNC
    Friend WithEvents PanelCurvedNC5 As RENLEVO1.PanelCurvedNC
    Friend WithEvents Panel_WingLineCover As RENLEVO1.PanelNC
    Friend WithEvents PanelCurvedNC7 As RENLEVO1.PanelCurvedNC
    Friend WithEvents ProcPanelBack As RENLEVO1.PanelNC
    Friend WithEvents PictureBoxBase As RENLEVO1.PictureBoxNC
    ''' <summary>
    ''' TableLayoutPanel1 places each child by row and column. Setting a child's Location has no
    ''' lasting effect because the panel's layout sets the bounds. To move a child, change its cell
    ''' with SetRow, SetColumn or SetCellPosition.
    ''' </summary>
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel_RunButton As RENLEVO1.PanelNC
    ''' <summary>
    ''' Btn_Run and Btn_Abort are distinct types from each other and from Menu_Run_RunProc and
    ''' Menu_Run_Abort. Their enabled and visible states are independent, so each has to be updated
    ''' on its own. The same applies to the Help-menu GuideMe items and the Btn_HelpCenter_GuideMe
    ''' buttons.
    ''' </summary>
    Friend WithEvents Btn_Run As RENLEVO1.ButtonGreen
    Friend WithEvents Btn_Abort As RENLEVO1.ButtonRed
    Friend WithEvents Menu_Run_Abort As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Menu_File_LoadExample and the Btn_HelpCenter_Example buttons declared further down
    ''' (ExampleTemplate, Examples, ExampleData) are unrelated objects as far as these declarations
    ''' go. Nothing here links their enabled or visible state.
    ''' </summary>
    Friend WithEvents Menu_File_LoadExample As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Numbered names such as LabelNC6, PanelNC14, PanelNC108 and PanelCurved45 carry no sequence.
    ''' The label names run LabelNC1 to LabelNC4 and then LabelNC6, and the panel names jump from
    ''' PanelNC6 to PanelNC14 and PanelNC108. A loop that builds names from a counter, for instance
    ''' "LabelNC" &amp; i for i from 1 to 6, meets a gap at 5.
    ''' </summary>
    Friend WithEvents LabelNC6 As RENLEVO1.LabelNC
    Friend WithEvents Panel_ProcInfo As RENLEVO1.PanelNC
    Friend WithEvents PanelCurved45 As RENLEVO1.PanelCurvedNC
    ''' <summary>
    ''' Label_OptNum and Label_ProcNum are separate labels. The counter fields further down, such as
    ''' _procCount and ProcIdNum, are plain Integers, and assigning one changes nothing on screen by
    ''' itself.
    ''' </summary>
    Friend WithEvents Label_OptNum As RENLEVO1.LabelNC
    Friend WithEvents Label_ProcNum As RENLEVO1.LabelNC
    ''' <summary>
    ''' StatusStrip1 is a ToolStrip. The items it shows live in its Items collection, not in its
    ''' Controls, so a walk over Controls does not find them. A new StatusStrip docks to Bottom
    ''' unless its Dock value is changed.
    ''' </summary>
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents PanelNC3 As RENLEVO1.PanelNC
    Friend WithEvents Label_ProcName As RENLEVO1.LabelNC
    ''' <summary>
    ''' ViewToolStripMenuItem keeps a generated-style name, while the view items use the Menu_View_
    ''' prefix. A search for Menu_View finds Menu_View_ToolBar, Menu_View_ProcInfo and
    ''' Menu_View_HelpCenter but not this field.
    ''' </summary>
    Friend WithEvents ViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Menu_View_ToolBar and Btn_ShowHideToolbar are separate objects. If the menu item shows its
    ''' state through Checked, that check mark changes on a click only when CheckOnClick is True or
    ''' a handler sets it. A click on the button changes no property of the menu item.
    ''' </summary>
    Friend WithEvents Menu_View_ToolBar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_View_ProcInfo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_About As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Support As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_LicenseKey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_MoreHelp As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Whenever a ToolStripMenuItem such as Menu_Help_MoreHelp has entries in DropDownItems, it
    ''' opens that submenu on hover and still raises Click when clicked. A Click handler on such a
    ''' parent therefore runs alongside the submenu opening, not instead of it.
    ''' </summary>
    Friend WithEvents Menu_Help_MoreHelp_References As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Help_Citation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Help_Updates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Menu_Window_Separator2 is declared above Menu_Window_Separator. Since list order means
    ''' nothing for the menu, the numeral in a separator's name says nothing about which one appears
    ''' first.
    ''' </summary>
    Friend WithEvents Menu_Window_Separator2 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' The Window menu has exactly five saved-output slots, each its own field. A sixth slot needs
    ''' a new field and menu item, not only a larger number.
    ''' </summary>
    Friend WithEvents Menu_Window_OutputSaved1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_OutputSaved2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_OutputSaved3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_OutputSaved4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_OutputSaved5 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Separators in this class follow several naming patterns: ToolStripMenuItemNN,
    ''' ToolStripSeparatorNN, MenuSeparatorN, Menu_Window_Separator, Spreadsheet_Menu_SeparatorN,
    ''' Separator4 and MenuSpacer. A search by any one pattern misses the rest, while a test of
    ''' TypeOf item Is ToolStripSeparator finds them all at run time.
    ''' </summary>
    Friend WithEvents ToolStripSeparator54 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Window_Favorites As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Menu_Window_Recent and Menu_File_Recent, declared further down, are two separate items.
    ''' Filling the drop-down of one puts nothing into the other. Because an item belongs to one
    ''' owner at a time, the same ToolStripMenuItem cannot be shown under both.
    ''' </summary>
    Friend WithEvents Menu_Window_Recent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Separator As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' There are six fixed Last slots, declared the same way as the saved-output slots above.
    ''' </summary>
    Friend WithEvents Menu_Window_Last1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Last2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Last3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Last4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Last5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Last6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_ContactUs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Menu_File_Options, Menu_File_AutoSaveSettings and Menu_File_Recent are declared far from
    ''' Menu_File_New and the other File items. A search on the Menu_File_ prefix gathers them where
    ''' position in this list does not.
    ''' </summary>
    Friend WithEvents Menu_File_Options As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Menu_UpdateNotes lacks the Menu_Help_ or Menu_File_ part that most items here carry, so its
    ''' parent cannot be read from its name. It belongs to whichever menu's DropDownItems it is
    ''' added to.
    ''' </summary>
    Friend WithEvents Menu_UpdateNotes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Tools As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Menu_Tools_Calculators and the P_ items after it are separate objects. A P_ item listed here
    ''' may have copies elsewhere in this list under another suffix, and each copy needs its own
    ''' edit.
    ''' </summary>
    Friend WithEvents Menu_Tools_Calculators As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Menu items that share a numeric prefix and differ only by suffix, such as P_116_CombPlot_1
    ''' to P_116_CombPlot_6, are separate objects. A ToolStripItem sits in only one owner's
    ''' collection at a time, and adding it to a second menu removes it from the first. Each copy
    ''' therefore has its own text, image, enabled state and event wiring. A change made to one copy
    ''' does not reach the others, so search the whole prefix when editing any of them.
    ''' </summary>
    Friend WithEvents P_072_ProbCalc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem71 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_138_ChiSquareESCalc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_144_ORPropCalc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_137_SDCalc As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Three fields start with P_139_: P_139_SurvParmConvTool_1 here, P_139_SurvParmConvTool1d and
    ''' P_139_SurvParmConvTool_2. The 1d copy has no underscore before its suffix, so a search for
    ''' "SurvParmConvTool_" finds only two of them. Search on P_139_ instead.
    ''' </summary>
    Friend WithEvents P_139_SurvParmConvTool_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Tools_Macros As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_200_MacroHome As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Among the macro items only P_200_MacroHome has the numbered P_ form. Menu_Tools_Macros_Play
    ''' follows the Menu_ pattern, like the submenu headers.
    ''' </summary>
    Friend WithEvents Menu_Tools_Macros_Play As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel_SolveForBase As RENLEVO1.PanelNC
    Friend WithEvents RadioButtonBase As RENLEVO1.RadioButtonNC
    ''' <summary>
    ''' SplitContainerNC1 is a different object and type from SplitContainer1. Any property set on
    ''' one has no effect on the other.
    ''' </summary>
    Friend WithEvents SplitContainerNC1 As RENLEVO1.SplitContainerNC
    Friend WithEvents Panel_HelpCenterBack As RENLEVO1.PanelCurvedNC
    Friend WithEvents PanelNC5 As RENLEVO1.PanelNC
    Friend WithEvents Panel_HelpCenterButtons As RENLEVO1.PanelNC
    Friend WithEvents Panel_GuideMeNew As RENLEVO1.PanelNC
    ''' <summary>
    ''' Btn_HelpCenter_GuideMe_Stop, _Forward and _Backward are three independent buttons, each with
    ''' its own Enabled value. Logic that disables Backward at the first step and Forward at the
    ''' last has to set each button separately.
    ''' </summary>
    Friend WithEvents Btn_HelpCenter_GuideMe_Stop As RENLEVO1.ButtonOrange
    Friend WithEvents Btn_HelpCenter_GuideMe_Forward As RENLEVO1.ButtonOrange
    Friend WithEvents Btn_HelpCenter_GuideMe_Backward As RENLEVO1.ButtonOrange
    Friend WithEvents Btn_HelpCenter_GuideMeMain As RENLEVO1.ButtonOrange
    Friend WithEvents PanelNC1 As RENLEVO1.PanelNC
    Friend WithEvents LabelNC3 As RENLEVO1.LabelNC
    ''' <summary>
    ''' Btn_HelpCenter_Videos_All and Btn_HelpCenter_Videos_GettingStarted are buttons.
    ''' Menu_Help_Videos_AllVideos and Menu_Help_Videos_GettingStarted are menu items with matching
    ''' names. Each pair is two objects, so a change of text or state has to be made on both.
    ''' </summary>
    Friend WithEvents Btn_HelpCenter_QuickStart As RENLEVO1.ButtonOrange
    Friend WithEvents Btn_HelpCenter_Videos_All As RENLEVO1.ButtonOrange
    Friend WithEvents Btn_HelpCenter_Videos_GettingStarted As RENLEVO1.ButtonOrange
    Friend WithEvents PanelNC4 As RENLEVO1.PanelNC
    Friend WithEvents LabelNC2 As RENLEVO1.LabelNC
    Friend WithEvents Btn_HelpCenter_ExampleTemplate As RENLEVO1.ButtonOrange
    Friend WithEvents Btn_HelpCenter_Validation As RENLEVO1.ButtonOrange
    Friend WithEvents Btn_HelpCenter_Examples As RENLEVO1.ButtonOrange
    Friend WithEvents Btn_HelpCenter_Documentation As RENLEVO1.ButtonOrange
    Friend WithEvents PanelNC2 As RENLEVO1.PanelNC
    Friend WithEvents LabelNC1 As RENLEVO1.LabelNC
    Friend WithEvents Panel_NotesBack As RENLEVO1.PanelCurvedNC
    Friend WithEvents PanelNC6 As RENLEVO1.PanelNC
    Friend WithEvents PanelCurved_Info As RENLEVO1.PanelCurvedNC
    Friend WithEvents LabelNC4 As RENLEVO1.LabelNC
    Friend WithEvents PanelNC108 As RENLEVO1.PanelNC
    Friend WithEvents PanelCurved_HelpCenter As RENLEVO1.PanelCurvedNC
    ''' <summary>
    ''' Btn_HelpCenterShow is a ButtonNC, while every Btn_HelpCenter_ field is a ButtonOrange. A
    ''' loop or DirectCast over the help-centre buttons that assumes ButtonOrange fails on this one.
    ''' Its name also lacks the underscore after HelpCenter, so a search on "Btn_HelpCenter_" misses
    ''' it.
    ''' </summary>
    Friend WithEvents Btn_HelpCenterShow As RENLEVO1.ButtonNC
    Friend WithEvents Panel_Help As RENLEVO1.PanelNC
    Friend WithEvents Btn_Purchase As RENLEVO1.ButtonOrange
    Friend WithEvents Btn_HelpVideos As RENLEVO1.ButtonOrange
    ''' <summary>
    ''' Btn_Help, Btn_HelpVideos and Btn_Purchase are ButtonOrange fields like the Help Center
    ''' buttons, but their names have no HelpCenter part. A search on that word leaves them out.
    ''' </summary>
    Friend WithEvents Btn_Help As RENLEVO1.ButtonOrange
    Friend WithEvents Btn_ShowHideToolbar As RENLEVO1.ButtonOrange
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Videos_ProcWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Help_Videos_GettingStarted As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Help_Videos_AllVideos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_GettingStartedWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Menu_View_HelpCenter, Btn_HelpCenterShow and PanelCurved_HelpCenter are three objects. A
    ''' check mark on the menu item and the panel's Visible value agree only if every path that
    ''' shows or hides the panel also updates the menu item, because neither follows the other on
    ''' its own.
    ''' </summary>
    Friend WithEvents Menu_View_HelpCenter As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Menu_Help_Videos_GraphicsIntroduction and Btn_HelpCenter_Videos_GraphicsIntroduction,
    ''' declared a few fields apart, are a menu item and a ButtonOrange with separate text and
    ''' separate handlers. Nothing in these declarations links them.
    ''' </summary>
    Friend WithEvents Menu_Help_Videos_GraphicsIntroduction As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Btn_HelpCenter_ProcVideo As RENLEVO1.ButtonOrange
    Friend WithEvents Menu_Help_Videos_PlotFillsColorsGradients As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Videos_PlotAxesGridLines As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Videos_PlotGroupsSymbols As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Videos_PlotLegends As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Videos_PlotTitlesLabels As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Btn_HelpCenter_Videos_GraphicsIntroduction As RENLEVO1.ButtonOrange
    ''' <summary>
    ''' Btn_HelpCenter_ExampleData, Btn_HelpCenter_ExampleTemplate and Btn_HelpCenter_Examples all
    ''' begin with Btn_HelpCenter_Example. A StartsWith test on that prefix matches all three.
    ''' </summary>
    Friend WithEvents Btn_HelpCenter_ExampleData As RENLEVO1.ButtonOrange
    ''' <summary>
    ''' A ContextMenuStrip is shown only for a control whose ContextMenuStrip property refers to it,
    ''' or when Show is called on it. Declaring it here attaches it to no control. Its Undo, Redo,
    ''' Cut, Copy, Paste, Delete and Reset items are separate objects from any other menu or button
    ''' with similar text.
    ''' </summary>
    Friend WithEvents Context_Edit_Spreadsheet As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Spreadsheet_Menu_Undo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Spreadsheet_Menu_Redo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Spreadsheet_Menu_Separator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Spreadsheet_Menu_Cut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Spreadsheet_Menu_Copy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Spreadsheet_Menu_Paste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Spreadsheet_Menu_Separator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Spreadsheet_Menu_Delete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Spreadsheet_Menu_Reset As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' CheckedListBoxBase is the System.Windows.Forms.CheckedListBox, not a RENLEVO1 type like
    ''' LabelBase, ListBoxBase and the other Base controls. The CheckedListbox1 array further down
    ''' uses the same System type. Code that handles the Base controls through RENLEVO1 types cannot
    ''' cast this one to them.
    ''' </summary>
    Friend WithEvents CheckedListBoxBase As System.Windows.Forms.CheckedListBox
    Friend WithEvents Menu_Graphics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_BarCharts As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The number inside a P_ name is not in order here (P_087, then P_109, then P_309), and it is
    ''' not unique to one field: many numbers recur with different suffixes. Only the full field
    ''' name identifies one menu item object.
    ''' </summary>
    Friend WithEvents P_087_BarChart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_109_BarChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem33 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_309_3DBarChart and P_310_3DBarChart2 each have a second copy declared further down,
    ''' P_309_3DBarChart_2 and P_310_3DBarChart2_2. A search for "3DBarChart2" finds both P_310
    ''' fields but neither P_309 field.
    ''' </summary>
    Friend WithEvents P_309_3DBarChart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_310_3DBarChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator38 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_063_ParetoCharts_3, P_063_ParetoCharts_2 and P_063_ParetoCharts2 are three fields.
    ''' ParetoCharts_2 and ParetoCharts2 differ only by the underscore, so they are distinct items
    ''' that are easy to confuse when editing.
    ''' </summary>
    Friend WithEvents P_063_ParetoCharts_3 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Four fields start with P_307_: P_307_BlandAltman7 here, plus P_307_BlandAltman81,
    ''' P_307_BlandAlt1a and P_307_BlandAltman82. One is spelled BlandAlt, so a search on
    ''' "BlandAltman" finds only three. Search on P_307_ instead.
    ''' </summary>
    Friend WithEvents P_307_BlandAltman7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_BoxPlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_074_BoxPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_110_BoxPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem38 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' The same P_116_CombPlot prefix appears under six Graphics submenus through P_116_CombPlot_6.
    ''' P_117_CombPlot2 has the same pattern.
    ''' </summary>
    Friend WithEvents P_116_CombPlot_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_117_CombPlot2_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem40 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Graphics_Circular As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Four P_261_Circular fields exist, _1 to _4. The _2 and _3 copies are declared here, _4
    ''' further down and _1 later still, after AucItem.
    ''' </summary>
    Friend WithEvents P_261_Circular_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_261_Circular_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem69 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_089_PieChart_2 is declared above P_089_PieChart_1. The suffix order follows neither
    ''' declaration order nor, as noted for the whole list, menu order.
    ''' </summary>
    Friend WithEvents P_089_PieChart_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Contour As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_075_ContourPlot and P_075_ContourPlot2, declared further down, are two separate items.
    ''' Unlike most copies here, the second ends in a plain 2 with no underscore.
    ''' </summary>
    Friend WithEvents P_075_ContourPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem24 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Four fields start with P_092_3DSurfacePlot_: _1b here, then _2, _1 and _3 further down. Both
    ''' _1 and _1b exist, so a search for "_1" finds two of them.
    ''' </summary>
    Friend WithEvents P_092_3DSurfacePlot_1b As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Four fields start with P_028_RSReg: RSReg1b here, plus RSReg1c, RSReg_1 and RSReg1. RSReg_1
    ''' and RSReg1 differ only by the underscore and are separate objects.
    ''' </summary>
    Friend WithEvents P_028_RSReg1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_CurveFitting As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_177_CurveFitGen_2 is one of four P_177_ fields. The others are CurveFitGen_1,
    ''' CurveFitGen1b and the shorter P_177_CFGen12, which a search on "CurveFitGen" does not find.
    ''' </summary>
    Friend WithEvents P_177_CurveFitGen_2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_306_MicMent2 is one of four P_306_ fields, with MicMent1, MicMent1b and P_306_MicMen122,
    ''' which has no t before its digits. Search on P_306_ to catch every copy.
    ''' </summary>
    Friend WithEvents P_306_MicMent2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator30 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Three P_019_ScatPlotMatCF fields exist, _1 to _3, declared in the order _2, _3, _1.
    ''' </summary>
    Friend WithEvents P_019_ScatPlotMatCF_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem27 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_011_FunctionPlot has three copies, declared in the order _1, _3, _2, and each is a
    ''' separate item with its own handlers.
    ''' </summary>
    Friend WithEvents P_011_FunctionPlot_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem42 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Graphics_DensityPlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_082_DensityPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_114_DensityPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem41 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_116_CombPlot_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_117_CombPlot2_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_DotPlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_076_DotPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_112_DotPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_116_CombPlot_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_117_CombPlot2_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator29 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Graphics_ErrorBarCharts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_088_ErrorBarCharts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_111_ErrorBarCharts2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator28 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_391_ErrorBarChartsSum and P_392_ErrorBarCharts2Sum appear once each in this class, so
    ''' unlike most names here an edit to either touches one item only.
    ''' </summary>
    Friend WithEvents P_391_ErrorBarChartsSum As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_392_ErrorBarCharts2Sum As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator47 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_387_ScatPlotError and P_388_ScatPlotErrorSummary each have two copies: _1 declared further
    ''' down and _2 here. P_388's name contains P_387's text after the number, so a search for
    ''' "ScatPlotError" finds all four fields.
    ''' </summary>
    Friend WithEvents P_387_ScatPlotError_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_388_ScatPlotErrorSummary_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator68 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_116_CombPlot_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_117_CombPlot2_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator21 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Graphics_Forecasting As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Menu_Graphics_Forecasting_Autocorr and its sibling submenu fields each have their own
    ''' DropDownItems collection. An analysis shown under two of them has to be two separate items,
    ''' as the _2, _3 and _4 copies below are.
    ''' </summary>
    Friend WithEvents Menu_Graphics_Forecasting_Autocorr As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Eight fields start with P_035_: AutoCorr_1 to _4, _2b to _4b, and P_035_AutoCorr1b, which
    ''' has no underscore before its suffix. A rename, icon or enabled-state change meant for this
    ''' analysis has to be repeated on each of the eight.
    ''' </summary>
    Friend WithEvents P_035_AutoCorr_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Six fields start with P_034_: ARIMA_1, _2, _3, _2b, _3b and P_034_AIRMA1b, whose letters are
    ''' in a different order. A search for "ARIMA" misses that one, so search on P_034_.
    ''' </summary>
    Friend WithEvents P_034_ARIMA_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_036_AutoARMA_2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Eight fields start with P_043_: TSARMA_1 to _4, _2b to _4b, and P_043_TheoARMA1b, which a
    ''' search on "TSARMA" does not find.
    ''' </summary>
    Friend WithEvents P_043_TSARMA_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Crosscorr As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Six P_037_ fields exist: CrossCorr_1, _2, _3, _2b, _3b and P_037_CrossCorr1b.
    ''' </summary>
    Friend WithEvents P_037_CrossCorr_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Data As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_035_AutoCorr_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_037_CrossCorr_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_042_TSSA_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_043_TSARMA_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Decomp As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Six P_038_ fields exist: TSDecomp_1, _2, _3, _2b, _3b and P_038_Decomp1b, which drops the TS
    ''' part.
    ''' </summary>
    Friend WithEvents P_038_TSDecomp_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Forecast As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_034_ARIMA_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_036_AutoARMA_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_038_TSDecomp_2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_039_TSESH, P_040_TSEST and P_041_TSESTS each have four fields: _1, _2, _2b, and a 1b copy
    ''' whose name is written out instead (ExpSmth1b, ExpSmthTrnd1b, ExpSmthTrndSeas1b). A search
    ''' for "TSEST" also matches P_041_TSESTS, because one name contains the other.
    ''' </summary>
    Friend WithEvents P_039_TSESH_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_040_TSEST_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_041_TSESTS_2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Five P_333_LagPlot fields exist: _1, _2, _2b, _3 and _4.
    ''' </summary>
    Friend WithEvents P_333_LagPlot_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_PartialAutocorr As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_035_AutoCorr_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Periodograms As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_042_TSSA_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Runs As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Seven fields start with P_334_: RunsAnalysis_1 to _5, _3b, and P_334_Runs1c, which has a
    ''' shorter name.
    ''' </summary>
    Friend WithEvents P_334_RunsAnalysis_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_SerialCorrelation As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Seven fields start with P_153_LinReg: LinReg1, _2, _3, 1b, 1c, 1c2 and 123. Five of them
    ''' begin with "LinReg1", so a search for P_153_LinReg1 matches LinReg1, 1b, 1c, 1c2 and
    ''' LinReg123 alike.
    ''' </summary>
    Friend WithEvents P_153_LinReg1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem86 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_157_MultReg has four fields: MultReg1c, MultReg1c2, MultReg_2 and MultReg1.
    ''' P_382_BasMultReg, declared next, also has four: 1e, 1e2, 1d and 1. A search for "MultReg"
    ''' matches both groups, and the P_286_MultRegSC and P_373_MultRegApp fields as well.
    ''' </summary>
    Friend WithEvents P_157_MultReg1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_382_BasMultReg1e As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Five P_286_MultRegSC fields exist, with the suffixes 1e, 1e2, 1d, 1c and 1.
    ''' </summary>
    Friend WithEvents P_286_MultRegSC1e As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_158_RobReg and P_159_SubSel have three fields each. P_159's are SubSel2, SubSel2b and
    ''' SubSel, so the 2 in SubSel2 does not mark it as the second of a numbered series.
    ''' </summary>
    Friend WithEvents P_158_RobReg1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_159_SubSel2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Spectrum As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_042_TSSA_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_043_TSARMA_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_ForestPlots As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_178 to P_181 each appear twice, once ending in _1 and once in _2. The four _2 fields are
    ''' declared here and the _1 fields further down.
    ''' </summary>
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
    ''' <summary>
    ''' Three fields start with P_330_Capability. Their suffixes are 3, 1 and 2, in that declaration
    ''' order, with no underscore.
    ''' </summary>
    Friend WithEvents P_330_Capability3 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Six fields start with P_150_: KapMeier_1, _2, _5, _5b, KapMeier1b and P_150_KapMir123. The
    ''' last shares only the number, so a search on "KapMeier" finds five of them.
    ''' </summary>
    Friend WithEvents P_150_KapMeier_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_LinePlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_118_LinePlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_119_LinePlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator41 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_314_3DLineChart and P_315_3DLineChart2 follow the same copy pattern as the 3D bar charts,
    ''' with _2 copies declared further down.
    ''' </summary>
    Friend WithEvents P_314_3DLineChart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_315_3DLineChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_120_MosaicPlots is declared once.
    ''' </summary>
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
    ''' <summary>
    ''' P_340 to P_348 each appear twice under different names: P_340_NormProbPlot here and
    ''' P_340_PPNorm further down, P_341_WeibullProbPlot and P_341_PPWei, and so on. The two
    ''' spellings share nothing after the number, so any search for one of these items has to use
    ''' the P_3NN_ part.
    ''' </summary>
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
    Friend WithEvents Menu_Graphics_QCCharts As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The chart items P_321 to P_329 and P_352 to P_355 have two copies each, one ending in 1 here
    ''' and one ending in 2 further down.
    ''' </summary>
    Friend WithEvents P_321_XbarRChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_322_XbarSChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_323_XbarChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem43 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_324_RChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_325_sChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem81 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_326_CUSUMChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_327_MoveAveChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_328_EWMAChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem82 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_329_IndMoveRangeChart1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_187_LevJenChart_2 here and P_187_LevJenChart2 further down differ only by the underscore.
    ''' They are two separate items.
    ''' </summary>
    Friend WithEvents P_187_LevJenChart_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem83 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_352_PChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_353_NPChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_354_CChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_355_UChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem84 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_330_Capability1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_333_LagPlot_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_063_ParetoCharts_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_334_RunsAnalysis_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_ROC As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Four P_377_ROC_One fields exist, with the suffixes 1c, 1b, 1d and 1a in declaration order.
    ''' </summary>
    Friend WithEvents P_377_ROC_One1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator25 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_379_TwoROCpaired and P_378_TwoROCIndGrp each have four fields. The copies here end in a
    ''' plain 2, and another copy further down ends in _2, so P_378_TwoROCIndGrp2 and
    ''' P_378_TwoROCIndGrp_2 are different items that differ by one underscore.
    ''' </summary>
    Friend WithEvents P_379_TwoROCpaired2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_378_TwoROCIndGrp2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator130 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Three P_182_ fields exist: P_182_ROCCurve_2 and, further down, P_182_ROC1c and P_182_ROC1b.
    ''' A search on "ROCCurve" finds only this one.
    ''' </summary>
    Friend WithEvents P_182_ROCCurve_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem48 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Graphics_ScatterPlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_081_ScatPlot As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_091_3DScatPlot has two copies, _1 here and _2 among the 3D plot fields.
    ''' </summary>
    Friend WithEvents P_091_3DScatPlot_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem54 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_387_ScatPlotError_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_388_ScatPlotErrorSummary_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem44 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_107_ScatPlotMat As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_019_ScatPlotMatCF_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator67 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_333_LagPlot_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_StemLeaf As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_319_StemLeaf0 and P_320_StemLeafBB3 are the only fields with the numbers 319 and 320.
    ''' </summary>
    Friend WithEvents P_319_StemLeaf0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_320_StemLeafBB3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_SurfacePlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_092_3DSurfacePlot_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_075_ContourPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_028_RSReg1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator49 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' This submenu repeats the Graphics Forecasting submenu entry for entry. Each copy carries a b
    ''' or 2 suffix, for example P_035_AutoCorr_2 and P_035_AutoCorr_2b, and
    ''' Menu_Graphics_Forecasting_Crosscorr and Menu_Graphics_TimeSeries_Crosscorr2. Adding,
    ''' removing or renaming an entry in one tree leaves the other unchanged unless both are edited.
    ''' </summary>
    Friend WithEvents Menu_Graphics_TimeSeries As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_TimeSeries_Autocorr As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Each b copy here is a distinct object from its Forecasting twin. Disabling P_035_AutoCorr_2
    ''' leaves P_035_AutoCorr_2b enabled, and a Handles clause naming one does not fire for the
    ''' other.
    ''' </summary>
    Friend WithEvents P_035_AutoCorr_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator48 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_034_ARIMA_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_036_AutoARMA_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_043_TSARMA_2b As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Menu_Graphics_TimeSeries_Crosscorr2 is the only submenu field in this copy whose name
    ''' differs from its Forecasting twin by more than the word TimeSeries. Its twin is
    ''' Menu_Graphics_Forecasting_Crosscorr, with no 2.
    ''' </summary>
    Friend WithEvents Menu_Graphics_TimeSeries_Crosscorr2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_037_CrossCorr_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_TimeSeries_Data As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_035_AutoCorr_4b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_037_CrossCorr_3b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_042_TSSA_3b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_043_TSARMA_3b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_TimeSeries_Decomp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_038_TSDecomp_3b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_TimeSeries_Forecast As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_034_ARIMA_3b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_036_AutoARMA_3b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_038_TSDecomp_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_039_TSESH_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_040_TSEST_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_041_TSESTS_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_333_LagPlot_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_TimeSeries_PartialAutocorr As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_035_AutoCorr_3b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_TimeSeries_Periodograms As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_042_TSSA_4b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_TimeSeries_Runs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_334_RunsAnalysis_3b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_TimeSeries_SerialCorrelation As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The fields declared after Menu_Graphics_TimeSeries_SerialCorrelation take a trailing 2
    ''' rather than b: P_153_LinReg1c2, P_157_MultReg1c2, P_382_BasMultReg1e2, P_286_MultRegSC1e2
    ''' and P_158_RobReg1c2. P_159_SubSel2b instead adds b to a name that already ends in 2, so its
    ''' twin is P_159_SubSel2.
    ''' </summary>
    Friend WithEvents P_153_LinReg1c2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator131 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_157_MultReg1c2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_382_BasMultReg1e2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_286_MultRegSC1e2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_158_RobReg1c2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_159_SubSel2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_TimeSeries_Spectrum As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_042_TSSA_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_043_TSARMA_4b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator63 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Graphics_3DPlots As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_091_3DScatPlot_2 and P_092_3DSurfacePlot_1 are copies declared among the 3D plot fields.
    ''' Their twins are P_091_3DScatPlot_1 and the other P_092 fields noted above.
    ''' </summary>
    Friend WithEvents P_091_3DScatPlot_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_092_3DSurfacePlot_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator43 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_309_3DBarChart_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_310_3DBarChart2_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator42 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_314_3DLineChart_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_315_3DLineChart2_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator57 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Menu_Graphics_FindProc and Menu_Analysis_FindProc, declared further down, are separate
    ''' items. A handler with a Handles clause on one field does not run for the other unless both
    ''' fields are listed.
    ''' </summary>
    Friend WithEvents Menu_Graphics_FindProc As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Menu_File_AutoSaveSettings is a ToolStripMenuItem. If it is used as an on/off switch, its
    ''' Checked value lives on the item and changes on a click only when CheckOnClick is True.
    ''' </summary>
    Friend WithEvents Menu_File_AutoSaveSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_File_Recent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Menu_Run_OutputSettings and CheckBox_AddSettingsToReport, declared two fields down, are
    ''' unrelated objects by declaration. A setting shown on one is not reflected on the other by
    ''' itself.
    ''' </summary>
    Friend WithEvents Menu_Run_OutputSettings As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Panel4 is a plain System.Windows.Forms.Panel, unlike the RENLEVO1.PanelNC fields around it.
    ''' Code that casts panels to PanelNC fails on it.
    ''' </summary>
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    ''' <summary>
    ''' CheckBox_AddSettingsToReport is a single CheckBoxNC, separate from the Checkbox1 array. It
    ''' is not an element of that array and is not reached by indexing it.
    ''' </summary>
    Friend WithEvents CheckBox_AddSettingsToReport As RENLEVO1.CheckBoxNC
    Friend WithEvents Menu_Run_CreatePageBreaks As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Tools_Data As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Tools_BoxCoxTransformation As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_300_BoxCoxSingle3 has one twin, P_300_BoxCox_1. P_301 has three fields (BoxCoxMultiGroup3,
    ''' BoxCox1Way, BoxCox1Way_2), and so does P_302 (BoxCoxLinReg3, BoxCoxLinReg1 and BoxCoxLReg1).
    ''' Because the last is spelled LReg, a search on "BoxCoxLinReg" finds only two of the P_302
    ''' fields.
    ''' </summary>
    Friend WithEvents P_300_BoxCoxSingle3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_301_BoxCoxMultiGroup3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_302_BoxCoxLinReg3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator23 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_260_DataMerge and P_093_DataReport are declared once each, so a change to either touches
    ''' one item.
    ''' </summary>
    Friend WithEvents P_260_DataMerge As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem76 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_093_DataReport As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Three P_023_ fields exist: DataScreening here, plus DataScreening_1 and P_023_Screen1b.
    ''' </summary>
    Friend WithEvents P_023_DataScreening As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Four fields start with P_311_: GrubbsTest1c here, plus OutlierTest, GrubbsTest1a and
    ''' Grubbs1b. The OutlierTest copy shares no word with the others, so only a search on P_311_
    ''' finds all four.
    ''' </summary>
    Friend WithEvents P_311_GrubbsTest1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem72 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_287_DataSim has one twin, P_287_DataSim_2.
    ''' </summary>
    Friend WithEvents P_287_DataSim As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem74 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Tools_DataMatching As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_299_DataMatchGreedy, P_297_DataMatchOptimal and P_298_PropensityStrat are declared once
    ''' each. Their numbers are out of order here (299, 297, 298).
    ''' </summary>
    Friend WithEvents P_299_DataMatchGreedy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_297_DataMatchOptimal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator157 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_298_PropensityStrat As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem77 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Four P_397_ fields exist with unrelated spellings: DescStatSumList2, DSSList, DSSL2 and
    ''' SumLists123. Search on P_397_.
    ''' </summary>
    Friend WithEvents P_397_DescStatSumList2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Tools_ClustRand As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_424_ClustMeans and P_425_ClustProps have three fields each, with the suffixes _2, _3 and
    ''' _4. P_426_ClustRates, declared next, has five, _2 to _6, declared in the order _2, _3, _5,
    ''' _4, _6. None of these three numbers has a field ending in _1.
    ''' </summary>
    Friend WithEvents P_424_ClustMeans_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_425_ClustProps_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_426_ClustRates_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator153 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Three P_184_TimeCalc fields exist: _2 here, then TimeCalc1b and _1 further down, in that
    ''' order.
    ''' </summary>
    Friend WithEvents P_184_TimeCalc_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_ANOVA As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Five fields start with P_005_: ANOVA1W_1, ANOVA1W_2, OneWay23, OneWay2 and OneWay4. OneWay2
    ''' and OneWay23 share a prefix, so a search for "OneWay2" matches both.
    ''' </summary>
    Friend WithEvents P_005_ANOVA1W_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_301_BoxCox1Way As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem66 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_430_ANCOVA2G has three copies (_1, _2, _3) and P_429_ANCOVA1W has two (_1, _2). The _3
    ''' copy of P_430 is declared among the t-test items.
    ''' </summary>
    Friend WithEvents P_430_ANCOVA2G_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_429_ANCOVA1W_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator155 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_001_ANOVA, P_002_GLM and P_108_RMANOVA are declared once each. P_427_GLMFF has one twin,
    ''' P_427_GLMFF2.
    ''' </summary>
    Friend WithEvents P_001_ANOVA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_002_GLM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_427_GLMFF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_108_RMANOVA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_004_MANOVA_2 is the only P_004_ field here despite its _2 ending.
    ''' </summary>
    Friend WithEvents P_004_MANOVA_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_027_DOE2LD_1 is the only P_027_ field here, though it ends in _1.
    ''' </summary>
    Friend WithEvents P_027_DOE2LD_1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_262_NonDetects_1 has one twin, P_262_NDAnova1e, which shares only the number.
    ''' </summary>
    Friend WithEvents P_262_NonDetects_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator22 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_106_AUC_1 is the only P_106_ field. AucItem, declared further down, has no P_ number in
    ''' its field name, so no search on P_106 reaches it.
    ''' </summary>
    Friend WithEvents P_106_AUC_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_MASSAppraisal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_370_AppRatios1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_372_HybridMdl1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_371_CompSales1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem19 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_024_DescStat has three fields: _2, _1 and _1b. P_393 also has three: DescTables_2,
    ''' DescTables_1 and SummaryTables1f.
    ''' </summary>
    Friend WithEvents P_024_DescStat_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_393_DescTables_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_397_DSSList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem64 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_153_LinReg1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator100 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_373_MultRegApp1d has one twin, P_373_MultRegApp1.
    ''' </summary>
    Friend WithEvents P_373_MultRegApp1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_382_BasMultReg1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_157_MultReg_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_286_MultRegSC1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator94 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Three fields start with P_015_NonLinReg: _3, _1, and NonLinReg1 further down, which has no
    ''' underscore. P_015_NonLinReg_1 and P_015_NonLinReg1 are separate items that differ by one
    ''' character.
    ''' </summary>
    Friend WithEvents P_015_NonLinReg_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator97 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_096_AppraisalRatio, P_136_Comparables and P_171_Hybrid_1 are declared once each. So are
    ''' P_370, P_371 and P_372 above them, although the two groups have similar names.
    ''' </summary>
    Friend WithEvents P_096_AppraisalRatio As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_136_Comparables As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_171_Hybrid_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator27 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_Clustering As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_007_FCluster As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_006_HCluster has two copies, _1 here and _2 near the dendrogram fields further down.
    ''' P_007, P_008, P_009 and P_010 are declared once each.
    ''' </summary>
    Friend WithEvents P_006_HCluster_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_008_KCluster As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_009_MCluster As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_010_RCluster As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Correlation As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Three P_374_Corr fields exist, ending in 1f, 1h and 1g in declaration order. P_056_CorrMat
    ''' has two, _1 and _2.
    ''' </summary>
    Friend WithEvents P_374_Corr1f As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_153_LinReg_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_056_CorrMat_1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_303_PtBiserialCorr9 and P_398_CircCorr1a are declared once each.
    ''' </summary>
    Friend WithEvents P_303_PtBiserialCorr9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator109 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_302_BoxCoxLinReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator35 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_044_CanCorr has two copies, _2 here and _1 further down. P_049 has three: ItemAn1d,
    ''' ItemAn1b and ItemAnal1f, the last spelled ItemAnal.
    ''' </summary>
    Friend WithEvents P_044_CanCorr_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_049_ItemAn1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator34 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_307_BlandAltman81 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_121_LinsCCC has one twin, P_121_LinsCCC1b.
    ''' </summary>
    Friend WithEvents P_121_LinsCCC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator103 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_398_CircCorr1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_CurveFitting As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_177_CurveFitGen_1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_394_FracPolyReg has one twin, spelled P_394_FracPoly1b. P_017_CurveFitRPF and
    ''' P_018_CurveFitRPS each have a 1b copy, and P_020_CurveFitSF's copy is
    ''' P_020_CurveFitSumFunc1b.
    ''' </summary>
    Friend WithEvents P_394_FracPolyReg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_306_MicMent1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_017_CurveFitRPF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_018_CurveFitRPS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_020_CurveFitSF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator110 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_356_RefInt has one twin, P_356_RefIntOneX1a. A search on "RefInt" also matches
    ''' P_399_RefInt1a, which has a different number.
    ''' </summary>
    Friend WithEvents P_356_RefInt As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_015_NonLinReg_1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_013_CurveFitRPFM and P_014_CurveFitRPSM each have one twin spelled differently:
    ''' P_013_RatioPolyFitM1b and P_014_RatioPolySearchM1b.
    ''' </summary>
    Friend WithEvents P_013_CurveFitRPFM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_014_CurveFitRPSM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_011_FunctionPlot_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_019_ScatPlotMatCF_1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Separator4 and ToolStripSeparator4, declared at the end of this list, are two different
    ''' fields. The shared numeral links nothing.
    ''' </summary>
    Friend WithEvents Separator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_DescriptiveStats As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_024_DescStat_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_393_DescTables_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_397_DSSL2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_424_ClustMeans_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator158 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Six fields start with P_164_: CrossTab_1, CrossTab_2, CrossTabs1b, CrossTabs1c, CrossTabs1d
    ''' and ConTables1a. CrossTab and CrossTabs differ by one letter, and a search for "CrossTab"
    ''' finds five of the six.
    ''' </summary>
    Friend WithEvents P_164_CrossTab_1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Three P_166_ fields exist: FreqTables_1, FreqTables_2 and FreqTables1g.
    ''' </summary>
    Friend WithEvents P_166_FreqTables_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem68 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_300_BoxCox_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_023_DataScreening_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_287_DataSim_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem29 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_311_OutlierTest As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Four fields start with P_331_: NormalityTests, NormalityTests_2, NormTest and NormTest1b. A
    ''' search for "NormTest" finds two of them, and a search for "NormalityTests" finds the other
    ''' two.
    ''' </summary>
    Friend WithEvents P_331_NormalityTests As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator64 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' AucItem, ToleranceIntervalItem, DoeBibliographyItem, DoeTwoLevelItem, DoeTwoLevelDesignItem,
    ''' CorrespondenceAnalysisItem, MultidimensionalScalingItem, TolIntAltItem,
    ''' ToleranceIntervalMenuItem3, MethodComparisonToolStripMenuItem and Doe2ldItem lack the P_
    ''' prefix. Those that stand for a procedure carry it in the Name the designer gives them, which
    ''' the menu hook reads; code that picks menu items by that prefix passes over the others.
    ''' </summary>
    Friend WithEvents AucItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_261_Circular_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToleranceIntervalItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator69 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_165_DescTables_1 has one other P_165_ field, P_165_DescTablesRetired, declared among the
    ''' survey items. Both are ToolStripMenuItems declared the same way, so the word Retired in a
    ''' name gives that field no hidden or disabled state by itself.
    ''' </summary>
    Friend WithEvents P_165_DescTables_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_DOE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_304_RandLists As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator32 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DoeBibliographyItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_029_DOEFF, P_099_DOELS, P_030_DOERS, P_031_DOESD, P_032_DOET, P_086_DOEDG and P_105_DOEDO
    ''' are each declared once, as is P_304_RandLists above them.
    ''' </summary>
    Friend WithEvents P_029_DOEFF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_099_DOELS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_030_DOERS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_031_DOESD As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_032_DOET As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DoeTwoLevelItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_086_DOEDG As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_105_DOEDO As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DoeTwoLevelDesignItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_028_RSReg_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_DiagnosticTests As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_172 to P_175 are each declared once, in the order 172, 175, 173, 174.
    ''' </summary>
    Friend WithEvents P_172_BinDiagSingle1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_175_BinDiagClus1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_173_BinDiag2Sam1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_174_BinDiagPair1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator118 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_377_ROC_One1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator113 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_379_TwoROCpaired1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_378_TwoROCIndGrp1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator114 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_182_ROC1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_DistFit As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_100, P_101 and P_102 have three fields each. P_102's are P_102_DistFit1f,
    ''' P_102_WeibullFit1b and P_102_WeibullFit, so a search on "WeibullFit" misses the first.
    ''' P_103's four fields are split between the spellings WeiReg and WeibullReg.
    ''' </summary>
    Friend WithEvents P_101_BetaFit1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_102_DistFit1f As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_100_GammaFit1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator101 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_311_GrubbsTest1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_331_NormTest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator115 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem92 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_340_PPNorm As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_341_PPWei As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator46 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_345_PPCS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_343_PPEx As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_344_PPGam As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_346_PPHalfNorm As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_347_PPLN As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_342_PPUni As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator116 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_348_PPComp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator92 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_Forecasting As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_034_ARIMA_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_036_AutoARMA_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_043_TSARMA_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_035_AutoCorr_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_037_CrossCorr_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_042_TSSA_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_038_TSDecomp_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_039_TSESH_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_040_TSEST_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_041_TSESTS_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator45 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Four fields start with P_318_: PReg here, plus HarmReg1b, HarmReg1 and HarmReg1d. A search
    ''' on "HarmReg" misses P_318_PReg.
    ''' </summary>
    Friend WithEvents P_318_PReg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem65 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_334_RunsAnalysis_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_ItemAnalysis As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_049_ItemAn1b As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_050_IRA1b is the only P_050 field.
    ''' </summary>
    Friend WithEvents P_050_IRA1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_MetaAnal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_179_MetaCProp_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_181_MetaHazRat_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_180_MetaMeans_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_178_MetaProp_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_MethodComp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_307_BlandAlt1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator82 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_308_DemReg1b has one twin, P_308_DemReg1. P_395_PasBabReg1b's twin is P_395_PasBabReg11.
    ''' P_396 has two fields with different spellings, P_396_PassBabMedReg and P_396_PasBabReg21.
    ''' </summary>
    Friend WithEvents P_308_DemReg1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_395_PasBabReg1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator111 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_121_LinsCCC1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator83 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_311_Grubbs1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_331_NormTest1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_MixedModels As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_288_MixModGen, P_201_MixModNoRM and P_202_MixModRM are declared once each.
    ''' P_203_MixModRC_1 is also the only P_203_ field, despite its _1.
    ''' </summary>
    Friend WithEvents P_288_MixModGen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_201_MixModNoRM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_202_MixModRM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_203_MixModRC_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Multivariate As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_048_Factor, P_053_PCA and P_047_ECov are declared once each.
    ''' </summary>
    Friend WithEvents P_048_Factor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_053_PCA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator112 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_044_CanCorr_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_047_ECov As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' ToolStripMenuItem22 and ToolStripMenuItem23 are two separators declared together. Each
    ''' ToolStripSeparator draws its own line, so if both end up adjacent in one menu, two divider
    ''' lines show.
    ''' </summary>
    Friend WithEvents ToolStripMenuItem22 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem23 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Four fields start with P_003_: LogLin1b, LogLin_2, LogLin1f and LogLin1e.
    ''' </summary>
    Friend WithEvents P_003_LogLin1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem21 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_NonDetects As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_263 has three fields: P_263_NDReg1b, P_263_NonDetReg1 and P_263_NDReg1c.
    ''' </summary>
    Friend WithEvents P_262_NDAnova1e As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_263_NDReg1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Nonparametrics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_005_OneWay23 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_147 has three fields: CumInc_2, CumInc1b and CumInc. P_151 has two: LifeTable1b and
    ''' LifeTable.
    ''' </summary>
    Friend WithEvents P_147_CumInc_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator132 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_005_OneWay2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_005_OneWay4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator133 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator44 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_150_KapMeier_5 and P_150_KapMeier_5b are declared near each other but are separate items,
    ''' each wired on its own.
    ''' </summary>
    Friend WithEvents P_150_KapMeier_5 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Nine submenu fields carry the Menu_Analysis_Nonparametrics_ prefix: KTau, KS, MWU, McNemar,
    ''' Rand, ROC, Sign, Spearman and Wilcoxon. Each holds its own objects, even where an item
    ''' shares its P_ number with an item declared elsewhere.
    ''' </summary>
    Friend WithEvents Menu_Analysis_Nonparametrics_KTau As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_374_Corr1h As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_164_CrossTabs1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Nonparametrics_KS As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Four fields start with P_012_: TTest2_3, TTest2_2, 2STtest123 and TTest2_1. The 2STtest123
    ''' copy shares no spelling with the others.
    ''' </summary>
    Friend WithEvents P_012_TTest2_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem85 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_024_DescStat_1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_331_NormalityTests_2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Three P_186_TolInt fields exist: _1b, _2 and 1d, declared in that order.
    ''' </summary>
    Friend WithEvents P_186_TolInt_1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_005_ANOVA1W_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator117 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_150_KapMeier_5b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem75 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_Nonparametrics_MWU As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_012_TTest2_2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_316_TTest2NI2 and P_414_TTest2NI_2 share the text after their numbers. Further down,
    ''' P_316_TTest2NI and P_414_TTest2NI share it exactly and differ only in the number, so a
    ''' search on "TTest2NI" finds four fields belonging to two numbers.
    ''' </summary>
    Friend WithEvents P_316_TTest2NI2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_414_TTest2NI_2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_317_TTestEQ2 has one twin, P_317_TTestEQ. The crossover items P_415 to P_417 each have a
    ''' _2 copy here and a plain copy further down.
    ''' </summary>
    Friend WithEvents P_317_TTestEQ2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator141 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_415_CrossOverNI_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_416_CrossOverSup_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_417_CrossOverEq_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Nonparametrics_McNemar As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_339_McNemar_2 has one twin, P_339_McNemar.
    ''' </summary>
    Friend WithEvents P_339_McNemar_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_164_CrossTabs1d As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Four fields start with P_305_: CochransQ_3, CochransQ_1, CochransQ1g and CochQ1d, the last
    ''' abbreviated.
    ''' </summary>
    Friend WithEvents P_305_CochransQ_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator37 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_Nonparametrics_Rand As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The fields declared after Menu_Analysis_Nonparametrics_Rand end in 123, 12 or 122, for
    ''' example P_051_1STTest123, P_177_CFGen12 and P_306_MicMen122. These endings are part of each
    ''' name and do not follow the _1, _2 copy numbering used elsewhere, so go by the P_ number to
    ''' find their twins.
    ''' </summary>
    Friend WithEvents P_051_1STTest123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_021_PrdTTest123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_012_2STtest123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator126 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_153_LinReg123 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator123 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_177_CFGen12 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_306_MicMen122 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator124 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_155_Hotel1s123 and P_154_Hotel2123 are the only fields with the numbers 155 and 154.
    ''' </summary>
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
    ''' <summary>
    ''' Four fields start with P_051_: TTest23, 1STTest123, TTest1_2 and TTest1_1. P_021 also has
    ''' four: PrdTTest123, PairTest23, TTestPaired_2 and TTestPaired_1, which use three unrelated
    ''' spellings.
    ''' </summary>
    Friend WithEvents P_051_TTest23 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_021_PairTest23 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Nonparametrics_Spearman As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_374_Corr1g As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_056_CorrMat_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_153_LinReg_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator127 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_Nonparametrics_Wilcoxon As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_411 to P_413 have _2 copies here and plain twins further down. The paired items P_313,
    ''' P_410 and P_312 have twins spelled PairedTNI, PairedTSup and PairedTEq, so a search on
    ''' "TTestPaired" finds only their _2 copies and the two P_021 fields.
    ''' </summary>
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
    ''' <summary>
    ''' Each of the items from P_361_LP to P_380_Transship in this block is declared once, and so is
    ''' P_084_LinProg, which has its own number.
    ''' </summary>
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
    ''' <summary>
    ''' P_057_Prop1, P_418 to P_420, P_332_Prop2 and P_335 to P_338 are each declared once.
    ''' P_337_Prop2TwoSided is declared after P_338 here.
    ''' </summary>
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
    ''' <summary>
    ''' P_349_CpropSup has a lower-case p, while P_350_CPropEQ and P_351_CPropNI use a capital.
    ''' Visual Basic ignores case in identifiers, so the casing matters only to text searches and to
    ''' code that compares the items' Name strings at run time, where a case-sensitive comparison
    ''' treats Cprop and CProp as different.
    ''' </summary>
    Friend WithEvents P_349_CpropSup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_350_CPropEQ As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator55 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_Proportions_Mult As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_164_CrossTab_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_166_FreqTables_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem34 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_305_CochransQ_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_003_LogLin_2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_070 has four fields: MHTest_1, MHTest1b, MHTest_2 and ManHan1b, the last spelled
    ''' differently.
    ''' </summary>
    Friend WithEvents P_070_MHTest_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_QC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_321_XbarRChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_322_XbarSChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_323_XbarChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator58 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_324_RChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_325_sChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator59 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_326_CUSUMChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_328_EWMAChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_327_MoveAveChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator60 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_329_IndMoveRangeChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_187_LevJenChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator61 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_352_PChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_353_NPChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_354_CChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_355_UChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator62 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_334_RunsAnalysis_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_330_Capability2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_333_LagPlot_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_063_ParetoCharts2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_085_RRStudy is declared once, as are P_375_AccSamp1a and P_376_AccptSamOCC1a just below.
    ''' </summary>
    Friend WithEvents P_085_RRStudy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_186_TolInt_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator98 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_375_AccSamp1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_376_AccptSamOCC1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator99 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_RefIntervals As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_399_RefInt1a is declared once.
    ''' </summary>
    Friend WithEvents P_399_RefInt1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_356_RefIntOneX1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator108 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_396_PassBabMedReg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator104 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_186_TolInt1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Regression As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Regression_Linear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_153_LinReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_302_BoxCoxLReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_396_PasBabReg21 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Regression_Multiple As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_157_MultReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_382_BasMultReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator75 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_098_PrinCompR1 and P_097_RidR1 are declared once each. P_263_NonDetReg1 is one of the
    ''' three P_263 fields.
    ''' </summary>
    Friend WithEvents P_098_PrinCompR1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_263_NonDetReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_028_RSReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_097_RidR1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_158_RobReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator76 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_373_MultRegApp1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_286_MultRegSC1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator154 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_430_ANCOVA2G_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_429_ANCOVA1W_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_427_GLMFF2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator71 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_156_MR20131 and P_161_LogReg20091 are the only fields with the numbers 156 and 161. The
    ''' digits after their words are part of the names.
    ''' </summary>
    Friend WithEvents P_156_MR20131 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Regression_Logistic As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_390_LogReg1 has one twin, P_390_LogReg_2. P_381_ConLogReg1's twin is P_381_CLR0, and
    ''' P_046_Discrim1's is P_046_Discrim_3.
    ''' </summary>
    Friend WithEvents P_390_LogReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_381_ConLogReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator74 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_046_Discrim1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_083_Probit1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator70 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_161_LogReg20091 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Regression_Cox As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Five fields start with P_162_: CoxReg1a, CoxReg1, CoxReg_3, CoxReg1d and CoxReg_2. P_103 has
    ''' four, split between the WeiReg and WeibullReg spellings.
    ''' </summary>
    Friend WithEvents P_162_CoxReg1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_103_WeiReg1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator79 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_421_CoxRegNI, P_422_CoxRegSup and P_423_CoxRegEq have four fields each: _2, _3 and _4
    ''' declared in the regression and reliability blocks, and a plain copy declared after
    ''' Menu_Analysis_Survival. Each copy needs its own edit.
    ''' </summary>
    Friend WithEvents P_421_CoxRegNI_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_422_CoxRegSup_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_423_CoxRegEq_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator138 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Five fields start with P_083_Probit, with the suffixes 1a, 1b, 1c, 1e and _1.
    ''' </summary>
    Friend WithEvents P_083_Probit1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator72 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_Regression_Count As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_160_PoiReg1 has one twin, P_160_PoiReg_2. P_383_NegBinReg1's twin is P_383_NegBinReg0, and
    ''' P_384_GeoReg1's is P_384_GeoReg0. P_389_ZIPoiReg1 and P_386_ZINBReg1 are single.
    ''' </summary>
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
    Friend WithEvents P_421_CoxRegNI_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_422_CoxRegSup_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_423_CoxRegEq_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator78 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_083_Probit1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Regression_Subset As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_054_APReg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_061_SWReg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_159_SubSel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_058_VarSel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem32 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' The fields declared after Menu_Analysis_Regression_Subset end in 0, _2 or _3, for example
    ''' P_381_CLR0, P_162_CoxReg_3 and P_390_LogReg_2. Each is a separate copy of an item declared
    ''' elsewhere in this list.
    ''' </summary>
    Friend WithEvents P_381_CLR0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_162_CoxReg_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_046_Discrim_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_384_GeoReg0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_390_LogReg_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_383_NegBinReg0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_160_PoiReg_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Regression_TimeSeries As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_286_MultRegSC1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_318_HarmReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator96 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_385_TSLS1b is the only P_385 field.
    ''' </summary>
    Friend WithEvents P_385_TSLS1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Reliability As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_147_CumInc1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_150_KapMeier1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_151_LifeTable1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator88 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_162_CoxReg1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_103_WeibullReg1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator140 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_421_CoxRegNI_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_422_CoxRegSup_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_423_CoxRegEq_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator89 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_101_BetaFit1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_102_WeibullFit1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_100_GammaFit1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator90 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_070_MHTest1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_083_Probit1e As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator91 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TolIntAltItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator128 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_426_ClustRates_5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_139_SurvParmConvTool1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_184_TimeCalc1b As System.Windows.Forms.ToolStripMenuItem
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
    ''' <summary>
    ''' P_101_BetaFit, P_102_WeibullFit and P_100_GammaFit here are the plain copies in the
    ''' three-field groups noted above.
    ''' </summary>
    Friend WithEvents P_101_BetaFit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_102_WeibullFit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_100_GammaFit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem37 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_070_MHTest_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_083_Probit_1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' MenuSpacer is a ToolStripSeparator like the others, named without any number.
    ''' </summary>
    Friend WithEvents MenuSpacer As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToleranceIntervalMenuItem3 As System.Windows.Forms.ToolStripMenuItem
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
    ''' <summary>
    ''' P_016_TTest2MSD is declared once. P_400_TTest2GS_1, declared below it, is the only P_400
    ''' field despite its _1.
    ''' </summary>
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
    ''' <summary>
    ''' P_145_CrossOver is declared once. Its number differs from P_415 to P_417, whose names also
    ''' start with CrossOver after the number.
    ''' </summary>
    Friend WithEvents P_145_CrossOver As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem90 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_415_CrossOverNI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_416_CrossOverSup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_417_CrossOverEq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator36 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' The items that Menu_Analysis_TTest_Multivariate shows depend on its DropDownItems, not on
    ''' the fields declared near it here.
    ''' </summary>
    Friend WithEvents Menu_Analysis_TTest_Multivariate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator137 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MethodComparisonToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_307_BlandAltman82 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem20 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_TwoWayTables As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_164_CrossTabs1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator93 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_305_CochQ1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_003_LogLin1e As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_070_ManHan1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem79 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_FindProc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem26 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Three fields start with P_282_ClustHeapMap: one with no suffix, _2 and _3. Their names say
    ''' HeapMap, while the submenu declared nearby is Menu_Graphics_HeatMaps, so a search for
    ''' "HeatMap" finds the submenu but none of the three items.
    ''' </summary>
    Friend WithEvents P_282_ClustHeapMap As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Dendrograms As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_006_HCluster_2 is the twin of P_006_HCluster_1.
    ''' </summary>
    Friend WithEvents P_006_HCluster_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_282_ClustHeapMap_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_HeatMaps As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_282_ClustHeapMap_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem96 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_092_3DSurfacePlot_3 is the fourth P_092 field.
    ''' </summary>
    Friend WithEvents P_092_3DSurfacePlot_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator

    ''' <summary>
    ''' Arrays declared without bounds start as Nothing. Reading an element, Length or a For Each
    ''' loop over one throws NullReferenceException until it is ReDim'd or assigned. UBound on
    ''' Nothing throws too, so test IsNothing first where the array may not be filled yet.
    ''' </summary>
    Private _fileNames() As String
    ''' <summary>
    ''' _procCount, _procCountTotal and _procCountSelected are three independent Integers that start
    ''' at 0, and nothing in their declarations keeps Selected at or below Total. Visual Basic
    ''' checks Integer arithmetic for overflow unless the project turns that check off, so adding 1
    ''' to 2,147,483,647 throws OverflowException instead of wrapping to a negative number.
    ''' </summary>
    Private _procCount As Integer
    Private _procCountTotal As Integer
    Private _procCountSelected As Integer
    ''' <summary>
    ''' ControlDefs is Friend, so any code in the assembly can assign a whole new array to it. A
    ''' variable that took the old array keeps pointing at it, so a reader that cached the reference
    ''' sees the old contents after such a swap.
    ''' </summary>
    Friend ControlDefs() As Reporting.ReportTypes.CellRecord
    ''' <summary>
    ''' _sheetRows, _sheetColumns and _sheetCells are stored separately, and _sheetCells is not
    ''' computed from the other two. If it is meant to equal rows times columns, 10 rows and 4
    ''' columns give 40, and it has to be reassigned whenever either changes or it keeps the old
    ''' product.
    ''' </summary>
    Private _sheetRows As Integer
    Private _sheetColumns As Integer
    Private _sheetCells As Integer
    ''' <summary>
    ''' ProcIdNum and NumFields are Public, so any code holding the form can write them. Both read 0
    ''' until assigned, and 0 is also an ordinary Integer value, so these declarations give no way
    ''' to tell "not set" from a real 0.
    ''' </summary>
    Public ProcIdNum As Integer
    ''' <summary>
    ''' NumFields and _visibleFieldCount, declared near the end, are separate counts. Setting one
    ''' does not change the other.
    ''' </summary>
    Public NumFields As Integer
    ''' <summary>
    ''' _intG, _intH, _intI and _intJ are Private Integers, and _flagF, _flagG and _flagH are
    ''' Private Booleans. Only PanelFrm's own code reads or writes them, and each starts at 0 or
    ''' False.
    ''' </summary>
    Private _intG As Integer
    Private _intH As Integer
    ''' <summary>
    ''' _lastUpdateTicks is a Long and reads 0 until set. A Long holds up to
    ''' 9,223,372,036,854,775,807, far beyond Integer's 2,147,483,647, so a large tick count copied
    ''' into an Integer variable would overflow.
    ''' </summary>
    Private _lastUpdateTicks As Long
    ''' <summary>
    ''' PrevTab and CurrentTab both start at 0, so they compare equal and name index 0 until one of
    ''' them is assigned.
    ''' </summary>
    Public PrevTab As Integer
    ''' <summary>
    ''' CurrentTab, ActiveTabIndex, _activeIndex and _spacerTabIndex are separate Integers.
    ''' Assigning one updates none of the others, so code that treats them as naming the same tab
    ''' has to set each.
    ''' </summary>
    Public CurrentTab As Integer
    Private _guideSession As Reporting.ReportTypes.GuideSession
    Public ITabCaption As String
    ''' <summary>
    ''' The control arrays from here on are plain fields, not WithEvents, so no Handles clause can
    ''' attach to their elements. Every event on an element has to be wired with AddHandler when
    ''' that element is created, and unhooked with RemoveHandler if the element is later replaced.
    ''' </summary>
    Public Checkbox1() As RENLEVO1.CheckBoxNC
    ''' <summary>
    ''' Each array element is a separate control object. The same object can be stored in two
    ''' arrays, and then a change made through either index shows through both.
    ''' </summary>
    Public RadioButton1() As RENLEVO1.RadioButtonNC
    ''' <summary>
    ''' PanelBlue1 elements are declared as PanelNC. The word Blue in the name names no type; the
    ''' declared type is what counts.
    ''' </summary>
    Public PanelBlue1() As RENLEVO1.PanelNC
    ''' <summary>
    ''' Visual Basic identifiers ignore case, so Combobox1 and ComboBox1 name the same field, and a
    ''' second declaration that differs only in case does not compile. The mixed casing here
    ''' (Combobox1, Listbox1 and Textbox1 against ComboBoxBase, ListBoxBase and TextBoxBase)
    ''' distinguishes nothing.
    ''' </summary>
    Public Combobox1() As RENLEVO1.ComboBoxNC
    Public Label1() As RENLEVO1.LabelNC
    Public Listbox1() As RENLEVO1.ListBoxNC
    ''' <summary>
    ''' CheckedListbox1 holds System.Windows.Forms.CheckedListBox controls, the same System type as
    ''' CheckedListBoxBase. Their checked entries come from CheckedItems or CheckedIndices.
    ''' SelectedItems reflects selection, which is a separate state.
    ''' </summary>
    Public CheckedListbox1() As System.Windows.Forms.CheckedListBox
    ''' <summary>
    ''' Picturebox1 and PictureBoxBase share the RENLEVO1.PictureBoxNC type but are separate
    ''' objects. PictureBoxBase is not element 0 of the array unless it is stored there.
    ''' </summary>
    Public Picturebox1() As RENLEVO1.PictureBoxNC
    ''' <summary>
    ''' ReDim without Preserve, or assigning a new array, drops the references the array held.
    ''' Controls already added to a Controls collection stay on screen, keep their handlers and are
    ''' not disposed until they are removed from that collection. ReDim Preserve keeps the existing
    ''' elements but can change only the last dimension.
    ''' </summary>
    Public TabPage1() As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Visual Basic does not allow WithEvents on an array type. ReDim Textbox1(n) creates n + 1
    ''' slots that are all Nothing, and each slot needs a New TextBoxNC before use.
    ''' </summary>
    Public Textbox1() As RENLEVO1.TextBoxNC
    ''' <summary>
    ''' Spreadsheet elements are FarPoint.Win.Spread.FpSpread objects, the only FarPoint type
    ''' declared in this class. SpreadsheetPanel elements are RENLEVO1.PanelBlueBorder, a type used
    ''' by no other field here.
    ''' </summary>
    Public Spreadsheet() As FarPoint.Win.Spread.FpSpread
    Public SpreadsheetPanel() As RENLEVO1.PanelBlueBorder
    ''' <summary>
    ''' DateTime1 elements are DateTimePicker controls. Their Value is a DateTime structure and is
    ''' never Nothing. Setting Value outside MinDate to MaxDate throws ArgumentOutOfRangeException,
    ''' so a date before MinDate fails instead of being clamped.
    ''' </summary>
    Public DateTime1() As System.Windows.Forms.DateTimePicker
    ''' <summary>
    ''' Button1 to Button4 are four arrays of the same ButtonNC type, each with its own length. A
    ''' button stored in one is in the others only if the same reference is assigned to both.
    ''' </summary>
    Public Button1() As RENLEVO1.ButtonNC
    Public Button2() As RENLEVO1.ButtonNC
    Public Button3() As RENLEVO1.ButtonNC
    Public Button4() As RENLEVO1.ButtonNC
    ''' <summary>
    ''' _activeTabButton starts as Nothing. Pointing it at an element of TabButton1 shares that
    ''' object rather than copying it, so a property change through either is the same change. If
    ''' that element is later replaced in the array, _activeTabButton still holds the old control.
    ''' </summary>
    Private _activeTabButton As RENLEVO1.ButtonNC
    ''' <summary>
    ''' TabButtonPanel1, TabButton1 and the three TabSpacer arrays are separate arrays. Nothing in
    ''' their declarations ties their lengths or indexes together, and the same holds for
    ''' Spreadsheet and SpreadsheetPanel. Any code that treats index i as one tab or one sheet has
    ''' to resize and fill all of the arrays involved together.
    ''' </summary>
    Public TabButtonPanel1() As RENLEVO1.PanelCurvedNC
    Public TabButton1() As RENLEVO1.ButtonNC
    Public TabSpacerSilver1() As RENLEVO1.PanelNC
    Public TabSpacerSilverInside1() As RENLEVO1.PanelNC
    Public TabSpacerWhite1() As RENLEVO1.PanelNC
    ''' <summary>
    ''' _isLayoutDirty and _isLayingOut are independent Booleans, both False at start, and changing
    ''' one leaves the other as it was.
    ''' </summary>
    Private _isLayoutDirty As Boolean
    ''' <summary>
    ''' LayoutPanel1 and LayoutPanel2 share the PanelNC type, but HeadingPanel1 and HeadingPanel2 do
    ''' not: one is declared as HeadingUnderline and the other as HeadingLine. A single loop or cast
    ''' cannot treat both heading arrays as one type.
    ''' </summary>
    Public LayoutPanel1() As RENLEVO1.PanelNC
    Public LayoutPanel2() As RENLEVO1.PanelNC
    Public HeadingPanel1() As RENLEVO1.HeadingUnderline
    Public HeadingPanel2() As RENLEVO1.HeadingLine
    ''' <summary>
    ''' NumTabs is a count kept apart from the tab arrays. ReDim TabButton1(3) makes four elements,
    ''' 0 to 3, with UBound 3 and Length 4. If NumTabs holds a count such as 4, a loop over the tabs
    ''' runs 0 To NumTabs - 1, not 0 To NumTabs.
    ''' </summary>
    Public NumTabs As Integer
    ''' <summary>
    ''' ActiveTabIndex starts at 0, which is also the index of a first tab, and its declaration sets
    ''' no separate value meaning that no tab is active.
    ''' </summary>
    Public ActiveTabIndex As Integer
    ''' <summary>
    ''' These String fields start as Nothing, not as a zero-length string. The Visual Basic =
    ''' operator treats Nothing and "" as equal, but calling Length, Trim or another member on
    ''' Nothing throws. String.IsNullOrEmpty covers both cases. The same applies to ITabCaption and
    ''' to the elements of _tabCaptions.
    ''' </summary>
    Public tfilename As String
    Public tdesc As String
    Public TempID As String
    ''' <summary>
    ''' MnuWindow holds references, not copies. If an element is set to one of the Menu_Window_
    ''' fields, changing Text or Visible through the array changes that same menu item. Its
    ''' Handles-clause handlers keep firing, because the WithEvents field still refers to it.
    ''' </summary>
    Public MnuWindow() As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' ProcMenuItems is Friend, so code anywhere in the assembly can read or replace it. Storing
    ''' the P_ fields in it does not take those items out of their menus, because a ToolStripItem
    ''' changes owner only when it is added to another collection.
    ''' </summary>
    Friend ProcMenuItems() As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' StopFlag is Public and starts False. Any code holding the form can set or clear it, and
    ''' nothing in its declaration resets it after use.
    ''' </summary>
    Public StopFlag As Boolean
    ''' <summary>
    ''' UseDpiScaling, AdvancedMode and IsReady are Friend Booleans, False until assigned. Code
    ''' anywhere in the assembly can change them, not only PanelFrm.
    ''' </summary>
    Friend UseDpiScaling As Boolean
    Friend AdvancedMode As Boolean
    Friend IsReady As Boolean
    ''' <summary>
    ''' _isRunning is Private and separate from Btn_Run, Btn_Abort and the Run menu items. Setting
    ''' it enables or disables none of them by itself.
    ''' </summary>
    Private _isRunning As Boolean
    Private _intI As Integer
    Private _intJ As Integer
    Private _flagF As Boolean
    Private _flagG As Boolean
    Private _flagH As Boolean
    ''' <summary>
    ''' A Private Const is substituted as its value at each use inside this class and is visible
    ''' nowhere else. Changing it affects only this class.
    ''' </summary>
    Private Const MaxTabHeight As Integer = 304
    ''' <summary>
    ''' This FormWindowState field starts at 0, which is FormWindowState.Normal, so it reads as
    ''' Normal until assigned. It is Friend, so any code in the assembly can change it.
    ''' </summary>
    Friend _windowState As System.Windows.Forms.FormWindowState
    ''' <summary>
    ''' _tabSeparator is Private and starts as Nothing. It is a single PanelNC, not an element of
    ''' the TabSpacer arrays.
    ''' </summary>
    Private _tabSeparator As RENLEVO1.PanelNC
    ''' <summary>
    ''' When a Boolean such as _isLayingOut is set True before some work and False after it, an
    ''' exception escaping in between leaves it True. Clearing it in a Finally block keeps the flag
    ''' from sticking.
    ''' </summary>
    Private _isLayingOut As Boolean
    ''' <summary>
    ''' Model is Friend, so any code in the same assembly can assign it, not only PanelFrm.
    ''' </summary>
    Friend Model As Reporting.ButtonMetrics.ButtonWidthCalculator
    ''' <summary>
    ''' All three indexes start at 0, the same value as the first position. These declarations set
    ''' no separate value for none.
    ''' </summary>
    Private _activeIndex As Integer
    Private _focusedIndex As Integer
    Private _clickedIndex As Integer
    ''' <summary>
    ''' SuppressUpdates is Friend and starts False. Setting it True does nothing by itself; it has
    ''' an effect only where code reads it.
    ''' </summary>
    Friend SuppressUpdates As Boolean
    ''' <summary>
    ''' Shadows hides the inherited Control.Layout event behind this field whenever Layout is named
    ''' through a PanelFrm reference, so such code reads this RecordState, not the event. Code
    ''' holding the form as a Form or Control, and handlers written as Handles MyBase.Layout, still
    ''' reach the base event. Renaming the field ends the hiding and changes what Layout means
    ''' inside this class.
    ''' </summary>
    Friend Shadows Layout As Reporting.ButtonMetrics.RecordState
    ''' <summary>
    ''' The count is held apart from _visibleFieldIndexes. Changing the array without the count, or
    ''' the count without the array, lets the two disagree. The array's length cannot stand in for
    ''' the count after that.
    ''' </summary>
    Private _visibleFieldCount As Integer
    Private _visibleFieldIndexes() As Integer
    ''' <summary>
    ''' _sortedOrder is an Integer array. Array.Sort on it sorts in place, so every variable that
    ''' refers to the same array sees the new order, while sorting a copy made with Clone leaves
    ''' this one unchanged.
    ''' </summary>
    Private _sortedOrder() As Integer
    ''' <summary>
    ''' _spacerTabIndex starts at 0, the same value as a first tab index.
    ''' </summary>
    Private _spacerTabIndex As Integer
    ''' <summary>
    ''' ReDim _tabCaptions(n) yields n + 1 captions indexed from 0, each Nothing. ReDim Preserve
    ''' keeps the existing captions and sets only the new slots to Nothing.
    ''' </summary>
    Private _tabCaptions() As String

End Class
End Namespace
