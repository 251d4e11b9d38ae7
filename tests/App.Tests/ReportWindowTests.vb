Imports Reporting

''' <summary>
''' The report window's menus on the report of the correlation matrix (procedure 56) run from the
''' navigator: each item does what its caption says.
''' </summary>
Public Class ReportWindowTests

    ''' <summary>The report window, showing Pearson's r 0.6 of (1, 2, 3, 4) and (2, 1, 4, 3).</summary>
    Private Shared Function ReportWindow() As FENBEFEN.OutputFrm
        Dim rows()() As String = {({"1", "2"}), ({"2", "1"}), ({"3", "4"}), ({"4", "3"})}
        MultivariateTests.RunFromNavigator(rows, Function(n) n.P_056_CorrMat_1, 56, AddressOf SetUpCorrelation)
        ReportSettings.EditorHost.ShowOutputFrm()
        Return ReportSettings.EditorHost
    End Function

    Private Shared Sub SetUpCorrelation(ByVal p As FENBEFEN.PanelFrm)
        p.Textbox1(1).Text = "1 2"
        p.Textbox1(2).Text = ""
        p.Textbox1(9).Text = ""
        p.Textbox1(10).Text = ""
    End Sub

    Private Shared Function ReportText(ByVal window As FENBEFEN.OutputFrm) As String
        Dim path As String = IO.Path.GetTempFileName()
        window.textControl1.Save(path, TXTextControl.StreamType.PlainText)
        ReportText = IO.File.ReadAllText(path)
        IO.File.Delete(path)
    End Function

    ''' <summary>Clicks the item and reads the window it shows modally, which is then closed.</summary>
    Private Shared Function ReadModal(Of T)(ByVal item As ToolStripItem, ByVal read As Func(Of Form, T)) As T
        Dim result As T
        Using closer As New Timer With {.Interval = 500}
            AddHandler closer.Tick, Sub()
                                        Dim shown As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal)
                                        If shown Is Nothing Then Exit Sub
                                        result = read(shown)
                                        shown.Close()
                                    End Sub
            closer.Start()
            item.PerformClick()
        End Using
        Return result
    End Function

    <Fact>
    Public Sub EachZoomItemSetsTheZoomItsCaptionReads()
        Dim window = ReportWindow()
        For Each item As ToolStripItem In window.Menu_View_Zoom.DropDownItems
            item.PerformClick()
            Assert.Equal(CInt(item.Text), window.textControl1.ZoomFactor)
        Next
    End Sub

    ''' <summary>
    ''' View > Fit to Width zooms the page, 8.5 inches wide, to the report's width less a margin:
    ''' within 3% under 100 W / (8.5 dpi) on a report W pixels wide (117 of 118.6 on 968 at 96 dpi;
    ''' it was 400). Zoom 50 then the + button gives 60, a step from 50 (it stepped from the
    ''' slider's old place).
    ''' </summary>
    <Fact>
    Public Sub FitToWidthFillsTheWidthAndPlusStepsFromTheChosenZoom()
        Dim window = ReportWindow()
        window.Menu_View_FittoWidth.PerformClick()
        Dim fit As Double = 100 * window.textControl1.Width / (8.5 * window.CreateGraphics().DpiX)
        Assert.InRange(window.textControl1.ZoomFactor, 0.97 * fit, fit)
        window.Menu_View_Zoom_50.PerformClick()
        ' The + button, held down for a tenth of a second.
        Dim press = Sub(name As String) GetType(Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(window.ExitButton, {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
        Using release As New Timer With {.Interval = 100}
            AddHandler release.Tick, Sub()
                                         release.Stop()
                                         press("OnMouseUp")
                                     End Sub
            release.Start()
            press("OnMouseDown")
        End Using
        Assert.Equal(60, window.textControl1.ZoomFactor)
    End Sub

    ''' <summary>A zoom typed past Int32, 99999999999%, and Enter: the zoom stops at 400 (it threw).</summary>
    <Fact>
    Public Sub AZoomTypedTooLargeStopsAt400()
        Dim window = ReportWindow()
        window.FormatComboBox.Text = "99999999999%"
        GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(window.FormatComboBox, {New KeyPressEventArgs(ChrW(13))})
        Assert.Equal(400, window.textControl1.ZoomFactor)
    End Sub

    <Fact>
    Public Sub EditCopyPutsTheSelectedReportOnTheClipboard()
        Dim window = ReportWindow()
        window.Menu_Edit_SelectAll.PerformClick()
        window.Menu_Edit_Copy.PerformClick()
        ReportRun.AssertShows(Clipboard.GetText(), 0.6, 0.0000001)
    End Sub

    <Fact>
    Public Sub ViewItemsShowAndHideTheirParts()
        Dim window = ReportWindow()
        Dim parts As New Dictionary(Of ToolStripMenuItem, Func(Of Boolean)) From {
            {window.Menu_View_ToolBar, Function() window.MainPanel.Visible},
            {window.Menu_View_StatusBar, Function() window.FooterPanel2.Visible},
            {window.Menu_View_HorizontalRuler, Function() window.RulerBar.Visible},
            {window.Menu_View_NavPane, Function() Not window.ContentSplitter.Panel1Collapsed}}
        For Each part In parts
            Dim shown As Boolean = part.Value.Invoke()
            part.Key.PerformClick()
            Assert.NotEqual(shown, part.Value.Invoke())
        Next
    End Sub

    <Fact>
    Public Sub PrintPreviewShowsEveryPageOfTheReport()
        Dim window = ReportWindow()
        window.Menu_File_Print.PerformClick()
        Dim pages As Integer = ReadModal(window.Menu_File_PrintPreview, Function(f) f.Controls.OfType(Of PictureBox).Count())
        Assert.Equal(window.textControl1.Pages, pages)
    End Sub

    <Fact>
    Public Sub WindowAndHelpItemsOpenTheirWindows()
        Dim window = ReportWindow()
        window.Menu_Window_Spreadsheet.PerformClick()
        Assert.True(AppContext.ActiveDocument.GridWindow.Visible)
        Assert.IsType(Of FENBEFEN.AboutWindow)(ReadModal(window.Menu_Help_About, Function(f) f))
    End Sub

    <Fact>
    Public Sub MacroWindowPlaysTheChosenFile()
        Dim window = ReportWindow()
        ' The panel of procedure 56 keeps its settings: an empty macro file runs nothing, one that
        ' names 56 runs it again.
        SeriesBuilder.OpenEntryForm(56)
        SetUpCorrelation(ReportSettings.PanelForms(56))
        window.textControl1.ResetContents()
        window.P_200_MacroHome.PerformClick()
        Dim macro = AppContext.ActiveDocument.MacroFrm()
        Dim path As String = IO.Path.GetTempFileName()
        ' What Browse sets.
        ReportSettings.DocumentInfo.MacroFileName = path
        macro.TextBox_MacroFile.Text = path
        macro.Button_Play.PerformClick()
        Assert.Equal("", ReportText(window).Trim())
        IO.File.WriteAllText(path, "56")
        macro.Button_Play.PerformClick()
        IO.File.Delete(path)
        ' Both windows free their places among the six held.
        macro.Close()
        ReportSettings.PanelForms(56).Close()
        ReportRun.AssertShows(ReportText(window), 0.6, 0.0000001)
    End Sub

End Class
