' Stand-in for the outside RENLEVO1 control library, which cannot be had (see README.md).
' Written from the program's own calls.

Namespace RENLEVO1

    ''' <summary>A plain list box.</summary>
    Public Class ListBoxNC
        Inherits ListBox
    End Class

End Namespace
