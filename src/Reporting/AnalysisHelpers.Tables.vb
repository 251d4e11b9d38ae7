Namespace Reporting
Partial Module AnalysisHelpers

    ''' <summary>
    ''' Prints one summary table through MatrixPrinter: the rows of level by its columns, its
    ''' layers interleaved under each row and named beside it, headed by title and the table's
    ''' title. TableKind 0 heads the columns with one line, any other kind splits their labels over
    ''' two; the justification and widths come from extra. Mode and PrintFlags are the layout and
    ''' number flag the cells were already built with.
    ''' </summary>
    Friend Sub PrintHeader(ByVal title As String, ByVal tableKind As Integer, ByVal mode As Integer, ByRef level As ClusterModel.Block, ByRef spec As ClusterModel.OutputSpec, ByRef extra As MatrixPrinter.MatPrintExtraType, ByVal printFlags As Integer, ByRef he As ReportTypes.HeType)
        Dim pt As MatrixPrinter.MatPrintType
        Dim table(0, 0) As Object
        Dim layers As Integer = Math.Max(level.LayerCount, 1)
        Dim rowHeadings(level.RowCount) As Object
        Dim columnLabels(level.ColumnCount) As Object
        MatrixPrinter.ResetPrintType(pt)
        pt.RowsPerCell = layers
        pt.NumHeaders = If(tableKind = 0, 1, 2)
        pt.SkipTotal = 1
        pt.NumRows = level.RowCount
        pt.NumColumns = level.ColumnCount
        pt.BoldHeaders = -1
        pt.UnderlineHeaders = -1
        pt.MatFormat = 1
        pt.Dbl = 1
        pt.SectionTitle = title & If(level.Title > "", StringTable.GetString(325985) & level.Title, "")
        For r As Integer = 1 To level.RowCount
            rowHeadings(r) = level.RowLabels(r)
        Next r
        For c As Integer = 1 To level.ColumnCount
            columnLabels(c) = level.ColumnLabels(c)
        Next c
        For t As Integer = 1 To layers
            Dim cells(level.RowCount, level.ColumnCount) As Object
            For r As Integer = 1 To level.RowCount
                For c As Integer = 1 To level.ColumnCount
                    cells(r, c) = level.Cells((r - 1) * layers + t, c).Text
                Next c
            Next r
            MatrixPrinter.FillMatrixCells(t, level.RowCount, level.ColumnCount, cells, False, Nothing, Nothing, Nothing, level.Subtitle, rowHeadings, level.Footer, columnLabels, table, pt)
        Next t
        Dim labelled As MatrixPrinter.MatPrintExtraType = extra
        labelled.NumRowLabels = If(level.LayerCount > 0, layers, 0)
        ReDim labelled.RowLabels(labelled.NumRowLabels)
        For t As Integer = 1 To labelled.NumRowLabels
            labelled.RowLabels(t) = level.LayerLabels(t)
        Next t
        labelled.RowLabelsTitle1 = If(level.LayerCount > 0, level.Caption, "")
        pt.LabelRuler.NumItems = Math.Min(13, pt.NumColumns + If(labelled.NumRowLabels > 0, 1, 0))
        ReDim pt.LabelRuler.TB(pt.LabelRuler.NumItems)
        ReDim pt.LabelRuler.Style(pt.LabelRuler.NumItems)
        For k As Integer = 0 To pt.LabelRuler.NumItems
            pt.LabelRuler.Style(k) = If(k = 0 AndAlso labelled.NumRowLabels > 0, 1, labelled.ColumnJustifyType)
        Next k
        pt.Page = he.Ptt
        MatrixPrinter.PrintMatrix(pt, labelled, table, he)
    End Sub

End Module
End Namespace
