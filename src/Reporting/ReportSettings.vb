Imports System.IO
Imports FENBEFEN

Namespace Reporting
''' <summary>
''' Settings and state shared by the whole program: the procedure table, the report page and its
''' fonts and colours, the open windows, the user's folders and lists, and the state of the
''' current run. Where the program reads one value under several names, one field holds it and
''' the other names read and write that field.
''' </summary>
Module ReportSettings

#Region "Types"

    ''' <summary>
    ''' One procedure of the table: its names, help topic, panel and state.
    ''' </summary>
    Public Structure ProcedureInfo
        Public CompIdNum As Integer
        Public ComponentName As String
        Public DateStamp As Date
        Public Description As String
        Public FolderName As String
        Public HasCompareSetting As Integer
        Public HasSortVar As Integer
        Public Heading As String
        Public HelpName As String
        Public IconImage As Image
        Public Image As Image
        Public InMemory As Integer
        Public MissingCode As Integer
        Public Name As String
        Public Number As Integer
        Public Option_CompSelected As Integer
        Public Option_VideoYN As Integer
        ''' <summary>Non-empty for a procedure that has an input panel.</summary>
        Public PanelFile As String
        ''' <summary>InMemory as the panel's close clears it: the panel is no longer held.</summary>
        Public Property PanelShowing As Integer
            Get
                Return InMemory
            End Get
            Set(value As Integer)
                InMemory = value
            End Set
        End Property
        Public proc_abbr As String
        Public ProcName As String
        Public ProcOutlines As String
        Public ShortName As String
        Public Title As String
        Public Topic As MenuSetup.HelpTopic
        Public UseVariable As Integer
    End Structure

    ''' <summary>
    ''' The licence as the program knows it. Nothing in the program sets it, so it stays
    ''' unlicensed with status Unknown; RunProcedure runs procedures in that state and the report
    ''' header shows the trial notice.
    ''' </summary>
    Public NotInheritable Class LicenseInfo
        Public ReadOnly Property IsLicensed As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property LicenseStatus As Edition.StatusCode
            Get
                Return Edition.StatusCode.Unknown
            End Get
        End Property

        Public ReadOnly Property Status As Edition.StatusCode
            Get
                Return LicenseStatus
            End Get
        End Property

        ''' <summary>The expiry date as an OLE Automation date: the trial ends today (no days left).</summary>
        Public ReadOnly Property ExpirationDate As Double
            Get
                Return Date.Today.ToOADate()
            End Get
        End Property

        Public ReadOnly Property ExpiryDate As Double
            Get
                Return ExpirationDate
            End Get
        End Property

        Public ReadOnly Property DaysLeft As Integer
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property EditionName As String
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property LicenseeName As String
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property VersionText As String
            Get
                Return ""
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The report page: its size in lines, the line reached, page breaks and title layout.
    ''' </summary>
    Public NotInheritable Class PageLayoutState
        Public BreakMode As Integer
        Public ColumnCount As Integer
        Public CurrentPage As Integer
        Public FontSize As Integer
        Public HeaderLines As Integer
        Public HeaderState As Integer
        Public IsDelete As Boolean
        Public LastSectionId As Integer
        Public LineCount As Integer
        Public LineSpacing As Integer
        Public LinesPerUnit As Double
        Public LinesPrinted As Integer
        Public MaxRowsPerPage As Integer
        Public NewPagePerTable As Integer
        Public NewPageStarted As Integer
        Public NoSectionBreaks As Boolean
        Public OutputWidth As Integer
        Public PageBreakFlag As Integer
        Public PageBreakPending As Integer
        Public PageCount As Integer
        Public PageLimit As Integer
        Public PageNumber As Integer
        Public PagingEnabled As Integer
        Public RowsPerPage As Integer
        Public RulerApplied As Integer
        Public TitleDone As Boolean
        Public TitleIndent As Integer
        Public TitleNumBumpAtLevel As Integer
        Public TitleSpacing As Integer
    End Class

    ''' <summary>
    ''' State of the report document: its files, templates, recall data and sections.
    ''' </summary>
    Public Structure DocumentState
        Public CurrentTempId As String
        Public FieldNumber As Integer
        Public IsAppended As Integer
        Public LastOpenedFile As String
        Public LastSavedAsFile As String
        Public LastSavedFile As String
        Public LicenseNumber As Integer
        Public MacroFileName As String
        Public Mode As Integer
        Public Option_CompSelected As Integer
        Public OutlineState As Integer
        Public PageNumber As Integer
        Public PublicRelease As Integer
        Public RecallDataControlled As Integer
        Public RecallDataFilename As String
        Public RecallDataID As String
        Public ReportType As Integer
        Public SectionCaption As String
        Public SectionMode As Integer
        Public TemplateFolder As String
        Public TemplateName As String
        Public UseVariable As Integer
        Public ValueCount As Integer
        Public Values() As Object
        Public WindowMode As Integer
    End Structure

    ''' <summary>
    ''' How the screen scales: its resolution in dots per inch, which ScaleFactor holds too, as the
    ''' page-fit zoom's divisors (ReportPrinter.CalculateMargins) expect.
    ''' </summary>
    Public Structure ScreenScaling
        Public CurrentResolutionScale As Single
        Public ScaleFactor As Double
        Public ShowToolbarImages As Boolean
    End Structure

    ''' <summary>
    ''' Which rows and values a data file read takes.
    ''' </summary>
    Public Structure SelectionOptions
        Public AdvancedCount As Integer
        Public AdvancedValue() As Integer
        Public Enabled As Boolean
        Public NumRanges As Integer
        Public RangeHighValue() As Integer
        Public RangeLowValue() As Integer
        Public RowSelection As ImportModels.FileSelection
        Public ValueSelection As ImportModels.FileSelection
    End Structure

    ''' <summary>
    ''' The cell ranges of the grid controls on a panel, filled while a run writes its settings.
    ''' </summary>
    Public NotInheritable Class ControlCellList
        Public Count As Integer
        Public CellInfo() As ControlCell = New ControlCell(0) {}

        Public Sub Reset()
            Count = 0
            CellInfo = New ControlCell(0) {}
        End Sub
    End Class

    Public Structure ControlCell
        Public ColHeading As String
        Public ColMax As Integer
        Public ColMin As Integer
        Public ControlIndex As Integer
        Public RowHeading As String
        Public RowMax As Integer
        Public RowMin As Integer
    End Structure

    ''' <summary>
    ''' The default file of each kind and the folder they are in.
    ''' </summary>
    Public Structure FileDefaultsType
        Public Directory As String
        Public Name() As String
    End Structure

    Public Structure MarginSettings
        Public Bottom As Integer
        Public RightEdge As Integer
    End Structure

    ''' <summary>
    ''' One variable of the data sheet: its name and type (0 for an empty column).
    ''' </summary>
    Public Structure VariableEntry
        Public Name As String
        Public VarType As Integer
    End Structure

    ''' <summary>
    ''' Times of the procedure runs: when the current run began and how long the last one took.
    ''' </summary>
    Public NotInheritable Class RunLog
        Public RunCount As Integer
        Public StartTime As Date
        Public LastDuration As TimeSpan

        Public Sub BeginRun()
            StartTime = Date.Now
        End Sub

        Public Sub EndRun()
            LastDuration = Date.Now - StartTime
            RunCount += 1
        End Sub
    End Class

    ''' <summary>
    ''' A menu entry that opens a procedure (Tag 0 or below -1 in the procedure menus).
    ''' </summary>
    Public NotInheritable Class Shortcut
        Public ProcId As Integer

        Public Sub Execute()
            If ProcId > 0 Then SeriesBuilder.OpenEntryForm(ProcId)
        End Sub
    End Class

    ''' <summary>
    ''' The order in which generated plot points are drawn.
    ''' </summary>
    Public Enum DrawOrderMode
        Symbols = 0
        Bar = 1
    End Enum

