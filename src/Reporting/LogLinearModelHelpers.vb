' Builds, fits and reports a baseline-category logistic model (one linear score per group,
' reference group fixed at 0) from a text model formula. ExpandModelString puts the formula into a
' standard form: a separator-joined list of terms, grouped by order, with permuted duplicates
' removed. BuildTerms turns that list into terms, design columns (model.df) and subterm links.
' TallyObservations fills each observation's design row Xd and the group totals. FitModel then
' runs Newton-Raphson over those rows, using the packed-matrix routines and
' ComputeSoftmaxProbabilities, and optionally stores betas, the covariance matrix, predictions and
' residual statistics that the label, cutoff and min/max routines read afterwards.
Namespace Reporting
Module LogLinearModelHelpers
    ''' <summary>
    ''' Gives every term slot, index 0 included, fresh TestInfo arrays of upper bound 2 (three
    ''' elements each). Any values a previous model left there are discarded.
    ''' </summary>
    Public Sub AllocateTermTestInfo(ByRef numTerms As Integer, ByRef terms() As CategoryModels.MLTermType)
        'CLEAR OUT (BASE-1) USED BY SOME FORMULAS TO TEST THAT A 
        'TERM IS COMPLETELY TESTABLE

        Dim termIndex As Integer
        ' Runs from 0 to numTerms inclusive, so the caller must pass an array already dimensioned
        ' to at least numTerms. BuildTerms calls this right after ReDim
        ' model.Terms(model.NumTerms).
        For termIndex = 0 To numTerms
            ' ReDim (without Preserve) on a field of an array element changes the element in place
            ' and zero-fills its array.
            ReDim terms(termIndex).TestInfo.BaseId(2)
            ReDim terms(termIndex).TestInfo.C_Type(2)
            ReDim terms(termIndex).TestInfo.NumLevels(2)
            ReDim terms(termIndex).TestInfo.VarId(2)
        Next termIndex

    End Sub

    ''' <summary>
    ''' Filters one term's variable list in place, using only indexes 1..numVars and 1..numFixed.
    ''' Survivors are written back into vars from index 1 in their original order, and numVars is
    ''' reduced to the number kept. Entries of vars past the new count are left as they were, so
    ''' callers must read only up to numVars.
    ''' </summary>
    Public Sub RemoveDuplicateTerms(ByRef numVars As Integer, ByRef vars() As String, ByRef numFixed As Integer, ByRef fixedVars() As String)
        'ORDER IS GREATER THAN 1 AND VARIABLES HAVE BEEN LISTED ONCE
        'OTHER THAN THOSE THAT ARE FIXED.  REMOVE REPEATS AMONG VARIABLES
        'THAT ARE NOT FIXED

        Dim kept() As String = New String((numVars)) {}
        Dim fixedIndex As Integer
        Dim varIndex As Integer
        Dim isFixed As Integer
        Dim numKept As Integer

        ' kept(0) is never written and stays Nothing, so Contains never matches at that slot for a
        ' non-Nothing name. numKept can never exceed numVars, because each input name adds at most
        ' one entry.
        numKept = 0
        ' A variable counts as fixed when it equals any entry of fixedVars exactly
        ' (case-sensitive). ExpandModelString upper-cases both lists before calling, so the match
        ' works.
        For varIndex = 1 To numVars
            isFixed = 0
            For fixedIndex = 1 To numFixed
                If fixedVars(fixedIndex) = vars(varIndex) Then
                    isFixed = 1
                    Exit For
                End If
            Next fixedIndex
            If isFixed = 0 Then
                numKept = numKept + 1
                kept(numKept) = vars(varIndex)
            ElseIf Not kept.Contains(vars(varIndex)) Then
                numKept = numKept + 1
                kept(numKept) = vars(varIndex)
            End If
        Next varIndex

        ' Copying back only touches slots 1..numKept. No slot beyond the original numVars is ever
        ' written, so the caller's array needs no resizing.
        For varIndex = 1 To numKept
            vars(varIndex) = kept(varIndex)
        Next varIndex
        numVars = numKept

    End Sub

    ''' <summary>
    ''' Keeps a running minimum, maximum and range across repeated calls on the same MinMaxType.
    ''' Example: calls with 3, then 7, then -2 leave Min -2, Max 7 and Range 9.
    ''' </summary>
    Public Sub UpdateMinMax(ByRef value As Double, ByRef minMax As CategoryModels.MinMaxType)
        'CHECK IF STORED VALUE GREATER OR SMALLER THAN INPUT SUMMARY DATA
        If Math.Abs(value) = Math.Abs(-1.7E+308) Then Return

        ' Init = 0 marks a MinMaxType that has not yet seen a value. The first accepted value sets
        ' both bounds, so a single value gives Range 0.
        If minMax.Init = 0 Then
            'STORE FIRST VALUE
            minMax.Init = 1
            minMax.Max = value
            minMax.Min = value
            ' The value check above skips values whose magnitude equals 1.7E+308, with either
            ' sign, before Init is touched. Those values neither initialise nor widen the bounds.
            minMax.Range = 0
        Else
            'OTHERWISE RESET MINMAX
            If minMax.Max < value Then
                'RESET MAXIMUM
                minMax.Max = value
                ' Range is recomputed whenever a bound moves, so it always equals Max - Min after
                ' the call.
                minMax.Range = minMax.Max - minMax.Min
            End If
            If minMax.Min > value Then
                'RESET MINIMUM
                minMax.Min = value
                ' This is a separate If rather than ElseIf, but once the pair is initialised a
                ' single value cannot both exceed Max and fall below Min, so at most one branch
                ' changes anything.
                minMax.Range = minMax.Max - minMax.Min
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns 1 when the term at termIndex is active and, if checkHierarchy is nonzero, no other
    ''' active term lists it among its SubTerms. Otherwise returns 0. Example: with terms A, B and
    ''' A*B all active, A returns 0 because A*B contains it, while A*B returns 1.
    ''' </summary>
    Public Function IsTermSplittable(ByRef termIndex As Integer, ByRef checkHierarchy As Integer, ByRef model As CategoryModels.MdlModelType, ByRef active() As Integer) As Integer
        'CHECK IF A FUNCTION OF SUBTERM BETA'S

        Dim otherTerm As Integer
        Dim subIndex As Integer
        Dim result As Integer

        ' Activity is read from the caller's active() array, indexed like model.Terms, rather than
        ' from Terms(..).Active. This lets a stepwise caller test a trial set of active terms.
        If active(termIndex) = 1 Then
            If checkHierarchy = 0 Then
                result = 1
            Else
                result = 1
                ' Scans every other active term's SubTerms list, which BuildTerms fills only for
                ' terms of two or more variables.
                For otherTerm = 1 To model.NumTerms
                    If active(otherTerm) = 1 And otherTerm <> termIndex Then
                        With model.Terms(otherTerm)
                            If .NumSubTerms > 0 Then
                                For subIndex = 1 To .NumSubTerms
                                    ' Exit For below leaves only the inner subterm loop. The check
                                    ' on result after the With block is what stops the outer scan.
                                    If .SubTerms(subIndex) = termIndex Then
                                        'EXIT SINCE TERM IS A SUBTERM OF AN ACTIVE TERM
                                        result = 0
                                        Exit For
                                    End If
                                Next subIndex
                            End If
                        End With
                        If result = 0 Then Exit For
                    End If
                Next otherTerm
            End If
        Else
            result = 0
        End If

        ' The result is assigned through the function name, so it is always 0 or 1.
        IsTermSplittable = result
    End Function

    ''' <summary>
    ''' Lists the model.df indexes of every df of each active term, in term order. They go into
    ''' dfIndex(1..numDf), and numDf receives the count.
    ''' </summary>
    Public Sub CollectDfVariables(ByRef model As CategoryModels.MdlModelType, ByRef dfIndex() As Integer, ByRef active() As Integer, ByRef numDf As Integer)
        'GET INDEXES ASSOCIATED WITH ACTIVE TERMS

        ReDim dfIndex(model.NumXs)
        Dim termIndex As Integer
        Dim dfNo As Integer
        Dim count As Integer

        count = 0
        ' dfIndex is resized to model.NumXs, the total df count built by BuildTerms. That is
        ' enough even when every term is active, because each df belongs to exactly one term.
        For termIndex = 1 To model.NumTerms
            If active(termIndex) = 1 Then
                For dfNo = 1 To model.Terms(termIndex).NumDF
                    count = count + 1
                    ' Terms(..).df holds global column numbers. Example: if term 1 (intercept) has
                    ' df {1}, term 2 has {2,3} and only terms 1 and 2 are active, dfIndex becomes
                    ' 1,2,3 and numDf is 3.
                    dfIndex(count) = model.Terms(termIndex).df(dfNo)
                Next dfNo
            End If
        Next termIndex
        ' Index 0 of dfIndex is never written.
        numDf = count

    End Sub

    ''' <summary>
    ''' Rebuilds model.Terms and model.df from model.OutModel, which ExpandModelString must have
    ''' produced first. Terms are split by the between-term separator and their variables by the
    ''' within-term separator, and each variable name is matched to model.Vars. Each term gets NumDF
    ''' design columns with consecutive global numbers. On an unknown variable name it sets
    ''' model.FormError and returns with the arrays only partly filled.
    ''' </summary>
    Public Sub BuildTerms(ByRef model As CategoryModels.MdlModelType)
        'COUNT X VARIABLES AND OUTMODEL TERMS

        Dim cTypes() As Integer
        Dim dfIndex As Integer
        Dim dfNo As Integer
        Dim varNo As Integer
        Dim varNames() As String
        Dim matchId As Integer
        Dim xVar As Integer
        Dim matches As Integer
        Dim found As Integer
        Dim levels() As Integer
        Dim numLevels() As Integer
        Dim refIndex() As Integer
        Dim numTerms As Integer
        Dim termIndex As Integer
        Dim termNo As Integer
        Dim otherTerm As Integer
        Dim varPos As Integer
        Dim varPos2 As Integer
        Dim varId As Integer
        Dim termNames() As String

        'GET NUMBER OF X VARIABLES

        'FROM INTERCEPT
        model.NumXs = model.Intercept

        'NUM TERMS IN MODEL 
        If model.OutModel.Count() = 0 Then numTerms = 0 Else numTerms = StringSplitter.Split(model.OutModel, StringTable.GetString(433444), termNames)

        'INITIALIZE TERMS AND X VARIABLE ARRAY
        model.NumTerms = numTerms + model.Intercept
        ' NumTerms counts the intercept term when model.Intercept is 1. Slot 1 then holds the
        ' intercept and the formula terms occupy 2..NumTerms.
        ReDim model.Terms(model.NumTerms)
        ' TestInfo arrays are reset here because the ReDim above has just replaced every term.
        AllocateTermTestInfo(model.NumTerms, model.Terms)
        'FIRST STORE INTERCEPT

        ReDim model.df(model.NumXs)

        ' termIndex and dfIndex act as running counters for the term and column being written
        ' next. They start at 0 without an intercept, or at 1 once the intercept has taken slot 1.
        If model.Intercept = 0 Then
            termIndex = 0
            dfIndex = 0
        Else
            termIndex = 1
            dfIndex = 1
            ' The intercept term has no variables and exactly one df, which is global column 1.
            ' TallyObservations recognises it by NumVars = 0 and fills a constant 1 for it.
            With model.Terms(termIndex)
                .Name = StringTable.GetString(387269)
                .Active = 1
                .Type = 0
                .Order = 1
                .NumDF = 1
                .NumVars = 0
                .NumSubTerms = 0
                ' A term's df array maps its local df numbers to global model.df indexes.
                ReDim .df(1)
                .df(1) = dfIndex
            End With
            ' model.df was sized to NumXs (1 here), so column 1 exists. model.df(..).Term records
            ' the owning term, which lets later code go from a column back to its term.
            With model.df(dfIndex)
                .Active = 1
                .Term = 1
                .Type = 0
                .NumVars = 0
            End With
        End If
        'STORE OTHER TERMS

        For termNo = 1 To numTerms
            ' Formula terms take the slots after the intercept, in the order they appear in
            ' OutModel.
            termIndex = termIndex + 1
            With model.Terms(termIndex)
                .Active = 1
                .Name = termNames(termNo)
                ' The within-term separator is the same string ExpandModelString uses to join
                ' variables, so NumVars is the term's order. For example, a term of three
                ' variables gives NumVars 3.
                .NumVars = StringSplitter.Split(.Name, StringTable.GetString(193246), varNames)
                ReDim .VarId(.NumVars)
                ReDim numLevels(.NumVars)
                ReDim refIndex(.NumVars)
                ReDim levels(.NumVars)
                ReDim cTypes(.NumVars)
                ' Per-variable working arrays (level counts, reference index, C_Type and the
                ' current level combination) are refilled for each term and passed to
                ' ModelUtilities2.
                For varNo = 1 To .NumVars
                    matchId = 0
                    For xVar = 1 To model.NumXVars
                        ' OutModel has been upper-cased, so names are compared against the
                        ' upper-cased VarName. The first match in Vars order wins.
                        If varNames(varNo) = UCase(model.Vars(xVar).VarName) Then
                            matchId = xVar
                            Exit For
                        End If
                    Next xVar
                    ' An unknown name stops the whole build. FormError is made from two
                    ' string-table pieces around the offending name, and terms after this one are
                    ' left empty.
                    If matchId = 0 Then
                        model.FormError = StringTable.GetString(1144293) + varNames(varNo) + StringTable.GetString(1144320)
                        Return
                    Else
                        .VarId(varNo) = matchId
                        numLevels(varNo) = model.Vars(matchId).NumLevels
                        cTypes(varNo) = model.Vars(matchId).C_Type
                        ' A level count below 1 is raised to 1. TallyObservations treats NumLevels
                        ' <= 1 as a numeric variable that contributes its raw value.
                        If numLevels(varNo) < 1 Then numLevels(varNo) = 1
                        refIndex(varNo) = model.Vars(matchId).RefIndex
                    End If
                Next varNo
                ' ComputeDesignDimensions sets .NumDF and the starting level combination in levels
                ' from the per-variable level counts, reference indexes and types. The loop below
                ' relies on both.
                ModelUtilities2.ComputeDesignDimensions(.NumDF, .NumVars, levels, numLevels, refIndex, cTypes)

                ' NumXs grows by this term's df count, and the Preserve resize keeps the columns
                ' already built for earlier terms.
                model.NumXs = model.NumXs + .NumDF
                ReDim Preserve model.df(model.NumXs)

                ' Each df of the term gets the next global column number, so all columns of one
                ' term are consecutive.
                ReDim .df(.NumDF)
                For dfNo = 1 To .NumDF
                    dfIndex = dfIndex + 1
                    .df(dfNo) = dfIndex
                    model.df(dfIndex).NumVars = .NumVars
                    model.df(dfIndex).Active = 1
                    model.df(dfIndex).Term = termIndex
                    ' Each column copies the term's variable ids and the current level
                    ' combination. TallyObservations later forms the column's value as the product
                    ' of those variables' contributions at those levels.
                    ReDim model.df(dfIndex).VarId(.NumVars), model.df(dfIndex).Lvl(.NumVars)
                    For varNo = 1 To .NumVars
                        model.df(dfIndex).VarId(varNo) = .VarId(varNo)
                        model.df(dfIndex).Lvl(varNo) = levels(varNo)
                    Next varNo
                    ' Moves levels to the next combination, so every df of the term gets a
                    ' distinct set of levels, in the order AdvanceLevelCombination produces.
                    ModelUtilities2.AdvanceLevelCombination(.NumVars, levels, numLevels, refIndex)
                Next dfNo
            End With
        Next termNo

        'GET TERM NAMECASE AND SUBTERMS
        For termIndex = 1 To model.NumTerms
            ' This second pass runs only after all terms exist, because finding subterms compares
            ' each term against every other term.
            With model.Terms(termIndex)
                ' Intercept and single-variable terms get a NameCase (the name in the variables'
                ' own case) but no SubTerms list. Their NumSubTerms keeps the 0 it got when Terms
                ' was re-dimensioned.
                Select Case .NumVars
                    Case 0
                        .NameCase = .Name
                        Continue For
                    Case 1
                        .NameCase = model.Vars(.VarId(1)).VarName
                        Continue For
                End Select

                ' NameCase is rebuilt from the original-case VarName of each variable, joined by
                ' the within-term separator. For example, variables stored as Age and Sex produce
                ' Age, separator, Sex.
                For varPos = 1 To .NumVars
                    .NameCase = .NameCase + model.Vars(.VarId(varPos)).VarName
                    If varPos < .NumVars Then .NameCase = .NameCase + StringTable.GetString(193246)
                Next varPos

                'STORE SUBTERM INFO FOR 2ND ORDER AND UP
                ReDim .SubTerms(model.NumTerms)
                ' SubTerms is first sized to NumTerms, the largest possible count, then trimmed
                ' after the scan.
                .NumSubTerms = 0
                ' A term B counts as a subterm of this term when every variable of B is also in
                ' this term. Example: for A*B*C, the terms A, C and A*C qualify, but A*D does not.
                For otherTerm = 1 To model.NumTerms
                    If termIndex <> otherTerm Then
                        matches = 0
                        ' The scan over B's variables stops at the first one missing from this
                        ' term. matches can then equal B's NumVars only if none was missing.
                        For varPos = 1 To model.Terms(otherTerm).NumVars
                            varId = model.Terms(otherTerm).VarId(varPos)
                            found = 0
                            For varPos2 = 1 To .NumVars
                                If .VarId(varPos2) = varId Then
                                    found = 1
                                    matches = matches + 1
                                    Exit For
                                End If
                            Next varPos2
                            If found = 0 Then
                                Exit For
                            End If
                        Next varPos
                        ' The matches > 0 condition keeps the intercept (no variables) out of
                        ' every SubTerms list, even though it would pass the all-contained test
                        ' vacuously.
                        If matches = model.Terms(otherTerm).NumVars And matches > 0 Then
                            .NumSubTerms = .NumSubTerms + 1
                            .SubTerms(.NumSubTerms) = otherTerm
                        End If
                    End If
                Next otherTerm
                'IF ANY FOUND RESIZE ARRAY

                If .NumSubTerms > 0 Then ReDim Preserve .SubTerms(.NumSubTerms)
            End With
        Next termIndex
    End Sub

    ''' <summary>
    ''' Tallies saved predicted probabilities against equally spaced cutoffs, for each group.
    ''' CutoffCounts(1, g, c) sums the weights of observations in group g whose probability for g is
    ''' at or above cutoff c. CutoffCounts(0, g, c) sums the weights of observations outside g whose
    ''' probability for g is below c. It needs obs(..).Pred filled, as FitModel does when SavePred
    ''' is 1.
    ''' </summary>
    Public Sub ComputeBinnedWeights(ByRef data As Cox.InputData, ByRef subModel As ModelTypes.MLSubModelType, ByRef obs() As PoissonModels.MLObsType, ByRef panel As FENBEFEN.PanelFrm)
        'COMPUTE PROBABILITIES GROUPS AT CUTOFF

        If data.NumCutoffs < 1 Then Return

        'COMPUTE COUNTS AT EACH CUTOFF
        ReDim data.Cutoffs(data.NumCutoffs + 1)
        ' Both arrays are re-dimensioned on every call, so counts start from zero. Cutoffs(0)
        ' stays 0, and every probability is at or above it.
        ReDim data.CutoffCounts(1, data.NumGroups, data.NumCutoffs + 1)
        Dim cutNo As Integer
        Dim cutIndex As Integer
        Dim groupNum As Integer
        Dim obsIndex As Integer
        Dim actualGroup As Integer
        ' Cutoff c is c / (NumCutoffs + 1). Example: NumCutoffs 3 gives 0.25, 0.5, 0.75 and 1.0 at
        ' indexes 1 to 4, plus 0 at index 0.
        For cutNo = 1 To data.NumCutoffs + 1
            data.Cutoffs(cutNo) = (cutNo) / (data.NumCutoffs + 1)
        Next cutNo
        'GET NUMBER GREATER THAN OR EQUAL TO CUTOFF WHEN IN OR OUT OF GROUP
        For obsIndex = 1 To data.NumObs
            ' ProgressReporter.DoEvents is called once every 50 observations so the interface
            ' keeps responding during long passes.
            If (obsIndex) Mod 50 = 0 Then
                ProgressReporter.DoEvents()
            End If
            ' CI(0) is the observation's actual group. Observations with no group (0 or less) add
            ' nothing to either count.
            actualGroup = obs(obsIndex).CI(0)
            If actualGroup > 0 Then
                For groupNum = 1 To data.NumGroups
                    ' Index 0 is included, so the first column of CutoffCounts(1, ..) holds each
                    ' group's total in-group weight.
                    For cutIndex = 0 To data.NumCutoffs + 1
                        ' The two branches are not symmetric: in-group weight is counted only at
                        ' or above the cutoff, and out-of-group weight only below it. An in-group
                        ' observation below the cutoff, or an out-of-group one at or above it,
                        ' adds nothing.
                        If obs(obsIndex).Pred(groupNum).Value >= data.Cutoffs(cutIndex) Then
                            If actualGroup = groupNum Then
                                'IN GROUP
                                data.CutoffCounts(1, groupNum, cutIndex) = data.CutoffCounts(1, groupNum, cutIndex) + obs(obsIndex).Weight
                            End If
                        ElseIf actualGroup <> groupNum Then
                            'OUT OF GROUP
                            data.CutoffCounts(0, groupNum, cutIndex) = data.CutoffCounts(0, groupNum, cutIndex) + obs(obsIndex).Weight
                        End If
                    Next cutIndex
                Next groupNum
            End If
        Next obsIndex
    End Sub

    ''' <summary>
    ''' The counterpart to IsTermSplittable for adding terms. It returns 1 when the term is inactive
    ''' in active() and, if checkHierarchy is nonzero, every one of its SubTerms is active. Example:
    ''' A*B can be added only while both A and B are active; an inactive A returns 1 because it has
    ''' no subterms.
    ''' </summary>
    Public Function IsTermReadyToAdd(ByRef termIndex As Integer, ByRef checkHierarchy As Integer, ByRef model As CategoryModels.MdlModelType, ByRef active() As Integer) As Integer
        'CHECK IF A MARGINAL TERM

        Dim subIndex As Integer
        Dim result As Integer

        ' An already active term always returns 0, whatever the hierarchy setting.
        If active(termIndex) = 0 Then
            If checkHierarchy = 0 Then
                result = 1
            Else
                With model.Terms(termIndex)
                    ' Intercept and single-variable terms have NumSubTerms 0, so the hierarchy
                    ' check accepts them at once.
                    If .NumSubTerms > 0 Then
                        result = 1
                        For subIndex = 1 To .NumSubTerms
                            If active(.SubTerms(subIndex)) = 0 Then
                                'EXIT IF NOT A MARGINAL
                                result = 0
                                Exit For
                            End If
                        Next subIndex
                    Else
                        result = 1
                    End If
                End With
            End If
        Else
            result = 0
        End If

        ' The return value is 0 or 1.
        IsTermReadyToAdd = result
    End Function

    ''' <summary>
    ''' Builds one display string per group from the fitted coefficients of the active columns. Each
    ''' number is formatted with numberFormat and joined to the column's Label. The reference group
    ''' gets a fixed string-table text instead of an equation. It reads subModel.Beta, which
    ''' FitModel fills only when SaveBeta is 1.
    ''' </summary>
    Public Sub BuildCoefficientLabels(ByRef data As Cox.InputData, ByRef subModel As ModelTypes.MLSubModelType, ByVal numberFormat As String, ByRef labels() As String)
        'PUT BETA ESTIMATES IN PRETTY FORMAT

        ReDim labels(data.NumGroups)
        Dim xIndex As Integer
        Dim groupNum As Integer
        Dim absBeta As Double
        For groupNum = 1 To data.NumGroups
            ' The reference group's coefficients are all zero, so no equation is built for it.
            If groupNum = data.RefGroup Then
                labels(groupNum) = StringTable.GetString(1104209)
            Else
                labels(groupNum) = StringTable.GetString(1107907)
                For xIndex = 1 To subModel.NumActiveXs
                    ' IXD maps the active-column position xIndex to a model.df index, and the df's
                    ' Label names the column.
                    Dim label As String = data.Model.df(subModel.IXD(xIndex)).Label
                    absBeta = -1.7E+308
                    ' absBeta keeps the -1.7E+308 marker when the beta itself carries it, so the
                    ' same marker reaches the formatter in both texts.
                    If subModel.Beta(groupNum, xIndex) <> -1.7E+308 Then absBeta = Math.Abs(subModel.Beta(groupNum, xIndex))
                    Dim betaText As String = ValueFormatter.FormatValue(subModel.Beta(groupNum, xIndex), numberFormat)
                    Dim absText As String = ValueFormatter.FormatValue(absBeta, numberFormat)
                    'MAKE EQUATION PRETTY
                    If xIndex = 1 And data.Model.Intercept = 1 Then
                        ' With an intercept, the first active column's coefficient replaces the
                        ' seed text and has no label after it.
                        labels(groupNum) = betaText
                    ElseIf Len(labels(groupNum)) = 0 Then
                        ' This branch is used only when the label is still empty, and then the
                        ' coefficient is written with its own sign.
                        labels(groupNum) = betaText & StringTable.GetString(1082591) & label
                    Else
                        ' Later terms add a sign string chosen by the sign of the coefficient,
                        ' then the absolute value. Example: coefficients 1.5 and -0.3 on column
                        ' AGE give "1.5", then the negative-sign text, then "0.3", the joining
                        ' text and "AGE".
                        If subModel.Beta(groupNum, xIndex) >= 0 Then
                            labels(groupNum) = labels(groupNum) & StringTable.GetString(339469)
                        Else
                            labels(groupNum) = labels(groupNum) & StringTable.GetString(1743)
                        End If
                        labels(groupNum) = labels(groupNum) & absText & StringTable.GetString(1082591) & label
                    End If
                Next xIndex
            End If
        Next groupNum
    End Sub

    ''' <summary>
    ''' Builds the same equations as BuildCoefficientLabels but into data.Equations, using the
    ''' default CStr conversion instead of a caller-supplied format.
    ''' </summary>
    Public Sub BuildCoefficientStrings(ByRef data As Cox.InputData, ByRef subModel As ModelTypes.MLSubModelType)
        'PUT BETA ESTIMATES IN PRETTY FORMAT

        ReDim data.Equations(data.NumGroups)
        Dim betaText As String
        Dim groupNum As Integer
        Dim xIndex As Integer
        Dim label As String
        For groupNum = 1 To data.NumGroups
            ' The reference group gets a fixed string-table text, as in BuildCoefficientLabels.
            If groupNum = data.RefGroup Then
                data.Equations(groupNum) = StringTable.GetString(1104209)
            Else
                data.Equations(groupNum) = StringTable.GetString(1107907)
                For xIndex = 1 To subModel.NumActiveXs
                    label = data.Model.df(subModel.IXD(xIndex)).Label
                    ' When Precision is 2 the beta is converted through Single, so fewer digits
                    ' appear in the text. Any other value prints the full Double.
                    If data.Precision = 2 Then
                        'SINGLE PRECISION
                        betaText = Trim(CStr(CSng(subModel.Beta(groupNum, xIndex))))
                    Else
                        'DOUBLE PRECISION
                        betaText = Trim(CStr(subModel.Beta(groupNum, xIndex)))
                    End If

                    'MAKE EQUATION PRETTY
                    If xIndex = 1 And data.Model.Intercept = 1 Then
                        ' With an intercept, the first coefficient replaces the seed text and has
                        ' no label after it.
                        data.Equations(groupNum) = betaText
                    ElseIf Len(data.Equations(groupNum)) = 0 Then
                        data.Equations(groupNum) = betaText & StringTable.GetString(193246) & label
                    Else
                        ' The joining string here is chosen by the sign of the beta. betaText is
                        ' the signed value, not its absolute value as in BuildCoefficientLabels.
                        If subModel.Beta(groupNum, xIndex) >= 0 Then
                            data.Equations(groupNum) = data.Equations(groupNum) & StringTable.GetString(339469)
                        Else
                            data.Equations(groupNum) = data.Equations(groupNum) & StringTable.GetString(50054)
                        End If
                        data.Equations(groupNum) = data.Equations(groupNum) & betaText & StringTable.GetString(193246) & label
                    End If
                Next xIndex
            End If
        Next groupNum
    End Sub

    ''' <summary>
    ''' Returns in index the 1-based position of value in items, appending it first if it is not
    ''' there yet. Equality is decided by DataTypeComparer.AreEqual for dataKind, after the value
    ''' has been converted for that kind. A duplicate leaves count unchanged. Each call is a linear
    ''' search, so n calls cost about n squared over 2 comparisons.
    ''' </summary>
    Public Sub AddUniqueObject(ByRef value As Object, ByRef dataKind As Integer, ByRef count As Integer, ByRef items() As Object, ByRef index As Integer)
        'ADD LABEL TO LISTING IF NOT ALREADY THERE

        Dim itemIndex As Integer
        ' The converted value, not the raw one, is both compared and stored. Two inputs that
        ' convert to equal values therefore share a single slot.
        Dim converted As Object = ColumnWidthCalculator.ConvertValue(value, dataKind)

        ' When count is 0, items is created here, so callers may pass an unallocated array.
        ' items(0) is never used.
        If count = 0 Then
            count = 1
            ReDim items(count)
            items(1) = converted
            index = 1
        Else
            ' index 0 means not found so far. The first equal entry wins, so the earliest position
            ' of a value is returned.
            index = 0
            For itemIndex = 1 To count
                If DataTypeComparer.AreEqual(dataKind, converted, items(itemIndex)) Then
                    index = itemIndex
                    Exit For
                End If
            Next itemIndex

            ' The Preserve resize keeps earlier entries. The new value goes at the end and its
            ' position is returned.
            If index = 0 Then
                count = count + 1
                index = count
                ReDim Preserve items(count)
                items(index) = converted
            End If
        End If

    End Sub

    ''' <summary>
    ''' Turns model.InModel into model.OutModel: terms joined by the between-term separator, with
    ''' variables inside a term joined by the within-term separator. Terms longer than MaxOrder are
    ''' dropped, terms are grouped by ascending order, and permutations of an earlier term are
    ''' removed. Errors are reported through model.FormError, and OutModel may then be left
    ''' half-processed. BuildTerms must run after this to rebuild terms from the new string.
    ''' </summary>
    Public Sub ExpandModelString(ByRef model As CategoryModels.MdlModelType)
        'VERIFY OK MODEL AND CHECK SYNTAX
        'CREATE A MODEL INCLUDING ALL MARGINAL TERMS 

        Dim vars1() As String
        Dim vars2() As String
        Dim fixedVars() As String
        Dim termNames() As String
        Dim parts() As String
        Dim uniqueTerms() As String
        Dim isFound As Integer
        Dim isSame As Boolean
        Dim numVars1 As Integer
        Dim numVars2 As Integer
        Dim numFixed As Integer
        Dim numTerms As Integer
        Dim numParts As Integer
        Dim maxTermOrder As Integer
        Dim termOrder As Integer
        Dim count As Integer
        Dim status As Integer
        Dim varIndex As Integer
        Dim termIndex As Integer
        Dim partIndex As Integer
        Dim orderLevel As Integer
        Dim uniqueIndex As Integer

        ' A MaxOrder of 0 is taken as 10000, which in practice keeps terms of any order.
        If model.MaxOrder = 0 Then model.MaxOrder = 10000
        model.FormError = ""

        'COPY ALL THE FIXED BRACKET VARIABLES (2)
        ReDim fixedVars(model.NumXVars)
        numFixed = 0
        ' Only variables with Fixed = 2 are collected. Their upper-cased names are passed to
        ' RemoveDuplicateTerms for every term of two or more variables.
        For varIndex = 1 To model.NumXVars
            If model.Vars(varIndex).Fixed = 2 Then
                numFixed = numFixed + 1
                fixedVars(numFixed) = UCase(model.Vars(varIndex).VarName)
            End If
        Next varIndex
        'CONVERT INMODEL TO RIGHT FORMAT
        model.OutModel = UCase(model.InModel)

        ' This block of replacements maps alternative input symbols onto a few canonical separator
        ' strings. 193246 becomes the within-term separator and 433444 the between-term separator,
        ' as used in the rest of this module. The replacements run in sequence, each on the
        ' previous result.
        model.OutModel = ValueFormatter.ReplaceText(model.OutModel, StringTable.GetString(902895), StringTable.GetString(233995))
        model.OutModel = ValueFormatter.ReplaceText(model.OutModel, StringTable.GetString(1144442), StringTable.GetString(233995))
        model.OutModel = ValueFormatter.ReplaceText(model.OutModel, StringTable.GetString(946729), StringTable.GetString(193246))
        model.OutModel = ValueFormatter.ReplaceText(model.OutModel, StringTable.GetString(1082579), StringTable.GetString(193246))
        model.OutModel = ValueFormatter.ReplaceText(model.OutModel, StringTable.GetString(1144447), StringTable.GetString(433444))
        model.OutModel = ValueFormatter.ReplaceText(model.OutModel, StringTable.GetString(959485), StringTable.GetString(433444))
        model.OutModel = ValueFormatter.ReplaceSymbol(model.OutModel, StringTable.GetString(50054), StringTable.GetString(433444))
        model.OutModel = ValueFormatter.ReplaceText(model.OutModel, StringTable.GetString(1027706), StringTable.GetString(433444))
        model.OutModel = ValueFormatter.ReplaceText(model.OutModel, StringTable.GetString(1027696), StringTable.GetString(926959))
        model.OutModel = ValueFormatter.ReplaceText(model.OutModel, StringTable.GetString(1027701), StringTable.GetString(926959))

        status = 0
        ' ParseFormula reports problems both through status and through FormError. A non-empty
        ' FormError returns at once, while a negative status returns after the bracket cleanup
        ' below.
        model.OutModel = Algorithms.ParseFormula(model.OutModel, model.MaxOrder, status, model.FormError)
        If Len(model.FormError) > 0 Then Return
        model.OutModel = Algorithms.RemoveInnermostBrackets(model.OutModel)
        If status < 0 Then Return
        model.OutModel = Algorithms.NormalizeExpression(model.OutModel)
        model.OutModel = Algorithms.RemoveInnermostBrackets(model.OutModel)
        'KEEP CREATING FULL MODELS UNTIL MODEL REMAINS THE SAME
        Dim newModel As String
        ' Each pass lets ParseGroup expand the string further. The loop ends when a pass leaves
        ' the string unchanged, which sets status to 0, or when ParseGroup itself leaves status at
        ' 0 or below. A non-empty FormError returns from inside the loop.
        Do
            If ReportSettings.ShowProgress Then ProgressReporter.DoEvents()
            newModel = Algorithms.ParseGroup(model.OutModel, model.MaxOrder, status, model.FormError)
            If Len(model.FormError) > 0 Then Return
            newModel = Algorithms.RemoveInnermostBrackets(newModel)
            newModel = Algorithms.NormalizeExpression(newModel)
            newModel = Algorithms.RemoveInnermostBrackets(newModel)
            ' A pass whose result matches the previous string forces status to 0, which ends the
            ' loop even if ParseGroup asked for more passes.
            If newModel = model.OutModel Then status = 0
            model.OutModel = newModel
        Loop While status > 0

        ' Repeatedly strips leading between-term separators, so the split below does not yield an
        ' empty first term.
        Do
            If Left(model.OutModel, 1) = StringTable.GetString(433444) Then model.OutModel = Right(model.OutModel, Len(model.OutModel) - 1)
        Loop While Left(model.OutModel, 1) = StringTable.GetString(433444)

        ' Strips trailing between-term separators the same way.
        Do
            If Right(model.OutModel, 1) = StringTable.GetString(433444) Then model.OutModel = Left(model.OutModel, Len(model.OutModel) - 1)
        Loop While Right(model.OutModel, 1) = StringTable.GetString(433444)

        'GET OUTMODEL TERM NAMES
        ReDim termNames(1)
        ' termNames is filled from index 1, and numTerms is the returned count.
        numTerms = StringSplitter.Split(model.OutModel, StringTable.GetString(433444), termNames)

        'TO IDENTIFY ANY VARIABLES REPEATED IN SAME TERM AND REMOVE DUPLICATES IN CASE THE MAXIMUM ORDER CUT IT BELOW IT'S SIZE

        maxTermOrder = 1
        count = 0
        ' Each term is split into variables and kept only if its order is at most MaxOrder.
        ' Survivors are compacted to the front of termNames, which is safe because count never
        ' passes termIndex.
        For termIndex = 1 To numTerms
            ReDim parts(1)
            numParts = StringSplitter.Split(termNames(termIndex), StringTable.GetString(193246), parts)
            ' Example: with MaxOrder 2, a term of three variables is dropped, while single and
            ' two-variable terms are kept and re-joined.
            If numParts <= model.MaxOrder Then
                count = count + 1
                If numParts > maxTermOrder Then maxTermOrder = numParts
                ' numParts is passed by reference, so after this call it holds the variable count
                ' that remains once fixed-variable filtering has run.
                If numParts > 1 And numFixed > 0 Then RemoveDuplicateTerms(numParts, parts, numFixed, fixedVars)
                ' The term is re-joined from its remaining variables with the within-term
                ' separator.
                termNames(count) = parts(1)
                For partIndex = 2 To numParts
                    termNames(count) = termNames(count) + StringTable.GetString(193246) + parts(partIndex)
                Next partIndex
            End If
        Next termIndex
        ' From here on only the first numTerms entries of termNames are meaningful.
        numTerms = count

        ReDim parts(numTerms)

        'COLLECT ALL TERMS INTO AN ARRAY EQUAL TO ORDER AND ALPHA ORDERED
        count = 0
        numParts = 0
        ' Terms are regrouped by order. All first-order terms come first, then second-order, and
        ' so on, and within an order they keep their current sequence.
        For orderLevel = 1 To maxTermOrder
            For termIndex = 1 To numTerms
                ' The order is counted as the number of within-term separators plus 1. For
                ' example, a term with two separators has order 3.
                termOrder = CInt(Algorithms.CountOccurrences(termNames(termIndex), StringTable.GetString(193246), maxTermOrder) + 1)
                If termOrder = orderLevel And termOrder <= model.MaxOrder Then
                    count = count + 1
                    ' numParts ends holding the number of first-order terms. It is not read again
                    ' afterwards.
                    If orderLevel = 1 Then numParts = count
                    parts(count) = termNames(termIndex)
                End If
            Next termIndex
        Next orderLevel

        'TEST FOR REPEATED TERMS WHICH ARE PERMUTED

        ReDim uniqueTerms(numTerms)
        ' The first ordered term always becomes the first unique term. The loop below compares
        ' each later term only with the unique terms collected before it.
        count = 1
        uniqueTerms(count) = parts(count)
        ReDim vars1(0), vars2(0)

        'CHECK FOR PERMUTED TERM

        For termIndex = 2 To numTerms
            ' A term is dropped if it equals a kept term exactly or, for multi-variable terms, has
            ' the same variables in another order.
            isFound = 0
            For uniqueIndex = 1 To count
                ' An exact string match is a duplicate whatever the term's order.
                If parts(termIndex) = uniqueTerms(uniqueIndex) Then
                    isFound = 1 : Exit For
                ElseIf InStr(parts(termIndex), StringTable.GetString(193246), CompareMethod.Binary) > 0 And InStr(uniqueTerms(uniqueIndex), StringTable.GetString(193246), CompareMethod.Binary) > 0 Then
                    ' Both terms contain the within-term separator, so their variable lists are
                    ' split out and compared as sorted sets.
                    numVars1 = StringSplitter.Split(parts(termIndex), StringTable.GetString(193246), vars1)
                    numVars2 = StringSplitter.Split(uniqueTerms(uniqueIndex), StringTable.GetString(193246), vars2)
                    ' Terms with different variable counts cannot be permutations, so they skip
                    ' the sort.
                    If numVars1 = numVars2 Then
                        'SAME NUMBER OF VARIABLES
                        isSame = True
                        'SORT ARRAYS 
                        ArraySorter.Sort(numVars1, vars1)
                        ' Both lists are sorted so that a permuted term compares equal position by
                        ' position. Example: the variable lists B,A and A,B both sort to A,B, so
                        ' the later term is dropped.
                        ArraySorter.Sort(numVars2, vars2)
                        'CHECK EACH TERM FOR EQUALITY
                        For varIndex = 1 To numVars1
                            If vars1(varIndex) <> vars2(varIndex) Then
                                isSame = False : Exit For
                            End If
                        Next varIndex
                        ' Exit For here leaves the uniqueIndex loop, so a term stops being
                        ' compared once a permutation is found.
                        If isSame Then
                            'FOUND A PERMUTATION
                            isFound = 1 : Exit For
                        End If
                    End If
                End If
            Next uniqueIndex

            'ADD TERM IF NOT A PERMUTATION
            If isFound = 0 Then
                ' Kept terms stay in their grouped-by-order sequence.
                count = count + 1
                uniqueTerms(count) = parts(termIndex)
            End If
        Next termIndex
        ' numTerms is now the number of distinct terms, and uniqueTerms(1..numTerms) holds them.
        numTerms = count

        'STORE MODEL FROM ORDERED DATA AND REMOVE DUPLICATES

        If ReportSettings.ShowProgress Then ProgressReporter.DoEvents()
        ' OutModel is rebuilt from the distinct terms with the between-term separator. BuildTerms
        ' later splits it on the same string.
        For termIndex = 1 To numTerms
            If termIndex = 1 Then
                model.OutModel = uniqueTerms(termIndex)
            Else
                model.OutModel = model.OutModel + StringTable.GetString(433444) + uniqueTerms(termIndex)
            End If
        Next termIndex
        ' OutModel is upper-cased again because the parser helpers may have rewritten text, and
        ' BuildTerms compares names in upper case.
        model.OutModel = UCase(Trim(model.OutModel))
        model.OutModel = Trim(model.OutModel)

    End Sub

    ''' <summary>
    ''' Prepares observations for FitModel. It marks which observations are used, totals group
    ''' counts and weights (index 0 holds the overall totals), and builds each observation's design
    ''' row Xd from the active model.df columns. It needs model.df from BuildTerms and each
    ''' variable's Contrast table. data.ErrorMessage is set when there are too few used observations
    ''' for the number of columns, or fewer observations than groups.
    ''' </summary>
    Public Sub TallyObservations(ByRef data As Cox.InputData, ByRef obs() As PoissonModels.MLObsType)
        'COUNT NUMBER USED BY LEVELS 
        'COMPUTE DESIGN VARIABLES

        If data.Model.NumXs = 0 Then Return

        ' The counts are re-dimensioned, so totals start at zero on every call.
        ReDim data.GroupCounts(data.NumGroups)
        ReDim data.GroupWeights(data.NumGroups)
        Dim obsIndex As Integer
        Dim dfNo As Integer
        Dim varPos As Integer
        Dim xdIndex As Integer
        Dim varId As Integer
        Dim product As Double
        Dim contrast As Double
        Dim groupNum As Integer
        ' Every observation gets an Xd row, even one that is not used. FitModel's prediction pass
        ' later reads Xd for all observations.
        For obsIndex = 1 To data.NumObs
            ' Xd is sized to NumXs, but only positions 1..(number of active columns) are filled. A
            ' caller that leaves columns inactive must map through subModel.IXD to reach the right
            ' position.
            ReDim obs(obsIndex).Xd(data.Model.NumXs)
            ' CI(0) is the observation's actual group. A group of 0 or less means the observation
            ' is excluded from fitting.
            groupNum = obs(obsIndex).CI(0)
            If groupNum > 0 Then
                ' Only observations with Validate = 1 are marked Used and counted. Others still
                ' get design rows, so they can be scored afterwards.
                If obs(obsIndex).Validate = 1 Then
                    'ONLY INCLUDE OBSERVATION IN Y PARAMETRICS IF VALIDATING
                    obs(obsIndex).Used = 1
                    data.GroupCounts(groupNum) = data.GroupCounts(groupNum) + 1
                    data.GroupCounts(0) = data.GroupCounts(0) + 1
                    data.GroupWeights(groupNum) = data.GroupWeights(groupNum) + obs(obsIndex).Weight
                    data.GroupWeights(0) = data.GroupWeights(0) + obs(obsIndex).Weight
                Else
                    obs(obsIndex).Used = 0
                End If
            Else
                obs(obsIndex).Used = 0
            End If
            ' xdIndex packs active columns next to each other. Example: if column 2 of 4 is
            ' inactive, columns 1, 3 and 4 land in Xd(1), Xd(2) and Xd(3).
            xdIndex = 0
            For dfNo = 1 To data.Model.NumXs

                ' A column's value is the product of one factor per variable in it.
                With data.Model.df(dfNo)
                    'STORE DESIGN VARIABLES
                    If .Active = 1 Then
                        xdIndex = xdIndex + 1
                        ' A column with no variables is the intercept and is always 1.
                        If .NumVars = 0 Then
                            'INTERCEPT
                            obs(obsIndex).Xd(xdIndex) = 1
                        Else
                            For varPos = 1 To .NumVars
                                varId = .VarId(varPos)
                                ' A variable with one level or fewer acts as numeric and
                                ' contributes its raw value X(varId). A categorical variable
                                ' contributes the contrast value for the column's level and the
                                ' observation's category.
                                If data.Model.Vars(varId).NumLevels <= 1 Then
                                    'NUMERIC VARIABLE
                                    If varPos = 1 Then
                                        product = obs(obsIndex).X(varId)
                                    Else
                                        product = product * obs(obsIndex).X(varId)
                                    End If
                                Else
                                    'GET CONTRAST
                                    contrast = data.Model.Vars(varId).Contrast(.Lvl(varPos), obs(obsIndex).CI(varId - data.CIOffset))
                                    ' The first factor starts the product, and later factors
                                    ' multiply into it. Example: a numeric AGE of 40 times a
                                    ' contrast value of -1 gives Xd = -40.
                                    If varPos = 1 Then
                                        product = contrast
                                    Else
                                        product = product * contrast
                                    End If
                                End If
                            Next varPos
                            ' product is only meaningful for columns with at least one variable,
                            ' which is the case in this branch.
                            obs(obsIndex).Xd(xdIndex) = product
                        End If
                    End If
                End With
            Next dfNo
        Next obsIndex

        'LOG WEIGHT SUM
        ReDim data.LogGroupWeights(data.NumGroups)
        ' LogGroupWeights holds the log of each group's total weight. An empty group gets 0
        ' instead of log(0), so FitModel's null log-likelihood ignores it.
        For varPos = 1 To data.NumGroups
            ' Groups with no weight keep 0 here. FitModel multiplies this by the zero weight, so
            ' the product contributes nothing.
            If data.GroupWeights(varPos) > 0 Then
                data.LogGroupWeights(varPos) = Math.Log(data.GroupWeights(varPos))
            Else
                data.LogGroupWeights(varPos) = 0
            End If
        Next varPos
        ' The overall log weight is set only when total weight is positive; otherwise it keeps the
        ' 0 it got from the ReDim.
        If data.GroupWeights(0) > 0 Then data.LogGroupWeights(0) = Math.Log(data.GroupWeights(0))

        'CHECK DESIGN

        If data.GroupCounts(0) < data.Model.NumXs Then
            ' There must be at least as many used observations as design columns. For example, 5
            ' used observations with 6 columns fail here.
            data.ErrorMessage = StringTable.GetString(799153)
            Return
        ElseIf data.NumObs < data.NumGroups Then
            ' This check uses NumObs, which includes observations that are not used, rather than
            ' the used count.
            data.ErrorMessage = StringTable.GetString(808944)
            Return
        End If
    End Sub

    ''' <summary>
    ''' Factorises a symmetric positive semi-definite matrix given in packed upper-triangular form,
    ''' column by column. Element (i, j) with i &lt;= j sits at j(j-1)/2 + i, so for size 3 the
    ''' order is (1,1),(1,2),(2,2),(1,3),(2,3),(3,3). Pivots at or below Epsilon times the original
    ''' diagonal are set to 0 and counted in nullity, so singular matrices still factor. errorCode
    ''' is 1 for size 0 or less, 2 for a negative or inconsistent pivot, and 0 on success.
    ''' </summary>
    Public Sub CholeskyDecompose(ByRef matrix() As Double, ByRef size As Integer, ByRef factor() As Double, ByRef nullity As Integer, ByRef errorCode As Integer)
        'CHOLESKY DECOMPOSITION OF A SQUARE SYMMETRIC POSITIVE MATRIX STORED IN PACKED FORM

        Dim inner As Integer
        Dim col As Integer
        Dim row As Integer
        Dim diagStart As Integer
        Dim packedPos As Integer
        Dim rowPos As Integer
        Dim colPos As Integer
        ' eta is the relative tolerance for treating a residual pivot as zero, taken from
        ' ReportSettings.Epsilon.
        Dim eta As Double = ReportSettings.Epsilon
        Dim product As Double
        Dim value As Double

        'CHECK INPUT PARAMETERS
        errorCode = 1
        ' errorCode is set to 2 before the main loop, so every early Return below reports failure
        ' with 2. Only a full pass reaches the final 0.
        If size <= 0 Then Return
        errorCode = 2
        nullity = 0
        ' diagStart is the packed position of (1, col), the first entry of the current column. It
        ' moves by col after each column: 1, 2, 4, 7, and so on.
        diagStart = 1
        packedPos = 0
        ' packedPos walks the packed array in storage order, so the (row, col) being computed is
        ' always the next stored element.
        For col = 1 To size
            ' rowPos restarts for each column. Within the inner loop it steps through column row
            ' of the factor, and after row r it rests on that column's diagonal at r(r+1)/2.
            rowPos = 0
            For row = 1 To col
                ' value starts as the input element a(row, col) and has the inner products of
                ' earlier rows subtracted from it.
                packedPos = packedPos + 1
                value = matrix(packedPos)
                ' colPos walks down the current column's factor entries from row 1, pairing each
                ' with the same row in column row.
                colPos = diagStart
                ' Subtracts u(k,row)*u(k,col) for k = 1 to row-1. The last step (k = row) only
                ' advances rowPos to the diagonal and exits before subtracting.
                For inner = 1 To row
                    rowPos = rowPos + 1
                    If inner = row Then
                        'DIAGONAL TERM
                        Exit For
                    End If
                    product = factor(rowPos) * factor(colPos)
                    value = value - product
                    colPos = colPos + 1
                Next inner
                ' Off-diagonal entries are divided by the pivot of their row. The diagonal entry
                ' is handled after the row loop, using the residual left in value.
                If row < col Then
                    ' A zero pivot gives a zero off-diagonal entry. If the leftover residual is
                    ' not small relative to the input element, the matrix cannot be factored and
                    ' the routine returns with errorCode 2.
                    If factor(rowPos) = 0 Then
                        factor(packedPos) = 0
                        If Math.Abs(value) > Math.Abs(eta * matrix(packedPos)) Then Return
                    Else
                        ' u(row,col) = residual / u(row,row). For example, a(1,2) = 6 with u(1,1)
                        ' = 2 gives u(1,2) = 3.
                        factor(packedPos) = value / factor(rowPos)
                    End If
                End If
            Next row

            ' After the row loop, value holds a(col,col) minus the sum of u(k,col) squared. A
            ' value this small relative to the original diagonal is taken as a zero pivot.
            If Math.Abs(value) <= Math.Abs(eta * matrix(packedPos)) Then
                'USE ZERO DIAGONAL
                factor(packedPos) = 0
                nullity = nullity + 1
            Else
                ' A clearly negative residual pivot means the matrix is not positive
                ' semi-definite, so the routine returns with errorCode still 2.
                If value < 0 Then Return
                factor(packedPos) = Math.Sqrt(value)
            End If
            ' Moves diagStart to the first packed entry of the next column.
            diagStart = diagStart + col
        Next col

        'DECOMPOSITION SUCCESSFUL
        errorCode = 0
    End Sub

    ''' <summary>
    ''' Replaces a packed symmetric matrix by its inverse. It first factors the matrix with
    ''' CholeskyDecompose, then, working from the last row upward, forms each row of the inverse
    ''' from that row of the factor and the rows below it that are already done. Rows whose pivot is
    ''' zero are zeroed, so a singular matrix yields a generalised inverse instead of failing. work
    ''' needs indexes up to size. FitModel passes one array as both matrix and result.
    ''' </summary>
    Public Sub InvertCholeskyFactor(ByRef matrix() As Double, ByRef size As Integer, ByRef result() As Double, ByRef work() As Double, ByRef nullity As Integer, ByRef errorCode As Integer)
        'USE THE CHOLESKY DECOMPOSITION TO COMPUTE THE INVERSE OF A SYMMETRIC MATRIX IN PACKED FORM

        Dim workIndex As Integer
        Dim done As Integer
        Dim colIndex As Integer
        Dim rowIndex As Integer
        Dim zeroIndex As Integer
        Dim jCol As Integer
        Dim kIndex As Integer
        Dim pos As Integer
        Dim mDiag As Integer
        Dim nDiag As Integer
        Dim total As Integer
        Dim dimension As Integer = size
        Dim sum As Double

        errorCode = 1
        If dimension <= 0 Then Return
        errorCode = 0

        'COMPUTE THE CHOLESKY DECOMPOSITION
        CholeskyDecompose(matrix, dimension, result, nullity, errorCode)
        ' Any factorisation failure (errorCode 1 or 2) is passed back unchanged, and result then
        ' holds a partial factor.
        If errorCode <> 0 Then Return

        ' total is the packed position of (size, size), the last diagonal. For example, size 4
        ' gives 10.
        total = CInt(size * (size + 1) / 2)
        rowIndex = size
        nDiag = total
        ' nDiag is the packed position of (rowIndex, rowIndex). Subtracting rowIndex steps it to
        ' the previous diagonal, since r(r+1)/2 - r = (r-1)r/2.
        Do
            ' A zero pivot zeroes row rowIndex from the diagonal to the right. pos moves to the
            ' same row in the next column by adding that column's number.
            If result(nDiag) = 0 Then
                pos = nDiag
                For zeroIndex = rowIndex To size
                    result(pos) = 0
                    pos = pos + zeroIndex
                Next zeroIndex
            Else
                ' Copies factor row rowIndex, from its diagonal across to column size, into
                ' work(rowIndex..size) before the in-place writes below overwrite those slots.
                pos = nDiag
                For workIndex = rowIndex To size
                    work(workIndex) = result(pos)
                    pos = pos + workIndex
                Next workIndex
                ' Inverse entries of this row are computed from the last column back to the
                ' diagonal. jCol starts at the packed position of (size, size) and mDiag tracks
                ' the diagonal of the current column.
                colIndex = size
                jCol = total
                mDiag = total
                ' Each pass produces one inverse entry (rowIndex, colIndex).
                Do
                    pos = jCol
                    sum = 0
                    ' Only the diagonal entry starts from 1 / u(rowIndex, rowIndex). Off-diagonal
                    ' entries start from 0.
                    If colIndex = rowIndex Then
                        sum = 1 / work(rowIndex)
                    End If
                    kIndex = size
                    ' Subtracts u(rowIndex,k) times inverse(k,colIndex) for k from size down to
                    ' rowIndex+1. Those rows of the inverse are already final because rows are
                    ' processed bottom-up.
                    Do While kIndex <> rowIndex
                        sum = sum - work(kIndex) * result(pos)
                        kIndex = kIndex - 1
                        pos = pos - 1
                        ' pos walks the needed inverse entries in packed storage. When it passes
                        ' the current column's diagonal, it jumps to the matching row of the
                        ' previous column to follow the symmetric element.
                        If pos > mDiag Then
                            pos = pos - kIndex + 1
                        End If
                    Loop
                    ' Dividing by the pivot completes the entry, and result is overwritten in
                    ' place.
                    result(pos) = sum / work(rowIndex)
                    done = 0
                    If colIndex = rowIndex Then
                        done = 1
                    Else
                        mDiag = mDiag - colIndex
                        colIndex = colIndex - 1
                        jCol = jCol - 1
                    End If
                Loop While done = 0
            End If
            ' Once the row is finished, the loop steps up to the previous row and its diagonal
            ' position.
            nDiag = nDiag - rowIndex
            rowIndex = rowIndex - 1
        Loop While rowIndex <> 0
    End Sub

    ''' <summary>
    ''' Computes result = A*vector for a symmetric A stored in the same packed upper-triangular
    ''' order as CholeskyDecompose. Each row is read partly down its own column (entries up to the
    ''' diagonal) and partly across later columns, so the unstored lower half is never needed.
    ''' result must be a different array from vector.
    ''' </summary>
    Public Sub MultiplyPackedSymmetric(ByRef matrix() As Double, ByRef size As Integer, ByRef vector() As Double, ByRef result() As Double)
        'MULTIPLY A SYMMETRIC MATRIX STORED IN PACKED FORM BY A VECTOR

        Dim nextCol As Integer
        Dim rowIndex As Integer
        Dim rowStart As Integer
        Dim pos As Integer
        Dim colIndex As Integer
        Dim total As Double

        ' result(1..size) is overwritten. Index 0 is not touched.
        For rowIndex = 1 To size
            ' rowStart is the packed position just before (1, rowIndex), since column rowIndex
            ' begins at rowIndex(rowIndex-1)/2 + 1.
            rowStart = CInt(rowIndex * (rowIndex - 1) / 2)
            total = 0
            pos = rowStart
            ' Stored entries (colIndex, rowIndex) for colIndex <= rowIndex equal (rowIndex,
            ' colIndex) by symmetry.
            For colIndex = 1 To rowIndex
                pos = pos + 1
                total = total + matrix(pos) * vector(colIndex)
            Next colIndex
            ' The last row has no columns after it.
            If rowIndex <> size Then
                ' pos starts at the diagonal (rowIndex, rowIndex). Adding colIndex - 1 then lands
                ' on (rowIndex, colIndex) in each later column.
                pos = rowStart + rowIndex
                nextCol = rowIndex + 1
                For colIndex = nextCol To size
                    ' Example for size 3, row 2: the first loop reads positions 2 and 3, then pos
                    ' = 1 + 2 = 3 and adding 3 - 1 gives 5, which is (2,3).
                    pos = pos + colIndex - 1
                    total = total + matrix(pos) * vector(colIndex)
                Next colIndex
            End If
            ' Each row's sum is written once, after both parts are added.
            result(rowIndex) = total
        Next rowIndex
    End Sub

    ''' <summary>
    ''' Turns per-group linear scores into probabilities, p_g = exp(s_g) divided by the sum over h
    ''' of exp(s_h), computed as 1 / sum of exp(s_h - s_g) to avoid large exponents. Example with
    ''' two groups, reference 1 and s_2 = ln 3: p_1 = 1/(1+3) = 0.25 and p_2 = 1/(1/3+1) = 0.75.
    ''' probs(1..numGroups) is overwritten.
    ''' </summary>
    Public Sub ComputeSoftmaxProbabilities(ByRef scores() As Double, ByRef probs() As Double, ByRef numGroups As Integer, ByRef refGroup As Integer)
        'SCALE THE FUNCTIONAL VALUES TO 0 (BASE IS BASELEVEL)
        'EXPONENTIATE THE SCALED NUMBERS AND SUM THEM UP FOR EACH LEVEL

        Dim absDiff As Double
        Dim maxExponent As Double
        Dim groupNum As Integer
        Dim otherGroup As Integer
        Dim direction As Double

        '      MAXEXPONENT IS THE MAXIMUM ABSOLUTE VALUE TO BE EXPONENTIATED.

        Dim diffs(numGroups) As Double
        ' Differences of 50 or more in magnitude are cut to 49 with their sign kept. A difference
        ' of 120 is therefore used as 49, so extreme scores give probabilities near, but not
        ' exactly, 0 or 1.
        maxExponent = 50
        ' This writes into the caller's array. The reference group's score becomes 0 whatever was
        ' passed in, so callers need not set it.
        scores(refGroup) = 0
        ' probs(groupNum) serves as the running denominator and is then inverted in place.
        For groupNum = 1 To numGroups
            probs(groupNum) = 0
            For otherGroup = 1 To numGroups
                If groupNum <> otherGroup Then
                    'SUBTRACT LEVEL BASELINE
                    diffs(otherGroup) = scores(otherGroup) - scores(groupNum)
                Else
                    diffs(otherGroup) = 0
                End If
                'MAKE SURE EXPONENTIATED NUMBER IS NOT TOO BIG
                absDiff = Math.Abs(diffs(otherGroup))
                ' Differences of 1.0E+300 or more are not cut. Their exponent overflows to
                ' infinity, which makes that group's probability 0.
                If absDiff >= maxExponent And absDiff < 1.0E+300 Then
                    direction = diffs(otherGroup) / absDiff
                    diffs(otherGroup) = direction * (maxExponent - 1)
                End If
            Next otherGroup
            For otherGroup = 1 To numGroups
                ' The group's own term contributes exp(0) = 1, so the denominator is at least 1
                ' and each probability is at most 1.
                probs(groupNum) = probs(groupNum) + Math.Exp(diffs(otherGroup))
            Next otherGroup
            ' Taking the reciprocal turns the sum of relative odds into this group's probability.
            probs(groupNum) = 1 / probs(groupNum)
        Next groupNum
    End Sub

    ''' <summary>
    ''' Fits the model by Newton-Raphson on the active columns listed in subModel.IXD, using rows
    ''' from TallyObservations. beta packs one block of NumActiveXs coefficients per non-reference
    ''' group, in group order. Each iteration accumulates the log-likelihood, score and packed
    ''' information matrix, checks for complete and quasi-complete separation, inverts the matrix in
    ''' place and moves beta by covariance times score. After the loop it can save betas, the full
    ''' covariance (Hessian) matrix, and per-observation predictions, limits, residuals and
    ''' influence statistics.
    ''' </summary>
    Public Sub FitModel(ByRef obs() As PoissonModels.MLObsType, ByRef data As Cox.InputData, ByRef subModel As ModelTypes.MLSubModelType, ByRef panel As FENBEFEN.PanelFrm)
        'ESTIMATE BETA'S USING NEWTON-RAPHSON

        data.NumGroupsLess1 = data.NumGroups - 1
        ' DimHess counts coefficients for all groups, reference included, and sizes the full
        ' matrix saved later. NumBs counts only the free coefficients. Example: 3 groups and 2
        ' active columns give DimHess 6 and NumBs 4.
        subModel.DimHess = subModel.NumActiveXs * data.NumGroups
        subModel.NumBs = subModel.NumActiveXs * (data.NumGroups - 1)

        Dim denom As Double
        Dim errorRate As Double
        Dim minError As Double
        Dim hessTerm As Double
        Dim finished As Integer
        Dim groupNum As Integer
        Dim groupIndex As Integer
        Dim otherIndex As Integer
        Dim otherGroup As Integer
        Dim actualGroup As Integer
        Dim predGroup As Integer
        Dim idx As Integer
        Dim hIndex As Integer
        Dim inverseError As Integer
        Dim numInversions As Integer
        Dim computeHessian As Integer
        Dim row As Integer
        Dim col As Integer
        Dim diagIndex As Integer
        Dim packedIndex As Integer
        Dim allClassified As Integer
        Dim xIndex As Integer
        Dim xIndex2 As Integer
        Dim lastX As Integer
        Dim colX As Integer
        Dim scoreIndex As Integer
        Dim diagBase As Integer
        Dim betaIndex As Integer
        Dim obsIndex As Integer
        Dim logLike As Double
        Dim devianceTerm As Double
        Dim llDecreased As Integer
        Dim mj As Double
        Dim expected As Double
        Dim nullity As Integer
        Dim prob As Double
        Dim maxProb As Double
        Dim errorLimit As Double
        Dim maxPred As Double
        Dim prevLogLike As Double
        Dim seDiag As Double
        Dim ssPred As Double
        Dim crossProd As Double
        Dim ssActual As Double
        Dim observed As Double
        Dim residual As Double
        Dim weight As Double
        Dim actual As Double
        Dim indicator As Double
        Dim minMaxValue As Double
        Dim sumPred() As Double
        Dim sumPred2() As Double
        Dim sumCross() As Double
        Dim sumActual() As Double
        Dim sumActual2() As Double
        Dim etaSE() As Double

        ' The packed matrix holds NumBs(NumBs+1)/2 entries. For NumBs 4 that is 10.
        Dim hessSize As Integer = CInt(subModel.NumBs * (subModel.NumBs + 1) / 2)
        ' The reference group comes from the response category's RefIndex and is written to
        ' data.RefGroup for the label routines and later passes.
        data.RefGroup = data.Model.Cat(0).RefIndex
        ReDim subModel.Classified(data.NumGroups, data.NumGroups)
        ' beta starts at all zeros, so the first iteration's probabilities are equal across
        ' groups.
        Dim hessian(hessSize) As Double
        Dim beta(subModel.NumBs) As Double
        Dim delta(subModel.NumBs) As Double
        Dim work(subModel.NumBs) As Double
        Dim score(subModel.NumBs) As Double
        Dim probs(data.NumGroups) As Double
        Dim eta(data.NumGroups) As Double

        'SET STARTING VALUES FOR LOG-LIKELIHOOD, ITERATION NUMBER ETC.
        subModel.Iterations = 0
        subModel.CSeparation = 0
        ' minError starts at the convergence tolerance. Later it can only fall, as it tracks the
        ' smallest misfit seen.
        minError = data.ConvergenceTolerance
        subModel.QSeparation = 0
        subModel.IError = 0
        numInversions = 0
        data.LogLikeNull = 0

        ' The null log-likelihood is the sum over groups of W_g ln W_g, minus W ln W, which equals
        ' the sum of W_g ln(W_g/W). Example: weights 30 and 70 give 30 ln 0.3 + 70 ln 0.7.
        For idx = 1 To data.NumGroups
            data.LogLikeNull = data.LogLikeNull + data.GroupWeights(idx) * data.LogGroupWeights(idx)
        Next idx
        data.LogLikeNull = data.LogLikeNull - data.GroupWeights(0) * data.LogGroupWeights(0)

        ' logLike starts at -1, so the first convergence test divides by a nonzero previous value.
        logLike = -1
        prevLogLike = -1
        llDecreased = 0
        finished = 0

        ' Each pass first handles any final classification, then exits if finished, otherwise it
        ' runs one Newton step. finished is set in the previous pass by convergence or
        ' quasi-separation.
        Do
            ProgressReporter.DoEvents()
            ' A progress note with the iteration number is written to the panel's notes box unless
            ' notes are hidden.
            If data.HideNotes = 0 Then
                NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(567918) + subModel.Model + StringTable.GetString(949786) + CStr(subModel.Iterations))
            End If
            'CLASSIFICATION
            If (finished Or subModel.Iterations = 0) AndAlso finished <> 0 AndAlso Not (data.AdjustForPriors = 0 Or subModel.CSeparation) Then
                ' This block runs only after finished has been set and AdjustForPriors is nonzero.
                ' Each non-reference group's first coefficient is shifted by ln(W_ref*prior_g) -
                ' ln(W_g*prior_ref), and the observations are then reclassified with the shifted
                ' betas.
                ReDim subModel.Classified(data.NumGroups, data.NumGroups)
                ' betaIndex points at the first coefficient of each non-reference block and steps
                ' by NumActiveXs.
                betaIndex = 1
                For groupNum = 1 To data.NumGroups
                    If groupNum <> data.RefGroup Then
                        'ADJUST CONSTANTS FOR PRIOR PROBABILITIES
                        If data.GroupWeights(data.RefGroup) > 0 Then beta(betaIndex) = beta(betaIndex) + Math.Log(data.GroupWeights(data.RefGroup) * data.Priors(groupNum)) - Math.Log(data.GroupWeights(groupNum) * data.Priors(data.RefGroup))
                        betaIndex = betaIndex + subModel.NumActiveXs
                    End If
                Next groupNum
                ' The packed matrix at this point holds the inverted information, meaning
                ' covariances. The same prior shift is reflected by adjusting the entries that
                ' pair the first coefficients of two blocks.
                groupIndex = 0
                For groupNum = 1 To data.NumGroups
                    If groupNum <> data.RefGroup Then
                        groupIndex = groupIndex + 1
                        diagBase = (groupIndex - 1) * subModel.NumActiveXs
                        ' diagBase is k(k+1)/2 with k the number of coefficients before this
                        ' block. Adding a row offset then reaches (row, k+1), the column of this
                        ' block's first coefficient.
                        diagBase = CInt(diagBase * (diagBase + 1) / 2)
                        ' hessTerm is 1 for pairs with earlier groups and becomes 1 + W_ref/W_g
                        ' only for the group paired with itself, which is the last pass of the
                        ' inner loop.
                        hessTerm = 1
                        otherIndex = 0
                        For otherGroup = 1 To groupNum
                            If otherGroup <> data.RefGroup Then
                                otherIndex = otherIndex + 1
                                If groupNum = otherGroup Then
                                    hessTerm = 1 + data.GroupWeights(data.RefGroup) / data.GroupWeights(groupNum)
                                End If
                                ' This is the packed position of (first coefficient of the other
                                ' block, first coefficient of this block).
                                betaIndex = diagBase + (otherIndex - 1) * subModel.NumActiveXs + 1
                                If data.GroupWeights(data.RefGroup) > 0 Then hessian(betaIndex) = hessian(betaIndex) - hessTerm / data.GroupWeights(data.RefGroup)
                            End If
                        Next otherGroup
                    End If
                Next groupNum
                'RECLASSIFY OBSERVATIONS
                For obsIndex = 1 To data.NumObs
                    ' Only used observations are reclassified. Each goes to the group with the
                    ' highest shifted probability, and Classified is rebuilt from zero above.
                    With obs(obsIndex)
                        If .Used = 1 Then
                            betaIndex = 1
                            For groupNum = 1 To data.NumGroups
                                If groupNum <> data.RefGroup Then
                                    eta(groupNum) = 0
                                    For xIndex = 1 To subModel.NumActiveXs
                                        eta(groupNum) = eta(groupNum) + beta(xIndex + betaIndex - 1) * .Xd(subModel.IXD(xIndex))
                                    Next xIndex
                                    betaIndex = betaIndex + subModel.NumActiveXs
                                End If
                            Next groupNum
                            ' eta(ref) is left to ComputeSoftmaxProbabilities, which sets it to 0.
                            ComputeSoftmaxProbabilities(eta, probs, data.NumGroups, data.RefGroup)
                            'FIND HIGHEST PROBABILITY GROUP
                            maxPred = 0
                            For groupNum = 1 To data.NumGroups
                                If probs(groupNum) > maxPred Then
                                    predGroup = groupNum
                                    maxPred = probs(predGroup)
                                End If
                            Next groupNum
                            actualGroup = .CI(0)
                            If subModel.SavePred = 1 Then .PredGroup = predGroup
                            subModel.Classified(actualGroup, predGroup) = subModel.Classified(actualGroup, predGroup) + .Weight
                        End If
                    End With
                Next obsIndex
            End If
            ' Leaves after the final classification. beta, hessian and Classified then hold their
            ' last values for saving below.
            If finished <> 0 Then Exit Do

            'LOGLIKELIHOOD CALCULATION
            If subModel.Iterations > data.MaxIterations Then
                subModel.Message = StringTable.GetString(1150912)
                subModel.IError = 3
                Exit Do
            End If
            ' The previous iteration's log-likelihood is moved into subModel.LogLike before the
            ' new one is accumulated. The convergence test and the separation tracking compare
            ' against it.
            subModel.LogLike = logLike
            ReDim subModel.Classified(data.NumGroups, data.NumGroups)
            maxProb = 0
            allClassified = 1
            logLike = 0
            subModel.Iterations = subModel.Iterations + 1
            ' The information matrix is rebuilt and inverted on every iteration, since
            ' computeHessian is set to 1 just below.
            computeHessian = 0

            ReDim score(subModel.NumBs)
            ReDim hessian(hessSize)
            ' score and hessian are re-dimensioned, so each iteration sums from zero.
            computeHessian = 1
            For obsIndex = 1 To data.NumObs
                With obs(obsIndex)
                    ' Observations not marked Used by TallyObservations contribute nothing to the
                    ' fit.
                    If .Used = 1 Then
                        actualGroup = .CI(0)
                        ' The linear score of each non-reference group is beta block times the
                        ' observation's active design values.
                        betaIndex = 1
                        For groupNum = 1 To data.NumGroups
                            If groupNum <> data.RefGroup Then
                                eta(groupNum) = 0
                                For xIndex = 1 To subModel.NumActiveXs
                                    eta(groupNum) = eta(groupNum) + beta(xIndex + betaIndex - 1) * .Xd(subModel.IXD(xIndex))
                                Next xIndex
                                betaIndex = betaIndex + subModel.NumActiveXs
                            End If
                        Next groupNum

                        ' The probabilities computed here feed the log-likelihood, score,
                        ' information and classification for this observation.
                        ComputeSoftmaxProbabilities(eta, probs, data.NumGroups, data.RefGroup)
                        ' The weighted log of the actual group's probability is added. Example: p
                        ' = 0.25 with weight 2 adds 2 ln 0.25, about -2.77.
                        logLike = logLike + Math.Log(probs(actualGroup)) * .Weight

                        'SCORE VECTOR
                        groupIndex = 0
                        ' The score for coefficient (g, x) adds w*x*(1[actual = g] - p_g). It
                        ' falls to zero once predicted group totals match the observed ones for
                        ' each column.
                        For groupNum = 1 To data.NumGroups
                            If groupNum <> data.RefGroup Then
                                groupIndex = groupIndex + 1
                                For xIndex = 1 To subModel.NumActiveXs
                                    ' Group blocks are laid out one after another with the
                                    ' reference group skipped. For example, block 2 of 3 active
                                    ' columns covers positions 4 to 6.
                                    scoreIndex = (groupIndex - 1) * subModel.NumActiveXs + xIndex
                                    score(scoreIndex) = score(scoreIndex) - probs(groupNum) * .Xd(subModel.IXD(xIndex)) * .Weight
                                    If groupNum = actualGroup Then score(scoreIndex) = score(scoreIndex) + .Xd(subModel.IXD(xIndex)) * .Weight
                                Next xIndex
                            End If
                        Next groupNum

                        ' The accumulated matrix is the observed information, the negative second
                        ' derivative, and it is positive semi-definite. That is why
                        ' CholeskyDecompose can factor it.
                        If computeHessian = 1 Then
                            'HESSIAN IN PACKED FORM
                            groupIndex = 0
                            For groupNum = 1 To data.NumGroups
                                If groupNum <> data.RefGroup Then
                                    groupIndex = groupIndex + 1
                                    otherIndex = 0
                                    For otherGroup = 1 To groupNum
                                        If otherGroup <> data.RefGroup Then
                                            otherIndex = otherIndex + 1
                                            For xIndex = 1 To subModel.NumActiveXs
                                                row = (groupIndex - 1) * subModel.NumActiveXs + xIndex
                                                ' For a block paired with itself only the lower
                                                ' triangle is filled (colX <= xIndex), and the entry
                                                ' is w*p(1-p)*x_i*x_j. For different groups the
                                                ' whole block is filled with -w*p_g*p_h*x_i*x_j.
                                                If groupNum = otherGroup Then
                                                    lastX = xIndex
                                                    hessTerm = -probs(groupNum) * (1 - probs(groupNum)) * .Xd(subModel.IXD(xIndex))
                                                Else
                                                    ' otherGroup never exceeds groupNum, so cross-group
                                                    ' entries always fall below the diagonal of the full
                                                    ' matrix and are stored once.
                                                    lastX = subModel.NumActiveXs
                                                    hessTerm = probs(groupNum) * probs(otherGroup) * .Xd(subModel.IXD(xIndex))
                                                End If
                                                For colX = 1 To lastX
                                                    col = (otherIndex - 1) * subModel.NumActiveXs + colX
                                                    ' Packed position of (min, max) = min +
                                                    ' max(max-1)/2. Example: row 5 and col 2 give 2 + 10
                                                    ' = 12.
                                                    If row < col Then
                                                        packedIndex = CInt(row + col * (col - 1) / 2)
                                                    Else
                                                        packedIndex = CInt(col + row * (row - 1) / 2)
                                                    End If
                                                    ' The subtraction flips the sign of hessTerm, so
                                                    ' same-group entries increase and cross-group
                                                    ' entries decrease.
                                                    hessian(packedIndex) = hessian(packedIndex) - hessTerm * .Xd(subModel.IXD(colX)) * .Weight
                                                Next colX
                                            Next xIndex
                                        End If
                                    Next otherGroup
                                End If
                            Next groupNum
                        End If

                        'CHECK IF CLASS CHANGES
                        maxPred = 0
                        ' The predicted group is the one with the highest probability. Ties keep
                        ' the lower group number because the comparison is strict.
                        For groupNum = 1 To data.NumGroups
                            If probs(groupNum) > maxPred Then
                                predGroup = groupNum
                                maxPred = probs(groupNum)
                            End If
                        Next groupNum
                        If subModel.SavePred = 1 Then .PredGroup = predGroup
                        subModel.Classified(actualGroup, predGroup) = subModel.Classified(actualGroup, predGroup) + .Weight
                        ' One misclassified used observation is enough to rule out complete
                        ' separation for this iteration.
                        If predGroup <> actualGroup Then allClassified = 0
                        ' maxProb is the highest probability given to an observation's actual
                        ' group, tracked from iteration 2 onward. It drives the quasi-separation
                        ' test.
                        If subModel.Iterations > 1 And probs(actualGroup) > maxProb Then
                            maxProb = probs(actualGroup)
                        End If
                    End If
                End With
            Next obsIndex

            ' llDecreased is set when the log-likelihood falls and cleared once it rises above the
            ' value from before the fall. Nothing else in the routine reads it.
            If llDecreased = 0 And logLike < subModel.LogLike Then
                llDecreased = 1
                prevLogLike = subModel.LogLike
            End If
            If llDecreased = 1 And logLike > prevLogLike Then
                llDecreased = 0
            End If
            ' Separation checks start at iteration 2, because with all-zero starting betas every
            ' group is equally likely in the first pass.
            If subModel.Iterations <> 1 Then
                ' If every used observation is classified correctly, the loop exits at once with
                ' IError 4. beta then holds the estimates from before this iteration's update.
                If allClassified = 1 Then
                    'COMPLETE SEPARATION
                    subModel.Message = StringTable.GetString(1150949)
                    subModel.IError = 4
                    subModel.CSeparation = 1
                    Exit Do
                End If
                ' Quasi-separation is flagged at most once. The pass after the flag goes to the
                ' Else branch, which inverts and finishes.
                If subModel.QSeparation <> 1 Then
                    ' From iteration 8 on, the fit is flagged when maxProb exceeds errorLimit.
                    ' Example: with tolerance 0.0001 and maxProb never above 0.9999 earlier,
                    ' errorLimit is 0.9999, so a maxProb of 0.99995 at iteration 8 sets
                    ' QSeparation and IError 2.
                    If subModel.Iterations >= 8 AndAlso maxProb > errorLimit Then
                        'QUASI-COMPLETE SEPARATION
                        subModel.QSeparation = 1
                        subModel.Message = StringTable.GetString(1150988)
                        subModel.IError = 2
                    Else
                        ' errorLimit is 1 minus the smallest of the tolerance and every 1 -
                        ' maxProb seen before iteration 8. It therefore rises as fits improve, and
                        ' the test fires only on a new extreme.
                        errorRate = 1 - maxProb
                        If minError > errorRate Then minError = errorRate
                        errorLimit = 1 - minError
                    End If
                Else
                    ' After a quasi-separation flag the current information matrix is inverted for
                    ' covariances, and the loop finishes without another beta update.
                    If computeHessian = 1 Then
                        numInversions = numInversions + 1
                        InvertCholeskyFactor(hessian, subModel.NumBs, hessian, work, nullity, inverseError)
                    End If
                    ' Continue Do returns to the loop top, where the prior-adjusted classification
                    ' may run before the exit.
                    finished = 1
                    Continue Do
                End If
            End If

            ' After inversion, hessian holds the covariance matrix. It is used for the step below
            ' and, after the loop, for the standard errors.
            If computeHessian = 1 Then
                'INVERT THE INFORMATION MATRIX
                InvertCholeskyFactor(hessian, subModel.NumBs, hessian, work, nullity, inverseError)
                ' Any factorisation error stops the fit with IError 1. beta keeps the previous
                ' iteration's estimates.
                If inverseError > 0 Then
                    subModel.Message = StringTable.GetString(1151021)
                    subModel.IError = 1
                    Exit Do
                End If
                numInversions = numInversions + 1
            End If

            'CHECK CONVERGENCE
            subModel.ConEps = Math.Abs((logLike - subModel.LogLike) / subModel.LogLike)
            ' Convergence is the relative change in log-likelihood. Example: -100.00 then -100.005
            ' gives 0.00005, below a tolerance of 0.0001. On convergence beta is not moved again,
            ' so the saved covariance matches the final betas.
            If subModel.ConEps < data.ConvergenceTolerance Then
                subModel.Message = StringTable.GetString(898157)
                If computeHessian = 1 Then finished = 1
            Else
                ' The Newton step is delta = covariance * score, the inverse information times the
                ' gradient.
                MultiplyPackedSymmetric(hessian, subModel.NumBs, score, delta)
                'SET NEW BETA ESTIMATES
                For idx = 1 To subModel.NumBs
                    ' Betas are updated in the packed block order shared by the score vector and
                    ' IXD.
                    beta(idx) = beta(idx) + delta(idx)
                Next idx
            End If
        Loop

        ' Betas are unpacked into a NumGroups by NumActiveXs matrix. The reference group's row
        ' stays zero.
        If subModel.SaveBeta = 1 Then
            'COMPRESS BETAS TO MATRIX FORM FOR PASSBACK
            ReDim subModel.Beta(data.NumGroups, subModel.NumActiveXs)
            ' betaIndex walks the packed vector in the order the blocks were built: non-reference
            ' groups in ascending order.
            betaIndex = 0
            For groupNum = 1 To data.NumGroups
                If groupNum <> data.RefGroup Then
                    For xIndex = 1 To subModel.NumActiveXs
                        betaIndex = betaIndex + 1
                        subModel.Beta(groupNum, xIndex) = beta(betaIndex)
                    Next xIndex
                End If
            Next groupNum
        End If

        'INITIALIZE MIN AND MAX AND STORE HESSIAN
        If subModel.SaveHessian = 1 Or subModel.SavePred = 1 Then
            ' Each statistic's MinMaxType is given a 0 so it is initialised before per-observation
            ' updates. A MinMaxType that already holds values only widens to include 0.
            minMaxValue = 0
            UpdateMinMax(minMaxValue, data.ResidMinMax)
            minMaxValue = 0
            UpdateMinMax(minMaxValue, data.ResidDMinMax)
            minMaxValue = 0
            UpdateMinMax(minMaxValue, data.ResidPMinMax)
            minMaxValue = 0
            UpdateMinMax(minMaxValue, data.HatMinMax)
            minMaxValue = 0
            UpdateMinMax(minMaxValue, data.DFCMinMax)
            minMaxValue = 0
            UpdateMinMax(minMaxValue, data.DFCBarMinMax)
            minMaxValue = 0
            UpdateMinMax(minMaxValue, data.DFDevMinMax)
            minMaxValue = 0
            UpdateMinMax(minMaxValue, data.DFChi2MinMax)

            ' DFBetaMinMax is re-dimensioned here, so each active column's range starts fresh.
            ReDim data.DFBetaMinMax(subModel.NumActiveXs)
            For xIndex = 1 To subModel.NumActiveXs
                minMaxValue = 0
                UpdateMinMax(minMaxValue, data.DFBetaMinMax(xIndex))
            Next xIndex

            ' The full matrix has a row and column for every group's coefficients. The reference
            ' group's rows and columns stay zero.
            ReDim subModel.Hessian(subModel.DimHess, subModel.DimHess)
            data.HessianDim = subModel.DimHess
            ' IH maps packed coefficient numbers to full matrix indexes, skipping the reference
            ' block. Example: 3 groups, reference 2 and 2 active columns give IH = 1, 2, 5, 6.
            ReDim subModel.IH(subModel.DimHess)
            idx = 0
            hIndex = 0
            For groupNum = 1 To data.NumGroups
                For xIndex = 1 To subModel.NumActiveXs
                    hIndex = hIndex + 1
                    If groupNum <> data.RefGroup Then
                        idx = idx + 1
                        subModel.IH(idx) = hIndex
                    End If
                Next xIndex
            Next groupNum
            ' Each packed entry is copied to both symmetric positions of the full matrix.
            For idx = 1 To subModel.NumBs
                For xIndex = 1 To idx
                    ' xIndex never exceeds idx here, so the Else branch always supplies the packed
                    ' position (xIndex, idx).
                    If idx < xIndex Then
                        betaIndex = CInt(idx + xIndex * (xIndex - 1) / 2)
                    Else
                        betaIndex = CInt(xIndex + idx * (idx - 1) / 2)
                    End If
                    subModel.Hessian(subModel.IH(idx), subModel.IH(xIndex)) = hessian(betaIndex)
                    subModel.Hessian(subModel.IH(xIndex), subModel.IH(idx)) = hessian(betaIndex)
                Next xIndex
            Next idx
        End If

        ' The prediction pass covers every observation, used or not, so validation cases also get
        ' scores, probabilities and residuals.
        If subModel.SavePred = 1 Then
            ReDim data.ClassTable(data.NumGroups, data.NumGroups)
            ReDim data.ValidationTable(data.NumGroups, data.NumGroups)
            ReDim data.GroupStats(data.NumGroups)
            ReDim subModel.r(data.NumGroups)
            ReDim sumActual2(data.NumGroups)
            ReDim sumCross(data.NumGroups)
            ReDim sumPred2(data.NumGroups)
            ReDim sumPred(data.NumGroups)
            ReDim sumActual(data.NumGroups)
            ' Deviance is summed over classified observations in the loop below and then adjusted
            ' together with LogLikeSat.
            subModel.Deviance = 0
            ' Each observation's prediction arrays are re-dimensioned, which clears values from an
            ' earlier fit.
            For obsIndex = 1 To data.NumObs
                With obs(obsIndex)
                    ' Pred and Score are indexed by group. Pred(0) is filled later with the
                    ' highest probability.
                    ReDim .Pred(data.NumGroups)
                    ReDim .Score(data.NumGroups)
                    ReDim etaSE(data.NumGroups)
                    If data.SaveDFBeta <> 0 Then ReDim .DFBeta(data.NumGroups, subModel.NumActiveXs)

                    'COMPUTE LINEAR PREDICTORS AND THEIR STANDARD ERRORS
                    betaIndex = 1
                    ' etaSE(ref) stays 0 and eta(ref) is set to 0 by the softmax, so the reference
                    ' group gets a zero-width score interval.
                    For groupNum = 1 To data.NumGroups
                        etaSE(groupNum) = 0
                        ' groupIndex is the block number with the reference group skipped. Groups
                        ' before the reference keep their number and later groups move down by
                        ' one.
                        If groupNum <= data.RefGroup Then
                            groupIndex = groupNum
                        Else
                            groupIndex = groupNum - 1
                        End If
                        If groupNum <> data.RefGroup Then
                            eta(groupNum) = 0
                            For xIndex = 1 To subModel.NumActiveXs
                                eta(groupNum) = eta(groupNum) + beta(xIndex + betaIndex - 1) * .Xd(subModel.IXD(xIndex))
                                row = (groupIndex - 1) * subModel.NumActiveXs + xIndex
                                diagIndex = CInt(row + row * (row - 1) / 2)
                                ' seDiag is the standard error of this coefficient, taken from its
                                ' covariance diagonal at packed position row(row+1)/2.
                                seDiag = Math.Sqrt(Math.Abs(hessian(diagIndex)))
                                For xIndex2 = 1 To subModel.NumActiveXs
                                    col = (groupIndex - 1) * subModel.NumActiveXs + xIndex2
                                    If row < col Then
                                        packedIndex = CInt(row + col * (col - 1) / 2)
                                    Else
                                        packedIndex = CInt(col + row * (row - 1) / 2)
                                    End If
                                    ' Covariance entries of 1.0E+300 or more in magnitude are left
                                    ' out of the sums.
                                    If Math.Abs(hessian(packedIndex)) < 1.0E+300 Then
                                        etaSE(groupNum) = etaSE(groupNum) + .Xd(subModel.IXD(xIndex)) * .Xd(subModel.IXD(xIndex2)) * hessian(packedIndex)
                                        ' DFBeta first accumulates (covariance * x)_j / se_j for
                                        ' this coefficient. The residual scaling is applied later,
                                        ' once the hat value is known.
                                        If data.SaveDFBeta And seDiag > 0 Then
                                            If .CI(0) > 0 Then
                                                .DFBeta(groupNum, xIndex) = .DFBeta(groupNum, xIndex) + .Xd(subModel.IXD(xIndex2)) * hessian(packedIndex) / seDiag
                                            Else
                                                .DFBeta(groupNum, xIndex) = -1.7E+308
                                            End If
                                        End If
                                    End If
                                Next xIndex2
                            Next xIndex
                            ' The score's standard error is the square root of x' Cov x within the
                            ' group's block. Abs guards against small negative values from
                            ' rounding.
                            etaSE(groupNum) = Math.Sqrt(Math.Abs(etaSE(groupNum)))
                            betaIndex = betaIndex + subModel.NumActiveXs
                        End If
                    Next groupNum

                    'PREDICTED PROBABILITIES
                    ComputeSoftmaxProbabilities(eta, probs, data.NumGroups, data.RefGroup)
                    ' predGroup starts at 0. If every probability is 0, the observation keeps
                    ' group 0.
                    maxPred = 0
                    predGroup = 0
                    For groupNum = 1 To data.NumGroups
                        ' Correlation sums use indicator 2 for the actual group and 1 otherwise.
                        ' Adding a constant to one variable leaves a correlation unchanged, so
                        ' this matches 1/0 coding.
                        If .CI(0) > 0 Then
                            If .CI(0) = groupNum Then
                                indicator = 2
                            Else
                                indicator = 1
                            End If
                            sumActual2(groupNum) = sumActual2(groupNum) + indicator * indicator * .Weight
                            sumPred2(groupNum) = sumPred2(groupNum) + probs(groupNum) * probs(groupNum) * .Weight
                            sumCross(groupNum) = sumCross(groupNum) + indicator * probs(groupNum) * .Weight
                            sumPred(groupNum) = sumPred(groupNum) + probs(groupNum) * .Weight
                            sumActual(groupNum) = sumActual(groupNum) + indicator * .Weight
                        End If
                        If probs(groupNum) > maxPred Then
                            predGroup = groupNum
                            maxPred = probs(groupNum)
                        End If
                        ' Score limits are the linear score plus or minus ZValue standard errors.
                        ' Example: score 1.2 with SE 0.5 and ZValue 1.96 gives 0.22 to 2.18.
                        .Score(groupNum).SE = etaSE(groupNum)
                        .Score(groupNum).Value = eta(groupNum)
                        .Score(groupNum).Lower = eta(groupNum) - data.ZValue * etaSE(groupNum)
                        .Score(groupNum).Upper = eta(groupNum) + data.ZValue * etaSE(groupNum)
                        .Pred(groupNum).Value = probs(groupNum)
                    Next groupNum

                    'CLASSIFICATION TABLES
                    actualGroup = .CI(0)
                    ' Only observations with a known group enter the tables. Positive-weight cases
                    ' go to ClassTable, with row 0 and column 0 as weighted margins.
                    If actualGroup > 0 Then
                        If .Weight > 0 Then
                            data.ClassTable(actualGroup, predGroup) = data.ClassTable(actualGroup, predGroup) + .Weight
                            data.ClassTable(0, predGroup) = data.ClassTable(0, predGroup) + .Weight
                            data.ClassTable(actualGroup, 0) = data.ClassTable(actualGroup, 0) + .Weight
                        ' Cases with weight 0 or less and Validate = 0 are counted once each in
                        ' ValidationTable, which keeps its own grand total at (0,0).
                        ElseIf .Validate = 0 Then
                            data.ValidationTable(actualGroup, predGroup) = data.ValidationTable(actualGroup, predGroup) + 1
                            data.ValidationTable(0, predGroup) = data.ValidationTable(0, predGroup) + 1
                            data.ValidationTable(actualGroup, 0) = data.ValidationTable(actualGroup, 0) + 1
                            data.ValidationTable(0, 0) = data.ValidationTable(0, 0) + 1
                        End If
                    End If

                    'PROBABILITY LIMITS
                    For groupNum = 1 To data.NumGroups
                        ' All groups' lower score limits are pushed through the softmax together.
                        ' The resulting probabilities are stored as Upper and put in order below.
                        eta(groupNum) = .Score(groupNum).Lower
                    Next groupNum
                    ' eta(ref) is reset to 0 by this call, so only the non-reference scores move.
                    ComputeSoftmaxProbabilities(eta, probs, data.NumGroups, data.RefGroup)
                    For groupNum = 1 To data.NumGroups
                        .Pred(groupNum).Upper = probs(groupNum)
                    Next groupNum
                    For groupNum = 1 To data.NumGroups
                        eta(groupNum) = .Score(groupNum).Upper
                    Next groupNum
                    ' The second softmax uses every upper score limit.
                    ComputeSoftmaxProbabilities(eta, probs, data.NumGroups, data.RefGroup)
                    For groupNum = 1 To data.NumGroups
                        .Pred(groupNum).Lower = probs(groupNum)
                        ' Raising a score can lower that group's probability through the other
                        ' groups' terms, so the two limits are swapped if needed to keep Lower <=
                        ' Upper.
                        If .Pred(groupNum).Upper < .Pred(groupNum).Lower Then
                            MathHelper.SwapElements(.Pred(groupNum).Lower, .Pred(groupNum).Upper)
                        End If
                    Next groupNum
                    ' Pred(0).Value holds the winning probability and PredGroup the winning group.
                    ' PredGroup is set here whatever SavePred was during fitting.
                    .Pred(0).Value = maxPred
                    .PredGroup = predGroup

                    'COMPUTE OBSERVATION FIT STATISTICS
                    ReDim .Resid(data.NumGroups)
                    ' Residual arrays are re-dimensioned per observation. Groups whose values are
                    ' never set keep 0, while unclassified cases get the -1.7E+308 marker.
                    ReDim .DFC(data.NumGroups)
                    ReDim .DFCBar(data.NumGroups)
                    ReDim .DFDev(data.NumGroups)
                    ReDim .DFChi2(data.NumGroups)
                    ReDim .Hat(data.NumGroups)
                    .ResidD = 0
                    .ResidP = 0
                    ' Each group adds to the observation's Pearson and deviance sums and to its
                    ' own hat and residual.
                    For groupNum = 1 To data.NumGroups
                        .Hat(groupNum) = -1.7E+308
                        If .CI(0) > 0 Then
                            prob = .Pred(groupNum).Value
                            ' Used observations (Validate = 1) use their Mj and weight. Others are
                            ' evaluated as one unweighted trial.
                            If .Validate = 1 Then
                                mj = .Mj
                                weight = .Weight
                            Else
                                mj = 1
                                weight = 1
                            End If
                            ' Resid is the raw difference between the 1/0 indicator and the
                            ' predicted probability.
                            If .CI(0) = groupNum Then
                                actual = 1
                                .Resid(groupNum) = actual - prob
                                observed = weight
                            Else
                                actual = 0
                                .Resid(groupNum) = -prob
                                observed = 0
                            End If
                            ' expected is Mj times the probability, compared with observed, which
                            ' is the weight for the actual group and 0 otherwise.
                            expected = mj * prob
                            residual = observed - expected
                            ' Hat values come only from non-reference groups of used observations.
                            ' The reference group and validation cases get 0.
                            If Not (groupNum = data.RefGroup) And .Validate = 1 Then
                                ' Example: expected 0.25, prob 0.25 and SE 2 give a hat of 0.25 *
                                ' 0.75 * 4 = 0.75.
                                .Hat(groupNum) = expected * (1 - prob) * .Score(groupNum).SE * .Score(groupNum).SE
                                If data.SaveDFBeta = 1 Then
                                    For xIndex = 1 To subModel.NumActiveXs
                                        If Not (.Hat(groupNum) = 1) And Not (.DFBeta(groupNum, xIndex) = -1.7E+308) Then
                                            ' DFBeta is completed as residual / (1 - hat) times
                                            ' the accumulated value. Entries carrying the marker
                                            ' and hats equal to 1 are skipped.
                                            .DFBeta(groupNum, xIndex) = .DFBeta(groupNum, xIndex) * residual / (1 - .Hat(groupNum))
                                            minMaxValue = Math.Abs(.DFBeta(groupNum, xIndex))
                                            UpdateMinMax(minMaxValue, data.DFBetaMinMax(xIndex))
                                        End If
                                    Next xIndex
                                End If
                            Else
                                .Hat(groupNum) = 0
                            End If
                            ' Probabilities of exactly 0 or 1, or an Mj of 0, add nothing to the
                            ' residual sums or the deviance.
                            If prob > 0 And prob < 1 And mj > 0 Then
                                If expected > 0 Then
                                    .ResidP = .ResidP + residual * residual / expected
                                End If
                                ' Only the observed group has observed > 0, so it alone adds a
                                ' deviance term, 2*observed*ln(observed/expected).
                                If observed > 0 And mj > 0 And prob > 0 Then
                                    ' Example: observed 1 and expected 0.25 give 2 ln 4, about
                                    ' 2.77. The Pearson term for that group is 0.75 squared over
                                    ' 0.25, which is 2.25.
                                    devianceTerm = observed * Math.Log(observed / expected)
                                    devianceTerm = devianceTerm + devianceTerm
                                Else
                                    devianceTerm = 0
                                End If
                                subModel.Deviance = subModel.Deviance + devianceTerm
                                .ResidD = .ResidD + devianceTerm
                                minMaxValue = Math.Abs(.Resid(groupNum))
                                UpdateMinMax(minMaxValue, data.ResidMinMax)
                                minMaxValue = Math.Abs(.Hat(groupNum))
                                UpdateMinMax(minMaxValue, data.HatMinMax)
                            End If
                        Else
                            .Resid(groupNum) = -1.7E+308
                            .Hat(groupNum) = -1.7E+308
                        End If
                    Next groupNum

                    ' Deviance and Pearson residuals are square roots of the summed terms.
                    ' Unclassified observations get the marker instead.
                    If .CI(0) > 0 Then
                        ' The square roots here are used before the sign flip below, so DFCBar and
                        ' DFDev are built from non-negative residuals.
                        .ResidD = Math.Sqrt(Math.Abs(.ResidD))
                        .ResidP = Math.Sqrt(Math.Abs(.ResidP))
                        If .Validate = 1 Then
                            For groupNum = 1 To data.NumGroups
                                If .Hat(groupNum) > 0 And .Hat(groupNum) < 1 Then
                                    ' Influence measures need a hat strictly between 0 and 1. For
                                    ' example, hat 0.75 with Pearson residual 1.5 gives DFCBar =
                                    ' 2.25 * 0.75 / 0.25 = 6.75 and DFC = 27.
                                    .DFCBar(groupNum) = .ResidP * .ResidP * .Hat(groupNum) / (1 - .Hat(groupNum))
                                    .DFC(groupNum) = .DFCBar(groupNum) / (1 - .Hat(groupNum))
                                    .DFDev(groupNum) = .ResidD * .ResidD + .DFCBar(groupNum)
                                    .DFChi2(groupNum) = .DFCBar(groupNum) / .Hat(groupNum)
                                    minMaxValue = Math.Abs(.DFC(groupNum))
                                    UpdateMinMax(minMaxValue, data.DFCMinMax)
                                    minMaxValue = Math.Abs(.DFCBar(groupNum))
                                    UpdateMinMax(minMaxValue, data.DFCBarMinMax)
                                    minMaxValue = Math.Abs(.DFDev(groupNum))
                                    UpdateMinMax(minMaxValue, data.DFDevMinMax)
                                    minMaxValue = Math.Abs(.DFChi2(groupNum))
                                    UpdateMinMax(minMaxValue, data.DFChi2MinMax)
                                End If
                            Next groupNum
                        End If
                        ' Resid(ref) is positive only when the actual group is the reference, and
                        ' then the residuals are made negative.
                        If .Resid(data.RefGroup) > 0 Then
                            .ResidD = -.ResidD
                            .ResidP = -.ResidP
                        End If
                        minMaxValue = Math.Abs(.ResidD)
                        UpdateMinMax(minMaxValue, data.ResidDMinMax)
                        minMaxValue = Math.Abs(.ResidP)
                        UpdateMinMax(minMaxValue, data.ResidPMinMax)
                    Else
                        .ResidD = -1.7E+308
                        .ResidP = -1.7E+308
                    End If
                End With
            Next obsIndex

            ' LogLikeSat is LogLike + Deviance/2. If that comes out positive, it is set to 0 and
            ' Deviance is redefined as -2 LogLike.
            subModel.LogLikeSat = subModel.LogLike + subModel.Deviance / 2
            ' subModel.LogLike here is the log-likelihood from before the last loop iteration, as
            ' stored at the top of the loop.
            If subModel.LogLikeSat > 0 Then
                subModel.LogLikeSat = 0
                subModel.Deviance = -2 * subModel.LogLike
            End If

            'CORRELATION BETWEEN ACTUAL AND PREDICTED
            For groupNum = 1 To data.NumGroups
                ' These are the corrected sums of squares and cross products, with the total
                ' weight GroupWeights(0) from TallyObservations as divisor.
                ssPred = sumPred2(groupNum) - sumPred(groupNum) * sumPred(groupNum) / data.GroupWeights(0)
                ssActual = sumActual2(groupNum) - sumActual(groupNum) * sumActual(groupNum) / data.GroupWeights(0)
                crossProd = sumCross(groupNum) - sumPred(groupNum) * sumActual(groupNum) / data.GroupWeights(0)
                ' r is left at 0 for any group where either variance is zero.
                denom = Math.Sqrt(Math.Abs(ssPred * ssActual))
                If denom > 0 Then subModel.r(groupNum) = crossProd / denom
            Next groupNum
            ' ClassTable(0,0) is rebuilt as the sum of row margins, the total weight of classified
            ' positive-weight observations.
            data.ClassTable(0, 0) = 0
            For groupNum = 1 To data.NumGroups
                data.ClassTable(0, 0) = data.ClassTable(0, 0) + data.ClassTable(groupNum, 0)
            Next groupNum
        End If
    End Sub

    ''' <summary>
    ''' Sets up model from three rows of report cells and then always runs ExpandModelString. A
    ''' value of 0 to 4 in orderRow builds the default model through ModelInitializer. Any other
    ''' value takes the formula text from modelRow and the maximum order from maxOrderRow. Each
    ''' row's value is read from ParagraphValues(0).
    ''' </summary>
    Public Sub ConfigureModelFromRow(ByRef orderRow As Integer, ByRef maxOrderRow As Integer, ByRef modelRow As Integer, ByRef model As CategoryModels.MdlModelType, ByRef rows() As ReportTypes.CellRecord)
        'SET UP THE MODEL FROM THE SPECIFIED ROWS

        model.MaxOrder = CInt(rows(orderRow).ParagraphValues(0))

        ' The orderRow value chooses the path. For example, 2 builds the default model, while 5
        ' takes the formula text from modelRow.
        Select Case model.MaxOrder
            Case 0, 1, 2, 3, 4
                'BUILD THE DEFAULT MODEL
                ModelInitializer.BuildDefaultModel(model)
            ' MaxOrder is read first from orderRow and then replaced by the maxOrderRow value
            ' through MathHelper.ReadDouble.
            Case Else
                'COPY SPECIFIED MODEL TO INMODEL
                model.InModel = CStr(rows(modelRow).ParagraphValues(0))
                'FIND MAXIMUM ORDER
                model.MaxOrder = CInt(MathHelper.ReadDouble(rows(maxOrderRow).ParagraphValues(0)))
        End Select

        ' If MaxOrder is still 0 when expansion starts, ExpandModelString treats it as 10000.
        ' Errors come back through model.FormError.
        ExpandModelString(model)

    End Sub
End Module
End Namespace
