' Holds a flat set of analysis settings and accumulated sums as one value type with no methods, so
' any code that uses it reads and writes the fields directly. Because it is a Structure, assigning
' it copies the scalar fields. The array fields, such as TreatmentNames, Doses, SampleSizes,
' XIncludedInSub and Indexes2, are references, so every copy shares the same arrays.
Namespace Reporting
Friend Structure Analysis2
 Public Power As Double
 Public Method As String
 ''' <summary>
 ''' Array fields start as Nothing, so callers must size them with ReDim or assign an array before
 ''' indexing.
 ''' </summary>
 Public TreatmentNames() As String
 Public Threshold As Double
 Public Margin2 As Double
 Public Doses() As Double
 Public Model As String
 Public Remark As String

 Public Stage As Integer
 Public Cohort As Integer
 Public PeriodNumber As Integer
 Public SequenceNumber As Integer
 Public SampleSizes() As Integer

 Public Variance As Double
 Public Sigma As Double
 Public Lower As Double
 Public Upper As Double
 Public CodingType As Integer
 Public NumXs As Integer
 Public SumExposure As Double
 Public SumFreq As Double
 Public SumLnGammaY As Double
 Public SumY As Double
 Public SumYLnExposure As Double
 Public SumYLnY As Double
 Public XIncludedInSub() As Integer
 ''' <summary>
 ''' Brackets are needed because Step is a Visual Basic keyword.
 ''' </summary>
 Public [Step] As Double
 Public ModelType As CategoryModels.MdlModelType
 Public Delta As Double
 Public Ratio As Double
 Public Iterations2 As Integer
 Public Seeds As Integer
 Public Offset2 As Double
 Public Rows As Integer
 Public Columns As Integer
 Public Groups As Integer
 Public Rounds As Integer
 Public CountType As CategoryModels.MLCountType
 Public BatchSize As Integer
 Public Outcomes As Integer
 Public Depth As Integer
 Public Mean As Double
 Public Deviation As Double
 Public Cycles As Integer
 Public Minimum As Double
 Public Maximum As Double

 Public Storage As SectionVariable.StorageType
 Public Levels As Integer
 Public Shift As Integer
 Public Window As Integer
 Public Scaling As Double
 Public Indexes2() As Integer
 Public Alpha2 As Double
 Public Gamma As Double
 Public Kappa As Double
 Public Lambda As Double
 Public Eta As Double
 Public Theta As Double
 Public Caption As String
 Public Repeats As Integer
 Public Samples As Integer
 Public Label2 As String
 Public Attempts As Integer
 Public Timeout As Integer
 Public Ceiling As Double
End Structure
End Namespace
