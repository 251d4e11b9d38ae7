' Declares two structures made only of Integer counts describing a design's layout. As value types
' holding no arrays, their copies are fully independent, and every field defaults to zero until it
' is assigned.
Namespace Reporting
Friend Module SequenceTables
 Public Structure PeriodDesign
  Public Periods As Integer
  Public Sequences As Integer
  Public Treatments As Integer
  Public Carryover As Integer
  Public Washout As Integer
  Public Stages As Integer
  Public Blocks As Integer
 End Structure

 Public Structure TreatmentDesign
  Public TreatmentCount As Integer
  Public SequenceCount As Integer
  Public Arms As Integer
  Public GroupCount As Integer
  Public Cells As Integer
  Public RowCount As Integer
  Public ColumnCount As Integer
 End Structure
End Module
End Namespace
