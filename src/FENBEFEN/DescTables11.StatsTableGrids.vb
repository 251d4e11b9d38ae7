' Reshapes a cluster-model block of cells into output table levels whose rows, columns and
' sub-rows are chosen by an output spec. The source grid stores rows and layers interleaved in its
' first index: source row (r-1)*LayerCount + l, column c. BuildStatsTable first sets each level's
' dimensions and labels from the spec's locations and sizes the level's cell grid. It then picks a
' CopyGrid helper by footer and header contents, and each CopyGrid helper walks that interleaved
' layout with a stride. ExpandCellRows separately pivots a list of blocks so that each layer of
' the first block becomes a block of its own.
Imports RENLEVO

Namespace FENBEFEN
Partial Public NotInheritable Class DescTables11

    ''' <summary>
    ''' Builds one level per output table. Data and Stats summaries produce a single level holding
    ''' every layer, while DataAndStats produces one level per source layer. Arrays are used from
    ''' index 1, with index 0 left unused.
    ''' </summary>
    Private Function BuildStatsTable(ByVal source As Reporting.ClusterModel.Block, ByVal spec As Reporting.ClusterModel.OutputSpec) As Reporting.ClusterModel.Options
        Dim result As Reporting.ClusterModel.Options

        Select Case spec.SummaryContents
            Case Enums._TableContents.Data
                result.MaxLevel = 1
            Case Enums._TableContents.Stats
                result.MaxLevel = 1
            Case Enums._TableContents.DataAndStats
                ' Each level here holds a single source layer, so the layer dimension itself is
                ' never placed as a row, column or sub-row below.
                result.MaxLevel = source.LayerCount
        End Select
        result.Allocate(result.MaxLevel)
        For level As Integer = 1 To result.MaxLevel
            Select Case spec.SummaryContents
                Case Enums._TableContents.Data
                    result.Levels(level).Title = source.Title
                Case Enums._TableContents.Stats
                    result.Levels(level).Title = source.Title
                Case Enums._TableContents.DataAndStats
                    ' The level's title is the layer label, then a separator from the string
                    ' table, then the source title.
                    result.Levels(level).Title = source.LayerLabels(level) & Reporting.StringTable.GetString(325985) & source.Title
            End Select
            ' Val1
            If spec.SummaryContents = Enums._TableContents.Data Then
                ' Each location writes a matching trio of fields: Row sets
                ' RowCount/Subtitle/RowLabels, Column sets ColumnCount/Footer/ColumnLabels, and
                ' SubRow sets LayerCount/Caption/LayerLabels. Here the source layers go where
                ' TitleLocation points.
                Select Case spec.TitleLocation
                    Case Enums._ItemLoc.Row
                        result.Levels(level).RowCount = source.LayerCount
                        result.Levels(level).Subtitle = source.Caption
                        ' Cloning gives the level its own label array, so later edits to it leave
                        ' the source's labels unchanged.
                        result.Levels(level).RowLabels = CType(source.LayerLabels.Clone, String())
                    Case Enums._ItemLoc.Column
                        result.Levels(level).ColumnCount = source.LayerCount
                        result.Levels(level).Footer = source.Caption
                        result.Levels(level).ColumnLabels = CType(source.LayerLabels.Clone, String())
                    Case Enums._ItemLoc.SubRow
                        result.Levels(level).LayerCount = source.LayerCount
                        result.Levels(level).Caption = source.Caption
                        result.Levels(level).LayerLabels = CType(source.LayerLabels.Clone, String())
                End Select
            End If
            If spec.SummaryContents = Enums._TableContents.Stats Then
                ' Stats summaries place the source layers by LegendLocation instead of
                ' TitleLocation, using the same three slots.
                Select Case spec.LegendLocation
                    Case Enums._ItemLoc.Row
                        result.Levels(level).RowCount = source.LayerCount
                        result.Levels(level).Subtitle = source.Caption
                        result.Levels(level).RowLabels = CType(source.LayerLabels.Clone, String())
                    Case Enums._ItemLoc.Column
                        result.Levels(level).ColumnCount = source.LayerCount
                        result.Levels(level).Footer = source.Caption
                        result.Levels(level).ColumnLabels = CType(source.LayerLabels.Clone, String())
                    Case Enums._ItemLoc.SubRow
                        result.Levels(level).LayerCount = source.LayerCount
                        result.Levels(level).Caption = source.Caption
                        result.Levels(level).LayerLabels = CType(source.LayerLabels.Clone, String())
                End Select
            End If
            ' Val2
            Select Case spec.XAxisLocation
                ' Source rows go where XAxisLocation points. If this is the same slot the layers
                ' took, it overwrites them.
                Case Enums._ItemLoc.Row
                    result.Levels(level).RowCount = source.RowCount
                    result.Levels(level).Subtitle = source.Subtitle
                    result.Levels(level).RowLabels = CType(source.RowLabels.Clone, String())
                Case Enums._ItemLoc.Column
                    result.Levels(level).ColumnCount = source.RowCount
                    result.Levels(level).Footer = source.Subtitle
                    result.Levels(level).ColumnLabels = CType(source.RowLabels.Clone, String())
                Case Enums._ItemLoc.SubRow
                    result.Levels(level).LayerCount = source.RowCount
                    result.Levels(level).Caption = source.Subtitle
                    result.Levels(level).LayerLabels = CType(source.RowLabels.Clone, String())
            End Select
            ' Val3
            Select Case spec.YAxisLocation
                ' Source columns go where YAxisLocation points. This runs last, so it wins over
                ' the layer or row placement if they share a slot.
                Case Enums._ItemLoc.Row
                    result.Levels(level).RowCount = source.ColumnCount
                    result.Levels(level).Subtitle = source.Footer
                    result.Levels(level).RowLabels = CType(source.ColumnLabels.Clone, String())
                Case Enums._ItemLoc.Column
                    result.Levels(level).ColumnCount = source.ColumnCount
                    result.Levels(level).Footer = source.Footer
                    result.Levels(level).ColumnLabels = CType(source.ColumnLabels.Clone, String())
                Case Enums._ItemLoc.SubRow
                    result.Levels(level).LayerCount = source.ColumnCount
                    result.Levels(level).Caption = source.Footer
                    result.Levels(level).LayerLabels = CType(source.ColumnLabels.Clone, String())
            End Select
            ' Label
            If spec.BodyContents = Enums._TableContents.NotSet Then
                ' With no body contents, the level collapses to one column labelled with this
                ' level's layer label, replacing any column placement made above.
                result.Levels(level).ColumnCount = 1
                result.Levels(level).Footer = ""
                ReDim result.Levels(level).ColumnLabels(1)
                result.Levels(level).ColumnLabels(1) = source.LayerLabels(level)
            End If
            ' Rows hold row and sub-row pairs. Max with 1 keeps the grid from having zero rows
            ' when no dimension went to SubRow: RowCount 4 with LayerCount 0 gives 4 rows, and
            ' with LayerCount 3 gives 12.
            ReDim result.Levels(level).Cells(result.Levels(level).RowCount * Reporting.MathHelper.Max(result.Levels(level).LayerCount, 1), result.Levels(level).ColumnCount)
            Select Case spec.SummaryContents
                Case Enums._TableContents.Data, Enums._TableContents.Stats
                    Select Case spec.FooterContents
                        Case Enums._TableContents.Data, Enums._TableContents.Stats
                            Select Case spec.HeaderContents
                                Case Enums._TableContents.G1
                                    ' Replaces the array allocated above with a copy of the whole
                                    ' source grid, so the level takes the source's bounds as they
                                    ' are.
                                    result.Levels(level).Cells = CType(source.Cells.Clone, Reporting.ClusterModel.Cell(,))
                                Case Enums._TableContents.G2
                                    ' Target is (columns×layers) by rows.
                                    CopyGridColumnWise(result.Levels(level).Cells, source)
                            End Select
                        Case Enums._TableContents.G1
                            Select Case spec.HeaderContents
                                Case Enums._TableContents.Data, Enums._TableContents.Stats
                                    ' Target regroups rows layer by layer and keeps the columns.
                                    CopyGridByColumnStride(result.Levels(level).Cells, source)
                                Case Enums._TableContents.G1
                                Case Enums._TableContents.G2
                                    ' Target is (columns×rows) by layers.
                                    CopyGridByRowStride(result.Levels(level).Cells, source)
                            End Select
                        Case Enums._TableContents.G2
                            Select Case spec.HeaderContents
                                Case Enums._TableContents.Data, Enums._TableContents.Stats
                                    ' Target is (layers×columns) by rows.
                                    CopyGridBlockWise(result.Levels(level).Cells, source)
                                Case Enums._TableContents.G1
                                    ' Target is (rows×columns) by layers.
                                    CopyGridRowWise(result.Levels(level).Cells, source)
                            End Select
                    End Select
                Case Enums._TableContents.DataAndStats
                    Select Case spec.FooterContents
                        Case Enums._TableContents.NotSet
                            Select Case spec.HeaderContents
                                Case Enums._TableContents.G1
                                    ' Copies only this level's layer, keeping rows as rows.
                                    CopyGridFromRow(level, result.Levels(level).Cells, source)
                                Case Enums._TableContents.G2
                                    ' Copies only this level's layer, transposed so source columns
                                    ' become target rows.
                                    CopyGridFromColumn(level, result.Levels(level).Cells, source)
                            End Select
                        Case Enums._TableContents.G1
                            CopyCellsByRow(level, result.Levels(level).Cells, source)
                        Case Enums._TableContents.G2
                            CopyCellsToArray(level, result.Levels(level).Cells, source)
                    End Select
            End Select
        Next level
        Return result
    End Function
    ''' <summary>
    ''' Pivots blocks so each layer of block 1 becomes a new block whose layers are the input
    ''' blocks. The results are 1-based, and outCount and expanded are left untouched when
    ''' blockCount is below 1.
    ''' </summary>
    Private Sub ExpandCellRows(ByVal blockCount As Integer, ByVal blocks As Reporting.ClusterModel.Block(), ByRef outCount As Integer, ByRef expanded As Reporting.ClusterModel.Block())
        Dim labelCount As Integer
        Dim rows(0) As Reporting.ClusterModel.Block
        If blockCount >= 1 Then
            ' Block 1's layer count decides how many output blocks are made. Every other block
            ' needs at least that many layers for the reads below.
            labelCount = blocks(1).LayerCount
            ReDim rows(labelCount)
            For rowIndex As Integer = 1 To labelCount
                rows(rowIndex) = CType(blocks(1).Clone, Reporting.ClusterModel.Block)
                With rows(rowIndex)
                    .Title = blocks(1).LayerLabels(rowIndex)
                    ' Each clone keeps block 1's row and column counts, so every input block's
                    ' rows and columns must fit inside those bounds.
                    .LayerCount = blockCount
                    .Caption = Reporting.StringTable.GetString(340341)
                    ReDim .LayerLabels(blockCount)
                    For blockIndex As Integer = 1 To blockCount
                        .LayerLabels(blockIndex) = blocks(blockIndex).Title
                    Next blockIndex
                    ' The cells are sized for blockCount interleaved layers per row.
                    ReDim .Cells(.RowCount * .LayerCount, .ColumnCount)
                    For blockIndex As Integer = 1 To blockCount
                        ' Reads layer rowIndex of this input block and writes it as layer
                        ' blockIndex. For example, with 2 blocks and rowIndex 3, block 2's row 2
                        ' comes from source row LayerCount+3 and goes to target row 4.
                        Dim sourceRow As Integer = rowIndex
                        Dim targetRow As Integer = blockIndex
                        For rowNo As Integer = 1 To blocks(blockIndex).RowCount
                            For colNo As Integer = 1 To blocks(blockIndex).ColumnCount
                                .Cells(targetRow, colNo) = CType(blocks(blockIndex).Cells(sourceRow, colNo).Clone, Reporting.ClusterModel.Cell)
                            Next colNo
                            ' The source steps by that block's own layer count, while the target
                            ' steps by blockCount.
                            sourceRow = sourceRow + blocks(blockIndex).LayerCount
                            targetRow = targetRow + blockCount
                        Next rowNo
                    Next blockIndex
                End With
            Next rowIndex
            outCount = labelCount
            expanded = rows
        End If
    End Sub
    ''' <summary>
    ''' Writes target((c-1)*L + l, r) from source((r-1)*L + l, c). targetRow restarts at rowBase for
    ''' every row and rowBase then advances by L per column. With L=2, source row 3 (row 2, layer 1)
    ''' at column 2 lands at target(3, 2).
    ''' </summary>
    Private Sub CopyGridColumnWise(ByRef target As Reporting.ClusterModel.Cell(,), ByRef source As Reporting.ClusterModel.Block)
        Dim sourceRow As Integer
        Dim targetRow As Integer
        Dim rowBase As Integer = 0
        For column As Integer = 1 To source.ColumnCount
            sourceRow = 0
            For row As Integer = 1 To source.RowCount
                targetRow = rowBase
                For layer As Integer = 1 To source.LayerCount
                    sourceRow += 1
                    targetRow += 1
                    target(targetRow, row) = CType(source.Cells(sourceRow, column).Clone, Reporting.ClusterModel.Cell)
                Next layer
            Next row
            rowBase = targetRow
        Next column
    End Sub
    ''' <summary>
    ''' Writes target((r-1)*C + c, l) from source((r-1)*L + l, c). targetRow counts on across all
    ''' rows, and rowBase advances by L per row. With C=3 and L=2, row 2, column 1, layer 2 lands at
    ''' target(4, 2) from source(4, 1).
    ''' </summary>
    Private Sub CopyGridRowWise(ByRef target As Reporting.ClusterModel.Cell(,), ByRef source As Reporting.ClusterModel.Block)
        Dim sourceRow As Integer
        Dim rowBase As Integer = 0
        Dim targetRow As Integer
        For row As Integer = 1 To source.RowCount
            For column As Integer = 1 To source.ColumnCount
                sourceRow = rowBase
                targetRow += 1
                For layer As Integer = 1 To source.LayerCount
                    sourceRow += 1
                    target(targetRow, layer) = CType(source.Cells(sourceRow, column).Clone, Reporting.ClusterModel.Cell)
                Next layer
            Next column
            rowBase = sourceRow
        Next row
    End Sub
    ''' <summary>
    ''' Writes target((l-1)*R + r, c) from source((r-1)*L + l, c), stepping the source by L to walk
    ''' one layer. With R=3 and L=2, layer 2 row 1 reads source row 2 and lands at target row 4.
    ''' </summary>
    Private Sub CopyGridByColumnStride(ByRef target As Reporting.ClusterModel.Cell(,), ByRef source As Reporting.ClusterModel.Block)
        Dim sourceRow As Integer
        Dim targetRow As Integer
        For column As Integer = 1 To source.ColumnCount
            targetRow = 0
            For layer As Integer = 1 To source.LayerCount
                sourceRow = layer
                For row As Integer = 1 To source.RowCount
                    targetRow += 1
                    target(targetRow, column) = CType(source.Cells(sourceRow, column).Clone, Reporting.ClusterModel.Cell)
                    sourceRow += source.LayerCount
                Next row
            Next layer
        Next column
    End Sub
    ''' <summary>
    ''' Writes target((c-1)*R + r, l) from source((r-1)*L + l, c). targetRow restarts per layer, so
    ''' each target column stacks all source columns for one layer. With R=3, column 2, row 1, layer
    ''' 2 lands at target(4, 2).
    ''' </summary>
    Private Sub CopyGridByRowStride(ByRef target As Reporting.ClusterModel.Cell(,), ByRef source As Reporting.ClusterModel.Block)
        Dim sourceRow As Integer
        Dim targetRow As Integer
        For layer As Integer = 1 To source.LayerCount
            targetRow = 0
            For column As Integer = 1 To source.ColumnCount
                sourceRow = layer
                For row As Integer = 1 To source.RowCount
                    targetRow += 1
                    target(targetRow, layer) = CType(source.Cells(sourceRow, column).Clone, Reporting.ClusterModel.Cell)
                    sourceRow += source.LayerCount
                Next row
            Next column
        Next layer
    End Sub
    ''' <summary>
    ''' Writes target((l-1)*C + c, r) from source((r-1)*L + l, c). sourceRow simply counts every row
    ''' and layer pair in order, and rowBase advances by C per layer and then resets per row. With
    ''' C=3, row 1, layer 2, column 1 lands at target(4, 1).
    ''' </summary>
    Private Sub CopyGridBlockWise(ByRef target As Reporting.ClusterModel.Cell(,), ByRef source As Reporting.ClusterModel.Block)
        Dim sourceRow As Integer
        Dim targetRow As Integer
        Dim rowBase As Integer = 0
        For row As Integer = 1 To source.RowCount
            For layer As Integer = 1 To source.LayerCount
                targetRow = rowBase
                sourceRow += 1
                For column As Integer = 1 To source.ColumnCount
                    targetRow += 1
                    target(targetRow, row) = CType(source.Cells(sourceRow, column).Clone, Reporting.ClusterModel.Cell)
                Next column
                rowBase = targetRow
            Next layer
            rowBase = 0
        Next row
    End Sub
    ''' <summary>
    ''' Extracts one layer transposed: target(c, r) comes from source((r-1)*L + level, c), so level
    ''' must lie between 1 and the source's LayerCount.
    ''' </summary>
    Private Sub CopyGridFromColumn(ByVal level As Integer, ByRef target As Reporting.ClusterModel.Cell(,), ByRef source As Reporting.ClusterModel.Block)
        Dim sourceRow As Integer
        For column As Integer = 1 To source.ColumnCount
            sourceRow = level
            Dim targetIndex As Integer = 0
            For row As Integer = 1 To source.RowCount
                targetIndex += 1
                target(column, targetIndex) = CType(source.Cells(sourceRow, column).Clone, Reporting.ClusterModel.Cell)
                sourceRow += source.LayerCount
            Next row
        Next column
    End Sub
    ''' <summary>
    ''' Extracts one layer in place: target(r, c) comes from source((r-1)*L + level, c). For
    ''' example, with L=3 and level 2, target row 2 reads source row 5.
    ''' </summary>
    Private Sub CopyGridFromRow(ByVal level As Integer, ByRef target As Reporting.ClusterModel.Cell(,), ByRef source As Reporting.ClusterModel.Block)
        Dim sourceRow As Integer
        For column As Integer = 1 To source.ColumnCount
            sourceRow = level
            Dim targetIndex As Integer = 0
            For row As Integer = 1 To source.RowCount
                targetIndex += 1
                target(targetIndex, column) = CType(source.Cells(sourceRow, column).Clone, Reporting.ClusterModel.Cell)
                sourceRow += source.LayerCount
            Next row
        Next column
    End Sub
End Class
End Namespace
