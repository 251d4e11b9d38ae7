Namespace Reporting
Partial Friend NotInheritable Class ImportForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents ResetButton As RENLEVO1.ButtonNC
    Friend Shadows WithEvents HelpButton As RENLEVO1.ButtonNC
    Friend WithEvents BackPanel As RENLEVO1.PanelFormBack
    Friend WithEvents BorderPanel As RENLEVO1.PanelBlueBorder
    Friend WithEvents TopLabelPanel As RENLEVO1.PanelLabelTop
    Friend WithEvents GB_DataPreview As RENLEVO1.PanelHeadingUnderlineTop
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GB_Encoding As RENLEVO1.PanelNC
    Friend WithEvents LabelNC1 As RENLEVO1.LabelNC
    Friend WithEvents Label_EncodingErrors As RENLEVO1.LabelNC
    Friend WithEvents Combo_Encoding As RENLEVO1.ComboBoxNC
    Friend WithEvents Label_DataPreviewNotes As RENLEVO1.LabelNC
    Friend WithEvents PanelBlueBorder3 As RENLEVO1.PanelBlueBorder
    Friend WithEvents FPSPreview As FarPoint.Win.Spread.FpSpread
    Friend WithEvents FPSPreview_Sheet1 As FarPoint.Win.Spread.SheetView
    Friend WithEvents GB_ImportInfo As RENLEVO1.PanelNC
    Friend WithEvents Button_ImportSelection As RENLEVO1.ButtonNC
    Friend WithEvents Button_DoNotImportSelection As RENLEVO1.ButtonNC
    Friend WithEvents CheckBox_HideNonImportCols As RENLEVO1.CheckBoxNC
    Friend WithEvents Panel_DataPreviewHeading As RENLEVO1.PanelNC
    Friend WithEvents Label_DataPreviewHeading As RENLEVO1.LabelNC
    Friend WithEvents Button_SelectAllCols As RENLEVO1.ButtonNC
    Friend WithEvents GB_Progress As RENLEVO1.PanelNC
    Friend WithEvents ProgressBar2 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label_ImportProgress As RENLEVO1.LabelNC
    Friend WithEvents HeadingPanel As RENLEVO1.PanelHeadingUnderlineTop
    Friend WithEvents AccentBorderPanel As RENLEVO1.PanelBlueBorder
    Friend WithEvents DocumentBox As System.Windows.Forms.RichTextBox
    Friend WithEvents PanelNC2 As RENLEVO1.PanelNC
    Friend WithEvents LogoPicture As System.Windows.Forms.PictureBox
    Friend WithEvents FooterPanel As RENLEVO1.PanelNC
    Friend WithEvents CaptionLabel As RENLEVO1.LabelNC
    Friend WithEvents ItemList As RENLEVO1.ListBoxNC
    Friend WithEvents TablesUpdateBtn As RENLEVO1.ButtonNC
    Friend WithEvents SaveButton As RENLEVO1.ButtonNC
    Friend WithEvents FooterLabel As RENLEVO1.LabelNC
    Friend WithEvents SubheadingPanel As RENLEVO1.PanelHeadingUnderlineTop
    Friend WithEvents ChoiceBox As RENLEVO1.ComboBoxNC
    Friend WithEvents SecondChoiceBox As RENLEVO1.ComboBoxNC
    Friend WithEvents StatusLabel As RENLEVO1.LabelNC
    Friend WithEvents HintLabel As RENLEVO1.LabelNC
    Friend WithEvents RightPanel As RENLEVO1.PanelNC
    Friend WithEvents TitleLabel As RENLEVO1.LabelNC
    Friend WithEvents SubtitleLabel As RENLEVO1.LabelNC
    Friend WithEvents FixedUpdateBtn As RENLEVO1.ButtonNC
    Friend WithEvents InputBox As RENLEVO1.TextBoxNC
    Friend WithEvents LeftPanel As RENLEVO1.PanelNC
    Friend WithEvents NoteLabel As RENLEVO1.LabelNC
    Friend WithEvents OptionSix As RENLEVO1.RadioButtonNC
    Friend WithEvents OptionThree As RENLEVO1.RadioButtonNC
    Friend WithEvents OptionFive As RENLEVO1.RadioButtonNC
    Friend WithEvents OptionTwo As RENLEVO1.RadioButtonNC
    Friend WithEvents SecondInputBox As RENLEVO1.TextBoxNC
    Friend WithEvents OptionOne As RENLEVO1.RadioButtonNC
    Friend WithEvents OptionFour As RENLEVO1.RadioButtonNC
    Friend WithEvents SidePanel As RENLEVO1.PanelNC
    Friend WithEvents Label3 As RENLEVO1.LabelNC
    Friend WithEvents OptionSeven As RENLEVO1.RadioButtonNC
    Friend WithEvents RB_FixedWidth As RENLEVO1.RadioButtonNC
    Friend WithEvents Label7 As RENLEVO1.LabelNC
    Friend WithEvents FootnoteLabel As RENLEVO1.LabelNC
    Friend WithEvents ContentPanel As RENLEVO1.PanelNC
    Friend WithEvents ApplyButton As RENLEVO1.ButtonNC
    Friend Shadows WithEvents CancelButton As RENLEVO1.ButtonNC

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim EnhancedColumnHeaderRenderer1 As FarPoint.Win.Spread.CellType.EnhancedColumnHeaderRenderer = New FarPoint.Win.Spread.CellType.EnhancedColumnHeaderRenderer()
        Dim EnhancedColumnHeaderRenderer2 As FarPoint.Win.Spread.CellType.EnhancedColumnHeaderRenderer = New FarPoint.Win.Spread.CellType.EnhancedColumnHeaderRenderer()
        Dim EnhancedColumnHeaderRenderer3 As FarPoint.Win.Spread.CellType.EnhancedColumnHeaderRenderer = New FarPoint.Win.Spread.CellType.EnhancedColumnHeaderRenderer()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImportForm))
        Me.ResetButton = New RENLEVO1.ButtonNC()
        Me.HelpButton = New RENLEVO1.ButtonNC()
        Me.BackPanel = New RENLEVO1.PanelFormBack()
        Me.BorderPanel = New RENLEVO1.PanelBlueBorder()
        Me.TopLabelPanel = New RENLEVO1.PanelLabelTop()
        Me.GB_DataPreview = New RENLEVO1.PanelHeadingUnderlineTop()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GB_Encoding = New RENLEVO1.PanelNC()
        Me.LabelNC1 = New RENLEVO1.LabelNC()
        Me.Label_EncodingErrors = New RENLEVO1.LabelNC()
        Me.Combo_Encoding = New RENLEVO1.ComboBoxNC()
        Me.Label_DataPreviewNotes = New RENLEVO1.LabelNC()
        Me.PanelBlueBorder3 = New RENLEVO1.PanelBlueBorder()
        Me.FPSPreview = New FarPoint.Win.Spread.FpSpread()
        Me.FPSPreview_Sheet1 = New FarPoint.Win.Spread.SheetView()
        Me.GB_ImportInfo = New RENLEVO1.PanelNC()
        Me.Button_ImportSelection = New RENLEVO1.ButtonNC()
        Me.Button_DoNotImportSelection = New RENLEVO1.ButtonNC()
        Me.CheckBox_HideNonImportCols = New RENLEVO1.CheckBoxNC()
        Me.Panel_DataPreviewHeading = New RENLEVO1.PanelNC()
        Me.Label_DataPreviewHeading = New RENLEVO1.LabelNC()
        Me.Button_SelectAllCols = New RENLEVO1.ButtonNC()
        Me.GB_Progress = New RENLEVO1.PanelNC()
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar()
        Me.Label_ImportProgress = New RENLEVO1.LabelNC()
        Me.HeadingPanel = New RENLEVO1.PanelHeadingUnderlineTop()
        Me.AccentBorderPanel = New RENLEVO1.PanelBlueBorder()
        Me.DocumentBox = New System.Windows.Forms.RichTextBox()
        Me.PanelNC2 = New RENLEVO1.PanelNC()
        Me.LogoPicture = New System.Windows.Forms.PictureBox()
        Me.FooterPanel = New RENLEVO1.PanelNC()
        Me.CaptionLabel = New RENLEVO1.LabelNC()
        Me.ItemList = New RENLEVO1.ListBoxNC()
        Me.TablesUpdateBtn = New RENLEVO1.ButtonNC()
        Me.SaveButton = New RENLEVO1.ButtonNC()
        Me.FooterLabel = New RENLEVO1.LabelNC()
        Me.SubheadingPanel = New RENLEVO1.PanelHeadingUnderlineTop()
        Me.ChoiceBox = New RENLEVO1.ComboBoxNC()
        Me.SecondChoiceBox = New RENLEVO1.ComboBoxNC()
        Me.StatusLabel = New RENLEVO1.LabelNC()
        Me.HintLabel = New RENLEVO1.LabelNC()
        Me.RightPanel = New RENLEVO1.PanelNC()
        Me.TitleLabel = New RENLEVO1.LabelNC()
        Me.SubtitleLabel = New RENLEVO1.LabelNC()
        Me.FixedUpdateBtn = New RENLEVO1.ButtonNC()
        Me.InputBox = New RENLEVO1.TextBoxNC()
        Me.LeftPanel = New RENLEVO1.PanelNC()
        Me.NoteLabel = New RENLEVO1.LabelNC()
        Me.OptionSix = New RENLEVO1.RadioButtonNC()
        Me.OptionThree = New RENLEVO1.RadioButtonNC()
        Me.OptionFive = New RENLEVO1.RadioButtonNC()
        Me.OptionTwo = New RENLEVO1.RadioButtonNC()
        Me.SecondInputBox = New RENLEVO1.TextBoxNC()
        Me.OptionOne = New RENLEVO1.RadioButtonNC()
        Me.OptionFour = New RENLEVO1.RadioButtonNC()
        Me.SidePanel = New RENLEVO1.PanelNC()
        Me.Label3 = New RENLEVO1.LabelNC()
        Me.OptionSeven = New RENLEVO1.RadioButtonNC()
        Me.RB_FixedWidth = New RENLEVO1.RadioButtonNC()
        Me.Label7 = New RENLEVO1.LabelNC()
        Me.FootnoteLabel = New RENLEVO1.LabelNC()
        Me.ContentPanel = New RENLEVO1.PanelNC()
        Me.ApplyButton = New RENLEVO1.ButtonNC()
        Me.CancelButton = New RENLEVO1.ButtonNC()
        Me.BackPanel.SuspendLayout()
        Me.BorderPanel.SuspendLayout()
        Me.TopLabelPanel.SuspendLayout()
        Me.GB_DataPreview.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GB_Encoding.SuspendLayout()
        Me.PanelBlueBorder3.SuspendLayout()
        CType(Me.FPSPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FPSPreview_Sheet1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GB_ImportInfo.SuspendLayout()
        Me.Panel_DataPreviewHeading.SuspendLayout()
        Me.GB_Progress.SuspendLayout()
        Me.HeadingPanel.SuspendLayout()
        Me.AccentBorderPanel.SuspendLayout()
        Me.PanelNC2.SuspendLayout()
        CType(Me.LogoPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FooterPanel.SuspendLayout()
        Me.SubheadingPanel.SuspendLayout()
        Me.RightPanel.SuspendLayout()
        Me.LeftPanel.SuspendLayout()
        Me.SidePanel.SuspendLayout()
        Me.ContentPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'EnhancedColumnHeaderRenderer1
        '
        EnhancedColumnHeaderRenderer1.BackColor = System.Drawing.SystemColors.Control
        EnhancedColumnHeaderRenderer1.Font = New System.Drawing.Font(StringTable.GetString(438707), 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        EnhancedColumnHeaderRenderer1.ForeColor = System.Drawing.SystemColors.ControlText
        EnhancedColumnHeaderRenderer1.Name = StringTable.GetString(437864)
        EnhancedColumnHeaderRenderer1.RightToLeft = System.Windows.Forms.RightToLeft.No
        EnhancedColumnHeaderRenderer1.TextRotationAngle = 0.0R
        EnhancedColumnHeaderRenderer1.WordWrap = False
        '
        'EnhancedColumnHeaderRenderer2
        '
        EnhancedColumnHeaderRenderer2.Name = StringTable.GetString(437976)
        EnhancedColumnHeaderRenderer2.TextRotationAngle = 0.0R
        EnhancedColumnHeaderRenderer2.WordWrap = False
        '
        'EnhancedColumnHeaderRenderer3
        '
        EnhancedColumnHeaderRenderer3.BackColor = System.Drawing.SystemColors.Control
        EnhancedColumnHeaderRenderer3.Font = New System.Drawing.Font(StringTable.GetString(438707), 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        EnhancedColumnHeaderRenderer3.ForeColor = System.Drawing.SystemColors.ControlText
        EnhancedColumnHeaderRenderer3.Name = StringTable.GetString(438035)
        EnhancedColumnHeaderRenderer3.RightToLeft = System.Windows.Forms.RightToLeft.No
        EnhancedColumnHeaderRenderer3.TextRotationAngle = 0.0R
        EnhancedColumnHeaderRenderer3.WordWrap = False
        '
        'ResetButton
        '
        Me.ResetButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ResetButton.Location = New System.Drawing.Point(470, 5)
        Me.ResetButton.Margin = New System.Windows.Forms.Padding(5)
        Me.ResetButton.Name = StringTable.GetString(469579)
        Me.ResetButton.Size = New System.Drawing.Size(100, 35)
        Me.ResetButton.TabIndex = 20
        Me.ResetButton.Text = StringTable.GetString(469594)
        Me.ResetButton.UseVisualStyleBackColor = True
        '
        'HelpButton
        '
        Me.HelpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HelpButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.HelpButton.Location = New System.Drawing.Point(260, 5)
        Me.HelpButton.Margin = New System.Windows.Forms.Padding(5)
        Me.HelpButton.Name = StringTable.GetString(5454)
        Me.HelpButton.Size = New System.Drawing.Size(100, 35)
        Me.HelpButton.TabIndex = 18
        Me.HelpButton.Text = StringTable.GetString(44145)
        Me.HelpButton.UseVisualStyleBackColor = True
        '
        'BackPanel
        '
        Me.BackPanel.Controls.Add(Me.BorderPanel)
        Me.BackPanel.Controls.Add(Me.ContentPanel)
        Me.BackPanel.Location = New System.Drawing.Point(0, 0)
        Me.BackPanel.Name = StringTable.GetString(182)
        Me.BackPanel.Padding = New System.Windows.Forms.Padding(5, 5, 5, 0)
        Me.BackPanel.Size = New System.Drawing.Size(685, 1564)
        Me.BackPanel.TabIndex = 109
        '
        'BorderPanel
        '
        Me.BorderPanel.Controls.Add(Me.TopLabelPanel)
        Me.BorderPanel.Location = New System.Drawing.Point(5, 5)
        Me.BorderPanel.Name = StringTable.GetString(211)
        Me.BorderPanel.Padding = New System.Windows.Forms.Padding(1)
        Me.BorderPanel.Size = New System.Drawing.Size(675, 1514)
        Me.BorderPanel.TabIndex = 1
        '
        'TopLabelPanel
        '
        Me.TopLabelPanel.Controls.Add(Me.GB_DataPreview)
        Me.TopLabelPanel.Controls.Add(Me.GB_Progress)
        Me.TopLabelPanel.Controls.Add(Me.HeadingPanel)
        Me.TopLabelPanel.Controls.Add(Me.FooterPanel)
        Me.TopLabelPanel.Controls.Add(Me.SubheadingPanel)
        Me.TopLabelPanel.Controls.Add(Me.RightPanel)
        Me.TopLabelPanel.Controls.Add(Me.LeftPanel)
        Me.TopLabelPanel.Controls.Add(Me.SidePanel)
        Me.TopLabelPanel.LabelText = StringTable.GetString(409576)
        Me.TopLabelPanel.Location = New System.Drawing.Point(1, 1)
        Me.TopLabelPanel.Name = StringTable.GetString(194223)
        Me.TopLabelPanel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 10)
        Me.TopLabelPanel.Size = New System.Drawing.Size(673, 1512)
        Me.TopLabelPanel.TabIndex = 0
        '
        'GB_DataPreview
        '
        Me.GB_DataPreview.BackColor = System.Drawing.Color.Transparent
        Me.GB_DataPreview.Controls.Add(Me.TableLayoutPanel1)
        Me.GB_DataPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GB_DataPreview.LabelText = StringTable.GetString(469609)
        Me.GB_DataPreview.Location = New System.Drawing.Point(11, 1011)
        Me.GB_DataPreview.Name = StringTable.GetString(469684)
        Me.GB_DataPreview.Padding = New System.Windows.Forms.Padding(7, 5, 7, 0)
        Me.GB_DataPreview.Size = New System.Drawing.Size(651, 490)
        Me.GB_DataPreview.TabIndex = 7
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.GB_Encoding, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label_DataPreviewNotes, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.PanelBlueBorder3, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.GB_ImportInfo, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel_DataPreviewHeading, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(8, 24)
        Me.TableLayoutPanel1.Name = StringTable.GetString(147889)
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(635, 465)
        Me.TableLayoutPanel1.TabIndex = 6
        '
        'GB_Encoding
        '
        Me.GB_Encoding.AutoSize = True
        Me.GB_Encoding.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GB_Encoding.Controls.Add(Me.LabelNC1)
        Me.GB_Encoding.Controls.Add(Me.Label_EncodingErrors)
        Me.GB_Encoding.Controls.Add(Me.Combo_Encoding)
        Me.GB_Encoding.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GB_Encoding.Location = New System.Drawing.Point(3, 281)
        Me.GB_Encoding.Name = StringTable.GetString(469713)
        Me.GB_Encoding.Size = New System.Drawing.Size(629, 28)
        Me.GB_Encoding.TabIndex = 22
        '
        'LabelNC1
        '
        Me.LabelNC1.AutoSize = True
        Me.LabelNC1.Location = New System.Drawing.Point(-2, 7)
        Me.LabelNC1.Name = StringTable.GetString(500)
        Me.LabelNC1.Size = New System.Drawing.Size(132, 16)
        Me.LabelNC1.TabIndex = 110
        Me.LabelNC1.Text = StringTable.GetString(469736)
        '
        'Label_EncodingErrors
        '
        Me.Label_EncodingErrors.AutoSize = True
        Me.Label_EncodingErrors.ForeColor = System.Drawing.Color.Red
        Me.Label_EncodingErrors.Location = New System.Drawing.Point(435, 7)
        Me.Label_EncodingErrors.Name = StringTable.GetString(469779)
        Me.Label_EncodingErrors.Size = New System.Drawing.Size(152, 16)
        Me.Label_EncodingErrors.TabIndex = 109
        Me.Label_EncodingErrors.Text = StringTable.GetString(469820)
        Me.Label_EncodingErrors.Visible = False
        '
        'Combo_Encoding
        '
        Me.Combo_Encoding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Combo_Encoding.FormattingEnabled = True
        Me.Combo_Encoding.Location = New System.Drawing.Point(136, 4)
        Me.Combo_Encoding.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.Combo_Encoding.MaxDropDownItems = 16
        Me.Combo_Encoding.Name = StringTable.GetString(469869)
        Me.Combo_Encoding.Size = New System.Drawing.Size(279, 24)
        Me.Combo_Encoding.TabIndex = 2
        '
        'Label_DataPreviewNotes
        '
        Me.Label_DataPreviewNotes.AutoSize = True
        Me.Label_DataPreviewNotes.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label_DataPreviewNotes.Location = New System.Drawing.Point(0, 350)
        Me.Label_DataPreviewNotes.Margin = New System.Windows.Forms.Padding(0)
        Me.Label_DataPreviewNotes.Name = StringTable.GetString(469898)
        Me.Label_DataPreviewNotes.Padding = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.Label_DataPreviewNotes.Size = New System.Drawing.Size(635, 115)
        Me.Label_DataPreviewNotes.TabIndex = 14
        Me.Label_DataPreviewNotes.Text = resources.GetString(StringTable.GetString(469943))
        '
        'PanelBlueBorder3
        '
        Me.PanelBlueBorder3.Controls.Add(Me.FPSPreview)
        Me.PanelBlueBorder3.Location = New System.Drawing.Point(4, 29)
        Me.PanelBlueBorder3.Margin = New System.Windows.Forms.Padding(4, 0, 0, 0)
        Me.PanelBlueBorder3.Name = StringTable.GetString(43654)
        Me.PanelBlueBorder3.Padding = New System.Windows.Forms.Padding(1)
        Me.PanelBlueBorder3.Size = New System.Drawing.Size(631, 249)
        Me.PanelBlueBorder3.TabIndex = 3
        '
        'FPSPreview
        '
        Me.FPSPreview.AccessibleDescription = StringTable.GetString(469998)
        Me.FPSPreview.AllowUndo = False
        Me.FPSPreview.AllowUserZoom = False
        Me.FPSPreview.AutoClipboard = False
        Me.FPSPreview.BorderCollapse = FarPoint.Win.Spread.BorderCollapse.Separate
        Me.FPSPreview.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.FPSPreview.CellNoteIndicatorVisible = False
        Me.FPSPreview.ClipboardOptions = FarPoint.Win.Spread.ClipboardOptions.NoHeaders
        Me.FPSPreview.ColumnSplitBoxPolicy = CType(1, FarPoint.Win.Spread.SplitBoxPolicy)
        Me.FPSPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FPSPreview.EnableCrossSheetReference = False
        Me.FPSPreview.Location = New System.Drawing.Point(1, 1)
        Me.FPSPreview.Name = StringTable.GetString(470073)
        Me.FPSPreview.RowSplitBoxPolicy = CType(1, FarPoint.Win.Spread.SplitBoxPolicy)
        Me.FPSPreview.ScrollBarTrackPolicy = FarPoint.Win.Spread.ScrollBarTrackPolicy.Both
        Me.FPSPreview.SelectionBlockOptions = FarPoint.Win.Spread.SelectionBlockOptions.Columns
        Me.FPSPreview.Sheets.AddRange(New FarPoint.Win.Spread.SheetView() {Me.FPSPreview_Sheet1})
        Me.FPSPreview.Size = New System.Drawing.Size(629, 247)
        Me.FPSPreview.SuspendAnimations = True
        Me.FPSPreview.TabIndex = DefaultPreviewRows
        '
        'FPSPreview_Sheet1
        '
        Me.FPSPreview_Sheet1.Reset()
        Me.FPSPreview_Sheet1.SheetName = StringTable.GetString(122020)
        Me.FPSPreview_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
        Me.FPSPreview_Sheet1.ColumnCount = 100
        Me.FPSPreview_Sheet1.RowCount = 100
        Me.FPSPreview_Sheet1.AutoCalculation = False
        Me.FPSPreview_Sheet1.AutoUpdateNotes = False
        Me.FPSPreview_Sheet1.ColumnFooter.Columns.Default.Resizable = True
        Me.FPSPreview_Sheet1.ColumnHeader.Columns.Default.Resizable = True
        Me.FPSPreview_Sheet1.ColumnHeader.DefaultStyle.NoteIndicatorColor = System.Drawing.Color.Red
        Me.FPSPreview_Sheet1.ColumnHeader.DefaultStyle.Parent = StringTable.GetString(437648)
        Me.FPSPreview_Sheet1.ColumnHeader.DefaultStyle.Renderer = EnhancedColumnHeaderRenderer3
        Me.FPSPreview_Sheet1.Columns.Default.Resizable = True
        Me.FPSPreview_Sheet1.DefaultStyle.NoteIndicatorColor = System.Drawing.Color.Red
        Me.FPSPreview_Sheet1.DefaultStyle.Parent = StringTable.GetString(437833)
        Me.FPSPreview_Sheet1.DefaultStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
        Me.FPSPreview_Sheet1.RowHeader.Cells.Get(0, 0).Value = StringTable.GetString(470094)
        Me.FPSPreview_Sheet1.RowHeader.Cells.Get(1, 0).Value = StringTable.GetString(454440)
        Me.FPSPreview_Sheet1.RowHeader.Cells.Get(2, 0).Value = StringTable.GetString(28070)
        Me.FPSPreview_Sheet1.RowHeader.Cells.Get(3, 0).Value = StringTable.GetString(20296)
        Me.FPSPreview_Sheet1.RowHeader.Cells.Get(4, 0).Value = StringTable.GetString(20302)
        Me.FPSPreview_Sheet1.RowHeader.Columns.Default.Resizable = False
        Me.FPSPreview_Sheet1.RowHeader.Columns.Get(0).Width = 103.0!
        Me.FPSPreview_Sheet1.RowHeader.Rows.Default.Resizable = False
        Me.FPSPreview_Sheet1.Rows.Default.Resizable = False
        Me.FPSPreview_Sheet1.Rows.Get(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General
        Me.FPSPreview_Sheet1.Rows.Get(0).Label = StringTable.GetString(470094)
        Me.FPSPreview_Sheet1.SelectionPolicy = FarPoint.Win.Spread.Model.SelectionPolicy.MultiRange
        Me.FPSPreview_Sheet1.SelectionUnit = FarPoint.Win.Spread.Model.SelectionUnit.Column
        Me.FPSPreview_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.A1
        '
        'GB_ImportInfo
        '
        Me.GB_ImportInfo.AutoSize = True
        Me.GB_ImportInfo.BackColor = System.Drawing.Color.Transparent
        Me.GB_ImportInfo.Controls.Add(Me.Button_ImportSelection)
        Me.GB_ImportInfo.Controls.Add(Me.Button_DoNotImportSelection)
        Me.GB_ImportInfo.Controls.Add(Me.CheckBox_HideNonImportCols)
        Me.GB_ImportInfo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GB_ImportInfo.Location = New System.Drawing.Point(3, 315)
        Me.GB_ImportInfo.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.GB_ImportInfo.Name = StringTable.GetString(470109)
        Me.GB_ImportInfo.Size = New System.Drawing.Size(632, 32)
        Me.GB_ImportInfo.TabIndex = 3
        '
        'Button_ImportSelection
        '
        Me.Button_ImportSelection.Location = New System.Drawing.Point(0, 0)
        Me.Button_ImportSelection.Name = StringTable.GetString(470136)
        Me.Button_ImportSelection.Size = New System.Drawing.Size(215, 29)
        Me.Button_ImportSelection.TabIndex = 1
        Me.Button_ImportSelection.Text = StringTable.GetString(470181)
        Me.Button_ImportSelection.UseVisualStyleBackColor = True
        '
        'Button_DoNotImportSelection
        '
        Me.Button_DoNotImportSelection.Location = New System.Drawing.Point(218, 0)
        Me.Button_DoNotImportSelection.Name = StringTable.GetString(470228)
        Me.Button_DoNotImportSelection.Size = New System.Drawing.Size(215, 29)
        Me.Button_DoNotImportSelection.TabIndex = 2
        Me.Button_DoNotImportSelection.Text = StringTable.GetString(470283)
        Me.Button_DoNotImportSelection.UseVisualStyleBackColor = True
        '
        'CheckBox_HideNonImportCols
        '
        Me.CheckBox_HideNonImportCols.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBox_HideNonImportCols.AutoSize = True
        Me.CheckBox_HideNonImportCols.Location = New System.Drawing.Point(451, 0)
        Me.CheckBox_HideNonImportCols.Name = StringTable.GetString(470344)
        Me.CheckBox_HideNonImportCols.Size = New System.Drawing.Size(187, 20)
        Me.CheckBox_HideNonImportCols.TabIndex = 3
        Me.CheckBox_HideNonImportCols.Text = StringTable.GetString(470397)
        Me.CheckBox_HideNonImportCols.UseVisualStyleBackColor = True
        '
        'Panel_DataPreviewHeading
        '
        Me.Panel_DataPreviewHeading.AutoSize = True
        Me.Panel_DataPreviewHeading.Controls.Add(Me.Label_DataPreviewHeading)
        Me.Panel_DataPreviewHeading.Controls.Add(Me.Button_SelectAllCols)
        Me.Panel_DataPreviewHeading.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel_DataPreviewHeading.Location = New System.Drawing.Point(3, 0)
        Me.Panel_DataPreviewHeading.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.Panel_DataPreviewHeading.Name = StringTable.GetString(470448)
        Me.Panel_DataPreviewHeading.Size = New System.Drawing.Size(632, 29)
        Me.Panel_DataPreviewHeading.TabIndex = 1
        '
        'Label_DataPreviewHeading
        '
        Me.Label_DataPreviewHeading.AutoSize = True
        Me.Label_DataPreviewHeading.Location = New System.Drawing.Point(0, 9)
        Me.Label_DataPreviewHeading.Margin = New System.Windows.Forms.Padding(0)
        Me.Label_DataPreviewHeading.Name = StringTable.GetString(470497)
        Me.Label_DataPreviewHeading.Padding = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.Label_DataPreviewHeading.Size = New System.Drawing.Size(402, 19)
        Me.Label_DataPreviewHeading.TabIndex = 4
        Me.Label_DataPreviewHeading.Text = StringTable.GetString(470546)
        '
        'Button_SelectAllCols
        '
        Me.Button_SelectAllCols.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_SelectAllCols.Location = New System.Drawing.Point(504, 0)
        Me.Button_SelectAllCols.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.Button_SelectAllCols.Name = StringTable.GetString(470680)
        Me.Button_SelectAllCols.Size = New System.Drawing.Size(128, 29)
        Me.Button_SelectAllCols.TabIndex = 12
        Me.Button_SelectAllCols.Text = StringTable.GetString(470721)
        Me.Button_SelectAllCols.UseVisualStyleBackColor = True
        '
        'GB_Progress
        '
        Me.GB_Progress.Controls.Add(Me.ProgressBar2)
        Me.GB_Progress.Controls.Add(Me.Label_ImportProgress)
        Me.GB_Progress.Dock = System.Windows.Forms.DockStyle.Top
        Me.GB_Progress.Location = New System.Drawing.Point(11, 913)
        Me.GB_Progress.Name = StringTable.GetString(470758)
        Me.GB_Progress.Size = New System.Drawing.Size(651, 98)
        Me.GB_Progress.TabIndex = 8
        '
        'ProgressBar2
        '
        Me.ProgressBar2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar2.Location = New System.Drawing.Point(13, 48)
        Me.ProgressBar2.MarqueeAnimationSpeed = DefaultPreviewRows
        Me.ProgressBar2.Name = StringTable.GetString(470781)
        Me.ProgressBar2.Size = New System.Drawing.Size(624, 30)
        Me.ProgressBar2.Step = 20
        Me.ProgressBar2.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.ProgressBar2.TabIndex = 2
        '
        'Label_ImportProgress
        '
        Me.Label_ImportProgress.AutoSize = True
        Me.Label_ImportProgress.Location = New System.Drawing.Point(10, 18)
        Me.Label_ImportProgress.Name = StringTable.GetString(470806)
        Me.Label_ImportProgress.Size = New System.Drawing.Size(84, 16)
        Me.Label_ImportProgress.TabIndex = 0
        Me.Label_ImportProgress.Text = StringTable.GetString(470847)
        '
        'HeadingPanel
        '
        Me.HeadingPanel.BackColor = System.Drawing.Color.White
        Me.HeadingPanel.Controls.Add(Me.AccentBorderPanel)
        Me.HeadingPanel.Controls.Add(Me.PanelNC2)
        Me.HeadingPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeadingPanel.LabelText = StringTable.GetString(470876)
        Me.HeadingPanel.Location = New System.Drawing.Point(11, 713)
        Me.HeadingPanel.Name = StringTable.GetString(470951)
        Me.HeadingPanel.Padding = New System.Windows.Forms.Padding(0, 4, 10, 10)
        Me.HeadingPanel.Size = New System.Drawing.Size(651, 200)
        Me.HeadingPanel.TabIndex = 6
        '
        'AccentBorderPanel
        '
        Me.AccentBorderPanel.Controls.Add(Me.DocumentBox)
        Me.AccentBorderPanel.Location = New System.Drawing.Point(30, 23)
        Me.AccentBorderPanel.Name = StringTable.GetString(7023)
        Me.AccentBorderPanel.Padding = New System.Windows.Forms.Padding(1)
        Me.AccentBorderPanel.Size = New System.Drawing.Size(610, 166)
        Me.AccentBorderPanel.TabIndex = 103
        '
        'DocumentBox
        '
        Me.DocumentBox.BackColor = System.Drawing.Color.White
        Me.DocumentBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DocumentBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.DocumentBox.DetectUrls = False
        Me.DocumentBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DocumentBox.Font = New System.Drawing.Font(StringTable.GetString(470974), 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DocumentBox.Location = New System.Drawing.Point(1, 1)
        Me.DocumentBox.Name = StringTable.GetString(374710)
        Me.DocumentBox.ReadOnly = True
        Me.DocumentBox.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedBoth
        Me.DocumentBox.Size = New System.Drawing.Size(608, 164)
        Me.DocumentBox.TabIndex = 101
        Me.DocumentBox.Text = ""
        Me.DocumentBox.WordWrap = False
        '
        'PanelNC2
        '
        Me.PanelNC2.Controls.Add(Me.LogoPicture)
        Me.PanelNC2.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelNC2.Location = New System.Drawing.Point(1, 23)
        Me.PanelNC2.Name = StringTable.GetString(244)
        Me.PanelNC2.Padding = New System.Windows.Forms.Padding(0, 1, 0, 21)
        Me.PanelNC2.Size = New System.Drawing.Size(29, 166)
        Me.PanelNC2.TabIndex = 105
        '
        'LogoPicture
        '
        Me.LogoPicture.BackColor = System.Drawing.Color.Transparent
        Me.LogoPicture.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LogoPicture.Location = New System.Drawing.Point(0, 1)
        Me.LogoPicture.Name = StringTable.GetString(470997)
        Me.LogoPicture.Size = New System.Drawing.Size(29, 144)
        Me.LogoPicture.TabIndex = 102
        Me.LogoPicture.TabStop = False
        '
        'FooterPanel
        '
        Me.FooterPanel.AutoSize = True
        Me.FooterPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FooterPanel.Controls.Add(Me.CaptionLabel)
        Me.FooterPanel.Controls.Add(Me.ItemList)
        Me.FooterPanel.Controls.Add(Me.TablesUpdateBtn)
        Me.FooterPanel.Controls.Add(Me.SaveButton)
        Me.FooterPanel.Controls.Add(Me.FooterLabel)
        Me.FooterPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.FooterPanel.Location = New System.Drawing.Point(11, 514)
        Me.FooterPanel.Name = StringTable.GetString(471022)
        Me.FooterPanel.Size = New System.Drawing.Size(651, 199)
        Me.FooterPanel.TabIndex = 5
        '
        'CaptionLabel
        '
        Me.CaptionLabel.AutoSize = True
        Me.CaptionLabel.Location = New System.Drawing.Point(-3, 11)
        Me.CaptionLabel.Margin = New System.Windows.Forms.Padding(5)
        Me.CaptionLabel.Name = StringTable.GetString(45454)
        Me.CaptionLabel.Size = New System.Drawing.Size(152, 16)
        Me.CaptionLabel.TabIndex = 0
        Me.CaptionLabel.Text = StringTable.GetString(471039)
        '
        'ItemList
        '
        Me.ItemList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemList.FormattingEnabled = True
        Me.ItemList.HorizontalScrollbar = True
        Me.ItemList.ItemHeight = 16
        Me.ItemList.Location = New System.Drawing.Point(0, 31)
        Me.ItemList.Margin = New System.Windows.Forms.Padding(5, 5, 5, 15)
        Me.ItemList.MultiColumn = True
        Me.ItemList.Name = StringTable.GetString(471092)
        Me.ItemList.Size = New System.Drawing.Size(643, 116)
        Me.ItemList.TabIndex = 1
        '
        'TablesUpdateBtn
        '
        Me.TablesUpdateBtn.Location = New System.Drawing.Point(0, 153)
        Me.TablesUpdateBtn.Margin = New System.Windows.Forms.Padding(5)
        Me.TablesUpdateBtn.Name = StringTable.GetString(471111)
        Me.TablesUpdateBtn.Size = New System.Drawing.Size(162, 29)
        Me.TablesUpdateBtn.TabIndex = 106
        Me.TablesUpdateBtn.Text = StringTable.GetString(471142)
        Me.TablesUpdateBtn.UseVisualStyleBackColor = True
        '
        'SaveButton
        '
        Me.SaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SaveButton.Location = New System.Drawing.Point(540, 1)
        Me.SaveButton.Margin = New System.Windows.Forms.Padding(5)
        Me.SaveButton.Name = StringTable.GetString(471181)
        Me.SaveButton.Size = New System.Drawing.Size(104, 30)
        Me.SaveButton.TabIndex = 2
        Me.SaveButton.Text = StringTable.GetString(471206)
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'FooterLabel
        '
        Me.FooterLabel.AutoSize = True
        Me.FooterLabel.Location = New System.Drawing.Point(169, 152)
        Me.FooterLabel.Margin = New System.Windows.Forms.Padding(5, 5, 5, 15)
        Me.FooterLabel.MaximumSize = New System.Drawing.Size(450, 0)
        Me.FooterLabel.Name = StringTable.GetString(14194)
        Me.FooterLabel.Size = New System.Drawing.Size(450, 32)
        Me.FooterLabel.TabIndex = 105
        Me.FooterLabel.Text = StringTable.GetString(471229)
        '
        'SubheadingPanel
        '
        Me.SubheadingPanel.BackColor = System.Drawing.Color.Transparent
        Me.SubheadingPanel.Controls.Add(Me.ChoiceBox)
        Me.SubheadingPanel.Controls.Add(Me.SecondChoiceBox)
        Me.SubheadingPanel.Controls.Add(Me.StatusLabel)
        Me.SubheadingPanel.Controls.Add(Me.HintLabel)
        Me.SubheadingPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.SubheadingPanel.LabelText = StringTable.GetString(425295)
        Me.SubheadingPanel.Location = New System.Drawing.Point(11, 406)
        Me.SubheadingPanel.Name = StringTable.GetString(471441)
        Me.SubheadingPanel.Size = New System.Drawing.Size(651, 108)
        Me.SubheadingPanel.TabIndex = 4
        '
        'ChoiceBox
        '
        Me.ChoiceBox.FormattingEnabled = True
        Me.ChoiceBox.Items.AddRange(New Object() {StringTable.GetString(28070), StringTable.GetString(20296), StringTable.GetString(20302), StringTable.GetString(28073), StringTable.GetString(20305), StringTable.GetString(28076), StringTable.GetString(28079), StringTable.GetString(20308), StringTable.GetString(91637), StringTable.GetString(20311), StringTable.GetString(91645), StringTable.GetString(5602)})
        Me.ChoiceBox.Location = New System.Drawing.Point(241, 29)
        Me.ChoiceBox.Margin = New System.Windows.Forms.Padding(5)
        Me.ChoiceBox.Name = StringTable.GetString(471468)
        Me.ChoiceBox.Size = New System.Drawing.Size(128, 24)
        Me.ChoiceBox.TabIndex = 3
        Me.ChoiceBox.Text = StringTable.GetString(28070)
        '
        'SecondChoiceBox
        '
        Me.SecondChoiceBox.FormattingEnabled = True
        Me.SecondChoiceBox.Items.AddRange(New Object() {StringTable.GetString(165885), StringTable.GetString(28070), StringTable.GetString(20296), StringTable.GetString(20302), StringTable.GetString(28073), StringTable.GetString(20305), StringTable.GetString(28076), StringTable.GetString(28079), StringTable.GetString(20308), StringTable.GetString(91637), StringTable.GetString(20311), StringTable.GetString(91645), StringTable.GetString(5602)})
        Me.SecondChoiceBox.Location = New System.Drawing.Point(241, 63)
        Me.SecondChoiceBox.Margin = New System.Windows.Forms.Padding(5)
        Me.SecondChoiceBox.Name = StringTable.GetString(471497)
        Me.SecondChoiceBox.Size = New System.Drawing.Size(128, 24)
        Me.SecondChoiceBox.TabIndex = 5
        Me.SecondChoiceBox.Text = StringTable.GetString(165885)
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(5, 32)
        Me.StatusLabel.Margin = New System.Windows.Forms.Padding(5)
        Me.StatusLabel.Name = StringTable.GetString(45108)
        Me.StatusLabel.Size = New System.Drawing.Size(173, 16)
        Me.StatusLabel.TabIndex = 2
        Me.StatusLabel.Text = StringTable.GetString(471526)
        '
        'HintLabel
        '
        Me.HintLabel.AutoSize = True
        Me.HintLabel.Location = New System.Drawing.Point(5, 66)
        Me.HintLabel.Margin = New System.Windows.Forms.Padding(5)
        Me.HintLabel.Name = StringTable.GetString(45144)
        Me.HintLabel.Size = New System.Drawing.Size(207, 16)
        Me.HintLabel.TabIndex = 4
        Me.HintLabel.Text = StringTable.GetString(471583)
        '
        'RightPanel
        '
        Me.RightPanel.AutoSize = True
        Me.RightPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.RightPanel.BackColor = System.Drawing.Color.Transparent
        Me.RightPanel.Controls.Add(Me.TitleLabel)
        Me.RightPanel.Controls.Add(Me.SubtitleLabel)
        Me.RightPanel.Controls.Add(Me.FixedUpdateBtn)
        Me.RightPanel.Controls.Add(Me.InputBox)
        Me.RightPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.RightPanel.Location = New System.Drawing.Point(11, 262)
        Me.RightPanel.Name = StringTable.GetString(425911)
        Me.RightPanel.Size = New System.Drawing.Size(651, 144)
        Me.RightPanel.TabIndex = 3
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Location = New System.Drawing.Point(169, 110)
        Me.TitleLabel.Margin = New System.Windows.Forms.Padding(5, 5, 5, 15)
        Me.TitleLabel.MaximumSize = New System.Drawing.Size(470, 0)
        Me.TitleLabel.MinimumSize = New System.Drawing.Size(470, 0)
        Me.TitleLabel.Name = StringTable.GetString(426101)
        Me.TitleLabel.Size = New System.Drawing.Size(470, 16)
        Me.TitleLabel.TabIndex = 104
        Me.TitleLabel.Text = StringTable.GetString(426136)
        '
        'SubtitleLabel
        '
        Me.SubtitleLabel.AutoSize = True
        Me.SubtitleLabel.Location = New System.Drawing.Point(-3, 0)
        Me.SubtitleLabel.Margin = New System.Windows.Forms.Padding(5)
        Me.SubtitleLabel.Name = StringTable.GetString(41449)
        Me.SubtitleLabel.Size = New System.Drawing.Size(273, 16)
        Me.SubtitleLabel.TabIndex = 0
        Me.SubtitleLabel.Text = StringTable.GetString(471648)
        '
        'FixedUpdateBtn
        '
        Me.FixedUpdateBtn.Location = New System.Drawing.Point(-1, 110)
        Me.FixedUpdateBtn.Margin = New System.Windows.Forms.Padding(5)
        Me.FixedUpdateBtn.Name = StringTable.GetString(471749)
        Me.FixedUpdateBtn.Size = New System.Drawing.Size(162, 29)
        Me.FixedUpdateBtn.TabIndex = 2
        Me.FixedUpdateBtn.Text = StringTable.GetString(471142)
        Me.FixedUpdateBtn.UseVisualStyleBackColor = True
        '
        'InputBox
        '
        Me.InputBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InputBox.Location = New System.Drawing.Point(0, 20)
        Me.InputBox.Margin = New System.Windows.Forms.Padding(5)
        Me.InputBox.Multiline = True
        Me.InputBox.Name = StringTable.GetString(471778)
        Me.InputBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.InputBox.Size = New System.Drawing.Size(650, 80)
        Me.InputBox.TabIndex = 1
        Me.InputBox.Text = StringTable.GetString(471797)
        '
        'LeftPanel
        '
        Me.LeftPanel.BackColor = System.Drawing.Color.Transparent
        Me.LeftPanel.Controls.Add(Me.NoteLabel)
        Me.LeftPanel.Controls.Add(Me.OptionSix)
        Me.LeftPanel.Controls.Add(Me.OptionThree)
        Me.LeftPanel.Controls.Add(Me.OptionFive)
        Me.LeftPanel.Controls.Add(Me.OptionTwo)
        Me.LeftPanel.Controls.Add(Me.SecondInputBox)
        Me.LeftPanel.Controls.Add(Me.OptionOne)
        Me.LeftPanel.Controls.Add(Me.OptionFour)
        Me.LeftPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.LeftPanel.Location = New System.Drawing.Point(11, 141)
        Me.LeftPanel.Name = StringTable.GetString(426195)
        Me.LeftPanel.Size = New System.Drawing.Size(651, 121)
        Me.LeftPanel.TabIndex = 2
        '
        'NoteLabel
        '
        Me.NoteLabel.AutoSize = True
        Me.NoteLabel.Location = New System.Drawing.Point(-3, 0)
        Me.NoteLabel.Margin = New System.Windows.Forms.Padding(5)
        Me.NoteLabel.Name = StringTable.GetString(45376)
        Me.NoteLabel.Size = New System.Drawing.Size(350, 16)
        Me.NoteLabel.TabIndex = 101
        Me.NoteLabel.Text = StringTable.GetString(471812)
        '
        'OptionSix
        '
        Me.OptionSix.AutoSize = True
        Me.OptionSix.Location = New System.Drawing.Point(124, 26)
        Me.OptionSix.Margin = New System.Windows.Forms.Padding(5)
        Me.OptionSix.Name = StringTable.GetString(471937)
        Me.OptionSix.Size = New System.Drawing.Size(102, 20)
        Me.OptionSix.TabIndex = 3
        Me.OptionSix.Text = StringTable.GetString(471960)
        Me.OptionSix.UseVisualStyleBackColor = True
        '
        'OptionThree
        '
        Me.OptionThree.AutoSize = True
        Me.OptionThree.Location = New System.Drawing.Point(20, 53)
        Me.OptionThree.Margin = New System.Windows.Forms.Padding(5)
        Me.OptionThree.Name = StringTable.GetString(426539)
        Me.OptionThree.Size = New System.Drawing.Size(51, 20)
        Me.OptionThree.TabIndex = 1
        Me.OptionThree.Text = StringTable.GetString(426552)
        Me.OptionThree.UseVisualStyleBackColor = True
        '
        'OptionFive
        '
        Me.OptionFive.AutoSize = True
        Me.OptionFive.Checked = True
        Me.OptionFive.Location = New System.Drawing.Point(20, 26)
        Me.OptionFive.Margin = New System.Windows.Forms.Padding(5)
        Me.OptionFive.Name = StringTable.GetString(426372)
        Me.OptionFive.Size = New System.Drawing.Size(73, 20)
        Me.OptionFive.TabIndex = 0
        Me.OptionFive.TabStop = True
        Me.OptionFive.Text = StringTable.GetString(426389)
        Me.OptionFive.UseVisualStyleBackColor = True
        '
        'OptionTwo
        '
        Me.OptionTwo.AutoSize = True
        Me.OptionTwo.Location = New System.Drawing.Point(20, 80)
        Me.OptionTwo.Margin = New System.Windows.Forms.Padding(5)
        Me.OptionTwo.Name = StringTable.GetString(426448)
        Me.OptionTwo.Size = New System.Drawing.Size(64, 20)
        Me.OptionTwo.TabIndex = 2
        Me.OptionTwo.Text = StringTable.GetString(426465)
        Me.OptionTwo.UseVisualStyleBackColor = True
        '
        'SecondInputBox
        '
        Me.SecondInputBox.Location = New System.Drawing.Point(199, 79)
        Me.SecondInputBox.Margin = New System.Windows.Forms.Padding(5)
        Me.SecondInputBox.Name = StringTable.GetString(471985)
        Me.SecondInputBox.Size = New System.Drawing.Size(49, 24)
        Me.SecondInputBox.TabIndex = 6
        '
        'OptionOne
        '
        Me.OptionOne.AutoSize = True
        Me.OptionOne.Location = New System.Drawing.Point(124, 80)
        Me.OptionOne.Margin = New System.Windows.Forms.Padding(5)
        Me.OptionOne.Name = StringTable.GetString(426507)
        Me.OptionOne.Size = New System.Drawing.Size(66, 20)
        Me.OptionOne.TabIndex = 5
        Me.OptionOne.Text = StringTable.GetString(472020)
        Me.OptionOne.UseVisualStyleBackColor = True
        '
        'OptionFour
        '
        Me.OptionFour.AutoSize = True
        Me.OptionFour.Location = New System.Drawing.Point(124, 53)
        Me.OptionFour.Margin = New System.Windows.Forms.Padding(5)
        Me.OptionFour.Name = StringTable.GetString(426402)
        Me.OptionFour.Size = New System.Drawing.Size(88, 20)
        Me.OptionFour.TabIndex = 4
        Me.OptionFour.Text = StringTable.GetString(426427)
        Me.OptionFour.UseVisualStyleBackColor = True
        '
        'SidePanel
        '
        Me.SidePanel.BackColor = System.Drawing.Color.Transparent
        Me.SidePanel.Controls.Add(Me.Label3)
        Me.SidePanel.Controls.Add(Me.OptionSeven)
        Me.SidePanel.Controls.Add(Me.RB_FixedWidth)
        Me.SidePanel.Controls.Add(Me.Label7)
        Me.SidePanel.Controls.Add(Me.FootnoteLabel)
        Me.SidePanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanel.Location = New System.Drawing.Point(11, 44)
        Me.SidePanel.Name = StringTable.GetString(472035)
        Me.SidePanel.Size = New System.Drawing.Size(651, 97)
        Me.SidePanel.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(-3, 0)
        Me.Label3.Margin = New System.Windows.Forms.Padding(5)
        Me.Label3.Name = StringTable.GetString(45342)
        Me.Label3.Size = New System.Drawing.Size(287, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = StringTable.GetString(472058)
        '
        'OptionSeven
        '
        Me.OptionSeven.AutoSize = True
        Me.OptionSeven.Checked = True
        Me.OptionSeven.Location = New System.Drawing.Point(20, 26)
        Me.OptionSeven.Margin = New System.Windows.Forms.Padding(5)
        Me.OptionSeven.Name = StringTable.GetString(472161)
        Me.OptionSeven.Size = New System.Drawing.Size(82, 20)
        Me.OptionSeven.TabIndex = 0
        Me.OptionSeven.TabStop = True
        Me.OptionSeven.Text = StringTable.GetString(472186)
        Me.OptionSeven.UseVisualStyleBackColor = True
        '
        'RB_FixedWidth
        '
        Me.RB_FixedWidth.AutoSize = True
        Me.RB_FixedWidth.Location = New System.Drawing.Point(20, 53)
        Me.RB_FixedWidth.Margin = New System.Windows.Forms.Padding(5)
        Me.RB_FixedWidth.Name = StringTable.GetString(472207)
        Me.RB_FixedWidth.Size = New System.Drawing.Size(96, 20)
        Me.RB_FixedWidth.TabIndex = 1
        Me.RB_FixedWidth.Text = StringTable.GetString(472234)
        Me.RB_FixedWidth.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(133, 55)
        Me.Label7.Margin = New System.Windows.Forms.Padding(5)
        Me.Label7.Name = StringTable.GetString(10853)
        Me.Label7.Size = New System.Drawing.Size(381, 16)
        Me.Label7.TabIndex = 5
        Me.Label7.Text = StringTable.GetString(472259)
        '
        'FootnoteLabel
        '
        Me.FootnoteLabel.AutoSize = True
        Me.FootnoteLabel.Location = New System.Drawing.Point(133, 28)
        Me.FootnoteLabel.Margin = New System.Windows.Forms.Padding(5)
        Me.FootnoteLabel.Name = StringTable.GetString(11566)
        Me.FootnoteLabel.Size = New System.Drawing.Size(378, 16)
        Me.FootnoteLabel.TabIndex = 6
        Me.FootnoteLabel.Text = StringTable.GetString(472389)
        '
        'ContentPanel
        '
        Me.ContentPanel.Controls.Add(Me.HelpButton)
        Me.ContentPanel.Controls.Add(Me.ApplyButton)
        Me.ContentPanel.Controls.Add(Me.ResetButton)
        Me.ContentPanel.Controls.Add(Me.CancelButton)
        Me.ContentPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ContentPanel.Location = New System.Drawing.Point(5, 1519)
        Me.ContentPanel.Name = StringTable.GetString(43884)
        Me.ContentPanel.Size = New System.Drawing.Size(675, 45)
        Me.ContentPanel.TabIndex = 2
        '
        'ApplyButton
        '
        Me.ApplyButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ApplyButton.Location = New System.Drawing.Point(365, 5)
        Me.ApplyButton.Margin = New System.Windows.Forms.Padding(5)
        Me.ApplyButton.Name = StringTable.GetString(472512)
        Me.ApplyButton.Size = New System.Drawing.Size(100, 35)
        Me.ApplyButton.TabIndex = 19
        Me.ApplyButton.Text = StringTable.GetString(472527)
        Me.ApplyButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.Location = New System.Drawing.Point(575, 5)
        Me.CancelButton.Margin = New System.Windows.Forms.Padding(5)
        Me.CancelButton.Name = StringTable.GetString(472542)
        Me.CancelButton.Size = New System.Drawing.Size(100, 35)
        Me.CancelButton.TabIndex = 21
        Me.CancelButton.Text = StringTable.GetString(472561)
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'ImportForm
        '
        Me.AcceptButton = Me.ResetButton
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        MyBase.CancelButton = Me.HelpButton
        Me.ClientSize = New System.Drawing.Size(685, 1564)
        Me.Controls.Add(Me.BackPanel)
        Me.MinimizeBox = False
        Me.Name = StringTable.GetString(472576)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = StringTable.GetString(468508)
        Me.BackPanel.ResumeLayout(False)
        Me.BorderPanel.ResumeLayout(False)
        Me.TopLabelPanel.ResumeLayout(False)
        Me.TopLabelPanel.PerformLayout()
        Me.GB_DataPreview.ResumeLayout(False)
        Me.GB_DataPreview.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.GB_Encoding.ResumeLayout(False)
        Me.GB_Encoding.PerformLayout()
        Me.PanelBlueBorder3.ResumeLayout(False)
        CType(Me.FPSPreview, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FPSPreview_Sheet1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GB_ImportInfo.ResumeLayout(False)
        Me.GB_ImportInfo.PerformLayout()
        Me.Panel_DataPreviewHeading.ResumeLayout(False)
        Me.Panel_DataPreviewHeading.PerformLayout()
        Me.GB_Progress.ResumeLayout(False)
        Me.GB_Progress.PerformLayout()
        Me.HeadingPanel.ResumeLayout(False)
        Me.HeadingPanel.PerformLayout()
        Me.AccentBorderPanel.ResumeLayout(False)
        Me.PanelNC2.ResumeLayout(False)
        CType(Me.LogoPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FooterPanel.ResumeLayout(False)
        Me.FooterPanel.PerformLayout()
        Me.SubheadingPanel.ResumeLayout(False)
        Me.SubheadingPanel.PerformLayout()
        Me.RightPanel.ResumeLayout(False)
        Me.RightPanel.PerformLayout()
        Me.LeftPanel.ResumeLayout(False)
        Me.LeftPanel.PerformLayout()
        Me.SidePanel.ResumeLayout(False)
        Me.SidePanel.PerformLayout()
        Me.ContentPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
