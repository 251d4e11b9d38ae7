' Declares, as part of the output window form class, menu entries and separators held in
' WithEvents fields, so that event handlers marked with Handles on a field attach automatically.
' The fields carry no values here and stay Nothing until an instance is assigned; a Handles-bound
' handler can only fire after that assignment. Option Strict Off lets code in this file rely on
' late binding and implicit narrowing conversions.
Option Strict Off
Option Explicit On

Namespace Renlevo
Partial Public NotInheritable Class OutputFrm
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    ''' <summary>
    ''' Friend keeps these menu fields visible across the assembly but not outside it; renaming one
    ''' breaks any Handles clause or other code that refers to it by name.
    ''' </summary>
    Friend WithEvents p021TTestPaired1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Separator fields are declared WithEvents like the others, but they serve to group
    ''' neighbouring entries visually once placed in a menu.
    ''' </summary>
    Friend WithEvents toolStripSeparator134 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p313PairedTNI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p410PairedTSup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p312PairedTEq As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' As a ToolStripMenuItem, this entry can hold its own DropDownItems, so it can act as a
    ''' submenu parent as well as a clickable item.
    ''' </summary>
    Friend WithEvents menuAnalysisTTestTwo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p012TTest21 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p016TTest2MSD As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator39 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p316TTest2NI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p414TTest2NI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p317TTestEQ As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator135 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p400TTest2GS1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator136 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p430ANCOVA2G3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p301BoxCox1Way2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator40 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuAnalysisTTestCrossover As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Unlike most fields here, this one is Public, so it can be read and reassigned from outside
    ''' the assembly; reassigning a WithEvents field detaches Handles-bound handlers from the old
    ''' instance and attaches them to the new one.
    ''' </summary>
    Public WithEvents P_145_CrossOver As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem90 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p415CrossOverNI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p416CrossOverSup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p417CrossOverEq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator36 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuAnalysisTTestMultivariate As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_155_Hotell1_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_154_Hotell2_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator137 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents methodComparisonToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p307BlandAltman82 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem20 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents DoE2ldMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAnalysisTwoWayTables As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p164CrossTabs1b As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_166_FreqTables_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator93 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p305CochQ1d As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p003LogLin1e As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p070ManHan1b As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem79 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuAnalysisFindProc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem26 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' This field and those with the suffixes 2 and 3 share a base name, but each refers to its own
    ''' item. A handler must name every one in its Handles clause, or be attached by AddHandler, to
    ''' respond to all three.
    ''' </summary>
    Friend WithEvents p282ClustHeapMap As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsDendrograms As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p006HCluster2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p282ClustHeapMap2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGraphicsHeatMaps As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents p282ClustHeapMap3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem96 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents p092SurfacePlot3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents P_075_ContourPlot3 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Declaration order here does not set the order of items in a menu; that follows the order in
    ''' which items are added to its item collection.
    ''' </summary>
    Friend WithEvents toolStripSeparator50 As System.Windows.Forms.ToolStripSeparator
#End Region
End Class
End Namespace
