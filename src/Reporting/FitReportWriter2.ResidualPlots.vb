' Builds the residual diagnostic plots for a curve fit and holds the per-row arithmetic behind
' them: model prediction, residuals, and the data for a second fit of residual spread.
' ComputeModelPrediction evaluates the fitted model at the row named by the fit's Row field.
' ComputeResiduals and ComputeFittedValue build on it and fill the per-row residual and prediction
' arrays. PrepareFitData derives a new fit whose Y is the absolute scaled residual of a first fit.
' The plotting routines only read XRaw, XTran, ResidRaw, ResidTran and YTran, so residuals must
' already be computed for the rows before any plot is drawn. Every routine shares -1.7E+308 as the
' missing-value marker and skips or propagates it.
Option Strict Off
Option Explicit On


Namespace Reporting
Partial Friend NotInheritable Class FitReportWriter2

  ''' <summary>
  ''' Draws residual versus raw X when ShowResidPlotRaw is nonzero, taking plot options from cell
  ''' TmpPlotNum and the interactive-edit flag from cell PlotNum. TranPlot picks the label set: 0
  ''' gives the plain residual heading with the model name, 1 appends TransType and sets a T2 line,
  ''' and any other value leaves the Y, T, M, T1 and T2 labels unset.
  ''' </summary>
  Private Sub ShowResidualPlot(ByVal TranPlot As Integer, ByVal TmpPlotNum As Integer, ByVal PlotNum As Integer, ByRef FitType3 As FitModels.CFitType, ByVal TransType As String)

    Dim SPin As ScatterPlots.SpInParmsType
    Dim PlotData() As ScatterPlots.PlotArrayType
    Dim i, j As Integer
    Dim Value As Double

    If FitType3.ShowResidPlotRaw = 0 Then Exit Sub
    SPin.EditInteractive = CInt(Cells(PlotNum).Values(0))
    SPin.VariableLabels = FitType3.VariableNames
    SPin.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
    SPin.Overlay = 0

    SPin.PlotSubType = Cells(TmpPlotNum).PlotSubType
    SPin.ShowRadiusPct = Cells(TmpPlotNum).ShowRadiusPct
    SPin.ShowNoInt = Cells(TmpPlotNum).ShowNoInt
    SPin.ShowAlpha = Cells(TmpPlotNum).ShowAlpha
    SPin.NumGroups = 1
    ' GroupName is sized 0 to NumGroups so that index 1, the single group, exists; index 0 is not
    ' filled.
    ReDim SPin.GroupName(0 To SPin.NumGroups)
    SPin.NumRows = FitType3.FPT.NumObs
    SPin.DontChangeModel = 1
    SPin.Labels.X = FitType3.FPT.LabX
    Select Case TranPlot
      Case 0
        SPin.Labels.Y = StringTable.GetString(567891) & FitType3.FPT.LabY
        SPin.Labels.T = SPin.Labels.Y & StringTable.GetString(560752) & SPin.Labels.X
        SPin.Labels.M = StringTable.GetString(1241739) & _modelName & StringTable.GetString(567839) & FitType3.FPT.Mdl0
        SPin.Labels.T1 = ""
        SPin.Labels.T2 = ""
      Case 1
        SPin.Labels.Y = StringTable.GetString(1241881) & TransType
        SPin.Labels.T = SPin.Labels.Y & StringTable.GetString(560752) & SPin.Labels.X
        SPin.Labels.M = StringTable.GetString(1241777) & FitType3.FPT.Mdl0
        SPin.Labels.T1 = ""
        SPin.Labels.T2 = StringTable.GetString(1241812)
    End Select
    SPin.Labels.XVar = SPin.Labels.X
    SPin.Labels.YVar = SPin.Labels.Y
    SPin.Labels.G = ""
    SPin.Labels.GV = ""
    SPin.GroupName(1) = ""
    SPin.Labels.XVarDataType = CellWriter.GetDataType(FitType3.XVar)
    SPin.Labels.YVarDataType = DataTypes.DataKind.Number

    '*Generate the plot data
    ReDim PlotData(0 To SPin.NumRows)
    ' PlotData is filled from index 1 and slot 0 stays empty; j counts kept points so NumRows can
    ' be cut back afterwards.
    j = 0
    'Show Residual vs raw X
    For i = 1 To FitType3.FPT.NumObs
      ' Rows where either raw X or the raw residual carries the missing marker are dropped, so j
      ' can end below NumObs.
      If FitType3.XRaw(i) <> -1.7E+308 Then
        If FitType3.ResidRaw(i) <> -1.7E+308 Then
          j = j + 1
          With PlotData(j)
            .X = FitType3.XRaw(i)
            ' ResidRaw is stored as fitted minus observed, so negating it plots observed minus
            ' fitted; for example, fitted 10 and observed 12 give ResidRaw -2, plotted as 2.
            .Y = -FitType3.ResidRaw(i)
            .Group = 1
            .F = 1
            .W = 1
            .Row = i
            .Text = i.ToString
          End With
        End If
      End If
    Next i
    ' The plot writer must only read the j filled rows, not the full NumObs size used for the
    ' array.
    SPin.NumRows = j
    SPin.OutMsg = StringTable.GetString(935682)

    'Set up the plot frame.
    ProgressReporter.DoEvents()

    'Do the plot
    PlotWriter2.WritePlot(SPin, PlotData, FitType3.FPT.NumPlots, FitType3.WmfName, Cells(TmpPlotNum).Values(0), _panelForm)
    ProgressReporter.DoEvents()
  End Sub

  ''' <summary>
  ''' Plots a standardized residual against raw X, gated by cell 90 rather than by a flag on the
  ''' fit. For each kept row, ComputeFitValues is called at the raw X with 50 as its second
  ''' argument, and the value in Value serves as the prediction and Check as the divisor, giving Y =
  ''' (YTran - Value) / Check.
  ''' </summary>
  Private Sub ShowTransformedResidualPlot(ByVal PlotNum As Integer, ByVal PlotNum2 As Integer, ByRef FitType3 As FitModels.CFitType)
    Dim Value As Double
    Dim Check As Double
    Dim OtherValue As Double
    Dim i, j As Integer
    Dim SPIN As ScatterPlots.SpInParmsType

    Dim PlotData() As ScatterPlots.PlotArrayType


    If Cells(90).Values(0) = 0 Then Exit Sub
    SPIN.EditInteractive = CInt(Cells(PlotNum2).Values(0))
    SPIN.VariableLabels = FitType3.VariableNames
    SPIN.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
    SPIN.Overlay = 0

    SPIN.PlotSubType = Cells(PlotNum).PlotSubType
    SPIN.ShowRadiusPct = Cells(PlotNum).ShowRadiusPct
    SPIN.ShowNoInt = Cells(PlotNum).ShowNoInt
    SPIN.ShowAlpha = Cells(PlotNum).ShowAlpha
    SPIN.NumGroups = 1
    ReDim SPIN.GroupName(0 To SPIN.NumGroups)
    SPIN.NumRows = FitType3.FPT.NumObs
    SPIN.DontChangeModel = 1
    SPIN.Labels.X = FitType3.FPT.LabX
    SPIN.Labels.Y = StringTable.GetString(1241928) & FitType3.FPT.LabTranY
    SPIN.Labels.T = SPIN.Labels.Y & StringTable.GetString(560752) & SPIN.Labels.X
    SPIN.Labels.M = StringTable.GetString(1241739) & _modelName & StringTable.GetString(567839) & FitType3.FPT.Mdl0
    SPIN.Labels.T1 = ""
    SPIN.Labels.T2 = ""
    SPIN.Labels.XVar = SPIN.Labels.X
    SPIN.Labels.YVar = SPIN.Labels.Y
    SPIN.Labels.G = ""
    SPIN.Labels.GV = ""
    SPIN.GroupName(1) = ""
    SPIN.Labels.XVarDataType = CellWriter.GetDataType(FitType3.XVar)
    SPIN.Labels.YVarDataType = DataTypes.DataKind.Number

    '*Generate the plot data
    ReDim PlotData(0 To SPIN.NumRows)
    j = 0
    'Show Residual for each specific predicted X value
    For i = 1 To FitType3.FPT.NumObs
      If FitType3.XRaw(i) <> -1.7E+308 Then
        If FitType3.ResidRaw(i) <> -1.7E+308 Then
          ComputeFitValues(FitType3.XRaw(i), 50, FitType3, OtherValue, Value, Check)
          ' Both start as the missing marker, so any failed step below leaves SRC missing.
          Dim MeanResX As Double = -1.7E+308
          Dim SRC As Double = -1.7E+308
          If FitType3.YTran(i) <> -1.7E+308 Then
            If Value <> -1.7E+308 Then
              MeanResX = FitType3.YTran(i) - Value
              If MeanResX <> -1.7E+308 Then
                ' For example, YTran 5, Value 4 and Check 0.5 give SRC 2. A zero or negative Check
                ' leaves SRC at the marker, and the point is still appended with that Y, unlike
                ' ShowSpreadLocationPlot, which skips such rows.
                If Check > 0 Then
                  SRC = MeanResX / Check
                End If
              End If
            End If
          End If
          j = j + 1
          With PlotData(j)
            .X = FitType3.XRaw(i)
            .Y = SRC
            .Group = 1
            .F = 1
            .W = 1
            .Row = i
            .Text = i.ToString
          End With
        End If
      End If
    Next i
    SPIN.NumRows = j
    SPIN.OutMsg = StringTable.GetString(1241953)

    'Set up the plot frame.
    ProgressReporter.DoEvents()

    'Do the plot
    PlotWriter2.WritePlot(SPIN, PlotData, FitType3.FPT.NumPlots, FitType3.WmfName, Cells(PlotNum).Values(0), _panelForm)
    ProgressReporter.DoEvents()
  End Sub

  ''' <summary>
  ''' Plots the residual on the transformed scale, with X from XTran and Y from ResidTran, when
  ''' ShowResidPlotTrans is nonzero.
  ''' </summary>
  Private Sub PlotResiduals(ByVal PlotNum As Integer, ByVal PlotNum2 As Integer, ByRef FitType3 As FitModels.CFitType)
    Dim SPIN As ScatterPlots.SpInParmsType
    If FitType3.ShowResidPlotTrans = 0 Then Exit Sub

    SPIN.EditInteractive = CInt(Cells(PlotNum2).Values(0))
    SPIN.VariableLabels = FitType3.VariableNames
    SPIN.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
    SPIN.Overlay = 0

    SPIN.PlotSubType = Cells(PlotNum).PlotSubType
    SPIN.ShowRadiusPct = Cells(PlotNum).ShowRadiusPct
    SPIN.ShowNoInt = Cells(PlotNum).ShowNoInt
    SPIN.ShowAlpha = Cells(PlotNum).ShowAlpha
    SPIN.NumGroups = 1
    ReDim SPIN.GroupName(0 To SPIN.NumGroups)
    SPIN.NumRows = FitType3.FPT.NumObs
    SPIN.DontChangeModel = 1
    SPIN.Labels.X = FitType3.FPT.LabTranX
    SPIN.Labels.Y = StringTable.GetString(567891) & FitType3.FPT.LabTranY
    SPIN.Labels.XVar = SPIN.Labels.X
    SPIN.Labels.YVar = SPIN.Labels.Y
    SPIN.Labels.M = StringTable.GetString(1241739) & _modelName & StringTable.GetString(567839) & FitType3.FPT.Mdl0
    SPIN.Labels.T1 = ""
    SPIN.Labels.T2 = ""
    SPIN.Labels.G = ""
    SPIN.Labels.GV = ""
    SPIN.GroupName(1) = ""
    SPIN.Labels.T = SPIN.Labels.Y & StringTable.GetString(560752) & SPIN.Labels.X
    ' The X variable's data type is passed on only when XTransNo is 6; otherwise 0 is used.
    SPIN.Labels.XVarDataType = If(FitType3.FPT.XTransNo = 6, CellWriter.GetDataType(FitType3.XVar), 0)
    SPIN.Labels.YVarDataType = DataTypes.DataKind.Number

    '*Generate the plot data
    Dim PlotData(0 To SPIN.NumRows) As ScatterPlots.PlotArrayType
    Dim j As Integer = 0
    'Show Residual vs transformed variables
    For i As Integer = 1 To FitType3.FPT.NumObs
      ' Rows are selected by the raw-scale missing markers, while the plotted values come from the
      ' transformed arrays.
      If FitType3.XRaw(i) <> -1.7E+308 Then
        If FitType3.ResidRaw(i) <> -1.7E+308 Then
          j = j + 1
          With PlotData(j)
            .X = FitType3.XTran(i)
            .Y = FitType3.ResidTran(i)
            .Group = 1
            .F = 1
            .W = 1
            .Row = i
            .Text = i.ToString
          End With
        End If
      End If
    Next i
    SPIN.NumRows = j
    SPIN.OutMsg = StringTable.GetString(926014)

    'Set up the plot frame.
    ProgressReporter.DoEvents()

    'Do the plot
    PlotWriter2.WritePlot(SPIN, PlotData, FitType3.FPT.NumPlots, FitType3.WmfName, Cells(PlotNum).Values(0), _panelForm)
    ProgressReporter.DoEvents()
  End Sub
  ''' <summary>
  ''' Collects standardized residuals computed the same way as in ShowTransformedResidualPlot, sorts
  ''' them, and hands them to PlotRenderer.CreateProbPlot; it is gated by cell 91. It also sets
  ''' FPT.DataType to 1 and InSp.Offset to 60 on the fit and leaves them set.
  ''' </summary>
  Private Sub ShowSpreadLocationPlot(ByVal PlotNum As Integer, ByVal PlotNum2 As Integer, ByRef FitType3 As FitModels.CFitType)
    Dim ChkPred As Double
    Dim ChkRes As Double
    Dim ChkOther As Double
    Dim MeanResX As Double
    Dim i As Integer


    If Cells(91).Values(0) = 0 Then Exit Sub
    FitType3.FPT.DataType = 1

    FitType3.FPT.InSp.Offset = 60
    Dim Y As Double() = New Double(0 To FitType3.FPT.NumObs) {}
    Dim n As Integer = 0
    For i = 1 To FitType3.FPT.NumObs
      If FitType3.XRaw(i) <> -1.7E+308 Then
        If FitType3.ResidRaw(i) <> -1.7E+308 Then
          ComputeFitValues(FitType3.XRaw(i), 50, FitType3, ChkOther, ChkPred, ChkRes)
          Dim SRC As Double = -1.7E+308
          MeanResX = -1.7E+308
          If FitType3.YTran(i) <> -1.7E+308 Then
            If ChkPred <> -1.7E+308 Then
              MeanResX = FitType3.YTran(i) - ChkPred
              If MeanResX <> -1.7E+308 Then
                ' Only rows with a positive ChkRes are stored, so Y(1) to Y(n) hold only real
                ' values and n may be below NumObs.
                If ChkRes > 0 Then
                  SRC = MeanResX / ChkRes
                  n = n + 1
                  Y(n) = SRC
                End If
              End If
            End If
          End If
        End If
      End If
    Next i
    ' FPT.YVar is replaced by the fit's own YVar for the plot call and put back at the end of the
    ' method.
    Dim YVarList As Integer = FitType3.FPT.YVar
    FitType3.FPT.YVar = FitType3.YVar

    ArraySorter.Sort(n, Y)
    ProgressReporter.DoEvents()
    ' With no usable rows nothing is plotted, but YVar is still restored.
    If n > 0 Then
      PlotRenderer.CreateProbPlot(Cells(PlotNum), Cells(PlotNum2), FitType3.VariableNames, FitType3.FPT.NumPlots, FitType3.WmfName, n, Y, StringTable.GetString(1241928) & FitType3.FPT.LabTranY, _panelForm, 1, 0)
    End If
    ProgressReporter.DoEvents()
    FitType3.FPT.YVar = YVarList
  End Sub

#Region "Subs for fit on off dialog"
  '***************************************************************************
  'Put titles into the report record
  Private Sub SetPlotTitles(ByRef FitType2 As FitModels.CFitType)
    ' Clears the report before filling the title lines; the two column names are looked up by the
    ' Y and X variable indexes of FitType2.
    ReportPrinter.ResetDocument(_report)
    ReportSettings.PageLayout.PageBreakFlag = -1
    _report.Ptt.Title = StringTable.GetString(1241988)
    _report.Ptt.Line1a = StringTable.GetString(352851)
    _report.Ptt.Line1b = ReportSettings.Columns(FitType2.YVar)
    _report.Ptt.Line2a = StringTable.GetString(352848)
    _report.Ptt.Line2b = ReportSettings.Columns(FitType2.XVar)
    _report.FirstSectionTitle = 1
  End Sub
  '***************************************************************************
  Private Sub PrepareFitData(ByRef FitType1 As FitModels.CFitType, ByRef FitType3 As FitModels.CFitType, ByRef Code2 As Integer)
    ' Builds FitType3 as a fit of spread. For each allowed row, Y on both the raw and the
    ' transformed scale is the absolute transformed residual of FitType1 times its ScaleFactor,
    ' set against FitType1's X values. Code2 returns 0 on success, or 49, 50 or 51 when the data
    ' cannot be fitted.
    Dim i As Integer
    Dim Value As Double
    Dim n As Integer
    Dim j As Integer
    Dim TPower As Double
    Code2 = 0
    ' XPwr holds XTran to the power j for j from 2 to MaxPower; when MaxPower is 1 or less, only a
    ' minimal placeholder array is allocated.
    If FitType3.FPT.MaxPower > 1 Then
      ReDim FitType3.XPwr(0 To FitType3.FPT.MaxPower, 0 To FitType3.FPT.NumObs)
    Else
      ReDim FitType3.XPwr(0 To 1, 0 To 0)
    End If
    ' These arrays are sized from FitType3's NumObs as it stands on entry, before NumObs is copied
    ' from FitType1 below, so FitType3's count on entry must be at least FitType1's.
    ReDim FitType3.ResidTran(0 To FitType3.FPT.NumObs)
    ReDim FitType3.PredVal(0 To FitType3.FPT.NumObs)
    ReDim FitType3.ResidRaw(0 To FitType3.FPT.NumObs)
    ReDim FitType3.XTran(0 To FitType3.FPT.NumObs)
    ReDim FitType3.YTran(0 To FitType3.FPT.NumObs)
    ReDim FitType3.XRaw(0 To FitType3.FPT.NumObs)
    ReDim FitType3.YRaw(0 To FitType3.FPT.NumObs)
    ' Each minimum starts at +1.7E+308 and each maximum at -1.7E+308, so the first valid row sets
    ' both.
    FitType3.FPT.YRawMin = 1.7E+308
    FitType3.FPT.YRawMax = -1.7E+308
    FitType3.FPT.XRawMin = 1.7E+308
    FitType3.FPT.XRawMax = -1.7E+308
    FitType3.FPT.YTranMin = 1.7E+308
    FitType3.FPT.YTranMax = -1.7E+308
    FitType3.FPT.XTranMin = 1.7E+308
    FitType3.FPT.XTranMax = -1.7E+308
    n = 0
    FitType3.FPT.NumObs = FitType1.FPT.NumObs
    For i = 1 To FitType3.FPT.NumObs
      If FilterEngine.IsRowAllowed(i) Then
        FitType3.XRaw(i) = FitType1.XRaw(i)
        FitType3.XTran(i) = FitType1.XTran(i)
        If FitType3.XTran(i) <> -1.7E+308 Then
          If FitType3.FPT.MaxPower > 1 Then
            TPower = FitType3.XTran(i)
            For j = 2 To FitType3.FPT.MaxPower
              ' For example, XTran 3 with MaxPower 3 gives XPwr(2, i) = 9 and XPwr(3, i) = 27.
              TPower = TPower * FitType3.XTran(i)
              FitType3.XPwr(j, i) = TPower
            Next j
          End If
        End If
        If FitType1.ResidTran(i) = -1.7E+308 Then
          FitType3.YRaw(i) = -1.7E+308
          FitType3.YTran(i) = -1.7E+308
        Else
          ' For example, a ResidTran of -0.4 with a ScaleFactor of 2.5 gives 1.0 for both YRaw and
          ' YTran.
          FitType3.YRaw(i) = System.Math.Abs(FitType1.ResidTran(i)) * FitType1.ScaleFactor
          FitType3.YTran(i) = System.Math.Abs(FitType1.ResidTran(i)) * FitType1.ScaleFactor
        End If
        If FitType3.YTran(i) <> -1.7E+308 Then
          If FitType3.XTran(i) <> -1.7E+308 Then
            ' n counts rows with both transformed values present, and only those rows update the
            ' eight ranges.
            n = n + 1
            If FitType3.YRaw(i) < FitType3.FPT.YRawMin Then FitType3.FPT.YRawMin = FitType3.YRaw(i)
            If FitType3.YRaw(i) > FitType3.FPT.YRawMax Then FitType3.FPT.YRawMax = FitType3.YRaw(i)
            If FitType3.XRaw(i) < FitType3.FPT.XRawMin Then FitType3.FPT.XRawMin = FitType3.XRaw(i)
            If FitType3.XRaw(i) > FitType3.FPT.XRawMax Then FitType3.FPT.XRawMax = FitType3.XRaw(i)
            If FitType3.YTran(i) < FitType3.FPT.YTranMin Then FitType3.FPT.YTranMin = FitType3.YTran(i)
            If FitType3.YTran(i) > FitType3.FPT.YTranMax Then FitType3.FPT.YTranMax = FitType3.YTran(i)
            If FitType3.XTran(i) < FitType3.FPT.XTranMin Then FitType3.FPT.XTranMin = FitType3.XTran(i)
            If FitType3.XTran(i) > FitType3.FPT.XTranMax Then FitType3.FPT.XTranMax = FitType3.XTran(i)
          End If
        End If
      Else
        ' Rows rejected by FilterEngine are marked missing in all four arrays, and their XPwr
        ' entries keep the zeros from ReDim.
        FitType3.YRaw(i) = -1.7E+308
        FitType3.YTran(i) = -1.7E+308
        FitType3.XRaw(i) = -1.7E+308
        FitType3.XTran(i) = -1.7E+308
      End If
    Next i

    ProgressReporter.DoEvents()

    ' The order of these tests matters. With no valid rows the sentinels stay apart (max
    ' -1.7E+308, min +1.7E+308), so the first two tests fail and 51 is reached. A single valid row
    ' makes XTranMax equal XTranMin and returns 49.
    If FitType3.FPT.XTranMax = FitType3.FPT.XTranMin Then
      Code2 = 49
      Exit Sub
    ElseIf FitType3.FPT.YTranMax = FitType3.FPT.YTranMin Then
      Code2 = 50
      Exit Sub
    ElseIf n = 0 Then
      Code2 = 51
      Exit Sub
    End If

  End Sub
  '***************************************************************************
  'Store the prediction in FitX
  Private Sub ComputeFittedValue(ByRef FitX As FitModels.CFitType)
    ' Reads the row from FitX.Row; a missing transformed X gives a missing prediction without
    ' evaluating the model.
    If FitX.XTran(FitX.Row) = -1.7E+308 Then
      FitX.YYHat = -1.7E+308
    Else
      ComputeModelPrediction(FitX)
    End If
  End Sub

  '***************************************************************************
  Private Sub ComputeResiduals(ByRef FitType1 As FitModels.CFitType)
    ' Works on row FitType1.Row only, filling YYHat, ResidVal, ResidTran, ResidRaw and, on
    ' request, PredVal for that row.
    Dim Check As Integer
    Check = 0 ' Flag for missing X
    If FitType1.XTran(FitType1.Row) = -1.7E+308 Then
      Check = 1
    End If
    ' A missing X also clears YRaw for the row, and the early exit leaves PredVal for the row
    ' untouched.
    If Check = 1 Then
      FitType1.YYHat = -1.7E+308
      FitType1.ResidVal = -1.7E+308
      FitType1.ResidTran(FitType1.Row) = -1.7E+308
      FitType1.ResidRaw(FitType1.Row) = -1.7E+308
      FitType1.YRaw(FitType1.Row) = -1.7E+308
      Exit Sub
    End If
    ComputeModelPrediction(FitType1)
    Dim Va As Double
    If FitType1.YTran(FitType1.Row) = -1.7E+308 Or FitType1.YYHat = -1.7E+308 Then
      FitType1.ResidVal = -1.7E+308
      FitType1.ResidRaw(FitType1.Row) = -1.7E+308
      FitType1.ResidTran(FitType1.Row) = -1.7E+308
      Va = -1.7E+308
    Else
      ' The transformed residual is observed minus fitted, the opposite sign to ResidRaw.
      FitType1.ResidVal = FitType1.YTran(FitType1.Row) - FitType1.YYHat
      FitType1.ResidTran(FitType1.Row) = FitType1.ResidVal
      Va = CurveFitRoutines.Untransform(FitType1.FPT.YTransNo, FitType1.YYHat)
      FitType1.ResidRaw(FitType1.Row) = -1.7E+308
      If Va <> -1.7E+308 Then
        FitType1.ResidRaw(FitType1.Row) = Va
        ' ResidRaw ends up as Untransform(YYHat) minus Untransform(YTran), i.e. fitted
        ' minus observed on that scale. If either transform returns the missing marker, the raw
        ' residual stays missing.
        Dim Vb As Double = CurveFitRoutines.Untransform(FitType1.FPT.YTransNo, FitType1.YTran(FitType1.Row))
        If Vb <> -1.7E+308 Then
          FitType1.ResidRaw(FitType1.Row) = FitType1.ResidRaw(FitType1.Row) - Vb
        Else
          FitType1.ResidRaw(FitType1.Row) = -1.7E+308
        End If
      End If
    End If
    ' Va is the fitted value untransformed back to the raw scale, or the marker when the fit or
    ' the observation is missing.
    If FitType1.StorePred = 1 Then FitType1.PredVal(FitType1.Row) = Va

  End Sub
  '***************************************************************************
  Private Sub ComputeModelPrediction(ByRef FitType2 As FitModels.CFitType)
    Dim Denom As Double
    Dim j As Integer
    Dim Checkmissing As Integer
    Dim Numer As Double
    Dim YYHatTemp As Double
    Dim Temp As Double
    ' Evaluates a ratio model. The numerator starts at Beta(1) and the denominator at 1; each
    ' parameter j adds Beta(j) times the value of term Model1(j-1), to the numerator when that
    ' term index is at most InnNumerLimit and to the denominator otherwise. For example, Beta(1) =
    ' 2 with a numerator term of 4 times 3 and a denominator term of 2 times 0.5 gives (2 + 12) /
    ' (1 + 1) = 7.
    Numer = FitType2.FPT.Beta(1)
    Denom = 1.0#
    Checkmissing = 0
    For j = 2 To FitType2.FPT.NumParms
      Dim k As Integer = j - 1
      Dim i As Integer = FitType2.FPT.Model1(k)
      Temp = GroupUpdater.InnF(FitType2.FPT.Inn(i), FitType2.XTran(FitType2.Row), FitType2.FPT.Add(i), FitType2.FPT.Mult(i))
      ' A missing term does not stop the loop, but the flag makes the whole prediction missing.
      If Temp = -1.7E+308 Then
        Checkmissing = 1
      Else
        'For Beta in Numerator
        If i <= FitType2.FPT.InnNumerLimit Then
          Numer = Numer + Temp * FitType2.FPT.Beta(j)
        Else
          'For Beta in Denominator
          Denom = Denom + Temp * FitType2.FPT.Beta(j)
        End If
      End If
    Next j
    'If either denominator equals zero or a X value is missing then predicted value is missing.
    If Checkmissing = 1 Then
      FitType2.YYHat = -1.7E+308
    ElseIf System.Math.Abs(Denom) > 0.0# Then
      FitType2.YYHat = Numer / Denom
    Else
      FitType2.YYHat = -1.7E+308
    End If
  End Sub
  '***************************************************************************
  Private Sub StoreDiagnostics(ByRef FitType2 As FitModels.CFitType)
    ' StoreCheck becomes 1 when any store option is requested and stays 0 otherwise.
    FitType2.StoreCheck = 0
    If FitType2.StoreResid > 0 Or FitType2.StoreYhat > 0 Or FitType2.StoreUCL > 0 Or FitType2.StoreLCL > 0 Then
      FitType2.StoreCheck = 1
      ' Row1 is a field used as the loop counter, so ComputePredictionLimits sees the current row
      ' through FitType2. The values written are whatever ResidSng and YYHat hold after that call.
      ' StoreUCL and StoreLCL only trigger the loop; no write for them appears in this method.
      For FitType2.Row1 = 1 To FitType2.FPT.NumObs
        ComputePredictionLimits(FitType2)
        If FitType2.StoreResid > 0 Then
          CellWriter.WriteNumber(FitType2.ResidSng, FitType2.Row1, FitType2.StoreResid)
        End If
        If FitType2.StoreYhat > 0 Then
          CellWriter.WriteNumber(FitType2.YYHat, FitType2.Row1, FitType2.StoreYhat)
        End If
      Next
    End If
  End Sub
#End Region

End Class
End Namespace
