Namespace Reporting
''' <summary>
''' Types of the forest plot: its input rows, settings and the row list kept for the plot form.
''' </summary>
Partial Module ForestPlot

    ''' <summary>
    ''' The rows of a forest plot as the plot form lists them, used from index 1. Clone copies
    ''' the arrays, so the form's copy can change on its own.
    ''' </summary>
    <Serializable()> Structure ForestDataStructure : Implements ICloneable
        Dim F() As Integer
        Dim NumRows As Integer
        Dim RowInd() As Integer
        Dim RowLabIn() As String
        Dim RowLabOut() As String
        Dim RowNo() As Integer

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim copy As ForestDataStructure = Me
            If F IsNot Nothing Then copy.F = CType(F.Clone, Integer())
            If RowInd IsNot Nothing Then copy.RowInd = CType(RowInd.Clone, Integer())
            If RowLabIn IsNot Nothing Then copy.RowLabIn = CType(RowLabIn.Clone, String())
            If RowLabOut IsNot Nothing Then copy.RowLabOut = CType(RowLabOut.Clone, String())
            If RowNo IsNot Nothing Then copy.RowNo = CType(RowNo.Clone, Integer())
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' One plotted row: estimate Y with its interval YLow to YHigh, Z the interval width, Text
    ''' its label and Group, Grp1 and Grp2 its group numbers.
    ''' </summary>
    <Serializable()> Structure ForestPlotArrayType
        Dim Group As Integer
        Dim Grp1 As Integer
        Dim Grp2 As Integer
        Dim Text As String
        Dim X As Double
        Dim Y As Double
        Dim YHigh As Double
        Dim YLow As Double
        Dim Z As Double
    End Structure

    <Serializable()> Structure ForestPlotInStructure
        Dim InString As String
        Dim SPL As ScatterPlots.SpInParmsType
        Dim XYData() As ForestPlotArrayType
    End Structure

    ''' <summary>
    ''' Settings of one forest plot drawing.
    ''' </summary>
    <Serializable()> Structure ForestPlotStructure
        Dim FormType As FENBEFEN.Enums._FormType
        Dim InString As String
        Dim PlotSubType As FENBEFEN.Enums._ForestSubType

        ''' <summary>
        ''' Keeps the form type and the settings string the plot is drawn with.
        ''' </summary>
        Sub SetupForm(ByVal form As FENBEFEN.Enums._FormType, ByVal settings As String)
            FormType = form
            InString = settings
        End Sub
    End Structure

End Module
End Namespace
