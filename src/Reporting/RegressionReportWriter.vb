' Declares the class-level state that the report writer shares across its methods, such as model
' results, factor lists, step details, section and page counters and number formats, and loads the
' standard table rulers into that state.
#Region "Imports"

Imports FENBEFEN

#End Region

Namespace Reporting
Partial Friend NotInheritable Class RegressionReportWriter

#Region "Class Variables" 'Class-level Variables

    Private _bestTermIndex As Integer
    Private _initialBetas As Double()
    Private _factorList As Factors.FactorType()
    Private ColumnGap As Integer
    Private NumberFormats As String()
    Private CurrentDf As Double
    Private _panelForm As PanelFrm
    Private FrequencyFactors As Factors.FactorType()
    Private _alphaStart As Double
    Private _categoryState As CategoryModels.MLCatType
    Private Document As ReportTypes.HeType
    Private StepCount As Integer
    Private _baseXCount As Integer
    Private RowsOnPage As Integer
    ''' <summary>
    ''' BlankValue is the only field here given a starting value; every other field starts at its
    ''' type's default (0 or Nothing) until other code sets it.
    ''' </summary>
    Private BlankValue As Double = 1.0E9
    Private _numActive As Integer
    Private WeightedSquares As Double()
    Private _numRecords As Integer
    Private WeightedSums As Double()
    Private WeightedTotals As Double()
    Private _primaryModel As NBSubModelType
    Private _bestModel As NBSubModelType
    Private _cycleCount As Integer
    Private _coefficientRows As ReportTypes.CellRecord()
    Private _dataRows As DataRow()
    Private RowValues As Object()
    Private Steps As NBSSDetType()
    Private StepSummaries As NBSSSumType()
    Private _labels As String()
    Private _rulers As ReportTypes.RulerType()
    ''' <summary>
    ''' SectionIndex and _sectionIndex are two separate Integer fields, so updating one leaves the
    ''' other unchanged.
    ''' </summary>
    Private SectionIndex As Integer
    Private Sections As ReportTypes.SectionListType()
    Private _computeTermFits As Integer
    Private _sectionIndex As Integer
    Private TimeFactors As Factors.FactorType()
    Private _termCount As Integer
    Private _valueTypes As DataTypes.ValueType()
    Private _scaleFactor As Double
    Private _groupNames As String()
    Private _rawValues As Object()
    Private _classFactors As Factors.FactorType()
    Private _workingBetas As Double()

#End Region 'Class Variables

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub LoadRulerTables()
        ' Passes the instance field _rulers rather than a local, so whatever this call sets up is
        ' shared with every method of the class that reads _rulers.
        ReportPrinter.SetStandardRulers(_rulers, 13)
    End Sub

End Class

End Namespace
