Namespace Reporting
''' <summary>
''' Opens help through the system's default viewer. The viewer started last stands for the help
''' window: its handle is found while it runs, and a command sent to it opens that page anew.
''' </summary>
Module HelpApi

    Private _viewer As Process

    ''' <summary>
    ''' The window handle of the running help viewer; 0 when none runs.
    ''' </summary>
    Public Function FindWindow(ByVal title As String, ByVal windowClass As String) As Integer
        Try
            If _viewer Is Nothing OrElse _viewer.HasExited Then Return 0
            Return _viewer.MainWindowHandle.ToInt32()
        Catch ex As InvalidOperationException
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Opens the help page or file named by command in the default viewer.
    ''' </summary>
    Public Sub SendCommand(ByVal window As String, ByVal command As String)
        OpenInViewer(command)
    End Sub

    ''' <summary>
    ''' The viewer cannot be raised from here; the page opened by SendCommand comes to the front by
    ''' itself. Returns 0.
    ''' </summary>
    Public Function SetForegroundWindow(ByVal handle As Integer) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Starts the help program at path with command when it exists, else opens command itself in
    ''' the default viewer. Returns the process id, or 0 when nothing could be started.
    ''' </summary>
    Public Function LaunchProgram(ByVal path As String, ByVal command As String) As Integer
        Try
            If Not String.IsNullOrEmpty(path) AndAlso IO.File.Exists(path) Then
                _viewer = Process.Start(path, command)
            Else
                OpenInViewer(command)
            End If
            If _viewer Is Nothing Then Return 0
            Return _viewer.Id
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Sub OpenInViewer(ByVal target As String)
        If String.IsNullOrEmpty(target) Then Exit Sub
        Try
            _viewer = Process.Start(New ProcessStartInfo(target) With {.UseShellExecute = True})
        Catch ex As Exception
            _viewer = Nothing
        End Try
    End Sub

End Module
End Namespace
