' Builds and prints a square table that splits each column's total into percentage shares across
' components, with each component's eigenvalue in the first data column. WriteEigenvalueTable
' picks one of two eigen-decompositions in Results.Mat by ReportMode, sets up PrintFormat and a
' ruler, fills ResultTable and the label arrays, then passes them to MatrixPrinter.PrintMatrix and
' writes section breaks. PrintFormat, the label arrays and the loop counters are class-level state
' shared across the partial class, so all setup must finish before printing. The two routines
' after it have empty bodies.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder22
#Region " Variable Declarations "
#End Region

#Region "     WriteEigenvalueTable"

    Private Sub WriteEigenvalueTable()
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(611415))
        ReportSettings.PageLayout.OutputWidth = 4 + Results.NAX1
        MatrixPrinter.ResetPrintType(PrintFormat)
        ' Mode 1 uses the CorrEv/CorrEvC decomposition sized by NAX; any other mode uses
        ' AxxEv/AxxEvC sized by NAX1, and the loops below repeat the same choice.
        If ReportMode = 1 Then
            ActiveCount = Results.NAX
            PrintFormat.SectionTitle = StringTable.GetString(862937)
            Call ReportPrinter.AddSectionEntry(158, 79, _sectionCount, _sections)
        Else
            PrintFormat.SectionTitle = StringTable.GetString(864673)
            ActiveCount = Results.NAX1
            Call ReportPrinter.AddSectionEntry(159, 157, _sectionCount, _sections)
        End If

        PrintFormat.Page = _document.Ptt
        PrintFormat.Dbl = BlankSpan
        PrintFormat.FixedColumn = 1
        PrintFormat.FixedColumnLabel2 = StringTable.GetString(805030)
        PrintFormat.FixedColumnFormat = Results.Fmt(3)
        ' Rows and columns both equal ActiveCount because each component gets one row and one
        ' percentage column.
        PrintFormat.NumRows = ActiveCount
        PrintFormat.NumColumns = ActiveCount
        PrintFormat.MaxRows = ReportSettings.PageLayout.PageLimit
        PrintFormat.MaxColumns = 3
        PrintFormat.ColFormat(1) = Results.Fmt(4)
        PrintFormat.ColFormat(2) = Results.Fmt(4)
        PrintFormat.ColFormat(3) = Results.Fmt(4)
        PrintFormat.ColFormat(4) = Results.Fmt(4)
        PrintFormat.ColFormat(5) = Results.Fmt(4)
        PrintFormat.NumHeaders = 2
        PrintFormat.BoldHeaders = True
        PrintFormat.UnderlineHeaders = True
        PrintFormat.MatFormat = 1
        Dim Ruler As ReportTypes.RulerType
        ReportPrinter.SetRulerSixTabStops(Ruler, 7, 1 / 2, 2, 13 / 4, 9 / 2, 23 / 4, 7, 15 / 2, 0, 1, 1, 1, 1, 1, 1)
        PrintFormat.LabelRuler = Ruler
        PrintFormat.DataRuler = Ruler
        PrintFormat.CornerText2 = StringTable.GetString(808514)
        ReDim RowLabels(ActiveCount)
        ReDim SecondaryLabels(ActiveCount)
        ReDim LabelNames(ActiveCount)
        ' Column 1 holds the eigenvalue, and FixedColumn shifts the percentages for outer index k
        ' into column k+1, which is why there are ActiveCount+1 columns.
        ReDim ResultTable(ActiveCount, ActiveCount + 1)

        For SectionCounter = 1 To ActiveCount
            MappedIndex = Results.i(SectionCounter)
            ' The entry whose index equals NAX1 gets a fixed label and no secondary label, instead
            ' of model names looked up through Results.i.
            If SectionCounter = Results.NAX1 Then
                LabelNames(SectionCounter) = StringTable.GetString(387269)
            Else
                LabelNames(SectionCounter) = Results.Mdl.XLab1(MappedIndex)
                SecondaryLabels(SectionCounter) = Results.Mdl.XLab2(MappedIndex)
            End If
            RowLabels(SectionCounter) = Format(SectionCounter, "")
            If ReportMode = 1 Then
                ResultTable(SectionCounter, 1) = Results.Mat.CorrEv(SectionCounter)
            Else
                ResultTable(SectionCounter, 1) = Results.Mat.AxxEv(SectionCounter)
            End If
            ' EvTotal sums squared coefficient divided by eigenvalue over every row for this outer
            ' index, and each share below divides by it, so a column sums to 100. For example,
            ' eigenvalues 2 and 0.5 with coefficients 0.6 and 0.8 give 0.18 + 1.28 = 1.46, which
            ' yields 12.3% and 87.7%.
            EvTotal = 0
            For InnerIndex = 1 To ActiveCount 'sum over other components
                If ReportMode = 1 Then
                    ' The positive-eigenvalue test uses each component's own eigenvalue; a component
                    ' that fails adds nothing to EvTotal.
                    If Results.Mat.CorrEv(InnerIndex) > 0 Then EvTotal = EvTotal + Results.Mat.CorrEvC(SectionCounter, InnerIndex) ^ 2 / Results.Mat.CorrEv(InnerIndex)
                Else
                    If Results.Mat.AxxEv(InnerIndex) > 0 Then EvTotal = EvTotal + Results.Mat.AxxEvC(SectionCounter, InnerIndex) ^ 2 / Results.Mat.AxxEv(InnerIndex)
                End If
            Next
            For InnerIndex = 1 To ActiveCount 'sum over other components
                ' When no term was positive, the whole column is set to zero rather than dividing
                ' by zero.
                If EvTotal > 0 Then
                    If ReportMode = 1 Then
                        If Results.Mat.CorrEv(InnerIndex) > 0 Then ResultTable(InnerIndex, SectionCounter + PrintFormat.FixedColumn) = Results.Mat.CorrEvC(SectionCounter, InnerIndex) ^ 2 / Results.Mat.CorrEv(InnerIndex) / EvTotal * 100
                    Else
                        ' A row whose eigenvalue is not positive is skipped and keeps the default
                        ' value that ReDim gave it.
                        If Results.Mat.AxxEv(InnerIndex) > 0 Then ResultTable(InnerIndex, SectionCounter + PrintFormat.FixedColumn) = Results.Mat.AxxEvC(SectionCounter, InnerIndex) ^ 2 / Results.Mat.AxxEv(InnerIndex) / EvTotal * 100
                    End If
                Else
                    ResultTable(InnerIndex, SectionCounter + PrintFormat.FixedColumn) = 0
                End If
            Next
        Next

        MatrixPrinter.PrintMatrix(0, PrintFormat, ResultTable, RowLabels, SecondaryLabels, LabelNames, _document)
        Call ReportPrinter.WriteSectionBreaks(_document)
        ' Only the three label arrays are emptied after printing; ResultTable is left as filled.
        Array.Clear(SecondaryLabels, 0, SecondaryLabels.Length)
        Array.Clear(RowLabels, 0, RowLabels.Length)
        Array.Clear(LabelNames, 0, LabelNames.Length)

    End Sub
#End Region

#Region "     NoOpHandlerOne"

    ''' <summary>
    ''' Has an empty body, so calling it has no effect.
    ''' </summary>
    Private Sub NoOpHandlerOne()

    End Sub
#End Region

#Region "     NoOpHandlerTwo"

    Private Sub NoOpHandlerTwo()

    End Sub
#End Region

End Class
End Namespace
