' Loads the accepted observations for a regression fit and builds the text labels that describe
' its parameters and model. PrepareObservations reads each allowed row, transforms up to five
' value slots, keeps complete rows packed from index 1, and records a per-slot range.
' BuildParameterLabels turns the sign pattern of each parameter into term text and assembles the
' model strings stored on PlotParms. Both methods work through shared class state: ActiveFlags
' selects which slots take part, and PlotParms carries the counts in and the results out.
Namespace Reporting
Partial Friend NotInheritable Class RegressionEngine
    ''' <summary>
    ''' Row buffer that CellWriter.ReadRecord fills; it is indexed by the column numbers held in
    ''' ActiveFlags.
    ''' </summary>
    Private RawCells As Object()

    Private Sub PrepareObservations()

        ReDim Values(5)
        ReDim RawValues(5)

        ' Per-observation arrays are sized to the full row count before filtering and are indexed
        ' from 1; rows that are rejected leave unused slots at the end.
        ReDim FinalValues(PlotParms.NumObs)
        ReDim Weights(PlotParms.NumObs)
        ReDim Responses(PlotParms.NumObs)
        ReDim StatusFlags(PlotParms.NumObs)
        ReDim ObsOrder(PlotParms.NumObs)

        If ActiveFlags(1) > 0 Then ReDim OpenX(PlotParms.NumObs)
        ReDim Lower(PlotParms.NumObs)
        If ActiveFlags(2) > 0 Then ReDim Cov2(PlotParms.NumObs)
        ReDim YWeights(PlotParms.NumObs)
        If ActiveFlags(3) > 0 Then ReDim GammaB(PlotParms.NumObs)
        ReDim Gamma(PlotParms.NumObs)
        If ActiveFlags(4) > 0 Then ReDim Theta(PlotParms.NumObs)
        ReDim Delta2(PlotParms.NumObs)

        ' The range starts inverted so that the first accepted value replaces both bounds.
        ReDim MaxValues(5)
        ReDim MinValues(5)
        For LoopIndex = 1 To 5
            MaxValues(LoopIndex) = -1.7E+308
            MinValues(LoopIndex) = 1.7E+308
        Next LoopIndex

        AcceptedCount = 0
        For ObsIndex = 1 To PlotParms.NumObs
            If (ObsIndex Mod 50 = 0) Then ProgressReporter.DoEvents()
            'CHECK FOR MISSING VALUE
            If FilterEngine.IsRowAllowed(ObsIndex) Then
                Call CellWriter.ReadRecord(ObsIndex, ObsCount, ValueTypes, RawCells, ValidationCode)
                ZeroFlag = 0
                MissingFlag = 0
                For LoopIndex = 1 To 5
                    If ActiveFlags(LoopIndex) > 0 Then
                        RawValues(LoopIndex) = CDbl(RawCells(ActiveFlags(LoopIndex)))
                        Values(LoopIndex) = CurveFitRoutines.TransformValue(PlotParms.Xtransnos(LoopIndex), RawValues(LoopIndex))
                        ' Slot 5 is the response. A missing response only marks the row through
                        ' ZeroFlag and StatusFlags, while a missing value in slots 1 to 4 rejects
                        ' the whole row.
                        If LoopIndex = 5 Then
                            If Values(LoopIndex) = -1.7E+308 Then ZeroFlag = -1
                        Else
                            If Values(LoopIndex) = -1.7E+308 Then MissingFlag = -1
                        End If
                    End If
                Next LoopIndex
                ' Accepted rows are packed one after another, so ObsOrder maps the packed position
                ' back to the source row. For example, if rows 1 and 3 are accepted, ObsOrder(2) =
                ' 3.
                If MissingFlag = 0 Then
                    AcceptedCount = AcceptedCount + 1
                    ObsOrder(AcceptedCount) = ObsIndex
                    Responses(AcceptedCount) = Values(5)
                    ' StatusFlags is not reset here, so it stays at its ReDim default of zero
                    ' unless the response was missing.
                    If ZeroFlag <> 0 Then StatusFlags(AcceptedCount) = -1
                    FinalValues(AcceptedCount) = RawValues(5)
                    ' Each covariate keeps two copies: its transformed value and its raw value
                    ' before the transform.
                    If ActiveFlags(1) > 0 Then
                        OpenX(AcceptedCount) = Values(1)
                        Lower(AcceptedCount) = RawValues(1)
                    End If
                    If ActiveFlags(2) > 0 Then
                        Cov2(AcceptedCount) = Values(2)
                        YWeights(AcceptedCount) = RawValues(2)
                    End If
                    If ActiveFlags(3) > 0 Then
                        GammaB(AcceptedCount) = Values(3)
                        Gamma(AcceptedCount) = RawValues(3)
                    End If
                    If ActiveFlags(4) > 0 Then
                        Theta(AcceptedCount) = Values(4)
                        Delta2(AcceptedCount) = RawValues(4)
                    End If
                    ' The range includes the sentinel value when the response is missing, because
                    ' that row is still accepted.
                    For LoopIndex = 1 To 5
                        If ActiveFlags(LoopIndex) > 0 Then
                            If Values(LoopIndex) < MinValues(LoopIndex) Then MinValues(LoopIndex) = Values(LoopIndex)
                            If Values(LoopIndex) > MaxValues(LoopIndex) Then MaxValues(LoopIndex) = Values(LoopIndex)
                        End If
                    Next LoopIndex
                End If
            End If
        Next ObsIndex

        ProgressReporter.DoEvents()

        ' A slot whose accepted values are all equal cannot be fitted, and it triggers an error
        ' that names the slot letter. Chr(84 + 1) is "U", so slot 1 gives U and slot 5 gives Y.
        ' With no accepted rows the bounds remain inverted and unequal, so that case falls through
        ' to the count check below.
        For LoopIndex = 1 To 5
            If ActiveFlags(LoopIndex) > 0 Then
                If MaxValues(LoopIndex) = MinValues(LoopIndex) Then
                    ErrorMessage = StringTable.GetString(924438) + Chr(84 + LoopIndex) + StringTable.GetString(812798)
                    Exit Sub
                End If
            End If
        Next LoopIndex

        ' Both early exits set ErrorMessage and leave PlotParms.NumObs at the original row count.
        If AcceptedCount < PlotParms.NumParms Then
            ErrorMessage = Messages(51)
            Exit Sub
        End If

        ' From this point on, NumObs counts only the packed, accepted observations.
        PlotParms.NumObs = AcceptedCount
    End Sub

    Private Sub BuildParameterLabels()
        TitleLineA = StringTable.GetString(924447)
        ModelTitleUpper = StringTable.GetString(28070)

        TitleLineB = StringTable.GetString(924452)
        MdlHeader = StringTable.GetString(28070)

        ' Every parameter gets wide default bounds of ±1E+119, a status of 1, and a name built
        ' from its zero-based index.
        For LoopIndex = 1 To PlotParms.NumParms
            MaxBound(LoopIndex) = -1.0E+119
            UpperBound(LoopIndex) = 1.0E+119
            ParmStatus(LoopIndex) = 1.0R
            ParmNames(LoopIndex) = StringTable.GetString(2606) + CStr(LoopIndex - 1)
            ' The first parameter gets fixed term text and adds nothing to the title strings.
            If LoopIndex = 1 Then
                TermsA(LoopIndex) = StringTable.GetString(387269)
            Else
                NegTermText = ""
                PosTermText = ""
                HasNegativeTerms = 0
                HasPositiveTerms = 0
                For RowLoop = 1 To 4
                    ' Column LoopIndex - 1 of SignPattern gives, for each of the four covariates,
                    ' a signed exponent. Negative values add a lowercase letter (Chr(116 + 1) is
                    ' "u") and positive values add an uppercase one. A magnitude from 2 to 4 is
                    ' appended as a digit, and zero adds nothing.
                    Sign = SignPattern(RowLoop, LoopIndex - 1)
                    Select Case Sign
                        Case -1
                            ' Terms are appended to whatever TermsA(LoopIndex) already holds. For
                            ' example, signs (1, -2, 0, 0) produce "Uv2".
                            TermsA(LoopIndex) = TermsA(LoopIndex) + Chr(116 + RowLoop)
                            HasNegativeTerms = 1
                            If Len(NegTermText) = 0 Then
                                NegTermText = NegTermText + Chr(84 + RowLoop)
                            Else
                                NegTermText = NegTermText + StringTable.GetString(193246) + Chr(84 + RowLoop)
                            End If
                        Case -2, -3, -4
                            TermsA(LoopIndex) = TermsA(LoopIndex) + Chr(116 + RowLoop) + CStr(Math.Abs(Sign))
                            HasNegativeTerms = 1
                            If Len(NegTermText) = 0 Then
                                NegTermText = NegTermText + Chr(84 + RowLoop) + StringTable.GetString(432388) + CStr(Math.Abs(Sign))
                            Else
                                NegTermText = NegTermText + StringTable.GetString(193246) + Chr(84 + RowLoop) + StringTable.GetString(432388) + CStr(Math.Abs(Sign))
                            End If
                        Case 1
                            TermsA(LoopIndex) = TermsA(LoopIndex) + Chr(84 + RowLoop)
                            HasPositiveTerms = 1
                            If Len(PosTermText) = 0 Then
                                PosTermText = PosTermText + Chr(84 + RowLoop)
                            Else
                                PosTermText = PosTermText + StringTable.GetString(193246) + Chr(84 + RowLoop)
                            End If
                        Case 2, 3, 4
                            HasPositiveTerms = 1
                            TermsA(LoopIndex) = TermsA(LoopIndex) + Chr(84 + RowLoop) + CStr(Sign)
                            If Len(PosTermText) = 0 Then
                                PosTermText = PosTermText + Chr(84 + RowLoop) + StringTable.GetString(432388) + CStr(Math.Abs(Sign))
                            Else
                                PosTermText = PosTermText + StringTable.GetString(193246) + Chr(84 + RowLoop) + StringTable.GetString(432388) + CStr(Math.Abs(Sign))
                            End If
                    End Select
                Next RowLoop
                ' A parameter that has both negative and positive terms is added to both sets of
                ' titles.
                If HasNegativeTerms = 1 Then
                    ModelTitleUpper = ModelTitleUpper + StringTable.GetString(433444) + ParmNames(LoopIndex) + StringTable.GetString(193246) + TermsA(LoopIndex)
                    MdlHeader = MdlHeader + StringTable.GetString(924461) + ParmNames(LoopIndex) + StringTable.GetString(924466) + NegTermText
                End If
                If HasPositiveTerms = 1 Then
                    TitleLineA = TitleLineA + StringTable.GetString(433444) + ParmNames(LoopIndex) + StringTable.GetString(193246) + TermsA(LoopIndex)
                    TitleLineB = TitleLineB + StringTable.GetString(924461) + ParmNames(LoopIndex) + StringTable.GetString(924466) + PosTermText
                End If
            End If
        Next LoopIndex

        PlotParms.Model = ""
        ' The model string lists the active covariate letters joined by a separator. For example,
        ' if slots 1 and 3 are active, it becomes "U", then the separator, then "W".
        For LoopIndex = 1 To 4
            If ActiveFlags(LoopIndex) > 0 Then
                If Len(PlotParms.Model) > 0 Then
                    PlotParms.Model = PlotParms.Model + StringTable.GetString(37148) + Chr(84 + LoopIndex)
                Else
                    PlotParms.Model = PlotParms.Model + Chr(84 + LoopIndex)
                End If
            End If
        Next LoopIndex
        ' Uppercasing runs after the loop, so lowercase negative-term letters also come out
        ' uppercase in this title.
        ModelTitleUpper = UCase(ModelTitleUpper)

        ModelPrefix = StringTable.GetString(924471) + PlotParms.Model + StringTable.GetString(36888)
        ModelSuffix = StringTable.GetString(924478) + PlotParms.Model + StringTable.GetString(36888)
        ' The model string is wrapped in two prefixed forms and then replaced by their
        ' combination.
        PlotParms.Model = ModelPrefix + StringTable.GetString(352894) + ModelSuffix

        ' Mdl combines the positive-term header and the negative-term header.
        PlotParms.Mdl = StringTable.GetString(37189) + TitleLineB + StringTable.GetString(924485) + MdlHeader + StringTable.GetString(36888)

    End Sub

End Class
End Namespace
