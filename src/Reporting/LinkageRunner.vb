' Runs the linkage analysis for a procedure and writes its report into the panel, holding its
' working state in class fields, so each call first reinitializes the title ruler, scatter-plot
' input, rulers array and model. The model spec loads straight from the cells, then data, geometry
' and design checks run, each followed by an ErrMsg test that ends the run with a message box.
' With a clean section 0, terms are tested and summarized and mean, overall scatter and per-term
' scatter plots are built. Report sections are then written in a fixed order before the page is
' refreshed and the title saved.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Namespace Reporting
Friend NotInheritable Class LinkageRunner

    ''' <summary>
    ''' Fields live as long as the instance, so values left by one RunAnalysis call remain visible
    ''' to the next unless reassigned.
    ''' </summary>
    Private ErrMsg As String
    Private Expr As String
    Private CellValues() As Object
    Private SpecModel As Analysis3.AnalysisData
    Private HLTExpr As String
    Private ii As Integer
    Private ic As Integer
    Private Iter As Integer
    Private ivar As Integer
    Private isign As Integer
    Private jj As Integer
    Private kk As Integer
    Private Values() As Double
    Private Graph As ReportTypes.HeType
    Private ScatPlotIn As ReportTypes.ScatPlotInType
    Private Labels() As String
    Private GraphRulers() As ReportTypes.RulerType
    Private TitleLines(3) As String
    Private Cells() As ReportTypes.CellRecord
    Private Panel As FENBEFEN.PanelFrm

    Friend Sub RunAnalysis(ByRef ProcedureId As Integer, ByRef CellData() As ReportTypes.CellRecord, ByRef PanelForm As FENBEFEN.PanelFrm)

        'REWRITTEN FROM: ONELINKRESIDS.BAS    1/2/06
        'Testing Alpha and GroupSizes within levels of one or more factors (with multiple y's)

        Cells = CellData
        Panel = PanelForm

        ReportPrinter.InitializeRuler(Graph.TitleRuler) '4/1/03
        FitArrayHelper.ResetScatPlot(ScatPlotIn)

        ' GraphRulers has indices 0 to 13; SectList below gets upper bound 1, and LastSect of 5
        ' sizes Spec and nObs to indices 0 through 5.
        ReDim GraphRulers(13)

        PlotDataBuilder.InitializeModel(SpecModel)
        SpecModel.SectList = New ReportTypes.SectionListType(1) {} '2/23/04
        SpecModel.LastSect = 5

        ReDim SpecModel.Spec(SpecModel.LastSect)
        ReDim SpecModel.nObs(SpecModel.LastSect)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ReportSettings.RulerCounter = 0
        ' A runtime error from here restores the cursor, shows the fatal error and resumes at L0,
        ' so the closing steps still run.
        On Error GoTo COKTestAlphasErr

        Dim Resp As Integer
        ValueTools.LoadProcedureLabels(ProcedureId, Labels)

        ' Iter is a field, so it is zeroed here and again before the section loop rather than
        ' relying on its value from an earlier call.
        Iter = 0

        ' A non-empty ErrMsg after this load or any later check jumps to ShowErrMsg, which shows
        ' it and ends the sub without reaching L0.
        ModelEstimator.LoadModelSpec(SpecModel, Cells)

        If Len(SpecModel.ErrMsg) > 0 Then GoTo ShowErrMsg
        ConvergenceChecker.CheckModelData(SpecModel, Panel)

        If Len(SpecModel.ErrMsg) > 0 Then GoTo ShowErrMsg
        'This checks if ModelGeometry found completely crossed design.
        ConvergenceChecker.CheckModelGeometry(SpecModel, Panel)

        If Len(SpecModel.ErrMsg) > 0 Then GoTo ShowErrMsg
        ConvergenceChecker.PrepareModel(SpecModel)
        CellFormatter.AllocateItems(SpecModel)
        ConvergenceChecker.CheckDesign(SpecModel, Panel)

        If Len(SpecModel.ErrMsg) > 0 Then GoTo ShowErrMsg

        ' Skipped when section 0 reports likelihood trouble or MessageFlag is non-zero; the report
        ' sections below are written either way.
        If SpecModel.Sect(0).LikeTrouble = 0 And SpecModel.MessageFlag = 0 Then

            ConvergenceChecker.CopySectionToPermutation(0, SpecModel)

            CellFormatter.CalculateLikelihood(0, 2, SpecModel, Panel)

            CellFormatter.EvaluateSumsOfSquares(0, SpecModel, Panel)

            SpecModel.Lt = New CategoryModels.LinTestType(0) {} '4/1/04

            CellFormatter.InitializeLinTests(SpecModel)

            For ic = 1 To SpecModel.SigRegModel.NumTerms
                ' Terms are numbered from 1 and terms with no variables are skipped; DoEvents lets
                ' the panel show each note before its test runs.
                If SpecModel.SigRegModel.Terms(ic).NumVars > 0 Then
                    Expr = StringTable.GetString(1131740) & SpecModel.SigRegModel.Terms(ic).NameCase
                    NoteWriter.AppendText(Panel.RichTextBox_Notes, Expr)

                    ProgressReporter.DoEvents()

                    ModelHelpers.PrepareTermTest(ic, SpecModel.SigRegModel)

                    '3/13/02
                    SpecModel.SigRegModel.Terms(ic).Test0.Ls.Alpha = SpecModel.SigAlpha

                    ' Alpha is set from SigAlpha after PrepareTermTest, so this call uses it when
                    ' testing the term against section 0.
                    ContrastCalculator.TestParameter(0, SpecModel.SigRegModel.Terms(ic).Test0, SpecModel.Sect(0), SpecModel.Nam, SpecModel.Xs, SpecModel.Ys)

                End If
            Next

            ResultPrinter.PrintTermTests(SpecModel, Panel)
            ModelHelpers.SummarizeTerms(SpecModel, Panel)
            PlotDataBuilder.BuildMeanPlots(Cells, SpecModel, Panel)
            PlotDataBuilder.BuildScatterPlot(Cells, SpecModel, Panel)

            ' A per-term scatter plot is built only for a term with exactly one variable whose
            ' model entry, found through the term's first df value, has exactly one class
            ' variable.
            For ic = 1 To SpecModel.SigRegModel.NumTerms
                If SpecModel.SigRegModel.Terms(ic).NumVars = 1 Then
                    ivar = SpecModel.SigRegModel.Terms(ic).df(1)
                    If SpecModel.SigRegModel.df(ivar).V.NumClassVars = 1 Then
                        PlotDataBuilder.BuildTermScatterPlot(ic, Cells, SpecModel, Panel)
                    End If
                End If
            Next
        End If

        Resp = -3
        ModelDataLoader.WriteSection(Resp, SpecModel, Graph, GraphRulers, Labels, Panel)

        ReportPrinter.ResetDocument(Graph)

        '5/27/96
        Iter = 0
        ' Writes sections 0 to 60 unless an exit fires. With MessageFlag 1, sections 0 through 5
        ' are written and then -5; that check runs first, so it wins at Iter 5. If section 0's
        ' likelihood equals exactly -1.0E+20, sections 0 through 4 are written and then -6.
        Do
            Expr = StringTable.GetString(1131769) & Iter
            NoteWriter.AppendText(Panel.RichTextBox_Notes, Expr)
            ModelDataLoader.WriteSection(Iter, SpecModel, Graph, GraphRulers, Labels, Panel)

            If SpecModel.MessageFlag = 1 And Iter >= 5 Then
                Resp = -5
                ModelDataLoader.WriteSection(Resp, SpecModel, Graph, GraphRulers, Labels, Panel)
                Exit Do
            End If

            If (SpecModel.Sect(0).Likelihood = -1.0E+20) And Iter >= 4 Then
                Resp = -6
                ModelDataLoader.WriteSection(Resp, SpecModel, Graph, GraphRulers, Labels, Panel)
                Exit Do
            End If

            Iter = Iter + 1
        Loop Until Iter > 60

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

        StringSplitter.ShowFatalError()

        Resume L0

' The default cursor is restored before the message box, since the wait cursor set earlier would
' otherwise stay on.
ShowErrMsg:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox(SpecModel.ErrMsg)

    End Sub

End Class
End Namespace
