' Stand-in for the outside RENLEVO1 control library, which cannot be had (see README.md).
' Written from the program's own calls.

Namespace RENLEVO1

    ''' <summary>A button painted green.</summary>
    Public Class ButtonGreen
        Inherits Button

        Public Sub New()
            BackColor = Color.LightGreen
            UseVisualStyleBackColor = False
        End Sub
    End Class

End Namespace
