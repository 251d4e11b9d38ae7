Namespace Reporting
''' <summary>
''' The default model of orders 0 to 4 under the names the analyses call it by; each builds
''' InModel through ModelUtilities.BuildInModelString. The Durbin-Watson probabilities of the
''' multiple regressions.
''' </summary>
Module ModelInitializer

    Sub BuildDefaultModel(ByRef model As CategoryModels.MdlModelType)
        ModelUtilities.BuildInModelString(model)
    End Sub

    Sub InitializeModel(ByRef model As CategoryModels.MdlModelType)
        BuildDefaultModel(model)
    End Sub

    Sub BuildFullModel(ByRef model As CategoryModels.MdlModelType)
        BuildDefaultModel(model)
    End Sub

    Sub SetModelTerms(ByRef model As CategoryModels.MdlModelType)
        BuildDefaultModel(model)
    End Sub

    ''' <summary>The default model; the stored model choice the panel passes does not change it.</summary>
    Sub BuildModelWithOrder(ByVal savedChoice As Integer, ByRef model As CategoryModels.MdlModelType)
        BuildDefaultModel(model)
    End Sub

    Sub BuildModelFromOption(ByRef model As CategoryModels.MdlModelType, ByVal optionValue As Integer)
        BuildDefaultModel(model)
    End Sub


    ''' <summary>
    ''' The probabilities of the regression's Durbin-Watson statistic (DW.DW for kind 0, the
    ''' statistic of the quasi-differenced Cochrane-Orcutt fit CO.DW.DW for kind 1) under
    ''' independent normal errors, from the design rows of the used rows (differenced at CO.Rho for
    ''' kind 1, from the second row); see ChartDrawer.CalcDurbinWatson.
    ''' </summary>
    Sub ComputeDurbinWatson(ByVal kind As Integer, ByRef model As BootSettings.MRType)
        Dim first As Integer = If(kind = 0, 1, 2)
        Dim rows As New List(Of Double())
        Dim obs As PoissonModels.MLObsType = Nothing, prevObs As PoissonModels.MLObsType = Nothing
        For r As Integer = first To model.NumRows.Used
            RegressionEngine2.BuildObservation(model.A.Row(r), model, obs)
            If kind <> 0 Then RegressionEngine2.BuildObservation(model.A.Row(r - 1), model, prevObs)
            Dim x(model.NAX) As Double
            Dim complete As Boolean = True
            For k As Integer = 1 To model.NAX
                Dim j As Integer = model.i(k)
                If obs.Xd(j) = -1.7E+308 OrElse (kind <> 0 AndAlso prevObs.Xd(j) = -1.7E+308) Then complete = False : Exit For
                x(k) = If(kind = 0, obs.Xd(j), obs.Xd(j) - model.CO.Rho * prevObs.Xd(j))
            Next
            If complete Then rows.Add(x)
        Next
        Dim n As Integer = rows.Count
        Dim packed(model.NAX * n) As Double
        For k As Integer = 1 To model.NAX
            For r As Integer = 1 To n
                packed((k - 1) * n + r) = rows(r - 1)(k)
            Next
        Next
        Dim result As Regression.DurbinWatsonType
        result.DW = If(kind = 0, model.DW.DW, model.CO.DW.DW)
        ChartDrawer.CalcDurbinWatson(n, model.NAX, model.Mdl.NoInt, packed, Nothing, result)
        If kind = 0 Then
            model.DW.PosProb = result.PosProb
            model.DW.NegProb = result.NegProb
        Else
            model.CO.DW.PosProb = result.PosProb
            model.CO.DW.NegProb = result.NegProb
        End If
    End Sub


    Sub CalcDurbinWatson(ByVal kind As Integer, ByRef model As BootSettings.MRType)
        ComputeDurbinWatson(kind, model)
    End Sub

End Module
End Namespace
