' Gathers four record structures for study data inside one Friend module, so they can be used only
' within this assembly. DataSetRecord nests an array of SubjectRecord, which ties those two
' together, while StudyParameters and ModelSettings stand alone. None of them has methods, so all
' initialisation falls to the code that fills them, as does keeping counts consistent with arrays.
Namespace Reporting
Friend Module StudyData
Public Structure StudyParameters
 Public Title As String
 Public Description As String
 Public SampleSize As Integer
 Public Periods As Integer
 Public Sequences As Integer
 Public Treatments As Integer
 Public Replicates As Integer
 Public Iterations As Integer
 Public MaxIterations As Integer
 Public MinSubjects As Integer
 Public MaxSubjects As Integer
 Public Dropouts As Integer
 Public Stages As Integer
 Public Blocks As Integer
 Public Covariates As Integer
 Public Outcomes As Integer
 Public Precision As Integer
 Public Interval As Integer
 Public Cohorts As Integer
 Public Draws As Integer
 Public Trials As Integer
 Public Tolerance As Double
 Public Notes As String
End Structure

Public Structure DataSetRecord
 Public Identifier As Integer
 Public Label As String
 Public Source As String
 ''' <summary>
 ''' Values and Categories are separate arrays with no enforced link to Count, and they stay Nothing
 ''' until assigned.
 ''' </summary>
 Public Values() As Double
 Public Categories() As String
 Public Mean As Double
 Public Count As Integer
 Public Rank As Integer
 Public Index As Integer
 ''' <summary>
 ''' Records holds SubjectRecord values, but copying a DataSetRecord copies only the reference to
 ''' this array, so edits through either copy affect the same subjects.
 ''' </summary>
 Public Records() As SubjectRecord
End Structure

''' <summary>
''' Contains only scalar fields, so each copy of a SubjectRecord is independent.
''' </summary>
Public Structure SubjectRecord
 Public SubjectId As Integer
 Public Sequence As Integer
 Public Weight As Double
 Public Period As Integer
 Public Treatment As Integer
End Structure

Public Structure ModelSettings
 Public Order As Integer
 Public Degree As Integer
 Public Level As Integer
 Public Rows As Integer
 Public Columns As Integer
 Public Cycles As Integer
 Public Steps As Integer
 Public Groups As Integer
 Public Alpha As Double
 Public Beta As Double
 Public Seed As Integer
 Public Restarts As Integer
 Public BatchSize As Integer
 Public ChunkSize As Integer
 Public Pivot As Integer
 Public Bins As Integer
 Public Offset As Integer
 ''' <summary>
 ''' Each of the integer arrays below starts as Nothing and carries no length rule of its own, so
 ''' each must be sized before use.
 ''' </summary>
 Public ArmSizes() As Integer
 Public GroupIndexes() As Integer
 Public Weights() As Integer
 Public Ranks() As Integer
 Public Orders() As Integer
 Public SequenceOrders() As Integer
 Public Matrix() As Integer
 Public Scores() As Integer
 Public Thresholds() As Integer
 Public Counts() As Integer
 Public Lengths() As Integer
 Public Starts() As Integer
 Public Ends() As Integer
 Public Bounds() As Integer
 Public Indexes() As Integer
 Public Totals() As Integer
 Public Margins() As Integer
 Public Sums() As Integer
 Public Variances() As Integer
 Public Sizes() As Integer
 Public Codes() As Integer
 Public Flags() As Integer
 Public Masks() As Integer
 Public Ranges() As Integer
 Public Signs() As Integer
 Public Corrections() As Integer
 Public Quotas() As Integer
 Public Shifts() As Integer
 Public Pattern() As Integer
 ''' <summary>
 ''' The scalar counters and settings that follow are Integer fields, so they default to zero when a
 ''' ModelSettings is declared.
 ''' </summary>
 Public TrialCount As Integer
 Public Hits As Integer
 Public Misses As Integer
 Public Passes As Integer
 Public Failures As Integer
 Public Retries As Integer
 Public Cutoff As Integer
 Public Limit As Integer
 Public Reserve As Integer
 Public Quota As Integer
 Public Margin As Integer
 Public Spread As Integer
 Public Gap As Integer
 Public Span As Integer
 Public Width As Integer
 Public Height As Integer
 Public Depth As Integer
 Public Radius As Integer
 Public Phase As Integer
 Public Slope As Integer
 Public Bias As Integer
 Public Gain As Integer
 Public Scale As Integer
 Public Rate As Integer
 Public Epoch As Integer
 Public Version As Integer
 Public Revision As Integer
 Public Build As Integer
 Public Major As Integer
 Public Comment As String

End Structure

End Module
End Namespace
