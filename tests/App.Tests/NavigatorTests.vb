Imports Reporting

''' <summary>
''' The navigator's and the procedure panel's own controls, used as a user does: the search, the
''' procedure lists' drop-downs, the tool bar and menus, the panel's Run and its graph buttons.
''' </summary>
Public Class NavigatorTests

    Private Shared Function Navigator() As FENBEFEN.PassForm
        MenuSetup.ShowPassForm()
        Return AppContext.ActiveDocument.PassWindow
    End Function

    ''' <summary>Opens procedure id's panel from its navigator menu item (a message it shows is closed).</summary>
    Private Shared Function OpenPanel(ByVal item As ToolStripMenuItem, ByVal id As Integer) As FENBEFEN.PanelFrm
        ModalShownBy(Sub() item.PerformClick())
        Return ReportSettings.PanelForms(id)
    End Function

    ''' <summary>Hides the panel and chooses its procedure's entry from a drop-down button, which shows it again.</summary>
    Private Shared Sub AssertChoiceShows(ByVal button As Button, ByVal panel As FENBEFEN.PanelFrm)
        panel.Hide()
        button.PerformClick()
        button.ContextMenuStrip.Items.Cast(Of ToolStripItem)().First(Function(i) CInt(i.Tag) = panel.ProcIdNum).PerformClick()
        Assert.True(panel.Visible)
    End Sub

    ''' <summary>The type of the modal window that action shows, which is closed.</summary>
    Private Shared Function ModalShownBy(ByVal action As Action) As String
        Dim shown As String = Nothing
        Using closer As New Timer With {.Interval = 300}
            AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList().ForEach(Sub(f)
                                                                                                                         shown = f.GetType().Name
                                                                                                                         f.Close()
                                                                                                                     End Sub)
            closer.Start()
            action()
        End Using
        Return shown
    End Function

    <Fact>
    Public Sub SearchButtonListsTheProceduresThatMatch()
        Dim nav As FENBEFEN.PassForm = Navigator()
        nav.CboNavigateCats.Text = "Corr"
        nav.btnTextSearch.PerformClick()
        Assert.Equal(8, nav.MainButtonStrip.Controls.Count)
    End Sub

    ''' <summary>
    ''' View > Tool Bar hides the tool bar and its button shows it again; the tool bar's Data button
    ''' brings up the main window through the Window menu.
    ''' </summary>
    <Fact>
    Public Sub ToolBarAndItsMenuAct()
        Dim nav As FENBEFEN.PassForm = Navigator()
        Dim shown As Boolean = nav.ContentPanel.Visible
        nav.Menu_View_ToolBar.PerformClick()
        Assert.NotEqual(shown, nav.ContentPanel.Visible)
        nav.ActionButton.PerformClick()
        Assert.Equal(shown, nav.ContentPanel.Visible)
        AppContext.ActiveDocument.MainForm.Hide()
        nav.CloseButton.PerformClick()
        Assert.True(AppContext.ActiveDocument.MainForm.Visible)
    End Sub

    ''' <summary>Pearson's r of (1, 2, 3, 4) and (2, 1, 4, 3) is 0.6; the run puts 56 in the recent list.</summary>
    <Fact>
    Public Sub GreenButtonRunsThePanelAndRecentBringsItBack()
        ReportRun.TypeRows({({"1", "2"}), ({"2", "1"}), ({"3", "4"}), ({"4", "3"})})
        Dim nav As FENBEFEN.PassForm = Navigator()
        Dim panel As FENBEFEN.PanelFrm = OpenPanel(nav.P_056_CorrMat_1, 56)
        panel.Textbox1(1).Text = "1 2"
        For Each hidden As Integer In {2, 9, 10}
            panel.Textbox1(hidden).Text = ""
        Next
        ' The green button lies free of the drop-downs.
        Assert.False(panel.GetGreenButton().Bounds.IntersectsWith(panel.RecentButton.Bounds))
        ModalShownBy(Sub() panel.GetGreenButton().PerformClick())
        ReportRun.AssertShows(ReportRun.ReportText(), 0.6, 0.0000001)
        AssertChoiceShows(nav.RecentButton, panel)
        panel.Close()
    End Sub

    ''' <summary>The favourites (56 added with its panel's button) and current panels, chosen from the navigator and from another panel.</summary>
    <Fact>
    Public Sub FavoritesAndCurrentDropDownsBringBackThePanel()
        Dim nav As FENBEFEN.PassForm = Navigator()
        Dim panel As FENBEFEN.PanelFrm = OpenPanel(nav.P_056_CorrMat_1, 56)
        ' The panel's Add to Favorites button.
        panel.GetCancelButton().PerformClick()
        Dim other As FENBEFEN.PanelFrm = OpenPanel(nav.P_045_CorrespondenceAnalysis, 45)
        For Each button As Button In {nav.FavoritesButton, nav.CurrentButton, other.CurrentButton}
            AssertChoiceShows(button, panel)
        Next
        other.Close()
        panel.Close()
    End Sub

    ''' <summary>
    ''' The panel's menu bar holds each menu once: the Run menu, which a run leaves usable, holds Run
    ''' and Abort (shown while a run goes on), and File holds Close, which closes the panel.
    ''' </summary>
    <Fact>
    Public Sub MenuBarHoldsEachMenuOnce()
        Dim panel As FENBEFEN.PanelFrm = OpenPanel(Navigator().P_056_CorrMat_1, 56)
        Dim captions As List(Of String) = panel.MenuStrip1.Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text).ToList()
        Assert.Equal(captions.Distinct().Count(), captions.Count)
        Assert.Same(panel.GetRunMenu(), panel.GetAboutMenu().OwnerItem)
        Assert.Same(panel.GetRunMenu(), panel.GetAbortMenu().OwnerItem)
        panel.Menu_File.DropDownItems.Cast(Of ToolStripItem)().First(Function(i) i.Text = "Close").PerformClick()
        Assert.True(panel.IsDisposed)
    End Sub

    <Fact>
    Public Sub PanelWindowAndHelpMenusAct()
        Dim nav As FENBEFEN.PassForm = Navigator()
        Dim panel As FENBEFEN.PanelFrm = OpenPanel(nav.P_056_CorrMat_1, 56)
        nav.Hide()
        panel.Menu_Window_PASSHome.PerformClick()
        Assert.True(nav.Visible)
        Assert.Equal("AboutWindow", ModalShownBy(Sub() panel.Menu_Help_About.PerformClick()))
        panel.Menu_Help_GettingStartedWindow.PerformClick()
        Assert.True(AppContext.ActiveDocument.GettingStartedWindow.Visible)
        AppContext.ActiveDocument.GettingStartedWindow.Close()
        panel.Close()
    End Sub

    ''' <summary>While no output is saved, the Window menus of the navigator and of a panel offer no Output Saved item (a click on one ended the program).</summary>
    <Fact>
    Public Sub WindowMenusOfferNoSavedOutputWhileNoneIsSaved()
        Dim nav As FENBEFEN.PassForm = Navigator()
        Dim panel As FENBEFEN.PanelFrm = OpenPanel(nav.P_056_CorrMat_1, 56)
        For Each menu As ToolStripMenuItem In {nav.Menu_Window, panel.Menu_Window}
            Dim saved = menu.DropDownItems.Cast(Of ToolStripItem)().Where(Function(i) i.Name.StartsWith("Menu_Window_OutputSaved")).ToList()
            Assert.Equal(5, saved.Count)
            Assert.DoesNotContain(saved, Function(i) i.Available)
        Next
        panel.Close()
    End Sub

    ''' <summary>
    ''' A tab stays under the pointer that hovers it (a button that moves away loses the click), the
    ''' first tab lies above the tabs' template, and the tab bar keeps its height when the window
    ''' grows (the height saved on closing grew with each session).
    ''' </summary>
    <Fact>
    Public Sub TabsTakeThePointerAndTheTabBarKeepsItsHeight()
        Dim panel As FENBEFEN.PanelFrm = OpenPanel(Navigator().P_056_CorrMat_1, 56)
        Dim second As Button = panel.TabButton1(2)
        Dim place As Point = second.PointToScreen(Point.Empty)
        GetType(Control).GetMethod("OnMouseEnter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(second, {EventArgs.Empty})
        Assert.Equal(place, second.PointToScreen(Point.Empty))
        Dim first As Control = panel.TabButtonPanel1(1)
        Assert.Same(first, first.Parent.GetChildAtPoint(first.Location, GetChildAtPointSkip.Invisible))
        Dim bar As Integer = panel.GetSplitContainerA().SplitterDistance
        panel.Height += 100
        Assert.Equal(bar, panel.GetSplitContainerA().SplitterDistance)
        panel.Close()
    End Sub

    ''' <summary>Correspondence analysis (45) has a scatter plot button, which opens the scatter plot window.</summary>
    <Fact>
    Public Sub GraphButtonOpensItsChartWindow()
        Dim panel As FENBEFEN.PanelFrm = OpenPanel(Navigator().P_045_CorrespondenceAnalysis, 45)
        Dim plot As Button = panel.Button1(24)
        panel.TabButton_MouseDown(panel.TabButton1(panel.ControlDefs(24).TabNumber + 1), New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Assert.True(plot.Width >= 16 And plot.Height >= 16)
        Assert.Equal("ScatterPlotFrm1", ModalShownBy(Sub() plot.PerformClick()))
        panel.Close()
    End Sub

End Class
