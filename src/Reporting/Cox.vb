Namespace Reporting
''' <summary>
''' Records of the Cox regression and of the log-linear and logistic analyses built like it.
''' </summary>
Partial Module Cox

    ''' <summary>
    ''' A fitted Cox model: coefficients (B) of the active terms (XDNum), their covariance (Var),
    ''' the score and information used by the Newton steps, and the residual ranges. Clone copies
    ''' the arrays, so a trial model can change on its own.
    ''' </summary>
    <Serializable()> Structure CoxModelType : Implements ICloneable
        ''' <summary>
        ''' A new array field added to this structure also needs its own line in Clone. Without it,
        ''' a cloned trial model shares that array with the model it came from, and changing one
        ''' changes the other.
        ''' </summary>
        Dim B() As Double
        Dim Convergence As Double
        Dim FP() As Double
        Dim FPP(,) As Double
        Dim Iterations As Integer
        Dim LLBest As Double
        Dim LogLike As Double
        Dim LogLike0 As Double
        ''' <summary>
        ''' MaxResidC, MaxResidD and MaxResidM are not arrays, so Clone gives them no separate step.
        ''' They reach the copy through the whole-value copy of Me, whatever MinMaxType holds.
        ''' </summary>
        Dim MaxResidC As CategoryModels.MinMaxType
        Dim MaxResidD As CategoryModels.MinMaxType
        Dim MaxResidM As CategoryModels.MinMaxType
        Dim MaxResidS() As CategoryModels.MinMaxType
        Dim MaxResidSS() As CategoryModels.MinMaxType
        Dim NumActiveXs As Integer
        Dim Var(,) As Double
        Dim XDNum() As Integer

        ''' <summary>
        ''' The clone is returned boxed as Object, so a caller gets a CoxModelType back with
        ''' CType(model.Clone(), CoxModelType) before using its fields.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            ' Assigning Me to a local copies every field of the structure. Array fields still
            ' point at the same storage as the original, which is why each array is cloned
            ' separately below.
            Dim copy As CoxModelType = Me
            ' The Nothing check skips arrays that were never allocated. Calling Clone on Nothing
            ' would throw, and the copy already holds Nothing for those fields from the assignment
            ' above.
            If B IsNot Nothing Then copy.B = CType(B.Clone, Double())
            If FP IsNot Nothing Then copy.FP = CType(FP.Clone, Double())
            ' Array.Clone on a two-dimensional Double array keeps both bounds and every element.
            ' The copied information matrix can therefore be changed by a Newton step without
            ' touching the original's FPP.
            If FPP IsNot Nothing Then copy.FPP = CType(FPP.Clone, Double(,))
            If MaxResidS IsNot Nothing Then copy.MaxResidS = CType(MaxResidS.Clone, CategoryModels.MinMaxType())
            If MaxResidSS IsNot Nothing Then copy.MaxResidSS = CType(MaxResidSS.Clone, CategoryModels.MinMaxType())
            If Var IsNot Nothing Then copy.Var = CType(Var.Clone, Double(,))
            If XDNum IsNot Nothing Then copy.XDNum = CType(XDNum.Clone, Integer())
            ' Every array field of the structure has been replaced by its own copy by this point.
            ' Changing an element of the result leaves this model unchanged.
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' One row of a Cox regression: times, censoring, weight, covariates and the residuals computed
    ''' for it.
    ''' </summary>
    <Serializable()> Structure CoxRegDataType : Implements ICloneable
        ''' <summary>
        ''' As with CoxModelType, each array field of a row (CI, ResidS, ResidSS, X, Xd, XDiff) is
        ''' cloned in Clone. A new array field needs a matching line there, or cloned rows will
        ''' share it.
        ''' </summary>
        Dim Alpha As Double
        ''' <summary>
        ''' Read as _records(i).Censor by the baseline hazard table. Only the value 0 appends the
        ''' censored marker to the row label. Any other value, such as 1 or 2, prints the label
        ''' unmarked.
        ''' </summary>
        Dim Censor As Integer
        Dim CI() As Integer
        ''' <summary>
        ''' Read as _records(i).DT by the baseline survival table. A record is printed only when
        ''' this is above zero, so rows with 0 or a negative value never appear there.
        ''' </summary>
        Dim DT As Integer
        ''' <summary>
        ''' Read as _records(i).ExpXB by the baseline hazard table. It is multiplied by H0 to give
        ''' the printed cumulative hazard. It is printed as stored and is not recomputed from Xb
        ''' there.
        ''' </summary>
        Dim ExpXB As Double
        Dim ExpXBR As Double
        ''' <summary>
        ''' Read as _records(i).H0 by both baseline tables. The hazard table multiplies it by ExpXB,
        ''' so H0 = 0.4 and ExpXB = 0.5 give 0.2. The survival table leaves its cell empty when it
        ''' is negative.
        ''' </summary>
        Dim H0 As Double
        ''' <summary>
        ''' Read as _records(_rowIndex).Order by the baseline hazard table when UseDataOrder is not
        ''' 1. The record at each position then names which record is printed in its place, so the
        ''' value must lie between 1 and the row count.
        ''' </summary>
        Dim Order As Integer
        Dim ResidC As Double
        Dim ResidD As Double
        Dim ResidM As Double
        Dim ResidM0 As Double
        Dim ResidS() As Double
        Dim ResidSS() As Double
        ''' <summary>
        ''' Read as _records(i).Row by the baseline hazard table. It becomes the first cell of each
        ''' printed row, with the censored marker appended when Censor is 0.
        ''' </summary>
        Dim Row As Integer
        ''' <summary>
        ''' Read as _records(i).Row1 by the baseline survival table. A record prints only when this
        ''' differs from Row1 of the last printed record. Equal values next to each other collapse
        ''' to one line, while equal values far apart can print twice.
        ''' </summary>
        Dim Row1 As Integer
        Dim Row2 As Integer
        ''' <summary>
        ''' Read as _records(i).S0 by the baseline survival table. A negative value prints as an
        ''' empty cell rather than a number.
        ''' </summary>
        Dim S0 As Double
        ''' <summary>
        ''' Read as _records(i).Time by both baseline tables and formatted with _labels(8) in each.
        ''' Both tables show time with the same format.
        ''' </summary>
        Dim Time As Double
        Dim Time0 As Double
        Dim Weight As Double
        Dim X() As Double
        Dim Xb As Double
        Dim Xd() As Double
        Dim XDiff() As Double

        ''' <summary>
        ''' Returns a boxed CoxRegDataType whose array fields are fresh copies. Scalar fields such
        ''' as Time, Censor and Weight come across in the value copy of Me.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim copy As CoxRegDataType = Me
            If CI IsNot Nothing Then copy.CI = CType(CI.Clone, Integer())
            If ResidS IsNot Nothing Then copy.ResidS = CType(ResidS.Clone, Double())
            If ResidSS IsNot Nothing Then copy.ResidSS = CType(ResidSS.Clone, Double())
            If X IsNot Nothing Then copy.X = CType(X.Clone, Double())
            If Xd IsNot Nothing Then copy.Xd = CType(Xd.Clone, Double())
            If XDiff IsNot Nothing Then copy.XDiff = CType(XDiff.Clone, Double())
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' Settings, counts and results of a log-linear, logistic or discriminant analysis run, shared
    ''' by the reports that use it.
    ''' </summary>
    <Serializable()> Structure InputData
        ''' <summary>
        ''' InputData has no Clone, so assigning it copies its scalar fields while its arrays stay
        ''' shared. ActiveTerms, Cutoffs, GroupWeights and the tables are all shared this way.
        ''' Changing an element through one copy shows in the other.
        ''' </summary>
        Dim ActiveTerms() As Integer
        Dim ActiveVar As Integer
        Dim ActiveX() As Integer
        Dim ActV As Integer
        Dim AdjustForPriors As Integer
        Dim Alpha As Double
        Dim AltAlpha As Double
        Dim AtLeastTotallyB As Integer
        Dim BlockCount As Integer
        Dim BlockIndex As Integer
        Dim BNV As Integer
        Dim CategoryNames() As String
        Dim CatVarCount As Integer
        Dim ChiSquare As Double
        Dim ChiSquareDf As Double
        Dim CIOffset As Integer
        Dim ClassificationTable1(,) As Double
        Dim ClassificationTable2(,) As Double
        Dim Classifier As SectionVariable.StorageType
        Dim ClassTable(,) As Double
        Dim ConEps As Double
        Dim ConfidenceText As String
        Dim ConstLev As String
        Dim ConstVar As Double
        Dim ContrastType As Integer
        Dim ControlGroup As Integer
        Dim ConvergenceTolerance As Double
        Dim CovariateCount As Integer
        Dim CriticalValue As Double
        Dim CurrentX As Integer
        Dim CutoffCounts(,,) As Double
        ''' <summary>
        ''' Exposed to the logistic reports as CutPoints. The count those reports get is NumCutoffs
        ''' + 1 rather than the length of this array.
        ''' </summary>
        Dim Cutoffs() As Double
        Dim DegreesOfFreedom As Double
        Dim DepVar As Integer
        Dim Deviance As Double
        Dim DFBetaMinMax() As CategoryModels.MinMaxType
        Dim DFCBarMinMax As CategoryModels.MinMaxType
        Dim DFChi2MinMax As CategoryModels.MinMaxType
        Dim DFCMinMax As CategoryModels.MinMaxType
        Dim DFDevMinMax As CategoryModels.MinMaxType
        Dim DoubleFlag As Integer
        Dim EMSMeans As Integer
        ''' <summary>
        ''' Exposed as CoefficientText, which hands out this array itself rather than a copy.
        ''' </summary>
        Dim Equations() As String
        Dim ErrorMessage As String
        Dim ExpCount As Integer
        Dim extraOrder As Integer
        Dim FactorCount As Integer
        Dim FactorIndex As Integer
        Dim FactorMissingCount As Integer
        Dim FAlpha As Double
        Dim FitStatistic As Double
        Dim flags() As Integer
        Dim FreqColumn As Integer
        Dim frequencies() As Double
        Dim FreqVar As Integer
        Dim FullMLogL As Double
        Dim GroupColumn As Integer
        ''' <summary>
        ''' The engine reads and writes this through NumGroups, so setting either name changes the
        ''' same value.
        ''' </summary>
        Dim GroupCount As Integer
        ''' <summary>
        ''' Stored as Integer but exposed as Double through Counts. That property builds a new array
        ''' on every read.
        ''' </summary>
        Dim GroupCounts() As Integer
        Dim GroupLabels() As String
        Dim GroupStats() As Double
        Dim GroupVarIndex As Integer
        ''' <summary>
        ''' Exposed as Weights, which returns this same array. Writing an element through Weights
        ''' changes GroupWeights here.
        ''' </summary>
        Dim GroupWeights() As Double
        Dim hasExtraFlag As Integer
        Dim HatMinMax As CategoryModels.MinMaxType
        Dim HessianDim As Integer
        Dim HideNotes As Integer
        Dim Hierarchy As Integer
        Dim HTNV As Integer
        Dim IDep As Integer
        Dim IError As Integer
        Dim ImportantDF As Double
        Dim ImportantNDF As Double
        Dim InterceptLogLike As Double
        Dim Iterations As Integer
        Dim IZ() As Integer
        Dim LabelColumn As Integer
        Dim LevelCount As Integer
        Dim LKDev As Double
        Dim LKDevI As Double
        Dim LogGroupWeights() As Double
        Dim LogLike As Double
        Dim LogLikeAll As Double
        Dim LogLikeFull As Double
        ''' <summary>
        ''' Exposed unchanged as NullLogLike for the logistic reports.
        ''' </summary>
        Dim LogLikeNull As Double
        Dim LogLikeResidual As Double
        Dim LogLikeSat As Double
        Dim LowLike As Double
        Dim ManualOverride As Integer
        Dim MaxChi2 As Double
        Dim MaxIterations As Integer
        Dim MaxLabelLength As Integer
        Dim MaxNameLen As Integer
        Dim MaxNameLength As Integer
        Dim MaxTermNameLen As Integer
        Dim MaxTerms As Integer
        Dim MaxXVar As Integer
        Dim Means(,) As Double
        Dim Median(,) As Double
        Dim Message As String
        Dim MinChi2 As Double
        Dim modelCode As Integer
        Dim ModelID As Integer
        Dim ModelLogLike As Double
        Dim ModelOption As Integer
        Dim ModelRSquared As Double
        Dim ModelTUCode As Integer
        Dim ModelType As Integer
        Dim ModLogLike As Double
        Dim N As Integer
        Dim NActiveXs As Integer
        Dim NAllVD1 As Integer
        Dim NameWidth As Integer
        Dim NBl As Integer
        Dim NBs As Integer
        Dim NDMCodes As Integer
        Dim NEffectTypes As Integer
        Dim NIN As Integer
        ''' <summary>
        ''' Kept as Double but exposed to the engine as the Integer NumObs. A fractional value here
        ''' is rounded on each read, and the engine can only store whole numbers back.
        ''' </summary>
        Dim Nobs As Double
        Dim NPred As Integer
        Dim NullsOption As Integer
        Dim NumCatVar As Integer
        ''' <summary>
        ''' Drives CutPointCount and CutoffCount. When Cutoffs exists, both report NumCutoffs + 1,
        ''' so 4 gives 5. When Cutoffs is Nothing they report 0, whatever this field holds.
        ''' </summary>
        Dim NumCutoffs As Integer
        Dim numExtraTerms As Integer
        Dim NumFactors As Integer
        Dim NumGroupsLess1 As Integer
        Dim numInteractions As Integer
        Dim NumModels As Integer
        Dim NumParameters As Integer
        Dim NumSolutions As Integer
        Dim NumSVR As Integer
        Dim NumX2Vars As Integer
        Dim numYVars As Integer
        Dim numZVars As Integer
        Dim NVarD1 As Integer
        Dim NvX As Integer
        Dim NXVars As Integer
        Dim OnVar As Integer
        Dim Options As SectionVariable.StorageType
        Dim Parallel As Integer
        Dim ParameterCount As Integer
        Dim paramTotal As Integer
        Dim PartUnb As Integer
        Dim PctPower As Double
        Dim PerfectLogLike As Double
        Dim PlotFlag As Integer
        Dim Precision As Integer
        Dim PriorEstimate As Double
        Dim Priors() As Double
        Dim Prob As Double
        Dim RandomCount As Integer
        Dim RandomIndex As Integer
        Dim Ratios2() As Double
        Dim Reduce As Integer
        Dim ReferenceCategory As Integer
        Dim ReferenceGroup As Integer
        Dim ReferenceIndex As Integer
        Dim RefGroup As Integer
        ''' <summary>
        ''' The engine reads this through the read-only Model property, which has no setter. Only
        ''' the reports assign ReportData itself.
        ''' </summary>
        Dim ReportData As CategoryModels.MdlModelType
        Dim ResidDMinMax As CategoryModels.MinMaxType
        Dim ResidMinMax As CategoryModels.MinMaxType
        Dim ResidPMinMax As CategoryModels.MinMaxType
        Dim ResidualFraction As Double
        Dim ResponseCount As Integer
        Dim ResponseIndex As Integer
        Dim ResponseVar As Integer
        Dim ResVar As Integer
        Dim RowWeights() As Double
        Dim RSq As Double
        Dim Rsquare As Double
        Dim RSquared As Double
        Dim SatLike As Double
        Dim SaveDFBeta As Integer
        Dim SavePred As Integer
        Dim ScaleStatistic As Double
        Dim SearchMethod As Integer
        Dim Settings As SectionVariable.StorageType
        Dim ShowReport As Integer
        ''' <summary>How the prior probabilities of the groups are taken (AnalysisReport's observation reader).</summary>
        Dim StatusText As String
        Dim Store As SectionVariable.StorageType
        Dim StoreInfo As SectionVariable.StorageType
        Dim StoreResults As Integer
        Dim StoreStartRow As Integer
        Dim SubRes As SectionVariable.StorageType
        Dim SubsetFlag As Integer
        Dim Summary As CategoryModels.MLCountType
        Dim TableColumns As Integer
        Dim targetVarIndex As Integer
        Dim TaxIdColumn As Integer
        Dim TheDF As Double
        Dim Toler As Integer
        Dim TotalFactors As Integer
        Dim TotallyUnb As Integer
        Dim totalVars As Integer
        Dim trendMode As Integer
        Dim useNotesFlag As Integer
        Dim UseRatios As Integer
        Dim Valid As Integer
        Dim ValidationCol As Integer
        Dim ValidationTable(,) As Double
        Dim WCol As Integer
        Dim WeightVar As Integer
        Dim WF As Integer
        Dim X2Const As Double
        Dim XNV As Integer
        Dim XVarCount As Integer
        Dim YCol As Integer
        Dim YColumn As Integer
        Dim ZValue As Double
        Dim modelSubtype As Integer
        Dim ObsWeights() As Double

        ''' <summary>
        ''' The fit engine (LogLinearModelHelpers) reads the model, the number of observations and
        ''' of groups under these names; the reports set them as ReportData, Nobs and GroupCount.
        ''' </summary>
        ReadOnly Property Model As CategoryModels.MdlModelType
            Get
                ' Returns ReportData as stored; there is no conversion or check.
                Return ReportData
            End Get
        End Property
        Property NumObs As Integer
            Get
                ' CInt rounds the Double to the nearest Integer, taking the even one on a tie.
                ' Nobs = 10.5 reads as 10 and 11.5 reads as 12. A value outside the Integer range
                ' throws OverflowException.
                Return CInt(Nobs)
            End Get
            Set(ByVal value As Integer)
                ' The Integer widens to Double without loss, so a value set here reads back
                ' unchanged through NumObs.
                Nobs = value
            End Set
        End Property
        Property NumGroups As Integer
            Get
                Return GroupCount
            End Get
            Set(ByVal value As Integer)
                ' GroupCount is the only storage; NumGroups keeps no separate copy.
                GroupCount = value
            End Set
        End Property

        ''' <summary>
        ''' The logistic reports read what the engine computes under these names: the groups'
        ''' weights and counts (GroupWeights, GroupCounts, index 0 the totals), the intercept-only
        ''' log-likelihood (LogLikeNull), the cutoffs of the classification table (Cutoffs, 1 To
        ''' NumCutoffs + 1) and the fitted equations (Equations).
        ''' </summary>
        ReadOnly Property Weights As Double()
            Get
                ' Returns the array reference, not a copy, and returns Nothing when GroupWeights
                ' has not been allocated.
                Return GroupWeights
            End Get
        End Property
        ReadOnly Property Counts As Double()
            Get
                ' An unallocated GroupCounts gives Nothing rather than an empty array. Readers
                ' must check for Nothing before indexing.
                If GroupCounts Is Nothing Then Return Nothing
                ' Array.ConvertAll builds a new Double array of the same length on every read.
                ' GroupCounts {30, 12, 18} gives {30.0, 12.0, 18.0}, and writing into the result
                ' never changes GroupCounts.
                Return Array.ConvertAll(GroupCounts, Function(count) CDbl(count))
            End Get
        End Property
        ReadOnly Property NullLogLike As Double
            Get
                ' Returns LogLikeNull as stored.
                Return LogLikeNull
            End Get
        End Property
        ReadOnly Property CutPoints As Double()
            Get
                ' Returns the Cutoffs array itself, so writes through CutPoints change the stored
                ' cutoffs.
                Return Cutoffs
            End Get
        End Property
        ReadOnly Property CutPointCount As Integer
            Get
                ' Returns 0 only when Cutoffs is Nothing. Otherwise it returns NumCutoffs + 1, so
                ' NumCutoffs = 9 gives 10, and the length of Cutoffs is not consulted.
                Return If(Cutoffs Is Nothing, 0, NumCutoffs + 1)
            End Get
        End Property
        ReadOnly Property CutoffCount As Integer
            Get
                ' Returns the same value as CutPointCount, so the two names always agree.
                Return CutPointCount
            End Get
        End Property
        ReadOnly Property CoefficientText As String()
            Get
                ' Returns the Equations array itself; an unset Equations gives Nothing.
                Return Equations
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Settings, counts and results of a Cox regression or survival analysis run, shared by the
    ''' reports that use it. Several reports keep the same item under names of their own.
    ''' </summary>
    <Serializable()> Structure RegressionProject
        ''' <summary>
        ''' Like InputData, this structure has no Clone. Copying it by assignment shares AvgVal,
        ''' InModel, MaxVal, MinVal, SigArray, Ss, TermIn and Xs between the copies.
        ''' </summary>
        Dim _adjustedValue As Double
        Dim AddCovariate As Integer
        Dim Adjustment As Double
        Dim Alpha As Double
        Dim Alpha1 As Integer
        Dim Alpha2 As Double
        Dim AlphaLevel As String
        Dim AnalysisVariableName As String
        Dim AnyPlots As Integer
        Dim AvgVal() As Double
        Dim B1 As String
        Dim B2 As String
        Dim BaselineState As Integer
        Dim BaselineType As Integer
        Dim BaseLogLike As Double
        Dim BaseValue As Double
        Dim BetaType As Integer
        Dim C1Value1 As Integer
        Dim C1VarNo1 As Integer
        Dim C2Value1 As Integer
        Dim C2VarNo1 As Integer
        Dim CaseCount As Double
        Dim CaseEntry As Integer
        Dim CaseFieldNumber As Integer
        Dim CaseQualifiers As Integer
        Dim CenCol As Integer
        Dim CensorArgIndex As Integer
        Dim CensorCode As Integer
        Dim CensorCol As Integer
        Dim CensoredCount As Integer
        Dim CensoredLabel As String
        Dim CensoredWeight As Double
        Dim CensorIndex As Integer
        Dim CensorLabel As String
        Dim CensorName As String
        Dim CensorOffVal As String
        Dim CensorOnVal As String
        Dim CensorType As Integer
        Dim CensorValue As String
        Dim CensorVar As Integer
        Dim CensorVarCount As Integer
        Dim CensorVarName As String
        Dim CensorVarNo As Integer
        Dim Centering As Integer
        Dim ColumnOption As Integer
        Dim ComputeNN As Integer
        Dim ConfidenceLabel As String
        Dim ConfidenceLimit As Double
        Dim ConfidenceText As String
        Dim ConfLevel As String
        Dim ConMtx As String
        Dim ConvergenceCriterion As Double
        Dim ConvergenceZero As Double
        Dim CurrentLogLike As Double
        Dim Data As CategoryModels.MdlModelType
        Dim DatabaseName As String
        Dim DataSet As CategoryModels.MdlModelType
        Dim DataSheet As Integer
        Dim DataSheetName As String
        Dim DecimalPlaces As Integer
        Dim DefaultCensor As Integer
        Dim DepIndex As Integer
        Dim DepLabel As String
        Dim DepVarNo As Integer
        Dim Design As CategoryModels.MdlModelType
        Dim DFError As Double
        Dim DFForm As Integer
        Dim DFNoValue As Double
        Dim DiagMtx As String
        Dim ELabel As String
        Dim EntryCount As Integer
        Dim EntryText As String
        Dim EntryTimeCol As Integer
        Dim EntryTimeColumn As Integer
        Dim EqualType As Integer
        Dim EquationType As Integer
        Dim Erow1 As Integer
        Dim ErrorFlag As Integer
        Dim ErrorFound As String
        Dim ErrorMessage As String
        Dim ErrorMsg As String
        Dim ErrorText As String
        Dim Evar As Integer
        Dim Events As Double
        ''' <summary>
        ''' Read as _analysis.ExtraHeader by the baseline survival table. Values other than 1,
        ''' including 2 or any other nonzero value, leave out the extra heading row.
        ''' </summary>
        Dim ExtraHeader As Integer
        Dim F As Integer
        Dim Factor2Label As Double
        Dim FailedCount As Integer
        Dim FailedLabel As String
        Dim FailedValue As String
        Dim FailedWeight As Double
        Dim FailureValue As String
        Dim FilterCount As Integer
        Dim FilteredRows As Integer
        Dim FilterNumber As Integer
        Dim FilterOption As Integer
        Dim FilterText As String
        Dim FinalLogLikelihood As Double
        Dim FirstCategoryVar As Integer
        Dim Fit As CategoryModels.MdlModelType
        Dim FixStrNames As String
        Dim FixUseF As Integer
        Dim FixUseR As Integer
        Dim FormError As String
        Dim Freq As Double
        Dim FreqIndex As Integer
        Dim FreqLabel As String
        Dim FrequencyCount As Integer
        Dim FrequencyText As String
        Dim FreqVarCount As Integer
        Dim FreqVarName As String
        Dim FreqVarNo As Integer
        Dim FullLogLike As Double
        Dim FullModel As CategoryModels.MdlModelType
        Dim FullRSquared As Double
        Dim GroupIndex As Integer
        Dim GroupLabel As String
        Dim Groups As Integer
        Dim GroupVarNo As Integer
        Dim Guess As Double
        Dim HideProgress As Integer
        Dim Hierarchy As Integer
        Dim IDVariable As String
        Dim Improvement As Double
        Dim IncludeSurvivalCurve As Integer
        Dim IndependentCount As Integer
        Dim IniBetas As String
        Dim IniBetasType As Integer
        Dim InModel() As Integer
        Dim InputType As Integer
        Dim intDistributionType As Integer
        Dim InteractionLevel As Integer
        Dim InteractionText As String
        Dim intPHNumCases As Integer
        Dim intPHNumCensoring As Integer
        Dim intPHNumMissing As Integer
        Dim IsOrdered As Integer
        Dim IterationCount As Integer
        Dim IterationLimit As Integer
        Dim Iterations As Integer
        Dim IterationsUsed As Integer
        Dim iTied As Integer
        Dim KeepOrder As Integer
        Dim LabelOption As Integer
        Dim LabelWidth As Integer
        Dim LastVarUsed As Integer
        Dim LastXEntered As Integer
        Dim LogLike As Double
        Dim LogLike0 As Double
        Dim LogLike1 As Double
        Dim LogLikeConst As Double
        Dim LogLikeFull As Double
        Dim LogLikelihood As Double
        Dim LogLikelihood0 As Double
        Dim LogLikelihoodChange As Double
        Dim LogLikeNull As Double
        Dim LogLikePH As Double
        Dim LowerLimit As Double
        Dim MainEffectCount As Double
        Dim MaxCensor As Double
        Dim MaxCensoredEndTime As Double
        Dim MaxCensoredTime As Double
        Dim MaxEntryTime As Double
        Dim MaxEntryTimeFailed As Double
        Dim MaxFailedTime As Double
        Dim MaxFailureEndTime As Double
        Dim MaxFailureTime As Double
        Dim MaxIter As Integer
        Dim MaxIterations As Integer
        Dim MaxLabelLength As Integer
        Dim MaxLevels As Integer
        Dim MaxNameLength As Integer
        Dim MaxNotCensor As Double
        Dim MaxNVar As Integer
        Dim MaxObservedTime As Double
        Dim MaxOutlier As Double
        Dim MaxRelativeChange As Double
        Dim MaxResidM0 As CategoryModels.MinMaxType
        Dim MaxSearch As Double
        Dim MaxStep As Integer
        Dim MaxStepHalvings As Integer
        Dim MaxT As Double
        Dim MaxT0 As Double
        Dim MaxTerms As Integer
        Dim MaxTime As Double
        Dim MaxTimeOfCensor As Double
        Dim MaxTimeOfDeath As Double
        Dim MaxVal() As Double
        Dim MaxValue1 As Double
        Dim MaxValue2 As Double
        Dim MaxVarNo As Integer
        Dim MaxX As Integer
        Dim Mdl As CategoryModels.MdlModelType
        Dim MeanIndex As Integer
        Dim MeanLabel As String
        Dim Means As Integer
        Dim MeanVarNo As Integer
        Dim MeanWeight As Double
        Dim MeanZ As Double
        Dim Method As String
        Dim MinAlpha As Double
        Dim MinCensor As Double
        Dim MinCensoredStartTime As Double
        Dim MinCensoredTime As Double
        Dim MinEntryTime As Double
        Dim MinEntryTimeFailed As Double
        Dim MinFailedTime As Double
        Dim MinFailureStartTime As Double
        Dim MinFailureTime As Double
        Dim MinNotCensor As Double
        Dim MinObservedTime As Double
        Dim MinOutlier As Double
        Dim MinPower As String
        Dim MinT As Double
        Dim MinT0 As Double
        Dim MinTime As Double
        Dim MinTimeOfCensor As Double
        Dim MinTimeOfDeath As Double
        Dim MinVal() As Double
        Dim MinValue1 As Double
        Dim MinValue2 As Double
        Dim MissingRows As Integer
        Dim Model As CategoryModels.MdlModelType
        Dim ModelCode As Integer
        Dim ModelDef As CategoryModels.MdlModelType
        Dim ModelHierarchy As Integer
        Dim ModelType As Integer
        Dim ModelWeight As Double
        Dim ModuleName As String
        Dim ModuleNumber As Integer
        Dim N1 As Integer
        Dim N2 As Integer
        Dim NameLen As Integer
        Dim NameWidth As Integer
        Dim NCases As Integer
        Dim NCen As Integer
        Dim NCensor As Integer
        Dim NDel As Integer
        Dim NestedModels As Integer
        Dim NF As Integer
        Dim NFail As Integer
        Dim NMiss As Integer
        Dim NoMainEffects As Integer
        Dim NOrder As Integer
        Dim NOut As Integer
        Dim NrowsH0 As Integer
        Dim Nt As CategoryModels.MLCountType
        Dim NTime As Integer
        Dim NullLogLike As Double
        Dim NullModelFlag As Integer
        Dim NullWeight As Double
        Dim NumActiveXs As Integer
        Dim NumAdjustVariables As Integer
        Dim NumBadCensor As Integer
        Dim NumberOfFixed As Integer
        Dim NumberOfRows As Integer
        Dim NumberOfStrata As Integer
        Dim NumC As Integer
        Dim NumCasesInTerm0 As Integer
        Dim NumCasesMissingInTerm0 As Integer
        Dim NumCats As Integer
        Dim NumCatVars As Integer
        Dim NumCensored As Integer
        Dim NumCharPerCol As Integer
        Dim NumCovariates As Integer
        Dim NumData As Integer
        Dim NumDeaths As Integer
        Dim NumDec As Integer
        Dim NumEvents As Integer
        Dim NumExtraRows As Integer
        Dim NumFactors As Integer
        Dim NumFailed As Integer
        Dim NumFailures As Integer
        Dim NumFilteredRows As Integer
        Dim NumFixedX As Integer
        Dim NumFreq As Integer
        Dim NumGAs As Integer
        Dim NumGroups As Integer
        Dim NumInteractions As Integer
        Dim NumIVF As Integer
        Dim NumIVNew As Integer
        Dim NumLT As Integer
        Dim NumMissingStatus As Integer
        Dim NumParams As Integer
        Dim NumRows As Integer
        Dim NumRowsFiltered As Integer
        Dim NumRowsMissing As Integer
        Dim NumSelected As Integer
        Dim NumSelectedVars As Integer
        Dim NumSSCurves As Integer
        Dim NumSteps As Integer
        Dim NumStrata As Integer
        Dim NumSubsets As Integer
        Dim NumTimeGroups As Integer
        Dim NumTimes As Integer
        Dim NumUniqueTimes As Integer
        Dim NumUsedRows As Integer
        Dim NumVariables As Integer
        Dim NumVars As Integer
        Dim NumVarsInModel As Integer
        Dim NumVrs As Integer
        Dim NumWeighted As Integer
        Dim NumX As Integer
        Dim NumXs As Integer
        Dim NumXsEntered As Integer
        Dim NumXVars As Integer
        Dim NumYCases As Integer
        Dim NumZ As Integer
        Dim NWeight As Integer
        Dim Obs As Double
        Dim OneSampleT As Integer
        Dim OutMethod As Integer
        Dim OutputFileName As String
        Dim OutputTime As String
        Dim P1 As String
        Dim P1Label As String
        Dim P1Value As Integer
        Dim P1VarNo As Integer
        Dim P2Label As String
        Dim PaneledMax As String
        Dim PaneledMin As String
        Dim PlotType As Integer
        Dim Power As Double
        Dim PowerAnalysis As Integer
        Dim PrecisionValue As Double
        Dim PrtPvals As String
        Dim Rcol1 As Integer
        Dim RecordCount As Integer
        Dim RefGroupDLN As Integer
        Dim RefGroupDLX As Integer
        Dim RelativeChange As Double
        Dim Report As CategoryModels.MdlModelType
        Dim ReportOrder As Integer
        Dim ReportStart As Integer
        Dim ReportType As Integer
        Dim ResidualFlag As Integer
        Dim Resp As Integer
        Dim Results As CategoryModels.MdlModelType
        Dim Rhat2 As Double
        ''' <summary>
        ''' Read as _analysis.RowCount by both baseline tables. When it exceeds
        ''' ReportSettings.MaxRows, neither table writes anything. Otherwise they read records 1 to
        ''' RowCount, and the hazard table sets the output width to 4 + RowCount, so 20 rows give
        ''' 24.
        ''' </summary>
        Dim RowCount As Integer
        Dim RowListValue As Double
        Dim RowOption As Integer
        Dim RowsExcluded As Integer
        Dim RowsFiltered As Integer
        Dim RowsMissing As Integer
        Dim RowSub As CategoryModels.MLCountType
        Dim RowsUsed As Integer
        Dim RowTotals As CategoryModels.MLCountType
        Dim RSquared As Double
        Dim RunList As String
        Dim Schedule As SectionVariable.StorageType
        Dim SchoenfeldOption As Integer
        Dim SchoenfeldScale As Double
        Dim SDIndex As Integer
        Dim SDLabel As String
        Dim SDVarNo As Integer
        Dim SearchMethod As Integer
        Dim SelectionMethod As Integer
        Dim SelectionMode As Integer
        Dim SePtLabel As String
        Dim SePtVar As Integer
        Dim SePtVrRow As Integer
        Dim ShowDetails As Integer
        Dim ShowExamples As Integer
        Dim ShowGStats As Integer
        Dim SigArray() As Double
        Dim SingleTermModels As CategoryModels.MdlModelType
        Dim SLabel As String
        Dim SourceName As String
        Dim SRow1 As Integer
        Dim Ss() As Integer
        Dim StartBetaOption As Integer
        Dim Status As Integer
        Dim StatusCode As Integer
        Dim StatusColumn As Integer
        Dim StatusVar As Integer
        Dim StepHalvings As Integer
        Dim STitle As String
        Dim STitle2 As String
        Dim Store As SectionVariable.StorageType
        Dim StoreVars As SectionVariable.StorageType
        Dim Strata As Integer
        Dim StrataAdj As Integer
        Dim StrataCount As Integer
        Dim StrataName As String
        Dim StrataNames As String
        Dim StrataSAdj As String
        Dim StrCensor As String
        Dim StrUncensor As String
        Dim SumCensor As Integer
        Dim SumCensored As Double
        Dim SumCensoredWeights As Double
        Dim SumDF As Integer
        Dim SumFail As Integer
        Dim SumFailureWeights As Double
        Dim SumFrequencies As Double
        Dim SumMissingWeights As Integer
        Dim SumT As Double
        Dim SumT2 As Double
        Dim SumTime0Weights As Double
        Dim SumTimeWeights As Double
        Dim SumWeights As Double
        Dim SumZ As Double
        Dim SVar As Integer
        Dim T0Sum As Double
        Dim T1 As Double
        Dim TailType As Integer
        Dim Tcol As Integer
        Dim TermIn() As Integer
        Dim TieMethod As Integer
        Dim TiesMethod As Integer
        Dim Time0Var As Integer
        Dim TimeCol As Integer
        Dim TimeColumn As Integer
        Dim TimeDepExpOption As Integer
        ''' <summary>
        ''' Read as _analysis.TimeLabel by the baseline hazard table. It is printed as is, without a
        ''' StringTable lookup, as the time heading in the third heading row.
        ''' </summary>
        Dim TimeLabel As String
        Dim TimeVar As Integer
        Dim TimeVariable As String
        Dim TimeVariableName As String
        Dim TimeVarName As String
        Dim Title1 As String
        Dim Title2 As String
        Dim TLabel As String
        Dim Tolerance As Integer
        Dim TotalCensored As Double
        Dim TotalDeaths As Double
        Dim TotalEntryTime As Double
        Dim TotalTime As Double
        Dim TotalTime0 As Double
        Dim TotalWeight As Double
        Dim Transformed As Integer
        Dim TranX As Integer
        Dim TSum As Double
        Dim Type As Integer
        Dim UpperLimit As Double
        ''' <summary>
        ''' Read as _analysis.UseDataOrder by the baseline hazard table. The default 0, like every
        ''' value except 1, prints rows in the order given by each record's Order field. Only 1
        ''' prints them as stored.
        ''' </summary>
        Dim UseDataOrder As Integer
        Dim UsedRows As Integer
        Dim UseFlag As Integer
        Dim VarCount As Integer
        Dim VariableName As String
        Dim VariableOrderFlag As Integer
        Dim VariableStrata As String
        Dim VarRatio As Double
        Dim VarS1 As Double
        Dim VarS2 As Double
        Dim W1 As String
        Dim W1Value As Integer
        Dim W1VarNo As Integer
        Dim Warning As String
        Dim Weight As Double
        Dim WeightCol As Integer
        Dim WeightColumn As Integer
        Dim WeightVar As Integer
        Dim WordWrapLength As Integer
        Dim XRowListValue As Double
        Dim Xs() As Integer
        Dim ZAlpha As Double
        Dim ZMultiplier As Double
        Dim ZValue As Double
    End Structure

    ''' <summary>
    ''' Declared by a report; nothing reads or writes its fields.
    ''' </summary>
    <Serializable()> NotInheritable Class SampleEntry
    End Class

End Module
End Namespace
