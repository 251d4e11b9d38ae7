Namespace FENBEFEN
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GridForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MainMenu = New System.Windows.Forms.MenuStrip()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.ToolbarPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.Toolbar_Filter = New System.Windows.Forms.CheckBox()
        Me.Toolbar_NoFlags = New System.Windows.Forms.CheckBox()
        Me.Label_GrdFrmComments = New System.Windows.Forms.Label()
        Me.OutputSpread = New FarPoint.Win.Spread.FpSpread()
        Me.VariableSheetView = New FarPoint.Win.Spread.SheetView()
        Me.TransposedSheetView = New FarPoint.Win.Spread.SheetView()
        Me.DataSpread = New FarPoint.Win.Spread.FpSpread()
        Me.DataSheetView = New FarPoint.Win.Spread.SheetView()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel_Comments = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabel_FilterApplied = New System.Windows.Forms.ToolStripStatusLabel()
        Me.RecentList = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.FavoritesList = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CurrentsList = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Menu_File = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_Import = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_Open = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_OpenExample = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_Save = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_File_Separator = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Help = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_About = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Accessibility = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Changelog = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Citation = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Community = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Contact = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Credits = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Custom = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_DemoVideo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Examples = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_FeaturesVideo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_GettingStarted = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Index = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_LicenseKey = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_MoreHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_MoreHelp_QuickStart = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_MoreHelp_References = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Newsletter = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Privacy = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_PurchaseInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Roadmap = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Samples = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Separator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Help_Separator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Help_Separator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Help_Separator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Help_Sitemap = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Support = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_SystemInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Terms = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Tips = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_TipsPage = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Trademarks = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Training = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Updates = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Help_Webinars = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Tools = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Tools_Macros = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Tools_Macros_Play = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Tools_Options = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Tools_OptionsSub = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_View = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Output = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_OutputGallery = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_OutputSaved1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_OutputSaved2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_OutputSaved3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_OutputSaved4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_OutputSaved5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_PASSHome = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Window_Separator = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Window_Spreadsheet = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFilterOnOff = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuView_NoFlagCases = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainMenu.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.ToolbarPanel.SuspendLayout()
        CType(Me.OutputSpread, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VariableSheetView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TransposedSheetView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataSpread, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataSheetView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_File, Me.Menu_View, Me.Menu_Tools, Me.Menu_Window, Me.Menu_Help})
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.Name = "MainMenu"
        Me.MainMenu.Size = New System.Drawing.Size(1000, 24)
        Me.MainMenu.TabIndex = 0
        '
        'Menu_File
        '
        Me.Menu_File.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_File_Open, Me.Menu_File_OpenExample, Me.Menu_File_Save, Me.Menu_File_Import, Me.Menu_File_Separator, Me.Menu_File_Exit})
        Me.Menu_File.Name = "Menu_File"
        Me.Menu_File.Text = "&File"
        '
        'Menu_File_Exit
        '
        Me.Menu_File_Exit.Name = "Menu_File_Exit"
        Me.Menu_File_Exit.Text = "E&xit"
        '
        'Menu_File_Import
        '
        Me.Menu_File_Import.Name = "Menu_File_Import"
        Me.Menu_File_Import.Text = "&Import..."
        '
        'Menu_File_Open
        '
        Me.Menu_File_Open.Name = "Menu_File_Open"
        Me.Menu_File_Open.Text = "&Open..."
        '
        'Menu_File_OpenExample
        '
        Me.Menu_File_OpenExample.Name = "Menu_File_OpenExample"
        Me.Menu_File_OpenExample.Text = "Open &Example..."
        '
        'Menu_File_Save
        '
        Me.Menu_File_Save.Name = "Menu_File_Save"
        Me.Menu_File_Save.Text = "&Save..."
        '
        'Menu_File_Separator
        '
        Me.Menu_File_Separator.Name = "Menu_File_Separator"
        '
        'Menu_Help
        '
        Me.Menu_Help.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Help_GettingStarted, Me.Menu_Help_Tips, Me.Menu_Help_TipsPage, Me.Menu_Help_Examples, Me.Menu_Help_Samples, Me.Menu_Help_MoreHelp, Me.Menu_Help_Separator1, Me.Menu_Help_DemoVideo, Me.Menu_Help_FeaturesVideo, Me.Menu_Help_Webinars, Me.Menu_Help_Training, Me.Menu_Help_Community, Me.Menu_Help_Newsletter, Me.Menu_Help_Separator2, Me.Menu_Help_Support, Me.Menu_Help_Contact, Me.Menu_Help_Updates, Me.Menu_Help_Custom, Me.Menu_Help_PurchaseInfo, Me.Menu_Help_LicenseKey, Me.Menu_Help_Citation, Me.Menu_Help_SystemInfo, Me.Menu_Help_Separator3, Me.Menu_Help_Privacy, Me.Menu_Help_Terms, Me.Menu_Help_Accessibility, Me.Menu_Help_Trademarks, Me.Menu_Help_Credits, Me.Menu_Help_Changelog, Me.Menu_Help_Roadmap, Me.Menu_Help_Separator4, Me.Menu_Help_About})
        Me.Menu_Help.Name = "Menu_Help"
        Me.Menu_Help.Text = "&Help"
        '
        'Menu_Help_About
        '
        Me.Menu_Help_About.Name = "Menu_Help_About"
        Me.Menu_Help_About.Text = "&About"
        '
        'Menu_Help_Accessibility
        '
        Me.Menu_Help_Accessibility.Name = "Menu_Help_Accessibility"
        Me.Menu_Help_Accessibility.Text = "Accessibility"
        '
        'Menu_Help_Changelog
        '
        Me.Menu_Help_Changelog.Name = "Menu_Help_Changelog"
        Me.Menu_Help_Changelog.Text = "Changes"
        '
        'Menu_Help_Citation
        '
        Me.Menu_Help_Citation.Name = "Menu_Help_Citation"
        Me.Menu_Help_Citation.Text = "Citation"
        '
        'Menu_Help_Community
        '
        Me.Menu_Help_Community.Name = "Menu_Help_Community"
        Me.Menu_Help_Community.Text = "Community"
        '
        'Menu_Help_Contact
        '
        Me.Menu_Help_Contact.Name = "Menu_Help_Contact"
        Me.Menu_Help_Contact.Text = "Contact"
        '
        'Menu_Help_Credits
        '
        Me.Menu_Help_Credits.Name = "Menu_Help_Credits"
        Me.Menu_Help_Credits.Text = "Credits"
        '
        'Menu_Help_Custom
        '
        Me.Menu_Help_Custom.Name = "Menu_Help_Custom"
        Me.Menu_Help_Custom.Text = "Custom Help"
        '
        'Menu_Help_DemoVideo
        '
        Me.Menu_Help_DemoVideo.Name = "Menu_Help_DemoVideo"
        Me.Menu_Help_DemoVideo.Text = "Demo Video"
        '
        'Menu_Help_Examples
        '
        Me.Menu_Help_Examples.Name = "Menu_Help_Examples"
        Me.Menu_Help_Examples.Text = "&Examples"
        '
        'Menu_Help_FeaturesVideo
        '
        Me.Menu_Help_FeaturesVideo.Name = "Menu_Help_FeaturesVideo"
        Me.Menu_Help_FeaturesVideo.Text = "Features Video"
        '
        'Menu_Help_GettingStarted
        '
        Me.Menu_Help_GettingStarted.Name = "Menu_Help_GettingStarted"
        Me.Menu_Help_GettingStarted.Text = "&Getting Started"
        '
        'Menu_Help_Index
        '
        Me.Menu_Help_Index.Name = "Menu_Help_Index"
        Me.Menu_Help_Index.Text = "Index"
        '
        'Menu_Help_LicenseKey
        '
        Me.Menu_Help_LicenseKey.Name = "Menu_Help_LicenseKey"
        Me.Menu_Help_LicenseKey.Text = "License Key..."
        '
        'Menu_Help_MoreHelp
        '
        Me.Menu_Help_MoreHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Help_MoreHelp_QuickStart, Me.Menu_Help_MoreHelp_References, Me.Menu_Help_Index, Me.Menu_Help_Sitemap})
        Me.Menu_Help_MoreHelp.Name = "Menu_Help_MoreHelp"
        Me.Menu_Help_MoreHelp.Text = "&More Help"
        '
        'Menu_Help_MoreHelp_QuickStart
        '
        Me.Menu_Help_MoreHelp_QuickStart.Name = "Menu_Help_MoreHelp_QuickStart"
        Me.Menu_Help_MoreHelp_QuickStart.Text = "Quick Start"
        '
        'Menu_Help_MoreHelp_References
        '
        Me.Menu_Help_MoreHelp_References.Name = "Menu_Help_MoreHelp_References"
        Me.Menu_Help_MoreHelp_References.Text = "References"
        '
        'Menu_Help_Newsletter
        '
        Me.Menu_Help_Newsletter.Name = "Menu_Help_Newsletter"
        Me.Menu_Help_Newsletter.Text = "Newsletter"
        '
        'Menu_Help_Privacy
        '
        Me.Menu_Help_Privacy.Name = "Menu_Help_Privacy"
        Me.Menu_Help_Privacy.Text = "Privacy"
        '
        'Menu_Help_PurchaseInfo
        '
        Me.Menu_Help_PurchaseInfo.Name = "Menu_Help_PurchaseInfo"
        Me.Menu_Help_PurchaseInfo.Text = "Purchase Information"
        '
        'Menu_Help_Roadmap
        '
        Me.Menu_Help_Roadmap.Name = "Menu_Help_Roadmap"
        Me.Menu_Help_Roadmap.Text = "Roadmap"
        '
        'Menu_Help_Samples
        '
        Me.Menu_Help_Samples.Name = "Menu_Help_Samples"
        Me.Menu_Help_Samples.Text = "Samples"
        '
        'Menu_Help_Separator1
        '
        Me.Menu_Help_Separator1.Name = "Menu_Help_Separator1"
        '
        'Menu_Help_Separator2
        '
        Me.Menu_Help_Separator2.Name = "Menu_Help_Separator2"
        '
        'Menu_Help_Separator3
        '
        Me.Menu_Help_Separator3.Name = "Menu_Help_Separator3"
        '
        'Menu_Help_Separator4
        '
        Me.Menu_Help_Separator4.Name = "Menu_Help_Separator4"
        '
        'Menu_Help_Sitemap
        '
        Me.Menu_Help_Sitemap.Name = "Menu_Help_Sitemap"
        Me.Menu_Help_Sitemap.Text = "Site Map"
        '
        'Menu_Help_Support
        '
        Me.Menu_Help_Support.Name = "Menu_Help_Support"
        Me.Menu_Help_Support.Text = "&Support"
        '
        'Menu_Help_SystemInfo
        '
        Me.Menu_Help_SystemInfo.Name = "Menu_Help_SystemInfo"
        Me.Menu_Help_SystemInfo.Text = "System Information"
        '
        'Menu_Help_Terms
        '
        Me.Menu_Help_Terms.Name = "Menu_Help_Terms"
        Me.Menu_Help_Terms.Text = "Terms"
        '
        'Menu_Help_Tips
        '
        Me.Menu_Help_Tips.Name = "Menu_Help_Tips"
        Me.Menu_Help_Tips.Text = "&Tips"
        '
        'Menu_Help_TipsPage
        '
        Me.Menu_Help_TipsPage.Name = "Menu_Help_TipsPage"
        Me.Menu_Help_TipsPage.Text = "Tips Page"
        '
        'Menu_Help_Trademarks
        '
        Me.Menu_Help_Trademarks.Name = "Menu_Help_Trademarks"
        Me.Menu_Help_Trademarks.Text = "Trademarks"
        '
        'Menu_Help_Training
        '
        Me.Menu_Help_Training.Name = "Menu_Help_Training"
        Me.Menu_Help_Training.Text = "Training"
        '
        'Menu_Help_Updates
        '
        Me.Menu_Help_Updates.Name = "Menu_Help_Updates"
        Me.Menu_Help_Updates.Text = "Updates"
        '
        'Menu_Help_Webinars
        '
        Me.Menu_Help_Webinars.Name = "Menu_Help_Webinars"
        Me.Menu_Help_Webinars.Text = "Webinars"
        '
        'Menu_Tools
        '
        Me.Menu_Tools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Tools_Options, Me.Menu_Tools_Macros})
        Me.Menu_Tools.Name = "Menu_Tools"
        Me.Menu_Tools.Text = "&Tools"
        '
        'Menu_Tools_Macros
        '
        Me.Menu_Tools_Macros.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Tools_Macros_Play, Me.Menu_Tools_OptionsSub})
        Me.Menu_Tools_Macros.Name = "Menu_Tools_Macros"
        Me.Menu_Tools_Macros.Text = "&Macros"
        '
        'Menu_Tools_Macros_Play
        '
        Me.Menu_Tools_Macros_Play.Name = "Menu_Tools_Macros_Play"
        Me.Menu_Tools_Macros_Play.Text = "&Play..."
        '
        'Menu_Tools_Options
        '
        Me.Menu_Tools_Options.Name = "Menu_Tools_Options"
        Me.Menu_Tools_Options.Text = "&Options..."
        '
        'Menu_Tools_OptionsSub
        '
        Me.Menu_Tools_OptionsSub.Name = "Menu_Tools_OptionsSub"
        Me.Menu_Tools_OptionsSub.Text = "&Options..."
        '
        'Menu_View
        '
        Me.Menu_View.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuFilterOnOff, Me.MenuView_NoFlagCases})
        Me.Menu_View.Name = "Menu_View"
        Me.Menu_View.Text = "&View"
        '
        'Menu_Window
        '
        Me.Menu_Window.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Window_PASSHome, Me.Menu_Window_Spreadsheet, Me.Menu_Window_Output, Me.Menu_Window_OutputGallery, Me.Menu_Window_Separator, Me.Menu_Window_OutputSaved1, Me.Menu_Window_OutputSaved2, Me.Menu_Window_OutputSaved3, Me.Menu_Window_OutputSaved4, Me.Menu_Window_OutputSaved5})
        Me.Menu_Window.Name = "Menu_Window"
        Me.Menu_Window.Text = "&Window"
        '
        'Menu_Window_Output
        '
        Me.Menu_Window_Output.Name = "Menu_Window_Output"
        Me.Menu_Window_Output.Text = "&Output"
        '
        'Menu_Window_OutputGallery
        '
        Me.Menu_Window_OutputGallery.Name = "Menu_Window_OutputGallery"
        Me.Menu_Window_OutputGallery.Text = "Output &Gallery"
        '
        'Menu_Window_OutputSaved1
        '
        Me.Menu_Window_OutputSaved1.Name = "Menu_Window_OutputSaved1"
        Me.Menu_Window_OutputSaved1.Text = "Saved Output 1"
        Me.Menu_Window_OutputSaved1.Visible = False
        '
        'Menu_Window_OutputSaved2
        '
        Me.Menu_Window_OutputSaved2.Name = "Menu_Window_OutputSaved2"
        Me.Menu_Window_OutputSaved2.Text = "Saved Output 2"
        Me.Menu_Window_OutputSaved2.Visible = False
        '
        'Menu_Window_OutputSaved3
        '
        Me.Menu_Window_OutputSaved3.Name = "Menu_Window_OutputSaved3"
        Me.Menu_Window_OutputSaved3.Text = "Saved Output 3"
        Me.Menu_Window_OutputSaved3.Visible = False
        '
        'Menu_Window_OutputSaved4
        '
        Me.Menu_Window_OutputSaved4.Name = "Menu_Window_OutputSaved4"
        Me.Menu_Window_OutputSaved4.Text = "Saved Output 4"
        Me.Menu_Window_OutputSaved4.Visible = False
        '
        'Menu_Window_OutputSaved5
        '
        Me.Menu_Window_OutputSaved5.Name = "Menu_Window_OutputSaved5"
        Me.Menu_Window_OutputSaved5.Text = "Saved Output 5"
        Me.Menu_Window_OutputSaved5.Visible = False
        '
        'Menu_Window_PASSHome
        '
        Me.Menu_Window_PASSHome.Name = "Menu_Window_PASSHome"
        Me.Menu_Window_PASSHome.Text = "&Home"
        '
        'Menu_Window_Separator
        '
        Me.Menu_Window_Separator.Name = "Menu_Window_Separator"
        '
        'Menu_Window_Spreadsheet
        '
        Me.Menu_Window_Spreadsheet.Name = "Menu_Window_Spreadsheet"
        Me.Menu_Window_Spreadsheet.Text = "&Data"
        '
        'MenuFilterOnOff
        '
        Me.MenuFilterOnOff.Name = "MenuFilterOnOff"
        Me.MenuFilterOnOff.Text = "&Filter"
        '
        'MenuView_NoFlagCases
        '
        Me.MenuView_NoFlagCases.Name = "MenuView_NoFlagCases"
        Me.MenuView_NoFlagCases.Text = "&Hide Excluded Rows"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.ToolbarPanel, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.OutputSpread, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.DataSpread, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 24)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(1000, 654)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'ToolbarPanel
        '
        Me.ToolbarPanel.AutoSize = True
        Me.ToolbarPanel.Controls.Add(Me.Toolbar_Filter)
        Me.ToolbarPanel.Controls.Add(Me.Toolbar_NoFlags)
        Me.ToolbarPanel.Controls.Add(Me.Label_GrdFrmComments)
        Me.ToolbarPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolbarPanel.Location = New System.Drawing.Point(0, 0)
        Me.ToolbarPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.ToolbarPanel.Name = "ToolbarPanel"
        Me.ToolbarPanel.Size = New System.Drawing.Size(1000, 29)
        Me.ToolbarPanel.TabIndex = 0
        '
        'Toolbar_Filter
        '
        Me.Toolbar_Filter.Appearance = System.Windows.Forms.Appearance.Button
        Me.Toolbar_Filter.AutoCheck = False
        Me.Toolbar_Filter.AutoSize = True
        Me.Toolbar_Filter.Name = "Toolbar_Filter"
        Me.Toolbar_Filter.TabIndex = 0
        Me.Toolbar_Filter.Text = "Filter"
        Me.Toolbar_Filter.UseVisualStyleBackColor = True
        '
        'Toolbar_NoFlags
        '
        Me.Toolbar_NoFlags.Appearance = System.Windows.Forms.Appearance.Button
        Me.Toolbar_NoFlags.AutoCheck = False
        Me.Toolbar_NoFlags.AutoSize = True
        Me.Toolbar_NoFlags.Enabled = False
        Me.Toolbar_NoFlags.Name = "Toolbar_NoFlags"
        Me.Toolbar_NoFlags.TabIndex = 1
        Me.Toolbar_NoFlags.Text = "Hide Excluded Rows"
        Me.Toolbar_NoFlags.UseVisualStyleBackColor = True
        '
        'Label_GrdFrmComments
        '
        Me.Label_GrdFrmComments.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label_GrdFrmComments.AutoSize = True
        Me.Label_GrdFrmComments.Name = "Label_GrdFrmComments"
        Me.Label_GrdFrmComments.TabIndex = 2
        Me.Label_GrdFrmComments.Visible = False
        '
        'OutputSpread
        '
        Me.OutputSpread.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OutputSpread.Margin = New System.Windows.Forms.Padding(0)
        Me.OutputSpread.Name = "OutputSpread"
        Me.OutputSpread.Sheets.AddRange(New FarPoint.Win.Spread.SheetView() {Me.VariableSheetView, Me.TransposedSheetView})
        Me.OutputSpread.TabIndex = 1
        '
        'VariableSheetView
        '
        Me.VariableSheetView.SheetName = "Variables"
        Me.VariableSheetView.ColumnCount = 256
        Me.VariableSheetView.RowCount = 10
        Me.VariableSheetView.ColumnHeader.DefaultStyle.Renderer = Me.ECRHR2
        Me.VariableSheetView.RowHeader.DefaultStyle.Renderer = Me.ECRHR2
        '
        'TransposedSheetView
        '
        Me.TransposedSheetView.SheetName = "Variables (transposed)"
        Me.TransposedSheetView.ColumnCount = 10
        Me.TransposedSheetView.RowCount = 256
        '
        'DataSpread
        '
        Me.DataSpread.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataSpread.Margin = New System.Windows.Forms.Padding(0)
        Me.DataSpread.Name = "DataSpread"
        Me.DataSpread.Sheets.AddRange(New FarPoint.Win.Spread.SheetView() {Me.DataSheetView})
        Me.DataSpread.TabIndex = 2
        '
        'DataSheetView
        '
        Me.DataSheetView.SheetName = "Data"
        Me.DataSheetView.ColumnCount = 256
        Me.DataSheetView.RowCount = 1000
        Me.DataSheetView.ColumnHeader.DefaultStyle.Renderer = Me.ECRHR2
        Me.DataSheetView.RowHeader.DefaultStyle.Renderer = Me.ECRHR2
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel_Comments, Me.StatusLabel_FilterApplied})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 678)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1000, 22)
        Me.StatusStrip1.TabIndex = 2
        '
        'StatusLabel_Comments
        '
        Me.StatusLabel_Comments.Name = "StatusLabel_Comments"
        Me.StatusLabel_Comments.Spring = True
        Me.StatusLabel_Comments.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'StatusLabel_FilterApplied
        '
        Me.StatusLabel_FilterApplied.ForeColor = System.Drawing.Color.Red
        Me.StatusLabel_FilterApplied.Name = "StatusLabel_FilterApplied"
        '
        'RecentList
        '
        Me.RecentList.Name = "RecentList"
        '
        'FavoritesList
        '
        Me.FavoritesList.Name = "FavoritesList"
        '
        'CurrentsList
        '
        Me.CurrentsList.Name = "CurrentsList"
        '
        'GridForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 700)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.MainMenu)
        Me.Controls.Add(Me.StatusStrip1)
        Me.MainMenuStrip = Me.MainMenu
        Me.Name = "GridForm"
        Me.Text = "Data"
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.ToolbarPanel.ResumeLayout(False)
        Me.ToolbarPanel.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.OutputSpread, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VariableSheetView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TransposedSheetView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataSpread, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataSheetView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ToolbarPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Toolbar_Filter As System.Windows.Forms.CheckBox
    Friend WithEvents Toolbar_NoFlags As System.Windows.Forms.CheckBox
    Friend WithEvents Label_GrdFrmComments As System.Windows.Forms.Label
    Friend WithEvents OutputSpread As FarPoint.Win.Spread.FpSpread
    Friend WithEvents VariableSheetView As FarPoint.Win.Spread.SheetView
    Friend WithEvents TransposedSheetView As FarPoint.Win.Spread.SheetView
    Friend WithEvents DataSpread As FarPoint.Win.Spread.FpSpread
    Friend WithEvents DataSheetView As FarPoint.Win.Spread.SheetView
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabel_Comments As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusLabel_FilterApplied As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents RecentList As System.Windows.Forms.ContextMenuStrip
    Public WithEvents FavoritesList As System.Windows.Forms.ContextMenuStrip
    Public WithEvents CurrentsList As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Menu_File As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_File_Exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_File_Import As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_File_Open As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_File_OpenExample As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_File_Save As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_File_Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Help As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_About As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Accessibility As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Changelog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Citation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Community As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Contact As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Credits As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Custom As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_DemoVideo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Examples As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_FeaturesVideo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_GettingStarted As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Index As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_LicenseKey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_MoreHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_MoreHelp_QuickStart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_MoreHelp_References As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Newsletter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Privacy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_PurchaseInfo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Roadmap As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Samples As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Separator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Help_Separator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Help_Separator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Help_Separator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Help_Sitemap As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Support As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_SystemInfo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Terms As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Tips As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_TipsPage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Trademarks As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Training As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Updates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Help_Webinars As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Tools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Tools_Macros As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Tools_Macros_Play As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Tools_Options As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Tools_OptionsSub As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_View As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Output As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_OutputGallery As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_OutputSaved1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_OutputSaved2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_OutputSaved3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_OutputSaved4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_OutputSaved5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_PASSHome As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Window_Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Window_Spreadsheet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFilterOnOff As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuView_NoFlagCases As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
