Namespace Reporting
''' <summary>Sizes for laying out a plot's axes: tick lengths and the sine and cosine of label angles in degrees.</summary>
Class RangeChecker

    ''' <summary>The space a tick takes: its length when it is shown, else 0.</summary>
    Shared Function LengthRule(ByVal tick As ScatterPlots.GridParmsType) As Integer
        If tick.Active = 0 Then Return 0
        Return tick.Length
    End Function

    Shared Function Cos(ByVal degrees As Double) As Double
        Return Math.Cos(degrees * Math.PI / 180)
    End Function

    Shared Function Sin(ByVal degrees As Double) As Double
        Return Math.Sin(degrees * Math.PI / 180)
    End Function

End Class
End Namespace