#End Region

#Region "Folders"

    ''' <summary>The program's name, as its assembly is named.</summary>
    Public ReadOnly ProgramFolderName As String = Reflection.Assembly.GetExecutingAssembly().GetName().Name

    Public ReadOnly Property MenuName As String
        Get
            Return ProgramFolderName
        End Get
    End Property

    Public ReadOnly Property ProgramTitle As String
        Get
            Return ProgramFolderName
        End Get
    End Property

    Public ReadOnly ProgramDirectory As String = Application.StartupPath
    Public ReadOnly DocumentsDirectory As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

    ''' <summary>The user's folder for the program's files (templates, data, outputs).</summary>
    Public ReadOnly WorkFolder As String = Path.Combine(DocumentsDirectory, ProgramFolderName)
    Public ReadOnly BaseFolder As String = WorkFolder
    Public ReadOnly gdefaultdirectory As String = WorkFolder
    Public ReadOnly DefaultDirectory As String = WorkFolder
    Public SavedDataLoadDir As String = WorkFolder
    Public LastSavedFile As String
    Public FileDefaults As FileDefaultsType = New FileDefaultsType With {.Directory = "", .Name = New String(3) {"", "", "", ""}}

    ''' <summary>The folder for temporary files (pictures, copies, scripts).</summary>
    Public ReadOnly TempFolder As String = Path.Combine(Path.GetTempPath(), ProgramFolderName)
    Public ReadOnly TempDir As String = TempFolder
    Public ReadOnly TempDirectory As String = TempFolder
    Public ReadOnly OutputPath As String = TempFolder
    Public ReadOnly TempExtension As String = ".tmp"

#End Region

#Region "Procedures"

    ''' <summary>
    ''' The procedure table, Procs(1) to Procs(ProcCount); see LoadProcedures.
    ''' </summary>
    Public Procs() As ProcedureInfo = LoadProcedures()

    Public ReadOnly Property ProcCount As Integer
        Get
            Return UBound(Procs)
        End Get
    End Property

    ''' <summary>
    ''' Builds the procedure table from the procedure menu items the panel window and the
    ''' navigator declare. An item named P_nnn_Name stands for procedure nnn
    ''' (MenuSetup.ParseItemValue reads the number the same way); the first such item names the
    ''' procedure. Every procedure reached from the
    ''' menu has an input panel, except the six fixed forms of SeriesBuilder.FormKind. The table
    ''' reaches at least 200, the highest fixed form.
    ''' </summary>
    Private Function LoadProcedures() As ProcedureInfo()
        Dim names As New SortedDictionary(Of Integer, String)
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic
        For Each field As Reflection.FieldInfo In GetType(PanelFrm).GetFields(flags).Concat(GetType(PassForm).GetFields(flags))
            Dim parts() As String = field.Name.TrimStart("_"c).Split("_"c)
            If parts.Length >= 3 AndAlso parts(0) = "P" AndAlso parts(1).Length = 3 AndAlso IsNumeric(parts(1)) Then
                Dim id As Integer = CInt(parts(1))
                If Not names.ContainsKey(id) Then names(id) = String.Join(" ", parts.Skip(2))
            End If
        Next
        Dim table(Math.Max(200, If(names.Count = 0, 0, names.Keys.Max()))) As ProcedureInfo
        For Each entry In names
            With table(entry.Key)
                .Number = entry.Key
                .Name = entry.Value
                .Title = entry.Value
                .ShortName = entry.Value
                .ProcName = entry.Value
                .Description = entry.Value
                .HelpName = entry.Value
                .FolderName = entry.Value
                .proc_abbr = entry.Value
                .Heading = ""
                .ProcOutlines = ""
                If Not [Enum].IsDefined(GetType(SeriesBuilder.FormKind), entry.Key) Then .PanelFile = entry.Value
            End With
        Next
        Return table
    End Function

    ''' <summary>
    ''' The panel window of each procedure, once opened.
    ''' </summary>
    Public PanelForms(Procs.Length - 1) As PanelFrm

    Public ReadOnly Property Panels As PanelFrm()
        Get
            Return PanelForms
        End Get
    End Property

    Public ReadOnly Property VariablePanels As PanelFrm()
        Get
            Return PanelForms
        End Get
    End Property

    Public ReadOnly Property ComponentPanels As PanelFrm()
        Get
            Return PanelForms
        End Get
    End Property

    ''' <summary>Favourite procedures: slot 0 holds the count, the ids follow.</summary>
    Public FavoriteIds() As Integer = DocumentMaintenance.LoadIdList("Favorites")

    ''' <summary>Recently run procedures, newest first: slot 0 holds the count.</summary>
    Public RecentIds() As Integer = DocumentMaintenance.LoadIdList("Recent")

    Public Shortcuts() As Shortcut = {New Shortcut()}

    Public CurrentProc As Integer
    Public CurrentProcId As Integer
    Public LastProcId As Integer
    Public PreviousProcIdNum As Integer
    Public ProcedureActive As Boolean
    Public ProcedureLog As New RunLog()
    ''' <summary>0 idle, 1 during a run, 2 after a second run was turned away.</summary>
    Public ProcedureRunState As Integer
    Public IsBatchMode As Boolean
    Public IsEnding As Boolean
    Public CalculationsOnly As Boolean
    Public NoVarOverlaps As Boolean
    Public SuppressAllOutput As Boolean
    Public SuppressActivate As Boolean
    Public MacroMode As Integer
    Public MacroRunning As Integer
    Public gSendCommand As Integer
    Public FoundEntryThisCall As Integer
    Public BusyState As Integer
    Public LockCount As Integer
    Public LockLevel As Integer
    Public OptSystem As Integer
    Public NumFormsOn As Integer
    Public BlankPanel_UsingIDE As Integer
    Public IgnoreErrorLimits As Boolean
    Public HasCheckedBox As Boolean
    Public CheckedValue As Boolean
    Public DialogDefault As String
    Public ControlList As New ControlCellList()
    Public DocumentInfo As DocumentState

