Imports System.IO

Namespace Reporting
''' <summary>
''' File and path helpers: value files read and written item by item, temporary picture files,
''' and the parts of a path.
''' </summary>
Module FileHelper

    ''' <summary>
    ''' How a value file is opened. Read is another name for Input. The values are fixed.
    ''' </summary>
    Public Enum FileMode
        Input = 1
        Output = 2
        Read = Input
    End Enum

#Region "Value files"

    Public Sub ReadItem(ByVal reader As FileListReader, ByRef value As Integer)
        value = reader.ReadInteger()
    End Sub

    Public Sub ReadItem(ByVal reader As FileListReader, ByRef value As String)
        value = reader.ReadString()
    End Sub

    Public Sub ReadItem(ByVal reader As FileListReader, ByRef value As Object)
        value = reader.ReadString()
    End Sub

    Public Sub WriteItem(ByVal writer As FileListReader, ByVal value As Object)
        writer.Write(value)
    End Sub

#End Region

#Region "Files"

    Public Function FileExists(ByVal fileName As String) As Boolean
        Return Not String.IsNullOrEmpty(fileName) AndAlso File.Exists(fileName)
    End Function

    Public Function FolderExists(ByVal folder As String) As Boolean
        Return Not String.IsNullOrEmpty(folder) AndAlso Directory.Exists(folder)
    End Function

    ''' <summary>
    ''' Removes a file if it is there; a file that cannot be removed is left alone.
    ''' </summary>
    Public Sub DeleteFile(ByVal fileName As String)
        Try
            If FileExists(fileName) Then File.Delete(fileName)
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

    ''' <summary>
    ''' The size of a file in bytes; 0 when there is none.
    ''' </summary>
    Public Function GetLength(ByVal fileName As String) As Long
        If Not FileExists(fileName) Then Return 0
        Return New FileInfo(fileName).Length
    End Function

    Private _fileCount As Integer

    ''' <summary>
    ''' A new file name in the temporary folder: prefix, a number no existing file uses, then
    ''' extension.
    ''' </summary>
    Public Function BuildFileName(ByVal prefix As String, ByVal extension As String) As String
        Dim folder As String = ReportSettings.TempFolder
        Dim name As String
        Directory.CreateDirectory(folder)
        Do
            _fileCount += 1
            name = Path.Combine(folder, prefix & CStr(_fileCount) & extension)
        Loop While File.Exists(name)
        Return name
    End Function

#End Region

#Region "Paths"

    Public Sub SplitPath(ByVal fullName As String, ByRef folder As String, ByRef fileName As String)
        folder = If(Path.GetDirectoryName(fullName), "")
        fileName = Path.GetFileName(fullName)
    End Sub

    ''' <summary>
    ''' The folder of a file, ending in the separator, so a file name can follow it directly.
    ''' </summary>
    Public Function GetDirectory(ByVal fileName As String) As String
        Dim folder As String = Path.GetDirectoryName(fileName)
        If String.IsNullOrEmpty(folder) Then Return ""
        Return folder & Path.DirectorySeparatorChar
    End Function

    Public Function LoadDirPath(ByVal fileName As String) As String
        Return If(Path.GetDirectoryName(fileName), "")
    End Function

    ''' <summary>
    ''' The name a window shows for its document: the file name without its folder.
    ''' </summary>
    Public Function GetDisplayName(ByVal fileName As String, ByVal index As Integer) As String
        Return Path.GetFileName(fileName)
    End Function

    Public Sub GetShortName(ByVal fullName As String, ByRef shortName As String, ByRef longName As String)
        longName = Path.GetFileName(fullName)
        shortName = Path.GetFileNameWithoutExtension(fullName)
    End Sub

    ''' <summary>
    ''' The procedure id that a saved template's name ends with; 0 when it ends in no number.
    ''' </summary>
    Public Function TrueProcIdFromTempId(ByVal templateName As String) As Integer
        Dim digits As Integer = 0
        Do While digits < Len(templateName) AndAlso Char.IsDigit(templateName(Len(templateName) - 1 - digits))
            digits += 1
        Loop
        If digits = 0 Or digits > 9 Then Return 0
        Return CInt(Right(templateName, digits))
    End Function

    ''' <summary>
    ''' Keeps the title of the last linkage run in the settings.
    ''' </summary>
    Public Sub SaveTitle(ByVal title As String)
        DpiScaler.SaveSetting(DpiScaler.ConfigStore.Settings, "Linkage", "Title", title, True)
    End Sub

#End Region

End Module
End Namespace
