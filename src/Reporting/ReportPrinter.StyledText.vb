' Writes report text into the TX Text Control editor held by ReportSettings.EditorHost, one
' selection insert at a time. FormatValue turns column values into strings. The segment methods
' collect them in a caller-owned STable buffer and flush it through AppendStyledText or
' AppendUnderlinedText, depending on the PrintIndex code. Both append methods keep the last bold,
' underline, colour, font name and size they applied in ReportSettings, so any other code that
' changes selection formatting must update those fields as well, as ApplyStyleSegment does for
' underline. InsertSectionTarget writes a section title and, for first section titles, records a
' document target, a tree node and a PreviousTargets entry.
Imports System.Security.Cryptography

Imports TXTextControl
Imports TXTextControl.DocumentServer
Imports TXTextControl.Barcode
Imports TXTextControl.Tools
Imports RENLEVO

Imports Nevron.Chart
Imports Nevron.Chart.WinForm
Imports Nevron.GraphicsCore
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model

Namespace Reporting
Partial Module ReportPrinter
    ''' <summary>The escape marker a row may carry; a row of only tabs, spaces and markers prints blank.</summary>
    Private Const Esc As String = ChrW(27)

    ''' <summary>
    ''' Forwards to AppendStyledText, passing NewLine explicitly so the optional default of True is
    ''' never used.
    ''' </summary>
    Public Sub WriteStyledText(ByVal s1 As String, ByVal Fi As ReportTypes.CellKind, ByVal NewLine As Boolean)
        AppendStyledText(s1, Fi, NewLine)
    End Sub

    ''' <summary>
    ''' Forwards to AppendUnderlinedText, passing NewLine explicitly.
    ''' </summary>
    Sub WriteUnderlinedText(ByVal s1 As String, ByVal Fi As ReportTypes.CellKind, ByVal NewLine As Boolean)
        AppendUnderlinedText(s1, Fi, NewLine)
    End Sub

    Public Sub AppendStyledText(ByVal S As String, ByVal Fi As ReportTypes.CellKind, Optional ByVal NewLine As Boolean = True)
        ' Limits consecutive %Line% rows. Any other text resets LineCount to 0, and a %Line% row
        ' is dropped while LineCount is 2 or -1. Trace: text, then three %Line% rows, each with
        ' NewLine True, gives LineCount 0, 1 and 2, and the third %Line% row returns here without
        ' being written.
        If Trim(S) <> "%Line%" Then
            ReportSettings.PageLayout.LineCount = 0
        Else
            If ReportSettings.PageLayout.LineCount = 2 Or ReportSettings.PageLayout.LineCount = -1 Then
                Exit Sub
            End If
        End If

        ' The first call takes the Else branch, applies every attribute and sets IsLine, which
        ' seeds the cache. After that, an attribute is sent to the selection only when it differs
        ' from its cached value in ReportSettings.
        If ReportSettings.IsLine Then
            With ReportSettings.EditorHost.textControl1.Selection
                If Fi.inFont.Bold <> ReportSettings.BCurrent Then
                    .Bold = CBool(Fi.inFont.Bold)
                    ReportSettings.BCurrent = Fi.inFont.Bold
                End If

                If Fi.mainText <> ReportSettings.Ca1 Then
                    .ForeColor = Fi.mainText
                    ReportSettings.Ca1 = Fi.mainText
                End If

                If Fi.inFont.FontName <> ReportSettings.FCurrent Then
                    .FontName = Fi.inFont.FontName
                    ReportSettings.FCurrent = Fi.inFont.FontName
                End If

                If Fi.inFont.Size <> ReportSettings.SCurrent Then
                    ' The style holds the size unscaled and the control receives it multiplied by
                    ' 20, so a size of 10 is sent as 200.
                    .FontSize = Fi.inFont.Size * 20
                    ReportSettings.SCurrent = Fi.inFont.Size
                End If


                ' Assigning Selection.Text replaces the current selection with S, using the
                ' attributes set above.
                .Text = S
            End With
        Else
            With ReportSettings.EditorHost.textControl1.Selection
                .Bold = CBool(Fi.inFont.Bold)
                ReportSettings.BCurrent = Fi.inFont.Bold
                .ForeColor = Fi.mainText
                ReportSettings.Ca1 = Fi.mainText
                .FontName = Fi.inFont.FontName
                ReportSettings.FCurrent = Fi.inFont.FontName
                .FontSize = Fi.inFont.Size * 20
                ReportSettings.SCurrent = Fi.inFont.Size
                .Text = S

            End With

            ReportSettings.IsLine = True
        End If

        ReportSettings.PageLayout.IsDelete = False
        ' NewLine only advances the CurrentPage counter and inserts no break character, so S must
        ' already carry its own separator.
        If NewLine Then
            ReportSettings.PageLayout.CurrentPage += 1
            ' Only a %Line% row written with NewLine True counts towards the limit of two checked
            ' at the top.
            If Trim(S) = "%Line%" Then
                ReportSettings.PageLayout.LineCount += 1
                If ReportSettings.PageLayout.LineCount = 0 Then
                    ReportSettings.PageLayout.LineCount = 1
                End If

            End If
        End If

    End Sub
    ''' <summary>
    ''' Uses the same cached-attribute scheme as AppendStyledText and adds underline, which is
    ''' cached in ICurrent. An Underline value of -1 means a single underline and any other value
    ''' means none. It leaves LineCount and IsDelete untouched.
    ''' </summary>
    Public Sub AppendUnderlinedText(ByVal S As String, ByVal Fi As ReportTypes.CellKind, Optional ByVal NewLine As Boolean = True)
        If ReportSettings.IsLine Then
            With ReportSettings.EditorHost.textControl1.Selection
                If Fi.inFont.Bold <> ReportSettings.BCurrent Then
                    .Bold = CBool(Fi.inFont.Bold)
                    ReportSettings.BCurrent = Fi.inFont.Bold
                End If

                If Fi.inFont.Underline <> ReportSettings.ICurrent Then
                    .Underline = If(Fi.inFont.Underline = -1, FontUnderlineStyle.Single, FontUnderlineStyle.None)
                    ReportSettings.ICurrent = Fi.inFont.Underline
                End If

                If Fi.mainText <> ReportSettings.Ca1 Then
                    .ForeColor = Fi.mainText
                    ReportSettings.Ca1 = Fi.mainText
                End If

                If Fi.inFont.FontName <> ReportSettings.FCurrent Then
                    .FontName = Fi.inFont.FontName
                    ReportSettings.FCurrent = Fi.inFont.FontName
                End If

                If Fi.inFont.Size <> ReportSettings.SCurrent Then
                    .FontSize = Fi.inFont.Size * 20
                    ReportSettings.SCurrent = Fi.inFont.Size
                End If


                .Text = S
            End With
        Else
            With ReportSettings.EditorHost.textControl1.Selection
                .Bold = CBool(Fi.inFont.Bold)
                ReportSettings.BCurrent = Fi.inFont.Bold
                .Underline = If(Fi.inFont.Underline = -1, FontUnderlineStyle.Single, FontUnderlineStyle.None)
                ReportSettings.ICurrent = Fi.inFont.Underline
                .ForeColor = Fi.mainText
                ReportSettings.Ca1 = Fi.mainText
                .FontName = Fi.inFont.FontName
                ReportSettings.FCurrent = Fi.inFont.FontName
                .FontSize = Fi.inFont.Size * 20
                ReportSettings.SCurrent = Fi.inFont.Size
                .Text = S

            End With


            ReportSettings.IsLine = True
        End If

        If NewLine Then
            ReportSettings.PageLayout.CurrentPage += 1
        End If
    End Sub


    'for the first line of each section ....
    Public Sub InsertSectionTarget(ByVal PgNO As Long, ByVal STitle As String, ByVal str As String, ByVal fi As ReportTypes.CellKind, ByVal thetype As ReportTypes.HeType)
        Dim ThisTime As Date
        Dim iPos As Integer
        Dim Gx As System.Drawing.Graphics
        Dim Fx As System.Drawing.Font
        Dim StrWidth As Double
        Dim Q As Double
        Dim TB As InputPosition
        Dim TB2 As InputPosition
        ' A main first-section title is padded with "__" until its width reaches Q pixels, which
        ' is taken from GetPageHeightOffset() minus 0.25. The width is measured in the bold
        ' default font at the cell's size. Because the Do loop tests after appending, at least one
        ' "__" is always added. Tabs become spaces first, so the tab added after the loop is the
        ' only one in the title.
        If (thetype.FirstSectionTitle = 1) And ReportSettings.IsMainTitle Then

            Gx = ReportSettings.EditorHost.CreateGraphics()
            Fx = New System.Drawing.Font(ReportSettings.DefaultFonts.Font.FontName, fi.inFont.Size, FontStyle.Bold)
            Q = ProgressReporter.ToPixels(GetPageHeightOffset() - 0.25)
            STitle = Replace(STitle, vbTab, Space(1))
            Do
                STitle = STitle + "__"
                StrWidth = Gx.MeasureString(STitle, Fx).Width
            Loop Until StrWidth >= Q
            STitle = STitle + vbTab
            Fx.Dispose()
            Gx.Dispose()
        End If

        'put the line in the text..

        AppendStyledText(STitle, fi, True)

            'add a bookmark at the line

            ThisTime = DateTime.Now

            Dim Kal As String = str.Trim
            If thetype.FirstSectionTitle = 1 Then
                'use them as a bookmark
                Dim bm As New DocumentTarget("!" & Kal & ThisTime)
                ' The target name is "!", then the trimmed text, then the current time, so the
                ' same title written at different times gets distinct target names. Name keeps the
                ' plain trimmed text that the tree shows.
                bm.Name = Kal


                ' The caret moves back one character, the target is added there, and the caret
                ' returns to iPos. This places the target inside the title just written, and later
                ' text still continues from the original position. With iPos 120, the target is
                ' added at 119.
                iPos = ReportSettings.EditorHost.textControl1.InputPosition.TextPosition


                TB = New InputPosition(iPos - 1)
                ReportSettings.EditorHost.textControl1.InputPosition = TB

                ReportSettings.EditorHost.textControl1.DocumentTargets.Add(bm)

                TB2 = New InputPosition(iPos)
                ReportSettings.EditorHost.textControl1.InputPosition = TB2

                Dim Xx As New TreeNode

                Xx.Text = bm.Name
                Xx.Name = bm.TargetName
                Xx.Tag = bm.Start

                Dim DoNode As Integer

                ' The node is added under the last top-level node of the targets tree, so that
                ' tree must already hold at least one node. Tag keeps the target's start position
                ' for later navigation.
                DoNode = ReportSettings.EditorHost.GetTargetsTreeView().Nodes(ReportSettings.EditorHost.GetTargetsTreeView().Nodes.Count - 1).Nodes.Add(Xx)
                If ReportSettings.EditorHost.GetTargetsTreeView().Nodes(ReportSettings.EditorHost.GetTargetsTreeView().Nodes.Count - 1).IsExpanded Then
                Else
                    ReportSettings.EditorHost.GetTargetsTreeView().Nodes(ReportSettings.EditorHost.GetTargetsTreeView().Nodes.Count - 1).Expand()
                End If

                ' PreviousTargets grows by one on each call, because ReDim Preserve to the old
                ' Length raises the upper bound by one. For example, 3 entries become 4 and the
                ' new name lands at index 3.
                If ReportSettings.EditorHost.PreviousTargets Is Nothing Then
                    ReportSettings.EditorHost.PreviousTargets = New String(0) {}
                    ReportSettings.EditorHost.PreviousTargets(0) = bm.TargetName
                Else
                    ReDim Preserve ReportSettings.EditorHost.PreviousTargets(ReportSettings.EditorHost.PreviousTargets.Length)
                    ReportSettings.EditorHost.PreviousTargets(ReportSettings.EditorHost.PreviousTargets.Length - 1) = bm.TargetName
                End If

            End If
    End Sub


    ''' <summary>
    ''' PrintIndex codes used by the segment methods. OneAndHalf (0) only buffers a column, Double
    ''' (1) flushes the buffer with NewLine True, and Single (2) flushes it with NewLine False.
    ''' AppendSectionHeader compares PrintIndex numerically against Single.
    ''' </summary>
    Public Enum CellKind
        OneAndHalf = 0
        [Double] = 1
        [Single] = 2
    End Enum
    Public Sub AppendSectionHeader(ByRef PrintIndex As Integer, ByRef Pp As Object, ByRef CST As Integer, ByRef CurrentHeType As ReportTypes.HeType)
        Dim Fi As ReportTypes.CellKind
        Dim s As String
        ' Codes 0 and 1 end the text with vbCrLf and write with NewLine False. Codes 2 and above
        ' end it with a tab and write with NewLine True. Only Bold and Italics are set on Fi, so
        ' its other fields keep their default values.
        Select Case PrintIndex
            Case CellKind.OneAndHalf
                s = FormatValue(Pp, CST) + vbCrLf
            Case CellKind.Double
                s = FormatValue(Pp, CST) + vbCrLf
            Case Else
                s = FormatValue(Pp, CST) + vbTab
        End Select

        Fi.inFont.Bold = CurrentHeType.Bold
        Fi.inFont.Italics = CurrentHeType.Italics
        WriteStyledText(s, Fi, (PrintIndex >= CellKind.Single))

    End Sub

    ''' <summary>
    ''' STable is a row buffer that the caller owns and passes ByRef across calls. OneAndHalf only
    ''' appends the value and a tab. Double and Single write the whole buffer with CurrentHeType's
    ''' bold, underline and colour, then clear it.
    ''' </summary>
    Public Sub ApplyStyleSegment(ByVal PrintIndex As CellKind, ByRef STable As String, ByRef Pp As Object, ByRef CST As Integer, ByRef CurrentHeType As ReportTypes.HeType)
        'This will do multiple columns at once.
        Dim Fi As ReportTypes.CellKind
        Dim NoUnderline As ReportTypes.CellKind

        Select Case PrintIndex
            Case CellKind.OneAndHalf
                STable = STable + FormatValue(Pp, CST) + vbTab
            Case CellKind.Double
                Fi.inFont.Bold = CurrentHeType.Bold
                Fi.inFont.Italics = CurrentHeType.Italics
                Fi.inFont.Underline = CurrentHeType.Underline
                ' An unset CurrentHeType.Color, meaning one equal to the default Color, falls back
                ' to ReportSettings.DefaultTextColor.
                Fi.mainText = If(
                    CurrentHeType.Color = Nothing,
                    Color.FromArgb(ReportSettings.DefaultTextColor),
                    CurrentHeType.Color
                )

                STable = STable + FormatValue(Pp, CST) + vbTab
                WriteUnderlinedText(STable, Fi, True)
                ' The underline cache, the local style and the live selection are all reset to no
                ' underline. This keeps ICurrent in step with the control, so the next write
                ' starts without underline.
                ReportSettings.ICurrent = 0
                Fi.inFont.Underline = 0
                ReportSettings.EditorHost.textControl1.Selection.Underline = FontUnderlineStyle.None
                STable = ""

            Case CellKind.Single
                NoUnderline.inFont.Bold = CurrentHeType.Bold
                NoUnderline.inFont.Italics = CurrentHeType.Italics
                NoUnderline.inFont.Underline = CurrentHeType.Underline
                NoUnderline.mainText = If(CurrentHeType.Color = Nothing, Color.FromArgb(ReportSettings.DefaultTextColor), CurrentHeType.Color)
                STable += FormatValue(Pp, CST)
                ' The buffer is written without its separator, and the tab follows as a separate
                ' insert. By then ICurrent and the style's Underline are both 0, so
                ' AppendUnderlinedText leaves underline off and the tab is not underlined.
                WriteUnderlinedText(STable, NoUnderline, False)
                ReportSettings.ICurrent = 0
                NoUnderline.inFont.Underline = 0
                ReportSettings.EditorHost.textControl1.Selection.Underline = FontUnderlineStyle.None
                WriteUnderlinedText(vbTab, NoUnderline, False)

                STable = ""

        End Select
    End Sub


    Public Sub AppendStyledSegment(ByVal PrintIndex As CellKind, ByRef STable As String, ByRef Pp As Object, ByRef CST As Integer, ByRef CurrentHeType As ReportTypes.HeType)
        'This will do multiple columns at once.

        Select Case PrintIndex
            Case CellKind.OneAndHalf
                STable = STable + FormatValue(Pp, CST) + vbTab
            Case CellKind.Double
                Dim Fi As ReportTypes.CellKind
                Fi.inFont.Bold = CurrentHeType.Bold
                Fi.inFont.Italics = CurrentHeType.Italics
                Fi.mainText = If(CurrentHeType.Color = Nothing, Color.FromArgb(ReportSettings.DefaultTextColor), CurrentHeType.Color)
                STable = STable + FormatValue(Pp, CST)

                ' A row counts as blank when nothing is left after trimming spaces and removing
                ' tabs and Esc markers. For example, vbTab & Esc & " " reduces to "", so
                ' WriteBlankLine is called instead of writing the row.
                Dim sa As String = Trim(STable)

                sa = Replace(sa, vbTab, "")
                sa = Replace(sa, Esc, "")

                If sa = "" Then
                        STable = ""
                        WriteBlankLine(CurrentHeType)
                        Exit Sub
                End If

                ' A non-blank row gets a trailing tab and is written with NewLine True, which
                ' advances the CurrentPage counter.
                STable = STable + vbTab
                WriteStyledText(STable, Fi, True)
                STable = ""

            Case CellKind.Single
                Dim NoUnderline As ReportTypes.CellKind
                NoUnderline.inFont.Bold = CurrentHeType.Bold
                NoUnderline.inFont.Italics = CurrentHeType.Italics
                NoUnderline.mainText = If(CurrentHeType.Color = Nothing, Color.FromArgb(ReportSettings.DefaultTextColor), CurrentHeType.Color)

                ' Single writes the buffered columns with NewLine False and without the blank-row
                ' check.
                STable = STable + FormatValue(Pp, CST) + vbTab
                WriteStyledText(STable, NoUnderline, False)
                STable = ""

        End Select
    End Sub

    ''' <summary>
    ''' Returns strings unchanged and returns "" for Empty and Null. Numbers are formatted with an
    ''' empty format string, and any other non-numeric value gives "".
    ''' </summary>
    Function FormatValue(ByVal Pp As Object, ByVal StartSig As Integer) As String
        'converts them to a string to be printed....

        Dim varString As String
        'Select case based on the variable TYPE
        Select Case VarType(Pp)
            Case VariantType.String
                varString = CStr(Pp)

            Case VariantType.Empty     'when cell is empty return a null string.
                varString = ""

            Case VariantType.Null       'Code cause when table character data is empty in database  
                varString = ""
            Case Else
                'the variable is either numeric or some form of non-printable character......
                If IsNumeric(Pp) Then
                    ' The exact value -1.7E+308 prints as an empty string.
                    If Pp <> -1.7E+308 Then
                        Select Case StartSig
                            ' With StartSig 2, the number is narrowed to Single precision before
                            ' formatting. Values of 1.0E+31 or more print as 9.999E+32, so 5E+31
                            ' gives "9.999E+32".
                            Case 2
                                If Pp < 1.0E+31 Then
                                    Return Format(CSng(Pp), "")
                                Else
                                    Return CStr(9.999E+32)
                                End If
                            Case Else
                                ' Any other StartSig formats the value at its own precision.
                                Return Format(Pp, "")
                        End Select
                    Else
                        Return ""
                    End If
                Else
                    Return ""
                End If
        End Select
        Return varString
    End Function



End Module
End Namespace
