Imports System.Text.RegularExpressions
Imports Reporting

''' <summary>
''' Runs a procedure's builder as its panel's Run does (the report window set up, the builder
''' handed the panel's cells and the panel), on data typed into the sheet, and reads its report
''' back. The panels of these procedures cannot be built (their plot buttons' check box offset is
''' a hidden number), so the cells the builder reads are set here.
''' </summary>
Friend Module ReportRun

    ''' <summary>A panel's cells (0 to 6400, past the hidden report-switch numbers), the given ones set.</summary>
    Function Cells(ParamArray settings() As Object) As ReportTypes.CellRecord()
        Dim result(6400) As ReportTypes.CellRecord
        For k As Integer = 0 To 6400
            ReDim result(k).Values(0)
        Next
        For k As Integer = 0 To settings.Length - 1 Step 2
            result(CInt(settings(k))).Values(0) = settings(k + 1)
        Next
        Return result
    End Function

    ''' <summary>Types the rows into the sheet, runs the builder and returns the report's text.</summary>
    Function Report(ByVal rows()() As String, ByVal run As Action(Of FENBEFEN.PanelFrm)) As String
        TypeRows(rows)
        ' A message box the run shows is closed, so a failing run ends without its report.
        Using closer As New Timer With {.Interval = 500}
            AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList().ForEach(Sub(f) f.Close())
            closer.Start()
            ReportPrinter.ConfigureOutputForm(ReportSettings.EditorHost)
            Using panel As New FENBEFEN.PanelFrm
                run(panel)
            End Using
        End Using
        Return ReportText()
    End Function

    ''' <summary>The text of the report window's document.</summary>
    Function ReportText() As String
        Dim path As String = IO.Path.GetTempFileName()
        ReportSettings.EditorHost.textControl1.Save(path, TXTextControl.StreamType.PlainText)
        Dim text As String = IO.File.ReadAllText(path)
        IO.File.Delete(path)
        Return text
    End Function

    ''' <summary>Shows the main window and types the rows into its emptied data sheet (the variable sheet emptied too).</summary>
    Sub TypeRows(ByVal rows()() As String)
        AppContext.ActiveDocument.MainForm.Show()
        Dim sheet = AppContext.ActiveDocument.Grid.DataSheet
        sheet.ClearRange(-1, -1, -1, -1, False)
        AppContext.ActiveDocument.Grid.VariableSheet.ClearRange(-1, -1, -1, -1, False)
        For r As Integer = 0 To rows.Length - 1
            For c As Integer = 0 To rows(r).Length - 1
                sheet.SetText(r, c, rows(r)(c))
            Next
        Next
    End Sub

    ''' <summary>The rows of the sheet that holds the given columns side by side (all of one length).</summary>
    Function Rows(ByVal ParamArray columns()() As String) As String()()
        Return Enumerable.Range(0, columns(0).Length).Select(Function(k) columns.Select(Function(c) c(k)).ToArray()).ToArray()
    End Function

    ''' <summary>Passes when the report shows a number within tolerance of the expected one.</summary>
    Sub AssertShows(ByVal report As String, ByVal expected As Double, ByVal tolerance As Double)
        Dim shown = Regex.Matches(report, "-?\d+(\.\d+)?(E[-+]?\d+)?").Cast(Of Match).Select(Function(m) Double.Parse(m.Value, Globalization.CultureInfo.InvariantCulture))
        Assert.True(shown.Any(Function(v) Math.Abs(v - expected) <= tolerance), "the report shows no " & expected)
    End Sub

End Module
