Namespace Reporting
''' <summary>
''' The per-point limits of the attribute charts (p, np, c and u), whose centre and sigma change
''' with each point's sample size.
''' </summary>
Module XbarLimitCalculator2

    ''' <summary>
    ''' Point point of segment segment: its centre line (kept in EwmaRbar, where the charts read it)
    ''' and its primary and secondary limits, center ± PrimaryMult and ± SecondaryMult times sigma.
    ''' The segment's lowest and highest primary limit widen pBarLow and pBarUp, and the plotted
    ''' statistic (SSTotal) with its limits widens lowest..highest.
    ''' </summary>
    Sub UpdateControlLimits(ByVal center As Double, ByVal sigma As Double, ByVal point As Integer, ByVal segment As Integer, ByRef parms As ChartTypes.QCXbarParmsType, ByRef xbars() As ChartTypes.Xbartype, ByRef lowest As Double, ByRef highest As Double)
        xbars(point).EwmaRbar = center
        xbars(point).XPriLimits.Lower = center - parms.PrimaryMult * sigma
        xbars(point).XPriLimits.Upper = center + parms.PrimaryMult * sigma
        xbars(point).XSecLimits.Lower = center - parms.SecondaryMult * sigma
        xbars(point).XSecLimits.Upper = center + parms.SecondaryMult * sigma
        MathHelper.WidenRange(xbars(point).XPriLimits.Lower, parms.pBarLow(segment), parms.pBarUp(segment))
        MathHelper.WidenRange(xbars(point).XPriLimits.Upper, parms.pBarLow(segment), parms.pBarUp(segment))
        MathHelper.WidenRange(xbars(point).SSTotal, lowest, highest)
        MathHelper.WidenRange(xbars(point).XPriLimits.Lower, lowest, highest)
        MathHelper.WidenRange(xbars(point).XPriLimits.Upper, lowest, highest)
    End Sub

End Module
End Namespace
