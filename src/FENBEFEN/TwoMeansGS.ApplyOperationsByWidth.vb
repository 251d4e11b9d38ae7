' Writes up to five rows of per-term values into a report table, taking each row from one of five
' parallel Object arrays at the positions listed in terms. The number of terms, five to eight,
' sets how many value cells each row gets. The level sets how many rows are written, in the order
' particularF, particularMS, particularSS, particularDF, particularN. Each row goes through
' ReportPrinter.WriteRow, which gets each value followed by a 0 and then the table, passed by
' reference from the caller.
Option Strict Off
Option Explicit On

Imports Reporting
Imports System

Imports VB = Microsoft.VisualBasic

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS
    ''' <summary>
    ''' Each entry of terms is used as an index into all five particular arrays, so every entry must
    ''' lie within the bounds of each array. An out-of-range entry throws IndexOutOfRangeException
    ''' while that row's arguments are built, and any rows already written stay in the table.
    ''' </summary>
    Private Sub ApplyOperationsByWidth(ByVal level As Integer, ByVal terms As Integer(), ByVal particularN() As Object, ByVal particularDF() As Object, ByVal particularSS() As Object, ByVal particularMS() As Object, ByVal particularF() As Object, ByRef avTable As ReportTypes.HeType)

        ' Only counts from five to eight are handled. Any other count, including an empty array,
        ' falls through the Select and writes nothing. The LINQ count of an array equals
        ' terms.Length, and a Nothing terms throws ArgumentNullException here.
        Select Case System.Linq.Enumerable.Count(terms)
            Case 5
                ' The level works as a threshold: level 5 or more writes all five rows, level 3
                ' writes only the particularSS, particularDF and particularN rows, and level 0 or
                ' below writes none. Rows go out from particularF down to particularN, so lowering
                ' the level drops rows from the top.
                If level >= 5 Then ReportPrinter.WriteRow(particularF(terms(0)), 0, particularF(terms(1)), 0, particularF(terms(2)), 0, particularF(terms(3)), 0, particularF(terms(4)), 0, avTable)
                If level >= 4 Then ReportPrinter.WriteRow(particularMS(terms(0)), 0, particularMS(terms(1)), 0, particularMS(terms(2)), 0, particularMS(terms(3)), 0, particularMS(terms(4)), 0, avTable)
                If level >= 3 Then ReportPrinter.WriteRow(particularSS(terms(0)), 0, particularSS(terms(1)), 0, particularSS(terms(2)), 0, particularSS(terms(3)), 0, particularSS(terms(4)), 0, avTable)
                If level >= 2 Then ReportPrinter.WriteRow(particularDF(terms(0)), 0, particularDF(terms(1)), 0, particularDF(terms(2)), 0, particularDF(terms(3)), 0, particularDF(terms(4)), 0, avTable)
                If level >= 1 Then ReportPrinter.WriteRow(particularN(terms(0)), 0, particularN(terms(1)), 0, particularN(terms(2)), 0, particularN(terms(3)), 0, particularN(terms(4)), 0, avTable)
            Case 6
                ' For example, with six terms {2, 0, 1, 3, 4, 5} and level 2, only the
                ' particularDF row and then the particularN row are written. Each has six value
                ' cells in the order terms lists them, so particularDF(2) comes first.
                If level >= 5 Then ReportPrinter.WriteRow(particularF(terms(0)), 0, particularF(terms(1)), 0, particularF(terms(2)), 0, particularF(terms(3)), 0, particularF(terms(4)), 0, particularF(terms(5)), 0, avTable)
                If level >= 4 Then ReportPrinter.WriteRow(particularMS(terms(0)), 0, particularMS(terms(1)), 0, particularMS(terms(2)), 0, particularMS(terms(3)), 0, particularMS(terms(4)), 0, particularMS(terms(5)), 0, avTable)
                If level >= 3 Then ReportPrinter.WriteRow(particularSS(terms(0)), 0, particularSS(terms(1)), 0, particularSS(terms(2)), 0, particularSS(terms(3)), 0, particularSS(terms(4)), 0, particularSS(terms(5)), 0, avTable)
                If level >= 2 Then ReportPrinter.WriteRow(particularDF(terms(0)), 0, particularDF(terms(1)), 0, particularDF(terms(2)), 0, particularDF(terms(3)), 0, particularDF(terms(4)), 0, particularDF(terms(5)), 0, avTable)
                If level >= 1 Then ReportPrinter.WriteRow(particularN(terms(0)), 0, particularN(terms(1)), 0, particularN(terms(2)), 0, particularN(terms(3)), 0, particularN(terms(4)), 0, particularN(terms(5)), 0, avTable)
            Case 7
                If level >= 5 Then ReportPrinter.WriteRow(particularF(terms(0)), 0, particularF(terms(1)), 0, particularF(terms(2)), 0, particularF(terms(3)), 0, particularF(terms(4)), 0, particularF(terms(5)), 0, particularF(terms(6)), 0, avTable)
                If level >= 4 Then ReportPrinter.WriteRow(particularMS(terms(0)), 0, particularMS(terms(1)), 0, particularMS(terms(2)), 0, particularMS(terms(3)), 0, particularMS(terms(4)), 0, particularMS(terms(5)), 0, particularMS(terms(6)), 0, avTable)
                If level >= 3 Then ReportPrinter.WriteRow(particularSS(terms(0)), 0, particularSS(terms(1)), 0, particularSS(terms(2)), 0, particularSS(terms(3)), 0, particularSS(terms(4)), 0, particularSS(terms(5)), 0, particularSS(terms(6)), 0, avTable)
                If level >= 2 Then ReportPrinter.WriteRow(particularDF(terms(0)), 0, particularDF(terms(1)), 0, particularDF(terms(2)), 0, particularDF(terms(3)), 0, particularDF(terms(4)), 0, particularDF(terms(5)), 0, particularDF(terms(6)), 0, avTable)
                If level >= 1 Then ReportPrinter.WriteRow(particularN(terms(0)), 0, particularN(terms(1)), 0, particularN(terms(2)), 0, particularN(terms(3)), 0, particularN(terms(4)), 0, particularN(terms(5)), 0, particularN(terms(6)), 0, avTable)
            Case 8
                ' Eight is the widest case. The branches differ only in how many value-and-zero
                ' pairs each WriteRow call receives, so handling nine terms would need another
                ' Case with nine pairs per row.
                If level >= 5 Then ReportPrinter.WriteRow(particularF(terms(0)), 0, particularF(terms(1)), 0, particularF(terms(2)), 0, particularF(terms(3)), 0, particularF(terms(4)), 0, particularF(terms(5)), 0, particularF(terms(6)), 0, particularF(terms(7)), 0, avTable)
                If level >= 4 Then ReportPrinter.WriteRow(particularMS(terms(0)), 0, particularMS(terms(1)), 0, particularMS(terms(2)), 0, particularMS(terms(3)), 0, particularMS(terms(4)), 0, particularMS(terms(5)), 0, particularMS(terms(6)), 0, particularMS(terms(7)), 0, avTable)
                If level >= 3 Then ReportPrinter.WriteRow(particularSS(terms(0)), 0, particularSS(terms(1)), 0, particularSS(terms(2)), 0, particularSS(terms(3)), 0, particularSS(terms(4)), 0, particularSS(terms(5)), 0, particularSS(terms(6)), 0, particularSS(terms(7)), 0, avTable)
                If level >= 2 Then ReportPrinter.WriteRow(particularDF(terms(0)), 0, particularDF(terms(1)), 0, particularDF(terms(2)), 0, particularDF(terms(3)), 0, particularDF(terms(4)), 0, particularDF(terms(5)), 0, particularDF(terms(6)), 0, particularDF(terms(7)), 0, avTable)
                If level >= 1 Then ReportPrinter.WriteRow(particularN(terms(0)), 0, particularN(terms(1)), 0, particularN(terms(2)), 0, particularN(terms(3)), 0, particularN(terms(4)), 0, particularN(terms(5)), 0, particularN(terms(6)), 0, particularN(terms(7)), 0, avTable)
        End Select
    End Sub

End Class
End Namespace
