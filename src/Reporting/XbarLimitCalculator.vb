Namespace Reporting
''' <summary>
''' Starts a control chart's parameter record afresh before the panel's settings are read into it:
''' every value back to zero and every array empty (the builders size the arrays themselves).
''' </summary>
Module XbarLimitCalculator

    Sub ResetParameters(ByRef parameters As ChartTypes.QCXbarParmsType)
        parameters = New ChartTypes.QCXbarParmsType()
    End Sub

    Sub ResetParams(ByRef parameters As ChartTypes.QcParmsType)
        parameters = New ChartTypes.QcParmsType()
    End Sub

    Sub InitializeParams(ByRef parameters As ChartTypes.QCXbarParmsType)
        ResetParameters(parameters)
    End Sub

    Sub ResetParams(ByRef parameters As ChartTypes.QCXbarParmsType)
        ResetParameters(parameters)
    End Sub

    Sub InitParameters(ByRef parameters As ChartTypes.QCXbarParmsType)
        ResetParameters(parameters)
    End Sub

    Sub Initialize(ByRef parameters As ChartTypes.QCXbarParmsType)
        ResetParameters(parameters)
    End Sub

    Sub ClearParms(ByRef parameters As ChartTypes.QCXbarParmsType)
        ResetParameters(parameters)
    End Sub

    Sub InitializeParameters(ByRef parameters As ChartTypes.QCXbarParmsType)
        ResetParameters(parameters)
    End Sub

End Module
End Namespace
