' Sets up twelve stored-variable columns and writes them to a sheet. ConfigureTable fixes how many
' columns each variable needs and passes them to ColumnWriter.MapColumns. WriteSections reads each
' variable's Active flag and FCol/LCol/NCols from Data.Storage. It prints a paged list of the
' active variables and their column letters, then fills the active variables' columns for each
' grid row. Values come from a quadratic form over the submodel's XXI matrix, and -1.7E+308 marks
' a missing cell. Variable 12 then receives the NumXs-by-NumXs XXI matrix itself.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder13

#Region "PR Declarations"

#End Region 'PR Declarations

#Region "File Map Declarations"

#End Region 'File Map Declarations

#Region "Layouts"
#Region "Ruler Layout"
#End Region 'Ruler Layout
#End Region 'Layouts

#Region "Sections"
#Region "Analysis"

#End Region 'Analysis
#End Region 'Sections

    Private Sub ConfigureTable()
        'Assign Cols to SVs
        Data.Storage.NumSV = 12
        Data.Storage.IDstr = StringTable.GetString(1183391) 'IDstr
        Data.Storage.RtOffset = 16
        Data.Storage.FirstCol = 50
        Data.Storage.DesCol = 51
        ' ReDim gives indices 0 to NumSV; index 0 is never used because every loop over the
        ' variables starts at 1.
        ReDim Data.Storage.NCols(Data.Storage.NumSV)
        For ColumnIndex = 1 To Data.Storage.NumSV
            Select Case ColumnIndex
                Case 1
                    ' Variable 1 leaves out the intercept term: with NumXs = 4 and Intercept = 1
                    ' it needs 3 columns, and with no intercept it needs 4.
                    Data.Storage.NCols(ColumnIndex) = Data.ModelType.NumXs - Data.ModelType.Intercept
                Case 2, 3, 4, 5, 6, 7, 8, 9, 10, 11
                    Data.Storage.NCols(ColumnIndex) = 1
                Case 12
                    ' Variable 12 needs one column per X, which matches the square XXI block
                    ' written at the end of WriteSections.
                    Data.Storage.NCols(ColumnIndex) = Data.ModelType.NumXs
                Case Else
            End Select
        Next ColumnIndex
        'Convert SV Names to ColNames
        ColumnWriter.MapColumns(Data.Storage, LabelList, PlotSeriesList)
        ' A mapping error is moved into Data.Model and then cleared, so a later call starts
        ' without it.
        If Len(Data.Storage.ErrStr) > 0 Then
            Data.Model = Data.Storage.ErrStr
            Data.Storage.ErrStr = ""
        End If
    End Sub
