Namespace Reporting
Partial Friend NotInheritable Class BreakTableBuilder

    ''' <summary>
    ''' The output check box of the procedure: 0 unchecked, 1 checked.
    ''' </summary>
    Friend Enum PrintOptions
        Off = 0
        [On] = 1
    End Enum

End Class
End Namespace
