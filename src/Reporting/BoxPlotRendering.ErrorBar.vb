Imports FENBEFEN.Enums

Namespace Reporting
Partial Module BoxPlotRendering

    ''' <summary>
    ''' Error bars of a box plot: settings, and per group (from index 1) the center and the
    ''' limits found when the plot is drawn. Multiplier, CILevel and the percentiles are kept as
    ''' the entered text. Clone copies the arrays and the line, fill and symbol settings.
    ''' </summary>
    <Serializable()> Structure ErrorBarStructure : Implements ICloneable
        Dim Active As Integer
        Dim Border As LineType
        Dim CenterType As Integer
        Dim CILevel As String
        ''' <summary>
        ''' Halved over 200. For example, a 40-pixel slot and 50 give a crossbar reaching 10 pixels
        ''' either side of center.
        ''' </summary>
        Dim CrossbarPercentWidth As Integer
        Dim CurrentVersion As Integer
        ''' <summary>
        ''' Per-group upper limit, read from index 1. Each end gets its own line from the mean and,
        ''' when ShowCrossBar is set, its own crossbar at this value.
        ''' </summary>
        Dim ErrHigh() As Double
        ''' <summary>
        ''' A True entry makes the drawing skip that group's upper end entirely. A Nothing array
        ''' counts as no end missing.
        ''' </summary>
        Dim ErrHighMissing() As Boolean
        Dim ErrLow() As Double
        Dim ErrLowMissing() As Boolean
        Dim ErrorBarType As Integer
        Dim ErrorBarTypeMedian As Integer
        Dim Fill As FillGroupsStructure
        Dim JitterRawData As Integer
        Dim Line As LineType
        Dim LineDirection As Integer
        Dim LineSource As Integer
        ''' <summary>
        ''' Groups at or past this array's length draw no error bar. The fill and border span from
        ''' the value axis minimum up to this value.
        ''' </summary>
        Dim Mean() As Double
        Dim Multiplier As String
        Dim PercentileHigh As String
        Dim PercentileLow As String
        ''' <summary>
        ''' Zero or less is drawn at 100 percent of the group slot.
        ''' </summary>
        Dim PercentWidth As Integer
        ''' <summary>
        ''' Read only when JitterRawData is nonzero, with the same /200 scaling as the crossbar.
        ''' </summary>
        Dim RawDataPercentJitter As Integer
        Dim RawSym As SymbolGroupsStructure
        Dim SD() As Double
        Dim SE() As Double
        Dim ShowBorder As Integer
        Dim ShowCrossBar As Integer
        Dim ShowErrorBar As Integer
        Dim ShowFill As Integer
        Dim ShowLine As Integer
        Dim ShowRawSymbol As Integer
        Dim ShowSymbol As Integer
        Dim Sym As SymbolGroupsStructure

        ''' <summary>
        ''' Me is assigned by value, and then every array and line, fill and symbol setting is
        ''' replaced with its Clone result, so edits to the copy do not reach the original's arrays.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim copy As ErrorBarStructure = Me
            copy.Border = CType(Border.Clone, LineType)
            copy.Fill = CType(Fill.Clone, FillGroupsStructure)
            copy.Line = CType(Line.Clone, LineType)
            copy.RawSym = CType(RawSym.Clone, SymbolGroupsStructure)
            copy.Sym = CType(Sym.Clone, SymbolGroupsStructure)
            ' A Nothing array stays Nothing in the copy.
            If ErrHigh IsNot Nothing Then copy.ErrHigh = CType(ErrHigh.Clone, Double())
            If ErrHighMissing IsNot Nothing Then copy.ErrHighMissing = CType(ErrHighMissing.Clone, Boolean())
            If ErrLow IsNot Nothing Then copy.ErrLow = CType(ErrLow.Clone, Double())
            If ErrLowMissing IsNot Nothing Then copy.ErrLowMissing = CType(ErrLowMissing.Clone, Boolean())
            If Mean IsNot Nothing Then copy.Mean = CType(Mean.Clone, Double())
            If SD IsNot Nothing Then copy.SD = CType(SD.Clone, Double())
            If SE IsNot Nothing Then copy.SE = CType(SE.Clone, Double())
            Return copy
        End Function
    End Structure

    Partial Structure PTileStructure
        ''' <summary>
        ''' A copy with its own outline and segment array.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            ' This follows the same pattern as the error bar copy. Me supplies the value fields,
            ' then OutLine and Seg are replaced with their Clone results.
            Dim copy As PTileStructure = Me
            copy.OutLine = CType(OutLine.Clone, LineType)
            If Seg IsNot Nothing Then copy.Seg = CType(Seg.Clone, PTileSegmentStructure())
            Return copy
        End Function
    End Structure

End Module
End Namespace
