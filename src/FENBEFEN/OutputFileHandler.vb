Imports Reporting

Namespace FENBEFEN
''' <summary>
''' The document file of a report window: opening, saving and exporting its text control, the
''' flag of unsaved changes and the recent files submenu. The file's extension picks the format:
''' .rtf rich text, .txt plain text, any other the text control's own format.
''' </summary>
Friend NotInheritable Class OutputFileHandler

    Private Const FileFilter As String = "*.rtf|*.rtf|*.txt|*.txt|*.*|*.*"

    Private ReadOnly _owner As OutputFrm
    Friend TextControl As TXTextControl.TextControl
    Friend DocumentFileName As String = ""
    Friend DocumentDirty As Boolean
    Friend RecentFilesMenuItem As ToolStripMenuItem

    Friend Sub New(ByVal owner As OutputFrm)
        _owner = owner
    End Sub

    ''' <summary>
    ''' Loads DocumentFileName, or a file the user picks when it is empty (nothing in the
    ''' background). True when a document was loaded.
    ''' </summary>
    Friend Function FileOpen(ByVal inBackground As Boolean) As Boolean
        If DocumentFileName = "" Then
            If inBackground Then Return False
            Using d As New OpenFileDialog
                d.Filter = FileFilter
                If d.ShowDialog(_owner) <> DialogResult.OK Then Return False
                DocumentFileName = d.FileName
            End Using
        End If
        If Not System.IO.File.Exists(DocumentFileName) Then
            DocumentFileName = ""
            Return False
        End If
        TextControl.Load(DocumentFileName, StreamTypeOf(DocumentFileName))
        DocumentDirty = False
        Return True
    End Function

    ''' <summary>
    ''' Saves to DocumentFileName; a document without a name, or saveAs True, asks for one first.
    ''' </summary>
    Friend Function FileSave(ByVal saveAs As Boolean) As DialogResult
        If saveAs Or DocumentFileName = "" Then Return FileSaveAs()
        TextControl.Save(DocumentFileName, StreamTypeOf(DocumentFileName))
        DocumentDirty = False
        Return DialogResult.OK
    End Function

    Friend Function FileSaveAs() As DialogResult
        Dim fileName As String = AskFileName()
        If fileName = "" Then Return DialogResult.Cancel
        DocumentFileName = fileName
        Return FileSave(False)
    End Function

    ''' <summary>
    ''' Writes a copy of the document to a file the user picks; the document keeps its name.
    ''' </summary>
    Friend Sub Export()
        Dim fileName As String = AskFileName()
        If fileName <> "" Then TextControl.Save(fileName, StreamTypeOf(fileName))
    End Sub

    ''' <summary>
    ''' Lists the files last opened, saved and saved as in the recent files submenu; an item opens
    ''' its file in the window.
    ''' </summary>
    Friend Sub InitRecentFiles()
        RecentFilesMenuItem.DropDownItems.Clear()
        With ReportSettings.DocumentInfo
            For Each fileName As String In New String() {.LastOpenedFile, .LastSavedFile, .LastSavedAsFile}
                If fileName <> "" AndAlso Not RecentFilesMenuItem.DropDownItems.ContainsKey(fileName) Then
                    RecentFilesMenuItem.DropDownItems.Add(fileName, Nothing, AddressOf OnRecentFileClick).Name = fileName
                End If
            Next
        End With
    End Sub

    Private Sub OnRecentFileClick(ByVal sender As Object, ByVal e As EventArgs)
        _owner.FileOpen(CType(sender, ToolStripItem).Name, False)
    End Sub

    Private Function AskFileName() As String
        Using d As New SaveFileDialog
            d.Filter = FileFilter
            d.FileName = DocumentFileName
            If d.ShowDialog(_owner) = DialogResult.OK Then Return d.FileName
        End Using
        Return ""
    End Function

    Private Shared Function StreamTypeOf(ByVal fileName As String) As TXTextControl.StreamType
        Select Case LCase(System.IO.Path.GetExtension(fileName))
            Case ".rtf"
                Return TXTextControl.StreamType.RichTextFormat
            Case ".txt"
                Return TXTextControl.StreamType.PlainText
            Case Else
                Return TXTextControl.StreamType.InternalFormat
        End Select
    End Function

End Class
End Namespace
