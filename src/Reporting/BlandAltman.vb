Namespace Reporting
''' <summary>
''' Records of the Bland-Altman agreement analysis of two measurement methods.
''' </summary>
Partial Module BlandAltman

    ''' <summary>
    ''' The agreement limits reported and plotted: bias and limits with their confidence
    ''' limits.
    ''' </summary>
    <Serializable()> Structure AgreementType : Implements ICloneable
        Dim CIAlpha As Double
        Dim DataFlag As Integer
        Dim DiffMean As Double
        Dim DiffMeanLCL As Double
        Dim DiffMeanUCL As Double
        Dim LmtMultiplier As Double
        Dim LowLimit As Double
        Dim LowLimitLCL As Double
        Dim LowLimitUCL As Double
        Dim UpLimit As Double
        Dim UpLimitLCL As Double
        Dim UpLimitUCL As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Return Me
        End Function
    End Structure

    <Serializable()> Structure BlandAltmanType
        Dim Agr As AgreementType
        Dim Alpha As Double
        Dim AlphaAssumptions As Double
        Dim AlphaStr As String
        Dim CIAlpha As Double
        Dim CILevel As Double
        Dim CLAlphaStr As String
        Dim Corr As Double
        Dim D As BlandStatsType
        Dim DecisionStr As String
        Dim Diff As Boundaries.MeanType
        Dim Eq As ConfidenceLimits.EquivTestType
        Dim Layout As Integer
        Dim LoaCiType As Integer
        Dim M1 As Boundaries.MeanType
        Dim M2 As Boundaries.MeanType
        Dim MeanDiffType As Integer
        Dim NumMeasurements As Integer
        Dim NumPlots As Integer
        Dim NumPlots1 As Integer
        Dim NumRows As Integer
        Dim NumSubjects As Integer
        Dim NumVars1 As Integer
        Dim NumVars2 As Integer
        Dim VarName1 As String
        Dim VarName2 As String
        Dim WmfName() As String
        Dim WmfName1() As String
        Dim X As BlandStatsType
        Dim Y As BlandStatsType
    End Structure

    ''' <summary>
    ''' Intermediate terms of the limits of agreement with repeated measurements and the
    ''' recovered confidence bounds (L6/U6 lower limit, L7/U7 upper limit).
    ''' </summary>
    <Serializable()> Structure BlandBoundsType
        Dim B As Double
        Dim Chi2n1a As Double
        Dim Chi2n1a1 As Double
        Dim Chi2Nna As Double
        Dim Chi2Nna1 As Double
        Dim F As Double
        Dim H1 As Double
        Dim H2 As Double
        Dim H3 As Double
        Dim H4 As Double
        Dim H5 As Double
        Dim H6 As Double
        Dim H7 As Double
        Dim L1 As Double
        Dim L2 As Double
        Dim L3 As Double
        Dim L4 As Double
        Dim L5 As Double
        Dim L6 As Double
        Dim L7 As Double
        Dim MSSI As Double
        Dim MSSR As Double
        Dim n As Integer
        Dim Nobs As Double
        Dim S2di As Double
        Dim S2dw As Double
        Dim Sum_mi2 As Double
        Dim Sum_miInv As Double
        Dim U1 As Double
        Dim U2 As Double
        Dim U3 As Double
        Dim U4 As Double
        Dim U5 As Double
        Dim U6 As Double
        Dim U7 As Double
        Dim VB As Double
        Dim Za As Double
        Dim Zb As Double
    End Structure

    ''' <summary>
    ''' An estimate with its standard deviation and confidence limits.
    ''' </summary>
    <Serializable()> Structure BlandEstimateType
        Dim LCL As Double
        Dim SD As Double
        Dim UCL As Double
        Dim Value As Double
    End Structure

    ''' <summary>
    ''' Sums and variance components over all subjects for one of X, Y and the difference D.
    ''' Names ending in a are the alternative estimators.
    ''' </summary>
    <Serializable()> Structure BlandStatsType
        Dim B As BlandBoundsType
        Dim Ba As BlandBoundsType
        Dim BC As BlandEstimateType
        Dim BCa As BlandEstimateType
        Dim Count As Integer
        Dim DFE As Double
        Dim GrandCount As Integer
        Dim GrandMean As Double
        Dim Lambda As Double
        Dim Lambdaa As Double
        Dim LoA_Lower As BlandEstimateType
        Dim LoA_Upper As BlandEstimateType
        Dim LoAa_Lower As BlandEstimateType
        Dim LoAa_Upper As BlandEstimateType
        Dim MeanOfMeans As Double
        Dim Mh As Double
        Dim MSSI As Double
        Dim MSSIa As Double
        Dim MSSR As Double
        Dim Nobs As Double
        Dim Sigma_d As Double
        Dim Sigma_da As Double
        Dim Sigma2_d As Double
        Dim Sigma2_da As Double
        Dim Sigma2_dI As Double
        Dim Sigma2_dIa As Double
        Dim Sigma2_dw As Double
        Dim Sigma2_dwa As Double
        Dim SSI As Double
        Dim SSIa As Double
        Dim SSR As Double
        Dim Sum As Double
        Dim Sum_mi As Double
        Dim Sum_mi2 As Double
        Dim Sum_miInv As Double
        Dim Var_LoA As Double
        Dim Var_LoAa As Double
        Dim Var_Sigma_d As Double
        Dim Var_Sigma_da As Double
        Dim Var_Sigma2_d As Double
        Dim Var_Sigma2_da As Double
        Dim VarB As Double
        Dim VarBa As Double
        Dim ZCIAlpha As Double
        Dim ZMult As Double
    End Structure

    ''' <summary>
    ''' Count, sum, mean and sum of squared deviations of one subject's values.
    ''' </summary>
    <Serializable()> Structure BlandSumType
        Dim Mean As Double
        Dim mi As Integer
        Dim SSE As Double
        Dim Sum As Double
    End Structure

    ''' <summary>
    ''' One subject: its paired measurements (from index 1) and their sums.
    ''' </summary>
    <Serializable()> Structure BlandSubjectType
        Dim D As BlandSumType
        Dim Diff() As Double
        Dim Row As Integer
        Dim Subject As String
        Dim SubjectNo As Integer
        Dim X As BlandSumType
        Dim X1() As Double
        Dim X2() As Double
        Dim Y As BlandSumType
    End Structure

End Module
End Namespace
