' Declares DataRoot, a sealed class with no members or behaviour.
Namespace FENBEFEN
Public NotInheritable Class DataRoot

End Class
End Namespace
