' Sets up report options for a regression output and writes a paged table of support vectors.
' ApplySelectionPreset records the on/off state of twenty fixed option cells in d.Oh, then applies
' the preset picked by cell 27, overwriting cells in the shared ckcol array. WriteSupportVectors
' walks the support-vector list, writes one row per active entry, and reprints the title and
' column headings whenever a page fills.
Namespace Reporting
Partial Friend NotInheritable Class RegressionReport4

    Public Sub ApplySelectionPreset(ByRef d As Regression.LinRegType, ByRef ckcol() As ReportTypes.CellRecord)

        Dim NOHStr As String
        Dim ni As Integer
        Dim k As Integer

        NOHStr = "0131 0032 0004 0037 0034 0035 0038 0039 "
        NOHStr = NOHStr & "0045 0046 0047 0048 0049 0057 "
        NOHStr = NOHStr & "0058 0059 0060 0061 0062 0075 "
        ' Each code takes five characters, four digits and a space, so the 100-character list
        ' gives NOh = 20.
        d.NOh = Len(NOHStr) / 5
        ' Oh is used from index 1, so slot 0 stays unused.
        ReDim d.Oh(d.NOh)
        ' Calls a static Math method, chosen by name from the string table, on cell 15's value and
        ' converts the result with CInt.
        d.AllRows = CInt(GetType(Math).InvokeMember(StringTable.GetString(180515), System.Reflection.BindingFlags.InvokeMethod Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Static, Nothing, Nothing, New Object() {ckcol(15).Values(0)}))


        For k = 1 To d.NOh
            ' Reads the four digits of code k: k = 1 reads positions 1-4, giving 131, and k = 9
            ' reads positions 41-44, giving 45.
            ni = Val(Mid(NOHStr, (k - 1) * 5 + 1, 4))
            ' The sign keeps the cell's prior state, negative when it was off, and Math.Abs below
            ' recovers the cell index.
            If ckcol(ni).Values(0) = 0 Then
                d.Oh(k) = -ni
            Else
                d.Oh(k) = ni
            End If
        Next k


        ' Preset 1 switches all twenty listed cells on. Presets 2-4 switch them off and then
        ' switch on a fixed set. Any other value changes no cell, though Oh is still filled.
        Select Case ckcol(27).Values(0)
            Case 1
                For k = 1 To d.NOh
                    ckcol(Math.Abs(d.Oh(k))).Values(0) = 1
                Next
            Case 2
                'variables
                For k = 1 To d.NOh
                    ckcol(Math.Abs(d.Oh(k))).Values(0) = 0
                Next
                'heading 
                ckcol(16).Values(0) = 1
                ckcol(41).Values(0) = 1
                ckcol(21).Values(0) = 1
                ckcol(42).Values(0) = 1
                ckcol(30).Values(0) = 1
                ckcol(31).Values(0) = 1
                'randomnes test off
                d.AllRows = 0
                d.NRandTest = 0
            Case 3
                For k = 1 To d.NOh
                    ckcol(Math.Abs(d.Oh(k))).Values(0) = 0
                Next
                'heading 
                ckcol(16).Values(0) = 1
                ckcol(41).Values(0) = 1
                ckcol(17).Values(0) = 1
                ckcol(18).Values(0) = 1
                ckcol(21).Values(0) = 1
                ckcol(22).Values(0) = 1
                ckcol(23).Values(0) = 1
                ckcol(35).Values(0) = 1
                ckcol(42).Values(0) = 1
            Case 4
                For k = 1 To d.NOh
                    ckcol(Math.Abs(d.Oh(k))).Values(0) = 0
                Next
                'heading 
                ckcol(16).Values(0) = 1
                ckcol(41).Values(0) = 1
                ckcol(21).Values(0) = 1
                ckcol(23).Values(0) = 1
                ckcol(35).Values(0) = 1
                ckcol(36).Values(0) = 1
                ckcol(37).Values(0) = 1
                ckcol(40).Values(0) = 1
                ckcol(42).Values(0) = 1
                ckcol(43).Values(0) = 1
                ckcol(47).Values(0) = 1
                ckcol(48).Values(0) = 1


        End Select

    End Sub
    Private Sub WriteSupportVectors()

        ' With no support-vector count, no title or footer is written.
        If _regression.S.NumSVC = 0 Then
            Exit Sub
        End If


        ' OutputLevel counts lines used on the current page, and zero means the title and headings
        ' must be written before the next row.
        OutputLevel = 0
        InnerIndex = 0
        For VariableIndex = 1 To _regression.S.NumSV
            With _regression.S.SV(VariableIndex)
                If .Active = 1 Then
                    If OutputLevel = 0 Then
                        ReportSettings.PageLayout.OutputWidth = 5 + _regression.S.NumSVC
                        _document.TitleRuler = _rulers(1)
                        Call ReportPrinter.WriteTitleBlock(_document)
                        Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
                        Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                        Call ReportPrinter.WriteCells(StringTable.GetString(858426), 0, _document)
                        Call ReportPrinter.AddSectionEntry(53, 53, _sectionCount, _sectionLists)
                        Call ReportPrinter.ApplyTabStops(_rulers(7), _document)
                        Call ReportPrinter.WriteBlankLine(_document)

                        Call ReportPrinter.WriteCells(StringTable.GetString(895647), 0, StringTable.GetString(519933), 0, StringTable.GetString(329283), 0, _document)
                        Call ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340341), 0, StringTable.GetString(340341), 0, _document)
                        ' The title block and headings count as five lines of the page.
                        OutputLevel = 5
                        Call ReportPrinter.ApplyFormatting(_document, 0, 0)
                    End If


                    LabelArray = New Object(3) {}
                    LabelArray(1) = .Name

                    LabelArray(2) = ReportSettings.Columns(.FCol)
                    ' When the vector spans a single column, the third cell stays Nothing.
                    If .LCol > .FCol Then LabelArray(3) = ReportSettings.Columns(.LCol)

                    Call ReportPrinter.WriteCells(LabelArray(1), 0, LabelArray(2), 0, LabelArray(3), 0, _document)
                    OutputLevel = OutputLevel + 1
                    InnerIndex = InnerIndex + 1 'number of columns
                    ' Example: with PageLimit 20, fifteen rows after the header reach 20. If more
                    ' vectors remain, the count resets and the next active row reprints the
                    ' headings.
                    If (OutputLevel >= ReportSettings.PageLayout.PageLimit) And (InnerIndex < _regression.S.NumSVC) Then
                        OutputLevel = 0
                    End If
                End If
            End With
        Next
        ' A closing line and a blank line follow the last row.
        Call ReportPrinter.WriteCells(StringTable.GetString(895660), 0, _document)
        Call ReportPrinter.WriteBlankLine(_document)

    End Sub


End Class
End Namespace
