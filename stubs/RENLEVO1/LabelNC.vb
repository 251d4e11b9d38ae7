' Stand-in for the outside RENLEVO1 control library, which cannot be had (see README.md).
' Written from the program's own calls.

Namespace RENLEVO1

    ''' <summary>A plain label.</summary>
    Public Class LabelNC
        Inherits Label
    End Class

End Namespace
