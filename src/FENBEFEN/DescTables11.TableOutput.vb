' Builds a descriptive-statistics table for the rows whose ItemIds match one break value and
' writes it out as one or more printed levels. WriteTableOutput fills a Block: row labels from
' filtered entries, column labels from the column factors, and one statistic per cell.
' BuildDataTable then reshapes that Block into ClusterModel.Options levels according to the
' OutputSpec placement and content settings. Each level is passed in turn to PrintHeader,
' WriteTableBody and WriteStatsTable.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class DescTables11


    ''' <summary>
    ''' Fills Block B, with one row per entry of Context.Sizes whose Assignments value is negative
    ''' and one column per column factor, then reshapes and prints it.
    ''' </summary>
    Private Sub WriteTableOutput(ByVal TypeBreak As Integer, ByRef Spec As ClusterModel.OutputSpec)

        Dim G As Integer
        Dim I As Integer
        Dim N, C, R, X As Integer
        Dim B As ClusterModel.Block
        Dim M As ClusterModel.Options


        ' The cells have Context.Iterations rows. The row loops below must produce no more
        ' labelled rows than that.
        B.Allocate(Context.Iterations, ColumnTotal, 0)
        B.Title = ""
        B.Subtitle = StringTable.GetString(340278)
        B.Footer = StringTable.GetString(340341)

        I = 0
        For N = 1 To LastRow
            G = Context.Sizes(N)
            If Context.Assignments(G) < 0 Then
                I += 1
                B.RowLabels(I) = Context.Labels(G)
            End If
        Next N

        I = 0
        For C = 1 To ColumnTotal
            I += 1
            B.ColumnLabels(I) = ColumnWriter.FactorLabel(ColumnFactors(C), BreakParms(1).VariableNames, ColumnIndex)
        Next C

        ' With no iterations the cells stay unfilled, but the labels are still laid out and
        ' printed.
        If Context.Iterations > 0 Then
            ReDim Sections(RowCount)
            SummaryStatistics.AllocateFlagArrays(RowCount, Sections)
            Context.ColumnCount = 0

            ' Collects into Sections every row whose ItemIds equal TypeBreak. ColumnCount ends as
            ' the number of matches, and Flags(0) = 1 marks each one.
            For G = FirstRow To MaxRow
                ' Every 1000 rows (for example G = 3000), yields to the UI and appends the row
                ' number to the notes panel as progress.
                If (G Mod 1000) = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(G))
                End If
                If ItemIds(G) = TypeBreak Then
                    Context.ColumnCount += 1
                    Sections(Context.ColumnCount).RowNumber = G
                    Sections(Context.ColumnCount).Flags(0) = 1
                End If
            Next G

            ' Statistics are computed only when at least one row matched the break value.
            If Context.ColumnCount > 0 Then
                Context.MinIndex = 0
                For R = 1 To ColumnTotal
                    Context.RowCount = 1
                    Context.Seed = 0
                    ' Resets RowCount and Seed before each call, so each column factor is
                    ' summarised from the same starting state over the collected Sections.
                    AnalysisHelpers.ComputeDescriptiveStats(Sections, ColumnFactors(R), BreakParms(1).Freq, Context, Panel)
                    I = 0
                    For X = 1 To LastRow
                        G = Context.Sizes(X)
                        If Context.Assignments(G) < 0 Then
                            I += 1
                            ' Takes the statistic for entry G from the summary just computed for
                            ' column R.
                            B.Cells(I, R) = AnalysisHelpers.SelectStatistic(G, Context.Summary, Labels(G))
                        End If
                    Next X
                Next R
            End If
        End If

        ' Reshapes the filled block into print levels according to Spec.
        M = BuildDataTable(B, Spec)

        ' Each level is printed as a header, then a body, then statistics, in that order.
        For G = 1 To M.MaxLevel
            AnalysisHelpers.PrintHeader(StringTable.GetString(340624), TableKind, Mode, M.Levels(G), Spec, PrintExtra, PrintFlags, HeData)
            WriteTableBody(G, M.MaxLevel, B, M.Levels(G), Spec)
            WriteStatsTable(M.Levels(G), Spec)
        Next G
    End Sub

    ''' <summary>
    ''' Returns one Options level per summary item. Each level gets titles, labels and cells taken
    ''' from Src according to where Spec places legend and title, and what it puts in header, body,
    ''' footer and summary.
    ''' </summary>
    Private Function BuildDataTable(ByVal Src As ClusterModel.Block, ByVal Spec As ClusterModel.OutputSpec) As ClusterModel.Options
        Dim M As ClusterModel.Options
        Dim C, I, J, N, V, V2 As Integer

        ' SummaryContents sets the number of levels: 1 when NotSet, one per Src column for Data,
        ' one per Src row for Stats.
        Select Case Spec.SummaryContents
            Case Enums._TableContents.NotSet
                M.MaxLevel = 1
            Case Enums._TableContents.Data
                M.MaxLevel = Src.ColumnCount
            Case Enums._TableContents.Stats
                M.MaxLevel = Src.RowCount
        End Select


        Call M.Allocate(M.MaxLevel)


        For C = 1 To M.MaxLevel
            With M.Levels(C)
                Select Case Spec.SummaryContents
                    Case Enums._TableContents.NotSet
                        .Title = Src.Title
                    Case Enums._TableContents.Data
                        .Title = Src.ColumnLabels(C)
                    Case Enums._TableContents.Stats
                        .Title = Src.RowLabels(C)
                End Select

                ' Src column labels and footer go to rows, columns or layers, as set by
                ' LegendLocation. TitleLocation is applied afterwards, so if both name the same
                ' location the row-label side wins.
                Select Case Spec.LegendLocation
                    Case Enums._ItemLoc.Row
                        .RowCount = Src.ColumnCount
                        .Subtitle = Src.Footer
                        .RowLabels = Src.ColumnLabels.Clone()
                    Case Enums._ItemLoc.Column
                        .ColumnCount = Src.ColumnCount
                        .Footer = Src.Footer
                        .ColumnLabels = Src.ColumnLabels.Clone()
                    Case Enums._ItemLoc.SubRow
                        .LayerCount = Src.ColumnCount
                        .Caption = Src.Footer
                        .LayerLabels = Src.ColumnLabels.Clone()
                End Select

                Select Case Spec.TitleLocation
                    Case Enums._ItemLoc.Row
                        .RowCount = Src.RowCount
                        .Subtitle = Src.Subtitle
                        .RowLabels = Src.RowLabels.Clone()
                    Case Enums._ItemLoc.Column
                        .ColumnCount = Src.RowCount
                        .Footer = Src.Subtitle
                        .ColumnLabels = Src.RowLabels.Clone()
                    Case Enums._ItemLoc.SubRow
                        .LayerCount = Src.RowCount
                        .Caption = Src.Subtitle
                        .LayerLabels = Src.RowLabels.Clone()
                End Select

                ' With no body contents the level collapses to a single column, whose label comes
                ' from HeaderContents, or from a fixed string when a footer is set. With no header
                ' contents it collapses to a single row instead.
                If Spec.BodyContents = Enums._TableContents.NotSet Then
                    .ColumnCount = 1
                    .ColumnLabels = New String(1) {}
                    .Footer = ""
                    If Spec.FooterContents = Enums._TableContents.NotSet Then
                        Select Case Spec.HeaderContents
                            Case Enums._TableContents.Data
                                .ColumnLabels(1) = Src.RowLabels(C)
                            Case Enums._TableContents.Stats
                                .ColumnLabels(1) = Src.ColumnLabels(C)
                        End Select
                    Else
                        .ColumnLabels(1) = StringTable.GetString(340963)
                    End If
                ElseIf Spec.HeaderContents = Enums._TableContents.NotSet Then
                    .RowCount = 1
                    .RowLabels = New String(1) {}
                    .Subtitle = ""
                    Select Case Spec.BodyContents
                        Case Enums._TableContents.Data
                            .RowLabels(1) = Src.RowLabels(C)
                        Case Enums._TableContents.Stats
                            .RowLabels(1) = Src.ColumnLabels(C)
                    End Select
                End If

                ' Without a summary, the full Src grid is copied into the level, transposed,
                ' as-is, or flattened into one column, depending on the footer and header
                ' settings.
                Select Case Spec.SummaryContents
                    Case Enums._TableContents.NotSet
                        Select Case Spec.FooterContents
                            Case Enums._TableContents.NotSet
                                Select Case Spec.HeaderContents
                                    Case Enums._TableContents.Data
                                        ' Transposes the grid: Src cell (row J, column I) becomes
                                        ' level cell (I, J).
                                        ReDim .Cells(Src.ColumnCount, Src.RowCount)
                                        For J = 1 To Src.RowCount
                                            For I = 1 To Src.ColumnCount
                                                .Cells(I, J) = Src.Cells(J, I).Clone()
                                            Next I
                                        Next J

                                    Case Enums._TableContents.Stats
                                        .Cells = Src.Cells.Clone()
                                End Select
                            Case Enums._TableContents.Data
                                ' Flattens row by row. For a 2×3 Src grid, Src cell (2,1) lands at
                                ' N = 4; for Stats, flattening column by column puts it at N = 2.
                                ReDim .Cells(.RowCount * .LayerCount, 1)
                                N = 0
                                For V = 1 To Src.RowCount
                                    For V2 = 1 To Src.ColumnCount
                                        N += 1
                                        .Cells(N, 1) = Src.Cells(V, V2).Clone()
                                    Next V2
                                Next V
                            Case Enums._TableContents.Stats
                                ReDim .Cells(.RowCount * .LayerCount, 1)
                                N = 0
                                For V2 = 1 To Src.ColumnCount
                                    For V = 1 To Src.RowCount
                                        N += 1
                                        .Cells(N, 1) = Src.Cells(V, V2).Clone()
                                    Next V
                                Next V2
                        End Select

                    ' With a summary, each level holds only row C or column C of Src. The body
                    ' block runs after the header block, so when both are set its shape replaces
                    ' the header's.
                    Case Else
                        Select Case Spec.HeaderContents
                            Case Enums._TableContents.Data
                                ReDim .Cells(Src.ColumnCount, 1)
                                For V = 1 To Src.ColumnCount
                                    .Cells(V, 1) = Src.Cells(C, V).Clone()
                                Next V
                            Case Enums._TableContents.Stats
                                ReDim .Cells(Src.RowCount, 1)
                                For V = 1 To Src.RowCount
                                    .Cells(V, 1) = Src.Cells(V, C).Clone()
                                Next V
                        End Select
                        ' Body contents give a single row: Data copies Src row C across, Stats
                        ' copies Src column C across.
                        Select Case Spec.BodyContents
                            Case Enums._TableContents.Data
                                ReDim .Cells(1, Src.ColumnCount)
                                For V = 1 To Src.ColumnCount
                                    .Cells(1, V) = Src.Cells(C, V).Clone()
                                Next V
                            Case Enums._TableContents.Stats
                                ReDim .Cells(1, Src.RowCount)
                                For V = 1 To Src.RowCount
                                    .Cells(1, V) = Src.Cells(V, C).Clone()
                                Next V
                        End Select
                End Select
            End With
        Next C

        BuildDataTable = M
    End Function


End Class

End Namespace
