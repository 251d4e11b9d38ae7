Namespace Reporting
''' <summary>
''' The groups of a plot procedure's group variable: the values that variable takes in the rows the
''' filter allows, in ascending order (ColumnWriter's break groups of one variable), and the group
''' of each row.
''' </summary>
Friend NotInheritable Class PlotGroups

    Private _breaks As ReportTypes.BreakParmType
    Private _factors(1) As Factors.FactorType
    Private _levels(,) As Object

    ''' <summary>The group variable typed on the panel (none when spec names no variable).</summary>
    Sub New(ByVal spec As Object)
        _breaks.MaxBreaks = 1
        _factors(1).Varin = Column(spec).Var.VarNo
        ColumnWriter.LBreaks(_breaks, _factors, _levels, False, False, 0)
    End Sub

    ''' <summary>The first variable a panel cell names; where it names none, one whose cells all read missing.</summary>
    Shared Function Column(ByVal spec As Object) As Factors.FactorType
        Dim count As Integer
        Dim found() As Factors.FactorType = Nothing
        CellWriter.ReadVariables(CStr(If(spec, "")), 0, 0, count, found)
        Return If(count > 0, found(1), New Factors.FactorType)
    End Function

    ''' <summary>True when the panel names a group variable.</summary>
    ReadOnly Property Given As Boolean
        Get
            Return _breaks.NumVars > 0
        End Get
    End Property

    ''' <summary>The number of groups.</summary>
    ReadOnly Property Count As Integer
        Get
            Return _breaks.NumBreaks
        End Get
    End Property

    ''' <summary>The group variable's name.</summary>
    ReadOnly Property Title As String
        Get
            Return If(Given, ColumnWriter.FormatFactor(_factors(1), 0, 0), "")
        End Get
    End Property

    ''' <summary>The group of a row, 0 where the group variable is missing.</summary>
    Function GroupOf(ByVal row As Integer) As Integer
        Return ColumnWriter.GetBreakGroup(row, _breaks, _factors, _levels)
    End Function

    ''' <summary>The value of a group, as the variable's format shows it.</summary>
    Function Name(ByVal group As Integer) As String
        Dim label As Object = Nothing
        Return CStr(CellWriter.ComputeLabel(_levels(1, group), _factors(1), 0, 0, "", label))
    End Function

    ''' <summary>The names of groups 1 to Count, from index 1.</summary>
    Function Names() As String()
        Dim result(Count) As String
        For group As Integer = 1 To Count
            result(group) = Name(group)
        Next
        Return result
    End Function

    ''' <summary>The number in a variable's cell of a row, Nothing when it is missing.</summary>
    Shared Function ValueAt(ByRef variable As Factors.FactorType, ByVal row As Integer) As Double?
        variable.Var.Row = row
        Dim value As Object = CellWriter.GetValue(variable.Var)
        If variable.Var.IsMissing Then Return Nothing
        Return CDbl(value)
    End Function

    ''' <summary>
    ''' The size of each group (from index 1): the number of its rows, or the sum of their counts
    ''' when countSpec names a count variable (rows missing a count left out).
    ''' </summary>
    Shared Function CategoryCounts(ByVal groups As PlotGroups, ByVal countSpec As Object) As Double()
        Dim counts As Factors.FactorType = Column(countSpec)
        Dim sizes(groups.Count) As Double
        For row As Integer = 1 To CellWriter.GetCount()
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            Dim group As Integer = groups.GroupOf(row)
            Dim size As Double? = If(counts.Var.VarNo > 0, ValueAt(counts, row), 1)
            If group > 0 AndAlso size IsNot Nothing Then sizes(group) += size.Value
        Next
        Return sizes
    End Function

End Class
End Namespace
