Namespace Reporting
''' <summary>
''' Records of encoded data files.
''' Its types are always named through the container, so they stay out of the namespace where
''' other modules hold types of the same names.
''' </summary>
Partial Friend NotInheritable Class EncodingTools

    ''' <summary>
    ''' State of reading an encoded data file: its layout and the part shown.
    ''' </summary>
    <Serializable()> Public Structure EncodingHelper
        Dim BlockLength As Integer
        Dim BlockSize As Integer
        Dim Created As Double
        Dim CurrentFile As Integer
        Dim ErrorRow As Integer
        Dim FileName As String
        Dim FileNumber As Integer
        Dim FileVersion As Integer
        Dim FirstColumn As Integer
        Dim FirstColumnDisplayed As Integer
        Dim FirstRow As Integer
        Dim FirstRowDisplayed As Integer
        Dim Flags As Integer
        Dim HeaderLength As Integer
        Dim LastColumn As Integer
        Dim NumBlocks As Integer
        Dim NumRows As Integer
        Dim NumVars As Integer
        Dim RecordLength As Integer
        Dim RowCount As Integer
        Dim RowsScanned As Integer
    End Structure

    ''' <summary>
    ''' Parameters and their covariance matrix of one fit detail.
    ''' </summary>
    <Serializable()> Public Structure MxM_ViiDetailType
        Dim D(,) As Double
        Dim Parm() As Double
    End Structure

    ''' <summary>
    ''' Header of an encoded data file.
    ''' </summary>
    <Serializable()> Public Structure RecordHeader
        Dim BlockSize As Integer
        Dim Created As Double
        Dim FileVersion As Integer
        Dim Flags As Integer
        Dim NumBlocks As Integer
        Dim NumRows As Integer
        Dim NumVars As Integer
        Dim RecordLength As Integer
    End Structure

End Class
End Namespace
