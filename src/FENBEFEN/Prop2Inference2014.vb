' Declares the per-instance state of this partial class: model and option objects, record, value,
' label and ruler arrays, section lists and indices, counters, a significance level and integer
' and boolean flags.
Option Strict Off
Option Explicit On
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class Prop2Inference2014

    Private _bootModel As BootSettings.BootType
    Private _sampleTotal As Integer
    Private _panelForm As PanelFrm
    Private _heModel As ReportTypes.HeType
    Private _crossTab As Tables.CrossTab22Type
    ''' <summary>
    ''' Declaring an array with upper bound 0 gives one slot, index 0, so these arrays start with a
    ''' single Nothing entry.
    ''' </summary>
    Private Records(0) As ReportTypes.CellRecord
    Private _rawValues(0) As Object
    Private _hideLabels As Integer = 0
    Private Profile As CategoryModels.ReportOptions
    Private _labels(0) As String
    Private _rulers(0) As ReportTypes.RulerType
    Private _rulerIndex As Integer
    ''' <summary>
    ''' Upper bound 1 gives two slots, indices 0 and 1.
    ''' </summary>
    Private _sectionLists(1) As ReportTypes.SectionListType
    ''' <summary>
    ''' Not allocated, so this is Nothing until it is sized with ReDim.
    ''' </summary>
    Private _sectionIndices() As Integer
    Private _columnCount As Integer
    Private _rowCount As Integer
    Private _significanceLevel As Double
    Private _resultData As ReportTypes.AxisSettingsType
    ''' <summary>
    ''' Upper bound 4 gives five slots, indices 0 through 4, matching _sectionSwitches.
    ''' </summary>
    Private _groupNames(4) As String
    ''' <summary>
    ''' A field initializer, so the lookup runs each time an instance is constructed.
    ''' </summary>
    Private _cellSuffix As String = StringTable.GetString(29085)
    Private _pictureCount As Integer
    ''' <summary>
    ''' Starts as True.
    ''' </summary>
    Private _isTwoTailed As Boolean = True
    Private _anySectionShown As Integer
    Private _plotSettingsRecord As Integer
    Private _editInteractiveRecord As Integer
    Private _sectionSwitches(4) As Integer
    Private _selectedIndex As Integer

End Class
End Namespace
