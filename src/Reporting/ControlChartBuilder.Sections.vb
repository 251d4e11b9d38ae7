Namespace Reporting
Partial Friend NotInheritable Class ControlChartBuilder

    ''' <summary>The row choices (CalcRows.Method) the trend line's end rows follow.</summary>
    Private Enum NowMethod
        allrows = 0
        rowrange = 1
        markedrows = 2
        lastsetofn = 3
        FirstNrows = 4
        LastNRows = 5
    End Enum

    ''' <summary>The out-of-control points of subgroup CurrentSubgroup (ControlChartRules.WriteExceptionRows).</summary>
    Private Sub WriteExceptionRows()
        ControlChartRules.WriteExceptionRows(CurrentSubgroup, Parameters, XbarTypes, _headerNames, _releaseIndices(CurrentSubgroup), _supportIndices(CurrentSubgroup), Alignment, Captions, Rulers, SectionCount, Sections, Document, _panel)
    End Sub

End Class
End Namespace
