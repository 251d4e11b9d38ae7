Namespace Reporting
''' <summary>The data sheet reads that some procedures call under this name (see CellWriter).</summary>
Module DataReader

    ''' <summary>Reads the cell of a ValueModel variable as CellWriter.GetValue does.</summary>
    Function GetValue(ByRef v As ValueModel.ValueType) As Object
        Dim full As New DataTypes.ValueType With {.VarNo = v.VarNo, .Row = v.Row, .InternalType = v.InternalType}
        Return CellWriter.GetValue(full)
    End Function

    Function GetDataType(ByVal varNo As Integer) As DataTypes.DataKind
        Return CellWriter.GetDataType(varNo)
    End Function

    Function GetCount() As Integer
        Return CellWriter.GetCount()
    End Function

    Sub ReadVariables(ByVal spec As String, ByVal listwise As Integer, ByVal defaultReference As Integer, ByRef count As Integer, ByRef factors() As Factors.FactorType)
        CellWriter.ReadVariables(spec, listwise, defaultReference, count, factors)
    End Sub

    Sub StoreValue(ByVal value As Double, ByVal item As Integer, ByVal index As Integer, ByVal row As Integer, ByRef counts() As Integer, ByRef columns(,) As Integer)
        CellWriter.WriteStorageValue(value, item, index, row, counts, columns)
    End Sub

End Module
End Namespace
