' Flattens a box plot's settings into one delimited text record, and makes copies of the
' structures that hold box plot input and drawing parameters. Serialize walks the plot structure
' in a fixed order (header counts, axes, both box sides, lines, gridlines, order entries, density
' and error-bar settings). It appends each plain value, or each nested Serialize result, after the
' configured field delimiter. Serialize also changes the structure: it sets version numbers and
' writes the displayed sub-order back into Order before emitting it. The Clone methods copy plain
' fields by assignment and replace each nested group and array element with its own Clone result.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.PowerPacks
Imports TXTextControl
Imports Nevron.Chart
Imports Extreme.Numerics
Imports Extreme.Mathematics

Namespace Reporting
Partial Module BoxPlotRendering
	
	Partial Structure BoxPlotStructure
		'
		'
		'
		Friend Function Serialize() As String
			' Fields are joined only by this delimiter, with no names or markers. The position of
			' each value in the record is its only identity, so inserting, removing or reordering
			' any append changes the format.
			Dim delimChar As String
			Dim i As Integer
			'
			delimChar = ReportSettings.FieldDelimiter
			' Because Serialize is an instance method of a structure, this assignment changes the
			' caller's Version field as well as the output. Every record written here is tagged as
			' version 1, whatever the structure held before.
			Version = 1 ' <<<<<<<<<<<<<<<<<<<<<<<<<<<< BE CAREFUL!!!
			' = 0 Original fast 8 point version
			' = 1 More exact calculations
			Serialize = Version.ToString
			' The function name serves as the string accumulator. Each append builds a new string
			' from the previous one.
			Serialize = Serialize & delimChar & NumFactors.ToString
			' The enum is written as its integer value, not its name. This also happens for
			' ErrBar.LineSource further down.
			Serialize = Serialize & delimChar & CType(Formtype, Integer).ToString
			Serialize = Serialize & delimChar & NumItems.ToString
			' NumLines and NumOrder are written here, ahead of the Line and Order runs they size.
			' A parser therefore knows how many values those runs contain before it reaches them.
			Serialize = Serialize & delimChar & NumLines.ToString
			Serialize = Serialize & delimChar & NumOrder.ToString
			Serialize = Serialize & delimChar & NumSyms.ToString
			Serialize = Serialize & delimChar & NumSymRefs.ToString
			' X Axis
			Serialize = Serialize & delimChar & Axis(2).Serialize()
			' Y ticks
			Serialize = Serialize & delimChar & Axis(3).Serialize()
			' Left axis ticks
			Serialize = Serialize & delimChar & Axis(0).Serialize()
			' Right axis ticks
			Serialize = Serialize & delimChar & Axis(1).Serialize()
			'
			Serialize = Serialize & delimChar & Box.Side(0).BorderLine.Serialize
			'
			Serialize = Serialize & delimChar & Box.Side(1).BorderLine.Serialize
			'''''''''''''''''''''
			Serialize = Serialize & delimChar & Box.Serialize
			' Per-side groups are written side 0 then side 1, each pair adjacent. This pattern
			' repeats for crossbars, whiskers, connectors and outlier symbols.
			Serialize = Serialize & delimChar & Box.Side(0).BoxFill.Serialize
			Serialize = Serialize & delimChar & Box.Side(1).BoxFill.Serialize
			Serialize = Serialize & delimChar & GapGroup.ToString
			Serialize = Serialize & delimChar & GapSubgroup.ToString
			Serialize = Serialize & delimChar & GapAddedPlots.ToString
			Serialize = Serialize & delimChar & OverlayAddedPlots.ToString
			Serialize = Serialize & delimChar & DataLabel.Serialize
			Serialize = Serialize & delimChar & DataLabelPosition.ToString
			' The crossbar line, tick and percent settings come right after the data label fields.
			' Each setting is written as a side 0, side 1 pair.
			Serialize = Serialize & delimChar & Box.Side(0).Crossbar.Serialize
			Serialize = Serialize & delimChar & Box.Side(1).Crossbar.Serialize
			Serialize = Serialize & delimChar & Box.Side(0).CrossbarTick.ToString
			Serialize = Serialize & delimChar & Box.Side(1).CrossbarTick.ToString
			Serialize = Serialize & delimChar & Box.Side(0).CrossbarPct.ToString
			Serialize = Serialize & delimChar & Box.Side(1).CrossbarPct.ToString
			'''''''''''''''''''''''''''''''''''''''''''''''''''''''''
			For i = 1 To NumLines
				' Lines are indexed from 1 here, so Line(0) is never written. With NumLines = 3,
				' exactly three line records follow; with NumLines = 0 or less, the loop body
				' never runs and nothing is appended.
				Serialize = Serialize & delimChar & Line(i).Serialize
			Next i
			' The whisker and connector pairs follow directly after the last line record, so their
			' position shifts with NumLines.
			Serialize = Serialize & delimChar & Box.Side(0).Whisker.Serialize
			Serialize = Serialize & delimChar & Box.Side(1).Whisker.Serialize
			Serialize = Serialize & delimChar & Box.Side(0).ConnectBetween.Serialize
			Serialize = Serialize & delimChar & Box.Side(1).ConnectBetween.Serialize
			Serialize = Serialize & delimChar & Box.Side(0).ConnectWithin.Serialize
			Serialize = Serialize & delimChar & Box.Side(1).ConnectWithin.Serialize
			'
			Serialize = Serialize & delimChar & Box.ConnectBetween50.Serialize
			' Box-level connectors for the 50th percentile and the means are not per side, so each
			' appears once.
			Serialize = Serialize & delimChar & Box.ConnectWithin50.Serialize
			Serialize = Serialize & delimChar & Box.ConnectBetweenMeans.Serialize
			Serialize = Serialize & delimChar & Box.ConnectWithinMeans.Serialize
			' Outer gridlines
			Serialize = Serialize & delimChar & GridLine1(0).Serialize
			' Gridline arrays are written as index 0 then index 1, outer pair before inner pair.
			Serialize = Serialize & delimChar & GridLine1(1).Serialize
			' Inner gridlines
			Serialize = Serialize & delimChar & GridLine2(0).Serialize
			Serialize = Serialize & delimChar & GridLine2(1).Serialize
			'
			Serialize = Serialize & delimChar & Grid75.Serialize
			Serialize = Serialize & delimChar & Grid50.Serialize
			Serialize = Serialize & delimChar & Grid25.Serialize
			'
			Serialize = Serialize & delimChar & Labs.Serialize
			Serialize = Serialize & delimChar & Legend.Serialize
			Serialize = Serialize & delimChar & LegendBP.Serialize
			Serialize = Serialize & delimChar & MedianLine.Serialize
			Serialize = Serialize & delimChar & MedianSymbols.Serialize
			Serialize = Serialize & delimChar & Meta.Serialize
			' Before Order is written, each displayed sub-order entry is copied back to its slot
			' in the full order. For example, SubOrderIndexes(0) = 2 and SubOrder(0) = 5 set
			' Order(2) = 5. The loop is inclusive, so it runs NumOrderDisplayed + 1 times and
			' needs SubOrder and SubOrderIndexes to reach index NumOrderDisplayed.
			For i = 0 To NumOrderDisplayed
				Order(SubOrderIndexes(i)) = SubOrder(i)
			Next i
			' Order is written from index 0 through NumOrder inclusive. With NumOrder = 3, four
			' values are appended, one more than the count written near the start of the record.
			For i = 0 To NumOrder
				Serialize = Serialize & delimChar & Order(i).ToString
			Next i
			' The percentile and outlier symbol groups follow the order run, again as side 0 then
			' side 1 pairs.
			Serialize = Serialize & delimChar & PD.Serialize
			Serialize = Serialize & delimChar & PTile.Serialize
			Serialize = Serialize & delimChar & Box.Side(0).OutlierMildSymbols.Serialize
			Serialize = Serialize & delimChar & Box.Side(1).OutlierMildSymbols.Serialize
			Serialize = Serialize & delimChar & Box.Side(0).OutlierSevereSymbols.Serialize
			Serialize = Serialize & delimChar & Box.Side(1).OutlierSevereSymbols.Serialize
			Serialize = Serialize & delimChar & DotPlot.Serialize
			Serialize = Serialize & delimChar & ExtraSymbols.Serialize
			Serialize = Serialize & delimChar & Xfactor.ToString
			Serialize = Serialize & delimChar & Yfactor.ToString
			Serialize = Serialize & delimChar & Ex.Serialize
			' Density settings are written member by member instead of through a single Serialize
			' call. The With block only shortens the references and adds nothing to the output.
			With Density
				' Density's own Version leads its block, so that sub-record carries its own format
				' number inside the outer record.
				Serialize = Serialize & delimChar & .Version.ToString
				Serialize = Serialize & delimChar & .Active.ToString
				Serialize = Serialize & delimChar & .NumCalcPoints.ToString
				Serialize = Serialize & delimChar & .IntWidthMethod.ToString
				Serialize = Serialize & delimChar & .IntWidthPctRange.ToString
				Serialize = Serialize & delimChar & .SmoothMethod.ToString
				Serialize = Serialize & delimChar & .Shape.ToString
				Serialize = Serialize & delimChar & .PercentWidth.ToString
				Serialize = Serialize & delimChar & .ShowDensity.ToString
				Serialize = Serialize & delimChar & .ShowFill.ToString
				Serialize = Serialize & delimChar & .ShowBorder.ToString
				Serialize = Serialize & delimChar & .Border.Serialize
				Serialize = Serialize & delimChar & .Fill.Serialize
			End With
			'
			ErrBar.CurrentVersion = 1
			' Like Version above, this overwrites the stored error-bar version before writing it.
			' Every record claims error-bar format 1.
			Serialize = Serialize & delimChar & ErrBar.CurrentVersion.ToString
			Serialize = Serialize & delimChar & ErrBar.Active.ToString
			Serialize = Serialize & delimChar & ErrBar.LineDirection.ToString
			' Multiplier has no ToString call. With Option Strict Off, & converts it to text
			' implicitly, and the same happens for CILevel and the percentile fields below.
			Serialize = Serialize & delimChar & ErrBar.Multiplier
			Serialize = Serialize & delimChar & ErrBar.ErrorBarType.ToString
			Serialize = Serialize & delimChar & ErrBar.PercentWidth.ToString
			Serialize = Serialize & delimChar & ErrBar.CrossbarPercentWidth.ToString
			Serialize = Serialize & delimChar & ErrBar.ShowBorder.ToString
			Serialize = Serialize & delimChar & ErrBar.ShowCrossBar.ToString
			Serialize = Serialize & delimChar & ErrBar.ShowErrorBar.ToString
			Serialize = Serialize & delimChar & ErrBar.ShowFill.ToString
			Serialize = Serialize & delimChar & ErrBar.ShowLine.ToString
			' LineSource is written as its integer value, like Formtype near the start of the
			' record.
			Serialize = Serialize & delimChar & CType(ErrBar.LineSource, Integer).ToString
			Serialize = Serialize & delimChar & ErrBar.ShowSymbol.ToString
			Serialize = Serialize & delimChar & ErrBar.Border.Serialize
			Serialize = Serialize & delimChar & ErrBar.Fill.Serialize
			Serialize = Serialize & delimChar & ErrBar.Line.Serialize
			Serialize = Serialize & delimChar & ErrBar.Sym.Serialize
			' HP is not an error-bar member, but it sits between ErrBar.Sym and ErrBar.CenterType.
			' Moving it would shift every later field.
			Serialize = Serialize & delimChar & HP.Serialize
			Serialize = Serialize & delimChar & ErrBar.CenterType.ToString
			Serialize = Serialize & delimChar & ErrBar.ShowRawSymbol.ToString
			Serialize = Serialize & delimChar & ErrBar.JitterRawData.ToString
			Serialize = Serialize & delimChar & ErrBar.RawDataPercentJitter.ToString
			Serialize = Serialize & delimChar & ErrBar.RawSym.Serialize
			Serialize = Serialize & delimChar & ErrBar.ErrorBarTypeMedian.ToString
			' These three numeric values are also concatenated through implicit conversion rather
			' than ToString.
			Serialize = Serialize & delimChar & ErrBar.CILevel
			Serialize = Serialize & delimChar & ErrBar.PercentileLow
			Serialize = Serialize & delimChar & ErrBar.PercentileHigh
			' last updates on Oct 13, 2016
			Serialize = Serialize & delimChar & OverlaySubgroups.ToString
			''''''''''' added on Oct 13, 2016
			Serialize = Serialize & delimChar & ReverseGroupAxisOrder.ToString
			' ReverseSubGroupOrder is the last field appended, so the record ends without a
			' trailing delimiter.
			Serialize = Serialize & delimChar & ReverseSubGroupOrder.ToString
			'''''''''''''''''''''''
			'
		End Function
	End Structure
	''' <summary>
	''' Serializable marks the structure for .NET runtime serialization. Clone is a separate,
	''' hand-written copy path.
	''' </summary>
	<Serializable()> Structure BoxPlotInStructure
		Implements System.ICloneable
		Dim Version As Integer
		Dim InString As String
		Dim SPL As SpInParmsType
		Dim XYData() As PlotArrayType
		Dim YMinMax As MinMaxType
		''' <summary>
		''' Returns a new structure in which each nested value is produced by that value's own
		''' Clone. When a nested Clone returns Nothing, the field gets Nothing, which for a
		''' structure type is its default value.
		''' </summary>
		Friend Function Clone() As Object Implements System.ICloneable.Clone
			Dim result As New BoxPlotInStructure
			Dim tmpObj As Object
			Dim nObs As Integer
			Dim i As Integer
			'
			result.Version = Version
			result.InString = InString
			tmpObj = SPL.Clone
			result.SPL = If(tmpObj Is Nothing, Nothing, DirectCast(tmpObj, SpInParmsType))
			' When XYData is Nothing, the copy's array stays Nothing too. Otherwise it gets the
			' same upper bound: an array with upper bound 9 yields ten cloned elements, indexes 0
			' through 9.
			If (Not XYData Is Nothing) Then
				nObs = XYData.GetUpperBound(0)
				ReDim result.XYData(nObs)
				For i = 0 To nObs
					tmpObj = XYData(i).Clone
					result.XYData(i) = If(tmpObj Is Nothing, Nothing, DirectCast(tmpObj, PlotArrayType))
				Next i
			End If
			tmpObj = YMinMax.Clone
			result.YMinMax = If(tmpObj Is Nothing, Nothing, DirectCast(tmpObj, MinMaxType))
			'
			Return result
		End Function
	End Structure
	<Serializable()> Structure BoxPlotParmsHalfStructure
		Implements System.ICloneable
		Dim Version As Integer
		Dim ShowBoxExtensions As Integer
		Dim ShowBoxFill As Integer
		Dim ShowBoxBorder As Integer
		Dim ShowConnectWithin As Integer
		Dim ShowConnectBetween As Integer
		Dim ShowCrossbar As Integer
		Dim ShowMildOutliers As Integer
		Dim ShowSevereOutliers As Integer
		Dim ShowWhisker As Integer
		Dim SourceCrossbar As Integer
		Dim SourceWhisker As Integer
		Dim BorderLine As LineType
		Dim BoxFill As FillGroupsStructure
		Dim ConnectBetween As LineType
		Dim ConnectWithin As LineType
		Dim Crossbar As LineType
		Dim CrossbarTick As Integer
		Dim CrossbarPct As Integer
		Dim OutlierMildSymbols As SymbolGroupsStructure
		Dim OutlierSevereSymbols As SymbolGroupsStructure
		Dim Whisker As LineType
		Friend Function Clone() As Object Implements System.ICloneable.Clone
			' Declared without New; as a structure, result still starts with every field at its
			' default before the copies below fill it.
			Dim result As BoxPlotParmsHalfStructure
			
			' Integer flags and settings are copied by plain assignment, since they are values.
			result.Version = Version
			result.ShowBoxExtensions = ShowBoxExtensions
			result.ShowBoxFill = ShowBoxFill
			result.ShowBoxBorder = ShowBoxBorder
			result.ShowConnectWithin = ShowConnectWithin
			result.ShowConnectBetween = ShowConnectBetween
			result.ShowCrossbar = ShowCrossbar
			result.ShowMildOutliers = ShowMildOutliers
			result.ShowSevereOutliers = ShowSevereOutliers
			result.ShowWhisker = ShowWhisker
			result.SourceCrossbar = SourceCrossbar
			result.SourceWhisker = SourceWhisker
			Dim tmpObj As Object
			' Each line, fill and symbol group is copied through its own Clone and cast back. A
			' Nothing result leaves that field at its default.
			tmpObj = BorderLine.Clone
			result.BorderLine = If(tmpObj Is Nothing, Nothing, DirectCast(tmpObj, LineType))
			tmpObj = BoxFill.Clone
			result.BoxFill = If(tmpObj Is Nothing, Nothing, DirectCast(tmpObj, FillGroupsStructure))
			tmpObj = ConnectBetween.Clone
			result.ConnectBetween = If(tmpObj Is Nothing, Nothing, DirectCast(tmpObj, LineType))
			tmpObj = ConnectWithin.Clone
			result.ConnectWithin = If(tmpObj Is Nothing, Nothing, DirectCast(tmpObj, LineType))
			tmpObj = Crossbar.Clone
			result.Crossbar = If(tmpObj Is Nothing, Nothing, DirectCast(tmpObj, LineType))
			' CrossbarTick and CrossbarPct are plain integers, so they are copied directly between
			' the cloned groups.
			result.CrossbarTick = CrossbarTick
			result.CrossbarPct = CrossbarPct
			tmpObj = OutlierMildSymbols.Clone
			result.OutlierMildSymbols = If(tmpObj Is Nothing, Nothing, DirectCast(tmpObj, SymbolGroupsStructure))
			tmpObj = OutlierSevereSymbols.Clone
			result.OutlierSevereSymbols = If(tmpObj Is Nothing, Nothing, DirectCast(tmpObj, SymbolGroupsStructure))
			tmpObj = Whisker.Clone
			result.Whisker = If(tmpObj Is Nothing, Nothing, DirectCast(tmpObj, LineType))
			'
			Return result
		End Function
	End Structure
	<Serializable()> Partial Structure BoxPlotParmsStructure
		Implements System.ICloneable
		Dim Version As Integer
		Dim ShowBoxPlot As Integer
		Dim BoxWidth As Integer
		Dim ConnectBetween50 As LineType
		Dim ConnectWithin50 As LineType
		Dim ConnectBetweenMeans As LineType
		Dim ConnectWithinMeans As LineType
		Dim FenceType As Integer
		Dim Jitter As Integer
		Dim PercentJitterWidth As Integer
		Dim PercentWidth As Integer
		Dim MultInnerFence As Double
		Dim MultOuterFence As Double
		'
		Dim Notched As Integer
		Dim NumSections As Integer
		Dim PcntInnerFence As Double
		Dim PcntOuterFence As Double
		Dim ShowConnectBetween50 As Integer
		Dim ShowConnectWithin50 As Integer
		Dim ShowConnectBetweenMeans As Integer
		Dim ShowConnectWithinMeans As Integer
		Dim ShowDotPlot As Integer
		Dim ShowMedianExtension As Integer
		Dim ShowMedianLine As Integer
		Dim ShowMedianSymbol As Integer
		Dim Side() As BoxPlotParmsHalfStructure
		Dim SourceMedian As Integer
		Dim GroupStart As Integer
		Dim N As Integer
		Dim NumGroups As Integer
		Dim NumGroupsActive As Integer
		Dim YMin As Double
		Dim YMax As Double
		Dim XMin As Double
		Dim XMax As Double
		Dim PercentileType As Integer
		Dim Space As Integer
		Friend Function Clone() As Object Implements System.ICloneable.Clone
			' Copies the parameter set the same way as the half structure: value fields by
			' assignment, line groups and each Side element through Clone.
			Dim result As New BoxPlotParmsStructure
			Dim nSides As Integer
			Dim i As Integer
			Dim tmpObj As Object
			'
			result.Version = Version
			result.ShowBoxPlot = ShowBoxPlot
			result.BoxWidth = BoxWidth
			tmpObj = ConnectBetween50.Clone
			result.ConnectBetween50 = If(tmpObj Is Nothing, Nothing, DirectCast(tmpObj, LineType))
			tmpObj = ConnectWithin50.Clone
			result.ConnectWithin50 = If(tmpObj Is Nothing, Nothing, DirectCast(tmpObj, LineType))
			tmpObj = ConnectBetweenMeans.Clone
			result.ConnectBetweenMeans = If(tmpObj Is Nothing, Nothing, DirectCast(tmpObj, LineType))
			tmpObj = ConnectWithinMeans.Clone
			result.ConnectWithinMeans = If(tmpObj Is Nothing, Nothing, DirectCast(tmpObj, LineType))
			result.FenceType = FenceType
			result.Jitter = Jitter
			result.PercentJitterWidth = PercentJitterWidth
			result.PercentWidth = PercentWidth
			result.MultInnerFence = MultInnerFence
			result.MultOuterFence = MultOuterFence
			'
			result.Notched = Notched
			result.NumSections = NumSections
			result.PcntInnerFence = PcntInnerFence
			result.PcntOuterFence = PcntOuterFence
			result.ShowConnectBetween50 = ShowConnectBetween50
			result.ShowConnectWithin50 = ShowConnectWithin50
			result.ShowConnectBetweenMeans = ShowConnectBetweenMeans
			result.ShowConnectWithinMeans = ShowConnectWithinMeans
			result.ShowDotPlot = ShowDotPlot
			result.ShowMedianExtension = ShowMedianExtension
			result.ShowMedianLine = ShowMedianLine
			result.ShowMedianSymbol = ShowMedianSymbol
			' A Nothing Side array stays Nothing in the copy. Otherwise the copy keeps the same
			' upper bound, and each element is copied with BoxPlotParmsHalfStructure.Clone, so a
			' two-side array gives two independent copies.
			If (Not Side Is Nothing) Then
				nSides = Side.GetUpperBound(0)
				ReDim result.Side(nSides)
				For i = 0 To nSides
					tmpObj = Side(i).Clone
					result.Side(i) = If(tmpObj Is Nothing, Nothing, DirectCast(tmpObj, BoxPlotParmsHalfStructure))
				Next i
			End If
			' The remaining fields are numbers and are copied by value, which finishes the copy.
			result.SourceMedian = SourceMedian
			result.GroupStart = GroupStart
			result.N = N
			result.NumGroups = NumGroups
			result.NumGroupsActive = NumGroupsActive
			result.YMin = YMin
			result.YMax = YMax
			result.XMin = XMin
			result.XMax = XMax
			result.PercentileType = PercentileType
			result.Space = Space
			'
			Return result
		End Function
	End Structure
	
End Module
End Namespace
