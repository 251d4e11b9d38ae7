' Creates and configures the report output windows and keeps the shared page layout in
' ReportSettings in step with them. Forms are stored in ReportSettings slots. ConfigureOutputForm
' then sets page size and margins through ApplyPageSetup and on-screen scale factors through
' CalculateMargins, and only the EditorHost also gets a lines-per-page limit. A report run is
' bracketed by ResetDocument, which clears and disables the editor and suspends its layout, and
' RefreshPageDisplay, which trims an empty last page, re-enables both forms and resumes layout.
' The other helpers set header formatting flags, measure text, grow the section list and track the
' page counter against PageLimit.
Option Strict Off
Option Explicit On

Imports FENBEFEN

Namespace Reporting
Partial Module ReportPrinter
    Dim _lineBuffer() As String

    ''' <summary>
    ''' Builds the two fixed forms, the wide EditorHost first and then the standard primary form,
    ''' each started and then configured for the current paper settings.
    ''' </summary>
    Public Sub InitializeForms()
        CreateSecondaryOutputForm()
        CreatePrimaryOutputForm()
    End Sub


    Public Sub CreatePrimaryOutputForm()
        ReportSettings.PrimaryOutputFrm = New OutputFrm(DpiScaler.MenuState.Standard, 0)
        ReportSettings.PrimaryOutputFrm.StartOutputFrm()
        ConfigureOutputForm(ReportSettings.PrimaryOutputFrm)
    End Sub

    Public Sub CreateSecondaryOutputForm()
        ReportSettings.EditorHost = New OutputFrm(DpiScaler.MenuState.Wide, 0)
        ReportSettings.EditorHost.StartOutputFrm()
        ConfigureOutputForm(ReportSettings.EditorHost)
    End Sub


    ''' <summary>
    ''' Puts a new compact output form into the first empty slot of ReportSettings.OutputFrms,
    ''' scanning indexes 1 to MaxOutputFrms. Slot 0 is never used here, so a return of 0 means no
    ''' slot was free and the user was shown a warning instead. With validateNewOne set, the form is
    ''' kept and shown only if FileOpen reports success; otherwise it is hidden, closed and
    ''' disposed, and the slot index is returned in both cases.
    ''' </summary>
    Public Function AddOutputForm(ByVal validateNewOne As Boolean) As Integer
        Dim Found As Boolean = False
        Dim newOff As Boolean = True
        Dim firstIndex As Integer = 1
        Dim processCount As Integer
        For i As Integer = firstIndex To ReportSettings.MaxOutputFrms
            If ReportSettings.OutputFrms(i) Is Nothing Then
                processCount = i
                newOff = False
                Exit For
            End If
        Next i
        If newOff = True Then
            Dim answer As MsgBoxResult
            answer = MsgBox(StringTable.GetString(556592), MsgBoxStyle.Exclamation, StringTable.GetString(556828))
        Else
            ReportSettings.OutputFrms(processCount) = New OutputFrm(DpiScaler.MenuState.Compact, processCount)
            With ReportSettings.OutputFrms(processCount)
                .StartOutputFrm()
                .ProcNotRunning = True
                If validateNewOne = True Then
                    Found = .FileOpen("", False)
                    If Found = True Then
                        .ShowOutputFrm()
                        ConfigureOutputForm(ReportSettings.OutputFrms(processCount))
                    Else
                        .Hide()
                        .Close()
                        .Dispose()
                    End If
                Else
                    .ShowOutputFrm()
                    ConfigureOutputForm(ReportSettings.OutputFrms(processCount))
                End If

            End With
        End If
        Return processCount
    End Function


    ''' <summary>
    ''' Writes the on-screen scale divisors for the current paper and orientation into the ByRef
    ''' arguments, each base constant multiplied by ImageScaling.ScaleFactor. For example, viewmode
    ''' 0 with A4 portrait and a ScaleFactor of 1.5 gives WidthDivide 0.1455 and HeightDivide about
    ''' 0.18946.
    ''' </summary>
    Public Sub CalculateMargins(ByVal viewmode As Integer, ByRef WidthDivide As Double, ByRef HeightDivide As Double)
        If viewmode = 0 Then
            Select Case ReportSettings.PaperSize
                Case TabKind.Legal
                    If ReportSettings.PageOrientation = AlignmentKind.Portrait Then
                        WidthDivide = 0.1 * ReportSettings.ImageScaling.ScaleFactor
                        HeightDivide = 0.151136 * ReportSettings.ImageScaling.ScaleFactor
                    Else
                        WidthDivide = 0.15644 * ReportSettings.ImageScaling.ScaleFactor
                        HeightDivide = 0.09375 * ReportSettings.ImageScaling.ScaleFactor
                    End If
                Case TabKind.A4
                    If ReportSettings.PageOrientation = AlignmentKind.Portrait Then
                        WidthDivide = 0.097 * ReportSettings.ImageScaling.ScaleFactor
                        HeightDivide = 0.126307 * ReportSettings.ImageScaling.ScaleFactor
                    Else
                        WidthDivide = 0.130739 * ReportSettings.ImageScaling.ScaleFactor
                        HeightDivide = 0.091544 * ReportSettings.ImageScaling.ScaleFactor
                    End If

                Case Else
                    If ReportSettings.PageOrientation = AlignmentKind.Portrait Then
                        WidthDivide = 0.1 * ReportSettings.ImageScaling.ScaleFactor
                        HeightDivide = 0.12 * ReportSettings.ImageScaling.ScaleFactor
                    Else
                        WidthDivide = 0.122917 * ReportSettings.ImageScaling.ScaleFactor
                        HeightDivide = 0.1 * ReportSettings.ImageScaling.ScaleFactor
                    End If
            End Select
        Else
            ' For any viewmode other than 0 only WidthDivide is set, so HeightDivide keeps
            ' whatever value the caller passed in.
            Select Case ReportSettings.PaperSize
                Case TabKind.Legal
                    If ReportSettings.PageOrientation = AlignmentKind.Portrait Then
                        WidthDivide = 0.086 * ReportSettings.ImageScaling.ScaleFactor
                    Else
                        WidthDivide = 0.14 * ReportSettings.ImageScaling.ScaleFactor
                    End If
                Case TabKind.A4
                    If ReportSettings.PageOrientation = AlignmentKind.Portrait Then
                        WidthDivide = 0.083 * ReportSettings.ImageScaling.ScaleFactor
                    Else
                        WidthDivide = 0.117 * ReportSettings.ImageScaling.ScaleFactor
                    End If

                Case Else

                    If ReportSettings.PageOrientation = AlignmentKind.Portrait Then
                        WidthDivide = 0.086 * ReportSettings.ImageScaling.ScaleFactor
                    Else
                        WidthDivide = 0.11 * ReportSettings.ImageScaling.ScaleFactor
                    End If
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Applies body page setup to the form's text control and then derives its scale divisors. Only
    ''' when the form is the EditorHost does it also recompute PageLayout.LinesPerUnit and PageLimit
    ''' and restart CurrentPage at 0.
    ''' </summary>
    Public Sub ConfigureOutputForm(ByRef PrintOutputFrm As OutputFrm)
        ApplyPageSetup(PrintOutputFrm.textControl1, True)
        With PrintOutputFrm.textControl1
            If PrintOutputFrm Is ReportSettings.EditorHost Then
                ' With pagination off, PageLimit is set to a very large count and LinesPerUnit to
                ' 0, so ResetIfLimitReached practically never fires.
                If ReportSettings.PaginateOutput = 0 Then
                    ReportSettings.PageLayout.PageLimit = 21474836
                    ReportSettings.PageLayout.LinesPerUnit = 0
                Else
                    Dim titleFont As Font
                    Dim usableHeight As Double
                    ' Usable height is the page extent minus top and bottom margins, divided by
                    ' 100. For landscape the Width is used instead of the Height. For example, A4
                    ' portrait with both margins at 50 gives (1170 - 50 - 50) / 100 = 10.7.
                    If ReportSettings.PageOrientation = AlignmentKind.Portrait Then
                        usableHeight = (.PageSize.Height - .PageMargins.Top - .PageMargins.Bottom) / 100
                    Else
                        usableHeight = (.PageSize.Width - .PageMargins.Top - .PageMargins.Bottom) / 100
                    End If
                    Dim fontSetting As ScatterPlots.FontType
                    fontSetting.LoadFont(ReportSettings.OutputFont)
                    titleFont = New Font(fontSetting.FontName, fontSetting.Size, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
                    ' Lines per unit starts as the reciprocal of the bold output font's height in
                    ' line units. It is then scaled down in size bands. For a 12 pt font, 11 <= 12
                    ' <= 15, so the value is multiplied by 11/12.
                    ReportSettings.PageLayout.LinesPerUnit = 1 / ProgressReporter.ToLineUnits(titleFont.Height)
                    If (11 <= titleFont.Size) And (titleFont.Size <= 15) Then
                        ReportSettings.PageLayout.LinesPerUnit = ReportSettings.PageLayout.LinesPerUnit * ((titleFont.Size - 1) / titleFont.Size)
                    ElseIf (16 <= titleFont.Size) And (titleFont.Size <= 20) Then
                        ReportSettings.PageLayout.LinesPerUnit = ReportSettings.PageLayout.LinesPerUnit * ((titleFont.Size - 2) / titleFont.Size)
                    ElseIf (21 <= titleFont.Size) And (titleFont.Size <= 25) Then
                        ReportSettings.PageLayout.LinesPerUnit = ReportSettings.PageLayout.LinesPerUnit * ((titleFont.Size - 3) / titleFont.Size)
                    ElseIf (26 <= titleFont.Size) Then
                        ReportSettings.PageLayout.LinesPerUnit = ReportSettings.PageLayout.LinesPerUnit * ((titleFont.Size - 4) / titleFont.Size)
                    End If
                    titleFont.Dispose()
                    ' The limit is usable height times lines per unit, minus one, plus
                    ' ReportSettings.ExtraLines. For example, 10.7 usable with 5 lines per unit
                    ' gives 10.7 * 5 - 1 = 52.5 before ExtraLines is added.
                    ReportSettings.PageLayout.PageLimit = usableHeight * ReportSettings.PageLayout.LinesPerUnit - 1
                    ReportSettings.PageLayout.PageLimit = ReportSettings.PageLayout.PageLimit + ReportSettings.ExtraLines
                End If
                ReportSettings.PageLayout.CurrentPage = 0
            End If

            ' The form's own ViewMode selects the divisor table, and the results land in the
            ' form's WidthDivide and HeightDivide.
            CalculateMargins(PrintOutputFrm.ViewMode, PrintOutputFrm.WidthDivide, PrintOutputFrm.HeightDivide)

            ' A pending page-format change reapplies the current fit state once; the flag is then
            ' cleared so later configure calls skip this step.
            If PrintOutputFrm.PageFormatChanged = True Then
                PrintOutputFrm.SetPageFitState(PrintOutputFrm.PageFit, True)
                PrintOutputFrm.PageFormatChanged = False
            End If

        End With
    End Sub


    ''' <summary>
    ''' Printing forms get uniform 50 margins (BodyOnly False) rather than the asymmetric body
    ''' margins used by output forms.
    ''' </summary>
    Public Sub ConfigurePrintingForm(ByRef PrintingFrm As PrintingFrm)
        ApplyPageSetup(PrintingFrm.textControl1, False)
        CalculateMargins(PrintingFrm.Viewmode, PrintingFrm.WidthDivide, PrintingFrm.HeightDivide)
    End Sub


    ''' <summary>
    ''' Sets page size from PaperSize, where A4, Legal and anything else get their own dimensions,
    ''' and sets orientation from PageOrientation. With BodyOnly, the top margin shrinks from 50 to
    ''' 30 only when pagination is on and at least one of header titles, date or notes is present.
    ''' </summary>
    Public Sub ApplyPageSetup(ByRef PageSetupDlg As TXTextControl.TextControl, Optional ByVal BodyOnly As Boolean = True)

        With PageSetupDlg
            If ReportSettings.PaperSize = TabKind.A4 Then
                .PageSize = New TXTextControl.PageSize(830, 1170)
            ElseIf ReportSettings.PaperSize = TabKind.Legal Then
                .PageSize = New TXTextControl.PageSize(850, 1400)
            Else
                .PageSize = New TXTextControl.PageSize(850, 1100)
            End If

            If ReportSettings.PageOrientation = AlignmentKind.Landscape Then
                .Landscape = True
            Else
                .Landscape = False
            End If
            If BodyOnly = True Then
                .PageMargins.Left = 75
                .PageMargins.Right = 10
                .PageMargins.Bottom = 50
                If (ReportSettings.HeaderTitleCount = 0 And ReportSettings.HeaderDateFlag = 0 And _
                    ReportSettings.HeaderNoteCount = 0) Or ReportSettings.PaginateOutput = 0 Then
                    .PageMargins.Top = 50
                Else
                    .PageMargins.Top = 30
                End If
            Else
                .PageMargins = New TXTextControl.PageMargins(50, 50, 50, 50)
            End If
        End With
    End Sub


    ''' <summary>
    ''' Prepares the EditorHost for a new report run. It disables both the editor and the primary
    ''' form, turns off undo and suspends text layout. RefreshPageDisplay undoes each of these and
    ''' must follow, or both forms stay disabled and layout stays suspended.
    ''' </summary>
    Public Sub ResetDocument(ByRef header As ReportTypes.HeType)
        With ReportSettings.EditorHost
            .ProcNotRunning = False
            ReportSettings.PrimaryOutputFrm.ProcNotRunning = False
            .textControl1.AllowUndo = False
            .TitleLabel.Visible = False
            .NavigationTree.Visible = False
            ' Content is wiped in text mode (WindowMode 0). Otherwise it is wiped only when
            ' OutlineState is 1, which then moves to 2, so a later reset in the same outline state
            ' leaves the text in place.
            If ReportSettings.DocumentInfo.WindowMode = 0 Then
                ' text
                .textControl1.SelectAll()
                .textControl1.Selection.Text = ""
                .textControl1.Selection.Bold = False
                .NavigationTree.Nodes.Clear()
                .textControl1.SendToBack()
                .GetSecondPanel().Dock = System.Windows.Forms.DockStyle.Fill
            ElseIf ReportSettings.DocumentInfo.OutlineState = 1 Then
                ' outline
                .textControl1.SelectAll()
                .textControl1.Selection.Text = ""
                .textControl1.Selection.Bold = False
                .NavigationTree.Nodes.Clear()
                .textControl1.SendToBack()
                .GetSecondPanel().Dock = System.Windows.Forms.DockStyle.Fill
                ReportSettings.DocumentInfo.OutlineState = 2
            End If

            ' Header state and section tracking restart so the next titles are treated as the
            ' first of the report. LastSectionId -1 matches no real section.
            ReportSettings.PageLayout.HeaderState = 0
            header.FirstTopTitle = 1
            header.FirstSectionTitle = 1
            ReportSettings.PageLayout.LastSectionId = -1
            .Enabled = False
            ReportSettings.PrimaryOutputFrm.Enabled = False
            .textControl1.SuspendLayout()
            ReportSettings.OutputReady = False

            ' Stamps the run start as a string and counts this run in ReportCount.
            ReportSettings.ReportStartTime = System.DateTime.Now.ToString()
            ReportSettings.ReportCount += 1
        End With

    End Sub


    ''' <summary>
    ''' Finishes a report run started by ResetDocument. It first tries to drop an empty trailing
    ''' page and then restores view mode, enabled state, visibility, layout, focus and undo. It ends
    ''' by setting OutputReady, after the optional auto-save and show.
    ''' </summary>
    Public Sub RefreshPageDisplay(Optional ByVal BringToFront As Boolean = True)
        Dim ViewMode_Renamed As TXTextControl.ViewMode
        Dim lastPage As TXTextControl.Page
        Dim ex As System.Exception
        With ReportSettings.EditorHost
            ViewMode_Renamed = .textControl1.ViewMode
            ' The view mode is switched temporarily so pages can be read. If the last page is
            ' empty, the two characters just before its start are deleted. Any failure is
            ' swallowed and the original view mode is restored below either way.
            Try
                .textControl1.ViewMode = CType(256, TXTextControl.ViewMode)
                lastPage = .textControl1.GetPages().Item(.textControl1.GetPages().Count)
                If lastPage.Length = 0 Then
                    .textControl1.Select(lastPage.Start - 2, 2)
                    .textControl1.Selection.Text = ""
                End If
            Catch ex
            End Try
            .textControl1.ViewMode = ViewMode_Renamed
            .Enabled = True
            ReportSettings.PrimaryOutputFrm.Enabled = True
            .TitleLabel.Visible = True
            .NavigationTree.Visible = True
            .ProcNotRunning = True
            ReportSettings.PrimaryOutputFrm.ProcNotRunning = True
            .textControl1.ResumeLayout()
            .textControl1.BringToFront()
            Dim dummy As Boolean = .textControl1.Focus
            If ReportSettings.DocumentInfo.WindowMode = 0 Then
                ' text
                .textControl1.InputPosition = New TXTextControl.InputPosition(0)
            End If
            ' The title label shows the input position's page and the total page count, joined by
            ' two table strings.
            .TitleLabel.Text = StringTable.GetString(325972) & CStr(.textControl1.InputPosition.Page) & StringTable.GetString(325985) & CStr(.textControl1.Pages)
            ' Pending UI messages are processed after layout resumes and before the optional
            ' auto-save and show.
            System.Windows.Forms.Application.DoEvents()
            If ReportSettings.AutoSave = True Then
                .SaveOutput(DpiScaler.MenuState.Standard)
            End If
            .textControl1.AllowUndo = True
            If BringToFront = True Then
                If ReportSettings.SilentMode = False Then .ShowOutputFrm()
            End If
            ReportSettings.OutputReady = True
        End With
    End Sub


    ''' <summary>
    ''' Sets header bold and underline flags from 0/1 selectors, using -1 for on. Any other selector
    ''' value leaves that flag unchanged.
    ''' </summary>
    Public Sub ApplyFormatting(ByRef header As ReportTypes.HeType, ByRef Sel_Col As Integer, ByRef Sel_Under As Integer)
        ' Sel_Col=0 -> NORMAL      1 -> BOLD
        ' Sel_Under=0 -> NORMAL   1 -> UNDERLINED

        Select Case Sel_Col
            Case 0
                header.Bold = 0
            Case 1
                header.Bold = -1
        End Select
        Select Case Sel_Under
            Case 0
                header.Underline = 0
            Case 1
                header.Underline = -1
        End Select

    End Sub

    ''' <summary>
    ''' Same 0/1 rule as ApplyFormatting, applied to underline only.
    ''' </summary>
    Public Sub ApplyUnderline(ByRef header As ReportTypes.HeType, ByRef Sel_Under As Integer)
        ' Sel_Under=0 -> NORMAL     1 -> UNDERLINED
        Select Case Sel_Under
            Case 0
                header.Underline = 0
            Case 1
                header.Underline = -1
        End Select

    End Sub


    ''' <summary>
    ''' Returns the rendered width of the text in the editor's font, multiplied by 11 and rounded to
    ''' an integer. An empty string returns 0 without creating a Graphics object.
    ''' </summary>
    Public Function MeasureTextWidth(ByRef TempStr As String) As Integer
        If Len(TempStr) > 0 Then
            Dim g As System.Drawing.Graphics = ReportSettings.EditorHost.CreateGraphics
            MeasureTextWidth = CInt(g.MeasureString(TempStr, ReportSettings.EditorHost.textControl1.Font).Width * 11)
            g.Dispose()
        Else
            MeasureTextWidth = 0
        End If
    End Function


    Public Sub ReserveSectionSlots(ByRef Id As Integer, ByRef SectionId As Integer, ByRef SectionList() As ReportTypes.SectionListType, ByRef SectionLabel() As String)
    End Sub


    ''' <summary>
    ''' Appends one entry by advancing the caller's index and growing the array to that upper bound
    ''' with ReDim Preserve. For example, index 2 becomes 3 and the array keeps elements 0 to 2. UI
    ''' messages are processed first so long runs stay responsive.
    ''' </summary>
    Public Sub AddSectionEntry(ByRef Id As Integer, ByRef SectionId As Integer, ByRef SectionListIndex As Integer, ByRef SectionList() As ReportTypes.SectionListType)
        ProgressReporter.DoEvents()
        SectionListIndex = SectionListIndex + 1
        ReDim Preserve SectionList(SectionListIndex)
        SectionList(SectionListIndex).Id = Id
        SectionList(SectionListIndex).SectionId = SectionId
    End Sub


    ''' <summary>
    ''' Portrait Letter and Legal share 7.5. Any orientation and paper pair not listed returns 0.
    ''' </summary>
    Public Function GetPageHeightOffset() As Double
        ' Font Size
        Select Case ReportSettings.PageOrientation
            Case AlignmentKind.Portrait
                Select Case ReportSettings.PaperSize
                    Case TabKind.A4
                        GetPageHeightOffset = 7.3
                    Case TabKind.Letter, TabKind.Legal
                        GetPageHeightOffset = 7.5
                End Select
            Case AlignmentKind.Landscape
                Select Case ReportSettings.PaperSize
                    Case TabKind.A4
                        GetPageHeightOffset = 10.7
                    Case TabKind.Legal
                        GetPageHeightOffset = 13
                    Case TabKind.Letter
                        GetPageHeightOffset = 10
                End Select
        End Select
    End Function


    ''' <summary>
    ''' Replaces the caller's title with a fresh default instance, clearing every field at once.
    ''' </summary>
    Public Sub ResetPageTitle(ByRef PageTitle As ReportTypes.PageTitleType)
        Dim EmptyPageTitle As New ReportTypes.PageTitleType
        PageTitle = EmptyPageTitle
    End Sub

    ''' <summary>
    ''' When CurrentPage exactly equals PageLimit, both the shared counter and the caller's NewPage
    ''' restart at 0. Any other value leaves them alone.
    ''' </summary>
    Public Sub ResetIfLimitReached(ByRef NewPage As Integer)
        If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then
            ReportSettings.PageLayout.CurrentPage = 0
            NewPage = 0
        End If
    End Sub

End Module
End Namespace
