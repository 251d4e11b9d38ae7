Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Edits the favorite procedures (ReportSettings.FavoriteIds: the count at index 0, the ids from
''' index 1), listed by their titles; OK keeps the list without the removed ones.
''' </summary>
Public Class FavoritesWindow

    Private _ids As New List(Of Integer)

    Friend Sub EditFavorites()
        ShowDialog()
    End Sub

    Private Sub FavoritesWindow_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        _ids.Clear()
        ListBox_Favorites.Items.Clear()
        For i As Integer = 1 To ReportSettings.FavoriteIds(0)
            _ids.Add(ReportSettings.FavoriteIds(i))
            ListBox_Favorites.Items.Add(ReportSettings.Procs(ReportSettings.FavoriteIds(i)).Title)
        Next
    End Sub

    Private Sub Button_Remove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Remove.Click
        Dim index As Integer = ListBox_Favorites.SelectedIndex
        If index < 0 Then Exit Sub
        _ids.RemoveAt(index)
        ListBox_Favorites.Items.RemoveAt(index)
    End Sub

    Private Sub Button_OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_OK.Click
        ReDim ReportSettings.FavoriteIds(_ids.Count)
        ReportSettings.FavoriteIds(0) = _ids.Count
        For i As Integer = 1 To _ids.Count
            ReportSettings.FavoriteIds(i) = _ids(i - 1)
        Next
        DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
