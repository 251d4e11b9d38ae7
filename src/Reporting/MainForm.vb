Namespace Reporting
''' <summary>
''' The main data window as the startup form and My.Forms.MainForm name it; FENBEFEN.GridForm holds
''' all of it.
''' </summary>
Public Class MainForm
    Inherits FENBEFEN.GridForm

End Class
End Namespace
