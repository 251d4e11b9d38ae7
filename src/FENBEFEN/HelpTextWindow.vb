Namespace FENBEFEN
''' <summary>
''' The Help menu's windows that show a text: About, Citation and System Information.
''' </summary>
Partial Public MustInherit Class HelpTextWindow
End Class
End Namespace
