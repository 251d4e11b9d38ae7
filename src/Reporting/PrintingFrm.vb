Namespace Reporting
''' <summary>
''' A page of the report laid out for printing. ReportPrinter.ConfigurePrintingForm gives its text
''' control the paper and the margins of the printed page and works out the scale of its view
''' mode into WidthDivide and HeightDivide.
''' </summary>
Friend Class PrintingFrm

    Friend Viewmode As Integer
    Friend WidthDivide As Double
    Friend HeightDivide As Double

End Class
End Namespace
