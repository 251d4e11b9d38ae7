' Sets up a fit description held in a CFitType and then turns its selected inputs into model text.
' InitializeFitState allocates the per-input tables and the beta tables, and fills the two
' 26-entry symbol tables from StringTable. BuildModelText reads those tables and writes into the
' beta arrays, so it needs InitializeFitState to have run first. BuildModelText walks Inn from 1
' to InnLimit. Each positive entry becomes one term: its input index goes into Model1, its beta
' and term names go into the next beta slot, and its text is appended to Mdl, Mdl0 and Model. Both
' methods change the caller's record through ByRef.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Namespace Reporting

    Partial Friend NotInheritable Class FitReportWriter

        ''' <summary>
        ''' Every array here is reallocated without Preserve, so calling this again throws away any
        ''' earlier sizes and contents, including the beta names and the plot names.
        ''' </summary>
        Private Sub InitializeFitState(ByRef d As FitModels.CFitType)
            ReDim d.SectionList(1)
            ReDim d.FuncSym(26)
            ReDim d.FuncSym0(26)
            ' The per-input arrays get 100 slots, 0 through 99. BuildModelText reads Inn, Mult and
            ' Add at each index up to InnLimit, so InnLimit must not exceed 99.
            ReDim d.FPT.Add(99)
            ReDim d.FPT.Inn(99)
            ReDim d.FPT.Mult(99)
            ReDim d.FPT.LabTranXs(99)
            ReDim d.FPT.LabXs(99)
            ReDim d.FPT.PPlotIndx(99)
            ReDim d.FPT.Rplotindx(99)
            ReDim d.FPT.SV(4)
            ReDim d.FPT.Xtrans(99)
            ReDim d.FPT.Xtransnos(99)
            ReDim d.FPT.Ytrans(99)
            FitArrayHelper.ResetInput(d.FPT.InSp)
            ' With NumPlots at zero, WmfName gets a single element, index 0.
            d.FPT.NumPlots = 0
            ReDim d.WmfName(d.FPT.NumPlots)
            d.FPT.rt1 = 52
            d.Dbl = 0
            d.PrecDbl = 1.192093E-07
            ' MaxBetas is used as an upper bound, not a length, so each beta array below gets 100
            ' slots, 0 through 99.
            d.MaxBetas = 99
            ' BetaName, TermName, the bounds and both beta arrays share the MaxBetas bound.
            ' BuildModelText writes to index NumXs + 1, so no more than 98 terms can be
            ' selected.
            ReDim d.BetaName(d.MaxBetas)
            ReDim d.TermName(d.MaxBetas)
            ReDim d.LowerBound(d.MaxBetas)
            ReDim d.FPT.Beta(d.MaxBetas)
            ReDim d.FBeta(d.MaxBetas)
            ReDim d.FPT.FixedBound(d.MaxBetas)
            ReDim d.UpperBound(d.MaxBetas)
            ' FuncSym and FuncSym0 are filled at indices 1 through 26, and index 0 is left unset.
            ' BuildModelText looks both tables up by the value stored in Inn, so only Inn values
            ' from 1 to 26 have an entry.
            d.FuncSym(1) = StringTable.GetString(924253)
            d.FuncSym(2) = StringTable.GetString(924268)
            d.FuncSym(3) = StringTable.GetString(924275)
            d.FuncSym(4) = StringTable.GetString(924294)
            d.FuncSym(5) = StringTable.GetString(924305)
            ' This is the same string id that BuildModelText passes as the third argument to
            ' ResolveLabel.
            d.FuncSym(6) = StringTable.GetString(3922)
            d.FuncSym(7) = StringTable.GetString(935542)
            d.FuncSym(8) = StringTable.GetString(935549)
            d.FuncSym(9) = StringTable.GetString(935556)
            d.FuncSym(10) = StringTable.GetString(935563)
            d.FuncSym(11) = StringTable.GetString(935570)
            d.FuncSym(12) = StringTable.GetString(935583)
            d.FuncSym(13) = StringTable.GetString(935598)
            d.FuncSym(14) = StringTable.GetString(935611)
            d.FuncSym(15) = StringTable.GetString(935624)
            d.FuncSym(16) = StringTable.GetString(935637)
            d.FuncSym(17) = StringTable.GetString(935652)
            d.FuncSym(18) = StringTable.GetString(935667)
            d.FuncSym(19) = StringTable.GetString(1241231)
            d.FuncSym(20) = StringTable.GetString(1241254)
            d.FuncSym(21) = StringTable.GetString(1241269)
            d.FuncSym(22) = StringTable.GetString(1241296)
            d.FuncSym(23) = StringTable.GetString(1241319)
            d.FuncSym(24) = StringTable.GetString(1241346)
            d.FuncSym(25) = StringTable.GetString(1241361)
            d.FuncSym(26) = StringTable.GetString(1241380)
            ' BuildModelText writes FuncSym0 text into TermName and Mdl0, while FuncSym text goes
            ' to ResolveLabel. Entries 9 through 18 use the same string ids in both tables.
            d.FuncSym0(1) = StringTable.GetString(740752)
            d.FuncSym0(2) = StringTable.GetString(740736)
            d.FuncSym0(3) = StringTable.GetString(740743)
            d.FuncSym0(4) = StringTable.GetString(740720)
            d.FuncSym0(5) = StringTable.GetString(740731)
            d.FuncSym0(6) = StringTable.GetString(341294)
            d.FuncSym0(7) = StringTable.GetString(740710)
            d.FuncSym0(8) = StringTable.GetString(740715)
            d.FuncSym0(9) = StringTable.GetString(935556)
            d.FuncSym0(10) = StringTable.GetString(935563)
            d.FuncSym0(11) = StringTable.GetString(935570)
            d.FuncSym0(12) = StringTable.GetString(935583)
            d.FuncSym0(13) = StringTable.GetString(935598)
            d.FuncSym0(14) = StringTable.GetString(935611)
            d.FuncSym0(15) = StringTable.GetString(935624)
            d.FuncSym0(16) = StringTable.GetString(935637)
            d.FuncSym0(17) = StringTable.GetString(935652)
            d.FuncSym0(18) = StringTable.GetString(935667)
            d.FuncSym0(19) = StringTable.GetString(1241399)
            d.FuncSym0(20) = StringTable.GetString(1241416)
            d.FuncSym0(21) = StringTable.GetString(1241431)
            d.FuncSym0(22) = StringTable.GetString(740816)
            d.FuncSym0(23) = StringTable.GetString(1241448)
            d.FuncSym0(24) = StringTable.GetString(1241463)
            d.FuncSym0(25) = StringTable.GetString(1241476)
            d.FuncSym0(26) = StringTable.GetString(1241491)
        End Sub

        ''' <summary>
        ''' ModelClass chooses the layout. Any value other than 0, 1 or 2 matches no case and leaves
        ''' every field as it was. Slot 1 of BetaName always holds the leading beta with an empty
        ''' TermName, so the k-th selected term lands in slot k + 1.
        ''' </summary>
        Private Sub BuildModelText(ByRef d As FitModels.CFitType)

            'Local variables
            Dim XfrmT, XfrmN As String
            Dim Modl As String
            Dim DpTm As String
            Dim XfrmTn As String
            Dim j, II As Integer
            Dim FMN As String
            Select Case d.FPT.ModelClass

                ' Adds each selected term to one running sum. Modl collects the resolved label
                ' text and Mdl0 collects the FuncSym0 text, and both start from the leading beta
                ' name.
                Case 0

                    d.NumXs = 0
                    ' ReDim clears Model1, so entries from an earlier build do not linger past the
                    ' new NumXs.
                    ReDim d.FPT.Model1(99)
                    ' In all three cases, Id chooses between two string sets for every beta name.
                    If d.Id = 0 Then
                        d.BetaName(1) = StringTable.GetString(926075)
                    Else
                        d.BetaName(1) = StringTable.GetString(1241506)
                    End If
                    d.TermName(1) = ""
                    Modl = d.BetaName(1)
                    d.FPT.Mdl0 = d.BetaName(1)

                    For II = 1 To d.FPT.InnLimit

                        If d.FPT.Inn(II) > 0 Then

                            d.NumXs = d.NumXs + 1
                            ' Model1 maps term position to input index. For example, if only
                            ' Inn(2) and Inn(5) are positive, Model1(1) = 2 and Model1(2) = 5.
                            d.FPT.Model1(d.NumXs) = II

                            ' FMN starts as a base string. A Mult other than 1 replaces it with
                            ' the Mult value plus a suffix, and a nonzero Add is then appended
                            ' after a joining string. With Mult = 2 and Add = 3 both steps run.
                            ' With Mult = 1 and Add = 0 neither runs, FMN keeps the base string,
                            ' and the wrapping step below is skipped.
                            FMN = StringTable.GetString(352848)
                            If d.FPT.Mult(II) <> 1 Then
                                ' With Option Strict Off, & turns the numeric Mult into text using
                                ' the current culture.
                                FMN = d.FPT.Mult(II) & StringTable.GetString(567834)
                            End If
                            If d.FPT.Add(II) <> 0 Then
                                FMN = FMN & StringTable.GetString(433444) & d.FPT.Add(II)
                            End If
                            If FMN <> StringTable.GetString(352848) Then
                                FMN = StringTable.GetString(37189) & FMN & StringTable.GetString(36888)
                            End If
                            XfrmT = ValueFormatter.ResolveLabel(0, d.FuncSym(d.FPT.Inn(II)), StringTable.GetString(3922), FMN)
                            If d.Id = 0 Then
                                ' The suffix is the input index II, not the term count. In the
                                ' example above, the second term is named with 5 and stored in
                                ' BetaName(3).
                                d.BetaName(d.NumXs + 1) = StringTable.GetString(2626) & II.ToString
                            Else
                                d.BetaName(d.NumXs + 1) = StringTable.GetString(2586) & II.ToString
                            End If
                            d.TermName(d.NumXs + 1) = d.FuncSym0(d.FPT.Inn(II))
                            XfrmT = d.BetaName(d.NumXs + 1) & StringTable.GetString(560969) & XfrmT & StringTable.GetString(36888)
                            Modl = Modl & StringTable.GetString(433444) & XfrmT
                            ' Mdl0 takes the FuncSym0 form instead of the resolved label, so Mdl0
                            ' and Mdl list the same betas in the same order.
                            d.FPT.Mdl0 = d.FPT.Mdl0 & StringTable.GetString(433444) & d.BetaName(d.NumXs + 1) & StringTable.GetString(193246) & d.FuncSym0(d.FPT.Inn(II))
                        End If
                    Next

                    d.FPT.Mdl = Modl

                    ' In this case Model and Mdl hold the same text; only case 2 makes them
                    ' differ.
                    d.FPT.Model = d.FPT.Mdl

                ' Case 1 runs the same steps as case 0, with j as the loop variable, and fills the
                ' same fields.
                Case 1

                    d.NumXs = 0
                    ReDim d.FPT.Model1(99)

                    If d.Id = 0 Then
                        d.BetaName(1) = StringTable.GetString(926075)
                    Else
                        d.BetaName(1) = StringTable.GetString(1241506)
                    End If

                    d.TermName(1) = ""
                    Modl = d.BetaName(1)
                    d.FPT.Mdl0 = d.BetaName(1)

                    For j = 1 To d.FPT.InnLimit
                        If d.FPT.Inn(j) > 0 Then
                            d.NumXs = d.NumXs + 1

                            d.FPT.Model1(d.NumXs) = j
                            FMN = StringTable.GetString(352848)
                            If d.FPT.Mult(j) <> 1 Then
                                FMN = d.FPT.Mult(j) & StringTable.GetString(567834)
                            End If
                            If d.FPT.Add(j) <> 0 Then
                                FMN = FMN & StringTable.GetString(433444) & d.FPT.Add(j)
                            End If
                            If FMN <> StringTable.GetString(352848) Then
                                FMN = StringTable.GetString(37189) & FMN & StringTable.GetString(36888)
                            End If

                            XfrmN = ValueFormatter.ResolveLabel(0, d.FuncSym(d.FPT.Inn(j)), StringTable.GetString(3922), FMN)
                            If d.Id = 0 Then
                                d.BetaName(d.NumXs + 1) = StringTable.GetString(2626) & j.ToString
                            Else
                                d.BetaName(d.NumXs + 1) = StringTable.GetString(2586) & j.ToString
                            End If

                            d.TermName(d.NumXs + 1) = d.FuncSym0(d.FPT.Inn(j))
                            XfrmN = d.BetaName(d.NumXs + 1) & StringTable.GetString(560969) & XfrmN & StringTable.GetString(36888)

                            Modl = Modl & StringTable.GetString(433444) & XfrmN
                            d.FPT.Mdl0 = d.FPT.Mdl0 & StringTable.GetString(433444) & d.BetaName(d.NumXs + 1) & StringTable.GetString(193246) & d.FuncSym0(d.FPT.Inn(j))
                        End If
                    Next

                    d.FPT.Mdl = Modl

                    d.FPT.Model = d.FPT.Mdl

                ' Splits the selected terms into two groups at InnNumerLimit. Inputs with an index
                ' up to that limit extend Modl and DpTm. Later inputs extend XfrmN and XfrmT,
                ' which start from a shared seed string rather than from a beta name.
                Case 2

                    d.NumXs = 0
                    ReDim d.FPT.Model1(99)
                    d.BetaName(1) = StringTable.GetString(926075)
                    If d.Id = 0 Then
                        d.BetaName(1) = StringTable.GetString(926075)
                    Else
                        d.BetaName(1) = StringTable.GetString(1241506)
                    End If
                    d.TermName(1) = ""
                    Modl = d.BetaName(1)
                    XfrmN = StringTable.GetString(28070)
                    ' DpTm does the job Mdl0 does in the other cases, and it is copied into Mdl0
                    ' only when the groups are combined below.
                    DpTm = Modl
                    XfrmT = XfrmN
                    For j = 1 To d.FPT.InnLimit
                        If d.FPT.Inn(j) > 0 Then
                            d.NumXs = d.NumXs + 1
                            d.FPT.Model1(d.NumXs) = j
                            FMN = StringTable.GetString(352848)
                            If d.FPT.Mult(j) <> 1 Then
                                FMN = d.FPT.Mult(j) & StringTable.GetString(567834)
                            End If
                            If d.FPT.Add(j) <> 0 Then
                                FMN = FMN & StringTable.GetString(433444) & d.FPT.Add(j)
                            End If
                            If FMN <> StringTable.GetString(352848) Then
                                FMN = StringTable.GetString(37189) & FMN & StringTable.GetString(36888)
                            End If
                            XfrmTn = ValueFormatter.ResolveLabel(0, d.FuncSym(d.FPT.Inn(j)), StringTable.GetString(3922), FMN)
                            If j <= d.FPT.InnNumerLimit Then
                                If d.Id = 0 Then
                                    d.BetaName(d.NumXs + 1) = StringTable.GetString(2626) & j.ToString
                                Else
                                    d.BetaName(d.NumXs + 1) = StringTable.GetString(2586) & j.ToString
                                End If
                            Else
                                If d.Id = 0 Then
                                    ' Second-group names restart their numbering. With
                                    ' InnNumerLimit = 3 and j = 5 the suffix is 2, but the slot is
                                    ' still NumXs + 1, so both groups share one run of beta slots.
                                    d.BetaName(d.NumXs + 1) = StringTable.GetString(2606) & (j - d.FPT.InnNumerLimit).ToString
                                Else
                                    d.BetaName(d.NumXs + 1) = StringTable.GetString(2549) & (j - d.FPT.InnNumerLimit).ToString
                                End If
                            End If
                            d.TermName(d.NumXs + 1) = d.FuncSym0(d.FPT.Inn(j))
                            ' Each term's text is built once here and then routed to one group by
                            ' the same InnNumerLimit test.
                            XfrmTn = d.BetaName(d.NumXs + 1) & StringTable.GetString(560969) & XfrmTn & StringTable.GetString(36888)
                            If j <= d.FPT.InnNumerLimit Then
                                Modl = Modl & StringTable.GetString(433444) & XfrmTn
                                DpTm = DpTm & StringTable.GetString(433444) & d.BetaName(d.NumXs + 1) _
                                     & StringTable.GetString(193246) & d.FuncSym0(d.FPT.Inn(j))
                            Else
                                XfrmN = XfrmN & StringTable.GetString(433444) & XfrmTn
                                XfrmT = XfrmT & StringTable.GetString(433444) & d.BetaName(d.NumXs + 1) _
                                     & StringTable.GetString(193246) & d.FuncSym0(d.FPT.Inn(j))
                            End If
                        End If
                    Next

                    ' If XfrmN still equals its seed, no input past InnNumerLimit was selected.
                    ' The result is then the first group alone, just as in case 0.
                    If XfrmN = StringTable.GetString(28070) Then
                        d.FPT.Mdl = Modl
                        d.FPT.Model = Modl
                        d.FPT.Mdl0 = DpTm
                    Else
                        ' Otherwise Modl is compared with the same seed string. When it matches,
                        ' only the second group's text is wrapped, and Mdl uses a different
                        ' opening string from the one Mdl0 and Model share.
                        If Modl = StringTable.GetString(28070) Then
                            d.FPT.Mdl = StringTable.GetString(935719) & XfrmN & StringTable.GetString(36888)
                            d.FPT.Mdl0 = StringTable.GetString(935726) & XfrmT & StringTable.GetString(36888)
                            d.FPT.Model = StringTable.GetString(935726) & XfrmN & StringTable.GetString(36888)

                        Else
                            ' With both groups present, each field places the first group and the
                            ' second group inside one pair of wrapping strings. Mdl puts its own
                            ' joining string between the groups, while Mdl0 and Model share a
                            ' different one; Mdl0 is built from DpTm and XfrmT rather than from
                            ' the label text.
                            d.FPT.Mdl = StringTable.GetString(37189) & Modl & StringTable.GetString(926095) & XfrmN & StringTable.GetString(36888)
                            d.FPT.Mdl0 = StringTable.GetString(37189) & DpTm & StringTable.GetString(924485) & XfrmT & StringTable.GetString(36888)
                            d.FPT.Model = StringTable.GetString(37189) & Modl & StringTable.GetString(924485) & XfrmN & StringTable.GetString(36888)
                        End If
                    End If
                    XfrmN = ""
                    Modl = ""
            End Select

        End Sub

    End Class

End Namespace
