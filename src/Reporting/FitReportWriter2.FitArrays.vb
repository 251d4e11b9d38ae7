' Prepares a fit description and renders its model formula as text. InitializeFitArrays sizes the
' arrays of d and its FPT record and fills the two function-symbol tables that BuildModelText
' later indexes by d.FPT.Inn(k), so it has to run first. BuildModelText walks the candidate
' variables 1 to InnLimit and skips any whose Inn entry is not positive. It gives each used
' variable a beta name and a term name, then assembles three strings: Mdl and Model with expanded
' term labels, and Mdl0 with symbolic ones. For ModelClass 2 the terms are split into a numerator
' and a denominator at InnNumerLimit.
Namespace Reporting

    Partial Friend NotInheritable Class FitReportWriter2

        ''' <summary>
        ''' d is passed ByRef so the assignments reach the caller's variable. Each array is
        ''' allocated fresh, so any earlier contents are discarded. The rest of the code indexes
        ''' from 1, and slot 0 of each array is allocated but not filled here.
        ''' </summary>
        Private Sub InitializeFitArrays(ByRef d As FitModels.CFitType)
            d.SectionList = New ReportTypes.SectionListType(1) {}
            d.FuncSym = New String(26) {}
            d.FuncSym0 = New String(26) {}
            ' These 100-slot arrays (0 to 99) bound InnLimit. BuildModelText reads Inn, Mult and
            ' Add at every k up to InnLimit, so an InnLimit above 99 would go out of range.
            d.FPT.Add = New Double(99) {}
            d.FPT.Inn = New Integer(99) {}
            d.FPT.Mult = New Double(99) {}
            d.FPT.LabTranXs = New String(99) {}
            d.FPT.LabXs = New String(99) {}
            d.FPT.PPlotIndx = New Integer(99) {}
            d.FPT.Rplotindx = New Integer(99) {}
            d.FPT.SV = New String(4) {}
            d.FPT.Xtrans = New Integer(99) {}
            d.FPT.Xtransnos = New Integer(99) {}
            d.FPT.Ytrans = New Integer(99) {}
            FitArrayHelper.ResetInputSpec(d.FPT.InSp)
            d.FPT.NumPlots = 0
            ' With NumPlots at 0, WmfName gets a single element at index 0.
            ReDim d.WmfName(d.FPT.NumPlots)
            d.FPT.rt1 = 52
            d.Dbl = 0
            d.PrecDbl = 1.192093E-07
            ' MaxBetas sizes the coefficient arrays to 0 to 99. BuildModelText writes BetaName and
            ' TermName at NumXs + 1, so at most 98 active variables fit.
            d.MaxBetas = 99
            ReDim d.BetaName(d.MaxBetas)
            ReDim d.TermName(d.MaxBetas)
            ReDim d.LowerBound(d.MaxBetas)
            ReDim d.FPT.Beta(d.MaxBetas)
            ReDim d.FBeta(d.MaxBetas)
            ReDim d.FPT.FixedBound(d.MaxBetas)
            ReDim d.UpperBound(d.MaxBetas)

            ' Slots 1 to 26 are filled. Any positive Inn value must therefore lie in 1 to 26,
            ' because BuildModelText uses it as an index into this table and into FuncSym0.
            d.FuncSym(1) = StringTable.GetString(924253)
            d.FuncSym(2) = StringTable.GetString(924268)
            d.FuncSym(3) = StringTable.GetString(924275)
            d.FuncSym(4) = StringTable.GetString(924294)
            d.FuncSym(5) = StringTable.GetString(924305)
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
            ' FuncSym0 is the parallel table feeding Mdl0 and TermName. Slots 9 to 18 read the
            ' same string ids as FuncSym, so those slots hold the same text in both tables, while
            ' the other slots differ.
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
        ''' Only ModelClass 0, 1 and 2 are handled. Any other value leaves NumXs, Model1, the names
        ''' and the model strings as they were.
        ''' </summary>
        Private Sub BuildModelText(ByRef d As FitModels.CFitType)
            Dim Model0 As String
            Dim k As Integer
            Dim v As String
            Dim s As String
            Dim Denom As String
            Dim DenomLabel As String
            Select Case d.FPT.ModelClass
                Case 0
                    ' NumXs counts the used variables, and Model1 maps each term position back to
                    ' its variable index. For example, Inn(1..4) = 0, 3, 0, 5 gives NumXs = 2,
                    ' Model1(1) = 2 and Model1(2) = 4.
                    d.NumXs = 0
                    ReDim d.FPT.Model1(99)
                    ' Id chooses between two naming schemes, both for this first coefficient and
                    ' for the per-term prefixes below.
                    If d.Id = 0 Then
                        d.BetaName(1) = StringTable.GetString(926075)
                    Else
                        d.BetaName(1) = StringTable.GetString(1241506)
                    End If
                    d.TermName(1) = ""
                    Model0 = d.BetaName(1)
                    d.FPT.Mdl0 = d.BetaName(1)
                    ' BetaName(1) belongs to the leading term and has an empty TermName. The k-th
                    ' used variable goes into slot NumXs + 1, so terms start at slot 2. The name
                    ' suffix is k itself rather than NumXs, so in the example above the names end
                    ' in 2 and 4.
                    For k = 1 To d.FPT.InnLimit
                        If d.FPT.Inn(k) > 0 Then
                            d.NumXs = d.NumXs + 1
                            d.FPT.Model1(d.NumXs) = k
                            ' v starts as a fixed base string. A multiplier other than 1 replaces
                            ' it with the multiplier followed by another string, and an offset
                            ' other than 0 is appended. v is wrapped in the enclosing pair only
                            ' when one of these changed it, so an unscaled variable gets no extra
                            ' wrapping.
                            v = StringTable.GetString(352848)
                            If d.FPT.Mult(k) <> 1 Then v = d.FPT.Mult(k) & StringTable.GetString(567834)
                            If d.FPT.Add(k) <> 0 Then v = v & StringTable.GetString(433444) & d.FPT.Add(k)
                            If v <> StringTable.GetString(352848) Then v = StringTable.GetString(37189) & v & StringTable.GetString(36888)
                            ' ResolveLabel combines this variable's FuncSym entry with the scaled
                            ' argument. The result is placed after the beta name and appended to
                            ' Model0. Mdl0 instead receives the beta name joined to the FuncSym0
                            ' symbol.
                            v = ValueFormatter.ResolveLabel(0, d.FuncSym(d.FPT.Inn(k)), StringTable.GetString(3922), v)
                            If d.Id = 0 Then
                                d.BetaName(d.NumXs + 1) = StringTable.GetString(2626) & k.ToString()
                            Else
                                d.BetaName(d.NumXs + 1) = StringTable.GetString(2586) & k.ToString()
                            End If
                            d.TermName(d.NumXs + 1) = d.FuncSym0(d.FPT.Inn(k))
                            v = d.BetaName(d.NumXs + 1) & StringTable.GetString(560969) & v & StringTable.GetString(36888)
                            Model0 = Model0 & StringTable.GetString(433444) & v
                            d.FPT.Mdl0 = d.FPT.Mdl0 & StringTable.GetString(433444) & d.BetaName(d.NumXs + 1) & StringTable.GetString(193246) & d.FuncSym0(d.FPT.Inn(k))
                        End If
                    Next
                    ' In this class Mdl and Model receive the same expanded text.
                    d.FPT.Mdl = Model0
                    d.FPT.Model = Model0
                ' Produces the same results as case 0; only the name of the temporary holding the
                ' scaled argument differs.
                Case 1
                    d.NumXs = 0
                    ReDim d.FPT.Model1(99)
                    If d.Id = 0 Then
                        d.BetaName(1) = StringTable.GetString(926075)
                    Else
                        d.BetaName(1) = StringTable.GetString(1241506)
                    End If
                    d.TermName(1) = ""
                    Model0 = d.BetaName(1)
                    d.FPT.Mdl0 = d.BetaName(1)
                    For k = 1 To d.FPT.InnLimit
                        If d.FPT.Inn(k) > 0 Then
                            d.NumXs = d.NumXs + 1
                            d.FPT.Model1(d.NumXs) = k
                            Dim t1 As String = StringTable.GetString(352848)
                            If d.FPT.Mult(k) <> 1 Then t1 = d.FPT.Mult(k) & StringTable.GetString(567834)
                            If d.FPT.Add(k) <> 0 Then t1 = t1 & StringTable.GetString(433444) & d.FPT.Add(k)
                            If t1 <> StringTable.GetString(352848) Then t1 = StringTable.GetString(37189) & t1 & StringTable.GetString(36888)
                            v = ValueFormatter.ResolveLabel(0, d.FuncSym(d.FPT.Inn(k)), StringTable.GetString(3922), t1)
                            If d.Id = 0 Then
                                d.BetaName(d.NumXs + 1) = StringTable.GetString(2626) & k.ToString()
                            Else
                                d.BetaName(d.NumXs + 1) = StringTable.GetString(2586) & k.ToString()
                            End If
                            d.TermName(d.NumXs + 1) = d.FuncSym0(d.FPT.Inn(k))

                            v = d.BetaName(d.NumXs + 1) & StringTable.GetString(560969) & v & StringTable.GetString(36888)
                            Model0 = Model0 & StringTable.GetString(433444) & v
                            d.FPT.Mdl0 = d.FPT.Mdl0 & StringTable.GetString(433444) & d.BetaName(d.NumXs + 1) & StringTable.GetString(193246) & d.FuncSym0(d.FPT.Inn(k))
                        End If
                    Next
                    d.FPT.Mdl = Model0
                    d.FPT.Model = Model0
                ' Runs the same per-variable steps as the cases above. Here both the beta name and
                ' the string the term is appended to depend on whether k is at most InnNumerLimit.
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
                    Model0 = d.BetaName(1)
                    ' Denom and DenomLabel start from the same fixed string, which lets the code
                    ' after the loop tell whether any denominator term was added. s is the
                    ' symbolic counterpart of Model0, built the way Mdl0 is built in the other
                    ' cases.
                    Denom = StringTable.GetString(28070)
                    s = Model0
                    DenomLabel = Denom

                    For k = 1 To d.FPT.InnLimit
                        If d.FPT.Inn(k) > 0 Then
                            d.NumXs = d.NumXs + 1
                            d.FPT.Model1(d.NumXs) = k
                            Dim u As String
                            u = StringTable.GetString(352848)
                            If d.FPT.Mult(k) <> 1 Then u = d.FPT.Mult(k) & StringTable.GetString(567834)
                            If d.FPT.Add(k) <> 0 Then u = u & StringTable.GetString(433444) & d.FPT.Add(k)
                            If u <> StringTable.GetString(352848) Then u = StringTable.GetString(37189) & u & StringTable.GetString(36888)
                            v = ValueFormatter.ResolveLabel(0, d.FuncSym(d.FPT.Inn(k)), StringTable.GetString(3922), u)
                            If k <= d.FPT.InnNumerLimit Then
                                If d.Id = 0 Then
                                    d.BetaName(d.NumXs + 1) = StringTable.GetString(2626) & k.ToString()
                                Else
                                    d.BetaName(d.NumXs + 1) = StringTable.GetString(2586) & k.ToString()
                                End If
                            Else
                                ' Denominator coefficients get their own prefix and are numbered
                                ' from 1 again. With InnNumerLimit = 3, variable k = 5 gets suffix
                                ' 2.
                                If d.Id = 0 Then
                                    d.BetaName(d.NumXs + 1) = StringTable.GetString(2606) & (k - d.FPT.InnNumerLimit).ToString()
                                Else
                                    d.BetaName(d.NumXs + 1) = StringTable.GetString(2549) & (k - d.FPT.InnNumerLimit).ToString()
                                End If
                            End If
                            d.TermName(d.NumXs + 1) = d.FuncSym0(d.FPT.Inn(k))
                            v = d.BetaName(d.NumXs + 1) & StringTable.GetString(560969) & v & StringTable.GetString(36888)
                            If k <= d.FPT.InnNumerLimit Then
                                Model0 = Model0 & StringTable.GetString(433444) & v
                                s = s & StringTable.GetString(433444) & d.BetaName(d.NumXs + 1) & StringTable.GetString(193246) & d.FuncSym0(d.FPT.Inn(k))
                            Else
                                Denom = Denom & StringTable.GetString(433444) & v
                                DenomLabel = DenomLabel & StringTable.GetString(433444) & d.BetaName(d.NumXs + 1) & StringTable.GetString(193246) & d.FuncSym0(d.FPT.Inn(k))
                            End If
                        End If
                    Next
                    ' There are three outcomes. With no denominator term, the plain numerator form
                    ' is used. When Model0 equals that same starting string, the result is a form
                    ' built only from the denominator. Otherwise the result is a quotient of the
                    ' two. In the quotient, Mdl joins numerator and denominator with one separator
                    ' string, while Model and Mdl0 use another.
                    If Denom = StringTable.GetString(28070) Then
                        d.FPT.Mdl = Model0
                        d.FPT.Model = Model0
                        d.FPT.Mdl0 = s
                    ElseIf Model0 = StringTable.GetString(28070) Then
                        d.FPT.Mdl = StringTable.GetString(935719) & Denom & StringTable.GetString(36888)
                        d.FPT.Mdl0 = StringTable.GetString(935726) & DenomLabel & StringTable.GetString(36888)
                        d.FPT.Model = StringTable.GetString(935726) & Denom & StringTable.GetString(36888)
                    Else
                        d.FPT.Mdl = StringTable.GetString(37189) & Model0 & StringTable.GetString(926095) & Denom & StringTable.GetString(36888)
                        d.FPT.Mdl0 = StringTable.GetString(37189) & s & StringTable.GetString(924485) & DenomLabel & StringTable.GetString(36888)
                        d.FPT.Model = StringTable.GetString(37189) & Model0 & StringTable.GetString(924485) & Denom & StringTable.GetString(36888)
                    End If
                    Denom = ""
                    Model0 = ""

            End Select
        End Sub

    End Class

End Namespace
