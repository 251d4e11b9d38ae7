Namespace Reporting
''' <summary>
''' Records of simple linear regression and of Deming (errors-in-variables) regression, with
''' the settings their reports read.
''' </summary>
Partial Module Regression

    ''' <summary>
    ''' Degrees of freedom used for the Deming t-values.
    ''' </summary>
    Public Enum DfKind
        ''' <summary>
        ''' Classic is the only member and equals 0, which is the default of an unset Enum field, so
        ''' a new DemingRegType already has Deming_DF_Type = Classic.
        ''' </summary>
        Classic = 0
    End Enum

    ''' <summary>
    ''' How X or Y is entered: one variable, or a list of variables (averaged per row). The
    ''' reports spell the two choices several ways.
    ''' </summary>
    Public Enum InputKind
        ''' <summary>
        ''' Names that share a value are the same value at run time. Column = Variables is True, a
        ''' Select Case can't tell them apart, and ToString or Enum.GetName on 0 returns one of the
        ''' seven names with no fixed choice.
        ''' </summary>
        SingleVariable = 0
        Column = 0
        Columns = 0
        IV = 0
        Variable = 0
        VariableInput = 0
        Variables = 0
        ''' <summary>
        ''' Value 1 covers the list forms. A comparison against VariableList also matches Rows,
        ''' Formula or MultipleVariables, and Enum.Parse of any of these names gives 1.
        ''' </summary>
        VariableList = 1
        MultipleVariables = 1
        Rows = 1
        Formula = 1
    End Enum

    ''' <summary>
    ''' How the measurement error of X or Y is entered.
    ''' </summary>
    Public Enum MeasErrorInputType
        ''' <summary>
        ''' StdDev is 0, so a field of this type that is never set reads as a standard deviation.
        ''' </summary>
        StdDev = 0
        Variance = 1
        VarianceRatio = 2
    End Enum

    ''' <summary>
    ''' Deming regression, or the closed-form fit with a fixed error ratio (orthogonal when the
    ''' ratio is 1).
    ''' </summary>
    Public Enum RegressionKind
        ''' <summary>
        ''' Deming is 0, so it is the value of Reg_Type in a DemingRegType that was never set.
        ''' </summary>
        Deming = 0
        ''' <summary>
        ''' Orthogonal, FixedRatio and Linear share 1, so a test against any one of them is True for
        ''' all three, and ToString may return any of the three names.
        ''' </summary>
        Orthogonal = 1
        FixedRatio = 1
        Linear = 1
    End Enum

    ''' <summary>
    ''' Standard errors of the Deming coefficients: None gives jackknife errors, the others the
    ''' closed-form ones.
    ''' </summary>
    Public Enum StdErrorKind
        ''' <summary>
        ''' None is 0, so a DemingRegType whose SE_Type is never set gets jackknife errors.
        ''' </summary>
        None = 0
        ''' <summary>
        ''' Ordinary, Standard and Analytic are one value, 1, and any of them selects the
        ''' closed-form errors.
        ''' </summary>
        Ordinary = 1
        Standard = 1
        Analytic = 1
    End Enum

    ''' <summary>
    ''' One group of a Deming regression: its rows (from index 1), summary statistics and fit.
    ''' </summary>
    <Serializable()> Structure DemingRegGroupType : Implements ICloneable
        ''' <summary>
        ''' In a Structure, Dim declares a public field. Numbers start at 0, and arrays stay Nothing
        ''' until something sizes them, such as Initialize or InitGroupMatrix.
        ''' </summary>
        Dim Beta() As Double
        Dim BetaError As Boolean
        Dim BetaLCL() As Double
        Dim BetaSE() As Double
        Dim BetaUCL() As Double
        Dim Corr As Double
        Dim COVD As Double
        Dim COVX As Double
        Dim COVY As Double
        Dim CusumPValue As Double
        Dim CusumZ As Double
        Dim DF As Double
        Dim Diff() As Double
        Dim DMaximum As Double
        Dim DMean As Double
        Dim DMedian As Double
        Dim DMinimum As Double
        Dim DQ1 As Double
        Dim DQ3 As Double
        Dim Iters As Integer
        Dim Lambda As Double
        Dim MaxCusum As Double
        Dim N As Integer
        Dim PValue() As Double
        Dim RawYResid() As Double
        Dim Row() As Integer
        Dim S2ex As Double
        Dim S2ey As Double
        Dim SDD As Double
        Dim SDX As Double
        Dim SDY As Double
        Dim StdErrD As Double
        Dim StdErrX As Double
        Dim StdErrY As Double
        Dim SumD As Double
        Dim SumWeights As Double
        Dim SumX As Double
        Dim SumXX As Double
        Dim SumY As Double
        Dim Tau As Double
        Dim TauLCL As Double
        Dim TauPVal As Double
        Dim TauUCL As Double
        Dim TauZ As Double
        Dim TStat() As Double
        Dim TValue_CI As Double
        Dim WeightedResid() As Double
        Dim Weights() As Double
        Dim X(,) As Double
        Dim XData() As Double
        Dim Xhat() As Double
        Dim XMax As Double
        Dim XMean As Double
        Dim XMedian As Double
        Dim XMin As Double
        Dim XQ1 As Double
        Dim XQ3 As Double
        Dim XResid() As Double
        Dim Y(,) As Double
        Dim YData() As Double
        Dim Yhat() As Double
        Dim YMax As Double
        Dim YMean As Double
        Dim YMedian As Double
        Dim YMin As Double
        Dim YPred_Data() As Double
        Dim YPred_X() As Double
        Dim YPredLCL_Data() As Double
        Dim YPredLCL_X() As Double
        Dim YPredSE_Data() As Double
        Dim YPredSE_X() As Double
        Dim YPredUCL_Data() As Double
        Dim YPredUCL_X() As Double
        Dim YQ1 As Double
        Dim YQ3 As Double
        Dim YResid() As Double

        ''' <summary>
        ''' Makes room for numRows rows: the X and Y values, their difference, weight and row
        ''' number, and each listed variable's value (X(j, row), Y(j, row)).
        ''' </summary>
        Sub Initialize(ByVal numRows As Integer, ByVal numYVars As Integer, ByVal numXVars As Integer)
            ' ReDim without Preserve discards earlier values, so calling Initialize a second time
            ' empties the group's row data. For example, numRows = 10 gives each array indices 0
            ' to 10, and rows are read from index 1.
            ReDim XData(numRows), YData(numRows), Diff(numRows), Weights(numRows), Row(numRows)
            ' With numRows = 10 and numXVars = 2, X runs 0 to 2 by 0 to 10, which is 33 cells. The
            ' first index picks the listed variable and the second picks the row.
            ReDim X(numXVars, numRows), Y(numYVars, numRows)
        End Sub

        ''' <summary>
        ''' Makes room for the fit of the N rows read: intercept and slope (index 0 and 1) with
        ''' their errors and tests, and the fitted values and residuals per row.
        ''' </summary>
        Sub InitGroupMatrix(ByVal numYVars As Integer, ByVal numXVars As Integer)
            ' ReDim(1) gives two slots, 0 for the intercept and 1 for the slope, each reset to 0.
            ReDim Beta(1), BetaSE(1), BetaLCL(1), BetaUCL(1), PValue(1), TStat(1)
            ' These are sized from the N field rather than from an argument, so N must hold the
            ' row count before this call. N = 10 gives 11 slots (0 to 10), and N = 0 leaves only
            ' slot 0.
            ReDim Xhat(N), Yhat(N), XResid(N), YResid(N), RawYResid(N), WeightedResid(N)
            ' These have the same length as Yhat, so index k in each refers to the same row.
            ReDim YPred_Data(N), YPredSE_Data(N), YPredLCL_Data(N), YPredUCL_Data(N)
        End Sub

        ''' <summary>
        ''' Being Friend, Clone is reachable from other assemblies only through ICloneable. The
        ''' result is a boxed copy that callers unbox with CType, as DemingRegType.Clone does.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            ' Assigning Me copies each scalar field but copies arrays only as references. Until
            ' the lines below run, the copy and Me share every array.
            Dim copy As DemingRegGroupType = Me
            ' Each array that exists is replaced by its own Clone, so changes to the copy don't
            ' reach the original. An array that is Nothing stays Nothing in the copy.
            If Beta IsNot Nothing Then copy.Beta = CType(Beta.Clone, Double())
            If BetaLCL IsNot Nothing Then copy.BetaLCL = CType(BetaLCL.Clone, Double())
            If BetaSE IsNot Nothing Then copy.BetaSE = CType(BetaSE.Clone, Double())
            If BetaUCL IsNot Nothing Then copy.BetaUCL = CType(BetaUCL.Clone, Double())
            If Diff IsNot Nothing Then copy.Diff = CType(Diff.Clone, Double())
            If PValue IsNot Nothing Then copy.PValue = CType(PValue.Clone, Double())
            If RawYResid IsNot Nothing Then copy.RawYResid = CType(RawYResid.Clone, Double())
            If Row IsNot Nothing Then copy.Row = CType(Row.Clone, Integer())
            If TStat IsNot Nothing Then copy.TStat = CType(TStat.Clone, Double())
            If WeightedResid IsNot Nothing Then copy.WeightedResid = CType(WeightedResid.Clone, Double())
            If Weights IsNot Nothing Then copy.Weights = CType(Weights.Clone, Double())
            ' Array.Clone on a two-dimensional array copies every cell and keeps its bounds, so
            ' X(j, row) indexes the same way in both.
            If X IsNot Nothing Then copy.X = CType(X.Clone, Double(,))
            If XData IsNot Nothing Then copy.XData = CType(XData.Clone, Double())
            If Xhat IsNot Nothing Then copy.Xhat = CType(Xhat.Clone, Double())
            If XResid IsNot Nothing Then copy.XResid = CType(XResid.Clone, Double())
            If Y IsNot Nothing Then copy.Y = CType(Y.Clone, Double(,))
            If YData IsNot Nothing Then copy.YData = CType(YData.Clone, Double())
            If Yhat IsNot Nothing Then copy.Yhat = CType(Yhat.Clone, Double())
            If YPred_Data IsNot Nothing Then copy.YPred_Data = CType(YPred_Data.Clone, Double())
            If YPred_X IsNot Nothing Then copy.YPred_X = CType(YPred_X.Clone, Double())
            If YPredLCL_Data IsNot Nothing Then copy.YPredLCL_Data = CType(YPredLCL_Data.Clone, Double())
            If YPredLCL_X IsNot Nothing Then copy.YPredLCL_X = CType(YPredLCL_X.Clone, Double())
            If YPredSE_Data IsNot Nothing Then copy.YPredSE_Data = CType(YPredSE_Data.Clone, Double())
            If YPredSE_X IsNot Nothing Then copy.YPredSE_X = CType(YPredSE_X.Clone, Double())
            If YPredUCL_Data IsNot Nothing Then copy.YPredUCL_Data = CType(YPredUCL_Data.Clone, Double())
            If YPredUCL_X IsNot Nothing Then copy.YPredUCL_X = CType(YPredUCL_X.Clone, Double())
            If YResid IsNot Nothing Then copy.YResid = CType(YResid.Clone, Double())
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' A Deming regression: its settings, variables and groups (from index 1).
    ''' </summary>
    <Serializable()> Structure DemingRegType : Implements ICloneable
        Dim Alpha_CI As Double
        Dim Alpha_Test As Double
        Dim AlphaCIStr As String
        Dim AlphaTStr As String
        Dim ConvergenceZero As Double
        Dim Deming_DF_Type As DfKind
        ''' <summary>
        ''' The elements are structures. Group(i).Initialize(...) changes the stored group, but a
        ''' local variable taken from Group(i) is a separate copy whose changes never reach the
        ''' array.
        ''' </summary>
        Dim Group() As DemingRegGroupType
        Dim GroupingLabels() As String
        Dim GroupingLevels() As String
        Dim GroupingVars() As Factors.FactorType
        Dim MaxIters As Integer
        Dim MissingCount As Integer
        Dim NumGroupingLevels As Integer
        Dim NumGroupingVars As Integer
        Dim NumRowsProcessed As Integer
        Dim NumXPredVals As Integer
        Dim NumXVars As Integer
        Dim NumYVars As Integer
        Dim Reg_Type As RegressionKind
        Dim SE_Type As StdErrorKind
        Dim X_InputType As InputKind
        Dim X_MeasError As Double
        Dim X_MeasErrorInputType As MeasErrorInputType
        Dim XPredVals() As Double
        Dim XVars() As Factors.FactorType
        Dim Y_InputType As InputKind
        Dim Y_MeasError As Double
        Dim Y_MeasErrorInputType As MeasErrorInputType
        Dim YVars() As Factors.FactorType

        ''' <summary>
        ''' A copy whose groups and lists can change on their own.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            ' This copies the scalar settings. Group and the lists still point at Me's arrays
            ' until they are replaced below.
            Dim copy As DemingRegType = Me
            If Group IsNot Nothing Then
                ' Group.Clone makes a new array of group structures, but each copied group still
                ' shares its inner arrays with the original, so the loop below replaces every
                ' element with its own deep Clone. Without the loop, changing
                ' copy.Group(1).Beta(1) would also change the original's slope.
                copy.Group = CType(Group.Clone, DemingRegGroupType())
                ' The loop covers index 0 too, although groups are read from index 1.
                For i As Integer = 0 To Group.Length - 1
                    ' Group(i).Clone returns Object, so CType unboxes it back to the structure
                    ' before it is stored.
                    copy.Group(i) = CType(Group(i).Clone, DemingRegGroupType)
                Next
            End If
            ' String elements can't change in place, so a one-level copy of these arrays is enough
            ' to keep copy and original apart.
            If GroupingLabels IsNot Nothing Then copy.GroupingLabels = CType(GroupingLabels.Clone, String())
            If GroupingLevels IsNot Nothing Then copy.GroupingLevels = CType(GroupingLevels.Clone, String())
            ' Array.Clone goes one level deep, so anything the FactorType elements themselves
            ' refer to is not copied.
            If GroupingVars IsNot Nothing Then copy.GroupingVars = CType(GroupingVars.Clone, Factors.FactorType())
            If XPredVals IsNot Nothing Then copy.XPredVals = CType(XPredVals.Clone, Double())
            If XVars IsNot Nothing Then copy.XVars = CType(XVars.Clone, Factors.FactorType())
            If YVars IsNot Nothing Then copy.YVars = CType(YVars.Clone, Factors.FactorType())
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' Durbin-Watson test of serial correlation of the residuals.
    ''' </summary>
    <Serializable()> Structure DurbinWatsonType
        Dim DW As Double
        Dim MaxN As Integer
        Dim NegProb As Double
        Dim PosProb As Double
        Dim XType As Integer
    End Structure

    ''' <summary>
    ''' Results of a test of two correlation matrices, and the significance level settings.
    ''' </summary>
    <Serializable()> Structure LinRegOptionSet
        ''' <summary>
        ''' All fields are numbers, so assigning this record copies it whole and nothing is shared.
        ''' </summary>
        Dim DenominatorProb As Double
        Dim DenominatorStat As Double
        Dim DimCount As Integer
        Dim Estimate As Double
        Dim FProb As Double
        Dim FRatio As Double
        Dim NumeratorProb As Double
        Dim NumeratorStat As Double
        Dim PageFlag As Integer
        Dim ProbLevel1 As Double
        Dim ProbLevel2 As Double
        Dim PValue As Double
        Dim SampleSize As Integer
        Dim Statistic1 As Double
        Dim Statistic2 As Double
        Dim TermCount As Integer
        Dim TestStatistic As Double
        Dim Threshold As Double
        Dim vDfe As Double
        Dim vDfU As Double
    End Structure

    ''' <summary>
    ''' One term of a ranked list: count, interval, test statistic and mean.
    ''' </summary>
    <Serializable()> Structure RegressionTerm
        Dim Count As Integer
        Dim LowerLimit As Double
        Dim MeanValue As Double
        Dim TestStat As Double
        Dim UpperLimit As Double
    End Structure

    ''' <summary>
    ''' A simple linear regression of Y on X: sums (XX holds the cross products of the
    ''' intercept, X and Y), coefficients (index 0 intercept, 1 slope), tests, residual summaries
    ''' and the report formats (Fmt*, and Dbl, the cell kind of formatted numbers).
    ''' </summary>
    <Serializable()> Structure LinRegType : Implements ICloneable
        ''' <summary>
        ''' Dim fields in a Structure are public and start at 0 or Nothing. N is a Double here,
        ''' while the Deming group's N is an Integer.
        ''' </summary>
        Dim AD As Double
        Dim ADProb As Double
        Dim AllRows As Integer
        Dim Alpha As Double
        Dim Alpha1 As Double
        Dim AlphaCL As String
        Dim AlphaStr As String
        Dim AX() As Double
        Dim Axx() As Double
        Dim Beta() As Double
        Dim BetaLCL() As Double
        Dim BetaUCL() As Double
        Dim BT As BootSettings.BootType
        Dim BXY() As Double
        Dim BYX() As Double
        Dim Collab() As String
        Dim Corr As Double
        Dim CorrLCL As Double
        Dim CorrUCL As Double
        Dim CV As Double
        Dim Dbl As Integer
        Dim Decision() As String
        Dim Det As Double
        ''' <summary>Determinant of the X and Y sums of squares and products, for the confidence ellipse.</summary>
        Dim DetXY As Double
        Dim df As Double
        Dim DFLOF As Double
        Dim DFT As Double
        ''' <summary>
        ''' DurbinWatsonType has only numeric fields, so the plain copy that Clone makes of this
        ''' field shares nothing with the original.
        ''' </summary>
        Dim DW As DurbinWatsonType
        Dim F_V As Integer
        Dim Fcrit As Double
        Dim FmtB As String
        Dim FmtMat As String
        Dim FmtPr As String
        Dim FmtR2 As String
        Dim FmtRes As String
        Dim FmtSE As String
        Dim FmtSS As String
        Dim FmtStd As String
        Dim FmtT As String
        Dim FmtX As String
        Dim FmtY As String
        Dim FormError As String
        Dim FP As Integer
        Dim FProb As Double
        Dim FRatio As Double
        Dim HMinMax As Integer
        Dim LevGroups As Integer
        ''' <summary>
        ''' Clone copies Loess, LT, S, BT and the Max records by assignment alone. If any of their
        ''' types holds arrays or is a class, those parts stay shared with the original.
        ''' </summary>
        Dim Loess As PatternCatalog.LoessType
        Dim LOFMS As Double
        Dim LOFSS As Double
        Dim LT As Boundaries.EqualVarianceType
        Dim Max() As Double
        Dim MaxColUsed As Integer
        Dim MaxCooksD As CategoryModels.MinMaxType
        Dim MaxDFBeta As CategoryModels.MinMaxType
        Dim MaxDffits As CategoryModels.MinMaxType
        Dim MaxHat As CategoryModels.MinMaxType
        Dim MaxResid As CategoryModels.MinMaxType
        Dim MaxRstudent As CategoryModels.MinMaxType
        Dim MaxStdResid As CategoryModels.MinMaxType
        Dim Mean() As Double
        Dim Min() As Double
        Dim MSE As Double
        Dim MSEtotal As Double
        Dim N As Double
        Dim NInV As Integer
        Dim NOh As Integer
        Dim NoInt As Integer
        Dim Notes As Integer
        Dim NP As Integer
        Dim NP1 As Integer
        Dim NPredOnly As Integer
        Dim NRandTest As Integer
        Dim Nrows As Integer
        Dim NRowsEst As Integer
        Dim NRowsUsed As Integer
        Dim NumFMiss As Integer
        Dim NumXMiss As Integer
        Dim NV As Integer
        Dim NXVals As Integer
        Dim NY As Integer
        Dim Oh() As Integer
        Dim P As Integer
        Dim PictureSizeFlag As Integer
        Dim PictureSizeXY As Integer
        Dim Power() As Double
        Dim Press As Double
        Dim PressAbs As Double
        Dim PressR2 As Double
        Dim ProbRand As Double
        Dim ProbRandN As Integer
        Dim PureErrorDF As Double
        Dim PureErrorF As Double
        Dim PureErrorMS As Double
        Dim PureErrorNG As Integer
        Dim PureErrorPr As Double
        Dim PureErrorSS As Double
        Dim R2 As Double
        Dim R2LCL As Double
        Dim R2UCL As Double
        Dim RBar As Double
        Dim ResidAbs As Double
        Dim ResidFlag As Integer
        Dim RootMSE As Double
        Dim RowComplete() As Integer
        Dim RowUsed() As Integer
        Dim S As SectionVariable.StorageType
        Dim SampleSize As Integer
        Dim SDX As Double
        Dim SDY As Double
        Dim SXX As Double
        Dim SXY As Double
        Dim SYY As Double
        Dim SeBeta() As Double
        Dim Spearman As Double
        Dim SSE As Double
        Dim SSM As Double
        Dim SSR As Double
        Dim SST As Double
        Dim StdBeta() As Double
        Dim SumWeights As Double
        Dim SWilk As Double
        Dim SWilkProb As Double
        Dim TCrit As Double
        Dim TProb() As Double
        Dim TValue() As Double
        Dim Vars() As Factors.FactorType
        ''' <summary>
        ''' Vc, XX and XXI are two-dimensional, and Clone copies every cell of each and keeps its
        ''' bounds.
        ''' </summary>
        Dim Vc(,) As Double
        ''' <summary>
        ''' Vt is typed as DataTypes.ValueType, not System.ValueType, and Clone copies this array
        ''' one level deep.
        ''' </summary>
        Dim Vt() As DataTypes.ValueType
        Dim Warning As String
        Dim WP As Integer
        Dim Wv As Integer
        Dim Xp As Integer
        Dim XV As Integer
        Dim XVals() As Double
        Dim XX(,) As Double
        Dim XXI(,) As Double
        Dim Yp As Integer
        Dim YV As Integer
        Dim YVars() As Factors.FactorType
        Dim ZWarn As Integer
        ''' <summary>The squared critical value that scales the confidence ellipse.</summary>
        Dim t2 As Double

        ''' <summary>
        ''' A copy whose arrays can change on their own. Nested records are plain copies.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            ' Assigning Me copies all scalars and nested records. Each array reference stays
            ' shared until the matching line below swaps in a clone, and arrays that are Nothing
            ' remain Nothing.
            Dim copy As LinRegType = Me
            If AX IsNot Nothing Then copy.AX = CType(AX.Clone, Double())
            If Axx IsNot Nothing Then copy.Axx = CType(Axx.Clone, Double())
            If Beta IsNot Nothing Then copy.Beta = CType(Beta.Clone, Double())
            If BetaLCL IsNot Nothing Then copy.BetaLCL = CType(BetaLCL.Clone, Double())
            If BetaUCL IsNot Nothing Then copy.BetaUCL = CType(BetaUCL.Clone, Double())
            If BXY IsNot Nothing Then copy.BXY = CType(BXY.Clone, Double())
            If BYX IsNot Nothing Then copy.BYX = CType(BYX.Clone, Double())
            ' Collab and Decision hold strings, which can't change in place, so cloning the array
            ' alone separates copy and original.
            If Collab IsNot Nothing Then copy.Collab = CType(Collab.Clone, String())
            If Decision IsNot Nothing Then copy.Decision = CType(Decision.Clone, String())
            If Max IsNot Nothing Then copy.Max = CType(Max.Clone, Double())
            If Mean IsNot Nothing Then copy.Mean = CType(Mean.Clone, Double())
            If Min IsNot Nothing Then copy.Min = CType(Min.Clone, Double())
            If Oh IsNot Nothing Then copy.Oh = CType(Oh.Clone, Integer())
            If Power IsNot Nothing Then copy.Power = CType(Power.Clone, Double())
            If RowComplete IsNot Nothing Then copy.RowComplete = CType(RowComplete.Clone, Integer())
            If RowUsed IsNot Nothing Then copy.RowUsed = CType(RowUsed.Clone, Integer())
            If SeBeta IsNot Nothing Then copy.SeBeta = CType(SeBeta.Clone, Double())
            If StdBeta IsNot Nothing Then copy.StdBeta = CType(StdBeta.Clone, Double())
            If TProb IsNot Nothing Then copy.TProb = CType(TProb.Clone, Double())
            If TValue IsNot Nothing Then copy.TValue = CType(TValue.Clone, Double())
            ' Vars and YVars are cloned one level deep, so anything the FactorType elements refer
            ' to remains shared.
            If Vars IsNot Nothing Then copy.Vars = CType(Vars.Clone, Factors.FactorType())
            If Vc IsNot Nothing Then copy.Vc = CType(Vc.Clone, Double(,))
            If Vt IsNot Nothing Then copy.Vt = CType(Vt.Clone, DataTypes.ValueType())
            If XVals IsNot Nothing Then copy.XVals = CType(XVals.Clone, Double())
            If XX IsNot Nothing Then copy.XX = CType(XX.Clone, Double(,))
            If XXI IsNot Nothing Then copy.XXI = CType(XXI.Clone, Double(,))
            If YVars IsNot Nothing Then copy.YVars = CType(YVars.Clone, Factors.FactorType())
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' Values and diagnostics of one row of a regression report. The limits hold a lower and
    ''' upper limit with their standard error.
    ''' </summary>
    <Serializable()> Structure RowData
        ''' <summary>
        ''' RowData has no Clone. Assigning one RowData to another copies the numbers and
        ''' ConLimitType fields by assignment, but the DF, DfBetas and Sums arrays end up shared by
        ''' both.
        ''' </summary>
        Dim AdjustedPrediction As Double
        Dim BandLimits As ClusterModel.ConLimitType
        Dim BandStdError As Double
        Dim CalibrationInterval As ClusterModel.ConLimitType
        Dim CaseFrequency As Double
        Dim ConfidenceBand As ClusterModel.ConLimitType
        Dim Cook As Double
        Dim CooksD As Double
        Dim CovRatio As Double
        Dim DeletedMSE As Double
        ''' <summary>
        ''' DF, DfBetas and Sums start as Nothing and must be sized before any element is written.
        ''' </summary>
        Dim DF() As Double
        Dim DfBetas() As Double
        Dim Dffits As Double
        Dim EllipseLimits As ClusterModel.ConLimitType
        Dim Frequency As Double
        Dim FrequencyWeights As Double
        Dim Fval As Double
        Dim Hat As Double
        Dim IndividualLimits As ClusterModel.ConLimitType
        Dim InverseIndividualLimits As ClusterModel.ConLimitType
        Dim InverseLimits As ClusterModel.ConLimitType
        Dim InverseMeanLimits As ClusterModel.ConLimitType
        Dim InversePrediction As Double
        Dim Leverage As Double
        Dim LM As Double
        Dim MeanBand As ClusterModel.ConLimitType
        Dim MeanInterval As ClusterModel.ConLimitType
        Dim MeanLimits As ClusterModel.ConLimitType
        Dim Predicted As Double
        Dim PredictedInterval As ClusterModel.ConLimitType
        Dim PredictedX As Double
        Dim PredictedXY As Double
        Dim PredictedYX As Double
        Dim PredictionBand As ClusterModel.ConLimitType
        Dim PredictionLimits As ClusterModel.ConLimitType
        Dim PressResidual As Double
        Dim ResidSD As Double
        Dim Residual As Double
        Dim RStudent As Double
        Dim SelectedItem As Double
        Dim SimultaneousLimits As ClusterModel.ConLimitType
        Dim State As Double
        Dim StdErrResid As Double
        Dim StdResid As Double
        Dim StdResidual As Double
        Dim StudentizedResidual As Double
        Dim Sums() As Double
        Dim UM As Double
        Dim Weight As Double
        Dim Wval As Double
        Dim X As Double
        Dim XIndividualLimits As ClusterModel.ConLimitType
        Dim XM As ClusterModel.ConLimitType
        Dim XMeanLimits As ClusterModel.ConLimitType
        Dim XP As Double
        Dim XPredicted As Double
        Dim XT As ClusterModel.ConLimitType
        Dim XV As Double
        Dim Xval As Double
        Dim XValue As Double
        Dim XValues As Double
        Dim Y As Double
        Dim YE As Double
        Dim YM As ClusterModel.ConLimitType
        Dim YP As ClusterModel.ConLimitType
        Dim YS As ClusterModel.ConLimitType
        Dim YV As Double
        Dim Yval As Double
        Dim YValue As Double
        Dim YVector As Double
    End Structure

End Module
End Namespace
