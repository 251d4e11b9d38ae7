' Turns a statistic code ir into a Cell whose Value is one CellInfo field and whose Text is that
' value formatted with XLabel. The codes follow no field order; for example, 9 reads Slot02 and 5
' reads Slot04.
Namespace Reporting
Partial Module AnalysisHelpers


    Friend Function SelectStatistic(ByVal ir As Integer, ByVal stat As ClusterModel.CellInfo, ByVal XLabel As String) As ClusterModel.Cell

        Dim Val As Object

        ' Codes 1 to 24 each appear once and match the Assignments indices that
        ' ComputeDescriptiveStats checks before filling the same field. Any other code leaves Val
        ' as Nothing, which is still stored and formatted.
        Select Case ir
            Case 1
                Val = stat.Alpha
            Case 2
                Val = stat.Beta
            Case 4
                Val = stat.Slot01
            Case 9
                Val = stat.Slot02
            Case 5
                Val = stat.Slot04

            Case 6
                Val = stat.Slot09
            Case 3
                Val = stat.Slot03

            Case 21
                Val = stat.Slot05
            Case 22
                Val = stat.Slot06
            Case 10
                Val = stat.Slot07
            Case 11
                Val = stat.Slot08
            Case 12
                Val = stat.Slot10
            Case 13
                Val = stat.Slot11
            Case 14
                Val = stat.Slot12
            Case 15
                Val = stat.Slot13
            Case 16
                Val = stat.Slot14
            Case 17
                Val = stat.Slot15
            Case 18
                Val = stat.Slot16
            Case 19
                Val = stat.Slot17
            Case 20
                Val = stat.Slot18
            Case 23
                Val = stat.Slot19
            Case 24
                Val = stat.Slot20
            Case 7
                Val = stat.Slot21
            Case 8
                Val = stat.Slot22

        End Select

        Dim WorkT As ClusterModel.Cell
        WorkT.Value = Val
        WorkT.Text = ValueFormatter.FormatValue(Val, XLabel)
        Return WorkT

    End Function

End Module
End Namespace
