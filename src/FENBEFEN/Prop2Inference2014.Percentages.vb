' Builds the cell and margin entries of a two-by-two table from the counts held in Profile, as raw
' counts, as shares of the grand total, as row percentages or as column percentages. Each routine
' writes through its parameters into arrays the caller supplies, indexed from 1, so the cell array
' needs room for (2,2) and each margin array for index 2. FormatText chooses between text
' formatted with Profile's decimal settings and plain Double values boxed as Object, so callers
' must not assume the entries are strings. In the percentage routines, any zero denominator leaves
' the affected entries at 0 instead of dividing.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class Prop2Inference2014

#Region "Private Subroutines"

    ''' <summary>
    ''' Copies Profile's counts and totals as they stand, using CountDecimals when formatting;
    ''' nothing is recomputed, so the margins shown are Profile's totals and are not checked against
    ''' the cell sums.
    ''' </summary>
    Private Sub ExportRawValues(ByRef myObserved(,) As Object, ByRef mydMarginOut As Object, ByRef myRowMargin() As Object, ByRef myColMargin() As Object, Optional ByVal FormatText As Boolean = True)
        If FormatText Then
            myObserved(1, 1) = ValueFormatter.FormatValue(Profile.Count11, Profile.CountDecimals)
            myObserved(1, 2) = ValueFormatter.FormatValue(Profile.Count12, Profile.CountDecimals)
            myObserved(2, 1) = ValueFormatter.FormatValue(Profile.Count21, Profile.CountDecimals)
            myObserved(2, 2) = ValueFormatter.FormatValue(Profile.Count22, Profile.CountDecimals)
            myRowMargin(1) = ValueFormatter.FormatValue(Profile.RowTotal1, Profile.CountDecimals)
            myRowMargin(2) = ValueFormatter.FormatValue(Profile.RowTotal2, Profile.CountDecimals)
            myColMargin(1) = ValueFormatter.FormatValue(Profile.ColumnTotal1, Profile.CountDecimals)
            myColMargin(2) = ValueFormatter.FormatValue(Profile.ColumnTotal2, Profile.CountDecimals)
            mydMarginOut = ValueFormatter.FormatValue(Profile.GrandTotal, Profile.CountDecimals)
        Else
            myObserved(1, 1) = Profile.Count11
            myObserved(1, 2) = Profile.Count12
            myObserved(2, 1) = Profile.Count21
            myObserved(2, 2) = Profile.Count22
            myRowMargin(1) = Profile.RowTotal1
            myRowMargin(2) = Profile.RowTotal2
            myColMargin(1) = Profile.ColumnTotal1
            myColMargin(2) = Profile.ColumnTotal2
            mydMarginOut = Profile.GrandTotal
        End If
    End Sub

    ''' <summary>
    ''' Divides every cell and margin by the grand total. For example, counts 5, 15, 10 and 20 with
    ''' total 50 give cells 10, 30, 20 and 40, row margins 40 and 60, column margins 30 and 70, and
    ''' a corner of 100.
    ''' </summary>
    Private Sub FillTotalPercentages(ByRef myPercentObserved(,) As Object, ByRef mydPOutTotal As Object, ByRef myRowPercMargin() As Object, ByRef myColPercMargin() As Object, Optional ByVal FormatText As Boolean = True)
        Dim RPM1, RPM2, CPM1, CPM2, PTot As Double
        Dim P11, P12, P21, P22 As Double
        ' These zeros are what gets written for every entry when the guard below fails.
        RPM1 = 0
        RPM2 = 0
        CPM1 = 0
        CPM2 = 0
        PTot = 0
        P11 = 0
        P12 = 0
        P21 = 0
        P22 = 0

        ' When the grand total is 0, the corner entry stays 0 along with everything else, so an
        ' empty table shows 0 rather than 100.
        If Profile.GrandTotal > 0 Then
            P11 = 100 * Profile.Count11 / Profile.GrandTotal
            P12 = 100 * Profile.Count12 / Profile.GrandTotal
            P21 = 100 * Profile.Count21 / Profile.GrandTotal
            P22 = 100 * Profile.Count22 / Profile.GrandTotal
            RPM1 = 100 * Profile.RowTotal1 / Profile.GrandTotal
            RPM2 = 100 * Profile.RowTotal2 / Profile.GrandTotal
            CPM1 = 100 * Profile.ColumnTotal1 / Profile.GrandTotal
            CPM2 = 100 * Profile.ColumnTotal2 / Profile.GrandTotal
            PTot = 100
        End If

        ' Formatted entries use PercentDecimals and get _cellSuffix appended; the unformatted
        ' branch below adds no suffix.
        If FormatText Then
            myPercentObserved(1, 1) = ValueFormatter.FormatValue(P11, Profile.PercentDecimals) & _cellSuffix
            myPercentObserved(1, 2) = ValueFormatter.FormatValue(P12, Profile.PercentDecimals) & _cellSuffix
            myPercentObserved(2, 1) = ValueFormatter.FormatValue(P21, Profile.PercentDecimals) & _cellSuffix
            myPercentObserved(2, 2) = ValueFormatter.FormatValue(P22, Profile.PercentDecimals) & _cellSuffix
            myRowPercMargin(1) = ValueFormatter.FormatValue(RPM1, Profile.PercentDecimals) & _cellSuffix
            myRowPercMargin(2) = ValueFormatter.FormatValue(RPM2, Profile.PercentDecimals) & _cellSuffix
            myColPercMargin(1) = ValueFormatter.FormatValue(CPM1, Profile.PercentDecimals) & _cellSuffix
            myColPercMargin(2) = ValueFormatter.FormatValue(CPM2, Profile.PercentDecimals) & _cellSuffix
            mydPOutTotal = ValueFormatter.FormatValue(PTot, Profile.PercentDecimals) & _cellSuffix
        Else
            myPercentObserved(1, 1) = P11
            myPercentObserved(1, 2) = P12
            myPercentObserved(2, 1) = P21
            myPercentObserved(2, 2) = P22
            myRowPercMargin(1) = RPM1
            myRowPercMargin(2) = RPM2
            myColPercMargin(1) = CPM1
            myColPercMargin(2) = CPM2
            mydPOutTotal = PTot
        End If
    End Sub

    ''' <summary>
    ''' Gives row percentages: each cell is divided by its own row total, so each row sums to 100
    ''' and both row margins are a fixed 100. The column margins remain shares of the grand total.
    ''' For example, row counts 5 and 15 (total 20) give 25 and 75, and 10 and 20 (total 30) give
    ''' about 33.3 and 66.7.
    ''' </summary>
    Private Sub FillBasePercentages(ByRef myPercentObserved(,) As Object, ByRef mydPOutTotal As Object, ByRef myRowPercMargin() As Object, ByRef myColPercMargin() As Object, Optional ByVal FormatText As Boolean = True)
        Dim RPM1, RPM2, CPM1, CPM2, PTot As Double
        Dim P11, P12, P21, P22 As Double
        RPM1 = 0
        RPM2 = 0
        CPM1 = 0
        CPM2 = 0
        PTot = 0
        P11 = 0
        P12 = 0
        P21 = 0
        P22 = 0

        ' Each row is guarded on its own, so a row with total 0 shows zeros while the other row
        ' still gets its percentages.
        If Profile.RowTotal1 > 0 Then
            P11 = 100 * Profile.Count11 / Profile.RowTotal1
            P12 = 100 * Profile.Count12 / Profile.RowTotal1
        End If
        If Profile.RowTotal2 > 0 Then
            P21 = 100 * Profile.Count21 / Profile.RowTotal2
            P22 = 100 * Profile.Count22 / Profile.RowTotal2
        End If
        ' Both row margins become 100 whenever the grand total is positive, even if one row is
        ' itself empty and its cells stayed 0.
        If Profile.GrandTotal > 0 Then
            RPM1 = 100
            RPM2 = 100
            CPM1 = 100 * Profile.ColumnTotal1 / Profile.GrandTotal
            CPM2 = 100 * Profile.ColumnTotal2 / Profile.GrandTotal
            PTot = 100
        End If

        ' This uses the same output layout as the other percentage routines, so the caller can
        ' read the result the same way whichever base was chosen.
        If FormatText Then
            myPercentObserved(1, 1) = ValueFormatter.FormatValue(P11, Profile.PercentDecimals) & _cellSuffix
            myPercentObserved(1, 2) = ValueFormatter.FormatValue(P12, Profile.PercentDecimals) & _cellSuffix
            myPercentObserved(2, 1) = ValueFormatter.FormatValue(P21, Profile.PercentDecimals) & _cellSuffix
            myPercentObserved(2, 2) = ValueFormatter.FormatValue(P22, Profile.PercentDecimals) & _cellSuffix
            myRowPercMargin(1) = ValueFormatter.FormatValue(RPM1, Profile.PercentDecimals) & _cellSuffix
            myRowPercMargin(2) = ValueFormatter.FormatValue(RPM2, Profile.PercentDecimals) & _cellSuffix
            myColPercMargin(1) = ValueFormatter.FormatValue(CPM1, Profile.PercentDecimals) & _cellSuffix
            myColPercMargin(2) = ValueFormatter.FormatValue(CPM2, Profile.PercentDecimals) & _cellSuffix
            mydPOutTotal = ValueFormatter.FormatValue(PTot, Profile.PercentDecimals) & _cellSuffix
        Else
            myPercentObserved(1, 1) = P11
            myPercentObserved(1, 2) = P12
            myPercentObserved(2, 1) = P21
            myPercentObserved(2, 2) = P22
            myRowPercMargin(1) = RPM1
            myRowPercMargin(2) = RPM2
            myColPercMargin(1) = CPM1
            myColPercMargin(2) = CPM2
            mydPOutTotal = PTot
        End If
    End Sub

    ''' <summary>
    ''' Gives column percentages: each cell is divided by its own column total, so each column sums
    ''' to 100 and both column margins are a fixed 100. The row margins remain shares of the grand
    ''' total. For example, column counts 5 and 10 (total 15) give about 33.3 and 66.7, and 15 and
    ''' 20 (total 35) give about 42.9 and 57.1.
    ''' </summary>
    Private Sub WriteProportionOutput(ByRef myPercentObserved(,) As Object, ByRef mydPOutTotal As Object, ByRef myRowPercMargin() As Object, ByRef myColPercMargin() As Object, Optional ByVal FormatText As Boolean = True)
        Dim RPM1, RPM2, CPM1, CPM2, PTot As Double
        Dim P11, P12, P21, P22 As Double
        RPM1 = 0
        RPM2 = 0
        CPM1 = 0
        CPM2 = 0
        PTot = 0
        P11 = 0
        P12 = 0
        P21 = 0
        P22 = 0

        ' Each column is guarded on its own, so an empty column shows zeros while the other column
        ' still gets its percentages.
        If Profile.ColumnTotal1 > 0 Then
            P11 = 100 * Profile.Count11 / Profile.ColumnTotal1
            P21 = 100 * Profile.Count21 / Profile.ColumnTotal1
        End If
        If Profile.ColumnTotal2 > 0 Then
            P12 = 100 * Profile.Count12 / Profile.ColumnTotal2
            P22 = 100 * Profile.Count22 / Profile.ColumnTotal2
        End If
        ' Both column margins become 100 whenever the grand total is positive, even when one
        ' column's cells stayed 0.
        If Profile.GrandTotal > 0 Then
            CPM1 = 100
            CPM2 = 100
            RPM1 = 100 * Profile.RowTotal1 / Profile.GrandTotal
            RPM2 = 100 * Profile.RowTotal2 / Profile.GrandTotal
            PTot = 100
        End If

        ' Formatting matches the other percentage routines: PercentDecimals plus _cellSuffix on
        ' every entry.
        If FormatText Then
            myPercentObserved(1, 1) = ValueFormatter.FormatValue(P11, Profile.PercentDecimals) & _cellSuffix
            myPercentObserved(1, 2) = ValueFormatter.FormatValue(P12, Profile.PercentDecimals) & _cellSuffix
            myPercentObserved(2, 1) = ValueFormatter.FormatValue(P21, Profile.PercentDecimals) & _cellSuffix
            myPercentObserved(2, 2) = ValueFormatter.FormatValue(P22, Profile.PercentDecimals) & _cellSuffix
            myRowPercMargin(1) = ValueFormatter.FormatValue(RPM1, Profile.PercentDecimals) & _cellSuffix
            myRowPercMargin(2) = ValueFormatter.FormatValue(RPM2, Profile.PercentDecimals) & _cellSuffix
            myColPercMargin(1) = ValueFormatter.FormatValue(CPM1, Profile.PercentDecimals) & _cellSuffix
            myColPercMargin(2) = ValueFormatter.FormatValue(CPM2, Profile.PercentDecimals) & _cellSuffix
            mydPOutTotal = ValueFormatter.FormatValue(PTot, Profile.PercentDecimals) & _cellSuffix
        Else
            myPercentObserved(1, 1) = P11
            myPercentObserved(1, 2) = P12
            myPercentObserved(2, 1) = P21
            myPercentObserved(2, 2) = P22
            myRowPercMargin(1) = RPM1
            myRowPercMargin(2) = RPM2
            myColPercMargin(1) = CPM1
            myColPercMargin(2) = CPM2
            mydPOutTotal = PTot
        End If
    End Sub

#End Region

End Class
End Namespace
