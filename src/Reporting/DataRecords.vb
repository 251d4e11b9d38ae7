Namespace Reporting
''' <summary>
''' Records of the paired proportion analyses.
''' Its types are always named through the container, so they stay out of the namespace where
''' other modules hold types of the same names.
''' </summary>
Partial Friend NotInheritable Class DataRecords

    ''' <summary>
    ''' Counts of a two-by-two table and the odds and risk ratios computed from it.
    ''' </summary>
    <Serializable()> Public Structure ColorSetting
        Dim Cell11 As Double
        Dim Cell12 As Double
        Dim Cell21 As Double
        Dim Cell22 As Double
        Dim Exact_Option As Integer
        Dim Exact_Table As ExactTable
        Dim FirstProbability As Double
        Dim Group_Prevalence As Double
        Dim N11 As Double
        Dim N12 As Double
        Dim N21 As Double
        Dim N22 As Double
        Dim NCI_Alpha As Double
        Dim Odds_Ratio_Exact As RatioLimits
        Dim Odds_Ratio_Logit As RatioLimits
        Dim Odds_Ratio_Logit_Adjusted As RatioLimits
        Dim Odds_Ratio_Mantel_Haenszel As RatioLimits
        Dim Odds_Ratio_Wald As RatioLimits
        Dim Odds_Ratio_Wald_Adjusted As RatioLimits
        Dim Proportion_Ratio As Double
        Dim Risk_Ratio As Double
        Dim Risk_Ratio_Lower As Double
        Dim Risk_Ratio_Upper As Double
        Dim Row1_Proportion As Double
        Dim Row2_Proportion As Double
        Dim SecondProbability As Double
        Dim Status As Integer
        Dim ThirdProbability As Double
        Dim TLB_ln_Sampling_Distribution As Double
        Dim TLB_Lower_Limit_ln_Proportion_Ratio As Double
        Dim TLB_Lower_Limit_Proportion_Ratio As Double
        Dim TLB_Odds_Group1 As Double
        Dim TLB_Odds_Group2 As Double
        Dim TLB_Sampling_Distribution As Double
        Dim TLB_SE_ln_Proportion_Ratio As Double
        Dim TLB_Upper_Limit_ln_Proportion_Ratio As Double
        Dim TLB_Upper_Limit_Proportion_Ratio As Double
        Dim TLB_Z_Value As Double
        Dim TLBP_Lower_Limit_Proportion_Ratio As Double
        Dim TLBP_Upper_Limit_Proportion_Ratio As Double
        Dim Treatment1_Proportion As Double
        Dim Treatment2_Proportion As Double
        Dim Zero_Cell_Correction As Double
    End Structure

    ''' <summary>
    ''' Input and results of the exact interval of a paired two-by-two table.
    ''' </summary>
    <Serializable()> Public Structure ExactTable
        Dim Cell11 As Double
        Dim Cell12 As Double
        Dim Cell21 As Double
        Dim Cell22 As Double
        Dim Counts As TableCells
        Dim Group1_Limits As ConfidenceLimits.ConLimType
        Dim Group2_Limits As ConfidenceLimits.ConLimType
        Dim Lower_Test As HypothesisValue
        Dim NCI_Alpha As Double
        Dim Proportion_Limits As ConfidenceLimits.ConLimType
        Dim Results As DifferenceResult
        Dim Settings As AlphaSetting
        Dim Upper_Test As HypothesisValue
    End Structure

    ''' <summary>
    ''' The level an interval is computed at.
    ''' </summary>
    <Serializable()> Public Structure AlphaSetting
        Dim Alpha As Double
    End Structure

    ''' <summary>
    ''' A difference of proportions.
    ''' </summary>
    <Serializable()> Public Structure DifferenceResult
        Dim Difference As Double
    End Structure

    ''' <summary>
    ''' The value a one-sided test compares with.
    ''' </summary>
    <Serializable()> Public Structure HypothesisValue
        Dim HypoValue As Double
    End Structure

    ''' <summary>
    ''' A ratio estimate, its standard error and limits.
    ''' </summary>
    <Serializable()> Public Structure RatioLimits
        Dim Lower As Double
        Dim SE As Double
        Dim Upper As Double
        Dim Value As Double
    End Structure

    ''' <summary>
    ''' The four cells of a two-by-two table.
    ''' </summary>
    <Serializable()> Public Structure TableCells
        Dim Cell11 As Double
        Dim Cell12 As Double
        Dim Cell21 As Double
        Dim Cell22 As Double
    End Structure

End Class
End Namespace
