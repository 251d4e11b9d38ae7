' Prepares the import dialog on load, setting text-file defaults or skipping them for other source
' types, importing once and scaling and placing the form, then on close saves the fixed-width
' format and chosen encoding as user settings that the next load reads back.
Namespace Reporting
    Partial Friend NotInheritable Class ImportForm
        Inherits Form

        Friend WithEvents Label8 As RENLEVO1.LabelNC

        Private Sub LoadFileFormatPreview(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ConfigureLayout()

            ' Only the three text types get these defaults, so each load starts from one line per
            ' observation and row index 0 for variable names.
            Select Case SourceFile.Type
                Case DataTypes._FileList.ASCII_CSV, DataTypes._FileList.ASCII_Fixed, DataTypes._FileList.ASCII_Delimited
                    'Set the import form defaults
                    SourceFile.VarNamesRow = 0
                    SourceFile.LinesPerObs = 1
                    SourceFile.Delimiter = DataTypes.InteractionSymbol

                    ' Restores the format saved at closing, so fixed-width layouts carry over
                    ' between imports.
                    SourceFile.FixedTextFileFormat = ReportSettings.FixedTextFileFormat

                    LoadPreview()

                    ImportFile()
                Case Else
                    'For other format types (Excel, etc.) The Text File
                    'options are hidden but we still want the form to redraw
                    'when it is first loaded
                    ImportFile()

                    ' Runs only for non-text sources, after ImportFile.
                    ApplySheetLayout(False)
            End Select

            DpiScaler.ScaleForm(Me, False)

            ProgressReporter.PlaceDialog(1, AppContext.ActiveDocument.ActiveGrid, Me)

            ' Set only after the first import, so that import runs with the field's earlier value.
            _hasHeaderRow = True
        End Sub

        Private Sub ShowControlHelp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
            DpiScaler.ShowHelpTips(Me)
        End Sub

        Private Sub SaveFileSettingsOnClose(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
            If SourceFile.Type = DataTypes._FileList.ASCII_Fixed Then
                ReportSettings.FixedTextFileFormat = SourceFile.FixedTextFileFormat
                DpiScaler.WriteSetting(DpiScaler.ConfigStore.UserSettings, StringTable.GetString(427376), StringTable.GetString(472593), ReportSettings.FixedTextFileFormat, True)
            End If
            If SourceFile.NeedsEncoding Then
                ReportSettings.EncodingIndex = Combo_Encoding.SelectedIndex
                ' The index is stored as a string.
                DpiScaler.WriteSetting(DpiScaler.ConfigStore.UserSettings, StringTable.GetString(427376), StringTable.GetString(472628), CStr(ReportSettings.EncodingIndex), True)
            End If
        End Sub

    End Class
End Namespace
