' Turns a block of cells into the two-dimensional data, labels and titles that a box-plot section
' needs, and passes them to the report writer. In the block, each row is followed by its layers,
' and then come the columns. WriteStatsTable and WriteTableBody each reset the shared CellCounter,
' run a preparer, and write a picture section only if the counter is above zero afterwards.
' PrepareChartData, used by WriteStatsTable, picks one of six layouts from the column, layer and
' row counts, and fills an empty block Title in place. The two copy helpers pull one layer's cells
' out of a block into a one-column array, either interleaved or column by column.
Namespace FENBEFEN
Partial Public NotInheritable Class DescTables11

    ' ---------------------------------------------------------------------------------------------   
    ' From GetVarData - put data in to 2-D form
    ' ---------------------------------------------------------------------------------------------   

    Private Sub CopyCellsToArray(ByVal d As Integer, ByRef e(,) As Reporting.ClusterModel.Cell, ByRef g As Reporting.ClusterModel.Block)

        ' For each column, the source row starts at layer d and steps by LayerCount, so it reads
        ' layer d of every row. The target index starts at the column number and steps by
        ' ColumnCount, which interleaves the columns. With 2 columns, 3 rows, 4 layers and d = 2,
        ' column 1 fills e(1), e(3), e(5) from cell rows 2, 6, 10, and column 2 fills e(2), e(4),
        ' e(6). The first dimension of e needs at least RowCount times ColumnCount slots from
        ' index 1.
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim k As Integer = 1
        Dim l As Integer = 1

        Dim m As Integer
        Dim n As Integer

        For m = k To g.ColumnCount
            i = d
            j = m
            For n = l To g.RowCount
                e(j, 1) = CType(g.Cells(i, m).Clone, Reporting.ClusterModel.Cell)
                j = j + g.ColumnCount
                i = i + g.LayerCount
            Next n
        Next m

    End Sub

    ''' <summary>
    ''' Reads the same cells as CopyCellsToArray but writes them one column after another through a
    ''' single running index. With 2 columns, 3 rows, 4 layers and d = 2, column 1 fills e(1) to
    ''' e(3) from cell rows 2, 6, 10, and column 2 fills e(4) to e(6).
    ''' </summary>
    Private Sub CopyCellsByRow(ByVal d As Integer, ByRef e(,) As Reporting.ClusterModel.Cell, ByRef g As Reporting.ClusterModel.Block)
        Dim i As Integer
        Dim j As Integer = 0
        Dim k As Integer = 1
        Dim l As Integer = 1
        Dim m As Integer
        Dim n As Integer

        For m = k To g.ColumnCount
            i = d
            For n = l To g.RowCount
                j = j + 1
                e(j, 1) = CType(g.Cells(i, m).Clone, Reporting.ClusterModel.Cell)
                i = i + g.LayerCount
            Next n
        Next m
    End Sub
    ' ---------------------------------------------------------------------------------------------
    ' Create title, put in wording that is output for that group
    ' ---------------------------------------------------------------------------------------------   
    Private Sub WriteStatsTable(ByRef d As Reporting.ClusterModel.Block, ByRef e As Reporting.ClusterModel.OutputSpec)
        Dim g As String
        Dim i As Enums._TableContents
        ' Nothing is prepared or written when LineCount is zero.
        If (LineCount = 0) Then Return

        g = ""
        i = e.SummaryContents
        If i = Enums._TableContents.Stats Then
            ' For a stats-only table, the suffix from entry 352839 is appended unless the title
            ' already ends with it, so the suffix is never doubled. Other contents use the title
            ' as it stands, and an empty block title leaves only the leading text.
            g = Reporting.StringTable.GetString(629425) & If((Not (d.Title = "")), (Reporting.StringTable.GetString(325985) & d.Title & If((Not (Right(d.Title, 1) = Reporting.StringTable.GetString(352839))), Reporting.StringTable.GetString(352839), "")), "")
        Else
            g = Reporting.StringTable.GetString(629425) & If((Not (d.Title = "")), (Reporting.StringTable.GetString(325985) & d.Title), "")
        End If
        ' Counting starts from zero here so that WritePictureSection sees only the cells written for
        ' this table.
        CellCounter = 0
        ' Passing True makes PrepareChartData take its two form settings from Records 86 and 87
        ' instead of 84 and 85. The heading g is built before this call, so a title that
        ' PrepareChartData writes into an empty d.Title is not in this heading.
        PrepareChartData(d, e, True)
        If (CellCounter > 0) Then
            HeData.PictureSizeFlag = 12
            HeData.FirstSectionTitle = 1
            Reporting.ReportPrinter.WritePictureSection(CellCounter, g, HeData.Ptt.Line2b, 32, 33, 1, Captions, SectionTotal, Headers, Rulers, SectionLists, HeData)
        End If
    End Sub


    ' ---------------------------------------------------------------------------------------------
    ' Create title, put in wording that is output for that group
    ' ---------------------------------------------------------------------------------------------   
    Private Sub WriteTableBody(ByVal d As Integer, ByVal e As Integer, ByRef g As Reporting.ClusterModel.Block, ByRef i As Reporting.ClusterModel.Block, ByRef j As Reporting.ClusterModel.OutputSpec)
        Dim k As String

        ' A TextLimit of zero skips the whole body.
        If (TextLimit = 0) Then Return

        k = ""
        ' The reset makes the check below count only cells written by the chosen preparer.
        CellCounter = 0
        ' Columns picks the preparer by axis count. Any value other than 0, 1 or 2 runs none,
        ' leaves CellCounter at zero and so writes nothing. k starts empty and is passed to the
        ' preparer before it serves as the section title.
        Select Case j.Columns
            Case 0
                PrepareTableCharts(k, g, i, j)
            Case 1
                PrepareChartsOneAxis(d, e, k, g, i, j)
            Case 2
                PrepareChartsTwoAxes(d, e, k, g, i, j)
        End Select

        If (CellCounter > 0) Then
            HeData.FirstSectionTitle = 1
            ' A single picture gets size flag 12, as in WriteStatsTable, while several pictures
            ' get 0.
            If CellCounter = 1 Then
                HeData.PictureSizeFlag = 12
            Else
                HeData.PictureSizeFlag = 0
            End If
            Reporting.ReportPrinter.WritePictureSection(CellCounter, k, HeData.Ptt.Line2b, 32, 33, 1, Captions, SectionTotal, Headers, Rulers, SectionLists, HeData)
        End If
    End Sub

    ' ---------------------------------------------------------------------------------------------
    ' STRUCTURE GROUP - NORMAL
    ' Create and check structure labels
    ' ---------------------------------------------------------------------------------------------   
    Private Sub PrepareChartData(ByRef d As Reporting.ClusterModel.Block, ByRef e As Reporting.ClusterModel.OutputSpec, Optional ByVal g As Boolean = False)
        ' Working counts for rows, columns and layers start from the block and may be trimmed
        ' below. d.RowCount, d.ColumnCount and d.LayerCount stay unchanged and still drive the
        ' cell indexing.
        Dim i As Integer = d.RowCount
        Dim k As Integer = d.ColumnCount
        Dim l As Integer = d.LayerCount
        Dim bHasMean As Boolean = False
        Dim bHasSD As Boolean = False
        Dim bHasMedian As Boolean = False
        Dim oBoxType As Reporting.BoxPlotRendering.BoxPlotInStructure
        Dim p As String()
        Dim q As String()
        Dim r As Integer
        Dim s As Integer
        Dim x(0, 0) As Double
        Dim aa As Integer
        Dim ab As Integer
        Dim ac As Integer
        Dim ad As Integer
        Dim ae As Integer
        Dim af As Integer
        Dim ag As Integer
        Dim ah As Integer
        Dim ai As Integer
        Dim aj As Integer
        Dim ak As Integer
        Dim al As Integer

        ' In crossed mode with no header, a G1 or G2 setting on the header, body or footer
        ' contents drops the last row, column or layer from the working counts. Only the layer
        ' case also changes indexing: bHasMedian makes the loops below step over each row's final
        ' layer cell without storing it.
        If (Mode = 1) Then     ' CROSSED
            If HasHeader = 0 Then
                If (e.HeaderContents = Enums._TableContents.G1 Or e.HeaderContents = Enums._TableContents.G2) Then
                    i -= 1
                    bHasMean = True
                End If
                If (e.BodyContents = Enums._TableContents.G1 Or e.BodyContents = Enums._TableContents.G2) Then
                    k -= 1
                    bHasSD = True
                End If
                If (e.FooterContents = Enums._TableContents.G1 Or e.FooterContents = Enums._TableContents.G2) Then
                    l -= 1
                    bHasMedian = True
                End If
            End If
        End If

        p = New String(0) {}
        q = New String(0) {}

        Dim TableTitle As String
        Dim TempStructureString As String


        TableTitle = Reporting.StringTable.GetString(942001)

        ' Group titles go into the structure only when the first paragraph value of Records(118)
        ' is 1.
        If Records(118).ParagraphValues(0) = 1 Then     ' DISPLAY GROUP TITLES
            TempStructureString = HeData.Ptt.Line2b
        Else
            TempStructureString = ""
        End If

        CaptionText = Reporting.StringTable.GetString(942022)
        HeaderText = Reporting.StringTable.GetString(942037)
        FooterText = Reporting.StringTable.GetString(942052)

        ' Six layouts follow, chosen by one column versus several, then by whether layers are
        ' present, then by row count. Each layout sets r by s as the size of x and of the label
        ' arrays p (rows) and q (columns), all used from index 1.
        If (d.ColumnCount = 1) Then
            If (d.LayerCount > 0) Then
                r = i
                s = l
                ReDim p(r)
                ReDim q(s)
                ReDim x(r, s)
                ac = 0
                ad = 0
                ' Cells run row by row with each row's layers consecutive, so ac counts through
                ' them continuously while ad restarts for each row. With LayerCount 3 and
                ' bHasMedian, row 1 takes cells 1 and 2 and skips 3, and row 2 takes cells 4 and
                ' 5.
                For aa = 1 To r
                    ad = 0
                    For ab = 1 To d.LayerCount
                        ac = ac + 1
                        If Not (bHasMedian And ab = d.LayerCount) Then
                            ad = ad + 1
                            x(aa, ad) = CDbl(d.Cells(ac, 1).Value)
                        End If
                    Next
                Next
                ' Assigning the block's label arrays replaces the arrays sized above rather than
                ' filling them.
                p = d.RowLabels
                q = d.LayerLabels
                CaptionText = If((d.Title = ""), d.ColumnLabels(1), d.Title)
                HeaderText = d.Subtitle
                FooterText = d.Caption
                Select Case e.SummaryContents
                    Case Enums._TableContents.Stats, Enums._TableContents.DataAndStats
                        TableTitle = CaptionText & Reporting.StringTable.GetString(560761) & HeaderText & Reporting.StringTable.GetString(560761) & FooterText
                    Case Else
                        TableTitle = HeaderText & Reporting.StringTable.GetString(560761) & FooterText & If(e.Columns > 0, Reporting.StringTable.GetString(49370) & CaptionText & Reporting.StringTable.GetString(36888), "")

                End Select
            ElseIf (d.RowCount > 1) Then
                r = i
                s = 1
                ReDim p(r)
                ReDim q(s)
                ReDim x(r, 1)
                For aa = 1 To r
                    x(aa, 1) = CDbl(d.Cells(aa, 1).Value)
                Next
                p = d.RowLabels
                ' With one column and no layers there is a single series, so q gets one generic
                ' label from the string table.
                q(1) = Reporting.StringTable.GetString(340963)
                CaptionText = If((d.Title = ""), d.ColumnLabels(1), d.Title)
                HeaderText = d.Subtitle
                If (e.SummaryContents = Enums._TableContents.DataAndStats) Then
                    TableTitle = d.Title & Reporting.StringTable.GetString(560761) & HeaderText
                Else
                    TableTitle = CaptionText & Reporting.StringTable.GetString(560761) & HeaderText
                End If
            Else
                r = 1
                s = 1
                ReDim p(r)
                ReDim q(s)
                ReDim x(r, 1)
                For aa = 1 To r
                    x(aa, 1) = CDbl(d.Cells(aa, 1).Value)
                Next
                ' An empty Subtitle switches the row labels to the column labels and the header
                ' text to the footer.
                If (d.Subtitle = "") Then
                    p = d.ColumnLabels
                    HeaderText = d.Footer
                    CaptionText = If((d.Title = ""), d.ColumnLabels(1), d.Title)
                Else
                    p = d.RowLabels
                    HeaderText = d.Subtitle
                    CaptionText = If((d.Title = ""), d.ColumnLabels(1), d.Title)
                End If
                q(1) = Reporting.StringTable.GetString(340963)
                If (e.SummaryContents = Enums._TableContents.DataAndStats) Then
                    TableTitle = d.Title & Reporting.StringTable.GetString(560761) & HeaderText
                Else
                    TableTitle = CaptionText & Reporting.StringTable.GetString(560761) & HeaderText
                End If
            End If
        Else
            If (d.LayerCount > 0) Then
                ' Rows and kept layers are flattened into r = rows times layers, one x row per
                ' pair, while columns stay as columns.
                r = (i * l)
                s = k
                ReDim p(r)
                ReDim q(s)
                ReDim x(r, s)
                ac = 0
                ad = 0
                ' ac and ad restart for every column, so each column is packed the same way. With
                ' 2 rows, LayerCount 3 and the last layer dropped, x rows 1 to 4 come from cell
                ' rows 1, 2, 4 and 5.
                For ae = 1 To s
                    ac = 0
                    ad = 0
                    For af = 1 To i
                        For ag = 1 To d.LayerCount
                            ac = ac + 1
                            If Not (bHasMedian = True And ag = d.LayerCount) Then
                                ad = ad + 1
                                x(ad, ae) = CDbl(d.Cells(ac, ae).Value)
                            End If
                        Next
                    Next
                Next

                ' Labels follow the same row-then-layer order as the packing. In that example,
                ' p(1) to p(4) read row 1 layer 1, row 1 layer 2, row 2 layer 1 and row 2 layer 2,
                ' each pair joined by the separator string.
                ac = 0
                For ah = 1 To i
                    For ai = 1 To l
                        ac = ac + 1
                        p(ac) = d.RowLabels(ah) & Reporting.StringTable.GetString(1743) & d.LayerLabels(ai)
                    Next
                Next
                q = d.ColumnLabels
                HeaderText = d.Subtitle & Reporting.StringTable.GetString(1743) & d.Caption
                FooterText = d.Footer
                If (e.SummaryContents = Enums._TableContents.NotSet) Then
                    CaptionText = Reporting.StringTable.GetString(340963)
                    TableTitle = HeaderText & Reporting.StringTable.GetString(560761) & FooterText
                Else
                    CaptionText = d.Title
                    TableTitle = CaptionText & Reporting.StringTable.GetString(560761) & HeaderText & Reporting.StringTable.GetString(560761) & FooterText
                End If
            ElseIf (i = 1) Then
                ' A single row with several columns is turned on its side: each column becomes an
                ' x row, and the column labels become the row labels.
                r = k
                s = 1
                ReDim p(r)
                ReDim q(s)
                ReDim x(r, 1)
                For aj = 1 To r
                    x(aj, 1) = CDbl(d.Cells(1, aj).Value)
                Next
                p = d.ColumnLabels
                q(1) = Reporting.StringTable.GetString(340963)
                CaptionText = If((d.Title = ""), d.RowLabels(1), d.Title)
                HeaderText = d.Footer
                If (e.SummaryContents = Enums._TableContents.DataAndStats) Then
                    TableTitle = d.Title & Reporting.StringTable.GetString(560761) & HeaderText
                Else
                    TableTitle = CaptionText & Reporting.StringTable.GetString(560761) & HeaderText
                End If
            Else
                ' The general case copies the grid directly, row for row and column for column.
                r = i
                s = k
                ReDim p(r)
                ReDim q(s)
                ReDim x(r, s)
                For ak = 1 To r
                    For al = 1 To s
                        x(ak, al) = CDbl(d.Cells(ak, al).Value)
                    Next
                Next
                p = d.RowLabels
                q = d.ColumnLabels
                HeaderText = d.Subtitle
                FooterText = d.Footer
                If (Not (d.Title = "")) Then
                    CaptionText = d.Title
                    TableTitle = CaptionText & Reporting.StringTable.GetString(560761) & HeaderText & Reporting.StringTable.GetString(560761) & FooterText
                Else
                    CaptionText = Reporting.StringTable.GetString(340963)
                    TableTitle = HeaderText & Reporting.StringTable.GetString(560761) & FooterText
                End If
            End If
        End If

        ' d is written through here, so a block with no title keeps the composed TableTitle
        ' afterwards, and later code sees it as titled.
        If (d.Title = "") Then
            d.Title = TableTitle
        End If

        ' oBoxType is passed here without a prior assignment and then handed on to
        ' WriteBoxPlotForm.
        Reporting.ReportWriter4.BuildBoxPlotStructure(r, s, x, p, q, HeaderText, CaptionText, FooterText, TableTitle, TempStructureString, oBoxType)

        ' The flag chooses which pair of form settings is used. Both forms get r times s cells,
        ' and the callers read CellCounter after this returns to decide whether to write a picture
        ' section.
        If (g) Then
            Reporting.ReportWriter4.WriteBoxPlotForm(Enums._FormType.GRS, Reporting.ReportWriter4.FormOption.None, r * s, oBoxType, CellCounter, Captions, Records(86).ParagraphValues(0), Records(87).ParagraphValues(0), Panel, ShowNotes)
        Else
            Reporting.ReportWriter4.WriteBoxPlotForm(Enums._FormType.GRS, Reporting.ReportWriter4.FormOption.None, r * s, oBoxType, CellCounter, Captions, Records(84).ParagraphValues(0), Records(85).ParagraphValues(0), Panel, ShowNotes)
        End If


    End Sub


End Class
End Namespace
