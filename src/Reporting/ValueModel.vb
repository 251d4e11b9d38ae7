Namespace Reporting
''' <summary>
''' Cell reading records.
''' Its types are always named through the container, so they stay out of the namespace where
''' other modules hold types of the same names.
''' </summary>
Partial Friend NotInheritable Class ValueModel

    ''' <summary>
    ''' A cell to read: its row, its variable and how to read it.
    ''' </summary>
    <Serializable()> Public Structure ValueType
        Dim InternalType As FENBEFEN.Enums._InternalType
        Dim Row As Integer
        Dim VarNo As Integer
    End Structure

    ''' <summary>
    ''' Cell type of a data column: the number format it shows and its decimal places.
    ''' </summary>
    Public Class ReaderOptions
        Implements FarPoint.Win.Spread.CellType.ICellType
        Public ReadOnly Format As String
        Public ReadOnly Decimals As Integer

        Public Sub New(ByVal format As String, ByVal decimals As Integer)
            Me.Format = format
            Me.Decimals = decimals
        End Sub
    End Class

End Class
End Namespace
