' Writes report rows as styled text into the shared editor held by ReportSettings.EditorHost, and
' builds boxed matrix tables in the same editor. The row writers read a one-based values array
' from index 1 up to its upper bound and format each value with FormatValue. Every value except
' the last is followed by string-table entry 327389, and the last by entry 327846. The text then
' goes to AppendStyledText with a CellKind style, and only the closing call passes True. Section
' and blank lines also read the page counters in ReportSettings.PageLayout, and BuildMatrixTable
' calls AutoFitColumns after it fills the cells.
Imports TXTextControl

Namespace Reporting
Partial Module ReportPrinter
    ''' <summary>
    ''' Appends each value as its own styled run, so every column can carry the font and color of
    ''' its matching kinds entry. The kinds array must be at least as long as values.
    ''' </summary>
    Public Sub WriteFormattedLines(ByVal values As Object(), ByVal kinds As ReportTypes.CellKind(), ByVal header As ReportTypes.HeType)
        Dim last As Integer = values.GetUpperBound(0)
        Dim line As String
        Dim i As Integer
        ' Index 0 is never read here; with an upper bound of 1 the loop is skipped and only
        ' values(1) is written.
        For i = 1 To last - 1
            line = FormatValue(values(i), kinds(i)) & StringTable.GetString(327389)
            AppendStyledText(line, kinds(i), False)
        Next
        ' The last value gets the closing string instead of the separator, and it is the only call
        ' in this method that passes True.
        line = FormatValue(values(last), kinds(last)) & StringTable.GetString(327846)
        AppendStyledText(line, kinds(last), True)
    End Sub

    ''' <summary>
    ''' Joins every value into one string and appends it once, so the whole line shares a single
    ''' style built from the header flags and the default font.
    ''' </summary>
    Public Sub WriteSummaryLine(ByVal values As Object(), ByVal widths As Integer(), ByVal header As ReportTypes.HeType)
        Dim last, i As Integer
        Dim style As ReportTypes.CellKind
        style.Font.Bold = header.Bold
        style.Font.Italics = header.Italics
        style.Font.FontName = ReportSettings.DefaultFonts.Font.FontName
        style.Font.Size = ReportSettings.DefaultFonts.Font.Size
        ' An empty header color falls back to the ARGB integer in ReportSettings.DefaultTextColor.
        style.TextColor = If(header.Color <> Color.Empty, header.Color, _
                                 Color.FromArgb(ReportSettings.DefaultTextColor))
        Dim line As String
        last = values.GetUpperBound(0)
        For i = 1 To last - 1
            line = line & FormatValue(values(i), widths(i)) & StringTable.GetString(327389)
        Next
        line = line & FormatValue(values(last), widths(last)) & StringTable.GetString(327846)
        Call AppendStyledText(line, style, True)
    End Sub

    ''' <summary>
    ''' Like WriteSummaryLine, but it appends one run per value so each can take its own color from
    ''' colors(i). Bold comes from HType and italics are not set.
    ''' </summary>
    Public Sub WriteColoredRows(ByVal values As Object(), ByVal widths As Integer(), ByVal colors As Color(), _
    ByVal HType As ReportTypes.HeType)
        Dim last, i As Integer
        Dim style As ReportTypes.CellKind
        style.Font.Bold = HType.Bold
        style.Font.FontName = ReportSettings.DefaultFonts.Font.FontName
        style.Font.Size = ReportSettings.DefaultFonts.Font.Size
        last = values.GetUpperBound(0)
        Dim line As String
        For i = 1 To last - 1
            ' The same style variable is reused and only its color changes, so font settings stay
            ' fixed across the row.
            style.TextColor = colors(i)
            line = FormatValue(values(i), widths(i)) & StringTable.GetString(327389)
            Call AppendStyledText(line, style, False)
        Next
        style.TextColor = colors(last)
        line = FormatValue(values(last), widths(last)) & StringTable.GetString(327846)
        Call AppendStyledText(line, style, True)
    End Sub

    ''' <summary>
    ''' Per-value bold from an Integer array; VB converts any nonzero entry to True and 0 to False,
    ''' overriding HType.Bold set above.
    ''' </summary>
    Public Sub WriteBoldRows(ByVal values As Object(), ByVal widths As Integer(), ByVal boldFlags As Integer(), _
    ByVal HType As ReportTypes.HeType)
        Dim last, i As Integer
        Dim style As ReportTypes.CellKind
        style.Font.Bold = HType.Bold
        style.Font.FontName = ReportSettings.DefaultFonts.Font.FontName
        style.Font.Size = ReportSettings.DefaultFonts.Font.Size
        last = values.GetUpperBound(0)
        Dim line As String
        For i = 1 To last - 1
            style.Font.Bold = boldFlags(i)
            line = FormatValue(values(i), widths(i)) & StringTable.GetString(327389)
            AppendStyledText(line, style, False)
        Next
        style.Font.Bold = boldFlags(last)
        line = FormatValue(values(last), widths(last)) & StringTable.GetString(327846)
        AppendStyledText(line, style, True)
    End Sub

    ''' <summary>
    ''' Writes the whole row as one red run, ignoring any color in header.
    ''' </summary>
    Public Sub WriteRedLine(ByVal values As Object(), ByVal widths As Integer(), ByVal header As ReportTypes.HeType)
        Dim last, i As Integer
        Dim style As ReportTypes.CellKind
        style.Font.Bold = header.Bold
        style.Font.FontName = ReportSettings.DefaultFonts.Font.FontName
        style.Font.Size = ReportSettings.DefaultFonts.Font.Size
        style.TextColor = Color.Red
        last = values.GetUpperBound(0)
        Dim line As String
        For i = 1 To last - 1
            line = line & FormatValue(values(i), widths(i)) & StringTable.GetString(327389)
        Next
        line = line & FormatValue(values(last), widths(last)) & StringTable.GetString(327846)
        AppendStyledText(line, style, True)
    End Sub

#Region "AlldatavariablesasCode"
    ''' <summary>
    ''' Writes a section title line through InsertSectionTarget, first adding spacing before it when
    ''' the header marks it with FirstSectionTitle = 1.
    ''' </summary>
    Public Sub WriteSectionLine(ByVal values As Object(), ByVal target As String, ByVal widths As Integer(), ByVal HType As ReportTypes.HeType)
        If HType.FirstSectionTitle = 1 And Not ReportSettings.PageLayout.NoSectionBreaks Then
            Select Case ReportSettings.PageLayout.BreakMode
                Case 0
                    Call WriteSectionBreaks(HType)
                Case 1
                    Call WriteBlankLine(HType)
            End Select
        End If
        Dim last, i As Integer
        Dim style As ReportTypes.CellKind
        style.Font.Bold = HType.Bold
        style.Font.FontName = ReportSettings.DefaultFonts.Font.FontName
        style.Font.Size = ReportSettings.DefaultFonts.Font.Size
        ' Resets the shared ReportSettings.SectionColor to an empty Color on every section line.
        ReportSettings.SectionColor = New Color
        style.TextColor = If(HType.Color <> Color.Empty, HType.Color, _
                                 Color.FromArgb(ReportSettings.SectionTextColor))
        last = values.GetUpperBound(0)
        Dim line As String
        For i = 1 To last - 1
            line = line & FormatValue(values(i), widths(i)) & StringTable.GetString(327389)
        Next
        line = line & FormatValue(values(last), widths(last)) & StringTable.GetString(327846)
        ' With an empty target the line's own text is passed as the target as well.
        If target = "" Then
            Call InsertSectionTarget(13, line, line, style, HType)
        Else
            Call InsertSectionTarget(13, line, target, style, HType)
        End If
    End Sub

    ''' <summary>
    ''' Each blank line is written only while CurrentPage is below PageLimit, so the second check
    ''' stops the pair once the limit is reached.
    ''' </summary>
    Public Sub WriteSectionBreaks(ByVal header As ReportTypes.HeType)
        If ReportSettings.PageLayout.CurrentPage < ReportSettings.PageLayout.PageLimit Then
            Call WriteBlankLine(header)
        End If
        If ReportSettings.PageLayout.CurrentPage < ReportSettings.PageLayout.PageLimit Then
            Call WriteBlankLine(header)
        End If
    End Sub

    ''' <summary>
    ''' Writes an empty styled line by passing a two-slot array through WriteSummaryLine, where only
    ''' index 1 is read.
    ''' </summary>
    Public Sub WriteBlankLine(ByVal HType As ReportTypes.HeType)
        Dim values(1) As Object
        Dim widths(1) As Integer
        ' On the last allowed page nothing is written; pages below the limit still get the blank
        ' line.
        If (ReportSettings.PageLayout.CurrentPage = _
            ReportSettings.PageLayout.PageLimit) Then
            Exit Sub
        End If
        ' values(1) is an empty string with width 0, so the output is just the closing string from
        ' WriteSummaryLine.
        values(1) = ""
        widths(1) = 0
        Call WriteSummaryLine(values, widths, HType)
    End Sub

    ''' <summary>
    ''' Writes seven text pieces, each formatted to the integer part of its ColumnSpec.Position and
    ''' sent with that spec's tab color and highlight flag. The first six end with separator 327389
    ''' and the seventh with closing string 327846.
    ''' </summary>
    Public Sub WriteColumnSpecs(ByVal cha1 As String, ByVal Cs0 As ColumnSpec, ByVal cha2 As String, ByVal Cs1 As ColumnSpec, _
                                ByVal cha3 As String, ByVal Cs2 As ColumnSpec, ByVal cha4 As String, ByVal Cs3 As ColumnSpec, _
                                ByVal cha5 As String, ByVal Cs4 As ColumnSpec, ByVal cha6 As String, ByVal Cs5 As ColumnSpec, _
                                ByVal cha7 As String, ByVal Cs6 As ColumnSpec)
        Dim Copy As String
        Copy = FormatValue(cha1, CInt(Cs0.Position)) & StringTable.GetString(327389)
        ReportSettings.EditorHost.WriteNewLineColor(13, Copy, Cs0.TabColor, Cs0.Highlighted)
        Copy = FormatValue(cha2, CInt(Cs1.Position)) & StringTable.GetString(327389)
        ReportSettings.EditorHost.WriteNewLineColor(13, Copy, Cs1.TabColor, Cs1.Highlighted)
        Copy = FormatValue(cha3, CInt(Cs2.Position)) & StringTable.GetString(327389)
        ReportSettings.EditorHost.WriteNewLineColor(13, Copy, Cs2.TabColor, Cs2.Highlighted)
        Copy = FormatValue(cha4, CInt(Cs3.Position)) & StringTable.GetString(327389)
        ReportSettings.EditorHost.WriteNewLineColor(13, Copy, Cs3.TabColor, Cs3.Highlighted)
        Copy = FormatValue(cha5, CInt(Cs4.Position)) & StringTable.GetString(327389)
        ReportSettings.EditorHost.WriteNewLineColor(13, Copy, Cs4.TabColor, Cs4.Highlighted)
        Copy = FormatValue(cha6, CInt(Cs5.Position)) & StringTable.GetString(327389)
        ReportSettings.EditorHost.WriteNewLineColor(13, Copy, Cs5.TabColor, Cs5.Highlighted)
        Copy = FormatValue(cha7, CInt(Cs6.Position)) & StringTable.GetString(327846)
        ReportSettings.EditorHost.WriteNewLineColor(13, Copy, Cs6.TabColor, Cs6.Highlighted)
    End Sub

    ''' <summary>
    ''' Measures the widest line text in each column of the table returned by Tables.GetItem() with
    ''' no argument, keeping one maximum per column in a zero-based array.
    ''' </summary>
    Private Sub MeasureColumnWidths()
        Dim item(ReportSettings.EditorHost.textControl1.Tables.GetItem().Columns.Count() - 1) As Integer
        Dim tc As TableCell
        Dim cellwid As Integer
        For Each tc In ReportSettings.EditorHost.textControl1.Tables.GetItem().Cells
            cellwid = 0
            ' Reads Lines.GetItem for every index from the cell's Start through Start + Length - 1
            ' and keeps the largest TextBounds.Width.
            For lin As Integer = tc.Start To tc.Start + tc.Length - 1
                If (ReportSettings.EditorHost.textControl1.Lines.GetItem(lin).TextBounds.Width > cellwid) Then
                    cellwid = ReportSettings.EditorHost.textControl1.Lines.GetItem(lin).TextBounds.Width
                End If
            Next
            ' tc.Column is one-based, so column 1 maps to array slot 0.
            If cellwid > item.GetValue(tc.Column - 1) Then
                item.SetValue(cellwid, tc.Column - 1)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Sets each column's width to the widest line text measured in its cells plus 300.
    ''' </summary>
    Private Sub AutoFitColumns(ByRef tbl As Table, Optional ByVal minsiz As Integer = 0)
        Dim item(tbl.Columns.Count() - 1) As Integer
        Dim cellwid As Integer
        Dim tc As TableCell
        For Each tc In tbl.Cells
            cellwid = 0
            For lin As Integer = tc.Start To tc.Start + tc.Length - 1
                If (ReportSettings.EditorHost.textControl1.Lines.GetItem(lin).TextBounds.Width > cellwid) Then
                    cellwid = ReportSettings.EditorHost.textControl1.Lines.GetItem(lin).TextBounds.Width
                End If
            Next
            If (cellwid > item.GetValue(tc.Column - 1)) Then
                item.SetValue(cellwid, tc.Column - 1)
            End If
        Next
        Dim c As Integer
        ' Columns.GetItem is one-based while the width array is zero-based, hence c - 1.
        For c = 1 To tbl.Columns.Count
            If item.GetValue(c - 1) <> 0 Then
                ' A column whose text measured 0 keeps its width. With minsiz 0, a column
                ' measuring 1200 becomes 1500. With minsiz 1000, that column is left alone and one
                ' measuring 800 becomes 1100.
                If (item.GetValue(c - 1) <= minsiz Or minsiz = 0) Then
                    tbl.Columns.GetItem(c).Width = item.GetValue(c - 1) + 300
                End If
            End If
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Builds a matrix table of NumRows + 3 rows by NumColumns + 3 columns. Row 1 holds the merged
    ''' column heading, the following rows hold permutation_ax, and the last column is collapsed to
    ''' width 0.
    ''' </summary>
    Public Sub BuildMatrixTable(ByVal tableId As Integer, ByRef cs2 As MatrixPrinter.MatPrintType, ByRef permutation_ax As Object(,), ByRef HType As ReportTypes.HeType)
        With ReportSettings.EditorHost.textControl1
            ' Example: NumRows 2 and NumColumns 3 give a 5 by 6 table.
            Dim reta As Boolean = .Tables.Add(cs2.NumRows + 3, cs2.NumColumns + 3, tableId)
            .Tables.GridLines = False
        End With
        Dim tbl As Table = ReportSettings.EditorHost.textControl1.Tables.GetItem(tableId)
        Dim rowno As Integer
        Dim colno As Integer
        With tbl
            .Select()
            ReportSettings.EditorHost.textControl1.Selection.Bold = False
            ReportSettings.EditorHost.textControl1.Selection.Length = 0
            .Cells.GetItem(1, 2).Text = cs2.ColumnHeading
            ' Fills rows 2 to NumRows + 3, giving each a top-aligned, 400-high layout with thin
            ' black top and bottom borders and right-aligned text.
            For rowno = 1 To cs2.NumRows + 2
                .Rows.GetItem(rowno + 1).CellFormat.VerticalAlignment = TXTextControl.VerticalAlignment.Top
                .Rows.GetItem(rowno + 1).MinimumHeight = 400
                .Rows.GetItem(rowno + 1).CellFormat.BottomBorderWidth = 1
                .Rows.GetItem(rowno + 1).CellFormat.BottomBorderColor = Color.Black
                .Rows.GetItem(rowno + 1).CellFormat.TopBorderWidth = 1
                .Rows.GetItem(rowno + 1).CellFormat.TopBorderColor = Color.Black
                .Rows.GetItem(rowno + 1).Select()
                ReportSettings.EditorHost.textControl1.Selection.ParagraphFormat.Alignment = TXTextControl.HorizontalAlignment.Right
                For colno = 1 To cs2.NumColumns + 2
                    ' Cell (rowno + 1, colno) takes permutation_ax(rowno, colno - 1), so the array
                    ' must cover rows 1..NumRows + 2 and columns 0..NumColumns + 1; with the 5 by
                    ' 6 example that is rows 1..4 and columns 0..4.
                    .Cells.GetItem(rowno + 1, colno).Text = permutation_ax(rowno, colno - 1)
                Next
            Next
        End With
        Call AutoFitColumns(tbl, 0)
        ' Column sizes come from AutoFitColumns before the last column is set to width 0.
        tbl.Columns.GetItem(cs2.NumColumns + 3).Width = 0
        With ReportSettings.EditorHost.textControl1
            tbl.Rows.GetItem(1).IsHeader = True
            tbl.Rows.GetItem(1).MinimumHeight = 400
            tbl.Rows.GetItem(1).CellFormat.BackColor = Color.WhiteSmoke
            tbl.Rows.GetItem(1).CellFormat.VerticalAlignment = TXTextControl.VerticalAlignment.Top
            ' Cell Start is one-based while Selection.Start is zero-based, hence the - 1. The
            ' length spans from cell (1,2) across the heading row, so MergeCells joins those cells
            ' into one centered bold heading.
            .Selection.Start = tbl.Cells.GetItem(1, 2).Start - 1
            .Selection.Length = tbl.Cells.GetItem(1, 2).Length + cs2.NumColumns + 1
            .Selection.ParagraphFormat.Alignment = TXTextControl.HorizontalAlignment.Center
            .Selection.Bold = True
            ' Rows 1 and 2 are marked as header rows; row 2 and column 1 get a light yellow fill
            ' and bold text.
            Dim merge As Boolean = tbl.MergeCells()
            tbl.Rows.GetItem(2).IsHeader = True
            tbl.Rows.GetItem(2).MinimumHeight = 400
            tbl.Rows.GetItem(2).CellFormat.BackColor = Color.LightYellow
            tbl.Rows.GetItem(2).CellFormat.VerticalAlignment = TXTextControl.VerticalAlignment.Center
            tbl.Rows.GetItem(2).Select()
            .Selection.Bold = True
            tbl.Columns.GetItem(1).CellFormat.BackColor = Color.LightYellow
            tbl.Columns.GetItem(1).Select()
            .Selection.Bold = True
            tbl.Cells.GetItem(2, 1).CellFormat.BackColor = Color.WhiteSmoke
            tbl.Cells.GetItem(2, 1).CellFormat.VerticalAlignment = TXTextControl.VerticalAlignment.Top
            ' Centers the text of cell (2,1), which is filled WhiteSmoke to match the heading row.
            .Selection.Start = tbl.Cells.GetItem(2, 1).Start - 1
            .Selection.Length = tbl.Cells.GetItem(2, 1).Length
            .Selection.ParagraphFormat.Alignment = TXTextControl.HorizontalAlignment.Center

            ' Cells (1,1) and (1, NumColumns + 2) get transparent fills and borders, so the
            ' heading row looks like it floats over the data.
            tbl.Cells.GetItem(1, 1).CellFormat.BackColor = Color.Transparent
            tbl.Cells.GetItem(1, 1).CellFormat.LeftBorderWidth = 1
            tbl.Cells.GetItem(1, 1).CellFormat.LeftBorderColor = Color.Transparent
            tbl.Cells.GetItem(1, 1).CellFormat.RightBorderWidth = 1
            tbl.Cells.GetItem(1, 1).CellFormat.RightBorderColor = Color.Transparent
            tbl.Cells.GetItem(1, 1).CellFormat.TopBorderWidth = 1
            tbl.Cells.GetItem(1, 1).CellFormat.TopBorderColor = Color.Transparent
            tbl.Cells.GetItem(1, cs2.NumColumns + 2).CellFormat.BackColor = Color.Transparent
            tbl.Cells.GetItem(1, cs2.NumColumns + 2).CellFormat.RightBorderWidth = 1
            tbl.Cells.GetItem(1, cs2.NumColumns + 2).CellFormat.RightBorderColor = Color.Transparent
            tbl.Cells.GetItem(1, cs2.NumColumns + 2).CellFormat.TopBorderWidth = 1
            tbl.Cells.GetItem(1, cs2.NumColumns + 2).CellFormat.TopBorderColor = Color.Transparent
            ' Thick 40-width borders frame the last row and the first column.
            tbl.Rows.GetItem(cs2.NumRows + 3).CellFormat.TopBorderWidth = 40
            tbl.Rows.GetItem(cs2.NumRows + 3).CellFormat.BottomBorderWidth = 40
            tbl.Columns.GetItem(1).CellFormat.LeftBorderWidth = 40
            tbl.Columns.GetItem(1).CellFormat.RightBorderWidth = 40
        End With
        With ReportSettings.EditorHost.textControl1
            ' Places the caret at the start of the last row's first cell and splits the table
            ' there with TableAddPosition.After.
            .Selection.Start = tbl.Cells.GetItem(cs2.NumRows + 3, 1).Start - 1
            .Selection.Length = 0
            Dim splited As Boolean = tbl.Split(TXTextControl.TableAddPosition.After)
            ' Turns bold off and sets left alignment at the caret, so following text does not take
            ' the table's formatting.
            .Selection.Bold = False
            .Selection.ParagraphFormat.Alignment = TXTextControl.HorizontalAlignment.Left
            .Selection.Length = 0
        End With
    End Sub
End Module
End Namespace
