' Runs a two-sample bootstrap on groups A and B, reads its settings from cell records, and merges
' two sorted samples. Both bootstrap runners draw a new random permutation of each group's indices
' for every replicate and call ComputeGroupMeans Redos times. They post progress every 100
' replicates and then turn the replicate arrays for mean A, mean B and their difference into
' limits. The replicate counter is the field D.Boot.j, so it travels inside D to
' ComputeGroupMeans. The two input readers differ only in whether alphas are bounded as fractions
' or as percents.
Imports System.Math
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting
    Partial Friend Module HypothesisTests
        ''' <summary>
        ''' Fills D.Boot.T2B.M1, M2 and Diff with NBoot replicates each, then computes their limits
        ''' with RegressionMethods.ComputeControlLimits.
        ''' </summary>
        Public Sub RunBootstrapDefault(ByRef D As BootSettings.ChartSeries, ByRef Frm As FENBEFEN.PanelFrm)
            Dim NRanksA() As Integer = Nothing
            Dim NRanksB() As Integer = Nothing
            Dim NA As Integer
            Dim NB As Integer
            Dim NBoot As Integer = D.Boot.Nb
            Dim i As Integer

            NA = CInt(D.SA.N)
            NB = CInt(D.SB.N)
            ' If either group is empty, the sub returns before any ReDim, so earlier replicate
            ' arrays and limits stay as they were.
            If NA <= 0 Or NB <= 0 Then Exit Sub
            ' ReDim without Preserve discards previous replicates and gives indexes 0 to NBoot;
            ' the loop uses 1 to NBoot.
            ReDim D.Boot.T2B.Diff.X(NBoot)
            ReDim D.Boot.T2B.M1.X(NBoot)
            ReDim D.Boot.T2B.M2.X(NBoot)
            ' The loop variable is a field of D, so the current replicate number is visible to
            ' ComputeGroupMeans through D.
            For D.Boot.j = 1 To NBoot
                ProgressReporter.RandomPerm(NA, NRanksA)
                ProgressReporter.RandomPerm(NB, NRanksB)
                ' Every repetition reuses this replicate's permutations; if Redos is 0,
                ' ComputeGroupMeans is not called for any replicate.
                For i = 1 To D.Boot.Redos
                    ComputeGroupMeans(NA, NB, NRanksA, NRanksB, D)
                Next i
                ' For example, NBoot = 250 writes a note at replicates 100 and 200 only.
                If D.Boot.j Mod 100 = 0 Then
                    With Frm
                        NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(935494) & D.Boot.j)
                        ' Pumping messages here keeps the panel responsive during long runs.
                        ProgressReporter.DoEvents()
                    End With
                End If
            Next D.Boot.j
            ' Value is the observed mean, and Min/Max are set to -1.7E+308 and +1.7E+308 (Abs of
            ' the negative), so the bounds are effectively unrestricted.
            D.Boot.T2B.M1.Value = D.SA.Mean
            D.Boot.T2B.M1.Min = -1.7E+308
            D.Boot.T2B.M1.Max = Abs(-1.7E+308)
            RegressionMethods.ComputeControlLimits(NBoot, D.Boot.NAlphas, D.Boot.Percentiles, D.Boot.CL_Type, D.Boot.Alpha, D.Boot.T2B.M1)

            D.Boot.T2B.M2.Value = D.SB.Mean
            D.Boot.T2B.M2.Min = -1.7E+308
            D.Boot.T2B.M2.Max = Abs(-1.7E+308)
            RegressionMethods.ComputeControlLimits(NBoot, D.Boot.NAlphas, D.Boot.Percentiles, D.Boot.CL_Type, D.Boot.Alpha, D.Boot.T2B.M2)
            D.Boot.T2B.Diff.Min = -1.7E+308
            D.Boot.T2B.Diff.Max = Abs(-1.7E+308)
            ' The observed difference is A minus B; for example, means 5.2 and 4.0 give 1.2.
            D.Boot.T2B.Diff.Value = D.SA.Mean - D.SB.Mean
            RegressionMethods.ComputeControlLimits(NBoot, D.Boot.NAlphas, D.Boot.Percentiles, D.Boot.CL_Type, D.Boot.Alpha, D.Boot.T2B.Diff)
        End Sub

        ''' <summary>
        ''' Same as RunBootstrapDefault, except that limits come from ComputeBootstrapLimits instead
        ''' of RegressionMethods.ComputeControlLimits.
        ''' </summary>
        Public Sub RunBootstrapAlternate(ByRef D As BootSettings.ChartSeries, ByRef Frm As FENBEFEN.PanelFrm)
            Dim NRanksA() As Integer = Nothing
            Dim NRanksB() As Integer = Nothing
            Dim NA As Integer
            Dim NB As Integer
            Dim NBoot As Integer = D.Boot.Nb
            Dim i As Integer

            NA = CInt(D.SA.N)
            NB = CInt(D.SB.N)
            If NA <= 0 Or NB <= 0 Then Exit Sub
            ReDim D.Boot.T2B.Diff.X(NBoot)
            ReDim D.Boot.T2B.M1.X(NBoot)
            ReDim D.Boot.T2B.M2.X(NBoot)
            For D.Boot.j = 1 To NBoot
                ProgressReporter.RandomPerm(NA, NRanksA)
                ProgressReporter.RandomPerm(NB, NRanksB)
                For i = 1 To D.Boot.Redos
                    ComputeGroupMeans(NA, NB, NRanksA, NRanksB, D)
                Next i
                If D.Boot.j Mod 100 = 0 Then
                    With Frm
                        NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(935494) & D.Boot.j)
                        ProgressReporter.DoEvents()
                    End With
                End If
            Next D.Boot.j
            D.Boot.T2B.M1.Value = D.SA.Mean
            D.Boot.T2B.M1.Min = -1.7E+308
            D.Boot.T2B.M1.Max = Abs(-1.7E+308)
            ' The same replicate count, alpha list, percentile setting and limit type are passed
            ' for all three series, so their limits stay comparable.
            ComputeBootstrapLimits(NBoot, D.Boot.NAlphas, D.Boot.Percentiles, D.Boot.CL_Type, D.Boot.Alpha, D.Boot.T2B.M1)

            D.Boot.T2B.M2.Value = D.SB.Mean
            D.Boot.T2B.M2.Min = -1.7E+308
            D.Boot.T2B.M2.Max = Abs(-1.7E+308)
            ComputeBootstrapLimits(NBoot, D.Boot.NAlphas, D.Boot.Percentiles, D.Boot.CL_Type, D.Boot.Alpha, D.Boot.T2B.M2)
            D.Boot.T2B.Diff.Min = -1.7E+308
            D.Boot.T2B.Diff.Max = Abs(-1.7E+308)
            D.Boot.T2B.Diff.Value = D.SA.Mean - D.SB.Mean
            ComputeBootstrapLimits(NBoot, D.Boot.NAlphas, D.Boot.Percentiles, D.Boot.CL_Type, D.Boot.Alpha, D.Boot.T2B.Diff)
        End Sub

        ''' <summary>
        ''' Reads bootstrap settings into D.Boot, with alphas bounded as fractions between 0.5 and
        ''' 0.99999999.
        ''' </summary>
        Public Sub ApplyInputsNormalized(ByRef Kind As Integer, ByRef D As BootSettings.ChartSeries, ByRef Cells() As ReportTypes.CellRecord)
            ' Kind 2 reads cells 102 to 110 and Kind 1 reads cells 132 to 140; any other Kind
            ' leaves D unchanged.
            Select Case Kind
                Case 2
                    ' The remaining settings are read only when this value equals exactly 1;
                    ' otherwise the earlier settings are kept.
                    D.Boot.Active = CDbl(NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {Cells(102).ParagraphValues(0)}, Nothing, Nothing, Nothing))
                    If D.Boot.Active = 1 Then
                        ' Azero becomes the smaller of Epsilon and 1E-20; for example, an Epsilon
                        ' of 1E-15 gives 1E-20, while 1E-25 is kept.
                        D.Boot.Azero = ReportSettings.Epsilon
                        If D.Boot.Azero > 1.0E-20 Then
                            D.Boot.Azero = 1.0E-20
                        End If
                        ' CInt rounds the cell value, so an entry of 999.6 gives 1000 replicates.
                        D.Boot.Nb = CInt(MathHelper.ReadDouble(Cells(105).ParagraphValues(0)))
                        ' Method is set to 0 whatever the cells contain.
                        D.Boot.Method = 0
                        D.Boot.Redos = CInt(MathHelper.ReadDouble(Cells(107).ParagraphValues(0)))
                        ' The stored value is one more than the cell value, so a cell value of 0
                        ' becomes 1.
                        D.Boot.Percentiles = CInt(Cells(108).ParagraphValues(0) + 1)
                        D.Boot.CL_Type = CInt(Cells(109).ParagraphValues(0))
                        ' ParseList is given the text from cell 110, D.Boot.Alpha and the bounds
                        ' 0.5 and 0.99999999; its result becomes NAlphas, which the limit routines
                        ' receive with Alpha.
                        D.Boot.NAlphas = StringSplitter.ParseList(0, CStr(NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), New Object() {Cells(110).ParagraphValues(0)}, Nothing, Nothing, Nothing)), D.Boot.Alpha, 0.5, 0.99999999)
                    End If
                Case 1
                    D.Boot.Active = CDbl(NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {Cells(132).ParagraphValues(0)}, Nothing, Nothing, Nothing))
                    If D.Boot.Active = 1 Then
                        D.Boot.Azero = ReportSettings.Epsilon
                        If D.Boot.Azero > 1.0E-20 Then
                            D.Boot.Azero = 1.0E-20
                        End If
                        D.Boot.Nb = CInt(MathHelper.ReadDouble(Cells(135).ParagraphValues(0)))
                        D.Boot.Method = 0
                        D.Boot.Redos = CInt(MathHelper.ReadDouble(Cells(137).ParagraphValues(0)))
                        D.Boot.Percentiles = CInt(Cells(138).ParagraphValues(0) + 1)
                        D.Boot.CL_Type = CInt(Cells(139).ParagraphValues(0))
                        D.Boot.NAlphas = StringSplitter.ParseList(0, CStr(NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), New Object() {Cells(140).ParagraphValues(0)}, Nothing, Nothing, Nothing)), D.Boot.Alpha, 0.5, 0.99999999)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Same as ApplyInputsNormalized, except that alphas are bounded as percents, from 50 to
        ''' 99.999999.
        ''' </summary>
        Public Sub ApplyInputsPercent(ByRef Kind As Integer, ByRef D As BootSettings.ChartSeries, ByRef Cells() As ReportTypes.CellRecord)
            Select Case Kind
                Case 2
                    D.Boot.Active = CDbl(NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {Cells(102).ParagraphValues(0)}, Nothing, Nothing, Nothing))
                    If D.Boot.Active = 1 Then
                        D.Boot.Azero = ReportSettings.Epsilon
                        If D.Boot.Azero > 1.0E-20 Then
                            D.Boot.Azero = 1.0E-20
                        End If
                        D.Boot.Nb = CInt(MathHelper.ReadDouble(Cells(105).ParagraphValues(0)))
                        D.Boot.Method = 0
                        D.Boot.Redos = CInt(MathHelper.ReadDouble(Cells(107).ParagraphValues(0)))
                        D.Boot.Percentiles = CInt(Cells(108).ParagraphValues(0) + 1)
                        D.Boot.CL_Type = CInt(Cells(109).ParagraphValues(0))
                        ' The bounds are the fractional ones scaled by 100, so an entry of 95 fits
                        ' here but not in ApplyInputsNormalized.
                        D.Boot.NAlphas = StringSplitter.ParseList(0, CStr(NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), New Object() {Cells(110).ParagraphValues(0)}, Nothing, Nothing, Nothing)), D.Boot.Alpha, 50.0, 99.999999)
                    End If
                Case 1
                    D.Boot.Active = CDbl(NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {Cells(132).ParagraphValues(0)}, Nothing, Nothing, Nothing))
                    If D.Boot.Active = 1 Then
                        D.Boot.Azero = ReportSettings.Epsilon
                        If D.Boot.Azero > 1.0E-20 Then
                            D.Boot.Azero = 1.0E-20
                        End If
                        D.Boot.Nb = CInt(MathHelper.ReadDouble(Cells(135).ParagraphValues(0)))
                        D.Boot.Method = 0
                        D.Boot.Redos = CInt(MathHelper.ReadDouble(Cells(137).ParagraphValues(0)))
                        D.Boot.Percentiles = CInt(Cells(138).ParagraphValues(0) + 1)
                        D.Boot.CL_Type = CInt(Cells(139).ParagraphValues(0))
                        D.Boot.NAlphas = StringSplitter.ParseList(0, CStr(NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), New Object() {Cells(140).ParagraphValues(0)}, Nothing, Nothing, Nothing)), D.Boot.Alpha, 50.0, 99.999999)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Merges two ascending 1-based samples into X and tags each value in Group with 1 for A or
        ''' 2 for B; index 0 is unused.
        ''' </summary>
        Public Sub MergeSortedSamples(ByVal NA As Integer, ByVal A() As Double, ByVal NB As Integer, ByVal B() As Double, ByRef N As Integer, ByRef X() As Double, ByRef Group() As Integer)
            N = NA + NB
            ' X and Group are reallocated even when N is 0, so callers always get fresh arrays.
            ReDim X(N)
            ReDim Group(N)
            If N = 0 Then Exit Sub
            Dim IA, IB, i, k, m As Integer
            ' When one sample is empty, the other is copied as it is without comparisons.
            If NA = 0 Then
                For i = 1 To NB
                    X(i) = B(i)
                    Group(i) = 2
                Next i
                Exit Sub
            End If
            If NB = 0 Then
                For k = 1 To NA
                    X(k) = A(k)
                    Group(k) = 1
                Next k
                Exit Sub
            End If
            IA = 1
            IB = 1
            ' This is a standard two-pointer merge: once one side is used up, the other side fills
            ' the remaining slots.
            For m = 1 To N
                If IA > NA Then
                    X(m) = B(IB)
                    Group(m) = 2
                    IB = IB + 1
                ElseIf IB > NB Then
                    X(m) = A(IA)
                    Group(m) = 1
                    IA = IA + 1
                ElseIf A(IA) < B(IB) Then
                    X(m) = A(IA)
                    Group(m) = 1
                    IA = IA + 1
                ElseIf B(IB) < A(IA) Then
                    X(m) = B(IB)
                    Group(m) = 2
                    IB = IB + 1
                Else
                    X(m) = A(IA)
                    Group(m) = 1
                    IA = IA + 1
                    m = m + 1
                    X(m) = B(IB)
                    Group(m) = 2
                    IB = IB + 1
                End If
            Next m
        End Sub
    End Module
End Namespace
