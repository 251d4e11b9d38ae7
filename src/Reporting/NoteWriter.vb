Namespace Reporting
''' <summary>
''' The notes box of a procedure window: the status line a run keeps up to date, and the notes
''' added when a run ends.
''' </summary>
Module NoteWriter

    ''' <summary>
    ''' The language a window's texts are shown in. The values are fixed.
    ''' </summary>
    Public Enum LanguageKind
        Current = 0
    End Enum

    ''' <summary>
    ''' Shows text in the notes box as its current status, in place of what it showed. A caller
    ''' that wants to keep the earlier notes reads Text first and passes it back in front (as the
    ''' odds-ratio search does for each node).
    ''' </summary>
    Public Sub AppendText(ByVal notes As RichTextBox, ByVal text As String)
        If notes Is Nothing Then Exit Sub
        notes.Text = text
        notes.SelectionStart = notes.TextLength
        notes.ScrollToCaret()
        notes.Refresh()
    End Sub

    ''' <summary>
    ''' Shows text as the status only on every interval-th count (such as every 500th row).
    ''' </summary>
    Public Sub AppendText(ByVal interval As Integer, ByVal count As Integer, ByVal notes As RichTextBox, ByVal text As String)
        If interval > 0 AndAlso count Mod interval = 0 Then AppendText(notes, text)
    End Sub

    ''' <summary>
    ''' Adds text on a new line below what the notes box shows.
    ''' </summary>
    Public Sub AppendNote(ByVal notes As RichTextBox, ByVal text As String)
        If notes Is Nothing Then Exit Sub
        If notes.TextLength > 0 Then notes.AppendText(vbCrLf)
        notes.AppendText(text)
        notes.SelectionStart = notes.TextLength
        notes.ScrollToCaret()
        notes.Refresh()
    End Sub

    ''' <summary>
    ''' Fills a box with a message given as rich text (starting "{\rtf") or as plain text.
    ''' </summary>
    Public Sub SetRichText(ByVal box As RichTextBox, ByVal text As String)
        If text IsNot Nothing AndAlso text.StartsWith("{\rtf") Then
            box.Rtf = text
        Else
            box.Text = text
        End If
    End Sub

    ''' <summary>
    ''' Lays the window out for the reading direction of the current language.
    ''' </summary>
    Public Sub ChangeLanguage(ByVal frm As Form, ByVal language As LanguageKind)
        Dim rightToLeft As Boolean = Globalization.CultureInfo.CurrentUICulture.TextInfo.IsRightToLeft
        frm.RightToLeft = If(rightToLeft, Windows.Forms.RightToLeft.Yes, Windows.Forms.RightToLeft.No)
    End Sub

    ''' <summary>
    ''' Gives every label and button of the window whose caption is cut off a tooltip with the
    ''' whole caption, while tooltips are on.
    ''' </summary>
    Public Sub ToolTipsOnForm(ByVal frm As Form)
        If Not ToolTipHelper.Active Then Exit Sub
        Dim tips As New ToolTip()
        AddCaptionTips(tips, frm)
    End Sub

    Private Sub AddCaptionTips(ByVal tips As ToolTip, ByVal parent As Control)
        For Each c As Control In parent.Controls
            If (TypeOf c Is Label Or TypeOf c Is ButtonBase) AndAlso c.Text <> "" AndAlso TextRenderer.MeasureText(c.Text, c.Font).Width > c.Width Then
                tips.SetToolTip(c, c.Text)
            End If
            AddCaptionTips(tips, c)
        Next
    End Sub

End Module
End Namespace
