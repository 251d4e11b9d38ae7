' Builds up to three Bland-Altman scatter plots of paired measurements X1 and X2, one point per
' subject, per subject extreme or mean, or per replicate. In every point, X is the mean of the
' pair and Y is their difference. Each builder reads the shared _analysis, _subjects,
' _measurementItems and _variableLabels state and fills a SpInParmsType with labels and display
' options. It then fills a 1-based PlotArrayType array and hands both to
' AgreementCalculator.CreatePlot together with _panel. Each builder exits early when there is too
' little data for its plot.
Namespace Reporting
Partial Friend NotInheritable Class BlandAltmanAnalysis

    ''' <summary>
    ''' Returns the frequency-weighted squared deviation Freq*(Y-ybar)^2; for example, Freq 3, Y 5
    ''' and ybar 2 give 3*3*3 = 27, and a zero Freq gives 0.
    ''' </summary>
    Private Function WeightedSquaredDiff(ByVal Freq As Integer, ByVal Y As Double, ByVal ybar As Double) As Double



        Dim e As Double = Y - ybar
        Dim t As Double = Freq * e * e

        Return t
    End Function


    ''' <summary>
    ''' Plots one point per subject, using only the first replicate of each measurement.
    ''' </summary>
    Private Sub BuildRowPlot()
        'Plot 1: Bland Altman
        Dim cMax As Integer
        Dim c0 As Integer
        Dim c1 As Integer
        Dim t As Integer
        Dim TmpArr() As ScatterPlots.PlotArrayType
        Dim PlotParms As ScatterPlots.SpInParmsType


        Dim n As Integer = _analysis.NumSubjects
        ' With fewer than four subjects nothing is drawn and CreatePlot is never called.
        If n < 4 Then Exit Sub

        PlotParms.Agr = _analysis.Agr.Clone

        PlotParms.CurveFitFlag = 2
        PlotParms.Formtype = FENBEFEN.Enums._FormType.BAPlotFrm
        PlotParms.VariableLabels = _variableLabels

        ' Measurement item 60 supplies the chart subtype, display options and the value passed to
        ' CreatePlot, while item 61 supplies only EditInteractive.
        c0 = 60
        c1 = 61
        PlotParms.NumGroups = 1
        ReDim PlotParms.GroupName(PlotParms.NumGroups)
        PlotParms.GroupName(1) = StringTable.GetString(120110)
        PlotParms.EditInteractive = _measurementItems(c1).Values(0)
        PlotParms.Overlay = 0
        PlotParms.Labels.XVar = StringTable.GetString(180489)
        PlotParms.Labels.YVar = StringTable.GetString(913332) & _analysis.VarName1 & StringTable.GetString(1743) & _analysis.VarName2
        PlotParms.Labels.T = StringTable.GetString(62899)
        PlotParms.DataLabelVar = 0
        PlotParms.Labels.X = PlotParms.Labels.XVar
        PlotParms.Labels.Y = PlotParms.Labels.YVar
        PlotParms.Labels.T1 = ""
        PlotParms.OutMsg = PlotParms.Labels.T
        PlotParms.Labels.XVarDataType = DataTypes.DataKind.Number
        PlotParms.Labels.YVarDataType = DataTypes.DataKind.Number

        PlotParms.PlotSubType = _measurementItems(c0).chartsubtype
        PlotParms.ShowRadiusPct = _measurementItems(c0).ShowRadiusPct
        PlotParms.ShowAlpha = _measurementItems(c0).ShowAlpha
        PlotParms.ShowNoInt = _measurementItems(c0).ShowNoInt

        PlotParms.NumRows = n
        ' ReDim to n gives indices 0..n; slot 0 stays unused because the loop and the group names
        ' are 1-based.
        ReDim TmpArr(n)

        t = 0
        For cMax = 1 To n
            TmpArr(cMax).Text = _subjects(cMax).Row.ToString
            TmpArr(cMax).W = 1.0
            TmpArr(cMax).F = 1.0
            ' With X1(1)=10 and X2(1)=8 the point sits at X=9, Y=2.
            TmpArr(cMax).X = (_subjects(cMax).X1(1) + _subjects(cMax).X2(1)) / 2
            TmpArr(cMax).Y = _subjects(cMax).X1(1) - _subjects(cMax).X2(1)
            TmpArr(cMax).Group = 1
        Next


        If n > 0 Then
            PlotParms.NumRows = n

            ' NumPlots1 and WmfName1 are shared by all three builders.
            AgreementCalculator.CreatePlot(PlotParms, TmpArr, _analysis.NumPlots1, _analysis.WmfName1, _measurementItems(c0).Values(0), _panel)

        End If
    End Sub

    ''' <summary>
    ''' Plots five points per subject: four pairings of the extremes of X1 and X2, plus the point
    ''' built from the two subject means.
    ''' </summary>
    Private Sub BuildSubjectPlot()
        'Plot 2: Bland Altman
        Dim n As Integer
        Dim cMax As Integer
        Dim cMin As Integer
        Dim c0 As Integer
        Dim c1 As Integer
        Dim c10 As Double
        Dim c11 As Double
        Dim c12 As Double
        Dim c13 As Double
        Dim n1 As Integer
        Dim t As Integer
        Dim TmpArr() As ScatterPlots.PlotArrayType
        Dim PlotParms As ScatterPlots.SpInParmsType


        ' Five points per subject, so the check below 6 skips the plot when there is only one
        ' subject (5) or none.
        Dim n0 As Integer = _analysis.NumSubjects * 5
        If n0 < 6 Then Exit Sub

        PlotParms.Agr = _analysis.Agr.Clone

        PlotParms.CurveFitFlag = 2
        PlotParms.Formtype = FENBEFEN.Enums._FormType.BAPlotFrm
        PlotParms.VariableLabels = _variableLabels

        ' Here the roles are swapped compared with the row plot: item 68 sets EditInteractive, and
        ' item 67 supplies the options and the CreatePlot value.
        c0 = 68
        c1 = 67
        PlotParms.NumGroups = _analysis.NumSubjects
        ReDim PlotParms.GroupName(PlotParms.NumGroups)
        ' Group names are indexed by subject position and hold the row number, while the points
        ' below use SubjectNo as their group.
        For n = 1 To _analysis.NumSubjects
            PlotParms.GroupName(n) = _subjects(n).Row.ToString
        Next
        PlotParms.EditInteractive = _measurementItems(c0).Values(0)
        PlotParms.Overlay = 0
        PlotParms.Labels.XVar = StringTable.GetString(180489)
        PlotParms.Labels.YVar = StringTable.GetString(808044)
        PlotParms.Labels.T = StringTable.GetString(62899)
        PlotParms.Labels.G = StringTable.GetString(553675)
        PlotParms.DataLabelVar = 0
        PlotParms.Labels.X = PlotParms.Labels.XVar
        PlotParms.Labels.Y = PlotParms.Labels.YVar
        PlotParms.Labels.T1 = ""
        PlotParms.Labels.T2 = StringTable.GetString(913359) & _analysis.VarName1 & StringTable.GetString(913380) & _analysis.VarName2

        PlotParms.OutMsg = PlotParms.Labels.T
        PlotParms.Labels.XVarDataType = DataTypes.DataKind.Number
        PlotParms.Labels.YVarDataType = DataTypes.DataKind.Number

        PlotParms.PlotSubType = _measurementItems(c1).chartsubtype
        PlotParms.ShowRadiusPct = _measurementItems(c1).ShowRadiusPct
        PlotParms.ShowAlpha = _measurementItems(c1).ShowAlpha
        PlotParms.ShowNoInt = _measurementItems(c1).ShowNoInt

        PlotParms.NumRows = n0
        ' The array is sized for exactly five points per subject, matching the five writes in the
        ' loop.
        ReDim TmpArr(n0)

        t = 0

        For cMax = 1 To _analysis.NumSubjects
            ' The sentinels let the first value replace them; if a subject's count is zero they
            ' stay as they are and flow into that subject's points.
            c10 = 1.7E+308
            c11 = -1.7E+308
            c12 = 1.7E+308
            c13 = -1.7E+308
            With _subjects(cMax)
                ' The X1 extremes loop over .X.mi entries and the X2 extremes over .Y.mi entries.
                For cMin = 1 To .X.mi
                    If .X1(cMin) < c10 Then c10 = .X1(cMin)
                    If .X1(cMin) > c11 Then c11 = .X1(cMin)
                Next
                For n1 = 1 To .Y.mi
                    If .X2(n1) < c12 Then c12 = .X2(n1)
                    If .X2(n1) > c13 Then c13 = .X2(n1)
                Next
            End With

            ' t is advanced before each write, so points fill slots 1 through 5 per subject in
            ' order.
            t = t + 1

            TmpArr(t).Text = _subjects(cMax).SubjectNo.ToString
            TmpArr(t).W = 1.0
            TmpArr(t).F = 1.0
            ' For X1={4,6} and X2={3,5} (c10=4, c11=6, c12=3, c13=5) the four extreme points are
            ' (5.5,1), (4.5,3), (3.5,1) and (4.5,-1).
            TmpArr(t).X = (c11 + c13) / 2
            TmpArr(t).Y = c11 - c13
            TmpArr(t).Group = _subjects(cMax).SubjectNo
            t = t + 1

            TmpArr(t).Text = _subjects(cMax).SubjectNo.ToString
            TmpArr(t).W = 1.0
            TmpArr(t).F = 1.0
            TmpArr(t).X = (c11 + c12) / 2
            TmpArr(t).Y = c11 - c12
            TmpArr(t).Group = _subjects(cMax).SubjectNo
            t = t + 1

            TmpArr(t).Text = _subjects(cMax).SubjectNo.ToString
            TmpArr(t).W = 1.0
            TmpArr(t).F = 1.0
            TmpArr(t).X = (c10 + c12) / 2
            TmpArr(t).Y = c10 - c12
            TmpArr(t).Group = _subjects(cMax).SubjectNo
            t = t + 1

            TmpArr(t).Text = _subjects(cMax).SubjectNo.ToString
            TmpArr(t).W = 1.0
            TmpArr(t).F = 1.0
            TmpArr(t).X = (c10 + c13) / 2
            TmpArr(t).Y = c10 - c13
            TmpArr(t).Group = _subjects(cMax).SubjectNo

            t = t + 1
            TmpArr(t).Text = _subjects(cMax).SubjectNo.ToString
            TmpArr(t).W = 1.0
            TmpArr(t).F = 1.0
            ' The fifth point uses the stored means rather than the extremes.
            TmpArr(t).X = (_subjects(cMax).X.Mean + _subjects(cMax).Y.Mean) / 2
            TmpArr(t).Y = _subjects(cMax).X.Mean - _subjects(cMax).Y.Mean
            TmpArr(t).Group = _subjects(cMax).SubjectNo
        Next


        ' NumRows is reset to the count actually written before plotting.
        If t > 0 Then
            PlotParms.NumRows = t

            AgreementCalculator.CreatePlot(PlotParms, TmpArr, _analysis.NumPlots1, _analysis.WmfName1, _measurementItems(c1).Values(0), _panel)

        End If
    End Sub
    ''' <summary>
    ''' Plots one point per replicate pair, with each subject as its own group.
    ''' </summary>
    Private Sub BuildReplicatePlot()
        'Plot 3: Bland Altman
        Dim n As Integer
        Dim cMax As Integer
        Dim cMin As Integer
        Dim c0 As Integer
        Dim c1 As Integer
        Dim t As Integer
        Dim TmpArr() As ScatterPlots.PlotArrayType
        Dim PlotParms As ScatterPlots.SpInParmsType


        ' The data check uses the grand count of X, while the array below is sized from the grand
        ' count of D.
        Dim n0 As Integer = _analysis.X.GrandCount
        If n0 < 4 Then Exit Sub

        PlotParms.Agr = _analysis.Agr.Clone

        PlotParms.CurveFitFlag = 2
        PlotParms.Formtype = FENBEFEN.Enums._FormType.BAPlotFrm
        PlotParms.VariableLabels = _variableLabels

        c0 = 71
        c1 = 70
        PlotParms.NumGroups = _analysis.NumSubjects
        ReDim PlotParms.GroupName(PlotParms.NumGroups)
        ' Group names hold the subject label by position, which matches the Group = cMax set on
        ' each point.
        For n = 1 To _analysis.NumSubjects
            PlotParms.GroupName(n) = _subjects(n).Subject
        Next


        PlotParms.EditInteractive = _measurementItems(c0).Values(0)
        PlotParms.Overlay = 0
        PlotParms.Labels.XVar = StringTable.GetString(180489)
        PlotParms.Labels.YVar = StringTable.GetString(913332) & _analysis.VarName1 & StringTable.GetString(1743) & _analysis.VarName2
        PlotParms.Labels.T = StringTable.GetString(62899)
        PlotParms.Labels.G = StringTable.GetString(913405)
        PlotParms.DataLabelVar = 0
        PlotParms.Labels.X = PlotParms.Labels.XVar
        PlotParms.Labels.Y = PlotParms.Labels.YVar
        PlotParms.Labels.T1 = ""
        PlotParms.OutMsg = PlotParms.Labels.T
        PlotParms.Labels.XVarDataType = DataTypes.DataKind.Number
        PlotParms.Labels.YVarDataType = DataTypes.DataKind.Number

        PlotParms.PlotSubType = _measurementItems(c1).chartsubtype
        PlotParms.ShowRadiusPct = _measurementItems(c1).ShowRadiusPct
        PlotParms.ShowAlpha = _measurementItems(c1).ShowAlpha
        PlotParms.ShowNoInt = _measurementItems(c1).ShowNoInt

        ' The capacity assumes the per-subject D.mi counts sum to D.GrandCount; otherwise t would
        ' run past the array.
        PlotParms.NumRows = _analysis.D.GrandCount
        ReDim TmpArr(PlotParms.NumRows)

        t = 0
        For cMax = 1 To _analysis.NumSubjects

            ' Each replicate cMin pairs X1(cMin) with X2(cMin); for example, 7 and 5 give X=6,
            ' Y=2.
            For cMin = 1 To _subjects(cMax).D.mi
                t = t + 1
                With TmpArr(t)
                    .Text = _subjects(cMax).Subject
                    .W = 1.0
                    .F = 1.0
                    .X = (_subjects(cMax).X1(cMin) + _subjects(cMax).X2(cMin)) / 2
                    .Y = _subjects(cMax).X1(cMin) - _subjects(cMax).X2(cMin)
                    .Group = cMax
                End With
            Next
        Next

        If t > 0 Then
            ' Only the t filled rows are plotted, even if the array was sized larger.
            PlotParms.NumRows = t

            AgreementCalculator.CreatePlot(PlotParms, TmpArr, _analysis.NumPlots1, _analysis.WmfName1, _measurementItems(c1).Values(0), _panel)

        End If
    End Sub

End Class
End Namespace
