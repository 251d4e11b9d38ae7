' Stand-in for the outside TX Text Control library (namespace TXTextControl), which cannot be had
' (see README.md). Written from the program's own calls.

Namespace TXTextControl

    ''' <summary>The ruler strip shown above the text; a plain control.</summary>
    Public Class RulerBar
        Inherits Control

        Public Sub New()
            Height = 25
            BackColor = SystemColors.Control
        End Sub
    End Class

End Namespace
