' Runs one linkage analysis for a procedure and writes its report into the panel, passing a single
' AnalysisData value through helpers that each read and fill it in turn. Settings load from the
' cell records, then data, geometry and design checks run, and a non-empty ErrMsg after any stage
' ends the run with a message box. With a clean section 0, terms are tested and mean plots built,
' then report sections are written in a fixed order before the page is refreshed and the title
' saved.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Namespace Reporting
Friend NotInheritable Class LinkageBatchRunner

    Friend Sub RunBatch(ByRef ProcedureId As Integer, ByRef CellData() As ReportTypes.CellRecord, ByRef PanelForm As FENBEFEN.PanelFrm)

        Dim Graph As ReportTypes.HeType
        Dim SpecModel As Analysis3.AnalysisData
        Dim Labels() As String
        Dim HLTExpr As String

        'REWRITTEN FROM: ONELINKRESIDS.BAS    1/2/06
        'Testing Alpha and GroupSizes within levels of one or more factors (with multiple y's)

        Dim Cells() As ReportTypes.CellRecord
        Cells = CellData
        Dim Panel As FENBEFEN.PanelFrm
        Panel = PanelForm

        ReportPrinter.InitializeRuler(Graph.TitleRuler) '4/1/03
        Dim GraphRulers(13) As ReportTypes.RulerType

        PlotDataBuilder.InitializeModel(SpecModel)
        ' SectList gets upper bound 1, so it holds two entries; LastSect of 5 then sizes Spec and
        ' nObs to indices 0 through 5.
        SpecModel.SectList = New ReportTypes.SectionListType(1) {} '2/23/04

        SpecModel.LastSect = 5
        ReDim SpecModel.Spec(SpecModel.LastSect)
        ReDim SpecModel.nObs(SpecModel.LastSect)

        Dim Expr As String

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' Resetting the shared ruler counter before any output makes ruler numbering for this
        ' report start from zero.
        ReportSettings.RulerCounter = 0
        ' Any runtime error from here on restores the cursor, shows the fatal error and resumes at
        ' L0, so the page refresh, progress completion and title save still run.
        On Error GoTo COKTestAlphasErr

        Dim ic, Resp As Integer
        ValueTools.LoadProcedureLabels(ProcedureId, Labels) '9/10/09

        ModelDataLoader.LoadSettings(SpecModel, HLTExpr, Cells) '1/3/06

        ' A non-empty ErrMsg here or after a later check jumps to ShowErrMsg, which shows it and
        ' ends the sub without reaching L0.
        If Len(SpecModel.ErrMsg) > 0 Then GoTo ShowErrMsg
        ModelDataLoader.BuildModelData(SpecModel, HLTExpr, Panel)
        ConvergenceChecker.CheckModelData(SpecModel, Panel)

        If Len(SpecModel.ErrMsg) > 0 Then GoTo ShowErrMsg
        'This checks if ModelGeometry found completely crossed design.
        ConvergenceChecker.CheckModelGeometry(SpecModel, Panel)

        If Len(SpecModel.ErrMsg) > 0 Then GoTo ShowErrMsg
        ConvergenceChecker.PrepareModel(SpecModel)
        CellFormatter.AllocateItems(SpecModel)
        ConvergenceChecker.CheckDesign(SpecModel, Panel)

        If Len(SpecModel.ErrMsg) > 0 Then GoTo ShowErrMsg

        ' Term tests and plots run only when section 0 reports no likelihood trouble and
        ' MessageFlag is 0; the report sections below are written either way.
        If SpecModel.Sect(0).LikeTrouble = 0 And SpecModel.MessageFlag = 0 Then

            ConvergenceChecker.CopySectionToPermutation(0, SpecModel)

            CellFormatter.CalculateLikelihood(0, 2, SpecModel, Panel)

            CellFormatter.EvaluateSumsOfSquares(0, SpecModel, Panel)

            ReDim SpecModel.Lt(0)

            CellFormatter.InitializeLinTests(SpecModel)

            ' Terms are numbered from 1; terms with no variables are skipped, and DoEvents lets
            ' the panel show each note before its test runs.
            For ic = 1 To SpecModel.SigRegModel.NumTerms
                If SpecModel.SigRegModel.Terms(ic).NumVars > 0 Then
                    Expr = StringTable.GetString(1131740) & SpecModel.SigRegModel.Terms(ic).NameCase
                    NoteWriter.AppendText(Panel.RichTextBox_Notes, Expr)
                    ProgressReporter.DoEvents()

                    ModelHelpers.PrepareTermTest(ic, SpecModel.SigRegModel)

                    '3/13/02
                    SpecModel.SigRegModel.Terms(ic).Test0.Ls.Alpha = SpecModel.SigAlpha

                    ' Alpha must be copied from SigAlpha after PrepareTermTest and before this
                    ' call, which tests the term against section 0.
                    ContrastCalculator.TestParameter(0, SpecModel.SigRegModel.Terms(ic).Test0, SpecModel.Sect(0), SpecModel.Nam, SpecModel.Xs, SpecModel.Ys)
                End If
            Next

            ResultPrinter.PrintTermTests(SpecModel, Panel)
            ModelHelpers.SummarizeTerms(SpecModel, Panel)
            PlotDataBuilder.BuildMeanPlots(Cells, SpecModel, Panel)

        End If

        Resp = -3
        ModelDataLoader.WriteSection(Resp, SpecModel, Graph, GraphRulers, Labels, Panel)

        ReportPrinter.ResetDocument(Graph)

        ' Sections 0 to 60 are written in turn, 61 in all, unless an exit below fires. With
        ' MessageFlag 1, sections 0 through 5 are written and then section -5; the flag check runs
        ' first, so at ic 5 it wins over the likelihood check. If section 0's likelihood equals
        ' exactly -1.0E+20, sections 0 through 4 are written and then -6.
        ic = 0
        Do
            Expr = StringTable.GetString(1131769) & ic
            NoteWriter.AppendText(Panel.RichTextBox_Notes, Expr)
            ModelDataLoader.WriteSection(ic, SpecModel, Graph, GraphRulers, Labels, Panel)

            If SpecModel.MessageFlag = 1 And ic >= 5 Then
                Resp = -5
                ModelDataLoader.WriteSection(Resp, SpecModel, Graph, GraphRulers, Labels, Panel)
                Exit Do
            End If

            If (SpecModel.Sect(0).Likelihood = -1.0E+20) And ic >= 4 Then
                Resp = -6
                ModelDataLoader.WriteSection(Resp, SpecModel, Graph, GraphRulers, Labels, Panel)
                Exit Do
            End If

            ic = ic + 1
        Loop Until ic > 60

        ReportPrinter.ReserveSectionSlots(0, SpecModel.PopModel, SpecModel.SectList, Labels)
        Panel.WriteProcSettingsReport(1, Graph)

L0:
        ReportPrinter.RefreshPageDisplay(True)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        SpecModel.Progress.Done()
        FileHelper.SaveTitle(SpecModel.TitleExpr)
        Exit Sub

COKTestAlphasErr:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        StringSplitter.ShowFatalError() '9/10/09

        Resume L0

ShowErrMsg:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox(SpecModel.ErrMsg)
    End Sub

End Class
End Namespace
