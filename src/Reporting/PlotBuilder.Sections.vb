Namespace Reporting
Partial Friend NotInheritable Class PlotBuilder

	''' <summary>
	''' Readies plots(index) of a report's scatter plot for drawing: axes, legend and data area as
	''' the scatter plot writer sets them, the plot title and axis titles from the axis settings, and
	''' the decimals of the horizontal and vertical tick labels the report asks for.
	''' </summary>
	Friend Shared Sub SetupPlot(ByRef index As Integer, ByRef plots() As ScatterPlots.ScatterPlotType, ByRef plotIn As ReportTypes.ScatPlotInType, ByRef cells() As ReportTypes.CellRecord, ByRef axisSettings As ReportTypes.AxisSettingsType)
		Dim sp As ScatterPlots.SpInParmsType
		sp.Labels.T = axisSettings.PlotTitle
		sp.Labels.X = axisSettings.XAxisTitle
		sp.Labels.Y = axisSettings.YAxisTitle
		plots(index) = PlotWriter2.NewPlot(sp, 0, 1, 0, 1)
		plots(index).Axis(3).Ref.DecimalsIn = plotIn.hdecimals
		plots(index).Axis(0).Ref.DecimalsIn = plotIn.vdecimals
	End Sub

End Class
End Namespace
