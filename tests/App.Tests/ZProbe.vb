Imports Reporting
Public Class ZProbe
    <Fact>
    Public Sub Probe()
        MenuSetup.ShowPassForm()
        AppContext.ActiveDocument.PassWindow.P_045_CorrespondenceAnalysis.PerformClick()
        Dim p = ReportSettings.PanelForms(45)
        Dim host = p.GetHostPanel()
        For Each k In {1, 3}
            p.TabButton_MouseDown(p.TabButton1(k), New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            Application.DoEvents()
            Console.WriteLine("after tab " & k & ": active " & p.ActiveTabIndex & " order " & String.Join(",", Enumerable.Range(1, p.NumTabs).Select(Function(j) host.Controls.GetChildIndex(p.LayoutPanel1(j)).ToString())) & " host children " & host.Controls.Count & " bounds " & String.Join(";", Enumerable.Range(1, p.NumTabs).Select(Function(j) p.LayoutPanel1(j).Bounds.ToString() & p.LayoutPanel1(j).BackColor.ToString())))
        Next
        Console.WriteLine("b24 screen " & p.Button1(24).PointToScreen(Point.Empty).ToString() & " form " & p.Location.ToString())
    End Sub
End Class
