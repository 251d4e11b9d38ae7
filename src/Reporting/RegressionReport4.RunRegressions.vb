' Draws a series of histograms when the setting in RangeDescriptors(6) is nonzero, one for each of
' the X arrays under _regression.BT.LRB. Every call shares the same inputs: bin settings from
' RangeDescriptors(122) and (123), the row counter TableRows, SeriesNames, _regression.BT.Nb, the
' common string 39112 and OwnerPanel. Only the data array and the second string differ from call
' to call.
Namespace Reporting

    Friend NotInheritable Partial Class RegressionReport4

        Private Sub RunRegressions()
            ' Reset before any drawing, so a run never starts from a count left behind by an
            ' earlier run.
            TableRows = 0

            ' A zero here skips the whole method, leaving TableRows at 0 and drawing nothing.
            If RangeDescriptors(6).Value(0) <> 0 Then

                ' B0 is drawn only when NoInt is 0. With NoInt set, this run draws five histograms
                ' instead of seven.
                If _regression.NoInt = 0 Then
                    PlotRenderer.CreateHistogram("", RangeDescriptors(122).Value(0), CInt(RangeDescriptors(123).Value(0)), _
                        RangeDescriptors(122).Position, TableRows, SeriesNames, _regression.BT.Nb, _
                        _regression.BT.LRB.B0.X, StringTable.GetString(39112), StringTable.GetString(955983), OwnerPanel)
                End If

                ' B1, r, R2 and S are drawn unconditionally, in this fixed order.
                PlotRenderer.CreateHistogram("", RangeDescriptors(122).Value(0), CInt(RangeDescriptors(123).Value(0)), _
                    RangeDescriptors(122).Position, TableRows, SeriesNames, _regression.BT.Nb, _
                    _regression.BT.LRB.B1.X, StringTable.GetString(39112), StringTable.GetString(956024), OwnerPanel)

                PlotRenderer.CreateHistogram("", RangeDescriptors(122).Value(0), CInt(RangeDescriptors(123).Value(0)), _
                    RangeDescriptors(122).Position, TableRows, SeriesNames, _regression.BT.Nb, _
                    _regression.BT.LRB.r.X, StringTable.GetString(39112), StringTable.GetString(956057), OwnerPanel)

                PlotRenderer.CreateHistogram("", RangeDescriptors(122).Value(0), CInt(RangeDescriptors(123).Value(0)), _
                    RangeDescriptors(122).Position, TableRows, SeriesNames, _regression.BT.Nb, _
                    _regression.BT.LRB.R2.X, StringTable.GetString(39112), StringTable.GetString(956102), OwnerPanel)

                PlotRenderer.CreateHistogram("", RangeDescriptors(122).Value(0), CInt(RangeDescriptors(123).Value(0)), _
                    RangeDescriptors(122).Position, TableRows, SeriesNames, _regression.BT.Nb, _
                    _regression.BT.LRB.S.X, StringTable.GetString(39112), StringTable.GetString(956143), OwnerPanel)

                ' Bo0 follows the same NoInt rule as B0, so the two always appear or are skipped
                ' together.
                If _regression.NoInt = 0 Then
                    PlotRenderer.CreateHistogram("", RangeDescriptors(122).Value(0), CInt(RangeDescriptors(123).Value(0)), _
                        RangeDescriptors(122).Position, TableRows, SeriesNames, _regression.BT.Nb, _
                        _regression.BT.LRB.Bo0.X, StringTable.GetString(39112), StringTable.GetString(956198), OwnerPanel)
                End If

                PlotRenderer.CreateHistogram("", RangeDescriptors(122).Value(0), CInt(RangeDescriptors(123).Value(0)), _
                    RangeDescriptors(122).Position, TableRows, SeriesNames, _regression.BT.Nb, _
                    _regression.BT.LRB.Bo1.X, StringTable.GetString(39112), StringTable.GetString(956251), OwnerPanel)

            End If
        End Sub

    End Class

End Namespace
