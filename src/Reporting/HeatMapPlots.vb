Namespace Reporting
Friend Module HeatMapPlots
#Region "HeatMapPlotType TYPE DEFINITION"
 ''' <summary>
 ''' Binary serialization writes all fields, arrays included, by name, so renaming or retyping a
 ''' field stops older saved data from reading back.
 ''' </summary>
 <System.Serializable()> _
Public Structure HeatMapPlotType
 ''' <summary>
 ''' The brackets are needed because Type is a Visual Basic keyword.
 ''' </summary>
 Public [Type] As Integer
 Public NumSteps As Integer      'Number of steps for the X and Y axes
 Public SkippedRows As Integer   'The number of individual steps to skip for each row
 Public SkippedCols As Integer   'The number of individual steps to skip for each column
 Public X0 As Double
 Public XPop As Double
 Public X100 As Double
 Public YPop As Double
 Public LMin As Double
 Public LMax As Double
 Public X() As Double
 Public Scaling As Integer
 Public NumLegendTicks As Integer 'The Number of ticks on the Legend
 Public LegendDecimals As Integer 'The number of decimals to be shown for the Legend Labels
 Public LegendFont As Integer
 Public Brush() As ScatterPlots.BrushType
 Public Pen() As ScatterPlots.PenType
 Public Colors() As Integer
 Public SymColors() As ReportTypes.ColorType
 Public NumColors As Integer
 Public LegendRef As ScatterPlots.RefStructure
End Structure
#End Region

 Public Structure LegendRange
  Public Steps As Integer
  Public Low As Double
  Public High As Double
 End Structure
End Module

End Namespace
