' Turns the per-section group statistics in _sections2 into error-bar plot input and shows one
' plot for each non-blank item. Each builder first sets the shared plot settings in
' BoxPlotInput.SPL. For every item it then fills 1-based XYData rows with a group mean as Y and
' that group's UCL and LCL as the Y error bounds, sets the group names and label text, and calls
' ShowPlotDialog. BoxPlotInput is a class field reused across plots, so any label a pass does not
' set keeps its value from the previous plot. The single- and two-factor builders plot each
' section on its own, while the nested builder merges all sections into one plot per item.
Namespace Reporting
 Friend NotInheritable Partial Class BoxPlotDataBuilder

   Private _options As BootSettings.MRType
   Private _reportKind As Integer
   Private _currentRow As Integer
   ''' <summary>
   ''' Only indexes 35 and 39 are read here; the first paragraph value of each becomes the plot's
   ''' interactive-edit setting.
   ''' </summary>
   Private Parameters As ReportTypes.CellRecord()
   Private BoxPlotInput As BoxPlotRendering.BoxPlotInStructure
   Private BoxPlotCount As Integer
   ''' <summary>
   ''' Highest index into _sections2. The loops run from 0 through this value inclusive, so the
   ''' section count is this value plus one.
   ''' </summary>
   Private _lastSectionIndex As Integer
   ''' <summary>
   ''' Inserted into the two-factor title and output message whenever the report kind is not 430.
   ''' </summary>
   Private OutputFileName As String

   ''' <summary>
   ''' Builds one plot per non-blank item in every section, with one point per group. Grp2 is a
   ''' single dummy level, so NumGroups always equals GroupCount.
   ''' </summary>
   Private Sub BuildSingleFactorPlot()
      Dim I As Integer
      Dim J As Integer
      Dim L As Integer
      Dim M As Integer
      Dim XR As ScatterPlots.PlotArrayType

      _currentRow = 0
      BoxPlotInput.SPL.ProcDataInputType = 6
      BoxPlotInput.SPL.YErrorInputType = 2
      BoxPlotCount = 34
      ' CInt converts the stored paragraph value; a value that cannot convert to Integer throws
      ' here, before any plot is built.
      BoxPlotInput.SPL.EditInteractive = CInt(Parameters(35).ParagraphValues(0))
      BoxPlotInput.SPL.Formtype = FENBEFEN.Enums._FormType.ErrorBarFrm1
      BoxPlotInput.SPL.NumRows = 0
      For I = 0 To _lastSectionIndex
         ' Items and groups are 1-based, while sections start at 0.
         For J = 1 To _sections2(I).ItemCount
            If (_sections2(I).Items(J).Kind = CategoryModels.CellKind.Blank) Then
               Continue For
            End If

            BoxPlotInput.SPL.NumGrp1s = _sections2(I).Items(J).GroupCount
            BoxPlotInput.SPL.NumGrp2s = 1
            ' Example: an item with GroupCount 3 gives 3 x 1 = 3 groups, XYData(0..3), and filled
            ' rows 1 to 3. Slot 0 is left unused.
            BoxPlotInput.SPL.NumGroups = BoxPlotInput.SPL.NumGrp1s * BoxPlotInput.SPL.NumGrp2s
            ReDim BoxPlotInput.XYData(BoxPlotInput.SPL.NumGroups)
            ' Reset for each item because NumRows doubles as the write cursor into XYData.
            BoxPlotInput.SPL.NumRows = 0
            For L = 1 To _sections2(I).Items(J).GroupCount
               BoxPlotInput.SPL.NumRows = BoxPlotInput.SPL.NumRows + 1
               ' XR is declared but never assigned, so each slot receives XR's default value
               ' before the fields below are set. This keeps values from an earlier plot from
               ' carrying over.
               BoxPlotInput.XYData(BoxPlotInput.SPL.NumRows) = XR
               With BoxPlotInput.XYData(BoxPlotInput.SPL.NumRows)
                  .Y = _sections2(I).Items(J).Groups(L).Stats.Mean
                  .Group = L
                  .Grp1 = L
                  .Grp2 = 1
                  .F = 1.0#
                  .ErrX.N = 0.0#
                  .ErrY.N = 0.0#
                  .ErrY.UserUpperBound = _sections2(I).Items(J).Groups(L).Stats.UCL
                  .ErrY.UserLowerBound = _sections2(I).Items(J).Groups(L).Stats.LCL
               End With
            Next L
            ' With GroupCount 0, names and labels are not rebuilt, but ShowPlotDialog below is
            ' still called with the earlier names and labels.
            If (BoxPlotInput.SPL.NumRows > 0) Then
               ReDim BoxPlotInput.SPL.GroupName(BoxPlotInput.SPL.NumGroups)
               ReDim BoxPlotInput.SPL.Grp1Name(BoxPlotInput.SPL.NumGrp1s)
               ReDim BoxPlotInput.SPL.Grp2Name(BoxPlotInput.SPL.NumGrp2s)
               ' Because NumGroups equals NumGrp1s here, GroupName and Grp1Name receive the same
               ' group labels.
               For L = 1 To BoxPlotInput.SPL.NumGroups
                  BoxPlotInput.SPL.GroupName(L) = _sections2(I).Items(J).Groups(L).Stats.Label
               Next L
               For M = 1 To BoxPlotInput.SPL.NumGrp1s
                  BoxPlotInput.SPL.Grp1Name(M) = _sections2(I).Items(J).Groups(M).Stats.Label
               Next M
               BoxPlotInput.SPL.Grp2Name(1) = ResourceStrings.GetText(906504)
               BoxPlotInput.SPL.Labels.X = ResourceStrings.GetText(690126)
               BoxPlotInput.SPL.Labels.Y = ResourceStrings.GetText(808044)
               BoxPlotInput.SPL.Labels.XVar = BoxPlotInput.SPL.Labels.X
               BoxPlotInput.SPL.Labels.YVar = BoxPlotInput.SPL.Labels.Y
               BoxPlotInput.SPL.Labels.T = ResourceStrings.GetText(906685) + _sections2(I).Items(J).VariableName
               ' When NumNXVars is zero, Labels.C is left unchanged and keeps whatever the
               ' previous plot set.
               If (_options.NumNXVars > 0) Then
                  BoxPlotInput.SPL.Labels.C = FormatRowText(I, 2)
               End If
               ' The confidence level text is placed twice, each time followed by its own resource
               ' string.
               BoxPlotInput.SPL.Labels.YErr = _options.ConfLevelStr + ResourceStrings.GetText(906544) + _options.ConfLevelStr + ResourceStrings.GetText(811582)
               BoxPlotInput.SPL.Labels.T2 = ResourceStrings.GetText(906738) + _sections2(I).SectionLabel + ResourceStrings.GetText(906749) + _options.ConfLevelStr + ResourceStrings.GetText(906770)
               BoxPlotInput.SPL.OutMsg = ResourceStrings.GetText(906785)
            End If
            ShowPlotDialog(1)
         Next J
      Next I

      Return
   End Sub

   ''' <summary>
   ''' Works like the single-factor builder but reads MedianGroups and MedianGroupCount. Report kind
   ''' 430 changes the data input type, the title, the subtitle and the output message.
   ''' </summary>
   Private Sub BuildTwoFactorPlot()
      Dim I As Integer
      Dim J As Integer
      Dim L As Integer
      Dim M As Integer
      Dim XR As ScatterPlots.PlotArrayType

      _currentRow = 0
      Select Case _reportKind
         Case 430
            ' Only this value differs from the single-factor setup. Every other setting before the
            ' loops matches it.
            BoxPlotInput.SPL.ProcDataInputType = 7
         Case Else
            BoxPlotInput.SPL.ProcDataInputType = 6
      End Select
      BoxPlotInput.SPL.YErrorInputType = 2
      BoxPlotCount = 34
      BoxPlotInput.SPL.EditInteractive = CInt(Parameters(35).ParagraphValues(0))
      BoxPlotInput.SPL.Formtype = FENBEFEN.Enums._FormType.ErrorBarFrm1
      BoxPlotInput.SPL.NumRows = 0
      For I = 0 To _lastSectionIndex
         For J = 1 To _sections2(I).ItemCount
            If (_sections2(I).Items(J).Kind = CategoryModels.CellKind.Blank) Then
               Continue For
            End If

            BoxPlotInput.SPL.NumGrp1s = _sections2(I).Items(J).MedianGroupCount
            BoxPlotInput.SPL.NumGrp2s = 1
            ' Grp2 is again a single level, so NumGroups equals MedianGroupCount, and XYData gets
            ' that many rows plus slot 0.
            BoxPlotInput.SPL.NumGroups = BoxPlotInput.SPL.NumGrp1s * BoxPlotInput.SPL.NumGrp2s
            ReDim BoxPlotInput.XYData(BoxPlotInput.SPL.NumGroups)
            BoxPlotInput.SPL.NumRows = 0
            For L = 1 To _sections2(I).Items(J).MedianGroupCount
               BoxPlotInput.SPL.NumRows = BoxPlotInput.SPL.NumRows + 1
               BoxPlotInput.XYData(BoxPlotInput.SPL.NumRows) = XR
               With BoxPlotInput.XYData(BoxPlotInput.SPL.NumRows)
                  .Y = _sections2(I).Items(J).MedianGroups(L).Stats.Mean
                  .Group = L
                  .Grp1 = L
                  .Grp2 = 1
                  .F = 1.0#
                  .ErrX.N = 0.0#
                  .ErrY.N = 0.0#
                  .ErrY.UserUpperBound = _sections2(I).Items(J).MedianGroups(L).Stats.UCL
                  .ErrY.UserLowerBound = _sections2(I).Items(J).MedianGroups(L).Stats.LCL
               End With
            Next L
            If (BoxPlotInput.SPL.NumRows > 0) Then
               ReDim BoxPlotInput.SPL.GroupName(BoxPlotInput.SPL.NumGroups)
               ReDim BoxPlotInput.SPL.Grp1Name(BoxPlotInput.SPL.NumGrp1s)
               ReDim BoxPlotInput.SPL.Grp2Name(BoxPlotInput.SPL.NumGrp2s)
               For L = 1 To BoxPlotInput.SPL.NumGroups
                  BoxPlotInput.SPL.GroupName(L) = _sections2(I).Items(J).MedianGroups(L).Stats.Label
               Next L
               For M = 1 To BoxPlotInput.SPL.NumGrp1s
                  BoxPlotInput.SPL.Grp1Name(M) = _sections2(I).Items(J).MedianGroups(M).Stats.Label
               Next M
               BoxPlotInput.SPL.Grp2Name(1) = ResourceStrings.GetText(906504)
               BoxPlotInput.SPL.Labels.X = ResourceStrings.GetText(690126)
               BoxPlotInput.SPL.Labels.Y = ResourceStrings.GetText(808044)
               BoxPlotInput.SPL.Labels.XVar = BoxPlotInput.SPL.Labels.X
               BoxPlotInput.SPL.Labels.YVar = BoxPlotInput.SPL.Labels.Y
               ' Kind 430 titles the plot with a fixed prefix plus the variable name. Other kinds
               ' also insert OutputFileName.
               Select Case _reportKind
                  Case 430
                     BoxPlotInput.SPL.Labels.T = ResourceStrings.GetText(906856) + _sections2(I).Items(J).VariableName
                  Case Else
                     BoxPlotInput.SPL.Labels.T = ResourceStrings.GetText(897899) + OutputFileName + ResourceStrings.GetText(906909) + _sections2(I).Items(J).VariableName
               End Select
               If (_options.NumNXVars > 0) Then
                  BoxPlotInput.SPL.Labels.C = FormatRowText(I, 2)
               End If
               BoxPlotInput.SPL.Labels.YErr = _options.ConfLevelStr + ResourceStrings.GetText(906544) + _options.ConfLevelStr + ResourceStrings.GetText(811582)
               ' For kind 430 the subtitle omits the section title and the output message omits
               ' the file name.
               Select Case _reportKind
                  Case 430
                     BoxPlotInput.SPL.Labels.T2 = ResourceStrings.GetText(906557) + _options.ConfLevelStr + ResourceStrings.GetText(566740)
                     BoxPlotInput.SPL.OutMsg = ResourceStrings.GetText(906944)
                  Case Else
                     BoxPlotInput.SPL.Labels.T2 = ResourceStrings.GetText(906738) + _sections2(I).SectionTitle + ResourceStrings.GetText(906749) + _options.ConfLevelStr + ResourceStrings.GetText(906770)
                     BoxPlotInput.SPL.OutMsg = ResourceStrings.GetText(906993) + OutputFileName + ResourceStrings.GetText(907050)
               End Select
            End If
            ShowPlotDialog(2)
         Next J
      Next I

      Return
   End Sub

   ''' <summary>
   ''' Builds one plot per non-blank item of section 0. It stacks that item's groups from every
   ''' section, with groups as the first factor and sections as the second.
   ''' </summary>
   Private Sub BuildNestedGroupPlot()
      Dim I As Integer
      Dim J As Integer
      Dim L As Integer
      Dim M As Integer
      Dim N As Integer
      Dim XR As ScatterPlots.PlotArrayType

      ' With only one section there is no second factor to plot, so the method leaves BoxPlotInput
      ' and BoxPlotCount untouched.
      If _lastSectionIndex = 0 Then
         Return
      End If

      _currentRow = 0
      BoxPlotInput.SPL.ProcDataInputType = 6
      BoxPlotInput.SPL.YErrorInputType = 2
      BoxPlotCount = 38
      ' This plot reads its edit setting from index 39 and uses the second error-bar form, unlike
      ' the other two builders.
      BoxPlotInput.SPL.EditInteractive = CInt(Parameters(39).ParagraphValues(0))
      BoxPlotInput.SPL.Formtype = FENBEFEN.Enums._FormType.ErrorBarFrm2
      BoxPlotInput.SPL.NumRows = 0
      For J = 1 To _sections2(0).ItemCount
         If (_sections2(0).Items(J).Kind = CategoryModels.CellKind.Blank) Then
            Continue For
         End If

         ' XYData is sized from section 0's GroupCount, so item J in every section must have that
         ' same group count to fit the rows written below.
         BoxPlotInput.SPL.NumGrp1s = _sections2(0).Items(J).GroupCount
         BoxPlotInput.SPL.NumGrp2s = _lastSectionIndex + 1
         BoxPlotInput.SPL.NumGroups = BoxPlotInput.SPL.NumGrp1s * BoxPlotInput.SPL.NumGrp2s
         ReDim BoxPlotInput.XYData(BoxPlotInput.SPL.NumGroups)
         BoxPlotInput.SPL.NumRows = 0
         ' Rows are written section by section. Example: 3 groups and 2 sections give rows 1 to 3
         ' for section 0 and rows 4 to 6 for section 1.
         For I = 0 To _lastSectionIndex
            For L = 1 To _sections2(I).Items(J).GroupCount
               BoxPlotInput.SPL.NumRows = BoxPlotInput.SPL.NumRows + 1
               BoxPlotInput.XYData(BoxPlotInput.SPL.NumRows) = XR
               With BoxPlotInput.XYData(BoxPlotInput.SPL.NumRows)
                  .Y = _sections2(I).Items(J).Groups(L).Stats.Mean
                  ' Group numbers follow the row order: with 3 groups, section 1 group 2 gets 2 +
                  ' 1 x 3 = 5. Grp2 records the section as a 1-based level.
                  .Group = L + I * _sections2(I).Items(J).GroupCount
                  .Grp1 = L
                  .Grp2 = I + 1
                  .F = 1.0#
                  .ErrX.N = 0.0#
                  .ErrY.N = 0.0#
                  .ErrY.UserUpperBound = _sections2(I).Items(J).Groups(L).Stats.UCL
                  .ErrY.UserLowerBound = _sections2(I).Items(J).Groups(L).Stats.LCL
               End With
            Next L
         Next I
         If (BoxPlotInput.SPL.NumRows > 0) Then
            ReDim BoxPlotInput.SPL.GroupName(BoxPlotInput.SPL.NumGroups)
            ReDim BoxPlotInput.SPL.Grp1Name(BoxPlotInput.SPL.NumGrp1s)
            ReDim BoxPlotInput.SPL.Grp2Name(BoxPlotInput.SPL.NumGrp2s)
            ' Combined groups are named only by number. The readable labels go in Grp1Name and
            ' Grp2Name.
            For L = 1 To BoxPlotInput.SPL.NumGroups
               BoxPlotInput.SPL.GroupName(L) = CStr(L)
            Next L
            For M = 1 To BoxPlotInput.SPL.NumGrp1s
               BoxPlotInput.SPL.Grp1Name(M) = _sections2(0).Items(J).Groups(M).Stats.Label
            Next M
            ' Each second-factor level is named from its section, and N - 1 converts back to the
            ' 0-based section index.
            For N = 1 To BoxPlotInput.SPL.NumGrp2s
               BoxPlotInput.SPL.Grp2Name(N) = FormatRowText(N - 1, 4)
            Next N
            BoxPlotInput.SPL.Labels.X = ResourceStrings.GetText(690126)
            BoxPlotInput.SPL.Labels.Y = ResourceStrings.GetText(808044)
            BoxPlotInput.SPL.Labels.XVar = BoxPlotInput.SPL.Labels.X
            BoxPlotInput.SPL.Labels.YVar = BoxPlotInput.SPL.Labels.Y
            BoxPlotInput.SPL.Labels.T = ResourceStrings.GetText(906685) + _sections2(0).Items(J).VariableName
            ' Cleared explicitly so a label left from an earlier single-section plot does not
            ' appear here.
            BoxPlotInput.SPL.Labels.C = ""
            BoxPlotInput.SPL.Labels.YErr = _options.ConfLevelStr + ResourceStrings.GetText(906544) + _options.ConfLevelStr + ResourceStrings.GetText(811582)
            BoxPlotInput.SPL.Labels.T2 = ResourceStrings.GetText(906738) + _sections2(0).SectionLabel + ResourceStrings.GetText(906749) + _options.ConfLevelStr + ResourceStrings.GetText(906770)
            BoxPlotInput.SPL.OutMsg = ResourceStrings.GetText(906785)
         End If
         ' Called once per item of section 0, after all sections' rows for that item are in place.
         ShowPlotDialog(1)
      Next J

      Return
   End Sub

   End Class
End Namespace
