Namespace Reporting
''' <summary>
''' Records of interval estimates and normality tests.
''' Its types are always named through the container, so they stay out of the namespace where
''' other modules hold types of the same names.
''' </summary>
Partial Friend NotInheritable Class Grid

    ''' <summary>
    ''' Settings and results of a biweight location estimate.
    ''' </summary>
    <Serializable()> Public Structure BiweightInput
        ''' <summary>
        ''' Serializable value records with public fields and no methods, holding no logic of their
        ''' own. Assigning one to another variable copies every field, and a new instance starts
        ''' with numbers at zero and strings and arrays at Nothing. BiweightInput repeats eleven of
        ''' Cell's field names with the same types: the biweight limits, Center, both tuning
        ''' constants, MadDivisor, Iterations, MaxIterations, N, PercentChange and Tolerance. Values
        ''' can pass between the two types only by copying them field by field, and NormTestType and
        ''' NormalityResult likewise share only Skewness and Kurtosis.
        ''' </summary>
        Dim BiweightLower As Double
        Dim BiweightUpper As Double
        Dim Center As Double
        Dim Iterations As Integer
        Dim LocationTuning As Double
        ''' <summary>
        ''' LowerCritical, UpperCritical, RecomputeCenter and SampleSize have no field of the same
        ''' name in Cell. Copying only the shared fields into a Cell leaves these four behind.
        ''' </summary>
        Dim LowerCritical As Double
        Dim MadDivisor As Double
        Dim MaxIterations As Integer
        Dim N As Integer
        Dim PercentChange As Double
        Dim RecomputeCenter As Integer
        Dim SampleSize As Integer
        Dim ScaleTuning As Double
        Dim Tolerance As Double
        Dim UpperCritical As Double
    End Structure

    ''' <summary>
    ''' Estimates, limits and labels of one interval or test result.
    ''' </summary>
    <Serializable()> Public Structure Cell
        ''' <summary>
        ''' Dim inside a Structure declares a Public field, so any code that reaches the type can
        ''' read and write every field of Cell.
        ''' </summary>
        Dim AltLabel As String
        Dim BiweightLower As Double
        Dim BiweightUpper As Double
        Dim BootstrapAlpha As Double
        Dim BootstrapEnabled As Integer
        Dim BootstrapSamples As Integer
        Dim BoundsRecord As Double
        Dim Center As Double
        Dim ComponentCount As Integer
        Dim ConfidenceLevel As Double
        Dim ConvergenceTolerance As Double
        Dim Count As Integer
        Dim DeviationValue2 As Double
        Dim DHigh As Double
        Dim DLow As Double
        Dim Esumx As Double
        Dim Esumxsquared As Double
        Dim FactorLabel As String
        Dim FHigh As Double
        Dim FirstValue As Double
        Dim FLow As Double
        Dim Form As String
        Dim Formula1 As String
        Dim Formula3 As String
        Dim GroupLabel As String
        Dim GTitle2 As String
        Dim IqrContrast As Double
        Dim Iterations As Integer
        Dim L As Double
        Dim Label As String
        Dim Label1 As String
        Dim LbuContrast As Double
        Dim LetrContrast As Double
        Dim Level As Double
        Dim LMean As Double
        Dim LocationTuning As Double
        Dim LowerLimit As Double
        Dim LowerLimitHigh As Double
        Dim LowerLimitLcl As Double
        Dim LowerLimitLow As Double
        Dim LowerLimitUcl As Double
        Dim LowerPercent As Double
        Dim LowerProbability As Double
        Dim LowerValue As Double
        Dim LowerValue2 As Double
        Dim LSD As Double
        Dim MacroCount As Integer
        Dim MadDivisor As Double
        Dim MaxIterations As Integer
        ''' <summary>
        ''' Visual Basic names are case-insensitive, so a reference written as Mean or Median
        ''' reaches these lowercase fields. A field that differs from them only in case cannot be
        ''' added to Cell.
        ''' </summary>
        Dim mean As Double
        Dim MeanContrast As Double
        Dim MeanDifference As Double
        Dim MedContrast As Double
        Dim median As Double
        Dim MidValue As Double
        Dim MidValue2 As Double
        Dim MPCIL As Double
        Dim N As Integer
        Dim NN As Integer
        Dim PercentChange As Double
        Dim PercentileMethod As Integer
        ''' <summary>
        ''' Result01 to Result70 are seventy numbered Double slots, all zero in a new Cell. The
        ''' zero-padded names keep them in numeric order when sorted by name.
        ''' </summary>
        Dim Result01 As Double
        Dim Result02 As Double
        Dim Result03 As Double
        Dim Result04 As Double
        Dim Result05 As Double
        Dim Result06 As Double
        Dim Result07 As Double
        Dim Result08 As Double
        Dim Result09 As Double
        Dim Result10 As Double
        Dim Result11 As Double
        Dim Result12 As Double
        Dim Result13 As Double
        Dim Result14 As Double
        Dim Result15 As Double
        Dim Result16 As Double
        Dim Result17 As Double
        Dim Result18 As Double
        Dim Result19 As Double
        Dim Result20 As Double
        Dim Result21 As Double
        Dim Result22 As Double
        Dim Result23 As Double
        Dim Result24 As Double
        Dim Result25 As Double
        Dim Result26 As Double
        Dim Result27 As Double
        Dim Result28 As Double
        Dim Result29 As Double
        Dim Result30 As Double
        Dim Result31 As Double
        Dim Result32 As Double
        Dim Result33 As Double
        Dim Result34 As Double
        Dim Result35 As Double
        Dim Result36 As Double
        Dim Result37 As Double
        Dim Result38 As Double
        Dim Result39 As Double
        Dim Result40 As Double
        Dim Result41 As Double
        Dim Result42 As Double
        Dim Result43 As Double
        Dim Result44 As Double
        Dim Result45 As Double
        Dim Result46 As Double
        Dim Result47 As Double
        Dim Result48 As Double
        Dim Result49 As Double
        Dim Result50 As Double
        Dim Result51 As Double
        Dim Result52 As Double
        Dim Result53 As Double
        Dim Result54 As Double
        Dim Result55 As Double
        Dim Result56 As Double
        Dim Result57 As Double
        Dim Result58 As Double
        Dim Result59 As Double
        Dim Result60 As Double
        Dim Result61 As Double
        Dim Result62 As Double
        Dim Result63 As Double
        Dim Result64 As Double
        Dim Result65 As Double
        Dim Result66 As Double
        Dim Result67 As Double
        Dim Result68 As Double
        Dim Result69 As Double
        Dim Result70 As Double
        ''' <summary>
        ''' Samples is the only array field. Copying a Cell copies the array reference, so both
        ''' copies share the same SampleCell elements, and the field stays Nothing until an array is
        ''' assigned.
        ''' </summary>
        Dim Samples() As CategoryModels.SampleCell
        Dim ScaleTuning As Double
        Dim SD As Double
        Dim SdvContrast As Double
        Dim Spread As Double
        Dim StandardDeviation As Double
        Dim Stat As Double
        Dim Statistic As Double
        Dim StatTitle As String
        Dim Str1 As String
        Dim Str2 As String
        Dim SubsampleID As Integer
        Dim Sumxbxc As Double
        Dim Sup As Double
        Dim TailType As Integer
        Dim Termfactor As Double
        Dim ThirdRowValues As Double
        Dim TitleText As String
        Dim Tolerance As Double
        Dim TuningFixed As Integer
        Dim U As Double
        Dim UpperLimit As Double
        Dim UpperLimitHigh As Double
        Dim UpperLimitLcl As Double
        Dim UpperLimitLow As Double
        Dim UpperLimitUcl As Double
        Dim UpperPercent As Double
        Dim UpperProbability As Double
        Dim UpperValue As Double
        Dim UpperValue2 As Double
        Dim Value As Double
        Dim Value1 As Double
        Dim Value2 As Double
        Dim Value3 As Double
        Dim Value4 As Double
        Dim Value5 As Double
        Dim Value6 As Double
        Dim Value7 As Double
        Dim VariableLabel As String
        Dim VariableName As String
        Dim Xvalue As Double
    End Structure

    ''' <summary>
    ''' A normal-theory interval: its sample, level and limits.
    ''' </summary>
    <Serializable()> Public Structure NormFit
        Dim ActualConfidence As Double
        Dim Alpha As Double
        Dim BreakPoint As Integer
        Dim IntervalType As Integer
        ''' <summary>
        ''' These limits are Doubles, while LowerRank and UpperRank are Integers. N, LowerLimit and
        ''' UpperLimit have the same names and types as fields of Cell, so they copy across without
        ''' conversion.
        ''' </summary>
        Dim LowerLimit As Double
        Dim LowerRank As Integer
        Dim Mean As Double
        Dim N As Integer
        Dim Percentile As Double
        Dim Proportion As Double
        Dim Sigma As Double
        Dim UpperLimit As Double
        Dim UpperRank As Integer
    End Structure

    ''' <summary>
    ''' Results of the normality tests of one sample.
    ''' </summary>
    <Serializable()> Public Structure NormTestType
        ''' <summary>
        ''' MaxMoments is the only Integer field here; every other field is a Double.
        ''' </summary>
        Dim B2prob As Double
        Dim B2z As Double
        Dim Kurtosis As Double
        Dim MaxMoments As Integer
        Dim OmniK As Double
        Dim OmniProb As Double
        Dim Sb1Prob As Double
        Dim Sb1z As Double
        Dim Skewness As Double
    End Structure

    ''' <summary>
    ''' Skewness and kurtosis of one sample with their probabilities and critical values.
    ''' </summary>
    <Serializable()> Public Structure NormalityResult
        ''' <summary>
        ''' NormalityResult holds only Doubles. Its Skewness and Kurtosis match NormTestType's
        ''' fields in name and type, but the two structures do not convert to each other, so moving
        ''' them takes one assignment per field.
        ''' </summary>
        Dim B2crit95 As Double
        Dim B2crit99 As Double
        Dim Kurtosis As Double
        Dim ProbKurt As Double
        Dim ProbSkew As Double
        Dim Sb1Crit95 As Double
        Dim Sb1Crit99 As Double
        Dim Skewness As Double
    End Structure

End Class
End Namespace
