' Plans where a report's items go and computes its descriptive statistics. ConfigureTableLayout
' places four items into four table areas: legend as Data, title as Stats, X axis as G1 and Y axis
' as G2. A Row location feeds HeaderContents, Column feeds BodyContents, SubRow feeds
' FooterContents and Table feeds SummaryContents. Explicit choices are applied first, Auto items
' are settled by ordered rule passes, and an area claimed twice becomes Error, which finally
' yields message labels. ComputeDescriptiveStats filters and weights rows, then fills only the
' summary slots whose Assignments entries are nonzero; SelectStatistic reads those slots by the
' same codes.
Imports System.Math
Imports FENBEFEN.Enums

Namespace Reporting
Partial Module AnalysisHelpers

    'Process the report options from the dialog into the General Report Info class.
    '   They are standardized and made easier to use
    Friend Sub ConfigureTableLayout(ByVal p As ReportKind, ByVal Frm As ReportTypes.CellRecord(), ByRef ri As ClusterModel.OutputSpec)

        ' Legend and title locations come straight from cells 106 and 107. Height (cell 2) and
        ' Margin (cell 7) act as on/off switches for the X and Y axes.
        ri.LegendLocation = CType(Frm(106).ParagraphValues(0), _ItemLoc)
        ri.TitleLocation = CType(Frm(107).ParagraphValues(0), _ItemLoc)
        ri.Height = CType(Frm(2).ParagraphValues(0), Integer)
        ri.Margin = CType(Frm(7).ParagraphValues(0), Integer)
        ' An axis reads its location from cell 109 or 111 only when its switch equals 1, and is
        ' NotUsed otherwise. Columns then counts the axes switched on, from 0 to 2. Example:
        ' Height 1 and Margin 0 give an X location from cell 109, Y NotUsed and Columns 1.
        ri.XAxisLocation = CType(If(ri.Height <> 1, _ItemLoc.NotUsed, Frm(109).ParagraphValues(0)), _ItemLoc)
        ri.YAxisLocation = CType(If(ri.Margin = 1, Frm(111).ParagraphValues(0), _ItemLoc.NotUsed), _ItemLoc)
        ri.Columns = 0
        If ri.Height = 1 Then
            ri.Columns += 1
        End If
        If ri.Margin = 1 Then
            ri.Columns += 1
        End If


        'Now, we try to guess on what the user wants


        ri.HeaderContents = _TableContents.NotSet
        ' Every area starts NotSet. An explicit title or axis claim on an area that already holds
        ' something turns that area into Error.
        ri.BodyContents = _TableContents.NotSet
        ri.FooterContents = _TableContents.NotSet
        ri.SummaryContents = _TableContents.NotSet

        'Default Unknowns
        Dim pnt As Integer
        Dim m() As Integer
        ' Rows is the count of indices parsed from cell 75, and Width is the number of selection
        ' flags in cell 129 equal to 1. A result of 0 falls back to 7 in both cases.
        SpecParser.ParseIndexList(pnt, Frm(75).ParagraphValues(0), ReportSettings.SheetColumnCount, ri.Rows, m, True, "")
        If ri.Rows = 0 Then ri.Rows = 7
        ReDim m(0)
        Dim t() As Integer
        Dim NumFlags As Integer
        Dim tmac() As Integer
        ButtonMetrics.ParseSelectionFlags(Frm(129).ParagraphValues(0), Frm(129).ListCount, NumFlags, t, tmac)
        For pnt = 1 To NumFlags
            If t(pnt) = 1 Then ri.Width += 1
        Next
        If ri.Width = 0 Then ri.Width = 7


        '---------------------------------------------------------------
        'First, we need to determine default locations by figuring out
        '   where the data or the stats should go.  We look for missing
        '   location information, and fill it in to best fit the data.
        '   After all rows, columns, subrows, and tables have been assigned,
        '   we worry about assigning any data.
        'Both Stats and Data must be filled in at this point.

        'Check Table and Row locations
        Dim AllAuto As Boolean
        AllAuto = False
        ' AllAuto records that both legend and title start as Auto. The one-row and one-width
        ' rules below clear it; if it survives, it allows the legend and title to be swapped near
        ' the end.
        If ri.LegendLocation = _ItemLoc.Auto And ri.TitleLocation = _ItemLoc.Auto Then AllAuto = True
        Select Case ri.LegendLocation

            Case _ItemLoc.Auto
                ' A legend set to Auto is settled here only when there is exactly one row. Without
                ' any axis in use it stays Auto for the later passes, yet AllAuto is still
                ' cleared.
                If ri.Rows = 1 Then

                    ' With one row and an axis in use, the legend takes the header in three cases:
                    ' one axis on SubRow with the title on Column or Table; one axis on Column
                    ' with the title on SubRow; or two axes, neither Auto nor Row, with the title
                    ' on Table. Otherwise it becomes summary data on Table.
                    If Not (ri.XAxisLocation = _ItemLoc.NotUsed) Or Not (ri.YAxisLocation = _ItemLoc.NotUsed) Then

                        'One to a row
                        If ri.Columns = 1 And ((ri.XAxisLocation = _ItemLoc.SubRow) Or (ri.YAxisLocation = _ItemLoc.SubRow)) And _
                                ((ri.TitleLocation = _ItemLoc.Column) Or (ri.TitleLocation = _ItemLoc.Table)) Then
                            ri.LegendLocation = _ItemLoc.Row
                            ri.HeaderContents = _TableContents.Data
                            'One to a column
                        ElseIf ri.Columns = 1 And ((ri.XAxisLocation = _ItemLoc.Column) Or (ri.YAxisLocation = _ItemLoc.Column)) And _
                                ri.TitleLocation = _ItemLoc.SubRow Then
                            ri.LegendLocation = _ItemLoc.Row
                            ri.HeaderContents = _TableContents.Data
                            'Two overall
                        ElseIf (ri.Columns = 2) And (ri.TitleLocation = _ItemLoc.Table) And _
                                (ri.XAxisLocation <> _ItemLoc.Auto) And (ri.XAxisLocation <> _ItemLoc.Row) And _
                                (ri.YAxisLocation <> _ItemLoc.Auto) And (ri.YAxisLocation <> _ItemLoc.Row) Then
                            ri.LegendLocation = _ItemLoc.Row
                            ri.HeaderContents = _TableContents.Data
                        Else
                            ri.LegendLocation = _ItemLoc.Table
                            ri.SummaryContents = _TableContents.Data
                        End If

                    End If
                    AllAuto = False
                End If

            ' An explicit legend location writes Data into its area without a check, since at this
            ' point every area is still NotSet.
            Case _ItemLoc.Row
                ri.HeaderContents = _TableContents.Data

            Case _ItemLoc.Column
                ri.BodyContents = _TableContents.Data

            Case _ItemLoc.SubRow
                ri.FooterContents = _TableContents.Data

            Case _ItemLoc.Table
                ' A legend on Table holds Data alone when no axis is used. With an axis in use and
                ' the title also on Table, the summary is marked DataAndStats in advance so the
                ' title pass accepts it. Example: legend Table, title Table and X on Row give
                ' DataAndStats.
                If ri.XAxisLocation = _ItemLoc.NotUsed And ri.YAxisLocation = _ItemLoc.NotUsed Then
                    ri.SummaryContents = _TableContents.Data
                Else
                    If ri.TitleLocation = _ItemLoc.Table Then
                        ri.SummaryContents = _TableContents.DataAndStats
                    Else
                        ri.SummaryContents = _TableContents.Data
                    End If
                End If
        End Select

        ' The title pass mirrors the legend pass, using Width instead of Rows and Stats instead of
        ' Data, and it sees the legend location settled above. Unlike the legend pass, it clears
        ' AllAuto only when an axis is in use.
        Select Case ri.TitleLocation
            Case _ItemLoc.Auto
                If ri.Width = 1 Then

                    If Not (ri.XAxisLocation = _ItemLoc.NotUsed) Or Not (ri.YAxisLocation = _ItemLoc.NotUsed) Then

                        'One to a row
                        If ri.Columns = 1 And ((ri.XAxisLocation = _ItemLoc.SubRow) Or (ri.YAxisLocation = _ItemLoc.SubRow)) And _
                                ((ri.LegendLocation = _ItemLoc.Column) Or (ri.LegendLocation = _ItemLoc.Table)) Then
                            ri.TitleLocation = _ItemLoc.Row
                            ri.HeaderContents = _TableContents.Stats
                            'One to a column
                        ElseIf ri.Columns = 1 And ((ri.XAxisLocation = _ItemLoc.Column) Or (ri.YAxisLocation = _ItemLoc.Column)) And _
                                ri.LegendLocation = _ItemLoc.SubRow Then
                            ri.TitleLocation = _ItemLoc.Row
                            ri.HeaderContents = _TableContents.Stats
                            'Two overall
                        ElseIf ri.Columns = 2 And ri.LegendLocation = _ItemLoc.Table And _
                                (ri.XAxisLocation <> _ItemLoc.Auto) And (ri.XAxisLocation <> _ItemLoc.Row) And _
                                (ri.YAxisLocation <> _ItemLoc.Auto) And (ri.YAxisLocation <> _ItemLoc.Row) Then
                            ri.TitleLocation = _ItemLoc.Row
                            ri.HeaderContents = _TableContents.Stats
                        ElseIf ri.LegendLocation = _ItemLoc.Table Then
                            ri.TitleLocation = _ItemLoc.Table
                            ri.SummaryContents = _TableContents.DataAndStats
                        Else
                            ri.TitleLocation = _ItemLoc.Table
                            ri.SummaryContents = _TableContents.Stats
                        End If
                        AllAuto = False

                    End If
                End If

            Case _ItemLoc.Row
                ' An explicit title on an area that already holds something marks that area Error.
                ri.HeaderContents = If(ri.HeaderContents = _TableContents.NotSet, _TableContents.Stats, _TableContents.Error)

            Case _ItemLoc.Column
                ri.BodyContents = If(ri.BodyContents = _TableContents.NotSet, _TableContents.Stats, _TableContents.Error)

            Case _ItemLoc.SubRow
                ri.FooterContents = If(ri.FooterContents = _TableContents.NotSet, _TableContents.Stats, _TableContents.Error)

            Case _ItemLoc.Table
                ' Table is the only area two items may share. Data becomes DataAndStats,
                ' DataAndStats is kept, NotSet becomes Stats and anything else becomes Error.
                If ri.SummaryContents <> _TableContents.DataAndStats Then
                    If ri.SummaryContents = _TableContents.Data Then
                        ri.SummaryContents = _TableContents.DataAndStats
                    Else
                        ri.SummaryContents = If(ri.SummaryContents = _TableContents.NotSet, _TableContents.Stats, _TableContents.Error)
                    End If
                End If
        End Select

        ' The axes claim areas the same way, with G1 for X and G2 for Y, X first. NotUsed, Auto
        ' and any location without a case, such as Table, claim nothing.
        Select Case ri.XAxisLocation
            Case _ItemLoc.NotUsed
            Case _ItemLoc.Auto

            Case _ItemLoc.Row
                ri.HeaderContents = If(ri.HeaderContents = _TableContents.NotSet, _TableContents.G1, _TableContents.Error)

            Case _ItemLoc.Column
                ri.BodyContents = If(ri.BodyContents = _TableContents.NotSet, _TableContents.G1, _TableContents.Error)

            Case _ItemLoc.SubRow
                ri.FooterContents = If(ri.FooterContents = _TableContents.NotSet, _TableContents.G1, _TableContents.Error)

        End Select

        Select Case ri.YAxisLocation
            Case _ItemLoc.NotUsed
            Case _ItemLoc.Auto

            Case _ItemLoc.Row
                ri.HeaderContents = If(ri.HeaderContents = _TableContents.NotSet, _TableContents.G2, _TableContents.Error)

            Case _ItemLoc.Column
                ri.BodyContents = If(ri.BodyContents = _TableContents.NotSet, _TableContents.G2, _TableContents.Error)

            Case _ItemLoc.SubRow
                ri.FooterContents = If(ri.FooterContents = _TableContents.NotSet, _TableContents.G2, _TableContents.Error)

        End Select

        ' Fixed patterns for common combinations follow; they are tested in order and only the
        ' first match is applied. They write area contents directly, without the Error check.
        ' Example: X on SubRow, Y NotUsed, and legend and title Auto puts the legend in the body
        ' as Data and the title in the header as Stats, while the footer keeps G1 from the axis
        ' pass.
        If ri.XAxisLocation = _ItemLoc.SubRow And ri.YAxisLocation = _ItemLoc.NotUsed And ri.LegendLocation = _ItemLoc.Auto And ri.TitleLocation = _ItemLoc.Auto Then
            ri.LegendLocation = _ItemLoc.Column
            ri.BodyContents = _TableContents.Data
            ri.TitleLocation = _ItemLoc.Row
            ri.HeaderContents = _TableContents.Stats
        ElseIf ri.XAxisLocation = _ItemLoc.Auto And ri.YAxisLocation = _ItemLoc.NotUsed And ri.LegendLocation = _ItemLoc.Auto And ri.TitleLocation = _ItemLoc.Row Then
            ri.LegendLocation = _ItemLoc.Column
            ri.BodyContents = _TableContents.Data
            ri.XAxisLocation = _ItemLoc.SubRow
            ri.FooterContents = _TableContents.G1
        ElseIf ri.XAxisLocation = _ItemLoc.NotUsed And ri.YAxisLocation = _ItemLoc.Auto And ri.LegendLocation = _ItemLoc.Auto And ri.TitleLocation = _ItemLoc.Row Then
            ri.LegendLocation = _ItemLoc.Column
            ri.BodyContents = _TableContents.Data
            ri.YAxisLocation = _ItemLoc.SubRow
            ri.FooterContents = _TableContents.G2
        ElseIf ri.XAxisLocation = _ItemLoc.Auto And ri.YAxisLocation = _ItemLoc.Auto And ri.LegendLocation = _ItemLoc.Row Then
            ri.XAxisLocation = _ItemLoc.SubRow
            ri.FooterContents = _TableContents.G1
            ri.YAxisLocation = _ItemLoc.Column
            ri.BodyContents = _TableContents.G2
        ElseIf ri.XAxisLocation = _ItemLoc.Auto And ri.YAxisLocation = _ItemLoc.Auto And ri.TitleLocation = _ItemLoc.Row Then
            ri.XAxisLocation = _ItemLoc.SubRow
            ri.FooterContents = _TableContents.G1
            ri.YAxisLocation = _ItemLoc.Column
            ri.BodyContents = _TableContents.G2
        End If
        '---------------------------------------------------------------

        'Assign a table or row for the data if they were not already assigned
        If ri.HeaderContents = _TableContents.NotSet Then
            If Not (ri.XAxisLocation = _ItemLoc.NotUsed) And ri.YAxisLocation = _ItemLoc.NotUsed Then
                If ri.XAxisLocation = _ItemLoc.Auto Then
                    ri.XAxisLocation = _ItemLoc.Row
                    ri.HeaderContents = _TableContents.G1
                ElseIf ri.LegendLocation = _ItemLoc.Auto Then
                    ri.LegendLocation = _ItemLoc.Row
                    ri.HeaderContents = _TableContents.Data
                ElseIf ri.TitleLocation = _ItemLoc.Auto Then
                    ri.TitleLocation = _ItemLoc.Row
                    ri.HeaderContents = _TableContents.Stats
                End If
            Else
                If ri.XAxisLocation = _ItemLoc.Auto Then
                    ri.XAxisLocation = _ItemLoc.Row
                    ri.HeaderContents = _TableContents.G1
                ElseIf ri.YAxisLocation = _ItemLoc.Auto Then
                    ri.YAxisLocation = _ItemLoc.Row
                    ri.HeaderContents = _TableContents.G2
                ElseIf ri.TitleLocation = _ItemLoc.Auto Then
                    ri.TitleLocation = _ItemLoc.Row
                    ri.HeaderContents = _TableContents.Stats
                ElseIf ri.LegendLocation = _ItemLoc.Auto Then
                    ri.LegendLocation = _ItemLoc.Row
                    ri.HeaderContents = _TableContents.Data
                End If
            End If
        End If

        If ri.BodyContents = _TableContents.NotSet Then
            If ri.XAxisLocation = _ItemLoc.Auto Then
                ri.XAxisLocation = _ItemLoc.Column
                ri.BodyContents = _TableContents.G1
            ElseIf ri.YAxisLocation = _ItemLoc.Auto Then
                ri.YAxisLocation = _ItemLoc.Column
                ri.BodyContents = _TableContents.G2
            ElseIf ri.LegendLocation = _ItemLoc.Auto Then
                ' When the footer already holds an axis and the title is still Auto, the title
                ' takes the body and the legend waits for the footer or the summary.
                If (ri.FooterContents = _TableContents.G1 Or ri.FooterContents = _TableContents.G2) And _
                        ri.TitleLocation = _ItemLoc.Auto Then
                    ri.TitleLocation = _ItemLoc.Column
                    ri.BodyContents = _TableContents.Stats
                Else
                    ri.LegendLocation = _ItemLoc.Column
                    ri.BodyContents = _TableContents.Data
                End If
            ElseIf ri.TitleLocation = _ItemLoc.Auto Then
                ri.TitleLocation = _ItemLoc.Column
                ri.BodyContents = _TableContents.Stats
            End If
        End If

        ' The footer prefers X, then Y, then the title, then the legend.
        If ri.FooterContents = _TableContents.NotSet Then
            If ri.XAxisLocation = _ItemLoc.Auto Then
                ri.XAxisLocation = _ItemLoc.SubRow
                ri.FooterContents = _TableContents.G1
            ElseIf ri.YAxisLocation = _ItemLoc.Auto Then
                ri.YAxisLocation = _ItemLoc.SubRow
                ri.FooterContents = _TableContents.G2
            ElseIf ri.TitleLocation = _ItemLoc.Auto Then
                ri.TitleLocation = _ItemLoc.SubRow
                ri.FooterContents = _TableContents.Stats
            ElseIf ri.LegendLocation = _ItemLoc.Auto Then
                ri.LegendLocation = _ItemLoc.SubRow
                ri.FooterContents = _TableContents.Data
            End If
        End If

        ' The summary can take only the title or the legend. If both are already placed, two axes
        ' are in use and no other area is Error, an empty summary is flagged ErrorG1G2Table.
        If ri.SummaryContents = _TableContents.NotSet Then
            If ri.TitleLocation = _ItemLoc.Auto Then
                ri.TitleLocation = _ItemLoc.Table
                ri.SummaryContents = _TableContents.Stats
            ElseIf ri.LegendLocation = _ItemLoc.Auto Then
                ri.LegendLocation = _ItemLoc.Table
                ri.SummaryContents = _TableContents.Data
            ElseIf ri.Columns = 2 AndAlso
                (Not (ri.BodyContents = _TableContents.Error) And _
                Not (ri.HeaderContents = _TableContents.Error) And _
                Not (ri.FooterContents = _TableContents.Error)) Then
                ri.SummaryContents = _TableContents.ErrorG1G2Table
            End If
        End If

        ' When the legend and title both started Auto and Width is below Rows, their resolved
        ' locations are swapped and each new area is rewritten. Example: a legend on Row and a
        ' title on Column, with Width 3 and Rows 7, end with body Data and header Stats.
        If AllAuto AndAlso ri.Width < ri.Rows Then
            Dim tmp As _ItemLoc
            tmp = ri.LegendLocation
            ri.LegendLocation = ri.TitleLocation
            Select Case ri.LegendLocation
                Case _ItemLoc.Row
                    ri.HeaderContents = _TableContents.Data
                Case _ItemLoc.Column
                    ri.BodyContents = _TableContents.Data
                Case _ItemLoc.SubRow
                    ri.FooterContents = _TableContents.Data
                Case _ItemLoc.Table
                    ri.SummaryContents = _TableContents.Data
            End Select
            ri.TitleLocation = tmp
            Select Case ri.TitleLocation
                Case _ItemLoc.Row
                    ri.HeaderContents = _TableContents.Stats
                Case _ItemLoc.Column
                    ri.BodyContents = _TableContents.Stats
                Case _ItemLoc.SubRow
                    ri.FooterContents = _TableContents.Stats
                Case _ItemLoc.Table
                    ri.SummaryContents = _TableContents.Stats
            End Select
        End If

        ' A filled footer with an empty header is flagged ErrorNoRow, unless the footer is already
        ' Error. A summary holding DataAndStats with no axis in use becomes Error.
        If ri.HeaderContents = _TableContents.NotSet And Not (ri.FooterContents = _TableContents.NotSet) And Not (ri.FooterContents = _TableContents.Error) Then ri.FooterContents = _TableContents.ErrorNoRow
        If ri.SummaryContents = _TableContents.DataAndStats And ri.Columns = 0 Then ri.SummaryContents = _TableContents.Error

        ' Decimals here counts the message labels written. Labels gets slots 0 to 6, and slots 1
        ' and 2 start with the same prefix. Each area Error appends its own text to the next slot,
        ' so header and body errors fill slots 1 and 2. ErrorNoRow and the two summary errors
        ' reset the count to 1 and overwrite slots 1 and 2 with a two-part message, so the last
        ' matching check decides the text. With no error, Labels has a single slot and Decimals
        ' stays 0.
        ri.Decimals = 0
        If ri.HeaderContents = _TableContents.Error Or _
            ri.BodyContents = _TableContents.Error Or _
            ri.FooterContents = _TableContents.Error Or _
            ri.FooterContents = _TableContents.ErrorNoRow Or _
            ri.SummaryContents = _TableContents.Error Or _
            ri.SummaryContents = _TableContents.ErrorG1G2Table Then
            ReDim ri.Labels(6)
            ri.Labels(1) = StringTable.GetString(1003947)
            ri.Labels(2) = StringTable.GetString(1003947)

            If ri.HeaderContents = _TableContents.Error Then
                ri.Decimals += 1
                ri.Labels(ri.Decimals) += StringTable.GetString(1003962)
            End If

            If ri.BodyContents = _TableContents.Error Then
                ri.Decimals += 1
                ri.Labels(ri.Decimals) += StringTable.GetString(1004120)
            End If

            If ri.FooterContents = _TableContents.Error Then
                ri.Decimals += 1
                ri.Labels(ri.Decimals) += StringTable.GetString(1004284)
            End If

            If ri.FooterContents = _TableContents.ErrorNoRow Then
                ri.Decimals = 1
                ri.Labels(ri.Decimals) = StringTable.GetString(1004450)
                ri.Decimals += 1
                ri.Labels(ri.Decimals) = StringTable.GetString(1004626)
            End If

            If ri.SummaryContents = _TableContents.Error Then
                ri.Decimals = 1
                ri.Labels(ri.Decimals) = StringTable.GetString(1004667)
                ri.Decimals += 1
                ri.Labels(ri.Decimals) = StringTable.GetString(1004855)
            End If

            If ri.SummaryContents = _TableContents.ErrorG1G2Table Then
                ri.Decimals = 1
                ri.Labels(ri.Decimals) = StringTable.GetString(1004936)
                ri.Decimals += 1
                ri.Labels(ri.Decimals) = StringTable.GetString(1005116)
            End If

        Else
            ReDim ri.Labels(0)
        End If

    End Sub

    'Processes the data for this procedure. Good programming avoids doing
    '   the calculations in the interface for the main program,
    '   instead putting it closer to the data.
    Friend Sub ComputeDescriptiveStats(ByRef kz() As ReportTypes.DataRow, ByRef Data As Factors.FactorType, ByRef Val As DataTypes.ValueType, ByRef ogt As ClusterModel.AnalysisState, ByRef Pan As FENBEFEN.PanelFrm)

        ' Alpha gathers the total weight of rows that have a value. Beta gathers the weight of
        ' rows whose value is missing, plus 1 for each kept row whose weight is 0 or less. All
        ' other slots reset to Nothing, so statistics that are not requested, or cannot be
        ' computed, stay Nothing instead of keeping earlier results.
        ogt.Summary.Alpha = 0
        ogt.Summary.Beta = 0
        'Get theoretical means and sums
        Dim r, y, pnt As Integer
        Dim tv As Double
        Dim vx As Object = Nothing
        ogt.Summary.Slot03 = vx
        ogt.Summary.Slot01 = vx
        ogt.Summary.Slot02 = vx
        ogt.Summary.Slot04 = vx
        ogt.Summary.Slot09 = vx
        ogt.Summary.Slot05 = vx
        ogt.Summary.Slot06 = vx
        ogt.Summary.Slot07 = vx
        ogt.Summary.Slot08 = vx
        ogt.Summary.Slot10 = vx
        ogt.Summary.Slot11 = vx
        ogt.Summary.Slot12 = vx
        ogt.Summary.Slot13 = vx
        ogt.Summary.Slot14 = vx
        ogt.Summary.Slot15 = vx
        ogt.Summary.Slot16 = vx
        ogt.Summary.Slot17 = vx
        ogt.Summary.Slot18 = vx
        ogt.Summary.Slot19 = vx
        ogt.Summary.Slot20 = vx
        ogt.Summary.Slot21 = vx
        ogt.Summary.Slot22 = vx

        ' Vals and GV are 1-based buffers sized to ColumnCount, the number of kz rows walked. Only
        ' contributing rows are packed into them, counted by NumValues, so Vals(i) and GV(i) hold
        ' the value and weight of the same row.
        Dim Vals(ogt.ColumnCount) As Double
        Dim GV(ogt.ColumnCount) As Double

        Dim NumValues As Integer = 0
        For r = 1 To ogt.ColumnCount
            ' On every 1000th row, the UI gets a chance to run and a progress note with the row
            ' number is appended.
            If r Mod 1000 = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(Pan.RichTextBox_Notes, StringTable.GetString(940896) & CStr(r))
            End If
            ' Row filter: when RowCount is above 0, the Seed flag test goes through SelectInt and
            ' only a result of 1 is checked further. In that case, when MaxIndex is 0, a row is
            ' dropped if it has flag 1 at any position 1 to MinIndex whose Weights entry is 1.
            ' Otherwise the same drop test applies alone when MaxIndex is 0, and every row is kept
            ' when MaxIndex is not 0.
            If ogt.RowCount > 0 Then
                y = BreakVariableLoader.SelectInt(CInt(kz(r).Flags(ogt.Seed) = ogt.RowCount), 1, 0)
                If y = 1 Then
                    If ogt.MaxIndex = 0 Then
                        For pnt = 1 To ogt.MinIndex
                            If ogt.Weights(pnt) = 1 Then
                                If kz(r).Flags(pnt) = 1 Then y = 0
                            End If
                        Next
                    End If
                End If
            ElseIf ogt.MaxIndex = 0 Then
                y = 1
                For pnt = 1 To ogt.MinIndex
                    If ogt.Weights(pnt) = 1 Then
                        If kz(r).Flags(pnt) = 1 Then y = 0
                    End If
                Next
            Else
                y = 1
            End If
            If y Then
                Dim rw As Integer
                rw = kz(r).RowNumber
                ' With a weight variable (Val.VarNo above 0), the row's weight is that variable's
                ' value, with missing and negative values turned into 0; without one, every row
                ' weighs 1. Example: weight 2.5 and value 4 add 2.5 to Alpha and 10 to Slot03, and
                ' store 2.5 in GV and 4 in Vals.
                If Val.VarNo > 0 Then
                    Val.Row = rw
                    Dim v0 As Object = CellWriter.GetValue(Val)
                    If Not Val.IsMissing Then
                        tv = MathHelper.ReadDouble(v0)
                        If tv < 0 Then tv = 0
                    Else
                        tv = 0
                    End If
                Else
                    tv = 1
                End If
                If tv > 0 Then
                    Data.Var.Row = rw
                    Dim ddat As Object = CellWriter.GetValue(Data.Var)
                    If Not Data.Var.IsMissing Then
                        NumValues += 1
                        GV(NumValues) = tv
                        Vals(NumValues) = CDbl(ddat)
                        ogt.Summary.Alpha += tv
                        ogt.Summary.Slot03 += (tv * ddat)
                    Else
                        ogt.Summary.Beta += tv
                    End If
                Else
                    ogt.Summary.Beta += 1
                End If
            End If

        Next


        ' Everything below needs at least one value, which also makes Alpha positive, since each
        ' kept value carries a weight above 0. Mean is the weighted mean: values 4 and 6 with
        ' weights 2.5 and 1.5 give (10 + 9) / 4 = 4.75.
        If NumValues > 0 Then
            Dim Mean As Double
            Mean = ogt.Summary.Slot03 / ogt.Summary.Alpha

            If ogt.Assignments(4) <> 0 Then
                ogt.Summary.Slot01 = Mean
            End If

            ' Percentiles are computed when any code among 9, 13 to 17, 20 and 22 is requested.
            ' Slot02 is also used below for the deviations about it.
            If ogt.Assignments(9) <> 0 Or ogt.Assignments(14) <> 0 Or ogt.Assignments(15) <> 0 Or ogt.Assignments(16) <> 0 Or _
                    ogt.Assignments(17) <> 0 Or ogt.Assignments(13) <> 0 Or ogt.Assignments(20) <> 0 Or ogt.Assignments(22) <> 0 Then
                Dim Order() As Integer
                ReDim Order(NumValues)
                ArraySorter.RankIndices(NumValues, Vals, Order)

                Dim SortedValue() As Double
                ' With a weight variable, SortedValue(r) is the running sum of GV over Order(1) to
                ' Order(r); for example, weights 1, 2 and 3 in that order give 1, 3 and 6. Without
                ' one, a single-slot array is passed.
                If Val.VarNo > 0 Then
                    ReDim SortedValue(NumValues)
                    SortedValue(1) = GV(Order(1))
                    For r = 2 To NumValues
                        If r Mod 1000 = 0 Then
                            ProgressReporter.DoEvents()
                            NoteWriter.AppendText(Pan.RichTextBox_Notes, StringTable.GetString(570922) & CStr(r))
                        End If
                        SortedValue(r) = GV(Order(r)) + SortedValue(r - 1)
                    Next
                Else
                    ReDim SortedValue(1)
                End If

                ' Slot02, Slot12, Slot13, Slot14 and Slot15 hold the 0.5, 0.1, 0.25, 0.75 and 0.9
                ' points from PercentileWithRanks. Slot11 is Slot14 minus Slot13, so 3 and 7 give
                ' 4.
                ogt.Summary.Slot02 = Medians.PercentileWithRanks(1, 0.5, NumValues, Vals, Order, Val.VarNo, SortedValue)
                ogt.Summary.Slot12 = Medians.PercentileWithRanks(1, 0.1, NumValues, Vals, Order, Val.VarNo, SortedValue)
                ogt.Summary.Slot13 = Medians.PercentileWithRanks(1, 0.25, NumValues, Vals, Order, Val.VarNo, SortedValue)
                ogt.Summary.Slot14 = Medians.PercentileWithRanks(1, 0.75, NumValues, Vals, Order, Val.VarNo, SortedValue)
                ogt.Summary.Slot15 = Medians.PercentileWithRanks(1, 0.9, NumValues, Vals, Order, Val.VarNo, SortedValue)
                ogt.Summary.Slot11 = ogt.Summary.Slot14 - ogt.Summary.Slot13
                ogt.Summary.Slot15 = Medians.PercentileWithRanks(1, 0.9, NumValues, Vals, Order, Val.VarNo, SortedValue)

            End If

            ' The Assignments entries are combined with Or, so any nonzero entry in this list
            ' starts the moment pass.
            If ogt.Assignments(5) Or ogt.Assignments(21) Or ogt.Assignments(22) Or ogt.Assignments(10) Or ogt.Assignments(11) Or _
                    ogt.Assignments(12) Or ogt.Assignments(6) Or ogt.Assignments(18) Or ogt.Assignments(23) Or ogt.Assignments(24) Or _
                    ogt.Assignments(19) Or ogt.Assignments(20) Or ogt.Assignments(7) Or ogt.Assignments(8) Then
                Dim SumSquares As Double = 0.0#
                Dim SumCubes As Double = 0.0#
                Dim SumQuads As Double = 0.0#
                Dim SumAbsD As Double = 0.0#
                Dim SumAbsZ As Double = 0.0#

                Dim t2 As Double
                Dim v As Double
                ' One pass over the packed values tracks the unweighted minimum in t2 and the
                ' maximum in tv, which no longer holds a weight here. It also adds up weighted
                ' powers of the deviation from Mean, and weighted absolute deviations from Mean
                ' and from Slot02.
                For r = 1 To NumValues
                    v = Vals(r)
                    If r = 1 Then
                        t2 = v
                        tv = v
                    Else
                        If v < t2 Then t2 = v
                        If v > tv Then tv = v
                    End If
                    Dim D As Double
                    D = MathHelper.AddValues(v, -Mean)
                    SumSquares += (D * D * GV(r))
                    SumCubes += (D * D * D * GV(r))
                    SumQuads += (D * D * D * D * GV(r))

                    SumAbsD += (Abs(D) * GV(r))
                    SumAbsZ += Abs(MathHelper.AddValues(v, -ogt.Summary.Slot02)) * GV(r)

                Next

                ' With total weight above 1, Slot17 is the weighted mean absolute deviation from
                ' Mean and Slot18 is the one from Slot02. Slot06 is Slot18 divided by Slot02 when
                ' Slot02 is not 0. Example: SumAbsD 3 over total weight 4 gives Slot17 = 0.75.
                If (ogt.Assignments(22) Or ogt.Assignments(19) Or ogt.Assignments(20)) <> 0 AndAlso ogt.Summary.Alpha > 1 Then
                    ogt.Summary.Slot17 = SumAbsD / ogt.Summary.Alpha
                    ogt.Summary.Slot18 = SumAbsZ / ogt.Summary.Alpha
                    If ogt.Summary.Slot02 <> 0.0 Then ogt.Summary.Slot06 = ogt.Summary.Slot18 / ogt.Summary.Slot02
                End If

                If ogt.Assignments(5) Or ogt.Assignments(21) Or ogt.Assignments(6) Or ogt.Assignments(18) Or _
                        ogt.Assignments(23) Or ogt.Assignments(24) Or ogt.Assignments(7) Or ogt.Assignments(8) Then

                    If ogt.Summary.Alpha > 1 Then
                        ' Slot16 divides the squared deviations by total weight minus 1, Slot04 is
                        ' its square root, and Slot09 is Slot04 divided by the root of the total
                        ' weight. Example: SumSquares 8 with Alpha 5 gives 2, about 1.414 and
                        ' about 0.632.
                        ogt.Summary.Slot16 = Abs(SumSquares / (ogt.Summary.Alpha - 1))
                        ogt.Summary.Slot04 = Sqrt(ogt.Summary.Slot16)
                        ogt.Summary.Slot09 = ogt.Summary.Slot04 / Sqrt(ogt.Summary.Alpha)
                        ' The limits are the mean plus and minus Slot09 times the factor
                        ' NormalDistribution.TQuantile returns for 0.975 and Alpha - 1. For
                        ' example, factor 2 and Slot09 0.5 around mean 10 give 9 and 11.
                        ogt.Summary.Slot21 = Mean - NormalDistribution.TQuantile(0.975, ogt.Summary.Alpha - 1) * ogt.Summary.Slot09
                        ogt.Summary.Slot22 = Mean + NormalDistribution.TQuantile(0.975, ogt.Summary.Alpha - 1) * ogt.Summary.Slot09
                    End If

                    ' Slot19 and Slot20 divide by the total weight, not weight minus 1, and are
                    ' skipped when SumSquares is 0, as when all values are equal. Example:
                    ' SumSquares/Alpha 4 and SumQuads/Alpha 48 give Slot20 = 48 / 16 = 3.
                    If (ogt.Assignments(23) Or ogt.Assignments(24)) <> 0 AndAlso (ogt.Summary.Alpha > 0 And SumSquares <> 0) Then
                        ogt.Summary.Slot19 = (SumCubes / ogt.Summary.Alpha) / (SumSquares / ogt.Summary.Alpha) ^ 1.5
                        ogt.Summary.Slot20 = (SumQuads / ogt.Summary.Alpha) / (SumSquares / ogt.Summary.Alpha) ^ 2
                    End If

                    ' Slot05 is Slot04 divided by Mean. It needs Alpha above 1, so that Slot04 was
                    ' set, and a nonzero Mean.
                    If ogt.Assignments(21) <> 0 AndAlso (Mean <> 0 And ogt.Summary.Alpha > 1) Then
                        ogt.Summary.Slot05 = ogt.Summary.Slot04 / Mean
                    End If

                End If

                ' Slot07, Slot08 and Slot10 are the minimum, maximum and range; 2 and 9 give a
                ' range of 7. With fractional weights totalling below 1 they stay Nothing.
                If ogt.Summary.Alpha >= 1 Then
                    ogt.Summary.Slot07 = t2
                    ogt.Summary.Slot08 = tv
                    ogt.Summary.Slot10 = (tv - t2)
                End If
            End If
        End If

    End Sub

End Module
End Namespace
