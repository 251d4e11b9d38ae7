Namespace Reporting
''' <summary>
''' Saved presets of the procedure panels and the fill pattern catalog: fills kept in the user
''' settings, preset texts of the panel definitions, and the fill swatches of the panels.
''' </summary>
Module ChartPresets

    ''' <summary>The settings section of the texts the panel definitions name as presets.</summary>
    Private Const PresetSection As String = "Presets"

    ''' <summary>
    ''' The fill saved under key in section of the user settings, as "brush kind, angle, centre x,
    ''' centre y, color, second color" (the values FillStructure.Initialize takes); a fill with no
    ''' saved value is left as it is.
    ''' </summary>
    Sub LoadFillStructure(ByVal section As String, ByVal key As String, ByRef fill As ScatterPlots.FillStructure)
        Dim saved As String = DpiScaler.GetSetting(DpiScaler.ConfigStore.CurrentUser, section, key, "", 500)
        Dim parts() As String = saved.Split(","c)
        If parts.Length < 6 OrElse Not parts.All(Function(p) IsNumeric(p)) Then Exit Sub
        fill.Initialize(CInt(parts(0)), CSng(parts(1)), CSng(parts(2)), CSng(parts(3)), CInt(parts(4)), CInt(parts(5)))
    End Sub

    ''' <summary>The text the user saved for a preset name, or the field itself when none is saved.</summary>
    Function GetPresetText(ByVal field As String) As String
        If Len(field) = 0 Then Return ""
        Return DpiScaler.GetSetting(DpiScaler.ConfigStore.CurrentUser, PresetSection, field, field, 500)
    End Function

    ''' <summary>Shows the fill color saved for panel item k (an ARGB number) in its swatch.</summary>
    Sub SetMatrixControls(ByVal k As Integer, ByVal item As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        If panel.Picturebox1 Is Nothing OrElse k >= panel.Picturebox1.Length OrElse panel.Picturebox1(k) Is Nothing Then Exit Sub
        Dim value As Object = item.ParagraphValues(0)
        If IsNumeric(value) Then panel.Picturebox1(k).BackColor = Color.FromArgb(CInt(value))
    End Sub

End Module
End Namespace
