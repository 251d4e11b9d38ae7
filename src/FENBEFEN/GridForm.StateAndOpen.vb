Imports Reporting

Namespace FENBEFEN
''' <summary>
''' The main window's document state (filter, value labels, calculated model) under the names its
''' callers use, and the menu commands that hand on to the program's modules.
''' </summary>
Partial Public Class GridForm

    ''' <summary>The filter and case state of the data.</summary>
    Friend DocumentState As New ImportModels.ViewStateInfo
    ''' <summary>Which grid the user works in: the data sheet or the variable sheet.</summary>
    Friend CurrentSelectionState As ImportModels.SelectionState = ImportModels.SelectionState.DataSheet
    Friend SheetInfo As New SheetInfoType
    Private ReadOnly _valueLabels As New ValueLabelStore

    ''' <summary>DocumentState, as the filter file and the filter's cell edits name it.</summary>
    Friend ReadOnly Property Settings As ImportModels.ViewStateInfo
        Get
            Return DocumentState
        End Get
    End Property

    Friend ReadOnly Property FilterState As ImportModels.ViewStateInfo
        Get
            Return DocumentState
        End Get
    End Property

    Friend ReadOnly Property SheetData As SheetInfoType
        Get
            Return SheetInfo
        End Get
    End Property

    Friend ReadOnly Property ValueLabelSets As ValueLabelStore
        Get
            Return _valueLabels
        End Get
    End Property

    Friend ReadOnly Property ValueLabels As ValueLabelStore
        Get
            Return _valueLabels
        End Get
    End Property

    ''' <summary>
    ''' Where the value-label text of a variable takes its labels from: a list (name gets the
    ''' list's name), a file (its name) or the text itself (name gets the text), as the import
    ''' writes them.
    ''' </summary>
    Friend Function ResolveValueLabel(ByVal text As String, ByRef name As String) As ImportModels.ValueLabelSource
        Dim body As String = Trim(text)
        If body.EndsWith(StringTable.GetString(36888)) Then body = Strings.Left(body, Len(body) - Len(StringTable.GetString(36888)))
        If body.StartsWith(StringTable.GetString(427778)) Then
            name = Mid(body, Len(StringTable.GetString(427778)) + 1)
            Return ImportModels.ValueLabelSource.List
        ElseIf body.StartsWith(StringTable.GetString(476995)) Then
            name = Mid(body, Len(StringTable.GetString(476995)) + 1)
            Return ImportModels.ValueLabelSource.File
        End If
        name = Trim(text)
        Return ImportModels.ValueLabelSource.Inline
    End Function

    ''' <summary>Shows the filter state above the sheet again.</summary>
    Friend Sub DisplayStatus()
        FilterEngine.UpdateFilterButton()
    End Sub

    ''' <summary>Notes that the sheet holds transformed variables and how they are recalculated.</summary>
    Friend Sub MarkTransforms(ByVal autoRecalc As Boolean, ByVal silentRecalc As Boolean)
        SheetInfo.HasTransforms = True
        SheetInfo.AutoRecalc = autoRecalc
        SheetInfo.SilentRecalc = silentRecalc
    End Sub

    Friend Sub SetFilterIsSet(ByVal isSet As Boolean)
        DocumentState.HasFilter = isSet
    End Sub

    ''' <summary>
    ''' What the sheet's formulas and transforms have set up: the transformed variables, the groups
    ''' of columns that feed a calculated column, and whether rows are hidden.
    ''' </summary>
    Friend NotInheritable Class SheetInfoType
        Public ConditionCount As Integer
        Public RowsHidden As Boolean
        Public HasTransforms As Boolean
        Public VariableCount As Integer
        ''' <summary>1-based, VariableCount entries.</summary>
        Public Variables() As TransformedVariable
        Public AutoRecalc As Boolean
        Public SilentRecalc As Boolean
        Public GroupCount As Integer
        ''' <summary>1-based, GroupCount entries.</summary>
        Public Groups() As CalculationGroup
        Public NumDatasheetWindows As Integer

        Public ReadOnly Property HasHiddenRows As Boolean
            Get
                Return RowsHidden
            End Get
        End Property
    End Class

    Friend Structure TransformedVariable
        Public Kind As ImportModels.TransformKinds
        ''' <summary>1-based column of the variable.</summary>
        Public ColumnNumber As Integer
    End Structure

    ''' <summary>The columns (1-based, ColumnCount of them) that a calculated TargetColumn is computed from.</summary>
    Friend Structure CalculationGroup
        Public ColumnCount As Integer
        Public Columns() As Integer
        Public TargetColumn As Integer
    End Structure

    ''' <summary>
    ''' The value-label lists of the data, 1-based with slot 0 unused. The callers name the lists and
    ''' their count in three ways; CurrentIndex is the list added last.
    ''' </summary>
    Friend NotInheritable Class ValueLabelStore
        Public NumValueLabelLists As Integer
        Public ValueLabelLists() As ImportModels.ValueLabelListType

        Public ReadOnly Property NumSets As Integer
            Get
                Return NumValueLabelLists
            End Get
        End Property

        Public ReadOnly Property CurrentIndex As Integer
            Get
                Return NumValueLabelLists
            End Get
        End Property

        Public ReadOnly Property Sets As ImportModels.ValueLabelListType()
            Get
                Return ValueLabelLists
            End Get
        End Property

        Public ReadOnly Property Lists As ImportModels.ValueLabelListType()
            Get
                Return ValueLabelLists
            End Get
        End Property
    End Class

    '---------------------------------------------------------------- commands

    Private Sub OnLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        AddMenuHandler(Menu_Window.DropDownItems, AddressOf MenuSetup.HandleWindowMenuClick)
        AddMenuHandler(Menu_Help.DropDownItems, AddressOf MenuSetup.HandleHelpMenuClick)
        AddMenuHandler(Menu_Tools.DropDownItems, AddressOf MenuSetup.HandleToolsMenuClick)
        ReportPrinter.InitializeForms()
        GrdFrmLoadedFlag = True
    End Sub

    ''' <summary>Hands the clicks of the menu items that open no submenu to handler.</summary>
    Friend Shared Sub AddMenuHandler(ByVal items As ToolStripItemCollection, ByVal handler As EventHandler)
        For Each item As ToolStripItem In items
            Dim menuItem As ToolStripMenuItem = TryCast(item, ToolStripMenuItem)
            If menuItem Is Nothing Then Continue For
            If menuItem.HasDropDownItems Then
                AddMenuHandler(menuItem.DropDownItems, handler)
            Else
                AddHandler menuItem.Click, handler
            End If
        Next
    End Sub

    Private Sub OnDataSpreadEnter(ByVal sender As Object, ByVal e As EventArgs) Handles DataSpread.Enter
        CurrentSelectionState = ImportModels.SelectionState.DataSheet
    End Sub

    Private Sub OnOutputSpreadEnter(ByVal sender As Object, ByVal e As EventArgs) Handles OutputSpread.Enter
        CurrentSelectionState = ImportModels.SelectionState.OutputGrid
    End Sub

    Private Sub OnFilterClick(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFilterOnOff.Click, Toolbar_Filter.Click
        FilterEngine.ToggleFilter()
    End Sub

    Private Sub OnHideExcludedClick(ByVal sender As Object, ByVal e As EventArgs) Handles MenuView_NoFlagCases.Click, Toolbar_NoFlags.Click
        FilterEngine.ToggleRowFilter()
    End Sub

    ''' <summary>Reads a data file (see SaveDataFile) into the emptied sheets.</summary>
    Friend Sub OpenDataFile(ByVal path As String)
        Dim reader As New DataSession
        reader.Open(FileHelper.FileMode.Input, path, False)
        FileLoading = True
        GrdFrmLoadedFlag = False
        ResetWorkbook()
        Dim line As String = ""
        Dim lineIndex As Integer = 0
        Do Until reader.EndOfFile()
            reader.ReadLine(line)
            ReadDataLine(lineIndex, line)
            lineIndex += 1
        Loop
        reader.Close()
        GrdFrmLoadedFlag = True
        FileLoading = False
    End Sub

    Private Sub OnOpenClick(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_File_Open.Click, Menu_File_OpenExample.Click
        Using dialog As New OpenFileDialog With {.Filter = DataFileFilter}
            If dialog.ShowDialog(Me) = DialogResult.OK Then OpenDataFile(dialog.FileName)
        End Using
    End Sub

    ''' <summary>Reads a delimited text file (comma separated for .csv) or a workbook (Excel, Lotus 1-2-3, Quattro Pro) through the import dialog.</summary>
    Private Sub OnImportClick(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_File_Import.Click
        Using dialog As New OpenFileDialog With {.Filter = "Text files (*.csv;*.txt)|*.csv;*.txt|Excel workbooks (*.xls;*.xlsx)|*.xls;*.xlsx|All files (*.*)|*.*"}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim source As New Variables.FileInfoType
            ReDim source.Name(6)
            source.Name(0) = dialog.FileName
            source.Name(3) = IO.Path.GetFileName(dialog.FileName)
            source.Name(6) = source.Name(3)
            Select Case IO.Path.GetExtension(dialog.FileName).ToLowerInvariant()
                Case ".csv" : source.Type = DataTypes._FileList.ASCII_CSV
                Case ".xls" : source.Type = DataTypes._FileList.Excel_XLS : source.HasSheets = True
                Case ".xlsx" : source.Type = DataTypes._FileList.Excel_XLSX : source.HasSheets = True
                Case ".wks", ".wk1", ".wk3", ".wk4", ".123" : source.Type = DataTypes._FileList.Lotus123 : source.HasSheets = True
                Case ".wq1", ".wq2", ".wb1", ".wb2", ".wb3", ".qpw" : source.Type = DataTypes._FileList.Quattro : source.HasSheets = True
                Case Else : source.Type = DataTypes._FileList.ASCII_Delimited
            End Select
            Using importer As New ImportForm(source)
                If Not importer.HasError Then importer.ShowDialog(Me)
            End Using
        End Using
    End Sub

End Class
End Namespace
