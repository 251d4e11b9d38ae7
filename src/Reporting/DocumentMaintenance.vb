Namespace Reporting
''' <summary>
''' The procedure lists that every window shows in its menus (recent, favourite and open
''' procedures), kept up to date and saved with the user's settings.
''' </summary>
Module DocumentMaintenance

    ''' <summary>
    ''' The three procedure lists of a window: Primary the recent procedures, Secondary the
    ''' favourites, Tertiary the procedures open now. The values are fixed.
    ''' </summary>
    Public Enum MenuGroup
        Primary = 0
        Secondary = 1
        Tertiary = 2
    End Enum

    Private ReadOnly _windows As New List(Of KeyValuePair(Of MenuGroup, Object))

    ''' <summary>
    ''' Records that window shows the list of group, so each refresh fills it.
    ''' </summary>
    Public Sub RegisterMenu(ByVal group As MenuGroup, ByVal window As Object, ByVal register As Boolean)
        _windows.RemoveAll(Function(w) w.Key = group AndAlso w.Value Is window)
        If register Then _windows.Add(New KeyValuePair(Of MenuGroup, Object)(group, window))
    End Sub

    ''' <summary>
    ''' Finishes a window's menus: each procedure item (named P_nnn_...) gets its number as Tag and
    ''' opens its procedure when clicked, and the lists registered for the window are filled.
    ''' </summary>
    Public Sub FinishMenus(ByVal window As Object)
        Dim frm As Control = TryCast(window, Control)
        If frm IsNot Nothing Then
            For Each strip As MenuStrip In frm.Controls.OfType(Of MenuStrip)()
                HookProcedureItems(strip.Items)
            Next
        End If
        For Each w In _windows.ToArray()
            If w.Value Is window Then FillList(w.Key, w.Value)
        Next
    End Sub

    Private ReadOnly _hooked As New HashSet(Of ToolStripItem)

    Private Sub HookProcedureItems(ByVal items As ToolStripItemCollection)
        For Each item As ToolStripMenuItem In items.OfType(Of ToolStripMenuItem)()
            Dim parts() As String = item.Name.Split("_"c)
            If parts.Length >= 3 AndAlso parts(0) = "P" AndAlso parts(1).Length = 3 AndAlso IsNumeric(parts(1)) AndAlso _hooked.Add(item) Then
                item.Tag = CInt(parts(1))
                AddHandler item.Click, AddressOf MenuSetup.HandleProcMenuClick
            End If
            ' Only items that open a submenu are walked: reading DropDownItems makes an item a drop-down,
            ' whose window every later menu refresh kept.
            If item.HasDropDownItems Then HookProcedureItems(item.DropDownItems)
        Next
    End Sub

    ''' <summary>
    ''' Refills every registered list, dropping windows that are closed.
    ''' </summary>
    Public Sub GlobalInit()
        _windows.RemoveAll(Function(w) TypeOf w.Value Is Form AndAlso CType(w.Value, Form).IsDisposed)
        For Each w In _windows.ToArray()
            FillList(w.Key, w.Value)
        Next
    End Sub

    Public Sub RefreshAll()
        GlobalInit()
    End Sub

    Public Sub RefreshWindowList()
        GlobalInit()
    End Sub

    Private Sub FillList(ByVal group As MenuGroup, ByVal window As Object)
        Dim list As ContextMenuStrip
        Dim ids As New List(Of Integer)
        Try
        Select Case group
            Case MenuGroup.Primary
                list = window.RecentList
                For i As Integer = 1 To ReportSettings.RecentIds(0)
                    ids.Add(ReportSettings.RecentIds(i))
                Next
            Case MenuGroup.Secondary
                list = window.FavoritesList
                For i As Integer = 1 To UBound(ReportSettings.FavoriteIds)
                    ids.Add(ReportSettings.FavoriteIds(i))
                Next
            Case Else
                list = window.CurrentsList
                For i As Integer = 1 To ReportSettings.ProcCount
                    If ReportSettings.Procs(i).InMemory <> 0 Then ids.Add(i)
                Next
        End Select
        Catch ex As MissingMemberException
            Exit Sub
        End Try
        If list Is Nothing Then Exit Sub
        list.Items.Clear()
        For Each id As Integer In ids
            If id > 0 And id <= ReportSettings.ProcCount Then
                Dim item As New ToolStripMenuItem(ReportSettings.Procs(id).Title)
                item.Tag = id
                ' The main window's entries open their procedure. The other windows' lists are what
                ' their drop-down buttons show, whose handlers click the main window's entry there.
                If window Is AppContext.ActiveDocument.GridWindow Then AddHandler item.Click, AddressOf MenuSetup.HandleProcMenuClick
                list.Items.Add(item)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Saves the favourite procedures.
    ''' </summary>
    Public Sub SaveFavoriteSelections()
        SaveIdList("Favorites", ReportSettings.FavoriteIds)
        GlobalInit()
    End Sub

    ''' <summary>
    ''' Saves the favourite and recent procedures, which the next session starts with.
    ''' </summary>
    Public Sub SessionEnd()
        SaveIdList("Favorites", ReportSettings.FavoriteIds)
        SaveIdList("Recent", ReportSettings.RecentIds)
        GlobalInit()
    End Sub

    ''' <summary>
    ''' Keeps the settings of procedure procId's panel, which it opens with next time.
    ''' </summary>
    Public Sub SaveProcedureState(ByVal procId As Integer)
        If ReportSettings.PanelForms(procId) IsNot Nothing Then ReportSettings.PanelForms(procId).SaveDefaultTemplate()
    End Sub

    ''' <summary>
    ''' A saved id list: slot 0 holds the count, the ids follow from slot 1.
    ''' </summary>
    Public Function LoadIdList(ByVal name As String) As Integer()
        Dim text As String = DpiScaler.GetSetting(DpiScaler.ConfigStore.Settings, "Procedures", name, "", 4000)
        Dim ids As New List(Of Integer) From {0}
        For Each part As String In text.Split(","c)
            If IsNumeric(part) Then ids.Add(CInt(part))
        Next
        ids(0) = ids.Count - 1
        Return ids.ToArray()
    End Function

    Private Sub SaveIdList(ByVal name As String, ByVal ids() As Integer)
        Dim count As Integer = Math.Min(ids(0), UBound(ids))
        DpiScaler.SaveSetting(DpiScaler.ConfigStore.Settings, "Procedures", name, String.Join(",", ids.Skip(1).Take(count)), True)
    End Sub

End Module
End Namespace
