' Builds a ruler record of tab positions and styles from separate arguments, then copies it into
' the editor's current paragraph format, and can write a page break once a ruler has been applied.
' SetRuler fills the ruler's TB and Style arrays. ApplyTabStops reads those arrays into
' TXTextControl tab arrays and sets ReportSettings.PageLayout.RulerApplied to -1.
' InsertPageBreakIfNeeded checks that flag, together with PageBreakFlag and ReportCount, before it
' writes a break and clears the flags. SetRuler must therefore run before ApplyTabStops, and a
' break is written only after RulerApplied has been set to -1.
Namespace Reporting
Partial Module ReportPrinter

    ''' <summary>
    ''' This overload takes thirteen tabs and styles. The ruler still ends up with 14 slots, and the
    ''' last slot holds position 0 and style 1.
    ''' </summary>
    Public Sub SetRuler(ByRef ruler As ReportTypes.RulerType, ByVal count As Long, ByVal indent As Double, ByVal tab1 As Double, ByVal tab2 As Double, ByVal tab3 As Double, ByVal tab4 As Double, ByVal tab5 As Double, ByVal tab6 As Double, ByVal tab7 As Double, ByVal tab8 As Double, ByVal tab9 As Double, ByVal tab10 As Double, ByVal tab11 As Double, ByVal tab12 As Double, ByVal tab13 As Double, ByVal indentStyle As Integer, ByVal style1 As Integer, ByVal style2 As Integer, ByVal style3 As Integer, ByVal style4 As Integer, ByVal style5 As Integer, ByVal style6 As Integer, ByVal style7 As Integer, ByVal style8 As Integer, ByVal style9 As Integer, ByVal style10 As Integer, ByVal style11 As Integer, ByVal style12 As Integer, ByVal style13 As Integer)
        ' The passed count is replaced, so NumItems is always 13 whatever the caller gives.
        count = 13
        ' Each value above 0.5 is reduced by 0.5 before scaling, and values at or below 0.5 pass
        ' through unchanged. For example, 2.0 becomes 1.5, but 0.4 stays 0.4.
        If indent > 0.5 Then
            indent -= 0.5
        End If
        If tab1 > 0.5 Then
            tab1 -= 0.5
        End If
        If tab2 > 0.5 Then
            tab2 -= 0.5
        End If
        If tab3 > 0.5 Then
            tab3 -= 0.5
        End If
        If tab4 > 0.5 Then
            tab4 -= 0.5
        End If
        If tab5 > 0.5 Then
            tab5 -= 0.5
        End If
        If tab6 > 0.5 Then
            tab6 -= 0.5
        End If
        If tab7 > 0.5 Then
            tab7 -= 0.5
        End If
        If tab8 > 0.5 Then
            tab8 -= 0.5
        End If
        If tab9 > 0.5 Then
            tab9 -= 0.5
        End If
        If tab10 > 0.5 Then
            tab10 -= 0.5
        End If
        If tab11 > 0.5 Then
            tab11 -= 0.5
        End If
        If tab12 > 0.5 Then
            tab12 -= 0.5
        End If
        If tab13 > 0.5 Then
            tab13 -= 0.5
        End If
        ruler.NumItems = CInt(count)
        ' New Single(13) makes 14 elements, indexes 0 to 13, which is one more than NumItems.
        ruler.TB = New Single(CInt(count)) {}
        ' Each value is scaled by 1450 and rounded by CInt, which rounds halves to even. For
        ' example, tab1 = 2.0 gives 1.5 * 1450 = 2175, and tab1 = 0.4 gives 580.
        ruler.TB(0) = CInt(tab1 * 1450.0)
        ruler.TB(1) = CInt(tab2 * 1450.0)
        ruler.TB(2) = CInt(tab3 * 1450.0)
        ruler.TB(3) = CInt(tab4 * 1450.0)
        ruler.TB(4) = CInt(tab5 * 1450.0)
        ruler.TB(5) = CInt(tab6 * 1450.0)
        ruler.TB(6) = CInt(tab7 * 1450.0)
        ruler.TB(7) = CInt(tab8 * 1450.0)
        ruler.TB(8) = CInt(tab9 * 1450.0)
        ruler.TB(9) = CInt(tab10 * 1450.0)
        ruler.TB(10) = CInt(tab11 * 1450.0)
        ruler.TB(11) = CInt(tab12 * 1450.0)
        ruler.TB(12) = CInt(tab13 * 1450.0)
        ' This overload has no fourteenth tab argument, so slot 13 is fixed at 0.
        ruler.TB(13) = 0
        ruler.Style = New Integer(CInt(count)) {}
        ' Each style is stored one higher than passed, and ApplyTabStops casts the stored number
        ' directly to TabType.
        ruler.Style(0) = style1 + 1
        ruler.Style(1) = style2 + 1
        ruler.Style(2) = style3 + 1
        ruler.Style(3) = style4 + 1
        ruler.Style(4) = style5 + 1
        ruler.Style(5) = style6 + 1
        ruler.Style(6) = style7 + 1
        ruler.Style(7) = style8 + 1
        ruler.Style(8) = style9 + 1
        ruler.Style(9) = style10 + 1
        ruler.Style(10) = style11 + 1
        ruler.Style(11) = style12 + 1
        ruler.Style(12) = style13 + 1
        ' Slot 13 gets style 1, the same value a style argument of 0 would produce.
        ruler.Style(13) = 1
    End Sub

    ''' <summary>
    ''' Works like the thirteen-tab overload, except that tab14 and style14 fill slot 13 instead of
    ''' the fixed 0 and 1.
    ''' </summary>
    Public Sub SetRuler(ByRef ruler As ReportTypes.RulerType, ByVal count As Long, ByVal indent As Double, ByVal tab1 As Double, ByVal tab2 As Double, ByVal tab3 As Double, ByVal tab4 As Double, ByVal tab5 As Double, ByVal tab6 As Double, ByVal tab7 As Double, ByVal tab8 As Double, ByVal tab9 As Double, ByVal tab10 As Double, ByVal tab11 As Double, ByVal tab12 As Double, ByVal tab13 As Double, ByVal tab14 As Double, ByVal indentStyle As Integer, ByVal style1 As Integer, ByVal style2 As Integer, ByVal style3 As Integer, ByVal style4 As Integer, ByVal style5 As Integer, ByVal style6 As Integer, ByVal style7 As Integer, ByVal style8 As Integer, ByVal style9 As Integer, ByVal style10 As Integer, ByVal style11 As Integer, ByVal style12 As Integer, ByVal style13 As Integer, ByVal style14 As Integer)
        ' NumItems is again 13, so the arrays hold 14 entries, all taken from arguments.
        count = 13
        If indent > 0.5 Then
            indent -= 0.5
        End If
        If tab1 > 0.5 Then
            tab1 -= 0.5
        End If
        If tab2 > 0.5 Then
            tab2 -= 0.5
        End If
        If tab3 > 0.5 Then
            tab3 -= 0.5
        End If
        If tab4 > 0.5 Then
            tab4 -= 0.5
        End If
        If tab5 > 0.5 Then
            tab5 -= 0.5
        End If
        If tab6 > 0.5 Then
            tab6 -= 0.5
        End If
        If tab7 > 0.5 Then
            tab7 -= 0.5
        End If
        If tab8 > 0.5 Then
            tab8 -= 0.5
        End If
        If tab9 > 0.5 Then
            tab9 -= 0.5
        End If
        If tab10 > 0.5 Then
            tab10 -= 0.5
        End If
        If tab11 > 0.5 Then
            tab11 -= 0.5
        End If
        If tab12 > 0.5 Then
            tab12 -= 0.5
        End If
        If tab13 > 0.5 Then
            tab13 -= 0.5
        End If
        If tab14 > 0.5 Then
            tab14 -= 0.5
        End If
        ruler.NumItems = CInt(count)
        ruler.TB = New Single(CInt(count)) {}
        ruler.TB(0) = CInt(tab1 * 1450.0)
        ruler.TB(1) = CInt(tab2 * 1450.0)
        ruler.TB(2) = CInt(tab3 * 1450.0)
        ruler.TB(3) = CInt(tab4 * 1450.0)
        ruler.TB(4) = CInt(tab5 * 1450.0)
        ruler.TB(5) = CInt(tab6 * 1450.0)
        ruler.TB(6) = CInt(tab7 * 1450.0)
        ruler.TB(7) = CInt(tab8 * 1450.0)
        ruler.TB(8) = CInt(tab9 * 1450.0)
        ruler.TB(9) = CInt(tab10 * 1450.0)
        ruler.TB(10) = CInt(tab11 * 1450.0)
        ruler.TB(11) = CInt(tab12 * 1450.0)
        ruler.TB(12) = CInt(tab13 * 1450.0)
        ruler.TB(13) = CInt(tab14 * 1450.0)
        ruler.Style = New Integer(CInt(count)) {}
        ruler.Style(0) = style1 + 1
        ruler.Style(1) = style2 + 1
        ruler.Style(2) = style3 + 1
        ruler.Style(3) = style4 + 1
        ruler.Style(4) = style5 + 1
        ruler.Style(5) = style6 + 1
        ruler.Style(6) = style7 + 1
        ruler.Style(7) = style8 + 1
        ruler.Style(8) = style9 + 1
        ruler.Style(9) = style10 + 1
        ruler.Style(10) = style11 + 1
        ruler.Style(11) = style12 + 1
        ruler.Style(12) = style13 + 1
        ruler.Style(13) = style14 + 1
    End Sub

    Public Sub ApplyTabStops(ByRef ruler As ReportTypes.RulerType, ByVal header As ReportTypes.HeType)
        ' A ruler with zero or negative NumItems leaves the paragraph format untouched and does
        ' not set RulerApplied.
        If ruler.NumItems <= 0 Then
            Exit Sub
        End If
        ' RulerApplied is set before the copy so that InsertPageBreakIfNeeded can see a ruler has
        ' been applied. -1 is the true value these layout flags use.
        ReportSettings.PageLayout.RulerApplied = -1
        Dim tabPositions As Integer()
        ' These arrays have a fixed size of 14 entries, matching the arrays SetRuler builds.
        Dim tabTypes As TXTextControl.TabType() = New TXTextControl.TabType(13) {}
        tabPositions = New Integer(13) {}
        Dim index As Integer
        ' The upper bound is inclusive: NumItems 13 copies indexes 0 to 13, all 14 slots. The
        ' ruler's TB and Style arrays therefore need at least NumItems + 1 elements.
        For index = 0 To ruler.NumItems
            tabTypes(index) = CType(ruler.Style(index), TXTextControl.TabType)
            tabPositions(index) = CInt(ruler.TB(index))
        Next
        With ReportSettings.EditorHost.textControl1.Selection.ParagraphFormat
            ' Clones are assigned so the paragraph format receives its own arrays rather than the
            ' local ones.
            .TabTypes = DirectCast(tabTypes.Clone(), TXTextControl.TabType())
            .TabPositions = DirectCast(tabPositions.Clone(), Integer())
        End With
    End Sub

    ''' <summary>
    ''' Writes a break only when a ruler has been applied, PageBreakFlag is -1 and ReportCount is
    ''' nonzero. Any other state leaves everything unchanged.
    ''' </summary>
    Public Sub InsertPageBreakIfNeeded(ByVal header As ReportTypes.HeType)
        If ReportSettings.PageLayout.RulerApplied = -1 Then
            If ReportSettings.PageLayout.PageBreakFlag = -1 AndAlso ReportSettings.ReportCount <> 0 Then
                ReportSettings.EditorHost.WritePageBreak()
                ' RulerApplied and PageBreakFlag are cleared, so another call does nothing until
                ' both are set to -1 again. CurrentPage restarts at 0, and NewPageStarted is set
                ' to -1 for the new page.
                ReportSettings.PageLayout.RulerApplied = 0
                ReportSettings.PageLayout.PageBreakFlag = 0
                ReportSettings.PageLayout.CurrentPage = 0
                ReportSettings.PageLayout.NewPageStarted = -1
            End If
        End If
    End Sub

    Public Structure ColumnSpec
        Dim TabColor As Color
        Dim Highlighted As Boolean
        Dim Position As Int64
    End Structure

    Public Enum TabKind
        [Default] = 0
        Compact = 1
        Wide = 2
        ''' <summary>Paper sizes (ReportSettings.PaperSize) share this enum.</summary>
        Letter = 0
        Legal = 1
        A4 = 2
    End Enum

    Public Enum AlignmentKind
        Hidden = 0
        Shown = 1
        ''' <summary>Page orientations (ReportSettings.PageOrientation) share this enum.</summary>
        Portrait = 0
        Landscape = 1
    End Enum
End Module
End Namespace
