' Builds a report grid of procedure headings and sets up this form's toolbar buttons.
' BuildPassReport fills a string table column by column, mostly through FillColumn, which turns a
' separator-delimited list of procedure ids into a sorted, de-duplicated column of titles and
' heading items. It then filters the last three columns by substring terms and writes the table
' into the active document's grid. FillColumn returns each column's row count and the running
' maximum through ByRef arguments, so every later step depends on the call just before it.
' InitializeButtons wires click handlers and rescales button images.
Imports RENLEVO1
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class PassForm
    Inherits System.Windows.Forms.Form

    Public WithEvents FavoritesButton As DropDownButtonOrange
    Public WithEvents RecentButton As DropDownButtonOrange
    Public WithEvents CurrentButton As DropDownButtonOrange

    Friend Sub BuildPassReport()

        Dim VarInfo As ImportModels.VarInfoType
        Dim TableLabels As String
        Dim MaxRows As Integer = 0
        Dim NumColumns As Integer
        Dim RowCount As Integer = 0
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim Col As Integer
        Dim THeader() As String
        Dim TermList() As String

        ' Table column 0 lists all procedures, columns 1..Index follow the entries of Children(1),
        ' and the next three columns follow Children(2) and Children(3). The array bound
        ' NumColumns means indices 0..NumColumns, so there are Index+4 columns in all.
        NumColumns = _outputState.Children(1).Index + 3
        ' Row 0 of each column holds its header and rows 1 onward hold values, so no column may
        ' have more than 10000 values.
        Dim colLabel(10000, NumColumns) As String
        TableLabels = ""

        ' Joins every procedure id with the same separator FillColumn splits on, leaving no
        ' trailing separator; with ProcCount 3 this gives 1, sep, 2, sep, 3.
        For i = 1 To ReportSettings.ProcCount
            TableLabels = TableLabels & i & If(i >= ReportSettings.ProcCount, "", StringTable.GetString(37148))
        Next i

        FillColumn(0, StringTable.GetString(348438), TableLabels, RowCount, MaxRows, colLabel)

        With _outputState.Children(1)
            For j = 1 To .Index

                ' The title is uppercased before the comparison. A match fills the column with a
                ' fixed list of labels instead of procedure headings.
                If UCase(.Entries(j).Title) = StringTable.GetString(348467) Then

                    RowCount = 0
                    ' The header goes in row 0 and 37 labels follow in rows 1 to 37; RowCount
                    ' counts up as each one is written.
                    colLabel(RowCount, j) = StringTable.GetString(201493)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(348494)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(348527)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(348628)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(348721)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(348822)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(348855)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(216915)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(348942)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(348997)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(349086)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(349157)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(349208)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(349295)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(349366)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(349465)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(349572)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(349651)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(349716)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(349805)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(349898)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(349991)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(350102)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(350211)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(350304)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(350381)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(350450)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(201747)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(350527)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(350586)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(350637)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(350716)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(350809)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(350932)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(351037)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(351150)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(351235)
                    RowCount = RowCount + 1
                    colLabel(RowCount, j) = StringTable.GetString(351326)
                    RowCount = RowCount + 1
                    ' After the 38 writes RowCount is 38, so the last filled row index is 37.
                    ' MaxRows is raised to 37 if it is lower.
                    If RowCount - 1 > MaxRows Then
                        MaxRows = RowCount - 1
                    End If

                Else

                    ' FillColumn leaves RowCount set to this column's value count, but the loop
                    ' does not use it afterward.
                    FillColumn(j, .Entries(j).Title, .Entries(j).Destination, RowCount, MaxRows, colLabel)

                End If
            Next j
        End With

        With _outputState.Children(2)
            Col = NumColumns - 2
            ' After this call RowCount is the number of values in this column, which the filtering
            ' below walks.
            FillColumn(Col, StringTable.GetString(200741), .Target, RowCount, MaxRows, colLabel)
        End With

        ' Copies the column's values so it can be cleared and refilled in place; index 0 of the
        ' copy is unused.
        ReDim THeader(RowCount)
        For i = 1 To RowCount
            THeader(i) = colLabel(i, Col)
        Next i

        TermList = New String() {StringTable.GetString(130226), StringTable.GetString(351409), StringTable.GetString(39112), StringTable.GetString(351420), StringTable.GetString(13611), StringTable.GetString(351431), StringTable.GetString(351460), StringTable.GetString(351483), StringTable.GetString(351518), StringTable.GetString(351541), StringTable.GetString(143395), StringTable.GetString(11476), StringTable.GetString(351568), StringTable.GetString(90694), StringTable.GetString(13455), StringTable.GetString(351581), StringTable.GetString(10449), StringTable.GetString(351612)}

        k = 0
        'Make sure the column is empty.
        For i = 1 To RowCount
            colLabel(i, Col) = ""
        Next i

        ' Keeps only values that contain at least one term as a case-sensitive substring, packing
        ' them upward in their original order. For example, if rows A, B, C hold values where only
        ' B contains a term, B moves to row 1 and rows 2 and 3 stay empty.
        For i = 1 To RowCount
            For Each Term As String In TermList
                'If term is found, add it in.
                If InStr(THeader(i), Term) > 0 Then
                    k = k + 1
                    colLabel(k, Col) = THeader(i)
                    ' Stops at the first matching term, so a value is added once even when it
                    ' contains several terms.
                    Exit For
                End If
            Next Term
        Next i

        With _outputState.Children(3)
            Col = NumColumns - 1
            FillColumn(Col, StringTable.GetString(199037), .Entries(2).Destination, RowCount, MaxRows, colLabel)
        End With

        ' Two extra slots hold fixed labels that are added to this column's values before sorting.
        ReDim THeader(RowCount + 2)
        For i = 1 To RowCount
            THeader(i) = colLabel(i, Col)
        Next i
        THeader(RowCount + 1) = StringTable.GetString(351647)
        THeader(RowCount + 2) = StringTable.GetString(351756)
        ' Index 0 of the copy is Nothing, which the default comparer places first, so the values
        ' and both added labels end up sorted in indices 1 to RowCount+2.
        Array.Sort(THeader)
        ' Counts the two added labels so the exclusion loop below also checks them.
        RowCount = RowCount + 2

        TermList = New String() {StringTable.GetString(200858), StringTable.GetString(351869), StringTable.GetString(351876), StringTable.GetString(347389)}

        k = 0
        For i = 1 To RowCount
            colLabel(i, Col) = ""
        Next i

        ' Works the opposite way from the earlier filter: a value is dropped if it contains any of
        ' these terms and kept otherwise, so the kept values stay in sorted order.
        For i = 1 To RowCount
            For Each Term As String In TermList
                'If term is found, skip and go to next one.
                If InStr(THeader(i), Term) > 0 Then
                    ' Jumps to the Next i statement, which skips adding this value.
                    GoTo NextI
                End If
            Next Term
            'If term is not found, add it in.
            k = k + 1
            colLabel(k, Col) = THeader(i)
