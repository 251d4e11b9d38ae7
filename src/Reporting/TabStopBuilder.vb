' Fills two ruler records with tab stops taken from cells of a record array, for use in report
' layout. Each routine reads a first stop position, a spacing, an offset and a page width from the
' cells named by its index arguments. When one of those values is zero or negative, it uses a
' default instead. It writes the width to ReportSettings.PageWidth, then lays out up to 12 evenly
' spaced stops and keeps the ones that fit within that width. The two routines differ only in how
' they choose a missing width: from the page alignment and tab setting, or from
' MatrixPrinter.GetFontSize.
#Region "Imports"

Imports RENLEVO

Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports System.Math
Imports Extreme.Mathematics
Imports Extreme.Mathematics.Distributions
Imports Extreme.Statistics
Imports Extreme.Statistics.ContinuousDistributions
Imports Extreme.Statistics.Tests
Imports TXTextControl
Imports System.Windows.Forms

#End Region

Namespace Reporting
Module TabStopBuilder

    ''' <summary>
    ''' Cells r(j) and r(m) pick the styles of rulers n and o. Cells r(g), r(i), r(e) and r(d)
    ''' supply the spacing, offset, page width and first stop position.
    ''' </summary>
    Public Sub BuildTabStops(ByRef d As Int32, _
                             ByRef e As Int32, _
                             ByRef g As Int32, _
                             ByRef i As Int32, _
                             ByRef j As Int32, _
                             ByRef m As Int32, _
                             ByRef n As ReportTypes.RulerType, _
                             ByRef o As ReportTypes.RulerType, _
                             ByRef r As ReportTypes.CellRecord())

        Dim s As Int32
        Dim t As Int32, dc As Single
        Dim f As Int32, h As Int32

        Dim q As Single
        Dim k As Int32, c As Int32

        Dim p As Single, l As Int32

        Dim db As Single
        ' Positions are one-based: b(1) is fixed at 0.5, b(2) holds the first stop and b(3) to
        ' b(13) follow it, so at most 12 stops are written.
        Dim b(13)

        ReportPrinter.InitializeRuler(n)
        ReportPrinter.InitializeRuler(o)

        ' An index of zero or less leaves the style at 0, which both rulers treat as regular.
        If j > 0 Then s = r(j).ParagraphValues(0)
        If m > 0 Then t = r(m).ParagraphValues(0)
        db = MathHelper.ReadDouble(r(g).ParagraphValues(0))
        If db <= 0 Then db = 1
        ' Both branches give dc the spacing, so the fit test below compares each next stop
        ' directly against the width.
        If s = 0 Or t = 0 Then
            dc = db
        Else
            dc = db
        End If
        p = MathHelper.ReadDouble(r(i).ParagraphValues(0))
        If p <= 0 Then p = 0.15
        q = MathHelper.ReadDouble(r(e).ParagraphValues(0))
        ' A missing width comes from the page alignment and tab setting, e.g. shown alignment with
        ' wide tabs gives 12. Any other alignment or setting leaves q at zero or below, so only
        ' one stop is kept.
        If q <= 0 Then
            Select Case ReportSettings.PageAlignment
                Case ReportPrinter.AlignmentKind.Hidden '1
                    Select Case ReportSettings.TabSetting
                        Case ReportPrinter.TabKind.Compact
                            q = 6.3
                        Case ReportPrinter.TabKind.[Default], ReportPrinter.TabKind.Wide
                            q = 6.5
                        Case Else
                    End Select
                Case ReportPrinter.AlignmentKind.Shown '2
                    Select Case ReportSettings.TabSetting
                        Case ReportPrinter.TabKind.Compact
                            q = 9.7
                        Case ReportPrinter.TabKind.Wide
                            q = 12
                        Case ReportPrinter.TabKind.[Default]
                            q = 9.0
                        Case Else
                    End Select
                Case Else
            End Select
        End If
        ReportSettings.PageWidth = q

        b(2) = MathHelper.ReadDouble(r(d).ParagraphValues(0))
        If b(2) <= 0 Then b(2) = 1.5
        b(1) = 0.5
        k = 2
        c = 2
        ' Example: first stop 1.5, spacing 1 and width 6.5 give b(3) to b(8) as 2.5 through 7.5.
        ' The test passes for f = 3 to 7, so c ends at 7.
        For f = 3 To 13
            b(f) = b(f - 1) + db
            k = k + 1 : If (b(f - 1) + dc) <= q Then c = c + 1
        Next f

        ' Both rulers get the same count c, and the loop below fills their entries 0 to c-2.
        n.NumItems = c : o.NumItems = c

        For f = 2 To c
            ' Each kept position moves 0.5 to the left, so 1.5, 2.5 … 6.5 become 1.0 … 6.0.
            If b(f) > 0.5 Then b(f) -= 0.5
            Select Case s
                Case 0 'Regular
                    n.Style(f - 2) = 1
                    ' Positions under 23 are scaled by 1450 and rounded by CInt, so 1.0 gives
                    ' 1450. Larger positions are capped at 32625, which is 22.5 times that scale.
                    If b(f) < 23 Then n.TB(f - 2) = CInt(b(f) * 1450) Else n.TB(f - 2) = 32625
                Case Else
                    n.Style(f - 2) = 2
                    If b(f) < 23 Then n.TB(f - 2) = CInt(b(f) * 1450) Else n.TB(f - 2) = 32625
            End Select
            Select Case t
                Case 0 'Regular
                    o.Style(f - 2) = 1
                    If b(f) < 23 Then o.TB(f - 2) = CInt(b(f) * 1450) Else o.TB(f - 2) = 32625
                Case 1
                    o.Style(f - 2) = 2
                    If b(f) < 23 Then o.TB(f - 2) = CInt(b(f) * 1450) Else o.TB(f - 2) = 32625
                Case Else
                    o.Style(f - 2) = 4
                    ' Styles other than 0 and 1 shift the stop right by the offset p. For example,
                    ' 1.0 with p = 0.15 gives CInt(1667.5) = 1668, because CInt rounds halves to
                    ' even.
                    If b(f) < 23 Then o.TB(f - 2) = CInt((b(f) + p) * 1450) Else o.TB(f - 2) = 32625
            End Select
        Next f

    End Sub

    Public Sub BuildTabStopsSimple(ByRef d As Int32, _
                                   ByRef e As Int32, _
                                   ByRef g As Int32, _
                                   ByRef i As Int32, _
                                   ByRef j As Int32, _
                                   ByRef m As Int32, _
                                   ByRef n As ReportTypes.RulerType, _
                                   ByRef o As ReportTypes.RulerType, _
                                   ByRef r As ReportTypes.CellRecord())

        Dim s As Int32
        Dim t As Int32, dc As Single
        Dim f As Int32, h As Int32

        Dim q As Single
        Dim k As Int32, c As Int32

        Dim p As Single, l As Int32

        Dim db As Single
        Dim b(13)

        ReportPrinter.InitializeRuler(n)
        ReportPrinter.InitializeRuler(o)

        If j > 0 Then s = r(j).ParagraphValues(0)
        If m > 0 Then t = r(m).ParagraphValues(0)
        db = MathHelper.ReadDouble(r(g).ParagraphValues(0))
        If db <= 0 Then db = 1
        If s = 0 Or t = 0 Then
            dc = db
        Else
            dc = db
        End If
        p = MathHelper.ReadDouble(r(i).ParagraphValues(0))
        If p <= 0 Then p = 0.15
        q = MathHelper.ReadDouble(r(e).ParagraphValues(0))
        ' This is the only step that differs from BuildTabStops: a missing width comes from
        ' MatrixPrinter.GetFontSize, which is passed True only when both style values are 1.
        If q <= 0 Then q = MatrixPrinter.GetFontSize((s = 1 And t = 1))
        ReportSettings.PageWidth = q

        b(2) = MathHelper.ReadDouble(r(d).ParagraphValues(0))
        If b(2) <= 0 Then b(2) = 1.5
        b(1) = 0.5
        k = 2
        c = 2
        For f = 3 To 13
            b(f) = b(f - 1) + db
            k = k + 1
            ' As in BuildTabStops, each following stop that stays within the width adds one to c,
            ' and the loop bound keeps c at 13 or less.
            If (b(f - 1) + dc) <= q Then c = c + 1
        Next f

        n.NumItems = c : o.NumItems = c

        For f = 2 To c
            If b(f) > 0.5 Then b(f) -= 0.5
            Select Case s
                Case 0 'Regular
                    n.Style(f - 2) = 1
                    If b(f) < 23 Then n.TB(f - 2) = CInt(b(f) * 1450) Else n.TB(f - 2) = 32625
                Case Else
                    n.Style(f - 2) = 2
                    If b(f) < 23 Then n.TB(f - 2) = CInt(b(f) * 1450) Else n.TB(f - 2) = 32625
            End Select
            Select Case t
                Case 0 'Regular
                    o.Style(f - 2) = 1
                    If b(f) < 23 Then o.TB(f - 2) = CInt(b(f) * 1450) Else o.TB(f - 2) = 32625
                Case 1
                    o.Style(f - 2) = 2
                    If b(f) < 23 Then o.TB(f - 2) = CInt(b(f) * 1450) Else o.TB(f - 2) = 32625
                ' The second ruler's third style adds the offset p before scaling, which places
                ' its stops p to the right of the first ruler's.
                Case Else
                    o.Style(f - 2) = 4
                    If b(f) < 23 Then o.TB(f - 2) = CInt((b(f) + p) * 1450) Else o.TB(f - 2) = 32625
            End Select
        Next f

    End Sub

End Module
End Namespace
