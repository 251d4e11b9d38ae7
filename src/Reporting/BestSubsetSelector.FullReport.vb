' Writes two report sections into the shared Report object through ReportPrinter, taking label
' text from StringTable and values from the class's Data and SubModel state. BuildFullReport first
' builds coefficient strings from Data and SubModel, then writes a title block and section title,
' registers a section entry, writes one heading block per non-reference category and ends with
' fixed text lines. FillMainTable repeats the same title sequence with a different section title
' and entry, then writes a summary table of label-value pairs and, depending on two SubModel
' flags, up to two framed blocks of text. In both routines the output width and title ruler are
' assigned before WriteTitleBlock is called.
Namespace Reporting
Partial Friend NotInheritable Class BestSubsetSelector
	
	Private Sub BuildFullReport()
	        ' Builds the coefficient strings before anything is written for this section.
	        Call LogLinearModelHelpers.BuildCoefficientStrings(Data, SubModel)
            ReportSettings.PageLayout.OutputWidth = 15
	        Report.TitleRuler = Rulers(4)
	        Call ReportPrinter.WriteTitleBlock(Report)
	        Call ReportPrinter.ApplyTabStops(Rulers(1), Report)
	        ' Formatting is switched to 1,1 for the section title and category headings and back
	        ' to 0,0 for body text.
	        Call ReportPrinter.ApplyFormatting(Report, 1, 1)
	        Report.FirstSectionTitle = 1
	        Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1114051), 0, Report)
	        ' Adds this section to the shared Sections list using SectionCount2; FillMainTable
	        ' makes the same call with 5,5.
	        Call ReportPrinter.AddSectionEntry(43, 43, SectionCount2, Sections)
	        Call ReportPrinter.ApplyTabStops(Rulers(4), Report)
	        ' Writes one block for each category from 1 to GroupCount except ReferenceCategory;
	        ' with GroupCount 3 and ReferenceCategory 2, blocks are written for categories 1 and
	        ' 3, and with GroupCount below 1 none are written.
	        For CategoryIndex = 1 To Data.GroupCount
	            If CategoryIndex <> Data.ReferenceCategory Then
	                Call ReportPrinter.ApplyFormatting(Report, 1, 1)
	                ' The heading joins the response variable's name with Cat(0).C for the current
	                ' category.
	                Call ReportPrinter.WriteCells(StringTable.GetString(1114128) & Data.ReportData.Vars(Data.ResponseVar).VarName & StringTable.GetString(567839) & Data.ReportData.Cat(0).C(CategoryIndex), 0, Report)
	                Call ReportPrinter.ApplyFormatting(Report, 0, 0)
	                Call ReportPrinter.WriteCells(Data.CategoryNames(CategoryIndex), 0, Report)
	                Call ReportPrinter.WriteBlankLine(Report)
	            End If
	        Next CategoryIndex
	        ' Fixed text follows in two groups, each closed by a blank line.
	        Call ReportPrinter.WriteCells(StringTable.GetString(1150181), 0, Report)
	        Call ReportPrinter.WriteCells(StringTable.GetString(1150335), 0, Report)
	        Call ReportPrinter.WriteCells(StringTable.GetString(1150507), 0, Report)
	        Call ReportPrinter.WriteBlankLine(Report)
	        Call ReportPrinter.WriteCells(StringTable.GetString(959501), 0, Report)
	        Call ReportPrinter.WriteCells(StringTable.GetString(959542), 0, Report)
	        Call ReportPrinter.WriteCells(StringTable.GetString(959754), 0, Report)
	        Call ReportPrinter.WriteCells(StringTable.GetString(959952), 0, Report)
	        Call ReportPrinter.WriteBlankLine(Report)
	    End Sub
	Private Sub FillMainTable()
            ReportSettings.PageLayout.OutputWidth = 15
            Report.TitleRuler = Rulers(4)
            Call ReportPrinter.WriteTitleBlock(Report)
            Call ReportPrinter.ApplyTabStops(Rulers(1), Report)
            Call ReportPrinter.ApplyFormatting(Report, 1, 1)
            Report.FirstSectionTitle = 1
            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(857271), 0, Report)
            Call ReportPrinter.AddSectionEntry(5, 5, SectionCount2, Sections)
            Call ReportPrinter.ApplyTabStops(Rulers(4), Report)
            ' Header row with two label-column pairs; each following row likewise holds two
            ' label-value pairs, the labels from StringTable.
            Call ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, Report)
            Call ReportPrinter.ApplyFormatting(Report, 0, 0)
            Call ReportPrinter.WriteCells(StringTable.GetString(583595), 0, Data.ReportData.Vars(Data.ResponseVar).VarName, 0, StringTable.GetString(898254), 0, Data.Summary.Total, 0, Report)
            Call ReportPrinter.WriteCells(StringTable.GetString(1114873), 0, Data.ReportData.Vars(Data.ResponseVar).Ref, 0, StringTable.GetString(867857), 0, Data.Summary.Used, 0, Report)
            Call ReportPrinter.WriteCells(StringTable.GetString(917123), 0, Data.GroupCount, 0, StringTable.GetString(1111158), 0, Data.Summary.Validation, 0, Report)
            ' The label shows the first factor's VarName when XNV is positive and a fixed string
            ' otherwise, so with XNV 0 no factor is read.
            If Data.XNV > 0 Then CategoryLabel = Factors(1).VarName Else CategoryLabel = StringTable.GetString(165885)
            Call ReportPrinter.WriteCells(StringTable.GetString(950182), 0, CategoryLabel, 0, StringTable.GetString(1111197), 0, Data.Summary.XMissing, 0, Report)
            Call ReportPrinter.WriteCells(StringTable.GetString(1114904), 0, Data.BNV, 0, StringTable.GetString(1111269), 0, Data.Summary.FMissing, 0, Report)
            Call ReportPrinter.WriteCells(StringTable.GetString(1114949), 0, Data.HTNV, 0, StringTable.GetString(959022), 0, Data.Summary.YMissing, 0, Report)
            ' This value goes through ValueFormatter.FormatValue with LabelX, and from here
            ' through the NBl-SubModel rows the left value cell gets DefaultIndex instead of 0.
            Call ReportPrinter.WriteCells(StringTable.GetString(959300), 0, ValueFormatter.FormatValue(Data.ImportantNDF, LabelX), DefaultIndex, StringTable.GetString(1115002), 0, Data.Nobs, 0, Report)
            Call ReportPrinter.WriteCells(StringTable.GetString(1150592), 0, ValueFormatter.FormatValue(Data.ImportantDF, NoteText), DefaultIndex, StringTable.GetString(950035), 0, Data.Weights(0), 0, Report)
            Call ReportPrinter.WriteCells(StringTable.GetString(1111421), 0, Data.NBs, DefaultIndex, StringTable.GetString(1111458), 0, Data.TotallyUnb, 0, Report)
            Call ReportPrinter.WriteCells(StringTable.GetString(1111501), 0, Data.NBl, DefaultIndex, StringTable.GetString(959193), 0, Data.PartUnb, 0, Report)
            Call ReportPrinter.WriteCells(StringTable.GetString(1111538), 0, SubModel.NumBs, DefaultIndex, StringTable.GetString(1150623), 0, Data.AtLeastTotallyB, 0, Report)
            ' The final row holds a single pair.
            Call ReportPrinter.WriteCells(StringTable.GetString(584088), 0, Data.ReportData.InModel, 0, Report)
            ' Only a CSeparation of exactly 1 adds a block; its first and last lines share one
            ' string, which frames the text, and one middle line is shared with the QSeparation
            ' block.
            If SubModel.CSeparation = 1 Then
                Call ReportPrinter.WriteBlankLine(Report)
                Call ReportPrinter.WriteCells(StringTable.GetString(1111619), 0, Report)
                Call ReportPrinter.WriteCells(StringTable.GetString(1111807), 0, Report)
                Call ReportPrinter.WriteCells(StringTable.GetString(1111977), 0, Report)
                Call ReportPrinter.WriteCells(StringTable.GetString(1112159), 0, Report)
                Call ReportPrinter.WriteCells(StringTable.GetString(1112323), 0, Report)
                Call ReportPrinter.WriteCells(StringTable.GetString(1111619), 0, Report)
            End If
            ' Checked on its own, so both blocks can appear one after the other.
            If SubModel.QSeparation = 1 Then
                Call ReportPrinter.WriteBlankLine(Report)
                Call ReportPrinter.WriteCells(StringTable.GetString(1111619), 0, Report)
                Call ReportPrinter.WriteCells(StringTable.GetString(1112467), 0, Report)
                Call ReportPrinter.WriteCells(StringTable.GetString(1111977), 0, Report)
                Call ReportPrinter.WriteCells(StringTable.GetString(1112649), 0, Report)
                Call ReportPrinter.WriteCells(StringTable.GetString(1112815), 0, Report)
                Call ReportPrinter.WriteCells(StringTable.GetString(1111619), 0, Report)
            End If
            ' A blank line closes the table.
            Call ReportPrinter.WriteBlankLine(Report)
        End Sub
End Class
End Namespace
