Namespace Reporting
''' <summary>
''' Holds fields only. Each array stays Nothing until assigned, so code must check it before
''' indexing, and each count starts at zero.
''' </summary>
Friend NotInheritable Class SampleBuffer

    Private itemCount As Integer

    Private itemIndexes() As Integer

    Private columnCount As Integer

    Private title As String

    Private panel As FENBEFEN.PanelFrm

    Private codeCount As Integer

    Private codes() As Integer

    Private signCount As Integer

    Private errorCount As Integer

    ''' <summary>
    ''' Typed Object, so an entry can hold a value of any type and must be cast when read.
    ''' </summary>
    Private pairs(,) As Object

    Private rowCount As Integer

    Private rowIndex As Integer

    Private variableName As String

    Private sampleCount As Integer

    Private sampleIndex As Integer

    Private sampleTotal As Double

    Private sampleIndexes() As Integer

    Private classCount As Integer

    Private classCounts() As Integer

    Private rowTotal As Integer

    Private iterationCount As Integer

    Private cells() As ReportTypes.CellRecord

    Private sampleMean As Double

    Private objectIndex As Integer

    Private sampleValues() As Double

    Private groupCount As Integer

    Private labels() As String

    Private labelCount As Integer

    Private groupNames() As String

    Private token As String

    Private results(,) As Object
End Class
End Namespace
