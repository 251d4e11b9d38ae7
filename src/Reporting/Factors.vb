Namespace Reporting
Partial Module Factors

    ''' <summary>
    ''' Counts and labels of one analysis of variance or table model: its factors, terms, groups and
    ''' observations, the error degrees of freedom and the page being written.
    ''' </summary>
    Public Structure AnalysisModel
        Public Alpha As Double
        Public Caption As String
        Public CellCount As Integer
        Public CodeTitle As String
        Public CodeValue1 As Integer
        Public CodeValue2 As Integer
        Public CountObservations As Integer
        Public CovariateCount As Integer
        Public EffectiveN As Integer
        Public ErrorDF As Double
        Public ErrorFormula As String
        Public FactorCount As Integer
        Public FixedCount As Integer
        Public GroupCount As Integer
        Public GroupLabel As String
        Public ItemCount As Integer
        Public IterationCount As Integer
        Public LabelCount As Integer
        Public ListCount As Integer
        Public MissingCount As Integer
        Public ModelCount As Integer
        Public Name As String
        Public NObs As Integer
        Public NumBetweenFactors As Integer
        Public NumCovariates As Integer
        Public NumericCount As Integer
        Public NumFactors As Integer
        Public NumGroups As Integer
        Public NumGroupVars As Integer
        Public NumRowsFilled As Integer
        Public NumSources As Integer
        Public NumSubjects As Integer
        Public NumTerms As Integer
        Public NumWithinFactors As Integer
        Public ObservationCount As Integer
        Public OutVarNum As Integer
        Public PageNumber As Integer
        Public RowCount As Integer
        Public StartOffset As Integer
        Public SumTerm As Integer
        Public SumWt As Integer
        Public SumWt2 As Integer
        Public TermCount As Integer
        Public TermLabelStyle As Integer
        Public TermLength As Integer
        Public Title As String
        Public TitleMode As Integer
        Public TotalCount As Integer
        Public ValidCount As Integer
        Public VarCount As Integer
        Public VariableCount As Integer
    End Structure

    ''' <summary>
    ''' Coding of a class (categorical) variable in a mixed model: the coding type, the base level
    ''' and, for custom coding, the contrast weights Cust1 and Cust2 with their counts.
    ''' </summary>
    <Serializable()> Public Structure ClassItemType : Implements ICloneable
        Public Base As String
        Public BaseId As Integer
        Public C_Type As Integer
        Public Cat() As String
        Public Cust1() As Double
        Public Cust2() As Double
        Public NCust1 As Integer
        Public NCust2 As Integer
        Public NumCat As Integer

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As ClassItemType = Me
            If Cat IsNot Nothing Then copy.Cat = CType(Cat.Clone(), String())
            If Cust1 IsNot Nothing Then copy.Cust1 = CType(Cust1.Clone(), Double())
            If Cust2 IsNot Nothing Then copy.Cust2 = CType(Cust2.Clone(), Double())
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' One printed row of a stem-and-leaf plot; the Left and Right members hold the two sides of a
    ''' back-to-back plot.
    ''' </summary>
    Public Structure FactorRow
        Public Count As Integer
        Public Depth As String
        Public Leaves As String
        Public LeftLeaves As String
        Public LeftLength As Integer
        Public RightLeaves As String
        Public RightLength As Integer
        Public Stem As String
    End Structure

    ''' <summary>
    ''' A variable as an analysis uses it: the variable itself (Var), its name and label, how it
    ''' enters the model and, for a reference level, Ref, which holds the level as text or as a
    ''' number.
    ''' </summary>
    <Serializable()> Public Structure FactorType : Implements ICloneable
        Public C() As Object
        Public C_Type As Integer
        Public CatVarIdUsed As Integer
        Public CI() As Integer
        Public CIS() As Double
        ''' <summary>Coding of each level (row) in the model's columns for this variable.</summary>
        Public Contrast(,) As Double
        Public DecimalPlaces As Integer
        Public Fixed As Integer
        Public inputtype As Integer
        Public IntervalMin As Double
        Public IntervalWidth As Double
        Public Levels() As Integer
        Public Mean As Double
        Public MeanCnt As Double
        Public MxM As MxMType
        Public NumCs As Integer
        Public NumIntervals As Integer
        Public NumLevels As Integer
        Public Ref As Object
        Public RefFlag As Integer
        Public RefIndex As Integer
        Public SubjectType As Integer
        Public UpperLimits As String
        Public Var As DataTypes.ValueType
        Public Varin As Integer
        Public VarLabel As String
        Public VarName As String

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As FactorType = Me
            If C IsNot Nothing Then copy.C = CType(C.Clone, Object())
            If CI IsNot Nothing Then copy.CI = CType(CI.Clone, Integer())
            If CIS IsNot Nothing Then copy.CIS = CType(CIS.Clone, Double())
            If Contrast IsNot Nothing Then copy.Contrast = CType(Contrast.Clone, Double(,))
            If Levels IsNot Nothing Then copy.Levels = CType(Levels.Clone, Integer())
            copy.MxM = CType(MxM.Clone(), MxMType)
            copy.Var = CType(Var.Clone(), DataTypes.ValueType)
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' Counts and sums per group and cell of a marker plot.
    ''' </summary>
    Public Structure MarkerData
        Public Counts(,,) As Double
        Public Group As Integer
        Public Sums(,,) As Double
    End Structure

    ''' <summary>
    ''' Mixed-model settings of a variable: its class coding and its covariance structure.
    ''' </summary>
    <Serializable()> Public Structure MxMType : Implements ICloneable
        Public Class_Item As ClassItemType
        Public COV As String

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As MxMType = Me
            copy.Class_Item = CType(Class_Item.Clone(), ClassItemType)
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' A stem-and-leaf plot being built: its rows, the stem and leaf units, and the outliers shown
    ''' beyond each end.
    ''' </summary>
    Public Structure PlotState
        Public FenceMultiplier As Double
        Public IntervalCount As Integer
        Public LeafUnit As String
        Public LeftOutlierCounts() As Integer
        Public LeftOutlierSymbols() As String
        Public LeftOutlierValues() As String
        Public LineWidth As Integer
        Public OutlierCounts() As Integer
        Public OutlierSymbol As String
        Public OutlierSymbols() As String
        Public OutlierValues() As String
        Public ReverseOrder As Integer
        Public RightOutlierCounts() As Integer
        Public RightOutlierSymbols() As String
        Public RightOutlierValues() As String
        Public RowCount As Integer
        Public Rows() As FactorRow
        Public ScaleDescription As String
        Public ScaleIndex As Integer
        Public StemStyle As Integer
        Public StemUnit As String
        Public UnitName As String
        Public ValueFormat As String
    End Structure

    ''' <summary>
    ''' The two variable lists of a two-list procedure.
    ''' </summary>
    Public Structure ProcedureModeType
        Public FirstVarCount As Integer
        Public FirstVarList() As FactorType
        Public SecondVarCount As Integer
        Public SecondVarList() As FactorType
    End Structure

    ''' <summary>
    ''' Ratio limits outside which values are trimmed; a limit applies when its flag is 1.
    ''' </summary>
    Public Structure RatioBoundaryType
        Public MaxRatio As Double
        Public MaxRatioFlag As Integer
        Public MinRatio As Double
        Public MinRatioFlag As Integer
    End Structure

    ''' <summary>
    ''' An observation left out of the ratio statistics, with its group value and the reasons.
    ''' </summary>
    Public Structure RemovedValueType
        Public Group As Object
        Public RatioValue As Double
        Public Reason1 As String
        Public Reason2 As String
        Public Row As Integer
    End Structure

    ''' <summary>
    ''' Settings and error terms shared by the sections of an analysis of variance report.
    ''' </summary>
    Public Structure ReportOptions
        Public Alpha As Double
        Public AlphaLabel As String
        Public Decimals As Integer
        Public ErrorMeanSquare As Double
        Public ErrorSumSquares As Double
        Public LabelFormat As Integer
        Public SectionIndex As Integer
        Public TestAlpha As Double
        Public TotalSumSquares As Double
    End Structure

    ''' <summary>
    ''' Repeated-measures (within subjects) test results: Mauchly's sphericity test, the epsilon
    ''' corrections and the corrected degrees of freedom and probabilities.
    ''' </summary>
    Public Structure SubjectRecord
        Public Correction As Double
        Public DenominatorDF As Double
        Public GGEpsilon As Double
        Public HasRepeated As Integer
        Public HFEpsilon As Double
        Public Label As String
        Public LowerBoundEpsilon As Double
        Public MauchlyChiSquare As Double
        Public MauchlyDF As Double
        Public MauchlyProb As Double
        Public MauchlyW As Double
        Public NumeratorDF As Double
        Public ProbA As Double
        Public ProbB As Double
        Public SavedNumeratorDF As Double
        Public StatisticA As Double
        Public StatisticB As Double
    End Structure

End Module
End Namespace
