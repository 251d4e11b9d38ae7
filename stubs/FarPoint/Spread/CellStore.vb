' Stand-in for an outside library that cannot be had (FarPoint Spread): own code written from this
' program's calls only. The sparse store behind a sheet and behind each of its headers.
Imports FarPoint.Win.Spread.CellType

Namespace FarPoint.Win.Spread

    ''' <summary>Settings a cell, a row or a column may hold; unset ones fall back to the next level.</summary>
    Friend Class StyleData
        Friend BackColor As Color
        Friend ForeColor As Color
        Friend Font As Font
        Friend HorizontalAlignment As CellHorizontalAlignment?
        Friend Locked As Boolean?
        Friend CellType As ICellType
        Friend Renderer As HeaderRenderer
    End Class

    Friend NotInheritable Class CellData
        Inherits StyleData
        Friend Value As Object
        Friend ColumnSpan As Integer = 1
    End Class

    Friend NotInheritable Class BandData
        Inherits StyleData
        ''' <summary>Width of a column or height of a row; below zero means the default.</summary>
        Friend Size As Single = -1
        Friend Visible As Boolean = True
        Friend Resizable As Boolean = True
        Friend Tag As Object
    End Class

    ''' <summary>What changed in a sheet, so that the grid showing it redoes only that part.</summary>
    Friend Enum ChangeKind
        Content = 0
        Row = 1
        Column = 2
        Counts = 3
        All = 4
        ActiveCell = 5
    End Enum

    ''' <summary>Cells, rows and columns of one area (the sheet itself or one of its headers).</summary>
    Friend NotInheritable Class CellStore
        Friend ReadOnly Owner As SheetView
        Friend ReadOnly Cells As New Dictionary(Of Long, CellData)
        Friend ReadOnly RowBands As New Dictionary(Of Integer, BandData)
        Friend ReadOnly ColumnBands As New Dictionary(Of Integer, BandData)
        Friend ReadOnly DefaultRow As New BandData With {.Size = 20}
        Friend ReadOnly DefaultColumn As New BandData With {.Size = 60}
        Friend ReadOnly DefaultStyle As New StyleInfo

        Friend Sub New(ByVal owner As SheetView)
            Me.Owner = owner
            AddHandler DefaultStyle.Changed, Sub() Notify(ChangeKind.Counts, -1)
        End Sub

        Friend Shared Function Key(ByVal row As Integer, ByVal column As Integer) As Long
            Return (CLng(row) << 20) Or column
        End Function

        Friend Shared Function RowOf(ByVal key As Long) As Integer
            Return CInt(key >> 20)
        End Function

        Friend Shared Function ColumnOf(ByVal key As Long) As Integer
            Return CInt(key And &HFFFFFL)
        End Function

        Friend Function FindCell(ByVal row As Integer, ByVal column As Integer) As CellData
            Dim data As CellData = Nothing
            Cells.TryGetValue(Key(row, column), data)
            Return data
        End Function

        Friend Function GetCell(ByVal row As Integer, ByVal column As Integer) As CellData
            Dim data As CellData = FindCell(row, column)
            If data Is Nothing Then
                data = New CellData
                Cells(Key(row, column)) = data
            End If
            Return data
        End Function

        Friend Function GetValue(ByVal row As Integer, ByVal column As Integer) As Object
            Dim data As CellData = FindCell(row, column)
            Return If(data Is Nothing, Nothing, data.Value)
        End Function

        ''' <summary>Stores a value; True when it differs from the one held before.</summary>
        Friend Function SetValue(ByVal row As Integer, ByVal column As Integer, ByVal value As Object) As Boolean
            Dim data As CellData = FindCell(row, column)
            If data Is Nothing Then
                If IsEmpty(value) Then Return False
                data = GetCell(row, column)
            End If
            If Object.Equals(data.Value, value) Then Return False
            data.Value = value
            Return True
        End Function

        Friend Shared Function IsEmpty(ByVal value As Object) As Boolean
            Return value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value) = "")
        End Function

        Friend Function Bands(ByVal rows As Boolean) As Dictionary(Of Integer, BandData)
            Return If(rows, RowBands, ColumnBands)
        End Function

        ''' <summary>The band at an index, or the default band for index -1; Nothing when unset.</summary>
        Friend Function FindBand(ByVal rows As Boolean, ByVal index As Integer) As BandData
            If index < 0 Then Return If(rows, DefaultRow, DefaultColumn)
            Dim data As BandData = Nothing
            Bands(rows).TryGetValue(index, data)
            Return data
        End Function

        Friend Function GetBand(ByVal rows As Boolean, ByVal index As Integer) As BandData
            Dim data As BandData = FindBand(rows, index)
            If data Is Nothing Then
                data = New BandData
                Bands(rows)(index) = data
            End If
            Return data
        End Function

        ''' <summary>Width of a column or height of a row, the default one where none is set.</summary>
        Friend Function BandSize(ByVal rows As Boolean, ByVal index As Integer) As Single
            Dim data As BandData = FindBand(rows, index)
            If data IsNot Nothing AndAlso data.Size >= 0 Then Return data.Size
            Return FindBand(rows, -1).Size
        End Function

        Friend Function BandVisible(ByVal rows As Boolean, ByVal index As Integer) As Boolean
            Dim data As BandData = FindBand(rows, index)
            Return data Is Nothing OrElse data.Visible
        End Function

        ''' <summary>The first setting found in the cell, its row, its column, then the default band.</summary>
        Friend Function Resolve(Of T)(ByVal row As Integer, ByVal column As Integer, ByVal pick As Func(Of StyleData, T), ByVal isSet As Func(Of T, Boolean)) As T
            For Each level As StyleData In New StyleData() {FindCell(row, column), FindBand(True, row), FindBand(False, column), DefaultRow, DefaultColumn}
                If level IsNot Nothing AndAlso isSet(pick(level)) Then Return pick(level)
            Next
            Return Nothing
        End Function

        Friend Function RowCollection() As SheetBandCollection(Of Row)
            Return New SheetBandCollection(Of Row)(Function(first, last) New Row(Me, first, last))
        End Function

        Friend Function ColumnCollection() As SheetBandCollection(Of Column)
            Return New SheetBandCollection(Of Column)(Function(first, last) New Column(Me, first, last))
        End Function

        Friend Sub Notify(ByVal kind As ChangeKind, ByVal index As Integer)
            Owner.OnStoreChanged(Me, kind, index)
        End Sub

        Friend Sub NotifyCell(ByVal row As Integer, ByVal column As Integer, ByVal valueChanged As Boolean)
            Owner.OnStoreCellChanged(Me, row, column, valueChanged)
        End Sub
    End Class

End Namespace
