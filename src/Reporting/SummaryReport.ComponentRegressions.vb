' Computes a series of regression fits for the variable in column Marker and plots how their
' results change as more components are included. ComputeComponentRegressions turns the Marker
' column of _weightMatrix into per-component alphas through _loadingMatrix. It stores the fit
' using all of those alphas in record 0 and the fits using only the first k alphas in records 1 to
' LastRow. It calls ComputeRegressionStats once for each record, using _factorIndex to name the
' record being filled. The two plot methods read records 1 to LastRow, so the computation must run
' before either of them.
Namespace Reporting
    Partial Friend NotInheritable Class SummaryReport

        Private Sub ComputeComponentRegressions()

            ' Record 0 holds the full set of alphas. ReDim leaves every entry at zero, so a
            ' component whose frequency fails the test below keeps an alpha of 0.
            ReDim _caseRecords(0).Coefficients(LastRow)
            ReDim _caseRecords(0).Alphas(LastRow)
            ReDim Means(LastRow)
            ' Means takes rows 1 to LastRow of column Marker of _weightMatrix, and its index 0
            ' stays zero.
            For Delay = 1 To LastRow
                Means(Delay) = _weightMatrix(Delay, Marker)
            Next Delay

            ReDim Variances(LastRow)
            MatrixInversion.MultiplyByMode(1, LastRow, LastRow, _loadingMatrix, Means, Variances)

            For Delay = 1 To LastRow
                ' The Epsilon guard skips near-zero frequencies, so those alphas stay at 0 instead
                ' of coming from a division by a tiny value.
                If _frequencies(Delay) > ReportSettings.Epsilon Then
                    _caseRecords(0).Alphas(Delay) = Variances(Delay) / _frequencies(Delay)
                End If
            Next Delay

            ' Record 0 is computed with _factorIndex set to 0. ComputeRegressionStats sums
            ' variance factors only over components 1 to _factorIndex, so record 0 gets
            ' VarianceFactors and StandardErrors that are all zero.
            _factorIndex = 0
            ComputeRegressionStats()
            ' The loop below uses _factorIndex as its counter, so Mask is saved in Turn here and
            ' written back into _factorIndex after the loop.
            Turn = Mask

            ' Record k copies only the first k alphas of record 0, and ReDim leaves the rest at
            ' zero. For example, with LastRow 3, record 2 holds (a1, a2, 0).
            For _factorIndex = 1 To LastRow
                ReDim _caseRecords(_factorIndex).Alphas(LastRow)
                _caseRecords(_factorIndex).Components = _factorIndex

                For Delay = 1 To _factorIndex
                    _caseRecords(_factorIndex).Alphas(Delay) = _caseRecords(0).Alphas(Delay)
                Next Delay
                ComputeRegressionStats()
            Next _factorIndex

            _factorIndex = Turn
            ' The count LastRow - Mask goes into Keyword with message text 53 when the count is
            ' exactly 1, and with text 54 for any other count.
            If LastRow - Mask = 1 Then
                Keyword = (StringTable.GetString(1182029)) & ((LastRow - Mask)) & StringTable.GetString(50054) & _messageTexts(53)
            Else
                Keyword = (StringTable.GetString(1182029)) & ((LastRow - Mask)) & StringTable.GetString(50054) & _messageTexts(54)
            End If
        End Sub
        ''' <summary>
        ''' Fills the record chosen by _factorIndex from its Alphas, so the caller must set
        ''' _factorIndex and size Alphas to LastRow before calling.
        ''' </summary>
        Private Sub ComputeRegressionStats()
            MatrixInversion.MultiplyByMode(0, LastRow, LastRow, _loadingMatrix, _caseRecords(_factorIndex).Alphas, _caseRecords(_factorIndex).Coefficients)
            ReDim _caseRecords(_factorIndex).VarianceFactors(LastRow)

            ' VarianceFactors(Slot) sums loading(Slot, Delay)^2 divided by frequency(Delay) over
            ' the first _factorIndex components. A zero frequency leaves Momentum at 0, so that
            ' component adds nothing.
            For Delay = 1 To _factorIndex
                Momentum = _frequencies(Delay) ' s(J)
                If Momentum > 0 Then Momentum = 1.0# / Momentum
                For Slot = 1 To LastRow ' b(j)
                    _caseRecords(_factorIndex).VarianceFactors(Slot) = _caseRecords(_factorIndex).VarianceFactors(Slot) + _loadingMatrix(Slot, Delay) ^ 2 * Momentum
                Next Slot
            Next Delay

            ' RegressionSS is the dot product of the coefficients with the target column, scaled
            ' by SampleSize - 1, and RSquared divides that scale back out.
            For Delay = 1 To LastRow
                _caseRecords(_factorIndex).RegressionSS = _caseRecords(_factorIndex).RegressionSS + _caseRecords(_factorIndex).Coefficients(Delay) * _weightMatrix(Delay, Marker)
            Next Delay
            Variance = SampleSize - 1
            _caseRecords(_factorIndex).RegressionSS = _caseRecords(_factorIndex).RegressionSS * Variance
            ' Abs keeps each square root real if rounding pushes the residual part slightly below
            ' zero. For example, SampleSize 21 gives Variance 20, and RegressionSS 15 then gives
            ' RSquared 0.75. With Marker 3, RootMse becomes sqrt(5 / 18), about 0.527.
            _caseRecords(_factorIndex).RootMse = System.Math.Sqrt(System.Math.Abs((Variance - _caseRecords(_factorIndex).RegressionSS) / (SampleSize - Marker)))
            _caseRecords(_factorIndex).RSquared = _caseRecords(_factorIndex).RegressionSS / Variance
            _caseRecords(_factorIndex).ResidualSD = System.Math.Sqrt(System.Math.Abs(_eigenValues(Marker) * (1.0# - _caseRecords(_factorIndex).RSquared) / (SampleSize - Marker)))

            ReDim _caseRecords(_factorIndex).ScaledCoefficients(LastRow)
            ReDim _caseRecords(_factorIndex).StandardErrors(LastRow)
            ' Index 0 is the intercept. It starts at the target's mean and, for each variable,
            ' subtracts that variable's scaled coefficient times its mean. For example, a target
            ' mean of 10 and one variable with scaled coefficient 2 and mean 3 gives an intercept
            ' of 4.
            _caseRecords(_factorIndex).ScaledCoefficients(0) = _meanValues(Marker)

            For Delay = 1 To LastRow
                ' Each coefficient is rescaled by sqrt(eigenvalue of Marker / eigenvalue of
                ' Delay). Each standard error combines that variable's variance factor, its
                ' eigenvalue and ResidualSD.
                _caseRecords(_factorIndex).ScaledCoefficients(Delay) = _caseRecords(_factorIndex).Coefficients(Delay) * System.Math.Sqrt(System.Math.Abs(_eigenValues(Marker) / _eigenValues(Delay)))
                _caseRecords(_factorIndex).ScaledCoefficients(0) = _caseRecords(_factorIndex).ScaledCoefficients(0) - _caseRecords(_factorIndex).ScaledCoefficients(Delay) * _meanValues(Delay)
                _caseRecords(_factorIndex).StandardErrors(Delay) = System.Math.Sqrt(_caseRecords(_factorIndex).VarianceFactors(Delay) / _eigenValues(Delay)) * _caseRecords(_factorIndex).ResidualSD
            Next Delay
            ' The report sections read these results under their own names.
            With _caseRecords(_factorIndex)
                ' Array members are assigned by reference, so these names share the same arrays as
                ' the originals rather than holding copies. The scalar members take the values
                ' current at this point.
                .Values = .ScaledCoefficients
                .Deviations = .Coefficients
                .Weights = .Coefficients
                .Loadings = .Coefficients
                .Counts = .StandardErrors
                .Correlations = .VarianceFactors
                .Residuals = .VarianceFactors
                .VarianceInflation = .VarianceFactors
                .Score = .RSquared
                .Total = .RSquared
                .Proportion = .RSquared
                .CumulativePercent = .RSquared
                .Limit = .ResidualSD
            End With
        End Sub
        ''' <summary>
        ''' Plots each variable's coefficient against the component count for records 1 to LastRow,
        ''' one group per row label. The arguments d, e and g index Bands for the plot options,
        ''' EditInteractive and VariableLabels respectively.
        ''' </summary>
        Private Sub PlotCoefficientTrace(ByVal d As Integer, ByVal e As Integer, ByVal g As Integer)
            Dim J As Integer
            Dim spInData As ScatterPlots.SpInParmsType
            spInData.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            spInData.VariableLabels = Bands(g).Values(0)
            spInData.EditInteractive = Bands(e).Values(0)
            Dim spInDataRows As ScatterPlots.PlotArrayType()
            spInData.PlotSubType = Bands(d).PlotSubType
            spInData.ShowRadiusPct = Bands(d).ShowRadiusPct
            spInData.ShowAlpha = Bands(d).ShowAlpha
            spInData.ShowNoInt = Bands(d).ShowNoInt
            spInData.Overlay = 0
            spInData.NumGroups = LastRow
            ReDim spInData.GroupName(LastRow)
            For J = 1 To LastRow
                spInData.GroupName(J) = _rowLabels(J)
            Next J
            spInData.Labels.G = StringTable.GetString(143841)
            spInData.Labels.T1 = ""
            spInData.Labels.T2 = ""
            ' Each record and variable pair gives one point, so there are LastRow * LastRow rows.
            Level = LastRow * LastRow
            spInData.NumRows = Level
            spInData.Labels.XVar = StringTable.GetString(352830)
            spInData.Labels.YVar = _rowLabels(Cluster)
            spInData.Labels.X = spInData.Labels.XVar
            spInData.Labels.Y = spInData.Labels.YVar
            spInData.Labels.T = (StringTable.GetString(1182042)) + _rowLabels(Cluster)
            spInData.OutMsg = StringTable.GetString(625951)

            spInData.Labels.XVarDataType = DataTypes.DataKind.Number
            spInData.Labels.YVarDataType = DataTypes.DataKind.Number

            ' Order is incremented before each use, so points fill indices 1 to NumRows and index
            ' 0 stays unused. For example, with LastRow 3, record 2 and variable 3 land at index
            ' (2 - 1) * 3 + 3 = 6.
            Order = 0
            ReDim spInDataRows(spInData.NumRows)
            For CurrentRow = 1 To LastRow
                ' Sigma is the record's Components count, which ComputeComponentRegressions set to
                ' the record index. Record 0 is never plotted.
                Sigma = _caseRecords(CurrentRow).Components
                For Delay = 1 To LastRow
                    Order = Order + 1
                    With spInDataRows(Order)
                        .X = Sigma
                        .Group = Delay
                        .Y = _caseRecords(CurrentRow).Coefficients(Delay)
                        .W = 1
                        .F = 1
                        .Text = ""
                    End With
                Next Delay
            Next CurrentRow
            ProgressReporter.DoEvents()
            ' Order is 0 only when LastRow is below 1, and in that case no plot is written.
            If Order > 0 Then
                spInData.NumRows = Order
                PlotWriter2.WritePlot(spInData, spInDataRows, Rotation, _variableNames, Bands(d).Values(0), _panelForm)
            End If

        End Sub
        ''' <summary>
        ''' Uses the same point layout as PlotCoefficientTrace, but the y values come from each
        ''' record's VarianceFactors and the title and output message are different.
        ''' </summary>
        Private Sub PlotVarianceTrace(ByVal d As Integer, ByVal e As Integer, ByVal g As Integer)
            Dim J As Integer

            Dim spInData As ScatterPlots.SpInParmsType
            spInData.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            spInData.VariableLabels = Bands(g).Values(0)
            spInData.EditInteractive = Bands(e).Values(0)
            Dim spInDataRows As ScatterPlots.PlotArrayType()
            spInData.PlotSubType = Bands(d).PlotSubType
            spInData.ShowRadiusPct = Bands(d).ShowRadiusPct
            spInData.ShowAlpha = Bands(d).ShowAlpha
            spInData.ShowNoInt = Bands(d).ShowNoInt
            spInData.Overlay = 0
            spInData.NumGroups = LastRow
            ReDim spInData.GroupName(LastRow)
            For J = 1 To LastRow
                spInData.GroupName(J) = _rowLabels(J)
            Next J
            spInData.Labels.G = StringTable.GetString(143841)
            spInData.Labels.T1 = ""
            spInData.Labels.T2 = ""
            Level = LastRow * LastRow
            spInData.NumRows = Level
            spInData.Labels.XVar = StringTable.GetString(352830)
            spInData.Labels.YVar = _rowLabels(Cluster)
            spInData.Labels.X = spInData.Labels.XVar
            spInData.Labels.Y = spInData.Labels.YVar

            spInData.Labels.T = (StringTable.GetString(1182075))
            spInData.OutMsg = StringTable.GetString(1182138)

            spInData.Labels.XVarDataType = DataTypes.DataKind.Number
            spInData.Labels.YVarDataType = DataTypes.DataKind.Number

            Order = 0
            ReDim spInDataRows(spInData.NumRows)
            For CurrentRow = 1 To LastRow
                Sigma = _caseRecords(CurrentRow).Components
                For Delay = 1 To LastRow
                    Order = Order + 1
                    With spInDataRows(Order)
                        .X = Sigma
                        .Group = Delay
                        ' When no frequency is negative, these values never fall as the component
                        ' count rises, because record k adds one more nonnegative term per
                        ' variable than record k - 1.
                        .Y = _caseRecords(CurrentRow).VarianceFactors(Delay)
                        .W = 1
                        .F = 1
                        .Text = ""
                    End With
                Next Delay
            Next CurrentRow

            ProgressReporter.DoEvents()
            If Order > 0 Then
                spInData.NumRows = Order
                PlotWriter2.WritePlot(spInData, spInDataRows, Rotation, _variableNames, Bands(d).Values(0), _panelForm)
            End If
        End Sub

    End Class
End Namespace