#End Region

#Region "Licence"

    Public ReadOnly Licensing As New LicenseInfo()

    Public ReadOnly Property LicenseNumber As Integer
        Get
            Return DocumentInfo.LicenseNumber
        End Get
    End Property

#End Region

#Region "Windows"

    ''' <summary>The report window (the wide editor) that every procedure writes to.</summary>
    Public EditorHost As OutputFrm

    ''' <summary>The output gallery, which keeps the saved outputs.</summary>
    Public PrimaryOutputFrm As OutputFrm

    Public ReadOnly Property OutputHost As OutputFrm
        Get
            Return PrimaryOutputFrm
        End Get
    End Property

    Public ReadOnly Property ActiveOutput As OutputFrm
        Get
            Return PrimaryOutputFrm
        End Get
    End Property

    ''' <summary>The extra output windows, one for each Window menu slot.</summary>
    Public Const MaxOutputFrms As Integer = 5

    Public OutputFrms(MaxOutputFrms) As OutputFrm

    Public ReadOnly Property Outputs As OutputFrm()
        Get
            Return OutputFrms
        End Get
    End Property

    Public ReadOnly Property SavedOutputs As OutputFrm()
        Get
            Return OutputFrms
        End Get
    End Property

    Private _imageScaling As ScreenScaling

    ''' <summary>
    ''' The screen's scaling, read from the display on first use.
    ''' </summary>
    Public ReadOnly Property ImageScaling As ScreenScaling
        Get
            If _imageScaling.CurrentResolutionScale = 0 Then
                Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                    _imageScaling.CurrentResolutionScale = g.DpiX
                End Using
                _imageScaling.ScaleFactor = _imageScaling.CurrentResolutionScale
                _imageScaling.ShowToolbarImages = True
            End If
            Return _imageScaling
        End Get
    End Property

    Public ShowGrid As Boolean
    Public IsSyncing As Boolean
    Public ShowingOptions As Boolean
    Public DevelopersVersion As Boolean
    Public PasteImageFlag As Integer
    Public LastGraphSize As Integer
    Public ViewValues As Integer
    Public ViewLabel As Integer
    Public ToolBarControl As Integer
    Public StatusBarControl As Integer
    Public CloseFormControl As Integer
    Public EditModeControl As Integer
    Public SortColumnScreen As Integer
    Public RenameOutput As Integer
    Public NoMoreMessage As Integer
    Public GraphicsNum As Integer
    Public NoDataNoticeShown As Boolean
    Public CSFlung As Integer
    Public gNumSavedFiles As Integer
    Public gwarnEMA As Integer
    Public glastreturncode As Integer
    Public skipcheck As Boolean
    Public tfile_count As Integer
    Public tfile_YN As Integer

    Private ReadOnly _closedImages As New HashSet(Of Integer)

    ''' <summary>
    ''' True once the picture numbered index has been closed in the report window.
    ''' </summary>
    Public Property ImageClosed(ByVal index As Integer) As Boolean
        Get
            Return _closedImages.Contains(index)
        End Get
        Set(ByVal value As Boolean)
            If value Then _closedImages.Add(index) Else _closedImages.Remove(index)
        End Set
    End Property

#End Region

#Region "Data sheet"

    ''' <summary>
    ''' The data sheet's variables, from 1: names, upper-case names for look-ups, and entries.
    ''' The data window fills them when data is loaded.
    ''' </summary>
    Public Columns() As String = New String(0) {}
    Public LevelNames() As String = New String(0) {}
    Public VariableNames() As String = New String(0) {}
    Public VariableInfo() As VariableEntry = New VariableEntry(0) {}
    Public VariableCount As Integer
    Public SortOrder() As Integer = New Integer(0) {}

    ''' <summary>The number of columns of the data sheet.</summary>
    Public SheetColumnCount As Integer = 256

    ''' <summary>The number of rows of the data sheet.</summary>
    Public SheetRowCount As Integer

    Public Options As SelectionOptions
    Public FixedTextFileFormat As String
    Public EncodingIndex As Integer
    Public DefaultFormatIndex As Integer
    Public Delimiter As String = ","
    Public FieldDelimiter As String = vbTab
    Public PlaceholderPrefix As String = "#"
    Public CaseGroupMode As Integer
    Public RedrawCaseGroup As Boolean
    Public ParserState As Integer
    Public ParserLoadCount As Integer
    Public MaxNameLength As Integer = 64

#End Region

#Region "Report text and layout"

    ''' <summary>
    ''' Texts of numbered program messages. The program holds no string for them, so each
    ''' reads as a neutral placeholder naming its number.
    ''' </summary>
    Public ReadOnly MessageTexts() As String = Enumerable.Range(0, 600).Select(Function(i) "[" & CStr(i) & "]").ToArray()

    Public ReadOnly Property gcMsg38 As String
        Get
            Return MessageTexts(38)
        End Get
    End Property

    Public ReadOnly Property CorrelationInfo As String
        Get
            Return MessageTexts(38)
        End Get
    End Property

    ''' <summary>Numbered option lists, empty unless a procedure fills them.</summary>
    Public ChoiceLists() As String = Enumerable.Repeat("", 100).ToArray()
    Public Values() As String = Enumerable.Repeat("", 200).ToArray()

    ''' <summary>
    ''' Number formats by the count of decimals: "0", "0.0", "0.00" and so on.
    ''' </summary>
    Public ReadOnly FormatStrings() As String = Enumerable.Range(0, 16).Select(Function(d) If(d = 0, "0", "0." & New String("0"c, d))).ToArray()

    Public ReadOnly Property AltFormatStrings As String()
        Get
            Return FormatStrings
        End Get
    End Property

    Public ReadOnly Property NumberFormats As String()
        Get
            Return FormatStrings
        End Get
    End Property

    Public ReadOnly Property FormatNames As String()
        Get
            Return FormatStrings
        End Get
    End Property

    ''' <summary>
    ''' The text shown where a value cannot be computed (such as 2/sqrt(n) with no residuals).
    ''' </summary>
    Public ReadOnly ValueNotAvailable As String = ""

    Public ReadOnly Property NotAvailableText As String
        Get
            Return ValueNotAvailable
        End Get
    End Property

    Public ReadOnly Property MissingText As String
        Get
            Return ValueNotAvailable
        End Get
    End Property

    Public ReadOnly Property DefaultValueText As String
        Get
            Return ValueNotAvailable
        End Get
    End Property

    Public ReadOnly Property SerialCorrelationCutoff As String
        Get
            Return ValueNotAvailable
        End Get
    End Property

    Public ReadOnly Property MissingValue As String
        Get
            Return ValueNotAvailable
        End Get
    End Property

    Public ReadOnly Property DefaultValue As String
        Get
            Return ValueNotAvailable
        End Get
    End Property

    Public ErrorMessage As String
    Public DescriptionText As String = ""
    Public ShowDescription As Integer
    Public HeaderText As String = ""
    Public HeaderNotes As String = ""
    Public HeaderTitleCount As Integer
    Public HeaderNoteCount As Integer
    Public HeaderDateFlag As Integer
    Public HeaderOptions As Integer
    Public Const PageNumberOption As Integer = 1
    Public HeaderMode As Integer
    Public ShowHeaderText As Integer
    Public ShowLicensee As Integer
    Public ShowFileName As Integer
    Public ShowStatement As Integer

    Public ShowTitles As Integer = 1
    Public ShowTitle As Boolean = True
    Public PrintTitle As Integer = 1
    Public ShowPlotTitle As Integer = 1
    Public ShowSectionTitles As Integer = 1
    Public ShowSectionHeading As Integer = 1
    Public ShowSectionColor As Integer
    Public ShowPower As Integer = 1
    Public TitleStyle As Integer
    Public TitleMode As Integer
    Public IsMainTitle As Boolean
    Public OutputStyle As Integer
    Public OutputLabel1 As String
    Public OutputLabel2 As String
    Public OutputLabel3 As String
    Public PrintProcSettingsFlag As Integer
    Public ReportCount As Integer
    Public ReportStartTime As String
    Public OutputReady As Boolean
    Public AutoSave As Boolean
    Public SilentMode As Boolean
    Public xxDraft As Integer

    ''' <summary>The report page, and its three most used values under their own names.</summary>
    Public ReadOnly PageLayout As New PageLayoutState()

    Public Property OutputWidth As Integer
        Get
            Return PageLayout.OutputWidth
        End Get
        Set(ByVal value As Integer)
            PageLayout.OutputWidth = value
        End Set
    End Property

    Public Property PageLimit As Integer
        Get
            Return PageLayout.PageLimit
        End Get
        Set(ByVal value As Integer)
            PageLayout.PageLimit = value
        End Set
    End Property

    Public Property CurrentPage As Integer
        Get
            Return PageLayout.CurrentPage
        End Get
        Set(ByVal value As Integer)
            PageLayout.CurrentPage = value
        End Set
    End Property

    ''' <summary>Report pages: paging on, paper, orientation and the extra lines per page.</summary>
    Public PaginateOutput As Integer = 1
    Public PageBreaksOn As Integer = 1
    Public PaperSize As ReportPrinter.TabKind
    Public PageOrientation As ReportPrinter.AlignmentKind

    Public Property cPageMode As ReportPrinter.AlignmentKind
        Get
            Return PageOrientation
        End Get
        Set(ByVal value As ReportPrinter.AlignmentKind)
            PageOrientation = value
        End Set
    End Property

    Public ExtraLines As Integer
    Public PageCount As Integer
    Public RowCount As Integer
    Public ColumnCount As Integer
    Public StartPage As Integer
    Public EndPage As Integer
    Public PageWidth As Double
    Public PageMargins As MarginSettings
    Public RulerCounter As Integer
    Public LineCount As Integer
    Public LineIndex As Integer
    Public PlotIndex As Integer
    Public NumWarning As Integer
    Public AddWarning As Integer

    ''' <summary>Table layout: alignment of the columns and their tab style.</summary>
    Public Alignment As ReportPrinter.AlignmentKind = ReportPrinter.AlignmentKind.Shown
    Public TabStyle As ReportPrinter.TabKind = ReportPrinter.TabKind.Default

    Public Property PageAlignment As ReportPrinter.AlignmentKind
        Get
            Return Alignment
        End Get
        Set(ByVal value As ReportPrinter.AlignmentKind)
            Alignment = value
        End Set
    End Property

    Public Property TabSetting As ReportPrinter.TabKind
        Get
            Return TabStyle
        End Get
        Set(ByVal value As ReportPrinter.TabKind)
            TabStyle = value
        End Set
    End Property

    Public PictureScale As Double = 1.0
    Public CountMode As Integer

#End Region

#Region "Fonts and colours"

    Public DefaultFonts As ReportTypes.CellKind = New ReportTypes.CellKind With {.Font = New ReportTypes.CellFont With {.FontName = "Arial", .Size = 10}}
    Public OutputFont As New Font("Arial", 10)
    Public TextDefaults As ScatterPlots.FontType = New ScatterPlots.FontType With {.FontName = "Arial", .Size = 10}

    ''' <summary>The text style last written to the report (bold, colour, font, size, underline).</summary>
    Public BCurrent As Integer
    Public Ca1 As Color
    Public FCurrent As String
    Public SCurrent As Single
    Public ICurrent As Integer
    Public IsLine As Boolean

    ''' <summary>Report colours as ARGB values.</summary>
    Public TextColor As Integer = Color.Black.ToArgb()
    Public DefaultTextColor As Integer = Color.Black.ToArgb()
    Public TitleColor As Integer = Color.Navy.ToArgb()
    Public HeaderColor As Integer = Color.Navy.ToArgb()
    Public AccentColor As Integer = Color.DarkBlue.ToArgb()
    Public TableColor As Integer = Color.Black.ToArgb()
    Public SectionTextColor As Integer = Color.Black.ToArgb()
    Public AdditionColor As Integer = Color.DarkGreen.ToArgb()
    Public SectionColor As Color
    Public CurrentColor As Color

    ''' <summary>The colours a panel caption may take, by number.</summary>
    Public ReadOnly TextColors() As Integer = {Color.Black.ToArgb(), Color.Navy.ToArgb(), Color.DarkRed.ToArgb(), Color.DarkGreen.ToArgb(), Color.Gray.ToArgb()}

    Public TextQuality As Integer = Drawing.Text.TextRenderingHint.AntiAlias
    Public OutputTextRenderingHint As Drawing.Text.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias

    Public Property TextRenderingQuality As Integer
        Get
            Return TextQuality
        End Get
        Set(ByVal value As Integer)
            TextQuality = value
        End Set
    End Property

