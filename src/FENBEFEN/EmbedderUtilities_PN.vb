Namespace FENBEFEN
''' <summary>
''' Each report window holds one; no line of the program calls a member of it.
''' </summary>
Friend NotInheritable Class EmbedderUtilities_PN
End Class
End Namespace