NextI:  Next i

        With _outputState.Children(3)
            Col = NumColumns
            ' Merges two procedure lists with the shared separator, so a procedure in both lists
            ' gives the same titles twice; FillColumn's duplicate check removes repeats that sit
            ' next to each other after sorting.
            FillColumn(NumColumns, StringTable.GetString(351889), .Entries(1).Destination & StringTable.GetString(37148) & .Entries(3).Destination, RowCount, MaxRows, colLabel)
        End With

        ReDim THeader(RowCount)
        For i = 1 To RowCount
            THeader(i) = colLabel(i, Col)
        Next i

        TermList = New String() {StringTable.GetString(351900)}

        k = 0
        For i = 1 To RowCount
            colLabel(i, Col) = ""
        Next i

        ' Drops any value that contains the single exclusion term and packs the rest upward; k
        ' ends as the number of values kept.
        For i = 1 To RowCount
            For Each Term As String In TermList
                'If term is found, skip and go to next one.
                If InStr(THeader(i), Term) > 0 Then
                    GoTo JumpOut2
                End If
            Next Term
            'If term is not found, add it in.
            k = k + 1
            colLabel(k, Col) = THeader(i)
JumpOut2: Next i

        ' Only rows 1 to k are changed here. A substring replacement is applied to each kept value
        ' that does not contain a given marker text.
        For i = 1 To k
            If InStr(colLabel(i, Col), StringTable.GetString(351953)) <= 0 Then
                colLabel(i, Col) = Replace(colLabel(i, Col), StringTable.GetString(351974), StringTable.GetString(351997))
            End If
        Next i

        ' Clears the grid before writing, so values from an earlier report do not remain.
        AppContext.ActiveDocument.GetGrid().ResetWorkbook()

        ' Table columns start at 0 but grid columns start at 1, hence i + 1. Row 0 becomes the
        ' column name and rows 1 to MaxRows become cells, so shorter columns write empty cells
        ' below their last value.
        For i = 0 To NumColumns
            For j = 0 To MaxRows
                If j = 0 Then
                    VarInfo.Name = colLabel(j, i)
                    CellWriter.SetColumnInfo(ImportModels.ChartColumnCodes.Name, i + 1, VarInfo)
                Else
                    CellWriter.SetCell(colLabel(j, i), j, i + 1)
                End If
            Next j
        Next i

    End Sub

    ''' <summary>
    ''' Fills one table column from the procedures named in ProcList and returns the column's value
    ''' count in RowCount. MaxRows is raised if this column is the longest so far. Only procedures
    ''' with a non-empty Heading contribute, adding their Title and each non-empty Heading item.
    ''' </summary>
    Private Sub FillColumn(ByVal Col As Integer, ByVal Header As String, ByVal ProcList As String, ByRef RowCount As Integer, ByRef MaxRows As Integer, ByRef Table(,) As String)

        Dim ProcIds(0) As String
        Dim Items(0) As String
        ' Names has room for indices 0 to 10000, so the titles and items gathered from all listed
        ' procedures must fit in 10000 entries.
        Dim Names(10000) As String
        Dim LastName As String
        Dim NumProcs As Integer = StringSplitter.SplitString(ProcList, StringTable.GetString(37148), ProcIds)
        Dim NumItems As Integer
        Dim Count As Integer
        Dim i As Integer
        Dim j As Integer

        For i = 1 To NumProcs
            ' Each id is converted with CInt, so ProcList must contain only numeric ids that are
            ' valid indices into ReportSettings.Procs.
            With ReportSettings.Procs(CInt(ProcIds(i)))
                If .Heading <> "" Then
                    Count = Count + 1
                    Names(Count) = .Title
                    NumItems = StringSplitter.SplitString(.Heading, StringTable.GetString(37148), Items)
                    For j = 1 To NumItems
                        If Items(j) <> "" Then
                            Count = Count + 1
                            Names(Count) = Items(j)
                        End If
                    Next j
                End If
            End With
        Next i

        ' Trims Names to the filled length so the sort does not include empty slots.
        ReDim Preserve Names(Count)
        ' Names(0) is never filled and stays Nothing, which the default comparer sorts first, so
        ' indices 1 to Count hold the sorted names.
        Array.Sort(Names)

        Table(0, Col) = Header
        LastName = ""
        RowCount = 0
        For i = 1 To Count
            ' Compares each name with the last one written, ignoring case, so repeats next to each
            ' other after sorting are written once using the first spelling. For example, Alpha,
            ' alpha, Beta becomes Alpha, Beta and RowCount is 2.
            If UCase(Names(i)) <> UCase(LastName) Then
                LastName = Names(i)
                RowCount = RowCount + 1
                Table(RowCount, Col) = LastName
            End If
        Next i

        If RowCount > MaxRows Then
            MaxRows = RowCount
        End If

    End Sub

    ''' <summary>
    ''' Switches the shared tooltip helper on; SetFlagOff switches it off.
    ''' </summary>
    Private Sub SetFlagOn(ByVal sender As Object, ByVal e As EventArgs)
        ToolTipHelper.Active = True
    End Sub

    Private Sub SetFlagOff(ByVal sender As Object, ByVal e As EventArgs)
        ToolTipHelper.Active = False
    End Sub

    ''' <summary>
    ''' Clears the check marks on the list, tiles and icons menu items.
    ''' </summary>
    Private Sub UncheckMenuItems()
        GetListMenuItem().Checked = False
        GetTilesMenuItem().Checked = False
        GetIconsMenuItem().Checked = False
    End Sub

    ''' <summary>
    ''' Wires click handlers and re-renders button images through DpiScaler. Each call adds another
    ''' handler, so running it twice would make one click run ButtonClick twice.
    ''' </summary>
    Private Sub InitializeButtons()

        Dim b As ButtonOrange
        Dim c As Control

        ' Only ButtonOrange controls placed directly in ContentPanel are found; buttons nested
        ' inside other containers are not.
        For Each c In ContentPanel.Controls
            If TypeOf c Is ButtonOrange Then
                b = DirectCast(c, ButtonOrange)
                AddHandler b.Click, AddressOf ButtonClick
                ' Only buttons that already have an image are re-rendered, so buttons with no
                ' image are left unchanged.
                If Not b.Image Is Nothing Then
                    b.Image = DpiScaler.ApplyOpacity(b.Image, 1, True)
                End If
            End If
        Next
        AddHandler GetAboutButton().Click, AddressOf ButtonClick
        AddHandler GetSaveButton().Click, AddressOf ButtonClick
        AddHandler GetOpenButton().Click, AddressOf ButtonClick
        AddHandler GetNewButton().Click, AddressOf ButtonClick
        AddHandler GetHomeButton().Click, AddressOf ButtonClick
        GetAboutButton().Image = DpiScaler.ApplyOpacity(GetAboutButton().Image, 1, True)
        GetSaveButton().Image = DpiScaler.ApplyOpacity(GetSaveButton().Image, 1, True)
        GetOpenButton().Image = DpiScaler.ApplyOpacity(GetOpenButton().Image, 1, True)
        AddHandler GetSecondaryButton().Click, AddressOf ButtonClick
        GetSecondaryButton().Image = DpiScaler.ApplyOpacity(GetSecondaryButton().Image, 1, True)

        ' The fifth button is shown only when the license check reports the product as unlicensed.
        GetFifthButton().Visible = Not ReportSettings.Licensing.IsLicensed

        GetFifthButton().Image = DpiScaler.ApplyOpacity(GetFifthButton().Image, 1, True)
        GetTertiaryButton().Image = DpiScaler.ApplyOpacity(GetTertiaryButton().Image, 1, True)
        AddHandler GetFifthButton().Click, AddressOf ButtonClick
        AddHandler GetTertiaryButton().Click, AddressOf ButtonClick

        RecentButton.Image = DpiScaler.ApplyOpacity(RecentButton.Image, 1, True)
        FavoritesButton.Image = DpiScaler.ApplyOpacity(FavoritesButton.Image, 1, True)
        CurrentButton.Image = DpiScaler.ApplyOpacity(CurrentButton.Image, 1, True)
        ' The three drop-down buttons are handled by MenuSetup rather than by ButtonClick.
        AddHandler RecentButton.Click, AddressOf MenuSetup.HandleRecentDropDown
        AddHandler FavoritesButton.Click, AddressOf MenuSetup.HandleFavoritesDropDown
        AddHandler CurrentButton.Click, AddressOf MenuSetup.HandleDropDownButtonOrangeSelected
        GetActionButton().Image = DpiScaler.ApplyOpacity(GetActionButton().Image, 1, True)
        ' Text is centered only after all images are set.
        DpiScaler.CenterPanelText(ContentPanel)
    End Sub

End Class
End Namespace
