Namespace Reporting
Partial Friend NotInheritable Class BlandAltmanAnalysis

    ''' <summary>Which estimate of the mean difference the agreement reports (MeanDiffType).</summary>
    Private Enum eBAEvalStatType
        e_BC = 0
        e_BCa = 1
    End Enum

    ''' <summary>Which limits of the limits of agreement the report uses (LoaCiType): 0 the D.B bounds, 1 the limits' own.</summary>
    Private Enum eLoaCIType
        e_Smeeth = 0
        e_BCa = 1
    End Enum

    ''' <summary>The rulers the picture sections use.</summary>
    Private Sub InitializeColumnRulers()
        ReportPrinter.SetStandardRulers(_rulers, 2)
    End Sub

    ''' <summary>Starts a section: the page width in columns, then the title block.</summary>
    Private Sub ApplyTitleLayout(ByVal width As Integer)
        ReportSettings.PageLayout.OutputWidth = width
        _heMode.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(_heMode)
    End Sub

End Class
End Namespace
