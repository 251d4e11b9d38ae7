' Declares small all-Integer structures: a three-value range, a tree-named set of CountBlock
' values, a twenty-field parameter block and an eight-field flag block. Every field is either an
' Integer or an embedded CountBlock, so these types hold no references and each copy is fully
' independent.
Namespace Reporting

    Friend Module ResultTypes

        Public Structure RangeInfo
            Dim Low As Integer
            Dim Middle As Integer
            Dim High As Integer
        End Structure

        ''' <summary>
        ''' Parent, Child, Next and the other eight CountBlock fields are embedded values, not
        ''' links, because a structure cannot refer to another instance by reference. The set holds
        ''' 1 + 11 × 6 = 67 integers, and changing Left.Sum never alters any other field.
        ''' </summary>
        Public Structure TreeNodeSet
            Dim Count As Integer
            Dim Left As CountBlock
            Dim Right As CountBlock
            Dim Parent As CountBlock
            Dim Root As CountBlock
            Dim Child As CountBlock
            Dim Sibling As CountBlock
            Dim First As CountBlock
            Dim Last As CountBlock
            ''' <summary>
            ''' Next is bracketed because it is a keyword.
            ''' </summary>
            Dim [Next] As CountBlock
            Dim Previous As CountBlock
            Dim Extra As CountBlock
        End Structure

        Public Structure CountBlock
            Dim High As Integer
            Dim Middle As Integer
            Dim Min As Integer
            Dim Max As Integer
            Dim Sum As Integer
            Dim Total As Integer
        End Structure

        Public Structure ParameterBlock
            Dim Alpha As Integer
            Dim Beta As Integer
            Dim Gamma As Integer
            Dim Min As Integer
            Dim Max As Integer
            Dim Delta As Integer
            Dim Epsilon As Integer
            Dim Zeta As Integer
            Dim Eta As Integer
            Dim Theta As Integer
            Dim Iota As Integer
            Dim Kappa As Integer
            Dim Lambda As Integer
            Dim Sigma As Integer
            Dim Tau As Integer
            Dim Upsilon As Integer
            Dim Phi As Integer
            Dim Chi As Integer
            Dim Child As Integer
            Dim Psi As Integer
        End Structure

        Public Structure FlagBlock
            Dim Primary As Integer
            Dim Secondary As Integer
            Dim Tertiary As Integer
            Dim Quaternary As Integer
            Dim Quinary As Integer
            Dim Senary As Integer
            Dim Septenary As Integer
            Dim Octonary As Integer
        End Structure

    End Module

End Namespace
