' Groups a name, a count, an index and a values array into one record.
Namespace Reporting
Friend Structure ResultEntry
 Public Name As String
 Public Count As Integer
 Public Index As Integer
 Public Values() As Double
End Structure
End Namespace
