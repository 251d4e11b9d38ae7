Namespace FENBEFEN
Partial Public NotInheritable Class PassForm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (_components Is Nothing) Then
                    _components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Public WithEvents RecentList As New System.Windows.Forms.ContextMenuStrip
    Public WithEvents FavoritesList As New System.Windows.Forms.ContextMenuStrip
    Public WithEvents CurrentsList As New System.Windows.Forms.ContextMenuStrip


    Friend _isInitialized As Boolean = True
    Friend _isClosing As Boolean = False

    Private _lastPath As String = Reporting.StringTable.GetString(347431)

End Class
End Namespace
