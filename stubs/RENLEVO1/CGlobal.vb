' Stand-in for the outside RENLEVO1 control library, which cannot be had (see README.md).
' Written from the program's own calls.

Namespace RENLEVO1

    ''' <summary>The signs the program joins into the formula of a fitted model.</summary>
    Public Module CGlobal
        Public Const ALL_DELIMmult As String = "*"
        Public Const ALL_DELIMplus As String = "+"
        Public Const ALL_DELIMl As String = "("
        Public Const ALL_DELIMr As String = ")"
    End Module

End Namespace
