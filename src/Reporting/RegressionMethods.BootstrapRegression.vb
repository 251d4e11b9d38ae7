' Bootstraps a simple weighted straight-line regression that was already fitted into LR, and
' writes the results to a report. RunBootstrapRegression first builds leverage-adjusted, centred
' residuals. For each replicate it draws an index sample and calls AccumulateBootstrapSample,
' which refits into slot BT.j of the LR.BT.LRB arrays; a failed sample is retried up to Redos
' times. From the replicate coefficients it then builds confidence and prediction values at the
' requested x values, and passes each statistic with its allowed range to ComputeControlLimits.
' The writer routines print one statistic's estimate, replicate mean, bias, bias-corrected value
' and S next to one row of limits per ER entry.
Imports System.Math
Namespace Reporting
Partial Module RegressionMethods
    ''' <summary>
    ''' Expects x, y and wt indexed 1..LR.N, and LR.Beta, XXI, BYX, R2, Corr and RootMSE already
    ''' set. If a replicate still fails after every retry, it returns early and no limits are
    ''' computed.
    ''' </summary>
    Sub RunBootstrapRegression(ByRef x() As Double, ByRef y() As Double, ByRef wt() As Double, ByRef LR As Regression.LinRegType, ByRef PF As FENBEFEN.PanelFrm)
        Dim v As Double
        Dim t As Double
        Dim u As Double
        Dim I As Integer
        Dim K As Integer
        Dim NBoot As Integer = LR.BT.Nb
        ' Each array gets NBoot+1 elements; replicate j is written at index j, so index 0 stays
        ' unused.
        ReDim LR.BT.LRB.Bo0.X(NBoot)
        ReDim LR.BT.LRB.B0.X(NBoot)
        ReDim LR.BT.LRB.Bo1.X(NBoot)
        ReDim LR.BT.LRB.B1.X(NBoot)
        ReDim LR.BT.LRB.r.X(NBoot)
        ReDim LR.BT.LRB.R2.X(NBoot)
        ReDim LR.BT.LRB.S.X(NBoot)
        If LR.NXVals > 0 Then
            ReDim LR.BT.LRB.YCL(LR.NXVals), LR.BT.LRB.YPL(LR.NXVals)
            LR.BT.NXVals = LR.NXVals
            ReDim LR.BT.XVals(LR.BT.NXVals)
            For I = 1 To LR.NXVals
                LR.BT.XVals(I) = LR.XVals(I)
            Next I
            ' Only slot NXVals gets a replicate array. It serves as the working slot that is
            ' reused in turn for every x value below.
            ReDim LR.BT.LRB.YCL(LR.NXVals).X(NBoot)
            ReDim LR.BT.LRB.YPL(LR.NXVals).X(NBoot)
        End If
        LR.BT.N = LR.N
        LR.BT.Beta(0) = LR.Beta(0)
        LR.BT.Beta(1) = LR.Beta(1)
        Dim ei(LR.N) As Double
        Dim pi As Double = 0.0#
        Dim u_bar As Double = 0.0#
        For I = 1 To LR.N
            If LR.NoInt = 0 Then
                ei(I) = y(I) - LR.Beta(0) - LR.Beta(1) * x(I)
                ' v is the quadratic form [1 x]·XXI·[1 x]ᵀ, the leverage of row I; it is scaled by
                ' the row weight next.
                v = LR.XXI(0, 0) + 2.0# * x(I) * LR.XXI(0, 1) + x(I) * x(I) * LR.XXI(1, 1)
            Else
                ei(I) = y(I) - LR.Beta(1) * x(I)
                v = x(I) * x(I) * LR.XXI(1, 1)
            End If
            If wt(I) > 0.0# Then
                v = v * wt(I)
            End If
            ' Dividing by sqrt((1-v)/w) inflates high-leverage residuals. For example, with v=0.2
            ' and w=1, t≈0.894 and a residual of 1 becomes 1.118. Abs keeps a slightly negative
            ' 1-v from rounding out of Sqrt.
            t = Sqrt(Abs(1.0# - v) / wt(I))
            If t > 0.0# Then
                ei(I) = ei(I) / t
            End If
            u_bar = u_bar + ei(I) * wt(I)
            pi = pi + wt(I)
        Next I
        ' Centring on the weighted mean makes the resampled residuals average zero; it is skipped
        ' when the total weight is zero.
        If pi > 0.0# Then
            u_bar = u_bar / pi
            For I = 1 To LR.N
                ei(I) = ei(I) - u_bar
            Next I
        End If
        Dim ii As Integer
        Dim sampleIdx() As Integer
        With LR.BT
            ' The loop variable is BT.j itself, and AccumulateBootstrapSample reads it to pick the
            ' slot it fills.
            For .j = 1 To NBoot
                For ii = 1 To .Redos
                    ProgressReporter.FillSampleArray(.N, sampleIdx)
                    AccumulateBootstrapSample(x, y, wt, ei, sampleIdx, LR.BT)
                    ' A clean sample ends the retries. Otherwise a fresh index sample is drawn for
                    ' the same j.
                    If LR.BT.Trouble = 0 Then Exit For
                Next ii
                If LR.BT.Trouble > 0 Then Exit Sub
                ' Every 100 replicates it writes a progress note and yields to the message loop,
                ' so the form stays responsive.
                If .j Mod 100 = 0 Then NoteWriter.AppendText(PF.RichTextBox_Notes, StringTable.GetString(935494) & LR.BT.j) : ProgressReporter.DoEvents()
            Next .j
        End With
        With LR.BT.LRB
            For I = 1 To LR.BT.NXVals
                ' ±1.7E+308 serves as an unbounded range for a fitted value.
                LR.BT.LRB.YCL(LR.BT.NXVals).Min = -1.7E+308
                LR.BT.LRB.YCL(LR.BT.NXVals).Max = Abs(-1.7E+308)
                LR.BT.LRB.YPL(LR.BT.NXVals).Min = -1.7E+308
                LR.BT.LRB.YPL(LR.BT.NXVals).Max = Abs(-1.7E+308)
                If LR.NoInt = 0 Then
                    LR.BT.LRB.YCL(LR.BT.NXVals).Value = LR.Beta(0) + LR.Beta(1) * LR.BT.XVals(I)
                    LR.BT.LRB.YPL(LR.BT.NXVals).Value = LR.BT.LRB.YCL(LR.BT.NXVals).Value
                    For K = 1 To NBoot
                        LR.BT.LRB.YCL(LR.BT.NXVals).X(K) = LR.BT.LRB.B0.X(K) + LR.BT.LRB.B1.X(K) * LR.BT.XVals(I)
                        Dim yg As Double = RandomSource.NextRandom()
                        ' Maps a uniform draw to a row index 1..N; for example, N=10 with a draw
                        ' of 0.37 gives 4.
                        ii = Int(LR.N * yg + 1.0#)
                        u = LR.BT.XVals(I) * (LR.BT.LRB.B1.X(K) - LR.Beta(1)) - ei(ii)
                        ' Algebraically this equals B0.X(K) + Beta(1)*x + ei(ii): the replicate
                        ' intercept, the original slope and one resampled residual.
                        LR.BT.LRB.YPL(LR.BT.NXVals).X(K) = LR.BT.LRB.YCL(LR.BT.NXVals).X(K) - u
                    Next K
                Else
                    LR.BT.LRB.YCL(LR.BT.NXVals).Value = LR.Beta(1) * LR.BT.XVals(I)
                    LR.BT.LRB.YPL(LR.BT.NXVals).Value = LR.BT.LRB.YCL(LR.BT.NXVals).Value
                    For K = 1 To NBoot
                        LR.BT.LRB.YCL(LR.BT.NXVals).X(K) = LR.BT.LRB.B1.X(K) * LR.BT.XVals(I)
                        Dim yg As Double = RandomSource.NextRandom()
                        ii = Int(LR.N * yg + 1.0#)
                        ' Here the prediction reduces to Beta(1)*x + ei(ii), the original fitted
                        ' value plus a resampled residual.
                        u = LR.BT.XVals(I) * (LR.BT.LRB.B1.X(K) - LR.Beta(1)) - ei(ii)
                        LR.BT.LRB.YPL(LR.BT.NXVals).X(K) = LR.BT.LRB.YCL(LR.BT.NXVals).X(K) - u
                    Next K
                End If
                ' Limits are computed on the working slot while it still holds all NBoot
                ' replicates.
                ComputeControlLimits(NBoot, LR.BT.NAlphas, LR.BT.Percentiles, LR.BT.CL_Type, LR.BT.Alpha, LR.BT.LRB.YCL(LR.BT.NXVals))
                ComputeControlLimits(NBoot, LR.BT.NAlphas, LR.BT.Percentiles, LR.BT.CL_Type, LR.BT.Alpha, LR.BT.LRB.YPL(LR.BT.NXVals))
                ' Copies the finished working slot into slot I. The last x value stays in the
                ' working slot itself, so it is not copied.
                If I < LR.BT.NXVals Then
                    .YCL(I) = CType(LR.BT.LRB.YCL(LR.BT.NXVals).Clone(), PoissonModels.BootDetailType)
                    .YPL(I) = CType(LR.BT.LRB.YPL(LR.BT.NXVals).Clone(), PoissonModels.BootDetailType)
                End If
                ReDim LR.BT.LRB.YCL(I).X(1), LR.BT.LRB.YPL(I).X(1)
            Next I
            ' Intercept statistics exist only for a model with an intercept; slope statistics are
            ' always done.
            If LR.NoInt = 0 Then
                .B0.Value = LR.Beta(0)
                .B0.Min = -1.7E+308
                .B0.Max = Abs(-1.7E+308)
                ComputeControlLimits(NBoot, LR.BT.NAlphas, LR.BT.Percentiles, LR.BT.CL_Type, LR.BT.Alpha, LR.BT.LRB.B0)
            End If
            .B1.Value = LR.Beta(1)
            .B1.Min = -1.7E+308
            .B1.Max = Abs(-1.7E+308)
            ComputeControlLimits(NBoot, LR.BT.NAlphas, LR.BT.Percentiles, LR.BT.CL_Type, LR.BT.Alpha, LR.BT.LRB.B1)
            If LR.NoInt = 0 Then
                .Bo0.Value = LR.BYX(0)
                .Bo0.Min = -1.7E+308
                .Bo0.Max = Abs(-1.7E+308)
                ComputeControlLimits(NBoot, LR.BT.NAlphas, LR.BT.Percentiles, LR.BT.CL_Type, LR.BT.Alpha, LR.BT.LRB.Bo0)
            End If
            .Bo1.Value = LR.BYX(1)
            .Bo1.Min = -1.7E+308
            .Bo1.Max = Abs(-1.7E+308)
            ComputeControlLimits(NBoot, LR.BT.NAlphas, LR.BT.Percentiles, LR.BT.CL_Type, LR.BT.Alpha, LR.BT.LRB.Bo1)
            ' R² is given the range 0..1, r the range -1..1 and S the range 0..1.7E+308, passed to
            ' ComputeControlLimits with each statistic.
            .R2.Value = LR.R2
            .R2.Min = 0.0#
            .R2.Max = 1.0#
            ComputeControlLimits(NBoot, LR.BT.NAlphas, LR.BT.Percentiles, LR.BT.CL_Type, LR.BT.Alpha, LR.BT.LRB.R2)
            .r.Value = LR.Corr
            .r.Min = -1.0#
            .r.Max = 1.0#
            ComputeControlLimits(NBoot, LR.BT.NAlphas, LR.BT.Percentiles, LR.BT.CL_Type, LR.BT.Alpha, LR.BT.LRB.r)
            .S.Value = LR.RootMSE
            .S.Min = 0.0#
            .S.Max = Abs(-1.7E+308)
            ComputeControlLimits(NBoot, LR.BT.NAlphas, LR.BT.Percentiles, LR.BT.CL_Type, LR.BT.Alpha, LR.BT.LRB.S)
        End With
    End Sub
    ''' <summary>
    ''' Prints max(NReps,5) rows. Rows 1–5 carry the named statistics, and rows 1..NReps also carry
    ''' the label, ER(I), LCL(I) and UCL(I). ER, BD.LCL and BD.UCL therefore need entries 1..NReps.
    ''' </summary>
    Sub WriteDetailRows(ByRef Report_Title As String, ByRef FS As String, ByRef xs As String, ByRef PS As String, ByRef BD As PoissonModels.BootDetailType, ByRef NReps As Integer, ByRef ER() As Double, ByRef NEP As Integer, ByRef HT As ReportTypes.HeType)
        ReportPrinter.ApplyFormatting(HT, 1, 1)
        ReportPrinter.WriteSectionTitle(Report_Title, 0, HT)
        ReportPrinter.ApplyFormatting(HT, 0, 0)
        Dim I As Integer
        Dim nc As Integer
        Dim v As Double
        Dim cells() As Object
        If NReps > 5 Then
            nc = NReps
        Else
            nc = 5
        End If
        For I = 1 To nc
            ReDim cells(5)
            Select Case I
                Case 1
                    cells(1) = StringTable.GetString(1088146)
                    cells(2) = ValueFormatter.FormatValue(BD.Value, FS)
                Case 2
                    cells(1) = StringTable.GetString(1088175)
                    cells(2) = ValueFormatter.FormatValue(BD.Mean, FS)
                Case 3
                    cells(1) = StringTable.GetString(1088204)
                    ' -1.7E+308 marks a missing value; if either input is missing, the derived
                    ' cell shows the marker too.
                    If BD.Value <> -1.7E+308 And BD.Mean <> -1.7E+308 Then
                        v = BD.Mean - BD.Value
                    Else
                        v = -1.7E+308
                    End If
                    cells(2) = ValueFormatter.FormatValue(v, FS)
                Case 4
                    If BD.Value <> -1.7E+308 And BD.Mean <> -1.7E+308 Then
                        ' This is the bias-corrected value 2·Value − Mean. For example, Value 2.0
                        ' and Mean 2.3 give bias 0.3 and a corrected value of 1.7.
                        v = BD.Value - (BD.Mean - BD.Value)
                    Else
                        v = -1.7E+308
                    End If
                    cells(1) = StringTable.GetString(1088233)
                    cells(2) = ValueFormatter.FormatValue(v, FS)
                Case 5
                    cells(1) = StringTable.GetString(412105)
                    cells(2) = ValueFormatter.FormatValue(BD.S, FS)
            End Select
            ' With NReps below 5 the later rows have empty limit cells. With NReps above 5 the
            ' extra rows have only limit cells.
            If I <= NReps Then
                cells(3) = StringTable.GetString(902895) & ValueFormatter.FormatValue(ER(I), PS)
                cells(4) = ValueFormatter.FormatValue(BD.LCL(I), FS)
                cells(5) = ValueFormatter.FormatValue(BD.UCL(I), FS)
            End If
            ReportPrinter.WriteRow(cells(1), 0, cells(2), NEP, cells(3), NEP, cells(4), NEP, cells(5), NEP, HT)
        Next I
    End Sub
    ''' <summary>
    ''' Writes the same rows as WriteDetailRows; only the title differs, written with WriteCells
    ''' instead of WriteSectionTitle.
    ''' </summary>
    Sub WriteDetailRowsCompact(ByRef Report_Title As String, ByRef FS As String, ByRef PS As String, ByRef BD As PoissonModels.BootDetailType, ByRef NReps As Integer, ByRef ER() As Double, ByRef NEP As Integer, ByRef HT As ReportTypes.HeType)
        ReportPrinter.ApplyFormatting(HT, 1, 1)
        ReportPrinter.WriteCells(Report_Title, 0, HT)
        ReportPrinter.ApplyFormatting(HT, 0, 0)
        Dim I As Integer
        Dim nc As Integer
        Dim v As Double
        Dim cells() As Object
        If NReps > 5 Then
            nc = NReps
        Else
            nc = 5
        End If
        For I = 1 To nc
            ReDim cells(5)
            Select Case I
                Case 1
                    cells(1) = StringTable.GetString(1088146)
                    cells(2) = ValueFormatter.FormatValue(BD.Value, FS)
                Case 2
                    cells(1) = StringTable.GetString(1088175)
                    cells(2) = ValueFormatter.FormatValue(BD.Mean, FS)
                Case 3
                    cells(1) = StringTable.GetString(1088204)
                    If BD.Value <> -1.7E+308 And BD.Mean <> -1.7E+308 Then
                        v = BD.Mean - BD.Value
                    Else
                        v = -1.7E+308
                    End If
                    cells(2) = ValueFormatter.FormatValue(v, FS)
                Case 4
                    If BD.Value <> -1.7E+308 And BD.Mean <> -1.7E+308 Then
                        v = BD.Value - (BD.Mean - BD.Value)
                    Else
                        v = -1.7E+308
                    End If
                    cells(1) = StringTable.GetString(1088233)
                    cells(2) = ValueFormatter.FormatValue(v, FS)
                Case 5
                    cells(1) = StringTable.GetString(412105)
                    cells(2) = ValueFormatter.FormatValue(BD.S, FS)
            End Select
            If I <= NReps Then
                cells(3) = StringTable.GetString(902895) & ValueFormatter.FormatValue(ER(I), PS)
                cells(4) = ValueFormatter.FormatValue(BD.LCL(I), FS)
                cells(5) = ValueFormatter.FormatValue(BD.UCL(I), FS)
            End If
            ReportPrinter.WriteRow(cells(1), 0, cells(2), NEP, cells(3), NEP, cells(4), NEP, cells(5), NEP, HT)
        Next I
    End Sub
    ''' <summary>
    ''' Fills slot BT.j from the index sample II (values 1..N). Method 0 resamples whole rows; any
    ''' other Method keeps each row's x and weight and adds a resampled residual to the original
    ''' fit. Trouble=1 means the total weight is below Azero. Trouble=2 means Sxx or Syy is not
    ''' above Azero, and values already written for the slot are overwritten on retry.
    ''' </summary>
    Sub AccumulateBootstrapSample(ByRef x() As Double, ByRef y() As Double, ByRef wt() As Double, ByRef ei() As Double, ByRef II() As Integer, ByRef BT As BootSettings.BootType)
        Dim dum As Double
        Dim j As Integer = BT.j
        BT.Trouble = 0
        Dim i As Integer
        Dim II_FIX As Integer
        Dim pk As Double = 0.0#
        Dim pOld As Double
        Dim pi As Double = 0.0#
        Dim vi As Double = 0.0#
        Dim ri As Double = 0.0#
        Dim wi, ui, xi, ti, yi, vi_bar As Double
        If BT.NoInt = 0 Then
            For i = 1 To BT.N
                II_FIX = II(i)
                If BT.Method = 0 Then
                    wi = wt(II_FIX) : xi = x(II_FIX) : yi = y(II_FIX)
                Else
                    wi = wt(i) : xi = x(i) : yi = BT.Beta(0) + BT.Beta(1) * xi + ei(II_FIX)
                End If
                ' This is a one-pass weighted update. pk holds the total weight, ti and vi_bar the
                ' means of x and y, and ri, pi and vi the weighted Syy, Sxx and Sxy. Tracing
                ' x=1,2,3, y=2,4,6 with unit weights ends at means 2 and 4, Syy=8, Sxx=2 and
                ' Sxy=4.
                If i > 1 Then
                    pOld = pk : pk = pk + wi : ui = wi / pk
                    xi = xi - ti : yi = yi - vi_bar : ti = ti + xi * ui : vi_bar = vi_bar + yi * ui : ui = pOld * ui
                    ri = ri + ui * yi * yi : ui = ui * xi : pi = pi + ui * xi : vi = vi + ui * yi
                Else
                    pk = wi : ti = xi : vi_bar = yi
                End If
            Next i
        Else
            For i = 1 To BT.N
                II_FIX = II(i)
                If BT.Method = 0 Then
                    wi = wt(II_FIX) : xi = x(II_FIX) : yi = y(II_FIX)
                Else
                    wi = wt(i) : xi = x(i) : yi = BT.Beta(1) * xi + ei(II_FIX)
                End If
                ' Without an intercept, the sums are raw (not centred) Σw, Σwy², Σwxy and Σwx², so
                ' the line passes through the origin.
                pk = pk + wi : ui = wi * yi : ri = ri + ui * yi : vi = vi + ui * xi : pi = pi + wi * xi * xi
            Next i
        End If
        If pk < BT.Azero Then BT.Trouble = 1 : Exit Sub
        If BT.NoInt = 0 Then
            If pi > BT.Azero Then
                ' B1 = Sxy/Sxx; with the sums above, 4/2 = 2, and B0 = 4 − 2·2 = 0.
                BT.LRB.B1.X(j) = vi / pi
                BT.LRB.B0.X(j) = vi_bar - BT.LRB.B1.X(j) * ti
                If Abs(vi) > BT.Azero Then
                    ' This is the orthogonal (major-axis) slope
                    ' (Syy−Sxx+√((Syy−Sxx)²+4Sxy²))/(2Sxy). For the example, (6+10)/8 = 2. When
                    ' Sxy is near zero the slope is set to 0.
                    dum = ri - pi + Sqrt(Abs((ri - pi) ^ 2 + 4.0# * vi ^ 2))
                    dum = dum / (2.0# * vi)
                    BT.LRB.Bo1.X(j) = dum
                    BT.LRB.Bo0.X(j) = vi_bar - dum * ti
                Else
                    BT.LRB.Bo1.X(j) = 0.0#
                    BT.LRB.Bo0.X(j) = vi_bar
                End If
                If ri > BT.Azero Then
                    ' R² = Sxy²/(Sxx·Syy), and r takes the slope's sign.
                    BT.LRB.R2.X(j) = BT.LRB.B1.X(j) * vi / ri
                    BT.LRB.r.X(j) = Sign(BT.LRB.B1.X(j)) * Sqrt(Abs(BT.LRB.R2.X(j)))
                    ' The residual sum of squares Syy(1−R²) is divided by N−2 here. The
                    ' no-intercept branch divides by N−1 instead.
                    BT.LRB.S.X(j) = Sqrt(Abs(ri * (1.0# - BT.LRB.R2.X(j))) / (BT.N - 2.0#))
                Else
                    BT.Trouble = 2
                End If
            Else
                BT.Trouble = 2
            End If
        Else
            If pi > BT.Azero Then
                BT.LRB.B1.X(j) = vi / pi
                If Abs(vi) > BT.Azero Then
                    dum = ri - pi + Sqrt(Abs((ri - pi) ^ 2 + 4.0# * vi ^ 2))
                    BT.LRB.Bo1.X(j) = dum / (2.0# * vi)
                Else
                    BT.LRB.Bo1.X(j) = 0.0#
                End If
                If ri > BT.Azero Then
                    BT.LRB.R2.X(j) = BT.LRB.B1.X(j) * vi / ri
                    BT.LRB.r.X(j) = Sign(BT.LRB.B1.X(j)) * Sqrt(Abs(BT.LRB.R2.X(j)))
                    BT.LRB.S.X(j) = Sqrt(Abs(ri * (1.0# - BT.LRB.R2.X(j))) / (BT.N - 1.0#))
                Else
                    BT.Trouble = 2
                End If
            Else
                BT.Trouble = 2
            End If
        End If
    End Sub
    Function BuildSummaryText(ByRef IY() As ReportTypes.CellRecord, ByRef LR As Regression.LinRegType, ByRef igr_yf() As Object, ByRef jgr_yf() As Object, ByRef kgr_yf() As Object, ByRef kx_yf As Regression.RowData, ByRef PF As FENBEFEN.PanelFrm) As String
    End Function
End Module
End Namespace
