Imports System.ComponentModel
Imports Microsoft.Win32
Imports IO = System.IO
Imports RENLEVO1

Namespace FENBEFEN
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public NotInheritable Class PassForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer

    ''' <summary>
    ''' Every control field here is Friend WithEvents. Friend lets any code in the assembly read or
    ''' replace the field. WithEvents means that assigning a new object moves all Handles-clause
    ''' handlers from the old object to the new one, and assigning Nothing detaches them.
    ''' </summary>
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    ''' <summary>
    ''' Each field whose name starts with Menu_View_ (ToolBar, List, Tiles, Icons, Expand, Collapse)
    ''' is declared apart from this one. The order of field declarations has no effect on the order
    ''' of a drop-down. A ToolStripItemCollection shows items in the order they were added to it, so
    ''' moving a declaration changes nothing on screen.
    ''' </summary>
    Friend WithEvents Menu_View As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Fields named Menu_Window_ are spread out. Last1 to Last6, Favorites and Recent come here,
    ''' Separator comes after Menu_Test, and Separator2, OutputSaved1 to OutputSaved5 and PASSHome
    ''' come after the Help items. Searching for the prefix finds all of them; reading down the list
    ''' does not.
    ''' </summary>
    Friend WithEvents Menu_Window As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A ToolStripSeparator is a ToolStripItem but not a ToolStripMenuItem. A loop over
    ''' DropDownItems that converts every entry to ToolStripMenuItem with DirectCast or CType throws
    ''' InvalidCastException when it reaches a separator. TryCast returns Nothing for it instead,
    ''' and a TypeOf test lets the loop step over it.
    ''' </summary>
    Friend WithEvents ToolStripSeparator51 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Separator suffixes are not contiguous and do not follow declaration order: 51 and 54 here,
    ''' 50 a little further down, and 66 after the tree controls. They cannot be used to work out
    ''' where a separator sits in a menu.
    ''' </summary>
    Friend WithEvents ToolStripSeparator54 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Last1 to Last6 are six independent fields. A property set on one leaves the other five
    ''' unchanged.
    ''' </summary>
    Friend WithEvents Menu_Window_Last1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Last2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Last3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Last4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Last5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Last6 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Menu_Window_Favorites and the CatFavorites button further down are separate objects with
    ''' separate Click events. One Sub serves both only if its Handles clause names both, as in
    ''' Handles Menu_Window_Favorites.Click, CatFavorites.Click. The same holds for
    ''' Menu_Window_Recent and CatRecent.
    ''' </summary>
    Friend WithEvents Menu_Window_Favorites As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A click on a child of a drop-down raises Click on that child, not on the parent item. The
    ''' parent raises DropDownItemClicked once for each child click, with the child in
    ''' e.ClickedItem, so one handler on the parent can serve all its children.
    ''' </summary>
    Friend WithEvents Menu_Window_Recent As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' ToolbarPanel, Btn_ShowHideToolbar and Menu_View_ToolBar are three separate fields, and no
    ''' declaration links them. Whatever one of them shows about another has to be set by code each
    ''' time the state changes.
    ''' </summary>
    Friend WithEvents ToolbarPanel As RENLEVO1.PanelNC
    ''' <summary>
    ''' Names with the Btn_ prefix and names ending in Button share the RENLEVO1.ButtonOrange type.
    ''' The prefix is only a naming habit, not a marker of type, so a search for the buttons needs
    ''' both patterns.
    ''' </summary>
    Friend WithEvents Btn_Spreadsheet As RENLEVO1.ButtonOrange
    Friend WithEvents OutputWindowButton As RENLEVO1.ButtonOrange
    Friend WithEvents SpacerTop As RENLEVO1.PanelNC
    ''' <summary>
    ''' Inside this form the bare name Panel1 binds to this PanelNC field, not to the first half of
    ''' SplitContainer1. The halves of the split container must be written in full as
    ''' SplitContainer1.Panel1 and SplitContainer1.Panel2. The same clash applies to the Panel2
    ''' field.
    ''' </summary>
    Friend WithEvents Panel1 As RENLEVO1.PanelNC
    Friend WithEvents OutputCollectionButton As RENLEVO1.ButtonOrange
    ''' <summary>
    ''' A ContextMenuStrip appears only when it is assigned to a control's ContextMenuStrip property
    ''' or opened with Show, and declaring it does neither. LoadSelectedToolStripMenuItem and
    ''' AddToFavoritesToolStripMenuItem follow it in declaration order, but that order alone does
    ''' not put them in its Items.
    ''' </summary>
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents LoadSelectedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddToFavoritesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel21 As RENLEVO1.PanelNC
    ''' <summary>
    ''' The Label fields are declared out of numeric order (59, 56, 55, 52, and later 53, 50, 49),
    ''' and their numbers skip many values. Neither the suffix nor the position in this list shows
    ''' where a label is on screen; find a label by its exact name.
    ''' </summary>
    Friend WithEvents Label59 As RENLEVO1.LabelNC
    Friend WithEvents Label56 As RENLEVO1.LabelNC
    Friend WithEvents Label55 As RENLEVO1.LabelNC
    Friend WithEvents Label52 As RENLEVO1.LabelNC
    Friend WithEvents Label48 As RENLEVO1.LabelNC
    Friend WithEvents Label46 As RENLEVO1.LabelNC
    Friend WithEvents Label44 As RENLEVO1.LabelNC
    Friend WithEvents Label43 As RENLEVO1.LabelNC
    Friend WithEvents Label42 As RENLEVO1.LabelNC
    Friend WithEvents Label40 As RENLEVO1.LabelNC
    Friend WithEvents Label37 As RENLEVO1.LabelNC
    Friend WithEvents Label36 As RENLEVO1.LabelNC
    Friend WithEvents Label35 As RENLEVO1.LabelNC
    Friend WithEvents Label33 As RENLEVO1.LabelNC
    Friend WithEvents Label31 As RENLEVO1.LabelNC
    Friend WithEvents Label53 As RENLEVO1.LabelNC
    Friend WithEvents Label50 As RENLEVO1.LabelNC
    Friend WithEvents Label49 As RENLEVO1.LabelNC
    Friend WithEvents Label45 As RENLEVO1.LabelNC
    Friend WithEvents Label41 As RENLEVO1.LabelNC
    Friend WithEvents Label38 As RENLEVO1.LabelNC
    Friend WithEvents Label51 As RENLEVO1.LabelNC
    Friend WithEvents Label47 As RENLEVO1.LabelNC
    Friend WithEvents Label39 As RENLEVO1.LabelNC
    Friend WithEvents Label34 As RENLEVO1.LabelNC
    Friend WithEvents Label2 As RENLEVO1.LabelNC
    Friend WithEvents Label54 As RENLEVO1.LabelNC
    ''' <summary>
    ''' LabelPath and the _currentPath string further down have no link between them. Assigning
    ''' _currentPath does not change the label's text, and changing the label's text does not change
    ''' the string. Code that updates one must update the other.
    ''' </summary>
    Friend WithEvents LabelPath As RENLEVO1.LabelNC
    ''' <summary>
    ''' A ToolStripMenuItem has CheckOnClick set to False by default. Clicking this item therefore
    ''' leaves Checked unchanged unless CheckOnClick is turned on or a handler sets Checked itself.
    ''' </summary>
    Friend WithEvents Menu_View_ToolBar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator50 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ProcedureDescriptionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PanelMenuStrip As RENLEVO1.PanelNC
    ''' <summary>
    ''' WithEvents cannot be applied to an array, so no Handles clause can ever bind to these
    ''' elements. Any event wiring for them has to be done with AddHandler and removed with
    ''' RemoveHandler. The array is Nothing until code allocates it, and because it is Public, any
    ''' code holding the form can replace or resize it, which leaves older references pointing at
    ''' the old array.
    ''' </summary>
    Public MnuWindow() As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A ToolStripItemCollection can be indexed by position or by an item's Name string. The string
    ''' indexer returns Nothing when no item has that Name, so a lookup by name in this strip or in
    ''' ContextMenuStrip1 needs a Nothing check before use.
    ''' </summary>
    Friend WithEvents ContextMenuStripLeftButtons As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Label7 As RENLEVO1.LabelNC
    ''' <summary>
    ''' The _searchText field at the end of the class is a separate String. Typing into this box
    ''' does not update it; code has to copy the text across, and until it does, _searchText stays
    ''' Nothing.
    ''' </summary>
    Friend WithEvents ComboBoxSearch As RENLEVO1.ComboBoxNC
    ''' <summary>
    ''' _isSearching is a plain Boolean with no tie to this button. Setting it raises no event and
    ''' does not enable or disable the button; any such link has to be made by code that sets both.
    ''' </summary>
    Friend WithEvents SubmitSearchButton As RENLEVO1.ButtonOrange
    ''' <summary>
    ''' A FlowLayoutPanel places its children in the order of its Controls collection, so the order
    ''' in which controls are added decides their on-screen order.
    ''' </summary>
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    ''' <summary>
    ''' ProcButtonLargeBase, ProcButtonMediumBase and ProcButtonListBase are single controls.
    ''' Assigning one of these fields to another variable shares the same object rather than copying
    ''' it, so further buttons in their style need new instances with each property set.
    ''' </summary>
    Friend WithEvents ProcButtonLargeBase As RENLEVO1.ButtonOrange
    Friend WithEvents Panel14 As RENLEVO1.PanelNC
    Friend WithEvents PanelGrayBack As RENLEVO1.PanelNC
    Friend WithEvents PanelTitle As RENLEVO1.PanelCurvedNC
    Friend WithEvents PanelProcsBack As RENLEVO1.PanelNC
    Friend WithEvents Panel2 As RENLEVO1.PanelNC
    Friend WithEvents ProcButtonMediumBase As RENLEVO1.ButtonOrange
    Friend WithEvents Panel19 As RENLEVO1.PanelNC
    Friend WithEvents Panel12 As RENLEVO1.PanelNC
    Friend WithEvents Panel17 As RENLEVO1.PanelNC
    Friend WithEvents Panel20 As RENLEVO1.PanelNC
    ''' <summary>
    ''' A control can have only one parent. Adding a control that is already inside one panel to
    ''' another panel's Controls removes it from the first, which matters for any button moved
    ''' between the panels declared here.
    ''' </summary>
    Friend WithEvents PanelProcButtons As RENLEVO1.PanelNC
    ''' <summary>
    ''' Menu_View_List, Menu_View_Tiles and Menu_View_Icons, and ListButton, TilesButton and
    ''' IconsButton further down, are six separate objects. ToolStripMenuItem has no built-in radio
    ''' grouping. If only one of the three items is to show as checked, code has to clear the other
    ''' two.
    ''' </summary>
    Friend WithEvents Menu_View_List As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_View_Tiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_View_Icons As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel7 As RENLEVO1.PanelNC
    Friend WithEvents PanelDarkLine As RENLEVO1.PanelNC
    ''' <summary>
    ''' SplitContainer exposes its halves as the properties Panel1 and Panel2, which this form's own
    ''' Panel1 and Panel2 fields hide when the names are written without qualification. Setting
    ''' SplitterDistance so that a half is smaller than Panel1MinSize or Panel2MinSize throws an
    ''' exception. A stored splitter position must therefore be checked against the current size
    ''' before it is applied.
    ''' </summary>
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    ''' <summary>
    ''' TreeView.Nodes starts empty. ExpandAll and CollapseAll act on every node in the tree, while
    ''' Expand and Collapse on a single TreeNode act on that node only. SelectedNode is Nothing when
    ''' no node is selected, so a handler that reads it has to test for Nothing first.
    ''' </summary>
    Friend WithEvents TreeView2 As System.Windows.Forms.TreeView
    Friend WithEvents Panel26 As RENLEVO1.PanelNC
    ''' <summary>
    ''' CollapseButton, ExpandButton, Menu_View_Expand and Menu_View_Collapse are four independent
    ''' objects. The Boolean _isExpanded near the end of the class is not read from TreeView2. A
    ''' user who expands nodes by hand leaves it unchanged, so it can disagree with what the tree
    ''' shows.
    ''' </summary>
    Friend WithEvents CollapseButton As RENLEVO1.ButtonOrange
    Friend WithEvents ExpandButton As RENLEVO1.ButtonOrange
    Friend WithEvents ToolStripSeparator66 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_View_Expand As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_View_Collapse As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel28 As RENLEVO1.PanelNC
    Friend WithEvents LabelNC1 As RENLEVO1.LabelNC
    Friend WithEvents ListButton As RENLEVO1.ButtonOrange
    Friend WithEvents TilesButton As RENLEVO1.ButtonOrange
    Friend WithEvents IconsButton As RENLEVO1.ButtonOrange
    ''' <summary>
    ''' ButtonCats, declared with the instance variables, is an Integer array, not an array of these
    ''' category buttons. Nothing in the declarations ties CatFavorites, CatAll or CatRecent to an
    ''' entry in it; any such mapping is held by the code that fills the array.
    ''' </summary>
    Friend WithEvents CatFavorites As RENLEVO1.ButtonOrange
    Friend WithEvents PanelNC2 As RENLEVO1.PanelNC
    Friend WithEvents CatAll As RENLEVO1.ButtonOrange
    Friend WithEvents CatRecent As RENLEVO1.ButtonOrange
    ''' <summary>
    ''' CustomizeFavorites sits among the category buttons but is a separate field. It is not part
    ''' of any array and has no Handles link to them.
    ''' </summary>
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
    Friend WithEvents WebButton As RENLEVO1.ButtonOrange
    ''' <summary>
    ''' OptionsButton and Menu_Home_Options are separate objects. One handler serves both only if it
    ''' names both, as in Handles OptionsButton.Click, Menu_Home_Options.Click; otherwise each needs
    ''' its own Sub.
    ''' </summary>
    Friend WithEvents OptionsButton As RENLEVO1.ButtonOrange
    ''' <summary>
    ''' A StatusStrip is docked to the bottom by default. Its entries live in Items, where the
    ''' Name-string indexer returns Nothing for an unknown name.
    ''' </summary>
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    ''' <summary>
    ''' The number 186 is also used by P_186_TolInt_1b, P_186_TolInt_2, P_186_TolInt1d and
    ''' P_186_TolInt_3, whose names end differently. Grouping items by P_ number alone would place
    ''' this item with the TolInt copies, so here match on the number and the ending together.
    ''' </summary>
    Friend WithEvents P_186_MeansTwoPoissonRatio As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' This is the only field with the 185 prefix. It sits next to P_186_MeansTwoPoissonRatio but
    ''' has no copy under another name.
    ''' </summary>
    Friend WithEvents P_185_MeansTwoPoissonDiff As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Test As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Menu_Window_Separator and Menu_Window_Separator2 are separators despite their Menu_Window_
    ''' prefix. Code that collects Menu_Window_ fields by name and treats them as ToolStripMenuItem
    ''' has to leave these two out.
    ''' </summary>
    Friend WithEvents Menu_Window_Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Home As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Home_Options As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The name says ToolStripMenuItem but the declared type is ToolStripSeparator, as for nearly
    ''' every field named ToolStripMenuItemN here. Of that name pattern, only ToolStripMenuItem3 and
    ''' ToolStripMenuItem92 are real ToolStripMenuItem objects. Check the declared type, not the
    ''' name, before casting.
    ''' </summary>
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Home_Exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_About As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_LicenseKey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Menu_Help_MoreHelp_QuickStart and Menu_Help_MoreHelp_References follow this item and take
    ''' its name as their prefix. The naming adds one segment per level, as
    ''' Menu_Analysis_Regression_Linear does.
    ''' </summary>
    Friend WithEvents Menu_Help_MoreHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_MoreHelp_QuickStart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_MoreHelp_References As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Updates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Citation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Separator2 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Five fields, OutputSaved1 to OutputSaved5, one fewer than the Last slots above. Each is set
    ''' on its own.
    ''' </summary>
    Friend WithEvents Menu_Window_OutputSaved1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_OutputSaved2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_OutputSaved3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_OutputSaved4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_OutputSaved5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_PASSHome As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_ContactUs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' The Tools fields come in two runs. The first runs from Menu_Tools to Menu_Tools_Macros_Play.
    ''' The second runs from Menu_Tools_Data to P_184_TimeCalc_2, after all the Graphics fields. A
    ''' change to the Tools menu may need edits in both places.
    ''' </summary>
    Friend WithEvents Menu_Tools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Tools_Calculators As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_072_ProbCalc has no copy under another suffix, unlike P_139_SurvParmConvTool_1 a few lines
    ''' down.
    ''' </summary>
    Friend WithEvents P_072_ProbCalc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem71 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_138_ChiSquareESCalc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_144_ORPropCalc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_137_SDCalc As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_139 is declared three times. SurvParmConvTool_1 is here, SurvParmConvTool1d follows the
    ''' Menu_Analysis_Regression_TimeSeries items, and SurvParmConvTool_2 is in the run after
    ''' Menu_Analysis_Survival. The 1d copy has no underscore before its digit.
    ''' </summary>
    Friend WithEvents P_139_SurvParmConvTool_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Tools_Macros As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_200_MacroHome As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Tools_Macros_Play As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel_Help As RENLEVO1.PanelNC
    Friend WithEvents Btn_ShowHideToolbar As RENLEVO1.ButtonOrange
    Friend WithEvents Btn_Help As RENLEVO1.ButtonOrange
    Friend WithEvents Btn_HelpVideos As RENLEVO1.ButtonOrange
    Friend WithEvents ToolStripSeparator47 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Unlike almost every other field named ToolStripMenuItemN, this one is a ToolStripMenuItem
    ''' and can own DropDownItems. It is declared just before Menu_Help_Videos_Navigator,
    ''' Menu_Help_Videos_GettingStarted and Menu_Help_Videos_AllVideos, and its generic name says
    ''' nothing about its text.
    ''' </summary>
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Videos_Navigator As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Videos_GettingStarted As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator49 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Help_Videos_AllVideos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_GettingStartedWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_DemoVideo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_FeaturesVideo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Btn_Purchase As RENLEVO1.ButtonOrange
    Friend WithEvents LabelNC3 As RENLEVO1.LabelNC
    Friend WithEvents PanelSearchButton As RENLEVO1.PanelNC
    ''' <summary>
    ''' The Graphics submenus from Menu_Graphics_BarCharts to Menu_Graphics_TimeSeries are declared
    ''' in alphabetical order of name. Menu_Graphics_3DPlots and Menu_Graphics_FindProc come after
    ''' them. Menu_Graphics_Dendrograms and Menu_Graphics_HeatMaps are declared at the very end,
    ''' after Menu_Analysis_FindProc.
    ''' </summary>
    Friend WithEvents Menu_Graphics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_BarCharts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_087_BarChart As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A trailing 2 does not always mark a copy. P_087_BarChart and P_109_BarChart2 carry different
    ''' numbers, as do BoxPlot and BoxPlot2 (074 and 110), DotPlot and DotPlot2 (076 and 112), and
    ''' LinePlot and LinePlot2 (118 and 119). Compare the numbers, not the endings, to find copies.
    ''' </summary>
    Friend WithEvents P_109_BarChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem33 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_309_3DBarChart and P_310_3DBarChart2 each have one copy, P_309_3DBarChart_2 and
    ''' P_310_3DBarChart2_2, declared after Menu_Graphics_3DPlots.
    ''' </summary>
    Friend WithEvents P_309_3DBarChart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_310_3DBarChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator38 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_063_ParetoCharts_3 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_307 is declared four times. BlandAltman7 is here, BlandAltman81 is in the
    ''' Menu_Analysis_Correlation run, BlandAlt1a follows Menu_Analysis_MethodComp, and
    ''' BlandAltman82 follows MethodComparisonToolStripMenuItem.
    ''' </summary>
    Friend WithEvents P_307_BlandAltman7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_BoxPlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_074_BoxPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_110_BoxPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem38 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' A ToolStripItem has only one owner at a time, and adding it to a second menu removes it from
    ''' the first. So an entry that shows in several menus needs one field per menu, as with
    ''' P_116_CombPlot_1 here and P_116_CombPlot_2 to _6 under the density, dot, error bar,
    ''' histogram and percentile plot menus. Each copy is its own object: Text, Enabled, Visible or
    ''' Checked set on one does not reach the others.
    ''' </summary>
    Friend WithEvents P_116_CombPlot_1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_117_CombPlot2_1 has five siblings, _2 to _6, each declared beside a P_116_CombPlot copy. A
    ''' change made to one of these twelve items has to be repeated on the rest.
    ''' </summary>
    Friend WithEvents P_117_CombPlot2_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem40 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Graphics_Circular As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_261 is declared as Circular_2 and Circular_3, back to back here, and as Circular_4 after
    ''' the histogram items. The two adjacent copies are two separate entries, and each needs its
    ''' own edits.
    ''' </summary>
    Friend WithEvents P_261_Circular_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_261_Circular_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem69 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_089 has two copies: PieChart_2 here, after the circular items, and PieChart_1 after the
    ''' percentile plot items. The _1 copy is declared later than the _2.
    ''' </summary>
    Friend WithEvents P_089_PieChart_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Contour As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Here a trailing 2 does mark a copy. P_075_ContourPlot and P_075_ContourPlot2, which is
    ''' declared after the surface plot menu, share the number 075.
    ''' </summary>
    Friend WithEvents P_075_ContourPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem24 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_092 is declared four times. 3DSurfacePlot_1b is here, _2 follows
    ''' Menu_Graphics_SurfacePlots, _1 is with the 3D plot items, and _3 is the last declaration in
    ''' the region, after the heat map items.
    ''' </summary>
    Friend WithEvents P_092_3DSurfacePlot_1b As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_028 is declared four times. RSReg1b is here, RSReg1c follows the surface plot menu,
    ''' RSReg_1 is in the correlation run, and RSReg1 is in the multiple regression run. The last
    ''' two differ only by an underscore.
    ''' </summary>
    Friend WithEvents P_028_RSReg1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_CurveFitting As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_177 is declared three times: CurveFitGen_2 here, CFGen12 in the
    ''' Menu_Analysis_Nonparametrics_Rand run, and CurveFitGen1b after
    ''' Menu_Analysis_Regression_Nonlinear.
    ''' </summary>
    Friend WithEvents P_177_CurveFitGen_2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_306 is declared four times: MicMent2 here, MicMent1 in the correlation run, MicMen122 in
    ''' the Rand run, and MicMent1b in the nonlinear regression run. MicMen122 has a shorter stem,
    ''' so a text search for MicMent misses it.
    ''' </summary>
    Friend WithEvents P_306_MicMent2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator30 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_019 has two copies: ScatPlotMatCF_2 here and ScatPlotMatCF_3 after
    ''' Menu_Graphics_ScatterPlots.
    ''' </summary>
    Friend WithEvents P_019_ScatPlotMatCF_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem27 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_011 has two copies: FunctionPlot_1 here and FunctionPlot_3 after the forest plot items.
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
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_116_CombPlot_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_117_CombPlot2_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator29 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Graphics_ErrorBarCharts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_088_ErrorBarCharts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_111_ErrorBarCharts2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator28 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_391_ErrorBarChartsSum and P_392_ErrorBarCharts2Sum carry different numbers, and neither is
    ''' declared a second time.
    ''' </summary>
    Friend WithEvents P_391_ErrorBarChartsSum As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_392_ErrorBarCharts2Sum As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_387 and P_388 each have a _2 copy here and a _1 copy after Menu_Graphics_ScatterPlots.
    ''' </summary>
    Friend WithEvents P_387_ScatPlotError_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_388_ScatPlotErrorSummary_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator68 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_116_CombPlot_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_117_CombPlot2_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator21 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' This subtree is mirrored item for item by Menu_Graphics_TimeSeries below. Each entry here
    ''' has a counterpart there whose name adds b or 2, for example P_035_AutoCorr_2 and
    ''' P_035_AutoCorr_2b, P_153_LinReg1c and P_153_LinReg1c2, P_159_SubSel2 and P_159_SubSel2b.
    ''' Edits to one subtree do not reach the other.
    ''' </summary>
    Friend WithEvents Menu_Graphics_Forecasting As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Autocorr As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_035 is declared eight times. AutoCorr_2, _3 and _4 are in this Forecasting subtree, with
    ''' their b versions in the TimeSeries subtree. AutoCorr_1 is under Menu_Analysis_Forecasting
    ''' and AutoCorr1b under Menu_Analysis_TimeSeries.
    ''' </summary>
    Friend WithEvents P_035_AutoCorr_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_034 is declared six times. ARIMA_2 and _3 are here and ARIMA_2b and _3b are in the
    ''' TimeSeries subtree. The other two are ARIMA_1 and AIRMA1b, and the last has its letters in a
    ''' different order.
    ''' </summary>
    Friend WithEvents P_034_ARIMA_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_036_AutoARMA_2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_043 is declared eight times: TSARMA_2, _3 and _4 here, their b versions, TSARMA_1, and
    ''' TheoARMA1b.
    ''' </summary>
    Friend WithEvents P_043_TSARMA_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Crosscorr As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_037 is declared six times: CrossCorr_2 and _3 here, _2b and _3b, CrossCorr_1, and
    ''' CrossCorr1b.
    ''' </summary>
    Friend WithEvents P_037_CrossCorr_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Data As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The four items after Menu_Graphics_Forecasting_Data are copies of P_035, P_037, P_042 and
    ''' P_043 with suffix _3 or _4. Each of these numbers also appears in other submenus of this
    ''' subtree.
    ''' </summary>
    Friend WithEvents P_035_AutoCorr_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_037_CrossCorr_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_042_TSSA_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_043_TSARMA_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Decomp As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_038 is declared six times: TSDecomp_3 here, _2 in the Forecast run, their b versions,
    ''' TSDecomp_1, and Decomp1b.
    ''' </summary>
    Friend WithEvents P_038_TSDecomp_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Forecast As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_034_ARIMA_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_036_AutoARMA_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_038_TSDecomp_2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_039, P_040 and P_041 are declared four times each: the _2 copy here, _2b in the TimeSeries
    ''' subtree, _1 under Menu_Analysis_Forecasting, and ExpSmth1b, ExpSmthTrnd1b or
    ''' ExpSmthTrndSeas1b. The TSESH, TSEST and TSESTS stems do not appear in those last three.
    ''' </summary>
    Friend WithEvents P_039_TSESH_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_040_TSEST_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_041_TSESTS_2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_333 is declared five times. LagPlot_2 is here and _2b is in the TimeSeries subtree. _3 is
    ''' in the Graphics QC run, _1 follows the scatter plot menu, and _4 is in the Analysis QC run.
    ''' </summary>
    Friend WithEvents P_333_LagPlot_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_PartialAutocorr As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_035_AutoCorr_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Periodograms As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_042 is declared eight times: TSSA_2, _3 and _4 in this subtree, their b versions, TSSA_1,
    ''' and SpecAnalysis1b.
    ''' </summary>
    Friend WithEvents P_042_TSSA_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Runs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_334_RunsAnalysis_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_SerialCorrelation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_153_LinReg1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem86 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_157 is declared four times: MultReg1c here, MultReg1c2 in the TimeSeries subtree,
    ''' MultReg_2 in the Menu_Analysis_MASSAppraisal run, and MultReg1 in the multiple regression
    ''' run.
    ''' </summary>
    Friend WithEvents P_157_MultReg1c As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_382 is declared four times, as BasMultReg1e, 1e2, 1d and 1. P_286 on the next line
    ''' likewise has MultRegSC1e, 1e2, 1d and 1c.
    ''' </summary>
    Friend WithEvents P_382_BasMultReg1e As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_286_MultRegSC1e As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_158 has three copies: RobReg1c, RobReg1c2 and RobReg1. P_159 also has three: SubSel2,
    ''' SubSel2b and SubSel.
    ''' </summary>
    Friend WithEvents P_158_RobReg1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_159_SubSel2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Forecasting_Spectrum As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_042_TSSA_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_043_TSARMA_4 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' These four end in _2. The matching _1 items for P_178 to P_181 are under
    ''' Menu_Analysis_MetaAnal.
    ''' </summary>
    Friend WithEvents Menu_Graphics_ForestPlots As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' These four _2 items are declared in the order 179, 181, 180, 178. That is the same order as
    ''' the _1 items after Menu_Analysis_MetaAnal, not numeric order.
    ''' </summary>
    Friend WithEvents P_179_MetaCProp_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_181_MetaHazRat_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_180_MetaMeans_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_178_MetaProp_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_011_FunctionPlot_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem39 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Graphics_Histograms As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_078_Histogram, P_176_HistogramComp and P_115_HistogramComp2 carry three different numbers,
    ''' so none is a copy of another.
    ''' </summary>
    Friend WithEvents P_078_Histogram As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_176_HistogramComp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_115_HistogramComp2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem70 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_116_CombPlot_5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_117_CombPlot2_5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem73 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_261_Circular_4 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_330 is declared three times: Capability3 here, Capability1 in the Graphics QC run, and
    ''' Capability2 in the Analysis QC run.
    ''' </summary>
    Friend WithEvents P_330_Capability3 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_150 is declared five times. KapMeier_2 is here, KapMeier_5 and KapMeier_5b are in the
    ''' nonparametric runs, KapMir123 is in the Rand run, and KapMeier_1 is in the survival run.
    ''' KapMir123 has a different stem, so a search for KapMeier misses it.
    ''' </summary>
    Friend WithEvents P_150_KapMeier_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_LinePlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_118_LinePlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_119_LinePlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator41 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_314_3DLineChart and P_315_3DLineChart2 carry different numbers. Each has one _2 copy,
    ''' declared after Menu_Graphics_3DPlots.
    ''' </summary>
    Friend WithEvents P_314_3DLineChart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_315_3DLineChart2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_120_MosaicPlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_PercentilePlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_079_PctPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_113_PctPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator31 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_116_CombPlot_6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_117_CombPlot2_6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_089_PieChart_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem63 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Mirrored under ToolStripMenuItem92 in Menu_Analysis_DistFit with shorter names:
    ''' P_340_NormProbPlot pairs with P_340_PPNorm, P_348_ProbPlotCompare with P_348_PPComp, and so
    ''' on by number.
    ''' </summary>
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
    ''' <summary>
    ''' The ProbPlot items are declared in exactly the same order as the PP items: 340, 341, a
    ''' separator, 345, 343, 344, 346, 347, 342, a separator, then 348.
    ''' </summary>
    Friend WithEvents P_348_ProbPlotCompare As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_QCCharts As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Items here end in 1 and have counterparts under Menu_Analysis_QC ending in 2, for example
    ''' P_321_XbarRChart1 and P_321_XbarRChart2. The two sets are separate objects.
    ''' </summary>
    Friend WithEvents P_321_XbarRChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_322_XbarSChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_323_XbarChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem43 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_324_RChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_325_sChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem81 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_326_CUSUMChart1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Here MoveAve (327) is declared before EWMA (328). In the Menu_Analysis_QC run the two are
    ''' declared the other way round, so walking both runs side by side in declaration order
    ''' mismatches these two.
    ''' </summary>
    Friend WithEvents P_327_MoveAveChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_328_EWMAChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem82 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_329_IndMoveRangeChart1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_187_LevJenChart_2 here and P_187_LevJenChart2 under Menu_Analysis_QC differ only by the
    ''' underscore. They are two separate fields on two separate menus.
    ''' </summary>
    Friend WithEvents P_187_LevJenChart_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem83 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_352_PChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_353_NPChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_354_CChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_355_UChart1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem84 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' This run ends with Capability1, LagPlot_3, ParetoCharts_2 and RunsAnalysis_4. The
    ''' Menu_Analysis_QC run ends with RunsAnalysis_2, Capability2, LagPlot_4 and ParetoCharts2,
    ''' then adds P_085_RRStudy, P_186_TolInt_2, P_375 and P_376. The two QC runs differ in both
    ''' order and content.
    ''' </summary>
    Friend WithEvents P_330_Capability1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_333_LagPlot_3 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_063_ParetoCharts_2 here, P_063_ParetoCharts2 under Menu_Analysis_QC and
    ''' P_063_ParetoCharts_3 under the bar chart menu are three separate items. Two of them differ
    ''' only by an underscore.
    ''' </summary>
    Friend WithEvents P_063_ParetoCharts_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_334_RunsAnalysis_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_ROC As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_377 is declared four times: ROC_One1c here, ROC_One1b after Menu_Analysis_DiagnosticTests,
    ''' ROC_One1d after Menu_Analysis_Nonparametrics_ROC, and ROC_One1a after Menu_Analysis_ROC.
    ''' Only the last letter differs between them.
    ''' </summary>
    Friend WithEvents P_377_ROC_One1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator25 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_379_TwoROCpaired2 here and P_379_TwoROCpaired_2 under Menu_Analysis_Nonparametrics_ROC
    ''' differ only by an underscore. The same is true of P_378_TwoROCIndGrp2 on the next line and
    ''' P_378_TwoROCIndGrp_2.
    ''' </summary>
    Friend WithEvents P_379_TwoROCpaired2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_378_TwoROCIndGrp2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator130 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_182 is declared three times: ROCCurve_2 here, ROC1c in the diagnostic tests run, and ROC1b
    ''' after Menu_Analysis_ROC. P_379 and P_378 have four copies each, counting their 1b copies in
    ''' the diagnostic tests run and their bare names after Menu_Analysis_ROC.
    ''' </summary>
    Friend WithEvents P_182_ROCCurve_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem48 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Graphics_ScatterPlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_081_ScatPlot As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_091 has two copies: 3DScatPlot_1 here and 3DScatPlot_2 with the 3D plot items.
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
    ''' P_319_StemLeaf0 and P_320_StemLeafBB3 are the only fields that carry these two numbers.
    ''' </summary>
    Friend WithEvents P_319_StemLeaf0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_320_StemLeafBB3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_SurfacePlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_092_3DSurfacePlot_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem15 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' This shares its number with P_075_ContourPlot in the contour run, so the two are copies
    ''' despite the plain 2 ending.
    ''' </summary>
    Friend WithEvents P_075_ContourPlot2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_028_RSReg1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Mirror of Menu_Graphics_Forecasting above. The child submenus match one to one, except that
    ''' this Crosscorr submenu is named Menu_Graphics_TimeSeries_Crosscorr2.
    ''' </summary>
    Friend WithEvents Menu_Graphics_TimeSeries As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_TimeSeries_Autocorr As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_035_AutoCorr_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator48 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_034_ARIMA_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_036_AutoARMA_2b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_043_TSARMA_2b As System.Windows.Forms.ToolStripMenuItem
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
    ''' <summary>
    ''' Every P_ item here has a twin elsewhere: P_091 under scatter plots, P_092 under surface and
    ''' contour plots, P_309 and P_310 under bar charts, and P_314 and P_315 under line plots.
    ''' </summary>
    Friend WithEvents Menu_Graphics_3DPlots As System.Windows.Forms.ToolStripMenuItem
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
    ''' Menu_Graphics_FindProc and Menu_Analysis_FindProc are separate items. A shared handler needs
    ''' both in its Handles clause.
    ''' </summary>
    Friend WithEvents Menu_Graphics_FindProc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Tools_Data As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Tools_BoxCoxTransformation As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Box-Cox copies: P_300 is declared as BoxCoxSingle3 and BoxCox_1. P_301 is declared as
    ''' BoxCoxMultiGroup3, BoxCox1Way and BoxCox1Way_2. P_302 is declared as BoxCoxLinReg3,
    ''' BoxCoxLinReg1 and BoxCoxLReg1.
    ''' </summary>
    Friend WithEvents P_300_BoxCoxSingle3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_301_BoxCoxMultiGroup3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_302_BoxCoxLinReg3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator23 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_260_DataMerge As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem76 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_093_DataReport As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_023 has two copies: DataScreening here and Screen1b in the survey run.
    ''' </summary>
    Friend WithEvents P_023_DataScreening As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_311 is declared four times. GrubbsTest1c is here, OutlierTest is in the correlation run,
    ''' GrubbsTest1a is in the distribution fitting run, and Grubbs1b is in the method comparison
    ''' run. P_331 likewise has four: NormalityTests, NormTest, NormTest1b and NormalityTests_2.
    ''' </summary>
    Friend WithEvents P_311_GrubbsTest1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem72 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_287_DataSim As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem74 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Tools_DataMatching As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' These are declared 299, 297, 298. The numbers do not follow declaration order, so sorting
    ''' the fields by number would reorder them.
    ''' </summary>
    Friend WithEvents P_299_DataMatchGreedy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_297_DataMatchOptimal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator157 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_298_PropensityStrat As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem77 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_397 is declared four times: DescStatSumList2 here, DSSList in the MASSAppraisal run, DSSL2
    ''' in the correlation run, and SumLists123 in the survey run.
    ''' </summary>
    Friend WithEvents P_397_DescStatSumList2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_424, P_425 and P_426 are also declared under descriptive statistics, proportions, survey,
    ''' reliability and survival menus. P_426_ClustRates runs to _6, P_424 and P_425 stop at _4.
    ''' </summary>
    Friend WithEvents Menu_Tools_ClustRand As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_424_ClustMeans_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_425_ClustProps_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_426_ClustRates_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator153 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_184 has TimeCalc_2 here and TimeCalc_1 near the end of the survival run.
    ''' </summary>
    Friend WithEvents P_184_TimeCalc_2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The Analysis submenus are declared in alphabetical order of name, with two exceptions.
    ''' Menu_Analysis_MASSAppraisal comes straight after ANOVA, and Menu_Analysis_FindProc comes
    ''' last.
    ''' </summary>
    Friend WithEvents Menu_Analysis As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_ANOVA As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_005 is declared five times: ANOVA1W_1 here, then OneWay23, OneWay2, OneWay4 and ANOVA1W_2
    ''' in the nonparametric runs.
    ''' </summary>
    Friend WithEvents P_005_ANOVA1W_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_301_BoxCox1Way As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem66 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_430 is declared three times. ANCOVA2G_1 is here, _2 is in the multiple regression run, and
    ''' _3 follows Menu_Analysis_TTest_Two. P_429 has _1 and _2, and P_427 has GLMFF and GLMFF2.
    ''' </summary>
    Friend WithEvents P_430_ANCOVA2G_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_429_ANCOVA1W_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator155 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_001 has two copies: ANOVA here and ANOVA2 in the nonparametric run. Here the trailing 2
    ''' does mark a copy.
    ''' </summary>
    Friend WithEvents P_001_ANOVA As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Glm, Auc, Doe2Ld, Doe2LoadItem, PrincipalComponents, EstimatedCovariance and
    ''' MethodComparisonToolStripMenuItem are menu items without a P_ prefix or number. They
    ''' therefore fall outside the number-based pairing that the P_ items follow.
    ''' </summary>
    Friend WithEvents Glm As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_427_GLMFF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_108_RMANOVA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_004 has MANOVA_2 here and MANOVA_1 after Menu_Analysis_Multivariate.
    ''' </summary>
    Friend WithEvents P_004_MANOVA_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Doe2Ld, Doe2LoadItem and Doe2Ld2 are three separate fields with similar names. Setting a
    ''' property on one does not change the others.
    ''' </summary>
    Friend WithEvents Doe2Ld As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_262 has two copies: NonDetects_1 here and NDAnova1e after Menu_Analysis_NonDetects.
    ''' </summary>
    Friend WithEvents P_262_NonDetects_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator22 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Auc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_MASSAppraisal As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_370, P_371 and P_372 are each declared once, in the order 370, 372, 371.
    ''' </summary>
    Friend WithEvents P_370_AppRatios1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_372_HybridMdl1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_371_CompSales1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem19 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_024 has DescStat_2 here and DescStat_1b in the nonparametric run. P_393 on the next line
    ''' has DescTables_2 and SummaryTables1f.
    ''' </summary>
    Friend WithEvents P_024_DescStat_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_393_DescTables_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_397_DSSList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem64 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_153_LinReg1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator100 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_373 has MultRegApp1d here and MultRegApp1 in the multiple regression run.
    ''' </summary>
    Friend WithEvents P_373_MultRegApp1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_382_BasMultReg1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_157_MultReg_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_286_MultRegSC1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator94 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_015 has NonLinReg_3 here and NonLinReg1 after Menu_Analysis_Regression_Nonlinear.
    ''' </summary>
    Friend WithEvents P_015_NonLinReg_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator97 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_096_AppraisalRatio As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_136_Comparables As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_171 is declared only once, as Hybrid_1.
    ''' </summary>
    Friend WithEvents P_171_Hybrid_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator27 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_Clustering As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_007_FCluster As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_006 has HCluster_1 here and HCluster_2 after Menu_Graphics_Dendrograms at the end of the
    ''' region.
    ''' </summary>
    Friend WithEvents P_006_HCluster_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_008_KCluster As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_009_MCluster As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_010_RCluster As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Correlation As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_374 is declared three times: Corr1f here, Corr1h after Menu_Analysis_Nonparametrics_KTau,
    ''' and Corr1g after Menu_Analysis_Nonparametrics_Spearman.
    ''' </summary>
    Friend WithEvents P_374_Corr1f As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_153_LinReg_2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_056 has CorrMat_1 here and CorrMat_2 after Menu_Analysis_Nonparametrics_Spearman.
    ''' </summary>
    Friend WithEvents P_056_CorrMat_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_303_PtBiserialCorr9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_302_BoxCoxLinReg1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_049 is declared three times: ItemAn1d here, ItemAn1b after Menu_Analysis_ItemAnalysis, and
    ''' ItemAnal1f in the survey run, which has a longer stem.
    ''' </summary>
    Friend WithEvents P_049_ItemAn1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_307_BlandAltman81 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_121 has LinsCCC here and LinsCCC1b in the method comparison run. P_394 has FracPolyReg and
    ''' FracPoly1b.
    ''' </summary>
    Friend WithEvents P_121_LinsCCC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_398_CircCorr1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_394_FracPolyReg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_306_MicMent1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_397_DSSL2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_424_ClustMeans_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_300_BoxCox_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_311_OutlierTest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_331_NormalityTests As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Doe2LoadItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_028_RSReg_1 here and P_028_RSReg1 in the multiple regression run differ only by the
    ''' underscore, and they are separate fields.
    ''' </summary>
    Friend WithEvents P_028_RSReg_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_DiagnosticTests As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' These are declared 172, 175, 173, 174. The numbers do not follow declaration order.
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
    ''' P_101, P_102 and P_100 are declared in that order here, and again in the survival run as
    ''' BetaFit, WeibullFit and GammaFit. P_102 changes stem between its copies, from DistFit1f here
    ''' to WeibullFit there.
    ''' </summary>
    Friend WithEvents P_101_BetaFit1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_102_DistFit1f As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_100_GammaFit1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator101 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_311_GrubbsTest1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_331_NormTest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator115 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Despite its generic name, this is a real ToolStripMenuItem, unlike the separators named
    ''' ToolStripMenuItemN. It is declared just before the P_340 to P_348 PP items.
    ''' </summary>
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
    ''' <summary>
    ''' Menu_Analysis_TimeSeries below holds a counterpart for every item here under the same P_
    ''' number but with a different ending. P_034_ARIMA_1 pairs with P_034_AIRMA1b, P_042_TSSA_1
    ''' with P_042_SpecAnalysis1b, P_318_PReg with P_318_HarmReg1d, and P_334_RunsAnalysis_1 with
    ''' P_334_Runs1c. Match the pairs by the number prefix, not by the rest of the name.
    ''' </summary>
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
    Friend WithEvents P_318_PReg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem65 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_334 has seven copies across the analysis, graphics and QC menus: RunsAnalysis_1 to _5,
    ''' _3b, and Runs1c.
    ''' </summary>
    Friend WithEvents P_334_RunsAnalysis_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_ItemAnalysis As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_049_ItemAn1b As System.Windows.Forms.ToolStripMenuItem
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
    ''' P_308 has DemReg1b here and DemReg1 after Menu_Analysis_Regression_MethodComp. P_395 has
    ''' PasBabReg1b and PasBabReg11.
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
    ''' P_288, P_201, P_202 and P_203 are each declared only once.
    ''' </summary>
    Friend WithEvents P_288_MixModGen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_201_MixModNoRM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_202_MixModRM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_203_MixModRC_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Multivariate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_048_Factor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrincipalComponents As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator112 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_044_CanCorr_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EstimatedCovariance As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem22 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_046_Discrim_1 here, P_046_Discrim1 under logistic regression and P_046_Discrim_3 under
    ''' subset selection are three distinct fields. The first two differ only by the underscore.
    ''' </summary>
    Friend WithEvents P_046_Discrim_1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_155 has Hotell1_1 here and Hotel1s123 in the Rand run. P_154 has Hotell2_1 and Hotel2123.
    ''' The Rand copies drop one l, so a search for Hotell misses them.
    ''' </summary>
    Friend WithEvents P_155_Hotell1_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_154_Hotell2_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_004_MANOVA_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem23 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_045_CorrespondenceAnalysis As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_003 is declared four times. LogLin1b is here, LogLin_2 follows
    ''' Menu_Analysis_Proportions_Mult, LogLin1f is in the survey run, and LogLin1e follows
    ''' Menu_Analysis_TwoWayTables.
    ''' </summary>
    Friend WithEvents P_003_LogLin1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_052_MultidimensionalScaling As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem21 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_NonDetects As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_262_NDAnova1e As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_263 is declared three times: NDReg1b here, NonDetReg1 in the multiple regression run, and
    ''' NDReg1c in the regression method comparison run.
    ''' </summary>
    Friend WithEvents P_263_NDReg1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Nonparametrics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_305_CochransQ_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_005_OneWay23 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_147 has CumInc_2 here and CumInc in the survival run.
    ''' </summary>
    Friend WithEvents P_147_CumInc_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator132 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_005_OneWay2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_005_OneWay4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator133 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_001_ANOVA2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator44 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_150_KapMeier_5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Nonparametrics_KTau As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_374_Corr1h As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_164_CrossTabs1c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Nonparametrics_KS As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_012 is declared four times: TTest2_3 here, TTest2_2 after
    ''' Menu_Analysis_Nonparametrics_MWU, 2STtest123 in the Rand run, and TTest2_1 after
    ''' Menu_Analysis_TTest_Two.
    ''' </summary>
    Friend WithEvents P_012_TTest2_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem85 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_024_DescStat_1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_331_NormalityTests_2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' This is one of four TolInt copies of P_186; the other three are TolInt_2, TolInt1d and
    ''' TolInt_3.
    ''' </summary>
    Friend WithEvents P_186_TolInt_1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_005_ANOVA1W_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator117 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_150_KapMeier_5b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem75 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' The eight P_ items in this submenu are the _2 or 2 copies of the Menu_Analysis_TTest_Two and
    ''' Menu_Analysis_TTest_Crossover items, in the same order.
    ''' </summary>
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
    ''' <summary>
    ''' P_339 has McNemar_2 here and McNemar after Menu_Analysis_Proportions_TwoCorr.
    ''' </summary>
    Friend WithEvents P_339_McNemar_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_164_CrossTabs1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_305_CochransQ_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator37 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_Nonparametrics_Rand As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The fields in this run end in 123, 12 or 122, and P_397_SumLists123 in the survey run shares
    ''' the 123 ending. Because these endings repeat across different numbers, only the P_ number
    ''' links each field to its copies elsewhere.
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
    ''' P_051 is declared four times: TTest23 here, 1STTest123, TTest1_2 and TTest1_1. P_021 on the
    ''' next line has PairTest23, PrdTTest123, TTestPaired_2 and TTestPaired_1.
    ''' </summary>
    Friend WithEvents P_051_TTest23 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_021_PairTest23 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Nonparametrics_Spearman As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_374_Corr1g As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_056_CorrMat_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_153_LinReg_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator127 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' The eight P_ items in this submenu are the _2 copies of the Menu_Analysis_TTest_One and
    ''' Menu_Analysis_TTest_Paired items. In Paired, P_313, P_410 and P_312 are named PairedTNI,
    ''' PairedTSup and PairedTEq; here they are named TTestPairedNI_2, TTestPairedSup_2 and
    ''' TTestPairedEq_2.
    ''' </summary>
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
    ''' <summary>
    ''' These are declared 361, 084, 362, 363, then 365, 368, 369, 366, 367, 364, 380. Each of these
    ''' numbers is declared only once, and the order does not follow the numbers.
    ''' </summary>
    Friend WithEvents P_361_LP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_084_LinProg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_362_MILP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_363_QP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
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
    ''' <summary>
    ''' These are declared 335, 336, 338, 337, so P_338 comes before P_337.
    ''' </summary>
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
    ''' VB identifiers are case-insensitive, so P_349_CPropSup in code refers to this field
    ''' P_349_CpropSup. Two fields whose names differ only in case could not both be declared. The
    ''' same applies to P_317_TTestEQ and P_325_sChart1.
    ''' </summary>
    Friend WithEvents P_349_CpropSup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_350_CPropEQ As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator55 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_Proportions_Mult As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The P_164 fields declared here are CrossTab_2, CrossTabs1b, CrossTabs1c, CrossTabs1d and
    ''' ConTables1a. CrossTab_2 is the only one with an underscore before its digit.
    ''' </summary>
    Friend WithEvents P_164_CrossTab_2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_166 has FreqTables_2 here and FreqTables1g in the survey run.
    ''' </summary>
    Friend WithEvents P_166_FreqTables_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem34 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_305 has five copies: CochransQ_1, _2, _3, CochransQ1g and CochQ1d.
    ''' </summary>
    Friend WithEvents P_305_CochransQ_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_003_LogLin_2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_070 is declared three times: MHTest_1 here, MHTest_2 in the survival run, and ManHan1b
    ''' after Menu_Analysis_TwoWayTables, which has a different stem.
    ''' </summary>
    Friend WithEvents P_070_MHTest_1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Counterparts of the Graphics QC chart items. These names end in 2 where those end in 1, so a
    ''' change to a chart entry must be made in both menus.
    ''' </summary>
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
    ''' P_085_RRStudy is declared only here, in the Analysis QC run, and has no copy in the Graphics
    ''' QC run.
    ''' </summary>
    Friend WithEvents P_085_RRStudy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_186_TolInt_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator98 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_375_AccSamp1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_376_AccptSamOCC1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator99 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Analysis_RefIntervals As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_399_RefInt1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_356_RefIntOneX1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator108 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_396 has PassBabMedReg here and PasBabReg21 in the linear regression run. The two stems
    ''' spell Pass and Pas differently.
    ''' </summary>
    Friend WithEvents P_396_PassBabMedReg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator104 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_186_TolInt1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Regression As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Regression_Linear As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_153 is declared seven times: LinReg1 here, LinReg1b, LinReg_2, LinReg_3, LinReg123,
    ''' LinReg1c and LinReg1c2. Each is a separate object on a different menu.
    ''' </summary>
    Friend WithEvents P_153_LinReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_302_BoxCoxLReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_396_PasBabReg21 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Regression_Multiple As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_157_MultReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_382_BasMultReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator75 As System.Windows.Forms.ToolStripSeparator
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
    Friend WithEvents P_156_MR20131 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Regression_Logistic As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_390_LogReg1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_381 has ConLogReg1 here and CLR0 after Menu_Analysis_Regression_Subset. P_383 and P_384
    ''' likewise each have a copy ending in 1 and one ending in 0: NegBinReg1 and NegBinReg0,
    ''' GeoReg1 and GeoReg0.
    ''' </summary>
    Friend WithEvents P_381_ConLogReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator74 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_046_Discrim1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_083 is declared four times. Probit1a is here, Probit1b is in the Cox regression run,
    ''' Probit1c is in the regression survival run, and Probit_1 is in the survival run.
    ''' </summary>
    Friend WithEvents P_083_Probit1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator70 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_161_LogReg20091 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Regression_Cox As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_162 is declared three times: CoxReg1a here, CoxReg1 in the regression survival run, and
    ''' CoxReg_2 in the survival run. P_103 has WeiReg1a, WeiReg1 and WeibullReg_2, the last with a
    ''' longer stem.
    ''' </summary>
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
    ''' <summary>
    ''' P_318 is declared four times. HarmReg1b is here, PReg is under Menu_Analysis_Forecasting,
    ''' HarmReg1 follows Menu_Analysis_Regression_TimeSeries, and HarmReg1d is under
    ''' Menu_Analysis_TimeSeries.
    ''' </summary>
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
    Friend WithEvents P_159_SubSel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_381_CLR0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_384_GeoReg0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_383_NegBinReg0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Regression_TimeSeries As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_318_HarmReg1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_385_TSLS1b As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The _4 copies of P_421, P_422 and P_423 are declared in the run that follows
    ''' Menu_Analysis_Regression_TimeSeries, next to P_318_HarmReg1 and P_385_TSLS1b.
    ''' </summary>
    Friend WithEvents P_421_CoxRegNI_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_422_CoxRegSup_4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_423_CoxRegEq_4 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The other ClustRates copies are _2 with the Tools items, _3 in the two-proportion run, _4 in
    ''' the survey run and _6 in the survival run.
    ''' </summary>
    Friend WithEvents P_426_ClustRates_5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_139_SurvParmConvTool1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_ROC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_377_ROC_One1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_379_TwoROCpaired As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_378_TwoROCIndGrp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_182_ROC1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_Survey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_164_ConTables1a As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_166_FreqTables1g As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_305_CochransQ1g As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_393_SummaryTables1f As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_397_SumLists123 As System.Windows.Forms.ToolStripMenuItem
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
    ''' <summary>
    ''' Counterpart of Menu_Analysis_Reliability. Changes to an entry need making in both menus.
    ''' </summary>
    Friend WithEvents Menu_Analysis_Survival As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_147_CumInc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_150_KapMeier_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_151_LifeTable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem35 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_162_CoxReg_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_103_WeibullReg_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem36 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' P_421, P_422 and P_423 each have four copies: these, the _2 copies under
    ''' Menu_Analysis_Regression_Cox, the _3 copies under Menu_Analysis_Regression_Survival and the
    ''' _4 copies under Menu_Analysis_Reliability.
    ''' </summary>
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
    ''' <summary>
    ''' MenuSpacer is a ToolStripSeparator with a descriptive name rather than a number. It can be
    ''' found by that name, but casting it to ToolStripMenuItem still fails.
    ''' </summary>
    Friend WithEvents MenuSpacer As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_186_TolInt_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator129 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_426_ClustRates_6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_139_SurvParmConvTool_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_184_TimeCalc_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem25 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Counterpart of Menu_Analysis_Forecasting. Its items carry the same P_ numbers in the same
    ''' order, under different name endings.
    ''' </summary>
    Friend WithEvents Menu_Analysis_TimeSeries As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' AIRMA1b is spelled as it stands, so a text search for ARIMA does not find this copy of
    ''' P_034.
    ''' </summary>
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
    ''' <summary>
    ''' P_411, P_412 and P_413 each have one _2 copy, declared after
    ''' Menu_Analysis_Nonparametrics_Wilcoxon.
    ''' </summary>
    Friend WithEvents P_051_TTest1_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem87 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents P_411_TTest1NI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_412_TTest1Sup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_413_TTest1Eq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_TTest_Paired As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_021_TTestPaired_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_313_PairedTNI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_410_PairedTSup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_312_PairedTEq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_TTest_Two As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_012_TTest2_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_016_TTest2MSD As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_316_TTest2NI and P_414_TTest2NI on the next line share the same ending and differ only in
    ''' the number. Their copies under Menu_Analysis_Nonparametrics_MWU are P_316_TTest2NI2 and
    ''' P_414_TTest2NI_2.
    ''' </summary>
    Friend WithEvents P_316_TTest2NI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_414_TTest2NI As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_317_TTestEQ has one copy, P_317_TTestEQ2, after Menu_Analysis_Nonparametrics_MWU. Its name
    ''' adds a bare 2 rather than _2.
    ''' </summary>
    Friend WithEvents P_317_TTestEQ As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_400_TTest2GS_1 is declared only with this _1 suffix, and P_016_TTest2MSD above is declared
    ''' only once.
    ''' </summary>
    Friend WithEvents P_400_TTest2GS_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_430_ANCOVA2G_3 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' This is the third P_301 copy; the other two are BoxCoxMultiGroup3 and BoxCox1Way.
    ''' </summary>
    Friend WithEvents P_301_BoxCox1Way_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_TTest_Crossover As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_415, P_416 and P_417 each have a _2 copy after Menu_Analysis_Nonparametrics_MWU, declared
    ''' in the same order.
    ''' </summary>
    Friend WithEvents P_415_CrossOverNI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_416_CrossOverSup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_417_CrossOverEq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_TTest_Multivariate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MethodComparisonToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_307_BlandAltman82 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_TwoWayTables As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_164 has six copies under different names: CrossTab_1, CrossTab_2, CrossTabs1b,
    ''' CrossTabs1c, CrossTabs1d and ConTables1a.
    ''' </summary>
    Friend WithEvents P_164_CrossTabs1b As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' This uses a shortened stem. A search for CochransQ finds the other four P_305 copies but not
    ''' this one.
    ''' </summary>
    Friend WithEvents P_305_CochQ1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_003_LogLin1e As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_070_ManHan1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Analysis_FindProc As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' P_282 is declared three times: ClustHeapMap here, _2 after Menu_Graphics_Dendrograms, and _3
    ''' after Menu_Graphics_HeatMaps. All three are near the end of the menu fields.
    ''' </summary>
    Friend WithEvents P_282_ClustHeapMap As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_Dendrograms As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_006_HCluster_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_282_ClustHeapMap_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Graphics_HeatMaps As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents P_282_ClustHeapMap_3 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' This is the last declaration in the region, directly after P_282_ClustHeapMap_3 and away
    ''' from the other P_092 copies.
    ''' </summary>
    Friend WithEvents P_092_3DSurfacePlot_3 As System.Windows.Forms.ToolStripMenuItem

