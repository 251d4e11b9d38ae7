' Holds the private per-instance state of a sealed partial reporting class: boot and layout
' settings, cell, tag, label, ruler and section arrays with their counts, a scale factor and
' footer text.
Namespace Reporting
Partial Friend NotInheritable Class StateFlagger
#Region "Dimensions"
	Private _bootType As BootSettings.BootType
	Private _frameCount As Integer
	Private _titleText As String
	Private _panelForm As FENBEFEN.PanelFrm

	Private _heKind As ReportTypes.HeType

	Private _selectedIndex As Integer
	''' <summary>
	''' Visual Basic bounds are upper indices, so this starts with one element.
	''' </summary>
	Private _itemList(0) As ReportTypes.CellRecord

	Private _tagValues(0) As Object
	Private _flagSet As CategoryModels.ReportOptions
	Private _labelTexts(0) As String

	Private _rulers(0) As ReportTypes.RulerType
	Private _rulerCount As Integer

	''' <summary>
	''' Upper bound 1 gives two elements.
	''' </summary>
	Private _sectionLists(1) As ReportTypes.SectionListType
	Private _listCount As Integer
	Private _rowCount As Integer
	Private _scaleFactor As Double

	Private _pageLayout As ReportTypes.AxisSettingsType
	Private _footerText As String

	''' <summary>
	''' Five strings, indices 0 to 4.
	''' </summary>
	Private _footerLines(4) As String
#End Region
End Class
End Namespace
