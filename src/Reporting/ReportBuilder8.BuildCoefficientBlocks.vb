' Draws a series of histograms of the regression's BT.LRB values onto _panelForm, using the same
' cell 122 and 123 settings, captions and BT.Nb for every chart.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder8

        Private Sub BuildCoefficientBlocks()
            ' Reset so each build passes the same starting count into the first CreateHistogram
            ' call, whatever an earlier build left in the field.
            _iterationCount = 0

            ' A zero in the first value of cell 6 skips every chart.
            If _cells(6).Values(0) <> 0 Then

                ' The B0 chart, like the Bo0 chart below, is drawn only when NoInt is zero; for
                ' any other value only B1, r, R2, S and Bo1 are drawn.
                If _regression.NoInt = 0 Then
                    PlotRenderer.CreateHistogram("", _cells(122).Values(0), CInt(_cells(123).Values(0)), _cells(122).BlankSpces, _iterationCount, _captions, _regression.BT.Nb, _regression.BT.LRB.B0.X, StringTable.GetString(39112), StringTable.GetString(955983), _panelForm)
                End If
                ' The calls differ only in the LRB series and the second title; the first title,
                ' 39112, is shared.
                PlotRenderer.CreateHistogram("", _cells(122).Values(0), CInt(_cells(123).Values(0)), _cells(122).BlankSpces, _iterationCount, _captions, _regression.BT.Nb, _regression.BT.LRB.B1.X, StringTable.GetString(39112), StringTable.GetString(956024), _panelForm)
                PlotRenderer.CreateHistogram("", _cells(122).Values(0), CInt(_cells(123).Values(0)), _cells(122).BlankSpces, _iterationCount, _captions, _regression.BT.Nb, _regression.BT.LRB.r.X, StringTable.GetString(39112), StringTable.GetString(956057), _panelForm)
                PlotRenderer.CreateHistogram("", _cells(122).Values(0), CInt(_cells(123).Values(0)), _cells(122).BlankSpces, _iterationCount, _captions, _regression.BT.Nb, _regression.BT.LRB.R2.X, StringTable.GetString(39112), StringTable.GetString(956102), _panelForm)
                PlotRenderer.CreateHistogram("", _cells(122).Values(0), CInt(_cells(123).Values(0)), _cells(122).BlankSpces, _iterationCount, _captions, _regression.BT.Nb, _regression.BT.LRB.S.X, StringTable.GetString(39112), StringTable.GetString(956143), _panelForm)
                If _regression.NoInt = 0 Then
                    PlotRenderer.CreateHistogram("", _cells(122).Values(0), CInt(_cells(123).Values(0)), _cells(122).BlankSpces, _iterationCount, _captions, _regression.BT.Nb, _regression.BT.LRB.Bo0.X, StringTable.GetString(39112), StringTable.GetString(956198), _panelForm)
                End If
                ' Bo1 is drawn whatever NoInt is, unlike Bo0.
                PlotRenderer.CreateHistogram("", _cells(122).Values(0), CInt(_cells(123).Values(0)), _cells(122).BlankSpces, _iterationCount, _captions, _regression.BT.Nb, _regression.BT.LRB.Bo1.X, StringTable.GetString(39112), StringTable.GetString(956251), _panelForm)

            End If
        End Sub
    End Class
End Namespace
