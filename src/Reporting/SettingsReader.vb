Namespace Reporting
''' <summary>
''' Reads a plot settings string field by field: the fields a Serialize joined with
''' ReportSettings.FieldDelimiter, in the order written. Taking past the last field throws, so a
''' shorter string sets the fields it holds and leaves the rest.
''' </summary>
Friend NotInheritable Class SettingsReader

    Private ReadOnly _fields As Queue(Of String)

    Sub New(ByVal settings As String)
        _fields = New Queue(Of String)(settings.Split({ReportSettings.FieldDelimiter}, StringSplitOptions.None))
    End Sub

    ''' <summary>The next field.</summary>
    Function Take() As String
        If _fields.Count = 0 Then Throw New InvalidOperationException()
        Return _fields.Dequeue()
    End Function

End Class
End Namespace
