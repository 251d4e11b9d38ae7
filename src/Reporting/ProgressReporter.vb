Namespace Reporting
''' <summary>
''' Keeps the windows responsive during long runs, places and shows forms, and holds the small
''' text, unit and sampling helpers that the procedures share.
''' </summary>
Module ProgressReporter

    ''' <summary>
    ''' How a dialog is placed over the form that opens it. The values are fixed.
    ''' </summary>
    Public Enum DialogKind
        CenterOwner = 0
        Registration = 1
        Help = 2
        Information = 3
    End Enum

#Region "Events and forms"

    ''' <summary>
    ''' Lets queued window messages run (repaints, a click on Stop) during a long calculation.
    ''' </summary>
    Public Sub DoEvents()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Shows a procedure's window, restored and in front.
    ''' </summary>
    Public Sub DisplayForm(ByVal frm As Form)
        If frm Is Nothing Then Exit Sub
        If Not frm.Visible Then frm.Show()
        RestoreWindow(frm)
        frm.BringToFront()
        frm.Activate()
    End Sub

    Public Sub RestoreWindow(ByVal frm As Form)
        If frm.WindowState = FormWindowState.Minimized Then frm.WindowState = FormWindowState.Normal
    End Sub

    ''' <summary>
    ''' Places dialog over owner: centred for CenterOwner, Registration and Help, at the owner's
    ''' top left for Information.
    ''' </summary>
    Public Sub PositionDialog(ByVal kind As DialogKind, ByVal owner As Form, ByVal dialog As Form)
        Dim area As Rectangle
        dialog.StartPosition = FormStartPosition.Manual
        If owner Is Nothing Then
            area = Screen.PrimaryScreen.WorkingArea
        Else
            area = owner.Bounds
        End If
        Select Case kind
            Case DialogKind.Information
                dialog.Location = New Point(area.Left + 20, area.Top + 20)
            Case Else
                dialog.Location = New Point(area.Left + (area.Width - dialog.Width) \ 2, area.Top + (area.Height - dialog.Height) \ 2)
        End Select
        KeepOnScreen(dialog)
    End Sub

    ''' <summary>
    ''' Places dialog over owner and shows it modally.
    ''' </summary>
    Public Sub OpenDialog(ByVal kind As DialogKind, ByVal owner As Form, ByVal dialog As Form)
        PositionDialog(kind, owner, dialog)
        dialog.ShowDialog(owner)
    End Sub

    ''' <summary>
    ''' Places an information window over the previous form, as a tooltip-like box.
    ''' </summary>
    Public Sub ChangeFrmToTT(ByVal kind As DialogKind, ByVal previous As Form, ByVal frm As Form)
        frm.ShowInTaskbar = False
        PositionDialog(kind, previous, frm)
    End Sub

    ''' <summary>
    ''' Places the options dialog over owner and opens it on page optionType.
    ''' </summary>
    Public Sub PlaceOptionsDialog(ByRef optionType As Integer, ByVal owner As Form, ByVal dialog As Form)
        PositionDialog(DialogKind.CenterOwner, owner, dialog)
        SelectPage(dialog, optionType)
    End Sub

    ''' <summary>
    ''' Places dialog at the top left (mode 1) or the centre (other modes) of the control it
    ''' belongs to.
    ''' </summary>
    Public Sub PlaceDialog(ByVal mode As Integer, ByVal owner As Control, ByVal dialog As Form)
        Dim area As Rectangle
        dialog.StartPosition = FormStartPosition.Manual
        If owner Is Nothing Then
            area = Screen.PrimaryScreen.WorkingArea
        Else
            area = owner.RectangleToScreen(owner.ClientRectangle)
        End If
        If mode = 1 Then
            dialog.Location = New Point(area.Left + 10, area.Top + 10)
        Else
            dialog.Location = New Point(area.Left + (area.Width - dialog.Width) \ 2, area.Top + (area.Height - dialog.Height) \ 2)
        End If
        KeepOnScreen(dialog)
    End Sub

    Private Sub KeepOnScreen(ByVal frm As Form)
        Dim area As Rectangle = Screen.FromPoint(frm.Location).WorkingArea
        Dim x As Integer = Math.Max(area.Left, Math.Min(frm.Left, area.Right - frm.Width))
        Dim y As Integer = Math.Max(area.Top, Math.Min(frm.Top, area.Bottom - frm.Height))
        frm.Location = New Point(x, y)
    End Sub

    Private Sub SelectPage(ByVal frm As Control, ByVal page As Integer)
        For Each c As Control In frm.Controls
            If TypeOf c Is TabControl Then
                With CType(c, TabControl)
                    If page >= 0 And page < .TabCount Then .SelectedIndex = page
                End With
                Exit Sub
            End If
            SelectPage(c, page)
        Next
    End Sub

    ''' <summary>
    ''' Keeps the left pane of a panel window at width distance (never below 0 or past the
    ''' window).
    ''' </summary>
    Public Sub SetSplitContainer(ByVal distance As Integer, ByVal splitter As SplitContainer)
        Dim most As Integer = splitter.Width - splitter.Panel2MinSize - splitter.SplitterWidth
        If most < splitter.Panel1MinSize Then Exit Sub
        splitter.SplitterDistance = Math.Max(splitter.Panel1MinSize, Math.Min(distance, most))
    End Sub

#End Region

#Region "Lists"

    ''' <summary>
    ''' Turns auto-completion on for a combo box whose entry names a source (nonzero), taking the
    ''' suggestions from its own items.
    ''' </summary>
    Public Sub SetupAutoCompleteCombobox(ByVal box As ComboBox, ByVal source As Integer)
        If source = 0 Then
            box.AutoCompleteMode = AutoCompleteMode.None
            box.AutoCompleteSource = AutoCompleteSource.None
        Else
            box.AutoCompleteSource = AutoCompleteSource.ListItems
            box.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        End If
    End Sub

    ''' <summary>
    ''' Sets the check of the selected item (1 checked, 0 unchecked) and moves the selection to
    ''' the next item. An index of -1 (nothing selected) changes nothing.
    ''' </summary>
    Public Sub NextCheck(ByVal box As CheckedListBox, ByVal index As Integer, ByVal state As Integer)
        If index < 0 Or index >= box.Items.Count Then Exit Sub
        box.SetItemChecked(index, state <> 0)
        If index + 1 < box.Items.Count Then box.SelectedIndex = index + 1
    End Sub

    ''' <summary>
    ''' Refills a variable list from the names of list number: name i goes to position used(i)
    ''' and is checked when used(i) is 1. Arrays are read from index 1.
    ''' </summary>
    Public Sub SetListIndexes(ByVal box As CheckedListBox, ByVal number As Integer, ByVal used() As Integer, ByVal position() As Integer)
        Dim names() As String = New String(0) {}
        Dim count As Integer = StringSplitter.GetVariableNames(number, names)
        Dim order(count) As Integer
        Dim i As Integer, p As Integer
        For i = 1 To count
            p = i
            If position IsNot Nothing AndAlso i <= UBound(position) Then p = position(i)
            If p < 1 Or p > count OrElse order(p) <> 0 Then p = Array.IndexOf(order, 0, 1)
            order(p) = i
        Next
        box.BeginUpdate()
        box.Items.Clear()
        For p = 1 To count
            i = order(p)
            box.Items.Add(names(i), used IsNot Nothing AndAlso i <= UBound(used) AndAlso used(i) = 1)
        Next
        box.EndUpdate()
    End Sub

    ''' <summary>
    ''' Sizes the group sections for at least numGroups groups, each with room for maxGroupVars
    ''' grouping variables (index 0 unused in both), and keeps the names the groups hold: the rose
    ''' plots call it after the report's tables have named them.
    ''' </summary>
    Public Sub ResizeGroups(ByVal numGroups As Integer, ByVal maxGroupVars As Integer, ByVal groupVars() As Integer, ByVal numGroupVars As Integer, ByRef sections() As ReportTypes.SectionInfo)
        Dim g As Integer
        Dim n As Integer = Math.Max(1, Math.Max(maxGroupVars, numGroupVars))
        If sections Is Nothing OrElse UBound(sections) < numGroups Then ReDim Preserve sections(numGroups)
        For g = 1 To UBound(sections)
            With sections(g)
                If .Labels Is Nothing OrElse UBound(.Labels) < n Then ReDim Preserve .Labels(n)
                ReDim .VNum(n)
                For i As Integer = 1 To Math.Min(n, numGroupVars)
                    If groupVars IsNot Nothing AndAlso i <= UBound(groupVars) Then .VNum(i) = groupVars(i)
                Next
            End With
        Next
    End Sub

#End Region

#Region "Text"

    ''' <summary>
    ''' Right-aligns text in a field of width characters; longer text is kept whole.
    ''' </summary>
    Public Function AddSpaces(ByVal text As String, ByVal width As Integer) As String
        If Len(text) >= width Then Return text
        Return Space(width - Len(text)) & text
    End Function

    ''' <summary>
    ''' Pads or cuts text to exactly width characters, so the columns after it line up.
    ''' </summary>
    Public Function FitWidth(ByVal text As String, ByVal width As Integer) As String
        Return Left(text & Space(Math.Max(width, 0)), Math.Max(width, 0))
    End Function

    ''' <summary>
    ''' Cuts text to at most width characters.
    ''' </summary>
    Public Function FitToWidth(ByVal text As String, ByVal width As Integer) As String
        Return Left(text, Math.Max(width, 0))
    End Function

    Public Function Truncate(ByVal text As String, ByVal width As Integer) As String
        Return FitToWidth(text, width)
    End Function

    Public Function LimitLength(ByVal text As String, ByVal width As Integer) As String
        Return FitToWidth(text, width)
    End Function

    Public Function FitText(ByVal text As String, ByVal width As Integer) As String
        Return FitToWidth(text, width)
    End Function

    Public Function Abbreviate(ByVal text As String, ByVal width As Integer) As String
        Return FitToWidth(text, width)
    End Function

    ''' <summary>
    ''' Turns tabs and line breaks into spaces and cuts the result to width characters, so the
    ''' text fits one table cell.
    ''' </summary>
    Public Function MakePrintable(ByVal text As String, ByVal width As Integer) As String
        Dim chars() As Char = If(text, "").ToCharArray()
        For i As Integer = 0 To chars.Length - 1
            If Char.IsControl(chars(i)) Then chars(i) = " "c
        Next
        Return FitToWidth(New String(chars), width)
    End Function

    ''' <summary>
    ''' Breaks text into lines of at most width characters, at spaces where it can.
    ''' </summary>
    Public Function WrapText(ByVal text As String, ByVal width As Integer) As String
        Dim result As New Text.StringBuilder
        Dim rest As String = If(text, "")
        Dim cut As Integer
        Do While Len(rest) > width And width > 0
            cut = InStrRev(rest, " ", width + 1)
            If cut <= 1 Then cut = width + 1
            result.Append(RTrim(Left(rest, cut - 1))).Append(vbCrLf)
            rest = LTrim(Mid(rest, cut))
        Loop
        Return result.Append(rest).ToString()
    End Function

#End Region

#Region "Units"

    Private Function ScreenDpiX() As Single
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            Return g.DpiX
        End Using
    End Function

    Private Function ScreenDpiY() As Single
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            Return g.DpiY
        End Using
    End Function

    Public Function InchesToPixels(ByVal inches As Double) As Double
        Return inches * ScreenDpiX()
    End Function

    Public Function ToPixels(ByVal inches As Double) As Double
        Return InchesToPixels(inches)
    End Function

    Public Function PixelsToInches(ByVal pixels As Integer) As Double
        Return pixels / ScreenDpiX()
    End Function

    ''' <summary>
    ''' A line height in pixels as inches, so 1 / ToLineUnits gives lines per inch.
    ''' </summary>
    Public Function ToLineUnits(ByVal pixels As Integer) As Double
        Return pixels / ScreenDpiY()
    End Function

    Public Function TwipsToPixelsX(ByVal twips As Integer) As Double
        Return twips * ScreenDpiX() / 1440
    End Function

    Public Function TwipsToPixelsY(ByVal twips As Integer) As Double
        Return twips * ScreenDpiY() / 1440
    End Function

    ''' <summary>
    ''' A width in inches as whole twips (1440 to the inch), the unit of the report's tab stops.
    ''' </summary>
    Public Function InchesToTwips(ByVal value As Double) As Single
        Return CSng(Math.Round(value * 1440))
    End Function

#End Region

#Region "Dates"

    ''' <summary>
    ''' A date written in format (or, failing that, in the current culture) as its day number;
    ''' 0 when the text is no date.
    ''' </summary>
    Public Function DateToNumber(ByVal text As String, ByVal format As String) As Double
        Dim d As Date
        If Date.TryParseExact(Trim(text), format, Globalization.CultureInfo.CurrentCulture, Globalization.DateTimeStyles.None, d) _
            OrElse Date.TryParse(Trim(text), d) Then Return d.ToOADate()
        Return 0
    End Function

    ''' <summary>
    ''' Splits a day number into month (1 to 12), day and year counted from 1900, so that
    ''' year * 12 + month counts months.
    ''' </summary>
    Public Sub SplitDate(ByVal dayNumber As Double, ByRef month As Double, ByRef day As Double, ByRef year As Double)
        Dim d As Date = Date.FromOADate(dayNumber)
        month = d.Month
        day = d.Day
        year = d.Year - 1900
    End Sub

#End Region

#Region "Sampling"

    ''' <summary>
    ''' A bootstrap sample: indices(1 to n) drawn from 1 to n with replacement.
    ''' </summary>
    Public Sub DrawSample(ByVal n As Integer, ByRef indices() As Integer)
        ReDim indices(n)
        For i As Integer = 1 To n
            indices(i) = Math.Min(n, CInt(Int(Rnd() * n)) + 1)
        Next
    End Sub

    Public Sub FillSampleArray(ByVal n As Integer, ByRef indices() As Integer)
        DrawSample(n, indices)
    End Sub

    ''' <summary>
    ''' A random order of 1 to n in order(1 to n).
    ''' </summary>
    Public Sub ShuffleIndices(ByVal n As Integer, ByRef order() As Integer)
        Dim i As Integer, j As Integer, t As Integer
        ReDim order(n)
        For i = 1 To n
            order(i) = i
        Next
        For i = n To 2 Step -1
            j = Math.Min(i, CInt(Int(Rnd() * i)) + 1)
            t = order(i) : order(i) = order(j) : order(j) = t
        Next
    End Sub

    Public Sub RandomPerm(ByVal n As Integer, ByRef order() As Integer)
        ShuffleIndices(n, order)
    End Sub

#End Region

#Region "Distinct values"

    ''' <summary>
    ''' Sorts values(1 to count) and merges equal ones: distinct(1 to n) ascending, freqs(1 to n)
    ''' the summed weights, cumulative(1 to n) the running total of those weights.
    ''' </summary>
    Private Sub Tabulate(ByVal count As Integer, ByVal values() As Double, ByVal weights() As Double, ByRef n As Integer,
                         ByRef distinct() As Double, ByRef freqs() As Double, ByRef cumulative() As Double)
        Dim keys(Math.Max(count - 1, 0)) As Double
        Dim w(Math.Max(count - 1, 0)) As Double
        Dim i As Integer
        For i = 1 To count
            keys(i - 1) = values(i)
            w(i - 1) = If(weights Is Nothing, 1.0, weights(i))
        Next
        If count > 1 Then Array.Sort(keys, w)
        n = 0
        ReDim distinct(count), freqs(count), cumulative(count)
        For i = 0 To count - 1
            If n = 0 OrElse keys(i) <> distinct(n) Then
                n += 1
                distinct(n) = keys(i)
            End If
            freqs(n) += w(i)
        Next
        For i = 1 To n
            cumulative(i) = cumulative(i - 1) + freqs(i)
        Next
        ReDim Preserve distinct(n), freqs(n), cumulative(n)
    End Sub

    Public Sub TabulateValues(ByVal count As Integer, ByVal values() As Double, ByVal freqs() As Double, ByRef n As Integer,
                                   ByRef sorted() As Double, ByRef sortedFreqs() As Double, ByRef cumulative() As Double)
        Tabulate(count, values, freqs, n, sorted, sortedFreqs, cumulative)
    End Sub

    ''' <summary>
    ''' As TabulateValues, with the total weight in place of the running totals.
    ''' </summary>
    Public Sub TabulateWithTotal(ByVal count As Integer, ByVal values() As Double, ByVal weights() As Double, ByRef n As Integer,
                                                 ByRef distinct() As Double, ByRef freqs() As Double, ByRef total As Double)
        Dim cumulative() As Double = Nothing
        Tabulate(count, values, weights, n, distinct, freqs, cumulative)
        total = cumulative(n)
    End Sub

    ''' <summary>
    ''' The distinct values of values(1 to count), ascending, in unique(1 to n).
    ''' </summary>
    Public Sub GetUniqueValues(ByVal count As Integer, ByVal values() As Double, ByRef n As Integer, ByRef unique() As Double)
        Dim freqs() As Double = Nothing, cumulative() As Double = Nothing
        Tabulate(count, values, Nothing, n, unique, freqs, cumulative)
    End Sub

    Public Sub BuildUniqueList(ByVal count As Integer, ByVal values() As Double, ByRef n As Integer, ByRef unique() As Double)
        GetUniqueValues(count, values, n, unique)
    End Sub

#End Region

End Module
End Namespace
