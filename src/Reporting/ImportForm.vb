' Defines a dialog for importing a text file into tables, with controls for delimited or
' fixed-width layout, delimiter choice, text encoding, header and lines-per-observation options, a
' preview grid, progress display and back, next and finish buttons. The constructor takes a copy
' of the given file description and reads the path from its first name. If that file is absent, it
' shows a message, sets HasError and returns early, so callers should read HasError before showing
' the form. Dispose frees the component container before handing off to the base form.
#Region " Using "

Imports System.IO
Imports System.ComponentModel
Imports Microsoft.VisualBasic.PowerPacks

#End Region ' Using

Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend NotInheritable Class ImportForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared WithEvents so that procedures marked with Handles clauses are wired to these
    ''' controls' events as soon as each field is assigned.
    ''' </summary>
    Friend WithEvents _tableListBox As RENLEVO1.ListBoxNC
    Friend WithEvents _label5 As RENLEVO1.LabelNC
    Friend WithEvents _ascTextBox As RENLEVO1.TextBoxNC
    Friend WithEvents _otherRadioButton As RENLEVO1.RadioButtonNC
    Friend WithEvents _spaceRadioButton As RENLEVO1.RadioButtonNC
    Friend WithEvents _tabRadioButton As RENLEVO1.RadioButtonNC
    Friend WithEvents _semicolonRadioButton As RENLEVO1.RadioButtonNC
    Friend WithEvents _commaRadioButton As RENLEVO1.RadioButtonNC
    Friend WithEvents _spaceTabRadioButton As RENLEVO1.RadioButtonNC
    Friend WithEvents _otherDelimiterTextBox As RENLEVO1.TextBoxNC
    Friend WithEvents _label4 As RENLEVO1.LabelNC
    Friend WithEvents _fixedFormatLabel As RENLEVO1.LabelNC
    Friend WithEvents _label6 As RENLEVO1.LabelNC
    Friend WithEvents _label9 As RENLEVO1.LabelNC
    Friend WithEvents _selectAllButton As RENLEVO1.ButtonNC
    Friend WithEvents _previewRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents _pictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents _formBackPanel As RENLEVO1.PanelFormBack
    Friend WithEvents _finishButton As RENLEVO1.ButtonNC
    Friend WithEvents _nextButton As RENLEVO1.ButtonNC
    Friend WithEvents _backButton As RENLEVO1.ButtonNC
    Friend WithEvents _buttonsPanel As RENLEVO1.PanelNC
    Friend WithEvents _blueBorderPanel1 As RENLEVO1.PanelBlueBorder
    Friend WithEvents _labelTopPanel1 As RENLEVO1.PanelLabelTop
    Friend WithEvents _delimitersGroupPanel As RENLEVO1.PanelNC
    Friend WithEvents _fixedFormatGroupPanel As RENLEVO1.PanelNC
    Friend WithEvents _blueBorderPanel2 As RENLEVO1.PanelBlueBorder
    Friend WithEvents _textPreviewHeadingPanel As RENLEVO1.PanelHeadingUnderlineTop
    Friend WithEvents _tableGroupPanel As RENLEVO1.PanelNC
    Friend WithEvents _addOptionsHeadingPanel As RENLEVO1.PanelHeadingUnderlineTop
    Friend WithEvents _label1 As RENLEVO1.LabelNC
    Friend WithEvents _label2 As RENLEVO1.LabelNC
    Friend WithEvents _linesPerObsComboBox As RENLEVO1.ComboBoxNC
    Friend WithEvents _varNamesRowComboBox As RENLEVO1.ComboBoxNC
    Friend WithEvents _textTypeGroupPanel As RENLEVO1.PanelNC
    Friend WithEvents _delimitedRadioButton As RENLEVO1.RadioButtonNC
    Friend WithEvents _fixedWidthRadioButton As RENLEVO1.RadioButtonNC
    Friend WithEvents _dataPreviewGroupPanel As RENLEVO1.PanelHeadingUnderlineTop
    Friend WithEvents _blueBorderPanel3 As RENLEVO1.PanelBlueBorder
    ''' <summary>
    ''' The preview grid and its sheet view show the parsed rows before import.
    ''' </summary>
    Friend WithEvents _previewSpread As FarPoint.Win.Spread.FpSpread
    Friend WithEvents _previewSheetView As FarPoint.Win.Spread.SheetView
    Friend WithEvents _panel2 As RENLEVO1.PanelNC
    Friend WithEvents _fixedUpdateButton As RENLEVO1.ButtonNC
    Friend WithEvents _tablesUpdateButton As RENLEVO1.ButtonNC
    Friend WithEvents _dataPreviewHeadingLabel As RENLEVO1.LabelNC
    Friend WithEvents _tableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _importInfoGroupPanel As RENLEVO1.PanelNC
    Friend WithEvents _progressGroupPanel As RENLEVO1.PanelNC
    Friend WithEvents _importProgressLabel As RENLEVO1.LabelNC
    Friend WithEvents _progressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents _hideNonImportColsCheckBox As RENLEVO1.CheckBoxNC
    Friend WithEvents _doNotImportSelectionButton As RENLEVO1.ButtonNC
    Friend WithEvents _selectAllColsButton As RENLEVO1.ButtonNC
    Friend WithEvents _importSelectionButton As RENLEVO1.ButtonNC
    Friend WithEvents _dataPreviewNotesLabel As RENLEVO1.LabelNC
    Friend WithEvents _dataPreviewTitlePanel As RENLEVO1.PanelNC
    Friend WithEvents _encodingGroupPanel As RENLEVO1.PanelNC
    Friend WithEvents _encodingComboBox As RENLEVO1.ComboBoxNC
    Friend WithEvents _encodingErrorsLabel As RENLEVO1.LabelNC
    Friend WithEvents _infoLabel As RENLEVO1.LabelNC

#Region " Member Variables "

    ''' <summary>
    ''' Filled from d.Clone in the constructor, and element 0 of its Name supplies _filePath.
    ''' </summary>
    Friend SourceFile As Variables.FileInfoType

    Private _filePath As String
    Private _varCount As Integer
    Private Rows As Variables.ColumnDefinition()
    Private _rowCount As Integer
    ''' <summary>
    ''' Created as each form instance is built, before the constructor body runs, so it is never
    ''' Nothing inside the constructor.
    ''' </summary>
    Private _reader As DataSession = New DataSession()
    ''' <summary>
    ''' Friend so the creating code can read it after New returns. It becomes True when the file is
    ''' missing.
    ''' </summary>
    Friend HasError As Boolean
    Private _hasHeaderRow As Boolean
    Private _isDelimited As Boolean
    Private _importSucceeded As Boolean
    Private ExtraNote As String
    Private MinStep As Integer
    Private CurrentStep As Integer
    Private MaxStep As Integer
    Private _trimValues As Boolean
    Private _progressText As String
    Private ValuesPerLine As Integer()
    Private SkipHeaderRow As Boolean
    ''' <summary>
    ''' Starts True, so the first check of this flag sees the state as changed.
    ''' </summary>
    Private IsDirty As Boolean = True
    Private _encodingName As String
    Private _selectedEncodingIndex As Integer
    ''' <summary>
    ''' The lengths and starts arrays are two-dimensional and are declared without bounds, so they
    ''' stay Nothing until they are dimensioned.
    ''' </summary>
    Private FieldLengths As Integer(,)
    Private FieldStarts As Integer(,)
    Private _errorCount As Integer
    Private _rowCount2 As Integer
    Private _columnCount As Integer
    Private _progressValue As Integer
    Private _importMode As Integer
    Private _sheetCount As Integer
    Private _importedRowCount As Integer
    Private TableNames As String()
    Private _columnOrder As Integer()
    ''' <summary>
    ''' Defaults to True, so columns excluded from import start hidden.
    ''' </summary>
    Private _hideNonImportColumns As Boolean = True
    Private _blockCount As Integer
    ''' <summary>
    ''' In VB the bound is the upper index, so this array has two elements, 0 and 1.
    ''' </summary>
    Private _parts As String() = New String(1) {}
    Private _encodingHelper As EncodingTools.EncodingHelper
    Private _previewData As Variables.PreviewResult = New Variables.PreviewResult(0)
    Private _columnCellType As ValueModel.ReaderOptions = New ValueModel.ReaderOptions(ResourceStrings.GetText(241033), 0)
    ''' <summary>
    ''' Upper bounds of 1 in each dimension give a 2 by 2 array.
    ''' </summary>
    Private _cellValues As Object(,) = New Object(1, 1) {}
    ''' <summary>
    ''' Fixed count of 50, used as the default number of preview rows.
    ''' </summary>
    Private Const DefaultPreviewRows As Integer = 50
    Private _lineCount As Integer
    Private LoadedRows As Integer
    Private _lastLineRead As Integer
    Private _autoSizeFlag As Integer = 300
    Private _headerRenderer As FarPoint.Win.Spread.CellType.EnhancedRowHeaderRenderer = New FarPoint.Win.Spread.CellType.EnhancedRowHeaderRenderer()

#End Region ' Member Variables

    Public Sub New(ByVal d As Variables.FileInfoType)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.SourceFile = d.Clone

        'Name of the file to be read
        _filePath = SourceFile.Name(0)

        ' If the file select does not exist then throw up a user message and exit import with cancel.
        If PathBuilder.GetFileExist(_filePath) = 0 Then
            ' Resets the pointer to the normal arrow before the modal message box blocks, so a
            ' busy cursor set earlier does not stay visible while the user reads it.
            Windows.Forms.Cursor.Current = Cursors.Default
            ' The message text places the file path between two copies of resource text 50054,
            ' with message texts 476 and 477 on the outside. OkOnly means the user can only
            ' acknowledge the message.
            MsgBox(ReportSettings.MessageTexts(476) & ResourceStrings.GetText(50054) & _filePath & ResourceStrings.GetText(50054) & ReportSettings.MessageTexts(477), MsgBoxStyle.OkOnly)
            ' Exit Sub leaves the form fully built but unused. HasError is the only sign of
            ' failure, because no exception is raised.
            HasError = True
            Exit Sub
        End If
    End Sub ' New

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is disposed even if disposing the component
        ' container throws.
        Try
            ' Components are released only on an explicit Dispose. When the call comes with
            ' disposing False, only the base cleanup runs.
            If disposing Then
                If _components IsNot Nothing Then
                    _components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
