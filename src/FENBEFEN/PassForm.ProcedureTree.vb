' Drives the form's procedure browser. BuildTree fills TV1 from _outputState, and selecting a node
' goes through SelectNode to one of two list builders: FillListBoxfromNode turns a delimited list
' of procedure ids into one button per distinct procedure, and ShowCategory does the same from a
' category rule. Top-node tags carry _OutLineTop values, while child-node tags carry a running
' "Cat" number that indexes _categoryRules, so the tree order and that array must line up. Buttons
' reach their actions by calling a menu item's PerformClick, and _isDirty holds the side panel's
' shown state.
#Region "Imports"

Imports RENLEVO1
Imports Reporting

#End Region

Namespace FENBEFEN
Partial Public NotInheritable Class PassForm
    Inherits System.Windows.Forms.Form

#Region "Variables"

    ''' <summary>
    ''' Menu items that ButtonClick fires through PerformClick, so a button and its menu entry share
    ''' one handler.
    ''' </summary>
    Public WithEvents Menu_Help_PASSHomeHelp As ToolStripMenuItem
    Public WithEvents Menu_Help_Support As ToolStripMenuItem
    Public WithEvents Menu_Help_PurchaseInfo As ToolStripMenuItem
    Public WithEvents Menu_Window_Output As ToolStripMenuItem
    Public WithEvents Menu_Window_OutputGallery As ToolStripMenuItem
    Public WithEvents Menu_Window_Spreadsheet As ToolStripMenuItem

#End Region

