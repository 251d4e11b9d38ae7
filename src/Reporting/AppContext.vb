Namespace Reporting
''' <summary>
''' The program's context. Inside Namespace Reporting and in files that import Reporting this module
''' is found before System.AppContext.
''' </summary>
Module AppContext

    ''' <summary>The registry of the program's windows.</summary>
    ReadOnly Property ActiveDocument As DocumentWindows = New DocumentWindows()

End Module
End Namespace
