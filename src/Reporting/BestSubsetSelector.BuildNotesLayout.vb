' Writes the header section of a notes report whose layout depends on the model type held in
' Data.ModelType. BuildNotesLayout first writes the title block and a model-specific section
' title, then fills the shared class arrays RawCache, RawInputs, RawOutputs and RawParameters with
' column header text. It passes each array as one row to ReportPrinter.WriteRow. Before writing
' any rows it selects a tab-stop ruler from Rulers, so the cells line up with the columns of the
' chosen layout. The group range comes from class fields set elsewhere (startIndex, endIndex,
' rowIndex, SubModel.ActiveIndex), so these must be valid before the method is called.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports FarPoint.Win.Spread
Imports TXTextControl

Namespace Reporting
Partial Class BestSubsetSelector

#Region "Reg 1 Data"

    ''' <summary>
    ''' Writes the heading first and then the column header rows. The heading is a model title,
    ''' which for types 8 to 10 includes the dependent variable label and the current category.
    ''' Model types not named in either Select Case (for example 11 to 13) get the title block and
    ''' the note but no section title and no header rows.
    ''' </summary>
    Private Sub BuildNotesLayout()
        ' Holds the 1-based cell index in the row being built; the two looping layouts advance it
        ' by different steps.
        Dim columnCounter As Integer

        ' Title Ruler
        Report.TitleRuler = Rulers(6)
        ' Report.TitleRuler is assigned before WriteTitleBlock is called, so Rulers(6) is already
        ' in place when the title block is written.
        ReportPrinter.WriteTitleBlock(Report)

        ReportPrinter.ApplyTabStops(Rulers(1), Report)

        ReportPrinter.ApplyFormatting(Report, 1, 1)

        ' The note is added to the notes panel for every model type, before any branch on
        ' Data.ModelType.
        RichTextHelper.AppendNote(ParentPanel.RichTextBox_Notes, ResourceStrings.GetText(831158))

        Select Case Data.ModelType
            Case 1
                ReportPrinter.WriteSectionTitle(ResourceStrings.GetText(876999), 0, Report)

            Case 2
                ReportPrinter.WriteSectionTitle(ResourceStrings.GetText(831105), 0, Report)

            Case 3
                ReportPrinter.WriteSectionTitle(ResourceStrings.GetText(877052), 0, Report)

            Case 4
                ReportPrinter.WriteSectionTitle(ResourceStrings.GetText(866753), 0, Report)

            Case 5
                ReportPrinter.WriteSectionTitle(ResourceStrings.GetText(866818), 0, Report)

            Case 6
                ReportPrinter.WriteSectionTitle(ResourceStrings.GetText(877163), 0, Report)

            Case 7
                ReportPrinter.WriteSectionTitle(ResourceStrings.GetText(1109014), 0, Report)

            Case 8
                ' Types 8 to 10 build the title from a prefix, the label at Data.NAllVD1 and the
                ' category name at the class field rowIndex, so rowIndex must be a valid index
                ' into Cat(0).C here.
                ReportPrinter.WriteSectionTitle(ResourceStrings.GetText(1109047) & Data.ReportData.VLab(Data.NAllVD1) & ResourceStrings.GetText(567839) & Data.ReportData.Cat(0).C(rowIndex), 0, Report)

            Case 9
                ReportPrinter.WriteSectionTitle(ResourceStrings.GetText(1109086) & Data.ReportData.VLab(Data.NAllVD1) & ResourceStrings.GetText(567839) & Data.ReportData.Cat(0).C(rowIndex), 0, Report)

            Case 10
                ReportPrinter.WriteSectionTitle(ResourceStrings.GetText(1109153) & Data.ReportData.VLab(Data.NAllVD1) & ResourceStrings.GetText(567839) & Data.ReportData.Cat(0).C(rowIndex), 0, Report)

            Case 14
                ReportPrinter.WriteSectionTitle(ResourceStrings.GetText(1109218), 0, Report)

            Case 15
                ReportPrinter.WriteSectionTitle(ResourceStrings.GetText(1109263), 0, Report)

            Case 16
                ReportPrinter.WriteSectionTitle(ResourceStrings.GetText(1150021), 0, Report)

        End Select

        ' Each branch applies its own ruler before writing rows, so the cells follow that layout's
        ' tab stops, and each branch ends with ApplyFormatting(Report, 0, 0).
        Select Case Data.ModelType

            Case 1, 2, 3
                ReportPrinter.ApplyTabStops(Rulers(5), Report)

                ' ReDim without Preserve clears the array, so entries 1 to 4 are Nothing unless
                ' the GroupCount test below fills them.
                ReDim RawOutputs(6)

                ' Only a two-group model gets these header texts; for any other count the three
                ' rows are written with empty cells in those positions.
                If Data.GroupCount = 2 Then
                    RawOutputs(1) = ResourceStrings.GetText(416322) & Data.ConfidenceText & ResourceStrings.GetText(29085)
                    RawOutputs(2) = ResourceStrings.GetText(416393) & Data.ConfidenceText & ResourceStrings.GetText(29085)
                    RawOutputs(3) = ResourceStrings.GetText(840363)
                    RawOutputs(4) = ResourceStrings.GetText(823061)
                End If

                ReportPrinter.WriteRow("", 0, "", 0, "", 0, ResourceStrings.GetText(844446), 0, RawOutputs(1), 0, RawOutputs(2), 0, Report)

                ' RawOutputs(3) fills both of the last two cells, and in the next row
                ' RawOutputs(4) does the same, so one label spans both confidence columns.
                ReportPrinter.WriteRow("", 0, ResourceStrings.GetText(804620), 0, ResourceStrings.GetText(844446), 0, Data.ReportData.VLab(Data.NAllVD1), 0, RawOutputs(3), 0, RawOutputs(3), 0, Report)

                ReportPrinter.WriteRow(ResourceStrings.GetText(553675), 0, Data.ReportData.VLab(Data.NAllVD1), 0, Data.ReportData.VLab(Data.NAllVD1), 0, ResourceStrings.GetText(351974), 0, RawOutputs(4), 0, RawOutputs(4), 0, Report)

                ReportPrinter.ApplyFormatting(Report, 0, 0)

            Case 4, 5, 6, 14, 15, 16
                ReportPrinter.ApplyTabStops(Rulers(9), Report)

                ' Indices 1 to 7 give seven cells per row. Column 1 and column 2 hold fixed
                ' labels, and the group columns start at 3.
                ReDim RawCache(7), RawInputs(7), RawOutputs(7), RawParameters(7)

                RawParameters(1) = ResourceStrings.GetText(553675)
                RawOutputs(2) = ResourceStrings.GetText(804620)
                RawParameters(2) = Data.ReportData.VLab(Data.NAllVD1)

                columnCounter = 2

                ' Each group takes one column, starting at 3. With startIndex 0 and endIndex 2 it
                ' fills columns 3, 4 and 5, and 6 and 7 stay Nothing. The arrays end at 7, so no
                ' more than five groups fit; a sixth would index 8 and throw.
                For groupIndex = startIndex To endIndex

                    columnCounter = columnCounter + 1

                    RawCache(columnCounter) = ""

                    ' Types 4, 5 and 6 take the first pair of header texts, and types 14, 15 and
                    ' 16 take the second.
                    If Data.ModelType < 10 Then
                        RawInputs(columnCounter) = ResourceStrings.GetText(844446) : RawOutputs(columnCounter) = ResourceStrings.GetText(1109435)
                    Else
                        RawInputs(columnCounter) = ResourceStrings.GetText(57007) : RawOutputs(columnCounter) = ResourceStrings.GetText(1113973)
                    End If

                    ' The last header row names each group by its category name from Cat(0).
                    RawParameters(columnCounter) = Data.ReportData.Cat(0).C(groupIndex)

                Next groupIndex

                ' The four arrays are written top to bottom as four stacked header rows, RawCache
                ' first and RawParameters last.
                ReportPrinter.WriteRow(RawCache(1), 0, RawCache(2), 0, RawCache(3), 0, RawCache(4), 0, RawCache(5), 0, RawCache(6), 0, RawCache(7), 0, Report)

                ReportPrinter.WriteRow(RawInputs(1), 0, RawInputs(2), 0, RawInputs(3), 0, RawInputs(4), 0, RawInputs(5), 0, RawInputs(6), 0, RawInputs(7), 0, Report)

                ReportPrinter.WriteRow(RawOutputs(1), 0, RawOutputs(2), 0, RawOutputs(3), 0, RawOutputs(4), 0, RawOutputs(5), 0, RawOutputs(6), 0, RawOutputs(7), 0, Report)

                ReportPrinter.WriteRow(RawParameters(1), 0, RawParameters(2), 0, RawParameters(3), 0, RawParameters(4), 0, RawParameters(5), 0, RawParameters(6), 0, RawParameters(7), 0, Report)

                ReportPrinter.ApplyFormatting(Report, 0, 0)

            Case 7
                ReportPrinter.ApplyTabStops(Rulers(10), Report)
                ' Indices 1 to 8 give eight cells per row. Only RawOutputs and RawParameters are
                ' filled and written, so this layout has two header rows.
                ReDim RawCache(8), RawInputs(8), RawOutputs(8), RawParameters(8)
                RawParameters(1) = ResourceStrings.GetText(553675)
                RawOutputs(2) = ResourceStrings.GetText(804620) : RawParameters(2) = Data.ReportData.VLab(Data.NAllVD1)
                RawOutputs(3) = ResourceStrings.GetText(803074) : RawParameters(3) = ResourceStrings.GetText(57007)
                RawOutputs(5) = ResourceStrings.GetText(950567) : RawParameters(5) = ResourceStrings.GetText(57007)
                ' Labels go only into the odd columns 3, 5 and 7. The even columns 4, 6 and 8 stay
                ' empty, so each label sits over a pair of tab stops.
                RawOutputs(7) = ResourceStrings.GetText(81903) : RawParameters(7) = ResourceStrings.GetText(864486)

                ReportPrinter.WriteRow(RawOutputs(1), 0, RawOutputs(2), 0, RawOutputs(3), 0, RawOutputs(4), 0, RawOutputs(5), 0, RawOutputs(6), 0, RawOutputs(7), 0, RawOutputs(8), 0, Report)
                ReportPrinter.WriteRow(RawParameters(1), 0, RawParameters(2), 0, RawParameters(3), 0, RawParameters(4), 0, RawParameters(5), 0, RawParameters(6), 0, RawParameters(7), 0, RawParameters(8), 0, Report)

                ReportPrinter.ApplyFormatting(Report, 0, 0)

            Case 8
                ReportPrinter.ApplyTabStops(Rulers(10), Report)
                ReDim RawCache(8), RawInputs(8), RawOutputs(8), RawParameters(8)
                RawParameters(1) = ResourceStrings.GetText(553675)
                RawOutputs(2) = ResourceStrings.GetText(804620) : RawParameters(2) = Data.ReportData.VLab(Data.NAllVD1)
                ' The counter starts at 1 and steps by 2, so the groups land in columns 3, 5 and
                ' 7. Only three groups fit before the index would pass 8 and throw.
                columnCounter = 1
                For groupIndex = startIndex To endIndex
                    columnCounter = columnCounter + 2
                    RawCache(columnCounter) = "" : RawInputs(columnCounter) = ""
                    RawOutputs(columnCounter) = ResourceStrings.GetText(1109475)
                    ' A label of up to 10 characters is shown as it is. A longer one is replaced
                    ' by a prefix and the index minus Data.ReportData.Intercept. For example,
                    ' ActiveIndex 5 with Intercept 1 shows the prefix followed by 4.
                    If Len(Data.ReportData.df(SubModel.ActiveIndex(groupIndex)).Label) <= 10 Then RawParameters(columnCounter) = Data.ReportData.df(SubModel.ActiveIndex(groupIndex)).Label Else RawParameters(columnCounter) = ResourceStrings.GetText(2606) & (SubModel.ActiveIndex(groupIndex) - Data.ReportData.Intercept)
                Next groupIndex
                ReportPrinter.WriteRow(RawOutputs(1), 0, RawOutputs(2), 0, RawOutputs(3), 0, RawOutputs(4), 0, RawOutputs(5), 0, RawOutputs(6), 0, RawOutputs(7), 0, RawOutputs(8), 0, Report)
                ReportPrinter.WriteRow(RawParameters(1), 0, RawParameters(2), 0, RawParameters(3), 0, RawParameters(4), 0, RawParameters(5), 0, RawParameters(6), 0, RawParameters(7), 0, RawParameters(8), 0, Report)
                ReportPrinter.ApplyFormatting(Report, 0, 0)

            Case 9
                ReportPrinter.ApplyTabStops(Rulers(10), Report)
                ' RawCache is not reallocated here because this layout writes only three rows:
                ' inputs, outputs and parameters.
                ReDim RawInputs(8), RawOutputs(8), RawParameters(8)
                RawParameters(1) = ResourceStrings.GetText(553675)
                RawOutputs(2) = ResourceStrings.GetText(804620) : RawParameters(2) = Data.ReportData.VLab(Data.NAllVD1)
                RawOutputs(3) = ResourceStrings.GetText(863917) : RawParameters(3) = ResourceStrings.GetText(863924)
                ' Columns 5 and 7 share the same top two labels and differ only in their bottom
                ' label.
                RawInputs(5) = ResourceStrings.GetText(1109488) : RawOutputs(5) = ResourceStrings.GetText(807881) : RawParameters(5) = ResourceStrings.GetText(1006224)
                RawInputs(7) = ResourceStrings.GetText(1109488) : RawOutputs(7) = ResourceStrings.GetText(807881) : RawParameters(7) = ResourceStrings.GetText(1109501)

                ReportPrinter.WriteRow(RawInputs(1), 0, RawInputs(2), 0, RawInputs(3), 0, RawInputs(4), 0, RawInputs(5), 0, RawInputs(6), 0, RawInputs(7), 0, RawInputs(8), 0, Report)
                ReportPrinter.WriteRow(RawOutputs(1), 0, RawOutputs(2), 0, RawOutputs(3), 0, RawOutputs(4), 0, RawOutputs(5), 0, RawOutputs(6), 0, RawOutputs(7), 0, RawOutputs(8), 0, Report)
                ReportPrinter.WriteRow(RawParameters(1), 0, RawParameters(2), 0, RawParameters(3), 0, RawParameters(4), 0, RawParameters(5), 0, RawParameters(6), 0, RawParameters(7), 0, RawParameters(8), 0, Report)

                ReportPrinter.ApplyFormatting(Report, 0, 0)

            Case 10
                ReportPrinter.ApplyTabStops(Rulers(10), Report)
                ReDim RawInputs(8), RawOutputs(8), RawParameters(8)
                RawParameters(1) = ResourceStrings.GetText(553675)
                RawOutputs(2) = ResourceStrings.GetText(804620) : RawParameters(2) = Data.ReportData.VLab(Data.NAllVD1)
                RawOutputs(3) = ResourceStrings.GetText(863917) : RawParameters(3) = ResourceStrings.GetText(863924)
                ' This repeats the type 9 layout. Only the texts in columns 5 and 7 differ, and
                ' here the top labels of those two columns also differ.
                RawInputs(5) = ResourceStrings.GetText(950567) : RawOutputs(5) = ResourceStrings.GetText(247822) : RawParameters(5) = ResourceStrings.GetText(1109514)
                RawInputs(7) = ResourceStrings.GetText(362985) : RawOutputs(7) = ResourceStrings.GetText(247822) : RawParameters(7) = ResourceStrings.GetText(1109529)

                ReportPrinter.WriteRow(RawInputs(1), 0, RawInputs(2), 0, RawInputs(3), 0, RawInputs(4), 0, RawInputs(5), 0, RawInputs(6), 0, RawInputs(7), 0, RawInputs(8), 0, Report)
                ReportPrinter.WriteRow(RawOutputs(1), 0, RawOutputs(2), 0, RawOutputs(3), 0, RawOutputs(4), 0, RawOutputs(5), 0, RawOutputs(6), 0, RawOutputs(7), 0, RawOutputs(8), 0, Report)
                ReportPrinter.WriteRow(RawParameters(1), 0, RawParameters(2), 0, RawParameters(3), 0, RawParameters(4), 0, RawParameters(5), 0, RawParameters(6), 0, RawParameters(7), 0, RawParameters(8), 0, Report)

                ReportPrinter.ApplyFormatting(Report, 0, 0)

        End Select

    End Sub

#End Region

End Class
End Namespace
