Namespace Reporting
''' <summary>
''' The default model of orders 0 to 4 under the names the analyses call it by; each builds
''' InModel through ModelUtilities.BuildInModelString.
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

    Sub ReverseInModel(ByRef model As CategoryModels.MdlModelType)
        BuildDefaultModel(model)
    End Sub

    Sub GetCoeff(ByRef model As CategoryModels.MdlModelType)
        BuildDefaultModel(model)
    End Sub

    Sub SetModelTerms(ByRef model As CategoryModels.MdlModelType)
        BuildDefaultModel(model)
    End Sub

    Sub EstimateMaxOrder(ByRef model As CategoryModels.MdlModelType)
        BuildDefaultModel(model)
    End Sub

    ''' <summary>The default model; the stored model choice the panel passes does not change it.</summary>
    Sub BuildModelWithOrder(ByVal savedChoice As Integer, ByRef model As CategoryModels.MdlModelType)
        BuildDefaultModel(model)
    End Sub

    Sub BuildModelFromOption(ByRef model As CategoryModels.MdlModelType, ByVal optionValue As Integer)
        BuildDefaultModel(model)
    End Sub

End Module
End Namespace
