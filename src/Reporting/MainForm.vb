Namespace Reporting
''' <summary>
''' The main data window: the data sheet that the analyses read.
''' </summary>
Public Class MainForm
    Inherits Form

End Class
End Namespace
