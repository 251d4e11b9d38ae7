Namespace Reporting
''' <summary>
''' Records of the break table report. A class, so ClusterModel.Options keeps its own name.
''' Its types are always named through the container, so they stay out of the namespace where
''' other modules hold types of the same names.
''' </summary>
Partial Friend NotInheritable Class Options

    ''' <summary>
    ''' Estimate, limits and test of one break table statistic.
    ''' </summary>
    <Serializable()> Public Structure MarginSet
        Dim AuxiliaryValue As Double
        Dim Estimate As Double
        Dim FootnoteValue As Double
        Dim LowerLimit As Double
        Dim Parameter As Double
        Dim Probability As Double
        Dim Probability2 As Double
        Dim StandardError As Double
        Dim Statistic As Double
        Dim Statistic2 As Double
        Dim UpperLimit As Double
    End Structure

    ''' <summary>
    ''' One row of a break table result.
    ''' </summary>
    <Serializable()> Public Structure ReportRow
        Dim Caption As String
        Dim Count As Double
        Dim DegreesOfFreedom As Double
        Dim Estimate As Double
        Dim Label As String
        Dim LowerLimit As Double
        Dim Measure As Double
        Dim Probability As Double
        Dim SecondProbability As Double
        Dim StandardError As Double
        Dim Statistic As Double
        Dim SupportData As Double
        Dim ThirdProbability As Double
        Dim Title As String
        Dim Total As Double
        Dim UpperLimit As Double
    End Structure

    ''' <summary>
    ''' Which of the three statistics of a square break table a MarginSet computes.
    ''' </summary>
    Public Enum TestType
        Primary = 1
        Secondary = 2
        Tertiary = 3
    End Enum

End Class
End Namespace