#End Region

#Region " Instance Variables "
    ''' <summary>
    ''' Dim at class level declares a Private field, the same as the Private fields further down.
    ''' The two spellings differ only in style.
    ''' </summary>
    Dim _settings As SettingsState

    ''' <summary>
    ''' Starts as Nothing, not as an empty string. The VB = operator treats Nothing and an empty
    ''' string as equal, but Length, Trim and other member calls throw until a value is assigned.
    ''' </summary>
    Dim _currentName As String

    ''' <summary>
    ''' Public, and Nothing until allocated, so reading Length or indexing it before assignment
    ''' throws NullReferenceException. Any holder of the form can also swap in a new array.
    ''' </summary>
    Public ButtonCats() As Integer
    ''' <summary>
    ''' Starts False and stays False until code on this form sets it.
    ''' </summary>
    Dim _isLoaded As Boolean

    ''' <summary>
    ''' Starts at 0 before any assignment. That is the same value a zero-based index uses for its
    ''' first entry, so the default cannot be told apart from a real choice of the first entry.
    ''' </summary>
    Dim _selectedIndex As Integer
    ''' <summary>
    ''' Nothing until assigned, so any member access before then throws.
    ''' </summary>
    Dim _selectedButton As RENLEVO1.ButtonOrange

    ''' <summary>
    ''' Starts False.
    ''' </summary>
    Dim _isExpanded As Boolean

    ''' <summary>
    ''' Both arrays are Nothing until allocated. For Each, Length and UBound all throw on Nothing,
    ''' and an allocated empty array is a different state from Nothing.
    ''' </summary>
    Dim _categoryRules() As Reporting.ConfidenceLimits.CategoryRule
    ''' <summary>
    ''' Assigning one array variable to another copies only the reference, so both names then read
    ''' and change the same elements. An independent copy needs Array.Clone or a new array. ReDim
    ''' without Preserve discards the old contents.
    ''' </summary>
    Dim _categoryItems() As Reporting.ConfidenceLimits.CategoryItem
    ''' <summary>
    ''' Same Nothing-until-assigned rule as _currentName applies to both strings.
    ''' </summary>
    Dim _currentProcedure As String
    ''' <summary>
    ''' String comparison with = is binary and case-sensitive unless Option Compare Text is in
    ''' force. Under the binary default, two paths that differ only in letter case compare unequal.
    ''' </summary>
    Dim _currentPath As String
    ''' <summary>
    ''' _isSearching and _isDirty both start False.
    ''' </summary>
    Dim _isSearching As Boolean
    ''' <summary>
    ''' Plain fields raise no change notification, so setting _isDirty or _isSearching triggers
    ''' nothing. Code that must react to a change has to be called where the field is assigned.
    ''' </summary>
    Dim _isDirty As Boolean

    ''' <summary>
    ''' Nothing until assigned, and walking it before then throws. Readers must test for Nothing
    ''' before looping, and must treat an empty array as a separate case.
    ''' </summary>
    Private _recentFiles() As String

    ''' <summary>
    ''' Nothing until assigned, as with the other string fields.
    ''' </summary>
    Private _searchText As String
    ''' <summary>
    ''' The starting value depends on the kind of type: Nothing if OutputState is a class, or a
    ''' value with every field at its default if it is a structure. For a structure, assigning this
    ''' field to a variable copies the whole value, so changes made to the copy do not reach the
    ''' field.
    ''' </summary>
    Private _outputState As Reporting.Edition.OutputState

    ''' <summary>
    ''' Starts False.
    ''' </summary>
    Private _isUpdating As Boolean
#End Region

End Class
End Namespace