#Region "Raw Data Layout Subroutines"
    ''' <summary>
    ''' Writes the title block, the section entry and two three-cell heading lines that start each
    ''' page of the variable list.
    ''' </summary>
    Private Sub WriteStoredColumnsHeader()

        'Heading of Raw Data Layout

        ReportSettings.PageLayout.OutputWidth = 5 + Data.Storage.NumSVC

        _sheet.TitleRuler = _rulers(4)
        ReportPrinter.WriteTitleBlock(_sheet)

        ReportPrinter.ApplyTabStops(_rulers(1), _sheet)
        ReportPrinter.ApplyFormatting(_sheet, 1, 1)
        ReportPrinter.WriteSectionTitle(StringTable.GetString(858426), 0, _sheet)

        ReportPrinter.AddSectionEntry(35, 35, _sectionCount, Sections)

        ReportPrinter.ApplyTabStops(_rulers(12), _sheet)

        ReportPrinter.WriteCells(StringTable.GetString(895647), 0, StringTable.GetString(519933), 0, StringTable.GetString(329283), 0, _sheet)
        ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340341), 0, StringTable.GetString(340341), 0, _sheet)
        ' Counts the header as five lines, so the page limit checked in WriteSections includes it.
        _linesOnPage = 5
        ReportPrinter.ApplyFormatting(_sheet, 0, 0)
    End Sub
    ''' <summary>
    ''' Returns at once when no variable is active. Otherwise it writes the variable list and then
    ''' the per-row data and the matrix.
    ''' </summary>
    Private Sub WriteSections()
        Dim cellValue As Double
        'If no stored variables are active, skip this layout.
        If Data.Storage.NumSVC = 0 Then
            Exit Sub
        End If
        _linesOnPage = 0
        DrawCount = 0

        'Mark first section assignment
        _sheet.FirstSectionTitle = 1

        For ColumnIndex = 1 To Data.Storage.NumSV
            If Data.Storage.SV(ColumnIndex).Active = 1 Then
                ' The header is written for the first active variable and again after each page
                ' reset below.
                If _linesOnPage = 0 Then
                    WriteStoredColumnsHeader()
                End If
                ' A new four-slot array each time leaves _rowValues(3) as Nothing when the
                ' variable spans only one column.
                _rowValues = New Object(3) {}
                _rowValues(1) = Data.Storage.SV(ColumnIndex).Name
                _rowValues(2) = ReportSettings.Columns(Data.Storage.SV(ColumnIndex).FCol)
                If Data.Storage.SV(ColumnIndex).LCol > Data.Storage.SV(ColumnIndex).FCol Then 'If one column, no vecname
                    _rowValues(3) = ReportSettings.Columns(Data.Storage.SV(ColumnIndex).LCol)
                End If
                ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _sheet)
                _linesOnPage = _linesOnPage + 1
                DrawCount = DrawCount + 1
                ' Resets only when more active variables remain. For example, with PageLimit 10,
                ' five entries after the 5-line header reach the limit, and a sixth active
                ' variable gets a fresh header.
                If (_linesOnPage >= ReportSettings.PageLayout.PageLimit) And (DrawCount < Data.Storage.NumSVC) Then
                    _linesOnPage = 0
                End If
            End If
        Next ColumnIndex

        ReportPrinter.WriteCells(StringTable.GetString(895660), 0, _sheet)

        ReportPrinter.WriteBlankLine(_sheet)

        For RowIndex = 1 To Data.CountType.Total
            ' Yields to the message loop every 50 rows so that long outputs stay responsive.
            If RowIndex Mod 50 = 0 Then
                ProgressReporter.DoEvents()
            End If 'Mod 50
            If Data.CountType.Total > 0 Then
                With GridRecords(RowIndex)
                    ' Scale2 receives the quadratic form of the row's Targets with XXI over the
                    ' active X indices. Abs keeps Sqrt defined when rounding makes the form
                    ' slightly negative.
                    MatrixInversion.IndexedQuadraticForm(_subModel.NumActiveXs, _subModel.IXD, .Targets, _subModel.XXI, Scale2)
                    _standardError = Math.Sqrt(Math.Abs(Scale2))
                    ' The bounds are relative to Leverage. With Leverage 10, Ceiling 2 and Scale2
                    ' 0.04 (standard error 0.2), they are 10 ± 4, which gives 6 and 14.
                    LowerBound = .Leverage - (Data.Ceiling * (.Leverage) * _standardError)
                    UpperBound = .Leverage + (Data.Ceiling * (.Leverage) * _standardError)
                    ExpectedPower = .Leverage * Scale2
                End With
                ' With ExpectedPower 0.36, this gives Sqrt(0.64) = 0.8.
                ResidualVariance = Math.Sqrt(Math.Abs(1.0 - ExpectedPower))
                ' Both values start as the missing marker and change only when the divisor is
                ' positive and the source field is not itself missing.
                Intercept = -1.7E+308
                MinimumValue = -1.7E+308
                ' Skips the divisions when ResidualVariance is zero, as happens when ExpectedPower
                ' is exactly 1.
                If ResidualVariance > 0.0 Then
                    With GridRecords(RowIndex)
                        If .Tolerance <> -1.7E+308 Then
                            Intercept = .Tolerance * Data.Minimum / ResidualVariance
                        End If
                        If .Dispersion <> -1.7E+308 Then
                            MinimumValue = .Dispersion / ResidualVariance
                        End If
                    End With
                End If
                For ColumnIndex = 1 To Data.Storage.NumSV
                    If Data.Storage.SV(ColumnIndex).Active = 1 Then
                        Select Case ColumnIndex
                            Case 1 'If this row is Xs
                                ' DrawCount is reused here as the X counter. Targets are read from
                                ' index 1 + Intercept, so the intercept entry is skipped, and each
                                ' value goes one column further right from FCol.
                                For DrawCount = 1 To Data.Storage.SV(ColumnIndex).NCols
                                    With GridRecords(RowIndex)
                                        CellWriter.WriteNumber(.Targets(DrawCount + Data.ModelType.Intercept), RowIndex, Data.Storage.SV(ColumnIndex).FCol + DrawCount - 1)
                                    End With
                                Next DrawCount
                            Case 2
                                With GridRecords(RowIndex)
                                    CellWriter.WriteNumber(.Leverage, RowIndex, Data.Storage.SV(ColumnIndex).FCol)
                                End With
                            Case 3
                                ' Cases 3 and 7 to 10 write real values only when Steps, Rank and
                                ' Flags are all zero; otherwise they write the missing marker.
                                If GridRecords(RowIndex).Steps = 0 And GridRecords(RowIndex).Rank = 0 And GridRecords(RowIndex).Flags = 0 Then
                                    CellWriter.WriteNumber(GridRecords(RowIndex).Gradient, RowIndex, Data.Storage.SV(ColumnIndex).FCol)
                                Else
                                    cellValue = -1.7E+308
                                    CellWriter.WriteNumber(cellValue, RowIndex, Data.Storage.SV(ColumnIndex).FCol)
                                End If
                            Case 4
                                CellWriter.WriteNumber(LowerBound, RowIndex, Data.Storage.SV(ColumnIndex).FCol)
                            Case 5
                                CellWriter.WriteNumber(UpperBound, RowIndex, Data.Storage.SV(ColumnIndex).FCol)
                            Case 6
                                CellWriter.WriteNumber(_standardError, RowIndex, Data.Storage.SV(ColumnIndex).FCol)
                            Case 7
                                If GridRecords(RowIndex).Steps = 0 And GridRecords(RowIndex).Rank = 0 And GridRecords(RowIndex).Flags = 0 Then
                                    ' Unlike case 9, this scales Tolerance by Data.Minimum without
                                    ' dividing by ResidualVariance.
                                    cellValue = GridRecords(RowIndex).Tolerance * Data.Minimum
                                    CellWriter.WriteNumber(cellValue, RowIndex, Data.Storage.SV(ColumnIndex).FCol)
                                Else
                                    cellValue = -1.7E+308
                                    CellWriter.WriteNumber(cellValue, RowIndex, Data.Storage.SV(ColumnIndex).FCol)
                                End If
                            Case 8
                                If GridRecords(RowIndex).Steps = 0 And GridRecords(RowIndex).Rank = 0 And GridRecords(RowIndex).Flags = 0 Then
                                    CellWriter.WriteNumber(GridRecords(RowIndex).Dispersion, RowIndex, Data.Storage.SV(ColumnIndex).FCol)
                                Else
                                    cellValue = -1.7E+308
                                    CellWriter.WriteNumber(cellValue, RowIndex, Data.Storage.SV(ColumnIndex).FCol)
                                End If
                            Case 9
                                If GridRecords(RowIndex).Steps = 0 And GridRecords(RowIndex).Rank = 0 And GridRecords(RowIndex).Flags = 0 Then
                                    CellWriter.WriteNumber(Intercept, RowIndex, Data.Storage.SV(ColumnIndex).FCol)
                                Else
                                    cellValue = -1.7E+308
                                    CellWriter.WriteNumber(cellValue, RowIndex, Data.Storage.SV(ColumnIndex).FCol)
                                End If
                            Case 10
                                If GridRecords(RowIndex).Steps = 0 And GridRecords(RowIndex).Rank = 0 And GridRecords(RowIndex).Flags = 0 Then
                                    CellWriter.WriteNumber(MinimumValue, RowIndex, Data.Storage.SV(ColumnIndex).FCol)
                                Else
                                    cellValue = -1.7E+308
                                    CellWriter.WriteNumber(cellValue, RowIndex, Data.Storage.SV(ColumnIndex).FCol)
                                End If
                            Case 11
                                CellWriter.WriteNumber(ExpectedPower, RowIndex, Data.Storage.SV(ColumnIndex).FCol)
                        End Select
                    End If 'Active
                Next ColumnIndex
            End If
        Next RowIndex ' Line

        ' Variable 12 is written once, after all grid rows, and only when it is active and has
        ' columns.
        ColumnIndex = 12
        If (Data.Storage.SV(ColumnIndex).NCols > 0) And (Data.Storage.SV(ColumnIndex).Active = 1) Then
            For RowIndex = 1 To Data.ModelType.NumXs
                For DrawCount = 1 To Data.ModelType.NumXs
                    ' The row argument here is the XXI matrix row rather than a grid row, so the
                    ' matrix fills rows 1 to NumXs starting at FCol.
                    CellWriter.WriteNumber(_subModel.XXI(RowIndex, DrawCount), RowIndex, Data.Storage.SV(ColumnIndex).FCol + DrawCount - 1)
                Next DrawCount
            Next RowIndex
        End If
    End Sub
#End Region 'Raw Data Layout Subroutines
End Class
End Namespace