#End Region

#Region "Limits and constants"

    ''' <summary>Below this a determinant, pivot or spread counts as zero.</summary>
    Public Epsilon As Double = 0.000000000000001
    ''' <summary>Below this an eigenvalue or sweep pivot counts as zero.</summary>
    Public Const Epsilon2 As Double = 0.0000000001
    ''' <summary>The slack allowed when two event times are compared.</summary>
    Public Const BigLittle As Double = 0.0000000001
    Public ReadOnly Sqrt2 As Double = Math.Sqrt(2)
    ''' <summary>Tukey-Kramer half-widths divide the studentized range by the square root of 2.</summary>
    Public ReadOnly ContrastDivisor As Double = Math.Sqrt(2)
    ''' <summary>The value a missing long integer holds.</summary>
    Public Const NOT_A_NUMBER_LNGINT As Integer = Integer.MinValue

    ''' <summary>The most rows a listing or table prints.</summary>
    Public MaxRows As Integer = 10000
    ''' <summary>The largest N for which the Durbin-Watson probability is computed.</summary>
    Public DurbinWatsonMaxN As Integer = 2000

    Public ReadOnly Property MaxDurbinWatsonN As Integer
        Get
            Return DurbinWatsonMaxN
        End Get
    End Property

    Public ReadOnly Property MaxDurbinWatsonRows As Integer
        Get
            Return DurbinWatsonMaxN
        End Get
    End Property

    Public ReadOnly Property DWMaxN As Integer
        Get
            Return DurbinWatsonMaxN
        End Get
    End Property

    ''' <summary>The largest group an exact (enumerating) test takes.</summary>
    Public MaxGroupSize As Integer = 10000

    Public MaxSteps As Integer = 50

    ''' <summary>The most groups a plot legend lists one by one; the last gets a trailing note.</summary>
    Public MaxLegendRows As Integer = 20

    Public ReadOnly Property LegendGroupLimit As Integer
        Get
            Return MaxLegendRows
        End Get
    End Property

    Public MaxAvailableSymbols As Integer = 20
    Public ReadOnly cSymNormRadius As Double = 5
    Public ReadOnly TempSymSize As Double = 5
    ''' <summary>The radius of a pie slice of standard size; its labels take 9 points there.</summary>
    Public ReadOnly SliceRadiusFactor As Single = 30
    Public ReadOnly PieSizeFactor As Double = 30
    Public PlotMethod As DrawOrderMode = DrawOrderMode.Symbols
    Public LegendMode As Integer
    Public AllowDoEvents As Boolean = True
    Public ShowProgress As Boolean = True

#End Region

End Module
End Namespace
