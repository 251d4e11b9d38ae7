Imports Reporting.FitModels
Imports Reporting.ReportTypes

Namespace FENBEFEN
    Partial Public NotInheritable Class MichaelisMenten
        ''' <summary>
        ''' Private fields of a NotInheritable class can be reached only by members declared in the
        ''' parts of this partial class, never by a subclass.
        ''' </summary>
        Private _fitSettings As CFitType
        ''' <summary>
        ''' Array and string fields start as Nothing until assigned; integer index and counter
        ''' fields start at zero.
        ''' </summary>
        Private _groupSettings As CFGroupType()
        Private _rowIndex As Integer
        Private _columnIndex As Integer
        Private _panel As PanelFrm
        Private _groupIndex As Integer
        Private _tableFormat As HeType
        Private _sectionNames As String()
        Private _tempLabel As String
        Private _sampleCount As Integer
        Private _levelCount As Integer
        Private _parameterCount As Integer
        Private _sectionCounter As Integer
        Private _cells As CellRecord()
        Private _pageIndex As Integer
        Private _columnNames As String()
        Private _rulers As RulerType()
        Private _currentLabel As String
        ''' <summary>
        ''' The Object element type lets one array hold values of different types, so value types
        ''' stored in it are boxed and must be cast back when read.
        ''' </summary>
        Private _rowCells As Object()
    End Class
End Namespace
