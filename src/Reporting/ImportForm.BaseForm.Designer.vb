Namespace Reporting
Partial Friend NotInheritable Class ImportForm
    Inherits System.Windows.Forms.Form

End Class
End Namespace
