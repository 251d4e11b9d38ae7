Namespace Reporting
''' <summary>
''' The report of a plot procedure: a title block, the table of the numbers the plot draws, and the
''' plot's picture section, written as the two-sample report writes its tables and plots.
''' </summary>
Friend NotInheritable Class PlotTableReport

    Private _document As ReportTypes.HeType
    Private _rulers() As ReportTypes.RulerType
    Private _sections() As ReportTypes.SectionListType
    Private _sectionCount As Integer

    ''' <summary>Starts a plot procedure's report: its rulers and an empty document.</summary>
    Sub New()
        ReportSettings.RulerCounter = 0
        ReportPrinter.InitializeRuler(_document.TitleRuler)
        ReportPrinter.SetStandardRulers(_rulers, 12)
        ReportPrinter.ResetDocument(_document)
    End Sub

    ''' <summary>
    ''' Runs a plot procedure with the wait cursor; an error ends it with the program's fatal error
    ''' message.
    ''' </summary>
    Shared Sub Run(ByVal procedure As Action)
        Cursor.Current = Cursors.WaitCursor
        Try
            procedure()
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
        End Try
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' The variables a panel cell names, from index 1; where it names none, the program's message
    ''' shows and the result is Nothing.
    ''' </summary>
    Shared Function Variables(ByVal spec As Object, ByVal message As Integer) As Factors.FactorType()
        Dim count As Integer
        Dim found() As Factors.FactorType = Nothing
        CellWriter.ReadVariables(CStr(If(spec, "")), 0, 0, count, found)
        If count > 0 Then Return found.Take(count + 1).ToArray()
        Cursor.Current = Cursors.Default
        MsgBox(StringTable.GetString(message))
        Return Nothing
    End Function

    ''' <summary>
    ''' A table under a title block (which prints at a page's top only) and its own title: the column
    ''' headings (bold) and one line a row, the first cell of a row its name and the numbers after it
    ''' in the general format.
    ''' </summary>
    Sub WriteTable(ByVal title As String, ByVal subtitle As String, ByVal heads() As String, ByVal rows As List(Of Object()))
        ReportSettings.PageLayout.OutputWidth = rows.Count + 4
        ProcedureSteps.WriteTitle(title, subtitle, "", _document, _rulers)
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        ReportPrinter.WriteSectionTitle(Trim(title & " " & subtitle), 0, _document)
        WriteLine(heads.Cast(Of Object).ToArray())
        ReportPrinter.ApplyFormatting(_document, 0, 0)
        For Each row As Object() In rows
            WriteLine(row.Select(Function(cell) CObj(ValueFormatter.FormatValue(cell))).ToArray())
        Next
        ReportPrinter.WriteBlankLine(_document)
    End Sub

    ''' <summary>One line of cells, the first cell its name.</summary>
    Private Sub WriteLine(ByVal cells() As Object)
        Dim values(cells.Length) As Object
        Dim formats(cells.Length) As Integer
        cells.CopyTo(values, 1)
        ReportPrinter.WriteSummaryLine(values, formats, _document)
    End Sub

    ''' <summary>The picture section of the plots 1 to count written into the files named in fileNames.</summary>
    Sub WritePictures(ByVal title As String, ByVal count As Integer, ByVal fileNames() As String)
        If count > 0 Then ReportPrinter.WritePictureSection(count, title, 1, 1, 1, fileNames, _sectionCount, fileNames, _rulers, _sections, _document)
        ReportPrinter.WriteSectionBreaks(_document)
    End Sub

    ''' <summary>Ends the report with the panel's settings and shows it.</summary>
    Sub Finish(ByVal panel As FENBEFEN.PanelFrm)
        panel.WriteProcSettingsReport(1, _document)
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class
End Namespace
