' Holds the per-instance state of one part of the partial class GeoRegCode: counters, doubles, and
' arrays of report, factor, observation and sub-model records, with no methods here to read or
' write them.
Namespace FENBEFEN
Partial Public NotInheritable Class GeoRegCode
   Private _bestTerm As Integer
   ''' <summary>
   ''' Each array field here is Nothing until it is sized or assigned, so indexing it before then
   ''' raises a NullReferenceException.
   ''' </summary>
   Private _priorMeans() As Double
   ''' <summary>
   ''' At class level, Dim declares a private field, so this field and TermFactors have the same
   ''' access as the Private fields around them.
   ''' </summary>
   Dim _classFactors() As Reporting.Factors.FactorType
   Private CellSpacing As Integer
   Private Formats() As String

   Private CurrentDf As Double
   Private _panelForm As PanelFrm

   Private FreqFactors() As Reporting.Factors.FactorType
   Private _dispersionStart As Double
   Private _categoryType As Reporting.CategoryModels.MLCatType
   Private Report As Reporting.ReportTypes.HeType

   Private TermCount As Integer
   Private _activeXsBase As Integer
   Private LineCount As Integer
   ''' <summary>
   ''' This is the only field given an initial value; the others start at their type's default, such
   ''' as zero for numbers or Nothing for arrays.
   ''' </summary>
   Private BaseValue As Double = 1.0E+09
   Private _modelDegrees As Integer
   Private Expected() As Double

   Private _iterationLimit As Integer
   Private Totals() As Double
   Private Observed() As Double

   Private _currentModel As GeoSubModelType
   Private _bestModel As GeoSubModelType
   Private _lastFormId As Integer

   Private _termArray() As Reporting.ReportTypes.CellRecord
   Private _observations() As Reporting.ObservationRow
   Private Cells() As Object
   Private StepDetails() As GeoSSDetType
   Private _subsetSummaries() As GeoSSSumType

   Private _labels() As String
   Private Rulers() As Reporting.ReportTypes.RulerType
   Private ColumnWidth As Integer
   Private Sections() As Reporting.ReportTypes.SectionListType
   Private _forceFullModel As Integer
   Private _factorCount As Integer

   Dim TermFactors() As Reporting.Factors.FactorType
   Private _missingCount As Integer
   Private _valueTypes() As Reporting.DataTypes.ValueType
   Private Variance As Double

   Private _groupNames() As String
   Private _extraValues() As Object
   Private _allFactors() As Reporting.Factors.FactorType
   Private _predictions() As Double
End Class
End Namespace
