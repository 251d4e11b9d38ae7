' Stand-in for the outside RENLEVO1 control library, which cannot be had (see README.md).
' Written from the program's own calls.

Namespace RENLEVO1

    ''' <summary>A button painted orange.</summary>
    Public Class ButtonOrange
        Inherits Button

        Public Sub New()
            BackColor = Color.Orange
            UseVisualStyleBackColor = False
        End Sub
    End Class

End Namespace
