Namespace FENBEFEN
''' <summary>
''' The window of the dendrograms of the rows and columns of a grid (graph item 75).
''' </summary>
Public NotInheritable Class DblDendroFrm
    Inherits ChartDialog

    Friend DendroSetup As PlotSetupType

    ''' <summary>
    ''' The panel's row and column choices.
    ''' </summary>
    Friend RowOption As Integer
    Friend ColumnOption As Integer

    Protected Overrides Function LoadSetup() As String
        Return DendroSetup.InString
    End Function

    Protected Overrides Sub SaveSetup(ByVal inString As String)
        DendroSetup.InString = inString
    End Sub

End Class
End Namespace