#Region "Events"

    ''' <summary>
    ''' Routes a click by the sender's Name to a menu item. Select Case takes the first Case whose
    ''' name matches, so two buttons sharing a name would always go to the earlier branch. A sender
    ''' that is not a Button makes the CType throw, and an unmatched name only resets the cursor.
    ''' </summary>
    Private Sub ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim clickedButton As Button = CType(sender, Button)
        Dim CName As String = clickedButton.Name

        Select Case CName

            Case PrintButton.Name
                Menu_Window_Output.PerformClick()

            Case GetSecondaryButton().Name
                Menu_Help_PASSHomeHelp.PerformClick()

            Case CloseButton.Name
                Menu_Window_Spreadsheet.PerformClick()

            Case GetFifthButton().Name
                Menu_Help_PurchaseInfo.PerformClick()

            Case GetTertiaryButton().Name
                GetMenuItemTwo().PerformClick()

            Case SaveButton.Name
                Menu_Window_OutputGallery.PerformClick()

            ' Focus moves before the menu item runs here, whereas the guide buttons below run
            ' their menu item first and then move focus.
            Case ContactButton1.Name
                PrimaryFocusControl.Focus()

                ContactMenuItem1.PerformClick()

            Case ContactButton2.Name
                PrimaryFocusControl.Focus()

                ContactMenuItem2.PerformClick()

            Case ContactButton3.Name
                PrimaryFocusControl.Focus()

                ContactMenuItem3.PerformClick()

            Case GuideButton1.Name
                GuideMenuItem1.PerformClick()
                SecondaryFocusControl.Focus()

            Case GuideButton2.Name
                GuideMenuItem2.PerformClick()
                SecondaryFocusControl.Focus()

            Case GetCancelButton().Name
                GetMenuItemC().PerformClick()

            Case GetOkButton().Name
                Menu_Help_Support.PerformClick()

        End Select

        System.Windows.Forms.Cursor.Current = Cursors.Arrow

    End Sub

    ''' <summary>
    ''' Has no logic of its own and clicks the toolbar menu item instead, so both paths run the same
    ''' handler.
    ''' </summary>
    Private Sub CollapseButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActionButton.Click

        Menu_View_ToolBar.PerformClick()

    End Sub

    Private Sub HelpButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        AppContext.ActiveDocument.GetDocumentView().ShowHelp()

    End Sub

    Private Sub OnCategoryOneClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' "1" reaches FillListBoxfromNode as _OutLineTop value 1. Clearing TV1's selection
        ' afterwards means a later mouse click on any node counts as a change and raises
        ' AfterSelect again.
        Me.SelectNode(CStr(1))
        TV1.SelectedNode = Nothing

    End Sub

    Private Sub OnCategoryTwoClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.SelectNode(CStr(2))
        TV1.SelectedNode = Nothing
        ' Runs after SelectNode, so it overrides the text FillListBoxfromNode chose.
        ExportMenuItem.Text = "Add to Favorites"

    End Sub

    Private Sub OnCategoryThreeClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.SelectNode(CStr(3))
        TV1.SelectedNode = Nothing
        ExportMenuItem.Text = "Add to Favorites"

    End Sub

#End Region

#Region "DockPanel/TreeView"

    Private Sub TogglePanel()

        ' _isDirty doubles as the panel-shown flag: True hides the panel and False shows it, and
        ' SetPanelVisible writes the new state back.
        If _isDirty Then
            SetPanelVisible(False)
        Else
            SetPanelVisible(True)
        End If

    End Sub

    ''' <summary>
    ''' Keeps the panel, _isDirty, the toolbar check mark, the button icon and its tooltip in step.
    ''' The icon offers the opposite action: collapse while the panel is shown, expand while it is
    ''' hidden.
    ''' </summary>
    Private Sub SetPanelVisible(ByVal visible As Boolean)

        ContentPanel.Visible = visible
        _isDirty = visible
        Menu_View_ToolBar.Checked = visible

        If visible Then
            DpiScaler.ScalePanel(ContentPanel)
            GetActionButton().Image = DpiScaler.ApplyOpacity(Icons.Panel_Collapse_Dark, 1.0, True)
        Else
            GetActionButton().Image = DpiScaler.ApplyOpacity(Icons.Panel_Expand_Dark, 1.0, True)
        End If

        ' The tooltip and button are fetched, updated and handed back through their setters. The
        ' tip text is string table entry 327484 when shown and 327449 when hidden.
        Dim tip As ToolTip = GetToolTip()
        Dim target As Control = GetActionButton()
        ToolTipHelper.SetTip(tip, target, If(visible, StringTable.GetString(327484), StringTable.GetString(327449)))
        SetActionButton(CType(target, ButtonOrange))
        SetToolTip(CType(tip, ToolTipNC))

    End Sub

    ''' <summary>
    ''' NodeNum keeps counting across all roots. For example, if the first root has two entries and
    ''' the first entry has one link, the tags are Cat1 (entry), Cat2 (link) and Cat3 (entry), and
    ''' the next root continues at Cat4.
    ''' </summary>
    Private Sub BuildTree()

        Dim TopNode As TreeNode = Nothing
        Dim ChildNode As TreeNode = Nothing
        Dim NodeNum As Integer = 0
        Dim i, j, m As Integer

        For i = 1 To _outputState.Depth
            With _outputState.Children(i)
                AddTopNode(CInt(.Position), .Title, TopNode)
                For j = 1 To .Index
                    NodeNum = NodeNum + 1
                    AddChildNode(1, NodeNum, .Entries(j).Title, TopNode, ChildNode)
                    For m = 1 To .Entries(j).Depth
                        NodeNum = NodeNum + 1
                        AddChildNode(2, NodeNum, .Entries(j).Links(m).Title, TopNode, ChildNode)
                    Next
                Next
            End With
        Next

    End Sub

    ''' <summary>
    ''' OnTreeNodeMouseSelect turns the integer Tag into an _OutLineTop value, so Position must
    ''' match one of those values.
    ''' </summary>
    Private Sub AddTopNode(ByVal ButNum As Integer, ByVal ButtonCaption As String, ByRef AddedRootNode As TreeNode)

        Dim Node As New TreeNode()

        Node.Text = ButtonCaption
        Node.Name = ButtonCaption
        Node.Tag = ButNum

        TV1.Nodes.Add(Node)

        AddedRootNode = Node

    End Sub

    ''' <summary>
    ''' Level 1 adds the node under ParentNode and records it in ChildNode; level 2 adds under that
    ''' recorded node, so it needs an earlier level-1 call. Any other Level builds a node but never
    ''' adds it.
    ''' </summary>
    Private Sub AddChildNode(ByVal Level As Integer, ByVal NodeNum As Integer, ByVal Caption As String, _
                             ByRef ParentNode As TreeNode, ByRef ChildNode As TreeNode)

        Dim Node As New TreeNode()

        With Node
            .Text = Caption
            .Name = Caption
            .Tag = "Cat" & NodeNum.ToString()

            Select Case Level
                Case 1
                    .ImageIndex = 3
                    ParentNode.Nodes.Add(Node)
                    ChildNode = Node
                Case 2
                    .ImageIndex = 2
                    ChildNode.Nodes.Add(Node)
            End Select
        End With

    End Sub

    Private Sub OnTreeNodeMouseSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TV1.AfterSelect

        ' Only mouse selections act, so setting SelectedNode from code does not reload the list.
        If e.Action = TreeViewAction.ByMouse Then
            Me.SelectNode(CStr(e.Node.Tag))
        End If

    End Sub

#End Region

