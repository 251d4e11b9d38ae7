Imports Reporting

Namespace FENBEFEN
''' <summary>
''' The arcs of a network procedure (minimum spanning tree 366, shortest route 367, maximum flow
''' 368, minimum-cost flow 369, transshipment 380), one a data row, in the cells of the
''' transshipment's panel: the variables of the arc's first node (cell 2), its second node (3)
''' and its distance, cost or capacity (1); the nodes are named by their text. Also the nodes'
''' supplies (node variable 15, supply variable 16) and the report's steps.
''' </summary>
Friend NotInheritable Class NetworkArcs

    ''' <summary>The nodes' names; node k is Names(k - 1).</summary>
    Friend Names As New List(Of String)
    ''' <summary>The arcs from index 1: first and second node, value and the value of a second column.</summary>
    Friend Tails() As Integer
    Friend Heads() As Integer
    Friend Values() As Double
    Friend Extra() As Double
    Friend Count As Integer
    Friend Title As String

    Private _report As ReportTypes.HeType
    Private _rulers() As ReportTypes.RulerType

    ''' <summary>
    ''' Reads the arcs of the rows the filter allows that name both nodes and hold a value, and the
    ''' value of the column of extraCell (-1 where it names none or the row holds none). False,
    ''' after the program's message, when the panel names no node or value variable.
    ''' </summary>
    Function Load(ByVal procedureId As Integer, ByVal cells() As ReportTypes.CellRecord, ByVal extraCell As Integer) As Boolean
        Dim first As Factors.FactorType = PlotGroups.Column(cells(2).Values(0))
        Dim second As Factors.FactorType = PlotGroups.Column(cells(3).Values(0))
        Dim value As Factors.FactorType = PlotGroups.Column(cells(1).Values(0))
        Dim extraColumn As Factors.FactorType = If(extraCell > 0, PlotGroups.Column(cells(extraCell).Values(0)), New Factors.FactorType)
        If first.Var.VarNo < 1 OrElse second.Var.VarNo < 1 OrElse value.Var.VarNo < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Return False
        End If
        Dim texts() As String = Nothing
        ValueTools.LoadLabels(procedureId, texts)
        Title = texts(1)
        Dim rows As Integer = CellWriter.GetCount()
        ReDim Tails(rows), Heads(rows), Values(rows), Extra(rows)
        Count = 0
        For row As Integer = 1 To rows
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            Dim a As String = NodeName(first, row), b As String = NodeName(second, row)
            Dim v As Double? = PlotGroups.ValueAt(value, row)
            If a = "" OrElse b = "" OrElse v Is Nothing Then Continue For
            Count += 1
            Tails(Count) = Node(a, True)
            Heads(Count) = Node(b, True)
            Values(Count) = v.Value
            Dim e As Double? = If(extraColumn.Var.VarNo > 0, PlotGroups.ValueAt(extraColumn, row), Nothing)
            Extra(Count) = If(e Is Nothing, -1, e.Value)
        Next
        Return True
    End Function

    ''' <summary>The supply of each node (from index 1) that the node (15) and supply (16) variables give.</summary>
    Function Supplies(ByVal cells() As ReportTypes.CellRecord) As Double()
        Dim nodes As Factors.FactorType = PlotGroups.Column(cells(15).Values(0))
        Dim amounts As Factors.FactorType = PlotGroups.Column(cells(16).Values(0))
        Dim list As New List(Of Double())
        For row As Integer = 1 To CellWriter.GetCount()
            Dim amount As Double? = PlotGroups.ValueAt(amounts, row)
            If FilterEngine.IsRowAllowed(row) AndAlso NodeName(nodes, row) <> "" AndAlso amount IsNot Nothing Then list.Add({Node(NodeName(nodes, row), True), amount.Value})
        Next
        Dim result(Names.Count) As Double
        For Each pair As Double() In list
            result(CInt(pair(0))) += pair(1)
        Next
        Return result
    End Function

    ''' <summary>The number of a node by its name (from 1); 0 where no arc names it, unless add.</summary>
    Function Node(ByVal name As String, Optional ByVal add As Boolean = False) As Integer
        Dim k As Integer = Names.IndexOf(Trim(name))
        If k < 0 AndAlso add Then Names.Add(Trim(name)) : k = Names.Count - 1
        Return k + 1
    End Function

    Private Shared Function NodeName(ByVal variable As Factors.FactorType, ByVal row As Integer) As String
        If variable.Var.VarNo < 1 Then Return ""
        variable.Var.Row = row
        variable.Var.InternalType = Enums._InternalType.Text
        Return Trim(CStr(CellWriter.GetValue(variable.Var)))
    End Function

    ''' <summary>Starts the report.</summary>
    Sub BeginReport(ByVal panel As PanelFrm)
        ProcedureSteps.BeginReport(panel, _report, _rulers)
    End Sub

    ''' <summary>A table under the procedure's title: its name, headings and rows.</summary>
    Sub WriteTable(ByVal name As String, ByVal heads() As Object, ByVal rows As IEnumerable(Of Object()))
        ProcedureSteps.WriteTitle(Title, name, "", _report, _rulers)
        ProcedureSteps.WriteHeading(heads, _report)
        For Each cells As Object() In rows
            ProcedureSteps.WriteCells(cells.Select(Function(c) If(TypeOf c Is Double, CObj(ValueFormatter.FormatValue(c)), c)).ToArray(), _report)
        Next
        ReportPrinter.WriteBlankLine(_report)
    End Sub

    ''' <summary>Ends the report with the panel's settings.</summary>
    Sub EndReport(ByVal panel As PanelFrm)
        ProcedureSteps.EndReport(panel, _report)
    End Sub

    ''' <summary>True where the check box of the cell is checked.</summary>
    Shared Function Checked(ByVal cells() As ReportTypes.CellRecord, ByVal cell As Integer) As Boolean
        Return CInt(MathHelper.ReadDouble(cells(cell).Values(0))) <> 0
    End Function

    ''' <summary>The program's fatal error message, as the siblings end a failed run.</summary>
    Shared Sub Fail()
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class
End Namespace
