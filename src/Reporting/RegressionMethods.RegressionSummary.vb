' Builds three text blocks that summarise a fitted straight-line regression held in a
' Regression.LinRegType record, writing them into slots 1 to 3 of a caller's string array. Each
' block opens with fixed resource text and then grows through repeated NumberFormatter.JoinText
' calls, each given the text so far, a resource label, a value and the same closing resource
' string. Values are read, not computed, so the record must already hold its fitted results and
' format settings.
Namespace Reporting
Partial Module RegressionMethods


    ''' <summary>
    ''' The caller must pass an array with an upper bound of at least 3. Slot 0 is left untouched,
    ''' and slots 1 to 3 are replaced outright rather than appended to. The record d is only read
    ''' here.
    ''' </summary>
    Public Sub BuildRegressionSummary(ByRef d As Regression.LinRegType, ByRef e() As String)

        ' The first block starts with six resource strings joined directly, before any labelled
        ' values are added.
        e(1) = ResourceStrings.GetText(1104666)
        e(1) = e(1) & ResourceStrings.GetText(1104783)
        e(1) = e(1) & ResourceStrings.GetText(1105041)
        e(1) = e(1) & ResourceStrings.GetText(1105158)
        e(1) = e(1) & ResourceStrings.GetText(1105366)
        e(1) = e(1) & ResourceStrings.GetText(1105606)
        ' The count N is passed through plain CStr, unlike the coefficient values below, which go
        ' through FormatValue.
        e(1) = NumberFormatter.JoinText(e(1), ResourceStrings.GetText(568381), CStr(d.N), ResourceStrings.GetText(428177))
        ' Collab is indexed by Yp here and by Xp on the next line, so both names come from the
        ' record.
        e(1) = NumberFormatter.JoinText(e(1), ResourceStrings.GetText(204399), d.Collab(d.Yp), ResourceStrings.GetText(428177))
        e(1) = NumberFormatter.JoinText(e(1), ResourceStrings.GetText(566250), d.Collab(d.Xp), ResourceStrings.GetText(428177))

        ' Standard errors and coefficients share the FmtB format, while Corr and R2 share FmtR2.
        e(1) = NumberFormatter.JoinText(e(1), ResourceStrings.GetText(1105693), NumberFormatter.FormatValue(d.SeBeta(0), d.FmtB), ResourceStrings.GetText(428177))
        e(1) = NumberFormatter.JoinText(e(1), ResourceStrings.GetText(1105704), NumberFormatter.FormatValue(d.SeBeta(1), d.FmtB), ResourceStrings.GetText(428177))
        e(1) = NumberFormatter.JoinText(e(1), ResourceStrings.GetText(1105715), NumberFormatter.FormatValue(d.Beta(0), d.FmtB), ResourceStrings.GetText(428177))
        e(1) = NumberFormatter.JoinText(e(1), ResourceStrings.GetText(885204), NumberFormatter.FormatValue(d.Beta(1), d.FmtB), ResourceStrings.GetText(428177))
        e(1) = NumberFormatter.JoinText(e(1), ResourceStrings.GetText(568409), NumberFormatter.FormatValue(d.Corr, d.FmtR2), ResourceStrings.GetText(428177))
        e(1) = NumberFormatter.JoinText(e(1), ResourceStrings.GetText(1105724), NumberFormatter.FormatValue(d.R2, d.FmtR2), ResourceStrings.GetText(428177))

        e(2) = ResourceStrings.GetText(1105733)
        e(2) = e(2) & ResourceStrings.GetText(1105881)
        e(2) = e(2) & ResourceStrings.GetText(1106059)
        ' The second block uses only element 1 of TValue and TProb, the second term of the fit.
        e(2) = NumberFormatter.JoinText(e(2), ResourceStrings.GetText(566243), NumberFormatter.FormatValue(d.TValue(1), d.FmtT), ResourceStrings.GetText(428177))
        e(2) = NumberFormatter.JoinText(e(2), ResourceStrings.GetText(568207), NumberFormatter.FormatValue(d.Alpha, d.FmtPr), ResourceStrings.GetText(428177))
        e(2) = NumberFormatter.JoinText(e(2), ResourceStrings.GetText(568395), NumberFormatter.FormatValue(d.TProb(1), d.FmtPr), ResourceStrings.GetText(428177))
        ' The test is strict, so a TProb(1) equal to Alpha, such as 0.05 against 0.05, takes the
        ' Else branch and gets the other pair of resource texts.
        If d.TProb(1) < d.Alpha Then
            e(2) = NumberFormatter.JoinText(e(2), ResourceStrings.GetText(566973), ResourceStrings.GetText(967627), ResourceStrings.GetText(428177))
            e(2) = NumberFormatter.JoinText(e(2), ResourceStrings.GetText(1106110), ResourceStrings.GetText(233989), ResourceStrings.GetText(428177))
        Else
            e(2) = NumberFormatter.JoinText(e(2), ResourceStrings.GetText(566973), ResourceStrings.GetText(988304), ResourceStrings.GetText(428177))
            e(2) = NumberFormatter.JoinText(e(2), ResourceStrings.GetText(1106110), ResourceStrings.GetText(233992), ResourceStrings.GetText(428177))
        End If

        e(3) = ResourceStrings.GetText(1106123)
        e(3) = e(3) & ResourceStrings.GetText(1106327)
        e(3) = e(3) & ResourceStrings.GetText(1106388)
        e(3) = e(3) & ResourceStrings.GetText(1106608)
        ' The third block lists each coefficient followed by its lower and upper BetaLCL and
        ' BetaUCL limits.
        e(3) = NumberFormatter.JoinText(e(3), ResourceStrings.GetText(1105715), NumberFormatter.FormatValue(d.Beta(0), d.FmtB), ResourceStrings.GetText(428177))
        e(3) = NumberFormatter.JoinText(e(3), ResourceStrings.GetText(1106669), NumberFormatter.FormatValue(d.BetaLCL(0), d.FmtB), ResourceStrings.GetText(428177))
        e(3) = NumberFormatter.JoinText(e(3), ResourceStrings.GetText(1106680), NumberFormatter.FormatValue(d.BetaUCL(0), d.FmtB), ResourceStrings.GetText(428177))
        e(3) = NumberFormatter.JoinText(e(3), ResourceStrings.GetText(885204), NumberFormatter.FormatValue(d.Beta(1), d.FmtB), ResourceStrings.GetText(428177))
        e(3) = NumberFormatter.JoinText(e(3), ResourceStrings.GetText(1106691), NumberFormatter.FormatValue(d.BetaLCL(1), d.FmtB), ResourceStrings.GetText(428177))
        e(3) = NumberFormatter.JoinText(e(3), ResourceStrings.GetText(1106702), NumberFormatter.FormatValue(d.BetaUCL(1), d.FmtB), ResourceStrings.GetText(428177))
        ' AlphaCL is passed as it stands, without FormatValue.
        e(3) = NumberFormatter.JoinText(e(3), ResourceStrings.GetText(1106713), d.AlphaCL, ResourceStrings.GetText(428177))


    End Sub

End Module
End Namespace