#Region "FillListBoxfromNode"

    ''' <summary>
    ''' Favorites and Recent keep their stored order, and every other section is sorted by procedure
    ''' name.
    ''' </summary>
    Public Sub FillListBoxfromNode(ByVal NodeNum As Enums._OutLineTop)

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ClearButtons()

        ReDim ButtonCats(0)

        Dim Sims() As String = Nothing
        Dim ProjRoots() As Integer
        Dim RootNodeStr As String = Nothing
        Dim NumProcs As Integer
        Dim Temp As String = Nothing

        Select Case NodeNum

            Case Enums._OutLineTop.Search

                RootNodeStr = _currentPath
                Temp = _currentProcedure

            Case Enums._OutLineTop.Analysis

                RootNodeStr = "Analysis"
                Temp = _outputState.Children(1).Target

            Case Enums._OutLineTop.Graphics

                RootNodeStr = "Graphics"
                Temp = _outputState.Children(2).Target

            Case Enums._OutLineTop.Tools

                RootNodeStr = "Tools"
                Temp = _outputState.Children(3).Target

            Case Enums._OutLineTop.Favorites

                RootNodeStr = "Favorites"
                ' Temp starts as Nothing, which VB compares equal to an empty string, so a builder
                ' that leaves it untouched leads to the no-matches branch.
                BuildFavoritesList(Temp)

            Case Enums._OutLineTop.Recent

                RootNodeStr = "Recent Procedures"
                BuildRecentList(Temp)

            Case Enums._OutLineTop.AllProcs

                RootNodeStr = "All Procedures"
                BuildAllProcsList(Temp)

        End Select

        If Temp <> "" Then

            ' Splits on the separator in string table entry 37148. The loops below read Sims from
            ' index 1 to NumProcs.
            NumProcs = StringSplitter.SplitToArray(Temp, StringTable.GetString(37148), Sims)

            ReDim _recentFiles(NumProcs)
            ReDim ProjRoots(NumProcs)

            Dim FoundProcs() As Integer
            Dim NumSims As Integer
            Dim DoIt As Integer

            ' Each name sits at the same index as its id in Sims, and these names are what the
            ' sort orders.
            For DoIt = 1 To NumProcs
                _recentFiles(DoIt) = ReportSettings.Procs(CInt(Sims(DoIt))).Name
            Next

            Select Case NodeNum
                Case Enums._OutLineTop.Favorites, Enums._OutLineTop.Recent
                    ' An identity mapping keeps the stored order.
                    For DoIt = 1 To NumProcs
                        ProjRoots(DoIt) = DoIt
                    Next
                Case Enums._OutLineTop.Analysis, Enums._OutLineTop.Graphics, Enums._OutLineTop.Tools
                    ArraySorter.SortWithIndex(1, NumProcs, _recentFiles, ProjRoots)
                Case Else
                    ArraySorter.SortWithIndex(1, NumProcs, _recentFiles, ProjRoots)
            End Select

            ReDim FoundProcs(NumProcs)
            NumSims = 0

            ' ProjRoots is read as a position into Sims. FoundProcs records the ids that already
            ' have a button, so ids 4, 7, 4 give two buttons and a count of 2.
            For DoIt = 1 To NumProcs

                If Not (System.Linq.Enumerable.Contains(FoundProcs, CInt(Sims(ProjRoots(DoIt)))) = True) Then

                    Me.AddCategoryButton(ReportSettings.Procs(CInt(Sims(ProjRoots(DoIt)))).Name, CInt(Sims(ProjRoots(DoIt))))
                    NumSims = NumSims + 1
                    FoundProcs(NumSims) = CInt(Sims(ProjRoots(DoIt)))

                End If
            Next
            ReDim FoundProcs(0)

            LinkLabel.Text = RootNodeStr & " - Procedures (" & CStr(NumSims) & " matches)"
            LinkLabel.Refresh()

            ' Stores the section number as text, in the same form SelectNode receives.
            _searchText = CStr(CInt(NodeNum))
        Else
            LinkLabel.Text = RootNodeStr & " - No Procedure Matches Found"
            LinkLabel.Refresh()
        End If

        UpdateControlVisibility()

        ' The favorites view reuses the menu item for viewing or removing favorites and drops its
        ' icon.
        If NodeNum = Enums._OutLineTop.Favorites Then
            ExportMenuItem.Text = "View or Remove a Favorite Procedure"

            ExportMenuItem.Image = Nothing
        Else
            ExportMenuItem.Text = "Add to Favorites"
            ExportMenuItem.Image = Icons.Procs_Favorites_Add_Narrow
        End If

    End Sub

#End Region

