' Turns one column of parameter values into chart title strings and axis labels for a scatter
' plot, and picks parameter indices by size. Each title builder makes a first part from the Y, X
' and group labels, then a conditioning part that lists every other parameter row with its label
' and formatted value. It then adds tail and test-name text, trims to 80 characters and joins the
' parts; results go only into Sp.Labels. Rows holding -1.7E+308 are left out of titles, and the
' small helpers pass that value through or map it to zero. Text comes from StringTable by numeric
' key.
Imports System.Math

Namespace Reporting
Module ChartTitleBuilder

    ''' <summary>
    ''' Returns Value unchanged unless Id is the power row. For that row, PowerDisplay 0 keeps Value
    ''' and 1 returns 1 - Value through OneMinusOrNegOne (0.2 gives 0.8). Any other PowerDisplay
    ''' leaves Result at its default of 0.0.
    ''' </summary>
    Function SelectAdjustedValue(ByVal Id As Integer, _
                                 ByVal PowerId As Integer, _
                                 ByVal PowerDisplay As Integer, _
                                 ByVal Value As Double) As Double
        Dim Result As Double

        If Id = PowerId Then
            Select Case PowerDisplay
                Case 0
                    Result = Value
                Case 1
                    Result = OneMinusOrNegOne(Value)
            End Select
        Else
            Result = Value
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Gives 1 - Value, except that -1.7E+308 comes back unchanged rather than becoming 1 +
    ''' 1.7E+308. Example: 0.05 gives 0.95.
    ''' </summary>
    Function OneMinusOrNegOne(ByVal Value As Double) As Double
        Dim Result As Double

        If Value <> -1.7E+308 Then
            Result = 1.0 - Value
        Else
            Result = -1.7E+308
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Returns Value as is, but maps -1.7E+308 to 0.0 so callers can add or plot it without the
    ''' extreme value.
    ''' </summary>
    Function ValueOrZero(ByVal Value As Double) As Double
        Dim Result As Double

        If Value <> -1.7E+308 Then
            Result = Value
        Else
            Result = 0.0
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Combines the two helpers above: 1 - Value for ordinary input and 0.0 for -1.7E+308. Example:
    ''' 0.3 gives 0.7.
    ''' </summary>
    Function OneMinusOrZero(ByVal Value As Double) As Double
        Dim Result As Double

        If Value <> -1.7E+308 Then
            Result = 1.0 - Value
        Else
            Result = 0.0
        End If
        Return Result
    End Function

    Sub PickTopTwoIndices(ByVal NumBetween As Integer, _
                          ByRef IdBeta() As Integer, _
                          ByRef IdLarge As Integer, _
                          ByRef IdSmall1 As Integer, _
                          ByRef IdSmall2 As Integer, _
                          Optional ByVal IdSmall1Last As Integer = 0)
        ' If both small indices were already chosen by the caller, there is nothing left to fill
        ' and no ByRef argument is changed.
        If (IdSmall1 > 0) And (IdSmall2 > 0) Then Exit Sub

        Dim MaxBetween As Integer
        Dim MaxBetweenId As Integer
        Dim Max2Between As Integer
        Dim Max2BetweenId As Integer

        MaxBetween = 0
        Max2Between = 0
        MaxBetweenId = 0
        Max2BetweenId = 0

        ' Single pass over rows 1..NumBetween that tracks the largest and second-largest IdBeta
        ' values, skipping rows already taken as IdLarge, IdSmall1 or IdSmall2. IdBeta must have
        ' an element at every index up to NumBetween. Only values above 0 can be picked, so ids
        ' stay 0 when no candidate is positive. Example: IdBeta(1..3) = 5, 9, 7 with none excluded
        ' gives MaxBetweenId 2 and Max2BetweenId 3.
        For I As Integer = 1 To NumBetween
            If (Not I = IdLarge) And (Not I = IdSmall1) And (Not I = IdSmall2) Then    'Exclude Sm2, and the beta conditioned on
                ' The comparison is strict, so on a tie for the maximum the earlier row keeps
                ' first place. A later equal value can still become the runner-up.
                If MaxBetween < IdBeta(I) Then
                    ' The old maximum moves down to second place only when it beats the current
                    ' runner-up. In the 5, 9, 7 example, 5 becomes runner-up when 9 arrives and is
                    ' later replaced by 7.
                    If (Max2Between < MaxBetween) Then
                        Max2Between = MaxBetween
                        Max2BetweenId = MaxBetweenId
                    End If
                    MaxBetween = IdBeta(I)
                    MaxBetweenId = I
                ElseIf Max2Between < IdBeta(I) Then
                    Max2Between = IdBeta(I)
                    Max2BetweenId = I
                End If
            End If
        Next I

        ' Fills only the slots that are still 0. When IdSmall1Last is set and the new maximum
        ' equals it, the order is swapped. The runner-up goes to IdSmall1 and the maximum to
        ' IdSmall2, so IdSmall1 does not repeat its previous value.
        If IdSmall1 = 0 Then
            If IdSmall1Last > 0 Then
                If (MaxBetweenId = IdSmall1Last) Then
                    IdSmall1 = Max2BetweenId
                    If IdSmall2 = 0 Then
                        IdSmall2 = MaxBetweenId
                    End If
                Else
                    IdSmall1 = MaxBetweenId
                    If IdSmall2 = 0 Then
                        IdSmall2 = Max2BetweenId
                    End If
                End If
            Else
                IdSmall1 = MaxBetweenId
                If IdSmall2 = 0 Then
                    IdSmall2 = Max2BetweenId
                End If
            End If
        Else
            ' IdSmall1 was supplied, so only IdSmall2 may be filled, and it takes the largest
            ' remaining row.
            If IdSmall2 = 0 Then
                IdSmall2 = MaxBetweenId
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets two fixed fields on Chart. Id, Plot and Cells are accepted but not read or written
    ''' here.
    ''' </summary>
    Sub ConfigureChartOptions(ByRef Id As Integer, _
                              ByRef Chart As ReportTypes.PassChartType, _
                              ByRef Plot As ReportTypes.PassPlotType, _
                              ByRef Cells() As ReportTypes.CellRecord)
        Chart.Interactive = 25
        Chart.PowerDisplay = 26
    End Sub

    ''' <summary>
    ''' Builds the full title, its two parts and the axis labels into Sp.Labels. All other arguments
    ''' are ByVal, so Sp is the only output. IdY, IdX and IdG must be valid indices into Labels and
    ''' NumGrps, and rows 1..Plot.NP must exist in RealDigits for column WithCol.
    ''' </summary>
    Sub BuildTitle(ByVal T As ReportTypes.PassChartTitlesType, _
                   ByVal WithCol As Integer, _
                   ByVal NumGrps() As Integer, _
                   ByVal FmtId() As Integer, _
                   ByVal IdY As Integer, _
                   ByVal IdX As Integer, _
                   ByVal IdG As Integer, _
                   ByVal RealDigits(,) As Double, _
                   ByVal Labels() As String, _
                   ByRef Sp As ScatterPlots.SpInParmsType, _
                   ByVal Plot As ReportTypes.PassPlotType)

        Dim IdGrp As Integer
        Dim StrMaxSize As Integer = 80
        Dim Title As String
        Dim TStr1 As String
        Dim TStr2 As String
        Dim WithCount As Integer
        Dim WithStr As String

        ' WithStr is a joining word placed between the two title parts, and WithCount is the
        ' number of trailing characters compared with it later. The trailing-word check further
        ' down only matches when WithCount equals Len(WithStr).
        Select Case T.WithFlag
            Case 3
                WithStr = StringTable.GetString(352751)
                WithCount = 3
            Case 2
                WithStr = StringTable.GetString(233986)
                WithCount = 1
            Case 1
                WithStr = StringTable.GetString(560741)
                WithCount = 5
            Case Else
                WithStr = StringTable.GetString(352805)
                WithCount = 4
        End Select

        'First establish TStr1, which is the first part of the title.
        Title = ""
        ' With a single group the group row is not excluded from the conditioning loop (IdGrp = 0
        ' matches no row) and the group label is not shown. With several groups its label joins
        ' the first part, but only when that label is non-empty.
        If NumGrps(IdG) = 1 Then
            IdGrp = 0
            Title = Labels(IdY) & StringTable.GetString(560752) & Labels(IdX) & StringTable.GetString(50054)
        Else
            IdGrp = IdG
            Title = Labels(IdY) & StringTable.GetString(560752) & Labels(IdX)
            If Len(Labels(IdG)) > 0 Then
                Title = Title & StringTable.GetString(560761) & Labels(IdG) & StringTable.GetString(50054)
            End If
        End If
        ' A lead string, when flagged, goes in front of the Y/X text and is kept inside TStr1.
        If T.LeadFlag = 1 Then
            Title = T.LeadStr & StringTable.GetString(50054) & Title
        End If

        TStr1 = Title
        TStr2 = ""
        Title = ""

        Dim I As Integer
        Dim PctVal As Double
        Dim PctStr As Object
        Dim L As Double
        '
        For I = 1 To Plot.NP                                        '2nd part of title, the conditioning part.
            ' A row is listed only when it is not the group, Y or X row and its value in column
            ' WithCol is not -1.7E+308. Each listed row adds a separator, its label, a second
            ' fixed string and then its value.
            If (Not I = IdGrp) And (Not I = IdY) And (Not I = IdX) And (Not RealDigits(I, WithCol) = -1.7E+308) Then
                If Len(Labels(I)) > 0 Then       'Don't display anything if the label is missing.
                    Title = Title & StringTable.GetString(50054) & Labels(I) & StringTable.GetString(231553)
                    ' The power row is checked first, so its value goes through the PowerDisplay
                    ' choice even if KFlag, MFlag or ARatio also name that row.
                    If I = Plot.PowerId Then
                        If Plot.PowerDisplay = 0 Then                      'Power displayed as a power value, not 1-Beta
                            Title = Title & ValueFormatter.FormatValue(RealDigits(I, WithCol), ReportSettings.FormatStrings(FmtId(I)))
                        Else
                            Title = Title & ValueFormatter.FormatValue(1.0 - RealDigits(I, WithCol), ReportSettings.FormatStrings(FmtId(I)))
                        End If
                    ElseIf T.KFlag = I Then
                        If RealDigits(T.Kjt, WithCol) < 0.0 Then
                            If RealDigits(T.Kjt, WithCol) = -1 Then
                                Title = Title & T.KStr
                            ElseIf (Abs(RealDigits(T.Kjt, WithCol)) = Int(Abs(RealDigits(T.Kjt, WithCol)))) Then
                                Title = Title & ValueFormatter.FormatValue(Abs(RealDigits(T.Kjt, WithCol)), ReportSettings.FormatStrings(0)) & T.KStr
                            Else
                                Title = Title & ValueFormatter.FormatValue(Abs(RealDigits(T.Kjt, WithCol)), ReportSettings.FormatStrings(FmtId(T.KFmt))) & T.KStr
                            End If
                        Else
                            Title = Title & ValueFormatter.FormatValue(RealDigits(I, WithCol), ReportSettings.FormatStrings(FmtId(I)))
                        End If
                    ElseIf T.MFlag = I Then
                        ' Same pattern as the K row, but driven by row T.Mjt and ending with MStr.
                        ' Its fractional case is formatted through FmtId(T.KFmt).
                        If RealDigits(T.Mjt, WithCol) < 0.0 Then
                            If RealDigits(T.Mjt, WithCol) = -1 Then
                                Title = Title & T.MStr
                            ElseIf (Abs(RealDigits(T.Mjt, WithCol)) = Int(Abs(RealDigits(T.Mjt, WithCol)))) Then
                                Title = Title & ValueFormatter.FormatValue(Abs(RealDigits(T.Mjt, WithCol)), ReportSettings.FormatStrings(0)) & T.MStr
                            Else
                                Title = Title & ValueFormatter.FormatValue(Abs(RealDigits(T.Mjt, WithCol)), ReportSettings.FormatStrings(FmtId(T.KFmt))) & T.MStr
                            End If
                        Else
                            Title = Title & ValueFormatter.FormatValue(RealDigits(I, WithCol), ReportSettings.FormatStrings(FmtId(I)))
                        End If
                    ElseIf T.ARatio = 0 Or T.ARatio <> I Then
                        If T.PctFlag = 0 Then
                            Title = Title & ValueFormatter.FormatValue(RealDigits(I, WithCol), ReportSettings.FormatStrings(FmtId(I)))
                        Else
                            ValueFormatter.ComputePercent(RealDigits(1, WithCol), RealDigits(I, WithCol), T.Pct(I), FmtId(I), FmtId(I), PctVal, PctStr)
                            Title = Title & PctStr
                        End If
                    Else
                        If T.Special <> 1 Then
                            L = RealDigits(I, WithCol)
                        Else
                            L = RealDigits(I, WithCol) / RealDigits(I - 1, WithCol)
                        End If
                        If (Abs(L - 1.0#) < 0.0001) Then
                            Title = Title & T.S1
                        Else
                            Title = Title & ValueFormatter.FormatValue(L, ReportSettings.FormatStrings(T.Fmt)) & T.S1
                        End If
                    End If
                End If
            End If
        Next I
        '
        Select Case T.NumTails
            ' NumTails 1 and 2 each add their own fixed text. Any other count adds only the
            ' separator before the test name.
            Case 1
                Title = Title & StringTable.GetString(560775)
            Case 2
                Title = Title & StringTable.GetString(560794)
            Case Else
                Title = Title & StringTable.GetString(50054)
        End Select
        '
        Title = Title & T.TestName

        'Put last part of title together
        Title = Trim(Left(Title, StrMaxSize))

        If (Right(Title, WithCount) = WithStr) Then
            Title = Trim(Left(Title, Len(Title) - WithCount))
        End If

        TStr2 = Title

        ' The final title is TStr1, then WithStr and a separator, then TStr2. The T1 and T2 fields
        ' keep the two parts separately, so callers can lay them out on their own.
        If Len(WithStr) > 0 Then
            Title = TStr1 & WithStr & StringTable.GetString(50054) & TStr2
        Else
            Title = TStr1 & TStr2
        End If

        Sp.Labels.T = Title
        Sp.Labels.T1 = TStr1
        Sp.Labels.T2 = TStr2
        ' Axis and group labels here come straight from Labels. The group label is set even when
        ' there is only one group.
        Sp.Labels.X = Labels(IdX)
        Sp.Labels.Y = Labels(IdY)
        Sp.Labels.G = Labels(IdG)
    End Sub

    ''' <summary>
    ''' A compact variant that picks labels by fixed row numbers instead of by Labels(I), and shows
    ''' row 5 as the power row. There is no lead string, the joining text is fixed, and the title is
    ''' not truncated before joining. Every argument is ByRef, but only Sp is assigned.
    ''' </summary>
    Sub BuildCompactTitle(ByRef T As ReportTypes.PassChartTitlesType, _
                          ByRef WithCol As Integer, _
                          ByRef NumGrps() As Integer, _
                          ByRef FmtId() As Integer, _
                          ByRef PowerDisplay As Integer, _
                          ByRef LabelSet As Integer, _
                          ByRef Sm1 As Integer, _
                          ByRef IdY As Integer, _
                          ByRef Lrg As Integer, _
                          ByRef IdX As Integer, _
                          ByRef IdG As Integer, _
                          ByRef IdGLabel As Integer, _
                          ByRef RealDigits(,) As Double, _
                          ByRef Labels() As String, _
                          ByRef Sp As ScatterPlots.SpInParmsType, _
                          ByRef Plot As ReportTypes.PassPlotType)

        Dim IdGrp As Integer
        Dim I As Integer
        Dim t1 As String = ""
        '
        'Build first part of title
        '
        If NumGrps(IdG) = 1 Then
            IdGrp = 0
            t1 = Labels(IdY) & StringTable.GetString(560752) & Labels(IdX)
        Else
            IdGrp = IdG
            t1 = Labels(IdY) & StringTable.GetString(560752) & Labels(IdX)
            If Len(Labels(IdGLabel)) > 0 Then
                t1 = t1 & StringTable.GetString(560761) & Labels(IdGLabel)
            End If
        End If

        Dim Lbl As String
        Dim TempStr1 As String = t1       '1st part of title
        Dim TempStr2 As String = ""
        t1 = ""                                                  'Start second part of title to display
        '
        'Build Conditioning Part of Title
        '
        For I = 1 To Plot.NP
            ' Rows excluded from the conditioning part are the group row and the rows Sm1 and Lrg.
            ' IdY and IdX are not excluded, so they can appear in this part when they differ from
            ' Sm1 and Lrg.
            If (Not I = IdGrp) And (Not I = Sm1) And (Not I = Lrg) Then
                If RealDigits(I, WithCol) <> -1.7E+308 Then
                    ' Label choice by row: rows 3, 4 and 5 use their own labels. Row 1 uses Labels
                    ' 1, 8 or 6 for LabelSet 0, 1 or other. Every remaining row uses Labels 2 for
                    ' LabelSet 0 and Labels 7 otherwise. So with LabelSet 1, row 1 is titled with
                    ' Labels(8).
                    Select Case I
                        Case 3, 4, 5
                            Lbl = Labels(I)
                        Case 1
                            Select Case LabelSet
                                Case 0
                                    Lbl = Labels(1)
                                Case 1
                                    Lbl = Labels(8)
                                Case Else
                                    Lbl = Labels(6)
                            End Select
                        Case Else
                            Select Case LabelSet
                                Case 0
                                    Lbl = Labels(2)
                                Case 1
                                    Lbl = Labels(7)
                                Case Else
                                    Lbl = Labels(7)
                            End Select
                    End Select
                    If Len(Lbl) > 0 Then   'Don't display anything if the label is missing.
                        t1 = t1 & StringTable.GetString(50054) & Lbl & StringTable.GetString(231553)
                        ' Row 5 is shown as 1 - value unless PowerDisplay is 0, for example 0.2
                        ' displayed as 0.8.
                        If I = 5 Then
                            If PowerDisplay = 0 Then
                                t1 = t1 & ValueFormatter.FormatValue(RealDigits(I, WithCol), ReportSettings.FormatStrings(FmtId(I)))
                            Else
                                t1 = t1 & ValueFormatter.FormatValue(1.0 - RealDigits(I, WithCol), ReportSettings.FormatStrings(FmtId(I)))
                            End If
                        Else
                            t1 = t1 & ValueFormatter.FormatValue(RealDigits(I, WithCol), ReportSettings.FormatStrings(FmtId(I)))
                        End If
                    End If
                End If
            End If
        Next I
        '
        Select Case T.NumTails
            Case 1
                t1 = t1 & StringTable.GetString(560775)
            Case 2
                t1 = t1 & StringTable.GetString(560794)
            Case Else
                t1 = t1 & StringTable.GetString(50054)
        End Select
        '
        t1 = t1 & T.TestName

        '
        'Put last part of title together
        '
        t1 = Trim(Left(t1, 80))
        '
        If (Right(t1, 4) = StringTable.GetString(352805)) Then
            t1 = Trim(Left(t1, Len(t1) - 4))
        End If
        '
        TempStr2 = t1
        ' The two parts are always joined with the same StringTable text, which goes straight
        ' between them with no separate separator.
        t1 = TempStr1 & StringTable.GetString(1362422) & TempStr2
        '
        Sp.Labels.T = t1
        Sp.Labels.T1 = TempStr1
        Sp.Labels.T2 = TempStr2

        '
        'Assign Scales
        '
        t1 = ""
        Sp.Labels.X = Labels(IdX)
        Sp.Labels.Y = Labels(IdY)
        ' Sp.Labels.G is written only for a multi-group plot, so with one group it keeps whatever
        ' value it already had.
        If NumGrps(IdG) > 1 Then Sp.Labels.G = Labels(IdGLabel)
    End Sub

    ''' <summary>
    ''' Same title layout as BuildTitle, with four differences. A non-empty ValueStr(I, WithCol) is
    ''' used in place of a computed value for most rows, numbers use AltFormatStrings, and T.IdSkip
    ''' drops one more row. Axis, Y and group labels come from AxisLabels. WithFlag 3 has no case
    ''' here and falls to the default joining word.
    ''' </summary>
    Sub BuildPlotTitles(ByRef T As ReportTypes.PassChartTitlesType, _
                        ByRef WithCol As Integer, _
                        ByRef NumGrps() As Integer, _
                        ByRef FmtId() As Integer, _
                        ByRef IdY As Integer, _
                        ByRef IdX As Integer, _
                        ByRef IdG As Integer, _
                        ByRef RealDigits(,) As Double, _
                        ByRef ValueStr(,) As String, _
                        ByRef Labels() As String, _
                        ByRef AxisLabels() As String, _
                        ByRef Sp As ScatterPlots.SpInParmsType, _
                        ByRef Plot As ReportTypes.PassPlotType)

        Dim L As Double
        Dim IdGrp As Integer
        Dim SkipFlag As Integer
        Dim I As Integer
        Dim StrMaxSize As Integer = 80
        Dim Title As String
        Dim WithCount As Integer
        Dim WithStr As String

        Select Case T.WithFlag
            Case 2
                WithStr = StringTable.GetString(233986)
                WithCount = 1
            Case 1
                WithStr = StringTable.GetString(560741)
                WithCount = 5
            Case Else
                WithStr = StringTable.GetString(352805)
                WithCount = 4
        End Select

        'First establish TStr1, which is the first part of the title.
        Title = ""
        If NumGrps(IdG) = 1 Then
            IdGrp = 0
            Title = Labels(IdY) & StringTable.GetString(560752) & Labels(IdX) & StringTable.GetString(50054)
        Else
            IdGrp = IdG
            Title = Labels(IdY) & StringTable.GetString(560752) & Labels(IdX)
            If Len(Labels(IdG)) > 0 Then
                Title = Title & StringTable.GetString(560761) & Labels(IdG) & StringTable.GetString(50054)
            End If
        End If
        If T.LeadFlag = 1 Then
            Title = T.LeadStr & StringTable.GetString(50054) & Title
        End If

        Dim PctVal As Double
        Dim PctStr As Object
        Dim TStr1 As String = Title
        Dim TStr2 As String = ""
        Title = ""
        '
        For I = 1 To Plot.NP                                        '2nd part of title, the conditioning part.
            ' SkipFlag collects every exclusion rule before any text is added. A row is listed
            ' only if none of the five tests set it.
            SkipFlag = 0
            If I = IdGrp Then SkipFlag = 1
            If I = IdY Then SkipFlag = 1
            If I = IdX Then SkipFlag = 1
            If RealDigits(I, WithCol) = -1.7E+308 Then SkipFlag = 1
            If I = T.IdSkip Then SkipFlag = 1
            If SkipFlag = 0 Then
                If Len(Labels(I)) > 0 Then       'Don't display anything if the label is missing.
                    Title = Title & StringTable.GetString(50054) & Labels(I) & StringTable.GetString(231553)
                    ' For the power row a non-empty ValueStr wins in both display modes. Only when
                    ' it is empty is the number formatted, as value or 1 - value depending on
                    ' PowerDisplay.
                    If I = Plot.PowerId Then
                        If Plot.PowerDisplay = 0 Then                      'Power displayed as a power value, not 1-Beta
                            If Len(ValueStr(I, WithCol)) > 0 Then
                                Title = Title & ValueStr(I, WithCol)
                            Else
                                Title = Title & ValueFormatter.FormatValue(RealDigits(I, WithCol), ReportSettings.AltFormatStrings(FmtId(I)))
                            End If
                        ElseIf Len(ValueStr(I, WithCol)) > 0 Then
                            Title = Title & ValueStr(I, WithCol)
                        Else
                            Title = Title & ValueFormatter.FormatValue(1.0 - RealDigits(I, WithCol), ReportSettings.AltFormatStrings(FmtId(I)))
                        End If
                    ElseIf T.KFlag = I Then
                        ' Same K rule as in BuildTitle, using AltFormatStrings. Its fallback for a
                        ' non-negative K value ignores ValueStr.
                        If RealDigits(T.Kjt, WithCol) < 0.0 Then
                            If RealDigits(T.Kjt, WithCol) = -1 Then
                                Title = Title & T.KStr
                            ElseIf (Abs(RealDigits(T.Kjt, WithCol)) = Int(Abs(RealDigits(T.Kjt, WithCol)))) Then
                                Title = Title & ValueFormatter.FormatValue(Abs(RealDigits(T.Kjt, WithCol)), ReportSettings.AltFormatStrings(0)) & T.KStr
                            Else
                                Title = Title & ValueFormatter.FormatValue(Abs(RealDigits(T.Kjt, WithCol)), ReportSettings.AltFormatStrings(FmtId(T.KFmt))) & T.KStr
                            End If
                        Else
                            Title = Title & ValueFormatter.FormatValue(RealDigits(I, WithCol), ReportSettings.AltFormatStrings(FmtId(I)))
                        End If
                    ElseIf T.MFlag = I Then
                        ' M row: negative values follow the K-style rule, while a non-negative
                        ' value prefers a non-empty ValueStr before formatting row I.
                        If RealDigits(T.Mjt, WithCol) < 0.0 Then
                            If RealDigits(T.Mjt, WithCol) = -1 Then
                                Title = Title & T.MStr
                            ElseIf (Abs(RealDigits(T.Mjt, WithCol)) = Int(Abs(RealDigits(T.Mjt, WithCol)))) Then
                                Title = Title & ValueFormatter.FormatValue(Abs(RealDigits(T.Mjt, WithCol)), ReportSettings.AltFormatStrings(0)) & T.MStr
                            Else
                                Title = Title & ValueFormatter.FormatValue(Abs(RealDigits(T.Mjt, WithCol)), ReportSettings.AltFormatStrings(FmtId(T.KFmt))) & T.MStr
                            End If
                        ElseIf Len(ValueStr(I, WithCol)) > 0 Then
                            Title = Title & ValueStr(I, WithCol)
                        Else
                            Title = Title & ValueFormatter.FormatValue(RealDigits(I, WithCol), ReportSettings.AltFormatStrings(FmtId(I)))
                        End If
                    ElseIf T.ARatio = 0 Or T.ARatio <> I Then
                        If T.PctFlag = 0 Then
                            If Len(ValueStr(I, WithCol)) > 0 Then
                                Title = Title & ValueStr(I, WithCol)
                            Else
                                Title = Title & ValueFormatter.FormatValue(RealDigits(I, WithCol), ReportSettings.AltFormatStrings(FmtId(I)))
                            End If
                        Else
                            ' With PctFlag set, the percent text from ComputePercent is used even
                            ' if ValueStr has text for this row.
                            ValueFormatter.ComputePercent(RealDigits(1, WithCol), RealDigits(I, WithCol), T.Pct(I), FmtId(I), FmtId(I), PctVal, PctStr)
                            Title = Title & PctStr
                        End If
                    Else
                        If T.Special <> 1 Then
                            L = RealDigits(I, WithCol)
                        Else
                            L = RealDigits(I, WithCol) / RealDigits(I - 1, WithCol)
                        End If
                        If (Abs(L - 1.0#) < 0.0001) Then
                            Title = Title & T.S1
                        Else
                            Title = Title & ValueFormatter.FormatValue(L, ReportSettings.AltFormatStrings(T.Fmt)) & T.S1
                        End If
                    End If
                End If
            End If
        Next I
        '
        Select Case T.NumTails
            ' One or two tails both insert T.TailStr between two separators instead of fixed text.
            Case 1, 2
                Title = Title & StringTable.GetString(50054) & T.TailStr & StringTable.GetString(50054)
            Case Else
                Title = Title & StringTable.GetString(50054)
        End Select
        '
        Title = Title & T.TestName

        'Put last part of title together
        Title = Trim(Left(Title, StrMaxSize))

        If (Right(Title, WithCount) = WithStr) Then
            Title = Trim(Left(Title, Len(Title) - WithCount))
        End If

        TStr2 = Title

        If Len(WithStr) > 0 Then
            Title = TStr1 & WithStr & StringTable.GetString(50054) & TStr2
        Else
            Title = TStr1 & TStr2
        End If

        Sp.Labels.T1 = TStr1
        Sp.Labels.T2 = TStr2
        Sp.Labels.T = Title

        '
        'Assign Scales
        '
        Title = ""
        ' X, Y and G labels all come from AxisLabels at the same index whichever branch runs, so
        ' PowerDisplay, IdBeta and IdPower do not change what is assigned.
        If IdX = T.IdBeta Then
            If Plot.PowerDisplay = 0 Then
                Sp.Labels.X = AxisLabels(IdX)
            Else
                Sp.Labels.X = AxisLabels(IdX)
            End If
        ElseIf IdX = T.IdPower Then
            If Plot.PowerDisplay = 0 Then
                Sp.Labels.X = AxisLabels(IdX)
            Else
                Sp.Labels.X = AxisLabels(IdX)
            End If
        Else
            Sp.Labels.X = AxisLabels(IdX)
        End If

        If IdY = T.IdBeta Then
            If Plot.PowerDisplay = 0 Then
                Sp.Labels.Y = AxisLabels(IdY)
            Else
                Sp.Labels.Y = AxisLabels(IdY)
            End If
        ElseIf IdY = T.IdPower Then
            If Plot.PowerDisplay = 0 Then
                Sp.Labels.Y = AxisLabels(IdY)
            Else
                Sp.Labels.Y = AxisLabels(IdY)
            End If
        Else
            Sp.Labels.Y = AxisLabels(IdY)
        End If

        ' As in the compact builder, the group label is only assigned for more than one group.
        If NumGrps(IdG) > 1 Then
            If IdG = T.IdBeta Then
                If Plot.PowerDisplay = 0 Then
                    Sp.Labels.G = AxisLabels(IdG)
                Else
                    Sp.Labels.G = AxisLabels(IdG)
                End If
            ElseIf IdG = T.IdPower Then
                If Plot.PowerDisplay = 0 Then
                    Sp.Labels.G = AxisLabels(IdG)
                Else
                    Sp.Labels.G = AxisLabels(IdG)
                End If
            Else
                Sp.Labels.G = AxisLabels(IdG)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Matches BuildPlotTitles except in three points. Numbers use FormatStrings, not
    ''' AltFormatStrings, and the multi-group first part ends without a trailing separator. When the
    ''' power row has no ValueStr, its number is read from row 0 of column WithCol, not from row I.
    ''' </summary>
    Sub BuildPlotTitlesFirstPower(ByRef T As ReportTypes.PassChartTitlesType, _
                                  ByRef WithCol As Integer, _
                                  ByRef NumGrps() As Integer, _
                                  ByRef FmtId() As Integer, _
                                  ByRef IdY As Integer, _
                                  ByRef IdX As Integer, _
                                  ByRef IdG As Integer, _
                                  ByRef RealDigits(,) As Double, _
                                  ByRef ValueStr(,) As String, _
                                  ByRef Labels() As String, _
                                  ByRef AxisLabels() As String, _
                                  ByRef Sp As ScatterPlots.SpInParmsType, _
                                  ByRef Plot As ReportTypes.PassPlotType)

        Dim L As Double
        Dim IdGrp As Integer
        Dim SkipFlag As Integer
        Dim I As Integer
        Dim StrMaxSize As Integer = 80
        Dim Title As String
        Dim WithCount As Integer
        Dim WithStr As String

        Select Case T.WithFlag
            Case 2
                WithStr = StringTable.GetString(233986)
                WithCount = 1
            Case 1
                WithStr = StringTable.GetString(560741)
                WithCount = 5
            Case Else
                WithStr = StringTable.GetString(352805)
                WithCount = 4
        End Select

        'First establish TStr1, which is the first part of the title.
        Title = ""
        If NumGrps(IdG) = 1 Then
            IdGrp = 0
            Title = Labels(IdY) & StringTable.GetString(560752) & Labels(IdX) & StringTable.GetString(50054)
        Else
            IdGrp = IdG
            Title = Labels(IdY) & StringTable.GetString(560752) & Labels(IdX)
            If Len(Labels(IdG)) > 0 Then
                Title = Title & StringTable.GetString(560761) & Labels(IdG)
            End If
        End If
        If T.LeadFlag = 1 Then
            Title = T.LeadStr & StringTable.GetString(50054) & Title
        End If

        Dim PctVal As Double
        Dim PctStr As Object
        Dim TStr1 As String = Title
        Dim TStr2 As String = ""
        Title = ""
        '
        For I = 1 To Plot.NP                                        '2nd part of title, the conditioning part.
            SkipFlag = 0
            If I = IdGrp Then SkipFlag = 1
            If I = IdY Then SkipFlag = 1
            If I = IdX Then SkipFlag = 1
            If RealDigits(I, WithCol) = -1.7E+308 Then SkipFlag = 1
            If I = T.IdSkip Then SkipFlag = 1
            If SkipFlag = 0 Then
                If Len(Labels(I)) > 0 Then       'Don't display anything if the label is missing.
                    Title = Title & StringTable.GetString(50054) & Labels(I) & StringTable.GetString(231553)
                    If I = Plot.PowerId Then
                        If Plot.PowerDisplay = 0 Then                      'Power displayed as a power value, not 1-Beta
                            ' The power value text is ValueStr(I, WithCol) when present. Otherwise
                            ' RealDigits(0, WithCol) is formatted, or 1 minus it when PowerDisplay
                            ' is not 0, using the power row's format. Example: row 0 holding 0.1
                            ' with PowerDisplay 1 shows 0.9.
                            If Len(ValueStr(I, WithCol)) > 0 Then
                                Title = Title & ValueStr(I, WithCol)
                            Else
                                Title = Title & ValueFormatter.FormatValue(RealDigits(0, WithCol), ReportSettings.FormatStrings(FmtId(I)))
                            End If
                        ElseIf Len(ValueStr(I, WithCol)) > 0 Then
                            Title = Title & ValueStr(I, WithCol)
                        Else
                            Title = Title & ValueFormatter.FormatValue(1.0 - RealDigits(0, WithCol), ReportSettings.FormatStrings(FmtId(I)))
                        End If
                    ElseIf T.KFlag = I Then
                        ' K and M rows follow the same negative-value rules as in BuildPlotTitles,
                        ' with FormatStrings for the digits.
                        If RealDigits(T.Kjt, WithCol) < 0.0 Then
                            If RealDigits(T.Kjt, WithCol) = -1 Then
                                Title = Title & T.KStr
                            ElseIf (Abs(RealDigits(T.Kjt, WithCol)) = Int(Abs(RealDigits(T.Kjt, WithCol)))) Then
                                Title = Title & ValueFormatter.FormatValue(Abs(RealDigits(T.Kjt, WithCol)), ReportSettings.FormatStrings(0)) & T.KStr
                            Else
                                Title = Title & ValueFormatter.FormatValue(Abs(RealDigits(T.Kjt, WithCol)), ReportSettings.FormatStrings(FmtId(T.KFmt))) & T.KStr
                            End If
                        Else
                            Title = Title & ValueFormatter.FormatValue(RealDigits(I, WithCol), ReportSettings.FormatStrings(FmtId(I)))
                        End If
                    ElseIf T.MFlag = I Then
                        If RealDigits(T.Mjt, WithCol) < 0.0 Then
                            If RealDigits(T.Mjt, WithCol) = -1 Then
                                Title = Title & T.MStr
                            ElseIf (Abs(RealDigits(T.Mjt, WithCol)) = Int(Abs(RealDigits(T.Mjt, WithCol)))) Then
                                Title = Title & ValueFormatter.FormatValue(Abs(RealDigits(T.Mjt, WithCol)), ReportSettings.FormatStrings(0)) & T.MStr
                            Else
                                Title = Title & ValueFormatter.FormatValue(Abs(RealDigits(T.Mjt, WithCol)), ReportSettings.FormatStrings(FmtId(T.KFmt))) & T.MStr
                            End If
                        ElseIf Len(ValueStr(I, WithCol)) > 0 Then
                            Title = Title & ValueStr(I, WithCol)
                        Else
                            Title = Title & ValueFormatter.FormatValue(RealDigits(I, WithCol), ReportSettings.FormatStrings(FmtId(I)))
                        End If
                    ElseIf T.ARatio = 0 Or T.ARatio <> I Then
                        If T.PctFlag = 0 Then
                            If Len(ValueStr(I, WithCol)) > 0 Then
                                Title = Title & ValueStr(I, WithCol)
                            Else
                                Title = Title & ValueFormatter.FormatValue(RealDigits(I, WithCol), ReportSettings.FormatStrings(FmtId(I)))
                            End If
                        Else
                            ValueFormatter.ComputePercent(RealDigits(1, WithCol), RealDigits(I, WithCol), T.Pct(I), FmtId(I), FmtId(I), PctVal, PctStr)
                            Title = Title & PctStr
                        End If
                    Else
                        If T.Special <> 1 Then
                            ' With Special = 1 the shown value is this row divided by the previous
                            ' row. A ratio within 0.0001 of 1 collapses to S1 alone.
                            L = RealDigits(I, WithCol)
                        Else
                            L = RealDigits(I, WithCol) / RealDigits(I - 1, WithCol)
                        End If
                        If (Abs(L - 1.0#) < 0.0001) Then
                            Title = Title & T.S1
                        Else
                            Title = Title & ValueFormatter.FormatValue(L, ReportSettings.FormatStrings(T.Fmt)) & T.S1
                        End If
                    End If
                End If
            End If
        Next I
        '
        Select Case T.NumTails
            Case 1, 2
                Title = Title & StringTable.GetString(50054) & T.TailStr & StringTable.GetString(50054)
            Case Else
                Title = Title & StringTable.GetString(50054)
        End Select
        '
        Title = Title & T.TestName

        'Put last part of title together
        Title = Trim(Left(Title, StrMaxSize))

        ' Drops the joining word if it ends the truncated conditioning part, so it does not appear
        ' twice once WithStr joins the two parts.
        If (Right(Title, WithCount) = WithStr) Then
            Title = Trim(Left(Title, Len(Title) - WithCount))
        End If

        TStr2 = Title

        If Len(WithStr) > 0 Then
            Title = TStr1 & WithStr & StringTable.GetString(50054) & TStr2
        Else
            Title = TStr1 & TStr2
        End If

        Sp.Labels.T1 = TStr1
        Sp.Labels.T2 = TStr2
        Sp.Labels.T = Title

        '
        'Assign Scales
        '
        Title = ""
        ' Axis labels are taken from AxisLabels by index in every branch, as in BuildPlotTitles.
        If IdX = T.IdBeta Then
            If Plot.PowerDisplay = 0 Then
                Sp.Labels.X = AxisLabels(IdX)
            Else
                Sp.Labels.X = AxisLabels(IdX)
            End If
        ElseIf IdX = T.IdPower Then
            If Plot.PowerDisplay = 0 Then
                Sp.Labels.X = AxisLabels(IdX)
            Else
                Sp.Labels.X = AxisLabels(IdX)
            End If
        Else
            Sp.Labels.X = AxisLabels(IdX)
        End If

        If IdY = T.IdBeta Then
            If Plot.PowerDisplay = 0 Then
                Sp.Labels.Y = AxisLabels(IdY)
            Else
                Sp.Labels.Y = AxisLabels(IdY)
            End If
        ElseIf IdY = T.IdPower Then
            If Plot.PowerDisplay = 0 Then
                Sp.Labels.Y = AxisLabels(IdY)
            Else
                Sp.Labels.Y = AxisLabels(IdY)
            End If
        Else
            Sp.Labels.Y = AxisLabels(IdY)
        End If

        If NumGrps(IdG) > 1 Then
            If IdG = T.IdBeta Then
                If Plot.PowerDisplay = 0 Then
                    Sp.Labels.G = AxisLabels(IdG)
                Else
                    Sp.Labels.G = AxisLabels(IdG)
                End If
            ElseIf IdG = T.IdPower Then
                If Plot.PowerDisplay = 0 Then
                    Sp.Labels.G = AxisLabels(IdG)
                Else
                    Sp.Labels.G = AxisLabels(IdG)
                End If
            Else
                Sp.Labels.G = AxisLabels(IdG)
            End If
        End If
    End Sub

    Public Enum LabelStyle As Integer
        Standard = 0
        Alternate = 1
    End Enum
End Module
End Namespace
