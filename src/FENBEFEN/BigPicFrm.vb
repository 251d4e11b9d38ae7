Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Shows a picture of the report enlarged. The report window sets the picture, its slot in
''' ReportSettings.ImageClosed (LogoPictureBox.Tag) and the file the picture was saved to
''' (CopyFName), which the button copies elsewhere. Closing the window frees the slot.
''' </summary>
Public Class BigPicFrm

    Friend CopyFName As String

    ''' <summary>
    ''' Sizes the window to the picture, within the screen's working area.
    ''' </summary>
    Friend Sub HeightandWidth()
        Dim picture As Image = LogoPictureBox.BackgroundImage
        If picture Is Nothing Then Exit Sub
        Dim area As Rectangle = Screen.FromControl(Me).WorkingArea
        ClientSize = New Size(Math.Min(picture.Width, area.Width), Math.Min(picture.Height + Button_Save.Height, area.Height))
    End Sub

    Private Sub Button_Save_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Save.Click
        Using d As New SaveFileDialog
            d.FileName = System.IO.Path.GetFileName(CopyFName)
            If d.ShowDialog(Me) = DialogResult.OK Then System.IO.File.Copy(CopyFName, d.FileName, True)
        End Using
    End Sub

    Private Sub BigPicFrm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        If LogoPictureBox.Tag IsNot Nothing Then ReportSettings.ImageClosed(CInt(LogoPictureBox.Tag)) = False
    End Sub

End Class
End Namespace
