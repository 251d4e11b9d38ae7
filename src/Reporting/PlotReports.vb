Namespace Reporting
''' <summary>
''' The report of a plot procedure: a title block, the table of the numbers the plot draws, and the
''' plot's picture section, written as the two-sample report writes its tables and plots.
''' </summary>
Module PlotReports

    ''' <summary>Starts a plot procedure's report: its rulers and an empty document.</summary>
    Sub Begin(ByRef document As ReportTypes.HeType, ByRef rulers() As ReportTypes.RulerType)
        ReportSettings.RulerCounter = 0
        ReportPrinter.InitializeRuler(document.TitleRuler)
        ReportPrinter.SetStandardRulers(rulers, 12)
        ReportPrinter.ResetDocument(document)
    End Sub

    ''' <summary>
    ''' A table under a title block: the column headings (bold) and one line a row, the first cell
    ''' of a row its name and the numbers after it in the general format.
    ''' </summary>
    Sub WriteTable(ByVal title As String, ByVal subtitle As String, ByVal heads() As String, ByVal rows As List(Of Object()), ByRef document As ReportTypes.HeType, ByRef rulers() As ReportTypes.RulerType)
        ReportSettings.PageLayout.OutputWidth = rows.Count + 4
        document.Ptt.Title = title
        document.Ptt.Line1a = subtitle
        document.Ptt.Line1b = ""
        document.FirstSectionTitle = 1
        document.TitleRuler = rulers(1)
        ReportPrinter.WriteTitleBlock(document)
        ReportPrinter.ApplyTabStops(rulers(2), document)
        ReportPrinter.ApplyFormatting(document, 1, 1)
        WriteLine(heads.Cast(Of Object).ToArray(), document)
        ReportPrinter.ApplyFormatting(document, 0, 0)
        For Each row As Object() In rows
            WriteLine(row.Select(Function(cell) CObj(ValueFormatter.FormatValue(cell))).ToArray(), document)
        Next
        ReportPrinter.WriteBlankLine(document)
    End Sub

    ''' <summary>One line of cells, the first cell its name.</summary>
    Private Sub WriteLine(ByVal cells() As Object, ByRef document As ReportTypes.HeType)
        Dim values(cells.Length) As Object
        Dim formats(cells.Length) As Integer
        cells.CopyTo(values, 1)
        ReportPrinter.WriteSummaryLine(values, formats, document)
    End Sub

    ''' <summary>The picture section of the plots 1 to count written into the files named in fileNames.</summary>
    Sub WritePictures(ByVal title As String, ByVal count As Integer, ByRef fileNames() As String, ByRef sectionCount As Integer, ByRef rulers() As ReportTypes.RulerType, ByRef sections() As ReportTypes.SectionListType, ByRef document As ReportTypes.HeType)
        If count > 0 Then ReportPrinter.ResolveSettings(count, title, 1, 1, 1, fileNames, sectionCount, fileNames, rulers, sections, document)
        ReportPrinter.WriteSectionBreaks(document)
    End Sub

    ''' <summary>Ends the report with the panel's settings and shows it.</summary>
    Sub Finish(ByVal panel As FENBEFEN.PanelFrm, ByRef document As ReportTypes.HeType)
        panel.WriteProcSettingsReport(1, document)
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Module
End Namespace
