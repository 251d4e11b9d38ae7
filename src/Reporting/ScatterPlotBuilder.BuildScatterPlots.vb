' Sorts the bucketed rows into two groups by their G value and builds one scatter plot for each
' group that has rows. Each row in a plot gives two points: its NData1 value at X=1 and its Data1
' value at X=2, both tagged with the same group number. Plot settings come from GridCells(43) and
' GridCells(44). _sectionCount is passed to each WritePlot call and then decides whether a picture
' section is printed. A closing text table is written only when both columns have observations and
' Chi is non-zero.
Namespace Reporting

    Partial Friend NotInheritable Class ScatterPlotBuilder

        Private Sub BuildScatterPlots()

            ' Nothing is plotted or printed when there are no rows.
            If _rowCount < 1 Then Exit Sub

            ' Points written per row; NumRows is sized as group count times this.
            Const Rows As Integer = 2

            Dim G As Integer
            Dim InSparr As ScatterPlots.SpInParmsType

            ' Index 0 is unused; index 1 counts rows with G = 1 and index 2 counts rows with any
            ' other G value.
            Dim GroupCnt() As Integer
            ReDim GroupCnt(2)
            GroupCnt(0) = 0
            GroupCnt(1) = 0
            GroupCnt(2) = 0

            ' _pointIndex is a class field used as the loop variable here and again in the
            ' plotting loop below.
            For _pointIndex = 1 To _rowCount
                If Buckets(_pointIndex).G = 1 Then
                    GroupCnt(1) += 1
                Else
                    GroupCnt(2) += 1
                End If
            Next

            ' _sectionCount starts at zero so that the check after the loop only sees sections
            ' from these plots.
            _sectionCount = 0
            For G = 1 To 2
                InSparr.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
                InSparr.VariableLabels = _variableLabels
                InSparr.EditInteractive = CInt(GridCells(44).Values(0))
                InSparr.Overlay = 0 ''<<<<<<<<<<<<<<<<<<<<<< no overlay
                InSparr.NumGroups = GroupCnt(G)
                ' GroupName gets one slot per row of the group and is filled from index 1 through
                ' GC below.
                ReDim InSparr.GroupName(GroupCnt(G))

                InSparr.Labels.XVar = StringTable.GetString(826375)
                InSparr.Labels.YVar = StringTable.GetString(799398)
                InSparr.Labels.T = StringTable.GetString(982754) & G.ToString()
                InSparr.DataLabelVar = 0
                InSparr.Labels.X = InSparr.Labels.XVar
                InSparr.Labels.Y = InSparr.Labels.YVar
                InSparr.Labels.T1 = ""
                InSparr.Labels.T2 = ""
                InSparr.Labels.G = StringTable.GetString(915143)

                InSparr.OutMsg = InSparr.Labels.T

                InSparr.Labels.XVarDataType = DataTypes.DataKind.Number
                InSparr.Labels.YVarDataType = DataTypes.DataKind.Number

                With GridCells(43)
                    InSparr.PlotSubType = .PlotSubType '<<<<<<<<<<<<<<<<<<<<<< group xyy or xxy
                    InSparr.ShowRadiusPct = .ShowRadius ''Radius
                    InSparr.ShowAlpha = .ShowAlpha ''Alpha
                    InSparr.ShowNoInt = .ShowNoInt

                    InSparr.NumRows = GroupCnt(G) * Rows
                End With

                ' APLT is filled from index 1, and slot 0 stays unused; a group of 3 rows gives
                ' NumRows 6, slots 0 to 6, and points in 1 to 6.
                Dim APLT(0 To InSparr.NumRows) As ScatterPlots.PlotArrayType
                ' Median is used here as a running point index, advancing twice per matching row.
                Median = 0
                Dim GC As Integer
                GC = 0
                For _pointIndex = 1 To _rowCount
                    If Buckets(_pointIndex).G = G Then
                        Median += 1 ''this counts rows
                        ' GC numbers the rows within the group; both points of a row share it as
                        ' their Group.
                        GC += 1
                        InSparr.GroupName(GC) = Buckets(_pointIndex).Txt.ToString
                        With APLT(CInt(Median))
                            .Text = Buckets(_pointIndex).Txt.ToString ''this is scatter plot
                            .W = 1
                            .F = 1
                            .X = 1
                            .Y = Buckets(_pointIndex).NData1
                            .Group = GC
                        End With
                        Median += 1
                        With APLT(CInt(Median))
                            .Text = Buckets(_pointIndex).Txt.ToString ''this is scatter plot
                            .W = 1
                            .F = 1
                            .X = 2
                            .Y = Buckets(_pointIndex).Data1
                            .Group = GC
                        End With

                    End If
                Next
                ' A group with no matching rows writes no plot; NumRows is set to the number of
                ' points actually filled.
                If Median > 0 Then
                    InSparr.NumRows = CInt(Median)
                    PlotWriter2.WritePlot(InSparr, APLT, _sectionCount, _sectionTitles, GridCells(43).Values(0), ActivePanel)
                End If
            Next
            If _sectionCount > 0 Then
                HeData.FirstSectionTitle = 1
                ReportPrinter.WritePictureSection(_sectionCount, StringTable.GetString(859894), 22, 22, 9, _sectionTitles, SectionCount, RowNames, _rulers, _sectionLists, HeData)
            End If
            ' Categories(0) is left empty and only entry 1 is built, by joining the text pieces in
            ' order.
            If _columns(1).ColumnMeasure.N > 0 And _columns(2).ColumnMeasure.N > 0 And Chi <> 0 Then
                Categories = New String(1) {}
                Categories(1) = StringTable.GetString(982823)
                Categories(1) += StringTable.GetString(983051)
                Categories(1) += StringTable.GetString(983341)
                Categories(1) += StringTable.GetString(983406)
                Categories(1) += StringTable.GetString(983558)
                Categories(1) += StringTable.GetString(983744)
                Categories(1) += StringTable.GetString(983956)
                Categories(1) += StringTable.GetString(984124)
                Categories(1) += StringTable.GetString(984358)
                Categories(1) += StringTable.GetString(984554)
                Categories(1) += StringTable.GetString(984704)
                PatternCatalog.WriteTable(0, StringTable.GetString(984787), 0, 7, Categories, 1, 1, _
                                          _rulers(1), "", HeData)
                ' A blank line follows the table.
                ReportPrinter.WriteBlankLine(HeData)
            End If
        End Sub
    End Class
End Namespace
