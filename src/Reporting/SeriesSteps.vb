Namespace Reporting
''' <summary>
''' The steps the time-series procedures (autocorrelation, automatic ARMA, cross-correlation,
''' decomposition, exponential smoothing, spectral analysis and the theoretical ARMA model) share
''' around their own computation: a series read as the ARIMA procedure reads it, its differences,
''' its autocorrelations, the time of each row, line plots written as a picture section, and a
''' result stored in a data sheet column. -1.7E+308 marks a missing value, as in the ARIMA report.
''' </summary>
Module SeriesSteps

    Friend Const Missing As Double = -1.7E+308

    ''' <summary>
    ''' Column varNo over the rows the filter allows, up to its last value, into series(1..n), as
    ''' base-10 logarithms when useLog is set (values not above 0 then count as missing). Missing
    ''' values are filled as fill asks (the panel's missing-value list): 0 the mean of the nearest
    ''' values before and after (a filled value serving as the one before the next gap), 1 the last
    ''' value carried forward (the first one after a leading gap), 2 dropped. Returns n.
    ''' </summary>
    Function ReadSeries(ByVal varNo As Integer, ByVal useLog As Boolean, ByVal fill As Integer, ByRef series() As Double) As Integer
        Dim count As Integer = CellWriter.GetCount()
        Dim cell As DataTypes.ValueType
        cell.VarNo = varNo
        cell.InternalType = FENBEFEN.Enums._InternalType.Numeric
        ReDim series(count)
        Dim n As Integer = 0, last As Integer = 0
        For row As Integer = 1 To count
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            cell.Row = row
            Dim value As Object = CellWriter.GetValue(cell)
            Dim x As Double = Missing
            If Not cell.IsMissing AndAlso IsNumeric(value) Then x = CDbl(value)
            If useLog Then x = If(x > 0, Math.Log10(x), Missing)
            If x = Missing And fill = 2 Then Continue For
            n += 1
            series(n) = x
            If x <> Missing Then last = n
        Next row
        n = last
        For k As Integer = 1 To n
            If series(k) <> Missing Then Continue For
            Dim before As Double = Missing, after As Double = Missing
            If k > 1 Then before = series(k - 1)
            For j As Integer = k + 1 To n
                If series(j) <> Missing Then after = series(j) : Exit For
            Next j
            If before = Missing Then before = after
            series(k) = If(fill = 1, before, (before + after) / 2)
        Next k
        ReDim Preserve series(n)
        Return n
    End Function

    ''' <summary>
    ''' The series of the variable in a panel's cell 1, named as the names list of cell names asks,
    ''' read with the logs of cell 2 and the missing values of cell 30 into x(1..rows); returns rows,
    ''' or -1 after the program's message when the cell names no variable.
    ''' </summary>
    Function ReadPanelSeries(ByRef cells() As ReportTypes.CellRecord, ByVal names As Integer, ByRef name As String, ByRef x() As Double) As Integer
        Dim count As Integer
        Dim variables() As Factors.FactorType = Nothing
        CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, count, variables)
        If count < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Return -1
        End If
        name = ColumnWriter.FormatFactor(variables(1), CInt(cells(names).Values(0)), 0)
        Return ReadSeries(variables(1).Var.VarNo, CInt(cells(2).Values(0)) = 1, CInt(cells(30).Values(0)), x)
    End Function

    ''' <summary>True, after the ARIMA report's message for a short series, when n is below least.</summary>
    Function TooShort(ByVal n As Integer, Optional ByVal least As Integer = 5) As Boolean
        If n >= least Then Return False
        MsgBox(StringTable.GetString(822747))
        Return True
    End Function

    ''' <summary>
    ''' Differences x(1..n) d times at lag 1 and then seasonalD times at lag season (each shortens
    ''' it by its lag), then removes its least-squares line on time when removeTrend is set, else
    ''' its mean when removeMean is set. Returns the new length (below 1 when the differences use
    ''' up the series).
    ''' </summary>
    Function Adjust(ByRef x() As Double, ByVal n As Integer, ByVal removeMean As Boolean, ByVal removeTrend As Boolean, ByVal d As Integer, ByVal seasonalD As Integer, ByVal season As Integer) As Integer
        For pass As Integer = 1 To d + seasonalD
            Dim lag As Integer = If(pass <= d, 1, season)
            If lag < 1 Then Continue For
            n -= lag
            For t As Integer = 1 To n
                x(t) = x(t + lag) - x(t)
            Next t
        Next pass
        If n < 1 Then Return n
        Dim meanX As Double = 0, meanT As Double = (n + 1) / 2.0, sxy As Double = 0, sxx As Double = 0
        For t As Integer = 1 To n
            meanX += x(t) / n
        Next t
        For t As Integer = 1 To n
            sxy += (t - meanT) * (x(t) - meanX)
            sxx += (t - meanT) ^ 2
        Next t
        Dim slope As Double = If(removeTrend And sxx > 0, sxy / sxx, 0)
        If removeTrend Or removeMean Then
            For t As Integer = 1 To n
                x(t) -= meanX + slope * (t - meanT)
            Next t
        End If
        Return n
    End Function

    ''' <summary>
    ''' The autocorrelations r(1..lags) of x(1..n) from its autocovariances (divisor n,
    ''' PredictionMath.ComputeAutocorrelation) and, in partials(1..lags), the partial
    ''' autocorrelations: the last coefficient of the Yule-Walker fit of each order by Durbin's
    ''' recursion, with its sign turned to the AR(k) coefficient. Returns the variance (lag 0).
    ''' </summary>
    Function Autocorrelations(ByVal n As Integer, ByVal lags As Integer, ByRef x() As Double, ByRef r() As Double, ByRef partials() As Double) As Double
        Dim variance As Double
        Dim covariances(lags) As Double
        PredictionMath.ComputeAutocorrelation(n, lags, x, variance, covariances)
        FromCovariances(lags, variance, covariances, r, partials)
        Return variance
    End Function

    ''' <summary>The autocorrelations and partial autocorrelations of autocovariances c(0..lags) (c(0) the variance).</summary>
    Sub FromCovariances(ByVal lags As Integer, ByVal variance As Double, ByRef covariances() As Double, ByRef r() As Double, ByRef partials() As Double)
        ReDim r(lags)
        ReDim partials(lags)
        Dim coefficients(lags) As Double
        Dim residual As Double, errorCode As Integer
        For k As Integer = 1 To lags
            If variance > 0 Then r(k) = covariances(k) / variance
            PredictionMath.LevinsonDurbinRecursion(k, variance, covariances, residual, coefficients, errorCode)
            partials(k) = If(errorCode = 0, -coefficients(k), Missing)
        Next k
    End Sub

    ''' <summary>The lags a lag field asks for: up to n - 1, and min(n - 3, 48) when left 0, as the ARIMA report's residual autocorrelations run.</summary>
    Function LagCount(ByVal field As Object, ByVal n As Integer) As Integer
        Dim lags As Integer = CInt(MathHelper.ReadDouble(CStr(If(field, ""))))
        If lags < 1 Then lags = Math.Min(n - 3, 48)
        Return Math.Min(lags, n - 1)
    End Function

    ''' <summary>
    ''' The time of rows 1..count: with a season length above 1, year firstYear + (period - 1) /
    ''' season from period firstPeriod on (as the ARIMA report numbers them), else firstYear,
    ''' firstYear + 1, ...; a first year of 0 counts as 1, so the rows are numbered.
    ''' </summary>
    Function TimeIndex(ByVal count As Integer, ByVal season As Integer, ByVal firstPeriod As Integer, ByVal firstYear As Integer) As Double()
        Dim times(count) As Double
        If firstYear = 0 Then firstYear = 1
        Dim period As Integer = Math.Max(firstPeriod, 1) - 1
        For t As Integer = 1 To count
            If season > 1 Then
                times(t) = firstYear + (period Mod season) / season + period \ season
                period += 1
            Else
                times(t) = firstYear + t - 1
            End If
        Next t
        Return times
    End Function

    ''' <summary>A line of points (x(k), y(k)), k = first..last, missing values left out.</summary>
    Function PlotLine(ByVal label As String, ByVal x() As Double, ByVal y() As Double, ByVal first As Integer, ByVal last As Integer) As ScatterPlots.LinePlotDataType
        Dim result As ScatterPlots.LinePlotDataType
        result.Label = label
        For k As Integer = first To last
            If y(k) <> Missing Then PlotWriter.AddPoint(x(k), y(k), result)
        Next k
        Return result
    End Function

    ''' <summary>
    ''' Draws one line plot of the lines given, titled title with axis titles x and y, with the
    ''' settings of plot cell style (its edit switch in the next cell); counts and names it in
    ''' plots, as PlotWriter.DrawLinePlot does.
    ''' </summary>
    Sub AddPlot(ByVal lines() As ScatterPlots.LinePlotDataType, ByVal title As String, ByVal x As String, ByVal y As String, ByVal style As Integer, ByRef cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm, ByRef count As Integer, ByRef plots() As String)
        Dim plot(1) As ScatterPlots.LinePlotLineDataType
        plot(1).NumGroups = lines.Length
        ReDim plot(1).Groups(lines.Length)
        Array.Copy(lines, 0, plot(1).Groups, 1, lines.Length)
        Dim labels As ScatterPlots.LabelSubstitutesType
        labels.T = title
        labels.X = x
        labels.Y = y
        PlotWriter.DrawLinePlot(PlotWriter.ChartState.SeriesForecast, lines.Length, plot, labels, style, style + 1, count, plots, cells, panel)
    End Sub

    ''' <summary>Writes the plots counted in count as a picture section titled title, as the ARIMA report writes its plots.</summary>
    Sub WritePlots(ByVal count As Integer, ByVal plots() As String, ByVal title As String, ByRef he As ReportTypes.HeType, ByRef rulers() As ReportTypes.RulerType)
        If count < 1 Then Return
        Dim sections(0) As ReportTypes.SectionListType
        Dim sectionCount As Integer = 0
        Dim captions() As String = {title}
        ReportPrinter.WriteBlankLine(he)
        he.PictureSizeFlag = 0
        he.FirstSectionTitle = 1
        ReportPrinter.WritePictureSection(count, title, 30, 30, 7, plots, sectionCount, captions, rulers, sections, he)
    End Sub

    ''' <summary>
    ''' Stores values(first..last) in rows 1.. of the data sheet column typed in field (a storage
    ''' cell of the panel; of a list of columns, the one at position), headed name; a field
    ''' without that column stores nothing.
    ''' </summary>
    Sub StoreColumn(ByVal field As Object, ByVal name As String, ByVal values() As Double, ByVal first As Integer, ByVal last As Integer, Optional ByVal position As Integer = 1)
        Dim found As Integer
        Dim columns(0) As Integer
        SpecParser.ParseIndexList(0, CStr(If(field, "")), ReportSettings.SheetColumnCount, found, columns, False, "")
        If found < position Then Return
        Dim column As Integer = columns(position)
        CellWriter.SetColumnName(column, True, False, name, True)
        For k As Integer = first To last
            CellWriter.SetValue(values(k), k - first + 1, column)
        Next k
    End Sub

    ''' <summary>
    ''' The residuals y - fitted of rows 1..n (missing where a row has no forecast) and, when
    ''' report is set, the rows of their summary: the mean squared, root mean squared, mean
    ''' absolute and mean absolute percent error (a zero value adds no percent).
    ''' </summary>
    Function Residuals(ByVal y() As Double, ByVal fitted() As Double, ByVal n As Integer, ByVal report As Boolean, ByVal precision As Integer, ByRef he As ReportTypes.HeType) As Double()
        Dim result(n) As Double
        Dim squares As Double = 0, absolutes As Double = 0, percents As Double = 0, used As Integer = 0
        For t As Integer = 1 To n
            result(t) = Missing
            If fitted(t) = Missing Then Continue For
            result(t) = y(t) - fitted(t)
            used += 1
            squares += result(t) ^ 2
            absolutes += Math.Abs(result(t))
            If y(t) <> 0 Then percents += Math.Abs(100 * result(t) / y(t))
        Next t
        If report Then
            ProcedureSteps.WriteCells(New Object() {"Mean squared error", Shown(squares / used, precision)}, he)
            ProcedureSteps.WriteCells(New Object() {"Root mean squared error", Shown(Math.Sqrt(squares / used), precision)}, he)
            ProcedureSteps.WriteCells(New Object() {"Mean absolute error", Shown(absolutes / used, precision)}, he)
            ProcedureSteps.WriteCells(New Object() {"Mean absolute percent error", Shown(percents / used, precision)}, he)
        End If
        Return result
    End Function

    ''' <summary>A number as the panel's precision list asks: single precision unless it is 1 (double).</summary>
    Function Shown(ByVal value As Double, ByVal precision As Integer) As Object
        If value = Missing Or Double.IsNaN(value) Then Return ""
        If precision = 1 Then Return value
        Return CSng(value)
    End Function

End Module
End Namespace
