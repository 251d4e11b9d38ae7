Namespace Reporting
''' <summary>
''' Codes of the runs tests. A class, so its ReportKind stays apart from FENBEFEN.Enums.ReportKind,
''' which files importing FENBEFEN.Enums name without a prefix.
''' </summary>
Partial Friend NotInheritable Class CountingHelpers

    ''' <summary>
    ''' Sections of a runs report, in the order they are written.
    ''' </summary>
    Public Enum ColumnIndex
        Title = 1
        Detail = 2
        Subtotal = 3
        Summary2 = 4
        Note = 5
        Footer = 6
    End Enum

    ''' <summary>
    ''' How much of a runs report is written.
    ''' </summary>
    Public Enum ReportKind
        Full = 0
        Body = 1
        Appendix = 2
    End Enum

End Class
End Namespace
