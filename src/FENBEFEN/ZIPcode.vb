' Runs one analysis for this class from a settings array and writes its reports and plots.
' RunAnalysis reads fixed slots of the settings array into a local summary record and loads two
' models into it. It then passes that record to BuildModelSums and FitModel, and after that to
' whichever report and plot writers the settings switch on. The settings array, the notes panel,
' the heading, the rulers and the format strings are kept in class fields so that the other
' members of the class can use them during the run.
Namespace FENBEFEN
Partial Public NotInheritable Class ZIPcode

    Private InflationCount As Integer
    Private CaseWeights() As Double
    Private PadWidth As Integer
    ''' <summary>
    ''' One-based format strings, filled for slots 1 to 15 in RunAnalysis; slot 0 is left unset.
    ''' </summary>
    Private _formatStrings() As String
    Private Tolerance As Double
    Private NotesPanel As PanelFrm
    Private Offset As Double
    Private CategoryType As Reporting.CategoryModels.MLCatType
    Private _heading As Reporting.ReportTypes.HeType      'Main Report Heading & Parameters
    Private FirstStratum As Integer
    Private LastStratum As Integer
    Private _linesOnPage As Integer
    Private Spacing As Double = 1000000000.0
    Private RecordCount As Integer
    Private PrimaryModel As ZIPSubModelType
    Private SecondaryModel As ZIPSubModelType
    ''' <summary>
    ''' Reset to zero before the plot requests; the picture section is written only if it is above
    ''' zero once they finish.
    ''' </summary>
    Private ActiveParamCount As Integer
    Private CellGroups() As Reporting.ReportTypes.CellRecord
    Private Rows2() As Reporting.CaseRow
    Private Rows() As Reporting.CaseRow
    Private _rowValues() As Object
    Private DetailRecords() As ZIPSSDetType
    Private SummaryRecords() As ZIPSSSumType
    Private Labels() As String
    Private _rulers() As Reporting.ReportTypes.RulerType
    Private _sectionTotal As Integer
    Private _sectionLists() As Reporting.ReportTypes.SectionListType
    Private SectionCount As Integer
    Private MaxRows As Integer
    Private ScaleFactor As Double
    Private Titles() As String
    Private Scores() As Double

    ''' <summary>
    ''' The steps run in a fixed order: read settings, load both models, check the row count, build
    ''' sums, label, fit, then write output. Any step that sets R.FormError stops the run at
    ''' ShowFormError.
    ''' </summary>
    Friend Sub RunAnalysis(ByRef ProcID As Integer, ByRef ZControlsTXT As Reporting.ReportTypes.CellRecord(), ByRef Panel As PanelFrm)
        Dim ParseErr As Integer
        Dim M As ZIPSubModelType
        Dim R As ZIPRegSumType
        ' Gives the two model slots, 0 and 1, that the loading loop below fills.
        ReDim R.Mdl(1)

        CellGroups = ZControlsTXT
        NotesPanel = Panel
        Call Reporting.ReportPrinter.InitializeRuler(_heading.TitleRuler)
        ReDim _rulers(14)
        ReDim _sectionLists(1)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Reporting.ReportSettings.RulerCounter = 0
        ReDim Titles(4)
        ' From here on, a runtime error resets the cursor, reports a fatal error and resumes at
        ' CleanUp.
        On Error GoTo ZIPcodeErrorTrap

        Call LoadMessages()
        R.SSMaxVars = CInt(Reporting.MathHelper.ParseValue(CellGroups(12).ParagraphValues(0)))
        R.SkipChars = CInt(Reporting.MathHelper.ParseValue(CellGroups(188).ParagraphValues(0)))
        R.ResType = CInt(CellGroups(16).ParagraphValues(0))
        Dim n As Integer
        Dim rv As Integer
        Dim y As Integer
        ' Maps the subset choice to a subset type and a hierarchy flag. For example, 3 gives
        ' SSType 1 with Hierarchical 0, and any value outside 1 to 4 gives SSType 0.
        Select Case CellGroups(11).ParagraphValues(0)
            Case 1
                R.SSType = 1
                R.Hierarchical = 1
            Case 2
                R.SSType = 2
                R.Hierarchical = 1
            Case 3
                R.SSType = 1
                R.Hierarchical = 0
            Case 4
                R.SSType = 2
                R.Hierarchical = 0
            Case Else
                R.SSType = 0 'include all
                R.Hierarchical = 0
        End Select
        PadWidth = CInt(CellGroups(15).ParagraphValues(0))
        ' A setting of 1 gives width 0, and any other value gives 2. The width then picks which
        ' null-response format is used below.
        If PadWidth = 1 Then PadWidth = 0 Else PadWidth = 2

        n = 15
        ReDim _formatStrings(n)
        For x As Integer = 1 To n
            ' The table string is read in three-character pieces. Piece x covers characters 3x-2
            ' to 3x, so x = 2 reads characters 4 to 6. Each piece is turned into the index of the
            ' settings slot that holds that column's format choice.
            y = CInt(Val(Mid(Reporting.StringTable.GetString(1071097), 1 + (x - 1) * 3, 3)))
            rv = CInt(CellGroups(y).ParagraphValues(0))
            Select Case rv
                Case 0 'null response
                    If PadWidth = 2 Then
                        _formatStrings(x) = Reporting.StringTable.GetString(180486)
                    Else
                        _formatStrings(x) = Reporting.StringTable.GetString(949498)
                    End If
                Case Else
                    ' A nonzero choice is shifted down by one before it goes to GetDecimalFormat,
                    ' so a choice of 3 passes 2.
                    _formatStrings(x) = Reporting.IndexHelper.GetDecimalFormat(rv - 1, 20, True)
            End Select
        Next x

        ' Parses the numbers in slot 18 into R.ECnt. At most five are kept, and each is cut to its
        ' whole part, so 2.7 becomes 2.
        R.NumECnts = Reporting.StringSplitter.SplitNumbers(0, CStr(CellGroups(18).ParagraphValues(0)), R.ECnt, 0.0#, 1.7E+308)
        If R.NumECnts > 5 Then R.NumECnts = 5
        For i As Integer = 1 To R.NumECnts
            R.ECnt(i) = Int(R.ECnt(i))
        Next i
        Reporting.MathHelper.ParseNumber(CellGroups(17).ParagraphValues(0), R.Exposure, ParseErr)
        ' A negative exposure entry is made positive, so -3 becomes 3.
        R.Exposure = Math.Abs(R.Exposure)
        Reporting.MathHelper.ParseNumber(CellGroups(5).ParagraphValues(0), R.Alpha, ParseErr)
        Reporting.MathHelper.ParseNumber(CellGroups(9).ParagraphValues(0), R.MinBetaChange, ParseErr)
        R.PhiFlag = CInt(CellGroups(7).ParagraphValues(0))
        ' Abs makes the critical value positive whatever the sign of the quantile. If the helper
        ' returns the standard normal quantile, Alpha 0.05 gives about 1.96.
        R.ZAlpha = Math.Abs(Reporting.NormalDistribution.ComputeNormalQuantile(R.Alpha / 2))
        ' Alpha 0.05 gives the value 95 for the confidence text.
        R.CcStr = Reporting.ValueFormatter.FormatValue(100 * (1 - R.Alpha), Reporting.StringTable.GetString(118566))
        R.MaxIterations = CellGroups(10).ParagraphValues(0)
        ' The iteration count is held between 1 and 1000. Zero or a negative value becomes 10, and
        ' 5000 becomes 1000.
        If R.MaxIterations < 1 Then R.MaxIterations = 10
        If R.MaxIterations > 1000 Then R.MaxIterations = 1000

        ' Both models must load. The first one that reports a form error ends the run.
        For InfNo As Integer = 0 To 1
            Reporting.ModelUtilities.LoadModel(InfNo, R.Mdl(InfNo), CellGroups)
            If Len(R.Mdl(InfNo).FormError) > 0 Then
                R.FormError = R.Mdl(InfNo).FormError
                GoTo ShowFormError
            End If
        Next InfNo

        RecordCount = Reporting.CellWriter.CountRows()
        ' At least two rows are needed; with fewer, the run stops with a message.
        If RecordCount < 2 Then
            R.FormError = Reporting.StringTable.GetString(940610)
            GoTo ShowFormError
        End If

        Call Reporting.ProgressReporter.DoEvents()
        Call Reporting.ReportPrinter.ResetDocument(_heading)
        CellGroups(197).ParagraphValues(0) = 0
        CellGroups(198).ParagraphValues(0) = 0

        If R.SSType = 0 And (CellGroups(197).ParagraphValues(0) = 1 Or CellGroups(198).ParagraphValues(0) = 1) Then
            SectionCount = 1
        Else
            SectionCount = 0
        End If
        Call InitRulerTables()
        Call Reporting.ProgressReporter.DoEvents()

        Reporting.NoteWriter.AppendText(NotesPanel.RichTextBox_Notes, Reporting.StringTable.GetString(852774))
        ' BuildModelSums may set R.FormError, so that is checked before labelling and fitting.
        Call BuildModelSums(R, M)
        If Len(R.FormError) > 0 Then GoTo ShowFormError
        With R.Mdl(0)
            ' The first model's prefix loop starts at index 0 and the second's at 1, so df(0) of
            ' the second model keeps the label that BuildLabels gave it.
            Call Reporting.ModelUtilities.BuildLabels(.NoInt, .YPos, .NumNXVars, R.Mdl(0))
            For i As Integer = 0 To .NumXs
                .df(i).Label = Reporting.StringTable.GetString(1342655) & .df(i).Label
            Next i
        End With

        With R.Mdl(1)
            Call Reporting.ModelUtilities.BuildLabels(.NoInt, .YPos, .NumNXVars, R.Mdl(1))
            For i As Integer = 1 To .NumXs
                .df(i).Label = Reporting.StringTable.GetString(1340987) & .df(i).Label
            Next i
        End With

        ' Fitting runs after labelling so that the report writers below see both the fitted values
        ' and the prefixed labels.
        Call FitModel(R, M)
        If Len(R.FormError) > 0 Then GoTo ShowFormError

        Reporting.NoteWriter.AppendText(NotesPanel.RichTextBox_Notes, Reporting.StringTable.GetString(809094))

        _heading.Ptt.Title = Reporting.StringTable.GetString(1342662)
        _heading.Ptt.Line1a = Reporting.StringTable.GetString(812119)
        _heading.Ptt.Line1b = R.Mdl(0).YName
        ' The second heading line is filled only when a frequency variable is set; otherwise both
        ' parts are set to empty.
        If R.Mdl(0).FVarNo > 0 Then
            _heading.Ptt.Line2a = Reporting.StringTable.GetString(569377)
            _heading.Ptt.Line2b = R.Mdl(0).FName
        Else
            _heading.Ptt.Line2a = ""
            _heading.Ptt.Line2b = ""
        End If
        _heading.Ptt.Line3a = ""
        _heading.Ptt.Line3b = ""

        ' The page-break flag is cleared before the first report is written.
        Reporting.ReportSettings.PageLayout.PageBreakFlag = 0
        ' Each report runs only when its settings switch is nonzero. The two subset reports also
        ' need a subset type other than 0.
        If CellGroups(196).ParagraphValues(0) <> 0 Then Call WriteSummary(R, M)
        If CellGroups(19).ParagraphValues(0) <> 0 Then Call WriteSummaryReport(R)

        If CellGroups(30).ParagraphValues(0) <> 0 And R.SSType <> 0 Then Call WriteSubsetSection(R, M)
        If CellGroups(31).ParagraphValues(0) <> 0 And R.SSType <> 0 Then Call WriteSSDetailReport(R)
        If CellGroups(23).ParagraphValues(0) <> 0 Then Call WriteSubModel(R, M)
        If CellGroups(25).ParagraphValues(0) <> 0 Then Call WriteModelEquations(R, M)
        If CellGroups(24).ParagraphValues(0) <> 0 Then Call WriteSubModelReport(R, M)

        'DIAGNOSTICS *****************************************************************
        Call WriteReport(R, M)
        If CellGroups(26).ParagraphValues(0) <> 0 Then Call WriteRows(R)
        If CellGroups(27).ParagraphValues(0) <> 0 Then Call BuildTable(R, M)
        If CellGroups(29).ParagraphValues(0) <> 0 Then Call BuildExposureTable(R, M)

        ActiveParamCount = 0
        If CellGroups(37).ParagraphValues(0) <> 0 Then
            For i As Integer = 1 To R.Mdl(0).NumXs
                Reporting.NoteWriter.AppendText(NotesPanel.RichTextBox_Notes, Reporting.StringTable.GetString(1071424) & i.ToString)
                ' When the model has an intercept, term 1 is skipped. With three terms, only terms
                ' 2 and 3 are plotted.
                If R.Mdl(0).Intercept <> 0 And i = 1 Then
                Else
                    Call Reporting.ProgressReporter.DoEvents()
                    Call BuildPlotSpec(R, M, i, 6, 178, 179, 14)
                End If
            Next i
            ' The second model gets the same loop with its own label and plot kind.
            For i As Integer = 1 To R.Mdl(1).NumXs
                Reporting.NoteWriter.AppendText(NotesPanel.RichTextBox_Notes, Reporting.StringTable.GetString(1341093) & i.ToString)
                If R.Mdl(1).Intercept <> 0 And i = 1 Then
                Else
                    Call Reporting.ProgressReporter.DoEvents()
                    Call BuildPlotSpec(R, M, i, 7, 178, 179, 14)
                End If
            Next i
        End If
        If CellGroups(33).ParagraphValues(0) <> 0 Then
            Reporting.NoteWriter.AppendText(NotesPanel.RichTextBox_Notes, Reporting.StringTable.GetString(1071471))
            Call BuildPlotSpec(R, M, 0, 3, 243, 244, 14)
        End If
        If CellGroups(32).ParagraphValues(0) <> 0 Then
            Reporting.NoteWriter.AppendText(NotesPanel.RichTextBox_Notes, Reporting.StringTable.GetString(1071518))
            Call BuildPlotSpec(R, M, 0, 4, 114, 115, 14)
        End If
        If CellGroups(35).ParagraphValues(0) <> 0 Then
            Reporting.NoteWriter.AppendText(NotesPanel.RichTextBox_Notes, Reporting.StringTable.GetString(1071571))
            Call BuildPlotSpec(R, M, 0, 1, 64, 65, 14)
        End If
        If CellGroups(34).ParagraphValues(0) <> 0 Then
            For i As Integer = 1 To R.Mdl(0).NumXs
                Reporting.NoteWriter.AppendText(NotesPanel.RichTextBox_Notes, Reporting.StringTable.GetString(1071622) & i.ToString)
                If R.Mdl(0).Intercept <> 0 And i = 1 Then
                Else
                    Call Reporting.ProgressReporter.DoEvents()
                    Call BuildPlotSpec(R, M, i, 5, 255, 256, 14)
                End If
            Next i
            ' The per-term plots repeat the same intercept skip for the second model.
            For i As Integer = 1 To R.Mdl(1).NumXs
                Reporting.NoteWriter.AppendText(NotesPanel.RichTextBox_Notes, Reporting.StringTable.GetString(1341140) & i.ToString)
                If R.Mdl(1).Intercept <> 0 And i = 1 Then
                Else
                    Call Reporting.ProgressReporter.DoEvents()
                    Call BuildPlotSpec(R, M, i, 8, 255, 256, 14)
                End If
            Next i
        End If

        If ActiveParamCount > 0 Then
            _heading.FirstSectionTitle = 1
            Call Reporting.ReportPrinter.WritePictureSection(ActiveParamCount, Labels(13), 13, 13, 3, _
            Titles, _sectionTotal, Labels, _rulers, _sectionLists, _heading)
        End If

        ' Section slots are reserved only after every section has been written.
        Call Reporting.ReportPrinter.ReserveSectionSlots(0, _sectionTotal, _sectionLists, Labels)
        NotesPanel.WriteProcSettingsReport(1, _heading)

' Reached at the end of a normal run and after the error trap. It refreshes the page display and
' restores the cursor.
CleanUp:
        Call Reporting.ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub

ZIPcodeErrorTrap:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Reporting.StringSplitter.ShowFatalError()
        Resume CleanUp

' A form error restores the cursor and shows the message. The sub then ends without passing
' through CleanUp, so the page display is not refreshed.
ShowFormError:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox(R.FormError, MsgBoxStyle.OkOnly)

    End Sub

End Class
End Namespace
