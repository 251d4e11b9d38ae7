Namespace Reporting
''' <summary>
''' Moves the solved boundaries of a group sequential design between boundary records, one
''' stage at a time: the lower side (LoBndZ and the Lo* spending), the upper side (HiBndZ and
''' the Hi* spending), or both with the stage's nominal level and total spending.
''' </summary>
Module BoundsSolver

    Private Sub CopyAt(ByVal stage As Integer, ByVal source() As Double, ByRef target() As Double)
        If source Is Nothing OrElse stage > UBound(source) Then Return
        If target Is Nothing Then
            ReDim target(stage)
        ElseIf stage > UBound(target) Then
            ReDim Preserve target(stage)
        End If
        target(stage) = source(stage)
    End Sub

    Sub CopyLowerBounds(ByVal stage As Integer, ByVal source As Boundaries.GSBoundType, ByRef target As Boundaries.GSBoundType)
        CopyAt(stage, source.LoBndZ, target.LoBndZ)
        CopyAt(stage, source.LoSpentCum, target.LoSpentCum)
        CopyAt(stage, source.LoSpentInc, target.LoSpentInc)
        CopyAt(stage, source.LoSpentPctCum, target.LoSpentPctCum)
        CopyAt(stage, source.LoSpentPctInc, target.LoSpentPctInc)
    End Sub

    Sub CopyUpperBounds(ByVal stage As Integer, ByVal source As Boundaries.GSBoundType, ByRef target As Boundaries.GSBoundType)
        CopyAt(stage, source.HiBndZ, target.HiBndZ)
        CopyAt(stage, source.HiSpentCum, target.HiSpentCum)
        CopyAt(stage, source.HiSpentInc, target.HiSpentInc)
        CopyAt(stage, source.HiSpentPctCum, target.HiSpentPctCum)
        CopyAt(stage, source.HiSpentPctInc, target.HiSpentPctInc)
    End Sub

    Sub CopyBounds(ByVal stage As Integer, ByVal source As Boundaries.GSBoundType, ByRef target As Boundaries.GSBoundType)
        CopyLowerBounds(stage, source, target)
        CopyUpperBounds(stage, source, target)
        CopyAt(stage, source.NominalLevel, target.NominalLevel)
        CopyAt(stage, source.TotSpentCum, target.TotSpentCum)
        CopyAt(stage, source.TotSpentInc, target.TotSpentInc)
        CopyAt(stage, source.TotSpentPctCum, target.TotSpentPctCum)
        CopyAt(stage, source.TotSpentPctInc, target.TotSpentPctInc)
    End Sub

    ''' <summary>The stage of target takes its upper side from upper and its lower side from lower.</summary>
    Sub MergeBounds(ByVal stage As Integer, ByVal upper As Boundaries.GSBoundType, ByVal lower As Boundaries.GSBoundType, ByRef target As Boundaries.GSBoundType)
        CopyUpperBounds(stage, upper, target)
        CopyLowerBounds(stage, lower, target)
    End Sub

End Module
End Namespace
