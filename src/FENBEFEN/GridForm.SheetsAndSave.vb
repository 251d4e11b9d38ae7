Imports FarPoint.Win.Spread

Namespace FENBEFEN
''' <summary>
''' The main window's sheets and grids under the names their callers use, their sizes, and the
''' data file. A data file is plain text, one line per row and a tab between fields: the first line
''' holds the variable names (row 0 of the variable sheet), each following line one row of the data
''' sheet; an empty field is an empty cell.
''' </summary>
Partial Public Class GridForm

    ''' <summary>Column header looks: a transformed column, a filtered one, a filtered locked one.</summary>
    Friend ECHR_Trans As New CellType.EnhancedColumnHeaderRenderer With {.BackColor = Color.LightSteelBlue}
    Friend ECHR_Filter As New CellType.EnhancedColumnHeaderRenderer With {.BackColor = Color.Khaki}
    Friend ECHR_TransFilter As New CellType.EnhancedColumnHeaderRenderer With {.BackColor = Color.DarkKhaki}
    ''' <summary>The header look of the window's sheets, which other grids copy.</summary>
    Friend ECRHR2 As New CellType.EnhancedRowHeaderRenderer With {.NormalBackgroundColor = SystemColors.Control, .NormalGridLineColor = SystemColors.ControlDark, .ActiveBackgroundColor = SystemColors.ControlLight}
    ''' <summary>The text cell type other grids use for their cells.</summary>
    Friend TextCellType As New CellType.TextCellType

    '---------------------------------------------------------------- the data sheet and its grid

    Friend ReadOnly Property DataSheet As SheetView
        Get
            Return DataSheetView
        End Get
    End Property

    Friend ReadOnly Property ActiveSheet As SheetView
        Get
            Return DataSheetView
        End Get
    End Property

    Friend ReadOnly Property GetSheetView As SheetView
        Get
            Return DataSheetView
        End Get
    End Property

    Friend Function GetDataSheet() As SheetView
        Return DataSheetView
    End Function

    Friend Function GetCurrentSheet() As SheetView
        Return DataSheetView
    End Function

    Friend Function GetSheet() As SheetView
        Return DataSheetView
    End Function

    Friend ReadOnly Property SpreadControl As FpSpread
        Get
            Return DataSpread
        End Get
    End Property

    Friend ReadOnly Property Grid As FpSpread
        Get
            Return DataSpread
        End Get
    End Property

    Friend Function GetGrid() As FpSpread
        Return DataSpread
    End Function

    Friend Function GetSpread() As FpSpread
        Return DataSpread
    End Function

    Friend Function GetSpreadControl() As FpSpread
        Return DataSpread
    End Function

    Friend Function GetSpr() As FpSpread
        Return DataSpread
    End Function

    '---------------------------------------------------------------- the variable sheet and its grid

    Friend ReadOnly Property VariableInfoSheet As SheetView
        Get
            Return VariableSheetView
        End Get
    End Property

    Friend ReadOnly Property VariableSheet As SheetView
        Get
            Return VariableSheetView
        End Get
    End Property

    Friend Function GetOutputSheet() As SheetView
        Return VariableSheetView
    End Function

    ''' <summary>The variable sheet turned on its side: one row per variable, one column per attribute.</summary>
    Friend Function GetTransposedSheet() As SheetView
        Return TransposedSheetView
    End Function

    Friend Function GetOutputSpread() As FpSpread
        Return OutputSpread
    End Function

    ''' <summary>True while the variable sheet is shown above the data.</summary>
    Friend ReadOnly Property VarInfoShowingFlag As Boolean
        Get
            Return OutputSpread.Visible
        End Get
    End Property

    Friend Sub ShowVarInfo()
        OutputSpread.Visible = True
    End Sub

    '---------------------------------------------------------------- sizes

    ''' <summary>Grows the data sheet to at least count rows, by whole steps of stepSize.</summary>
    Friend Sub EnsureRowCount(ByVal count As Integer, ByVal stepSize As Integer)
        If DataSheetView.RowCount < count Then DataSheetView.RowCount = RoundUp(count, stepSize)
    End Sub

    Friend Sub EnsureRows(ByVal count As Integer, ByVal stepSize As Integer)
        EnsureRowCount(count, stepSize)
    End Sub

    Friend Sub EnsureRowCapacity(ByVal count As Integer, ByVal stepSize As Integer)
        EnsureRowCount(count, stepSize)
    End Sub

    ''' <summary>
    ''' Grows the sheets to at least count variables, by whole steps of stepSize: columns of the data
    ''' and variable sheets, rows of the transposed variable sheet.
    ''' </summary>
    Friend Sub EnsureColumnCount(ByVal count As Integer, ByVal stepSize As Integer)
        If DataSheetView.ColumnCount < count Then DataSheetView.ColumnCount = RoundUp(count, stepSize)
        If VariableSheetView.ColumnCount < DataSheetView.ColumnCount Then VariableSheetView.ColumnCount = DataSheetView.ColumnCount
        If TransposedSheetView.RowCount < DataSheetView.ColumnCount Then TransposedSheetView.RowCount = DataSheetView.ColumnCount
    End Sub

    Friend Sub EnsureColumns(ByVal count As Integer, ByVal stepSize As Integer)
        EnsureColumnCount(count, stepSize)
    End Sub

    Friend Sub EnsureColumnCapacity(ByVal count As Integer, ByVal stepSize As Integer)
        EnsureColumnCount(count, stepSize)
    End Sub

    Private Shared Function RoundUp(ByVal count As Integer, ByVal stepSize As Integer) As Integer
        Return CInt(Math.Ceiling(count / Math.Max(1, stepSize))) * Math.Max(1, stepSize)
    End Function

    ''' <summary>Empties the data and variable sheets for a new table.</summary>
    Friend Sub ResetWorkbook()
        DataSheetView.ClearRange(-1, -1, -1, -1, False)
        VariableSheetView.ClearRange(-1, -1, -1, -1, False)
        TransposedSheetView.ClearRange(-1, -1, -1, -1, False)
        For c As Integer = 0 To DataSheetView.ColumnCount - 1
            DataSheetView.SetColumnLabel(0, c, "")
        Next
        DataSheetView.SetActiveCell(0, 0)
    End Sub

    '---------------------------------------------------------------- status

    ''' <summary>Text of a status bar panel: 0 the comments, 1 the filter summary.</summary>
    Friend Sub SetStatusPanel(ByVal index As Integer, ByVal text As String)
        StatusStrip1.Items(index).Text = text
    End Sub

    ''' <summary>Brings the data sheet's active cell into view after code has moved it.</summary>
    Friend Sub RefreshCellState()
        DataSpread.ShowActiveCell(VerticalPosition.Top, HorizontalPosition.Left)
    End Sub

    '---------------------------------------------------------------- the data file

    ''' <summary>Writes the variable names and the filled part of the data sheet to path.</summary>
    Friend Sub SaveDataFile(ByVal path As String)
        Dim columns As Integer = Math.Max(DataSheetView.NonEmptyColumnCount, VariableSheetView.NonEmptyColumnCount)
        Using writer As New IO.StreamWriter(path)
            writer.WriteLine(JoinRow(VariableSheetView, 0, columns))
            For r As Integer = 0 To DataSheetView.NonEmptyRowCount - 1
                writer.WriteLine(JoinRow(DataSheetView, r, columns))
            Next
        End Using
    End Sub

    Private Shared Function JoinRow(ByVal sheet As SheetView, ByVal row As Integer, ByVal columns As Integer) As String
        Dim fields(columns - 1) As String
        For c As Integer = 0 To columns - 1
            fields(c) = sheet.GetText(row, c)
        Next
        Return String.Join(ControlChars.Tab, fields)
    End Function

    ''' <summary>Puts one line of a data file into the sheets: line 0 holds the names, line n row n - 1.</summary>
    Friend Sub ReadDataLine(ByVal lineIndex As Integer, ByVal line As String)
        Dim fields() As String = line.Split(ControlChars.Tab)
        EnsureColumnCount(fields.Length, 256)
        If lineIndex > 0 Then EnsureRowCount(lineIndex, 1000)
        For c As Integer = 0 To fields.Length - 1
            If lineIndex = 0 Then
                VariableSheetView.SetValue(0, c, If(fields(c) = "", Nothing, fields(c)))
                DataSheetView.SetColumnLabel(0, c, fields(c))
            Else
                DataSheetView.SetText(lineIndex - 1, c, fields(c))
            End If
        Next
    End Sub

    ''' <summary>A name typed into the variable sheet heads its data sheet column, where the variable picker reads it, and the names that runs read.</summary>
    Private Sub OnVariableSheetCellChanged(ByVal sender As Object, ByVal e As SheetViewEventArgs) Handles VariableSheetView.CellChanged
        If e.Row <> 0 Then Return
        DataSheetView.SetColumnLabel(0, e.Column, VariableSheetView.GetText(0, e.Column))
        Reporting.CellWriter.RefreshNames()
    End Sub

    Private Sub OnSaveClick(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_File_Save.Click
        Using dialog As New SaveFileDialog With {.Filter = DataFileFilter, .DefaultExt = "txt"}
            If dialog.ShowDialog(Me) = DialogResult.OK Then SaveDataFile(dialog.FileName)
        End Using
    End Sub

    Private Const DataFileFilter As String = "Data files (*.txt)|*.txt|All files (*.*)|*.*"

    Private Sub OnExitClick(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_File_Exit.Click
        Close()
    End Sub

End Class
End Namespace
