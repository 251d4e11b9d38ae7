Namespace Reporting
Partial Module FileApi

    ''' <summary>
    ''' Properties of one variable as an encoded data file stores them.
    ''' </summary>
    <Serializable()> Public Structure NDBVarInfoType
        Dim DataType As Integer
        Dim Format As String
        Dim Label As String
        Dim Name As String
        Dim Transform As String
        Dim ValueLabel As String
    End Structure

End Module
End Namespace
