' Pulls each bounded fit parameter back inside its limits, records how it was handled in
' ParmStatus, and recounts PlotParms.NumParmsNotMasked. Every final value, changed or not, is
' copied into SavedParms.
Imports Microsoft.VisualBasic.PowerPacks
Imports Extreme.Numerics
Imports Extreme.Mathematics
Namespace Reporting
NotInheritable Partial Friend Class RegressionEngine

    Private Sub ApplyParameterBounds()
        PlotParms.NumParmsNotMasked = PlotParms.NumParms

        For ParmIndex = 1 To PlotParms.NumParms
            ' A nonzero status marks a bounded parameter; it is set to 1 and counted as masked
            ' unless released below.
            If ParmStatus(ParmIndex) <> 0.0 Then
                ParmStatus(ParmIndex) = 1.0
                PlotParms.NumParmsNotMasked = PlotParms.NumParmsNotMasked - 1
                ' MaxBound serves as the floor here: Solution -1 with MaxBound 0 becomes 0, with
                ' status -2.
                If Solution(ParmIndex) <= MaxBound(ParmIndex) Then
                    If VerboseFlag = 1 Then ReportPrinter.WriteCells(ParmNames(ParmIndex) & StringTable.GetString(924721) & CStr(CSng(Solution(ParmIndex))) & StringTable.GetString(920361) & CStr(CSng(MaxBound(ParmIndex))), 0, Report)
                    Solution(ParmIndex) = MaxBound(ParmIndex)
                    ParmStatus(ParmIndex) = -2.0
                End If
                ' This check also runs after the floor clamp, so a value pinned at MaxBound can
                ' still reach the ceiling.
                If Solution(ParmIndex) >= UpperBound(ParmIndex) Then
                    If VerboseFlag = 1 Then ReportPrinter.WriteCells(ParmNames(ParmIndex) & StringTable.GetString(924721) & CStr(CSng(Solution(ParmIndex))) & StringTable.GetString(920361) & CStr(CSng(UpperBound(ParmIndex))), 0, Report)
                    ' Status -2 means the floor already fired, so MaxBound is at least UpperBound;
                    ' the parameter is then freed with status 0 and counted as unmasked again.
                    If ParmStatus(ParmIndex) > -2.0 Then
                        Solution(ParmIndex) = UpperBound(ParmIndex)
                        ParmStatus(ParmIndex) = -1.0
                    Else
                        ParmStatus(ParmIndex) = 0.0
                        PlotParms.NumParmsNotMasked = PlotParms.NumParmsNotMasked + 1
                        If VerboseFlag = 1 Then ReportPrinter.WriteCells(StringTable.GetString(924746) & ParmNames(ParmIndex) & StringTable.GetString(924779) & CStr(CSng(UpperBound(ParmIndex))), 0, Report)
                    End If
                End If
            End If
            SavedParms(ParmIndex) = Solution(ParmIndex)
        Next
    End Sub

End Class
End Namespace
