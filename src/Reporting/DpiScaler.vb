Imports System.IO

Namespace Reporting
''' <summary>
''' Screen scaling of the windows (designed at 96 dots per inch), window placement, image
''' opacity, and the user's saved settings. Settings go to one INI-style file per store in the
''' user's application-data folder, so they work wherever the program runs.
''' </summary>
Module DpiScaler

    ''' <summary>
    ''' Where a setting is kept. Each store is its own file; the values are fixed.
    ''' </summary>
    Public Enum ConfigStore
        Settings = 0
        Registry = 1
        CurrentUser = 2
        WriteText = 3
        REGKEY11 = 4
        XmlFile = 5
        UserSettings = 6
        MySettings = 7
        Options = 8
    End Enum

    ''' <summary>
    ''' The layout of an output window: the full report window, the wide editor, or a compact
    ''' extra window.
    ''' </summary>
    Public Enum MenuState
        Standard = 0
        Compact = 1
        Wide = 2
    End Enum

#Region "Scaling"

    Private _factorX As Single
    Private _factorY As Single

    Private Sub ReadFactors()
        If _factorX <> 0 Then Exit Sub
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            _factorX = g.DpiX / 96.0F
            _factorY = g.DpiY / 96.0F
        End Using
    End Sub

    Private Function FactorX() As Single
        ReadFactors()
        Return _factorX
    End Function

    Private Function FactorY() As Single
        ReadFactors()
        Return _factorY
    End Function

    ''' <summary>
    ''' A horizontal size in 96-dpi pixels as screen pixels.
    ''' </summary>
    Public Function ScaleX(ByVal pixels As Integer) As Integer
        Return CInt(pixels * FactorX())
    End Function

    ''' <summary>
    ''' A vertical size in 96-dpi pixels as screen pixels.
    ''' </summary>
    Public Function ScaleY(ByVal pixels As Integer) As Integer
        Return CInt(pixels * FactorY())
    End Function

    Public Function pScaleX(ByVal pixels As Integer) As Integer
        Return ScaleX(pixels)
    End Function

    Public Function pScaleY(ByVal pixels As Integer) As Integer
        Return ScaleY(pixels)
    End Function

    Public Function ScaleValue(ByVal pixels As Integer) As Integer
        Return ScaleX(pixels)
    End Function

    Public Function ScaleWidthByDpi(ByVal pixels As Integer) As Integer
        Return ScaleX(pixels)
    End Function

    Public Function ScaleCoordinate(ByVal pixels As Integer) As Integer
        Return ScaleY(pixels)
    End Function

    Public Function pix_frm(ByVal pixels As Integer) As Integer
        Return ScaleX(pixels)
    End Function

    ''' <summary>
    ''' Scales a form laid out at 96 dpi to the screen; fonts too when scaleFonts is set.
    ''' </summary>
    Public Sub SetScaling(ByVal frm As Form, ByVal scaleFonts As Boolean)
        If FactorX() = 1.0F And FactorY() = 1.0F Then Exit Sub
        If frm.AutoScaleMode <> AutoScaleMode.None Then Exit Sub
        frm.Scale(New SizeF(FactorX(), FactorY()))
        If scaleFonts Then frm.Font = New Font(frm.Font.FontFamily, frm.Font.Size * FactorY(), frm.Font.Style)
    End Sub

    Public Sub ScaleForm(ByVal frm As Form, ByVal scaleFonts As Boolean)
        SetScaling(frm, scaleFonts)
    End Sub

    ''' <summary>
    ''' Scales the form and widens each combo box's drop-down to its longest entry.
    ''' </summary>
    Public Sub FormComboAutoFill(ByVal frm As Form, ByVal scaleFonts As Boolean)
        SetScaling(frm, scaleFonts)
        WidenDropDowns(frm)
    End Sub

    Private Sub WidenDropDowns(ByVal parent As Control)
        For Each c As Control In parent.Controls
            If TypeOf c Is ComboBox Then
                Dim box As ComboBox = CType(c, ComboBox)
                Dim widest As Integer = box.Width
                For Each item As Object In box.Items
                    widest = Math.Max(widest, TextRenderer.MeasureText(box.GetItemText(item), box.Font).Width + SystemInformation.VerticalScrollBarWidth)
                Next
                box.DropDownWidth = widest
            End If
            WidenDropDowns(c)
        Next
    End Sub

    ''' <summary>
    ''' Centres the form on the screen it is on.
    ''' </summary>
    Public Sub CentreForm(ByVal frm As Form, ByVal scaleFonts As Boolean)
        SetScaling(frm, scaleFonts)
        Dim area As Rectangle = Screen.FromControl(frm).WorkingArea
        frm.StartPosition = FormStartPosition.Manual
        frm.Location = New Point(area.Left + (area.Width - frm.Width) \ 2, area.Top + (area.Height - frm.Height) \ 2)
    End Sub

#End Region

#Region "Panels"

    ''' <summary>
    ''' Shrinks the font of each visible control on the panel whose text does not fit its width
    ''' (down to 6 points), so a narrow toolbar still shows whole captions.
    ''' </summary>
    Public Sub PANELFitTextInTextBox(ByVal panel As Control)
        For Each c As Control In panel.Controls
            If c.Visible AndAlso c.Text <> "" AndAlso c.Width > 0 Then
                Dim f As Font = c.Font
                Do While f.Size > 6.0F AndAlso TextRenderer.MeasureText(c.Text, f).Width > c.Width
                    f = New Font(f.FontFamily, f.Size - 0.5F, f.Style)
                Loop
                If f IsNot c.Font Then c.Font = f
            End If
        Next
    End Sub

    Public Sub ScalePanel(ByVal panel As Control)
        PANELFitTextInTextBox(panel)
    End Sub

    Public Sub ResizeFontPanel(ByVal panel As Control)
        PANELFitTextInTextBox(panel)
    End Sub

    Public Sub ScaleControls(ByVal panel As Control)
        PANELFitTextInTextBox(panel)
    End Sub

    ''' <summary>
    ''' Centres the captions of the panel's labels.
    ''' </summary>
    Public Sub CenterPanelText(ByVal panel As Control)
        For Each c As Control In panel.Controls
            If TypeOf c Is Label Then CType(c, Label).TextAlign = ContentAlignment.MiddleCenter
        Next
    End Sub

    ''' <summary>
    ''' Shows each control's accessible description as its tooltip.
    ''' </summary>
    Public Sub ShowHelpTips(ByVal frm As Form)
        AttachDescriptions(New ToolTip(), frm)
    End Sub

    Private Sub AttachDescriptions(ByVal tips As ToolTip, ByVal parent As Control)
        For Each c As Control In parent.Controls
            If Not String.IsNullOrEmpty(c.AccessibleDescription) Then tips.SetToolTip(c, c.AccessibleDescription)
            AttachDescriptions(tips, c)
        Next
    End Sub

#End Region

#Region "Window positions"

    ''' <summary>
    ''' Gives the form its saved bounds, or else width by height (96-dpi pixels, no larger than
    ''' the screen) centred; minWidth by minHeight is the smallest size it may take. key names
    ''' the saved entry (the form's name when empty).
    ''' </summary>
    Public Sub SetLocation(ByVal frm As Form, ByVal width As Integer, ByVal height As Integer, ByVal minWidth As Integer, ByVal minHeight As Integer, ByVal key As String)
        Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
        Dim section As String = If(key = "", frm.Name, key)
        Dim saved As String = GetSetting(ConfigStore.Settings, section, "Bounds", "", 500)
        Dim parts() As String = saved.Split(","c)
        Dim b As Rectangle
        frm.StartPosition = FormStartPosition.Manual
        frm.MinimumSize = New Size(Math.Min(ScaleX(minWidth), area.Width), Math.Min(ScaleY(minHeight), area.Height))
        If parts.Length = 4 AndAlso parts.All(Function(p) IsNumeric(p)) Then
            b = New Rectangle(CInt(parts(0)), CInt(parts(1)), CInt(parts(2)), CInt(parts(3)))
        Else
            b = New Rectangle(0, 0, Math.Min(ScaleX(width), area.Width), Math.Min(ScaleY(height), area.Height))
            b.Location = New Point(area.Left + (area.Width - b.Width) \ 2, area.Top + (area.Height - b.Height) \ 2)
        End If
        If Not area.IntersectsWith(b) Then b.Location = area.Location
        frm.Bounds = b
    End Sub

    Public Sub SetForm(ByVal frm As Form, ByVal width As Integer, ByVal height As Integer, ByVal minWidth As Integer, ByVal minHeight As Integer, ByVal key As String)
        SetLocation(frm, width, height, minWidth, minHeight, key)
    End Sub

    Public Sub SetFormSizeForScreenSize(ByVal frm As Form, ByVal width As Integer, ByVal height As Integer, ByVal minWidth As Integer, ByVal minHeight As Integer, ByVal key As String)
        SetLocation(frm, width, height, minWidth, minHeight, key)
    End Sub

    ''' <summary>
    ''' Saves the form's normal bounds, which SetLocation restores next time.
    ''' </summary>
    Public Sub SaveWindowPosition(ByVal frm As Form)
        Dim b As Rectangle = If(frm.WindowState = FormWindowState.Normal, frm.Bounds, frm.RestoreBounds)
        SaveSetting(ConfigStore.Settings, frm.Name, "Bounds", String.Join(",", b.X, b.Y, b.Width, b.Height), True)
    End Sub

    Public Sub HideForm(ByVal frm As Form)
        SaveWindowPosition(frm)
        frm.Hide()
    End Sub

#End Region

#Region "Images"

    ''' <summary>
    ''' A copy of image drawn at the given opacity (1 = unchanged, 0 = invisible); sized for the
    ''' screen when scaleToScreen is set. Nothing gives Nothing.
    ''' </summary>
    Public Function ApplyOpacity(ByVal image As Image, ByVal opacity As Double, ByVal scaleToScreen As Boolean) As Image
        If image Is Nothing Then Return Nothing
        Dim w As Integer = image.Width, h As Integer = image.Height
        If scaleToScreen Then
            w = Math.Max(1, ScaleX(w))
            h = Math.Max(1, ScaleY(h))
        End If
        Dim result As New Bitmap(w, h)
        Dim matrix As New Imaging.ColorMatrix()
        matrix.Matrix33 = CSng(Math.Max(0, Math.Min(1, opacity)))
        Using attributes As New Imaging.ImageAttributes(), g As Graphics = Graphics.FromImage(result)
            attributes.SetColorMatrix(matrix)
            g.DrawImage(image, New Rectangle(0, 0, w, h), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attributes)
        End Using
        Return result
    End Function

#End Region

#Region "Settings"

    Private ReadOnly _stores As New Dictionary(Of ConfigStore, Dictionary(Of String, String))

    ''' <summary>
    ''' The folder that holds the settings files, under the user's application data.
    ''' </summary>
    Public Function SettingsFolder() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ReportSettings.ProgramFolderName)
    End Function

    Private Function StorePath(ByVal store As ConfigStore) As String
        Return Path.Combine(SettingsFolder(), store.ToString() & ".ini")
    End Function

    ''' <summary>
    ''' The entries of one store, keyed "section" + Tab + "key", read from its file on first use.
    ''' </summary>
    Private Function Entries(ByVal store As ConfigStore) As Dictionary(Of String, String)
        Dim values As Dictionary(Of String, String) = Nothing
        If _stores.TryGetValue(store, values) Then Return values
        values = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim file As String = StorePath(store)
        If IO.File.Exists(file) Then
            Dim section As String = ""
            For Each line As String In IO.File.ReadAllLines(file)
                If line.StartsWith("[") And line.EndsWith("]") Then
                    section = line.Substring(1, line.Length - 2)
                ElseIf line.Contains("=") Then
                    Dim i As Integer = line.IndexOf("="c)
                    values(section & vbTab & line.Substring(0, i)) = line.Substring(i + 1)
                End If
            Next
        End If
        _stores(store) = values
        Return values
    End Function

    Private Sub WriteStore(ByVal store As ConfigStore)
        Dim lines As New List(Of String)
        For Each sectionGroup In Entries(store).GroupBy(Function(e) e.Key.Split(ControlChars.Tab)(0))
            lines.Add("[" & sectionGroup.Key & "]")
            For Each e In sectionGroup
                lines.Add(e.Key.Substring(sectionGroup.Key.Length + 1) & "=" & e.Value)
            Next
        Next
        Directory.CreateDirectory(SettingsFolder())
        IO.File.WriteAllLines(StorePath(store), lines)
    End Sub

    ''' <summary>
    ''' The saved value of key in section, cut to maxLength characters, or defaultValue when none
    ''' is saved.
    ''' </summary>
    Public Function GetSetting(ByVal store As ConfigStore, ByVal section As String, ByVal key As String, ByVal defaultValue As String, ByVal maxLength As Integer) As String
        Dim value As String = Nothing
        If Not Entries(store).TryGetValue(section & vbTab & key, value) Then Return defaultValue
        Return Left(value, maxLength)
    End Function

    Public Function LoadSetting(ByVal store As ConfigStore, ByVal section As String, ByVal key As String, ByVal defaultValue As String, ByVal maxLength As Integer) As String
        Return GetSetting(store, section, key, defaultValue, maxLength)
    End Function

    Public Function ReadValue(ByVal store As ConfigStore, ByVal section As String, ByVal key As String, ByVal defaultValue As String, ByVal maxLength As Integer) As String
        Return GetSetting(store, section, key, defaultValue, maxLength)
    End Function

    Public Function GetIniValue(ByVal store As ConfigStore, ByVal section As String, ByVal key As String, ByVal defaultValue As Object, ByVal maxLength As Integer) As String
        Return GetSetting(store, section, key, CStr(defaultValue), maxLength)
    End Function

    ''' <summary>
    ''' Saves value under key in section; the file is rewritten at once when flush is set.
    ''' </summary>
    Public Sub SaveSetting(ByVal store As ConfigStore, ByVal section As String, ByVal key As String, ByVal value As String, ByVal flush As Boolean)
        Entries(store)(section & vbTab & key) = Replace(Replace(If(value, ""), vbCr, " "), vbLf, " ")
        If flush Then
            Try
                WriteStore(store)
            Catch ex As IOException
            Catch ex As UnauthorizedAccessException
            End Try
        End If
    End Sub

    Public Sub WriteINI(ByVal store As ConfigStore, ByVal section As String, ByVal key As String, ByVal value As String, ByVal flush As Boolean)
        SaveSetting(store, section, key, value, flush)
    End Sub

    Public Sub WriteIniText(ByVal store As ConfigStore, ByVal section As String, ByVal key As String, ByVal value As String, ByVal flush As Boolean)
        SaveSetting(store, section, key, value, flush)
    End Sub

    Public Sub WriteRegistryMod(ByVal store As ConfigStore, ByVal section As String, ByVal key As String, ByVal value As String, ByVal flush As Boolean)
        SaveSetting(store, section, key, value, flush)
    End Sub

    Public Sub SetRegistryValue(ByVal store As ConfigStore, ByVal section As String, ByVal key As String, ByVal value As String, ByVal flush As Boolean)
        SaveSetting(store, section, key, value, flush)
    End Sub

    Public Sub WriteSetting(ByVal store As ConfigStore, ByVal section As String, ByVal key As String, ByVal value As String, ByVal flush As Boolean)
        SaveSetting(store, section, key, value, flush)
    End Sub

    Public Sub SetIniValue(ByVal store As ConfigStore, ByVal section As String, ByVal key As String, ByVal value As String, ByVal flush As Boolean)
        SaveSetting(store, section, key, value, flush)
    End Sub

#End Region

End Module
End Namespace
