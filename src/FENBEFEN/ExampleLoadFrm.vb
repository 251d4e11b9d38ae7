Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Picks a saved settings file of one procedure for its panel to load: the procedure's recent
''' files are listed under ButtonMetrics' labels, and any other file can be browsed for.
''' </summary>
Public Class ExampleLoadFrm

    Private ReadOnly _procId As Integer
    Private _fileCount As Integer
    Private _fileNames() As String

    ''' <summary>
    ''' The chosen file, and its label, which the panel writes to its notes.
    ''' </summary>
    Friend RecallFileFullName As String = ""
    Friend RichTextBox_Notes_description As String = ""

    Friend Sub New(ByVal procId As Integer)
        InitializeComponent()
        _procId = procId
    End Sub

    Private Sub ExampleLoadFrm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ButtonMetrics.CollectPageNames(_fileCount, _fileNames, _procId)
        For i As Integer = 1 To _fileCount
            ListBox_Files.Items.Add(ButtonMetrics.ExtractDate(_fileNames(i), _procId))
        Next
    End Sub

    Private Sub Button_OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_OK.Click, ListBox_Files.DoubleClick
        If ListBox_Files.SelectedIndex >= 0 Then
            Choose(_fileNames(ListBox_Files.SelectedIndex + 1), CStr(ListBox_Files.SelectedItem))
        End If
    End Sub

    Private Sub Button_Browse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Browse.Click
        Using d As New OpenFileDialog
            d.InitialDirectory = ReportSettings.SavedDataLoadDir
            If d.ShowDialog(Me) = DialogResult.OK Then
                Choose(d.FileName, System.IO.Path.GetFileNameWithoutExtension(d.FileName))
            End If
        End Using
    End Sub

    Private Sub Choose(ByVal fileName As String, ByVal label As String)
        RecallFileFullName = fileName
        RichTextBox_Notes_description = label
        DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
