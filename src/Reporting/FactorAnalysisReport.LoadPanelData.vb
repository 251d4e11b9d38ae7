' Loads a factor-analysis request from a panel's cell settings, checks it, merges the chosen
' variable lists and runs the calculation and report steps in a fixed order. LoadPanelData copies
' options from fixed slots of the settings array into shared class fields. It reads up to three
' variable lists through CellWriter and joins them, so Factors and FactorTable end up with the
' same combined entries. It then sizes the shared work arrays from those counts before
' Standardize, Orthonormalize, ComputeEigenResults and BuildReport run. A non-empty ErrorMessage
' after a checked step stops the run and is shown in a message box.
Namespace Reporting
    Partial Friend NotInheritable Class FactorAnalysisReport

        ''' <summary>
        ''' The settings array and panel are stored in class fields so the later steps can reach
        ''' them, and Wkshtno selects which message labels are loaded.
        ''' </summary>
        Friend Sub LoadPanelData(ByRef Wkshtno As Integer, ByRef TheFact() As ReportTypes.CellRecord, ByRef pnf As FENBEFEN.PanelFrm)
            PlotSettings = TheFact
            Panel = pnf
            'Set procedure:scratch area and TitleRuler
            ReportPrinter.InitializeRuler(Document.TitleRuler)
            Cursor.Current = Cursors.WaitCursor
            ReportSettings.RulerCounter = 0
            ReDim Captions(4)
            ' The handler is armed only from here on, so a runtime error in the ruler setup above
            ' does not reach UserErrHandler.
            On Error GoTo UserErrHandler
            ValueTools.LoadLabels(Wkshtno, Messages)
            FactorOptions = PlotSettings(10).Data(0)
            DecimalPlaces = PlotSettings(11).Data(0)
            ' A stored setting of 1 means no decimals, and any other value gives two.
            If DecimalPlaces = 1 Then DecimalPlaces = 0 Else DecimalPlaces = 2
            PictureMode = PlotSettings(9).Data(0)
            NumCols = CInt(MathHelper.ReadDouble(PlotSettings(8).Data(0)))
            ' Slot 6 holds a power of ten, so a value of 6 gives a tolerance of 10^-6.
            Epsilon = 10 ^ (-MathHelper.ReadDouble(PlotSettings(6).Data(0)))
            CutLine = PlotSettings(12).Data(0)
            MaxSteps = PlotSettings(13).Data(0)
            ExtraOffset = PlotSettings(14).Data(0)
            DimCount = PlotSettings(15).Data(0)
            PassCount = PlotSettings(16).Data(0)
            ShowCount = PlotSettings(17).Data(0)
            TiesCount = PlotSettings(18).Data(0)
            HeightCount = PlotSettings(19).Data(0)
            CellWriter.ReadVariables(PlotSettings(3).Data(0), 0, 0, NumSelected, Factors)
            ' An empty first list stops the run with message 5 before any work array is allocated.
            Select Case NumSelected
                Case Is < 1
                    ErrorMessage = Messages(5)
                    GoTo ErrorOut
                Case Else
            End Select
            CellWriter.ReadVariables(PlotSettings(4).Data(0), 0, 0, CountSecond, FactorTable)
            Select Case CountSecond
                Case Is < 1
                    ErrorMessage = Messages(5)
                    GoTo ErrorOut
                Case Else
            End Select
            ' When the second list is longer, both lists are re-read with their roles swapped,
            ' along with the label prefixes and slots 20 and 21, so Factors gets a list at least
            ' as long as FactorTable's. For example, 2 entries in slot 3 and 3 in slot 4 give
            ' NumSelected 3 and CountSecond 2.
            If NumSelected < CountSecond Then
                CellWriter.ReadVariables(PlotSettings(4).Data(0), 0, 0, NumSelected, Factors)
                CellWriter.ReadVariables(PlotSettings(3).Data(0), 0, 0, CountSecond, FactorTable)
                LabelPrefix = PlotSettings(2).Data(0)
                XLabelPrefix = PlotSettings(1).Data(0)
                CellWriter.ReadVariables(PlotSettings(21).Data(0), 0, 0, GroupWidth, FactorsFull)
                CellWriter.ReadVariables(PlotSettings(20).Data(0), 0, 0, LabelWidth, FactorsAux)
            Else
                LabelPrefix = PlotSettings(1).Data(0)
                XLabelPrefix = PlotSettings(2).Data(0)
                CellWriter.ReadVariables(PlotSettings(20).Data(0), 0, 0, GroupWidth, FactorsFull)
                CellWriter.ReadVariables(PlotSettings(21).Data(0), 0, 0, LabelWidth, FactorsAux)
            End If
            CellWriter.ReadVariables(PlotSettings(5).Data(0), 0, 0, NumSelectedVars, FactorsAlt)
            NumDataVars = NumSelectedVars + NumSelected + CountSecond
            PlotSequence = 0
            ReDim Preserve Factors(NumDataVars)
            ReDim Preserve FactorTable(NumDataVars)
            ProgressReporter.DoEvents()
            ' The original counts are saved before both counters are set to the combined length.
            ' The two loops then append the second list after the first and copy the joined list
            ' back, so both arrays hold entries 1 to NumSelected, for example 3 + 2 = 5.
            NumFactors = NumSelected
            NumObservations = CountSecond
            NumSelected = NumSelected + CountSecond
            CountSecond = NumSelected
            For ItemIndex = 1 To NumObservations
                Factors(ItemIndex + NumFactors) = FactorTable(ItemIndex)
            Next
            For ItemIndex = 1 To CountSecond
                FactorTable(ItemIndex) = Factors(ItemIndex)
            Next
            ' Extra variables from slot 5 are appended to both lists through the scratch array
            ' FactorsSelected, which is erased afterwards. With 5 combined entries and 1 extra,
            ' both lists grow to 6.
            If NumSelectedVars > 0 Then
                NumVariables = NumSelectedVars + NumSelected
                NumPairs = NumSelectedVars + CountSecond
                ReDim FactorsSelected(NumVariables)
                For ItemIndex = 1 To NumSelected
                    FactorsSelected(ItemIndex) = Factors(ItemIndex)
                Next
                For ItemIndex = 1 To NumSelectedVars
                    FactorsSelected(ItemIndex + NumSelected) = FactorsAlt(ItemIndex)
                Next
                ReDim Factors(NumVariables)
                For ItemIndex = 1 To NumVariables
                    Factors(ItemIndex) = FactorsSelected(ItemIndex)
                Next
                ReDim FactorsSelected(NumPairs)
                For ItemIndex = 1 To CountSecond
                    FactorsSelected(ItemIndex) = FactorTable(ItemIndex)
                Next
                For ItemIndex = 1 To NumSelectedVars
                    FactorsSelected(ItemIndex + CountSecond) = FactorsAlt(ItemIndex)
                Next
                ReDim FactorTable(NumPairs)
                For ItemIndex = 1 To NumPairs
                    FactorTable(ItemIndex) = FactorsSelected(ItemIndex)
                Next
                Erase FactorsSelected
            End If
            ' These counts are recomputed here so they are also set when there are no extra
            ' variables.
            NumVariables = NumSelectedVars + NumSelected
            NumPairs = NumSelectedVars + CountSecond
            NumCases = CellWriter.GetCount()
            ' At least two cases are required; otherwise message 9 is shown.
            If NumCases <= 1 Then
                ErrorMessage = Messages(9)
                GoTo ErrorOut
            End If
            CaseCount = 0
            ReDim ColMeans(NumPairs)
            ReDim VarMeans(NumVariables)
            ReDim VarianceSums(NumVariables)
            ReDim VarianceSumsB(NumPairs)
            ' After the merge above, NumPairs equals NumVariables, so this matrix is square.
            ReDim Correlations(NumPairs, NumVariables)
            ' NumDataVars equals NumVariables plus NumPairs, for example 6 + 6 = 12, because
            ' Variables holds the Factors entries followed by the FactorTable entries.
            NumDataVars = CountSecond + NumSelected + 2 * NumSelectedVars
            ReDim Variables(NumDataVars)
            ' MaxStep tracks the largest VarNo across both halves, so DataRows can be indexed
            ' directly by variable number.
            MaxStep = 0
            For ItemIndex = 1 To NumVariables
                Variables(ItemIndex) = Factors(ItemIndex).Var
                If MaxStep < Variables(ItemIndex).VarNo Then
                    MaxStep = Variables(ItemIndex).VarNo
                End If
            Next
            For ItemIndex = 1 To NumPairs
                RowIndex = ItemIndex + NumVariables
                Variables(RowIndex) = FactorTable(ItemIndex).Var
                If MaxStep < Variables(RowIndex).VarNo Then
                    MaxStep = Variables(RowIndex).VarNo
                End If
            Next
            ReDim DataRows(MaxStep)
            ' The document is reset and the rulers are set up before the title, calculation and
            ' report steps run.
            ReportPrinter.ResetDocument(Document)
            InitializeRulers()
            BuildPageTitle()
            Standardize()
            If Len(ErrorMessage) > 0 Then GoTo ErrorOut
            Orthonormalize()
            ComputeEigenResults()
            If Len(ErrorMessage) > 0 Then GoTo ErrorOut
            BuildReport()
            If Len(ErrorMessage) > 0 Then GoTo ErrorOut
            ReportPrinter.ReserveSectionSlots(IterationCount, PageIndex, SectionList, Messages)
            Panel.WriteProcSettingsReport(1, Document)
' Normal completion and the runtime-error path both end here, where the page display is refreshed
' and the cursor is restored.
ErrorExit:
            ReportPrinter.RefreshPageDisplay(True)
            Cursor.Current = Cursors.Default
            Exit Sub
UserErrHandler:
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            Resume ErrorExit
' Validation and step failures land here, where the cursor is restored and the stored message is
' shown. The procedure then ends without passing through ErrorExit.
ErrorOut:
            Cursor.Current = Cursors.Default
            MsgBox(ErrorMessage)
        End Sub
    End Class
End Namespace
