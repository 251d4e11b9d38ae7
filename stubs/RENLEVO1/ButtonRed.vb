' Stand-in for the outside RENLEVO1 control library, which cannot be had (see README.md).
' Written from the program's own calls.

Namespace RENLEVO1

    ''' <summary>A button painted red.</summary>
    Public Class ButtonRed
        Inherits Button

        Public Sub New()
            BackColor = Color.LightCoral
            UseVisualStyleBackColor = False
        End Sub
    End Class

End Namespace