#Region "SelectNode"

    ''' <summary>
    ''' A code starting with "Cat" carries a category number, and anything else must parse as an
    ''' integer _OutLineTop value or CInt throws. For example, "Cat12" becomes ShowCategory(12) and
    ''' "2" becomes FillListBoxfromNode(2).
    ''' </summary>
    Private Sub SelectNode(ByVal ProcCode As String)

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ListPanel.SuspendLayout()
        ' Processes pending messages while ListPanel's layout is suspended, before the list is
        ' rebuilt.
        Application.DoEvents()

        _searchText = ProcCode

        If Strings.Left(ProcCode, 3) = "Cat" Then

            ProcCode = Strings.Right(ProcCode, ProcCode.Length - 3)
            Me.ShowCategory(CInt(ProcCode))
        Else
            Me.FillListBoxfromNode(CType(CInt(ProcCode), Enums._OutLineTop))
        End If

        ListPanel.ResumeLayout()
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

#End Region

#Region "ShowCategory"

    ''' <summary>
    ''' ListNum is the running number from a Cat tag. ProcIds is read from index 1, so slot 0 is
    ''' never listed, and repeated ids get a single button.
    ''' </summary>
    Private Sub ShowCategory(ByVal ListNum As Integer)

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Dim ListArray As ConfidenceLimits.CategoryRule = _categoryRules(ListNum)

        ClearButtons()

        ReDim ButtonCats(0)

        Dim FoundProcs(ListArray.ProcIds.Length - 1) As Integer
        Dim NumSims As Integer = 0
        Dim DoIt As Integer

        For DoIt = 1 To ListArray.ProcIds.Length - 1

            If Not (System.Linq.Enumerable.Contains(FoundProcs, _
                       ListArray.ProcIds(DoIt)) = True) Then
                AddCategoryButton(ReportSettings.Procs(ListArray.ProcIds(DoIt)).Name, _
                                  ListArray.ProcIds(DoIt))

                NumSims = NumSims + 1
                FoundProcs(NumSims) = ListArray.ProcIds(DoIt)

            End If
        Next

        ReDim FoundProcs(0)

        LinkLabel.Text = ListArray.CategoryName & " - Procedures (" & _
                         CStr(NumSims) & " matches)"

        UpdateControlVisibility()

        ExportMenuItem.Text = "Add to Favorites"

    End Sub

#End Region

#Region "Procedure Lists"

    ''' <summary>
    ''' Codes is appended to, so anything the caller passed in stays as a prefix. The last character
    ''' is trimmed off the joined text.
    ''' </summary>
    Private Sub BuildAllProcsList(ByRef Codes As String)

        Dim DoIt As Integer

        For DoIt = 1 To ReportSettings.ProcCount
            If ReportSettings.Procs(DoIt).Name <> "" Then
                Codes = Codes & CStr(DoIt) & StringTable.GetString(37148)
            End If
        Next

        Codes = Strings.Left(Codes, Len(Codes) - 1)

    End Sub

    Private Sub BuildFavoritesList(ByRef Codes As String)

        Dim DoIt As Integer

        ' Index 0 holds the count and the ids sit at 1..count. The separator goes only between
        ' ids, so no trimming is needed, and a count of 0 leaves Codes as passed.
        If ReportSettings.FavoriteIds(0) > 0 Then
            Codes = CStr(ReportSettings.FavoriteIds(1))
            If ReportSettings.FavoriteIds(0) > 1 Then
                For DoIt = 2 To ReportSettings.FavoriteIds(0)
                    Codes = Codes & StringTable.GetString(37148) & CStr(ReportSettings.FavoriteIds(DoIt))
                Next
            End If
        End If

        _isUpdating = True

        ' Shows the button only when it lies wholly right of LinkLabel, so the two never overlap
        ' horizontally.
        If GetClickButtonB().Left > LinkLabel.Right Then
            GetClickButtonB().Visible = True
        End If

    End Sub

    Private Sub BuildRecentList(ByRef Codes As String)

        Dim DoIt As Integer

        ' Uses the same layout as FavoriteIds, but an empty list sets Codes to an empty string
        ' explicitly.
        If ReportSettings.RecentIds(0) > 0 Then
            Codes = CStr(ReportSettings.RecentIds(1))
            If ReportSettings.RecentIds(0) > 1 Then
                For DoIt = 2 To ReportSettings.RecentIds(0)
                    Codes = Codes & StringTable.GetString(37148) & CStr(ReportSettings.RecentIds(DoIt))
                Next
            End If
        Else
            Codes = ""
        End If

    End Sub

#End Region

End Class
End Namespace
