' A sealed, assembly-internal class that holds only private fields and has no methods.
Namespace Reporting
   Friend NotInheritable Class PageDocument
#Region " Class Data "

#Region " Local Parameters "
      Private titleText As String
      Private subTitle As String
   Private scaleValue As Double
      Private fontName As String
      Private headingText As String
      Private footerText As String
      Private pageNumber As Integer
      Private reportName As String
      Private lineCount As Integer
      Private headingFormat As ReportTypes.HeType
      ''' <summary>
      ''' VB array bounds are upper indices, so this holds two elements, at indices 0 and 1.
      ''' </summary>
      Private sectionLists(1) As ReportTypes.SectionListType

    Private options As PrintRecords.ReportOptions
    ''' <summary>
    ''' Declared without a bound, so it stays Nothing until sized with ReDim.
    ''' </summary>
    Private values() As Object
      Private rulers() As ReportTypes.RulerType
      Private labels() As String
   ''' <summary>
   ''' Upper bound 4 gives five titles, at indices 0 through 4.
   ''' </summary>
   Private columnTitles(4) As String
      Private cellRecords() As ReportTypes.CellRecord
      Private panel As FENBEFEN.PanelFrm
      Private rowCount As Integer
      Private columnCount As Integer
#End Region

#End Region


   End Class
End Namespace
