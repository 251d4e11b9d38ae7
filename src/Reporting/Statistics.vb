Namespace Reporting
''' <summary>
''' Codes of the Deming regression settings.
''' Its types are always named through the container, so they stay out of the namespace where
''' other modules hold types of the same names.
''' </summary>
Partial Friend NotInheritable Class Statistics

    Public Enum InputKind
        SingleVariable = 0
        VariableList = 1
    End Enum

    ''' <summary>
    ''' How the measurement errors of a Deming regression are given.
    ''' </summary>
    Public Enum MeasErrorInputType
        StdDev = 0
        Variance = 1
        VarianceRatio = 2
    End Enum

    Public Enum RegressionKind
        Deming = 0
        Orthogonal = 1
    End Enum

    Public Enum StdErrorKind
        Ordinary = 0
    End Enum

End Class
End Namespace
