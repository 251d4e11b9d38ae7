Namespace Reporting
Partial Module HistogramDefinitions

    ''' <summary>
    ''' The histogram drawn inside a box plot: its settings (Active, MaxUniques, Histo) and the
    ''' values found when the plot is drawn. U holds the unique values from index 1; the bins run
    ''' from Edges(b - 1) to Edges(b) on the value axis's scale, and Counts(b, group) counts them.
    ''' </summary>
    <Serializable()> Structure HistoParmsType : Implements ICloneable
        Dim Active As Integer
        Dim Bound1 As Double
        Dim Bound2 As Double
        Dim Counts(,) As Integer
        Dim Edges() As Double
        Dim Histo As BoxPlotRendering.HistoParmsStructure
        Dim MaxUniques As Integer
        Dim N As Integer
        Dim NumGroups As Integer
        Dim NumUniques As Integer
        Dim U() As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim copy As HistoParmsType = Me
            If U IsNot Nothing Then copy.U = CType(U.Clone, Double())
            If Edges IsNot Nothing Then copy.Edges = CType(Edges.Clone, Double())
            If Counts IsNot Nothing Then copy.Counts = CType(Counts.Clone, Integer(,))
            Return copy
        End Function

        ''' <summary>
        ''' The settings as fields joined by ReportSettings.FieldDelimiter, in the style of the box
        ''' plot's own Serialize.
        ''' </summary>
        Friend Function Serialize() As String
            Return Active.ToString & ReportSettings.FieldDelimiter & MaxUniques.ToString
        End Function
    End Structure

End Module
End Namespace
