Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder24

#Region "Routine 11490 of BBNCSS1"
    Private Sub BuildFirstSection()
        Dim NumCols() As Integer
        Dim Factor() As Double
        Dim NmuRuler As ReportTypes.RulerType

        With _panelForm
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1163328))
            ReportSettings.PageLayout.OutputWidth = 7 + ColumnOffset
            _linesOnPage = 0
            ReportPrinter.AddSectionEntry(29, 89, _sectionIndex, _sectionLists)
        End With
        _header.FirstSectionTitle = 1

        NumCols = New Integer() {0, _modelResults.FmtV(0), _modelResults.FmtV(2), _modelResults.FmtV(12), _
            _modelResults.FmtV(8), _modelResults.FmtV(2), _modelResults.FmtV(12), _modelResults.FmtV(8), _
            _modelResults.FmtV(0)}
        Factor = New Double() {0, 0.5, 2, 0.9, 0.9, 0.9, 0.8, 0.8, 0.7}
        ' NumCols and Factor are paired by index, giving one format width and one factor per
        ' column position, so both arrays must keep the same length and order as the columns
        ' written below.
        ReportPrinter.BuildRulerFromSpacing(NmuRuler, DecimalPlaces, Factor, NumCols)
        For LoopIndex = 1 To _modelResults.NAX
            _rowIndex = _modelResults.i(LoopIndex)
            _rowValues = New Object(7) {}

            If _linesOnPage = 0 Then
                _header.TitleRuler = NmuRuler
                ReportPrinter.WriteTitleBlock(_header)   'New Table
                ReportPrinter.ApplyTabStops(_rulers(1), _header)

                ReportPrinter.ApplyFormatting(_header, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(865479), 0, _header)
                ReportPrinter.WriteBlankLine(_header)
                ReportPrinter.ApplyTabStops(NmuRuler, _header)
                ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(863256), 0, _
                    StringTable.GetString(863256), 0, StringTable.GetString(863256), 0, _
                    StringTable.GetString(853160), 0, StringTable.GetString(853160), 0, _
                    StringTable.GetString(853160), 0, _header)
                ReportPrinter.WriteRow(StringTable.GetString(951465), 0, StringTable.GetString(650404), 0, _
                    StringTable.GetString(799438), 0, StringTable.GetString(845474), 0, _
                    StringTable.GetString(650404), 0, StringTable.GetString(799438), 0, _
                    StringTable.GetString(845474), 0, _header)
                ReportPrinter.ApplyFormatting(_header, 0, 0)

            End If
            _linesOnPage = _linesOnPage + 1
            _rowValues(1) = _modelResults.Mdl.XLab(_rowIndex)
            ' Degrees of freedom for the k-th row are: k entered; N plus NoInt minus k minus 1
            ' residual; NAX minus k still to add; and DFe for the full model.
            _dfEntered = LoopIndex : _dfResidual = _modelResults.N + _modelResults.Mdl.NoInt - LoopIndex - 1
            _dfRemaining = _modelResults.NAX - LoopIndex : _dfError = _modelResults.DFe

            ' These sentinel values are kept when a test cannot be computed, so the row still gets
            ' all seven cells.
            _fToEnter = -1.7E+308 : _pToEnter = -1.7E+308
            _fChange = -1.7E+308 : _pChange = -1.7E+308

            ' With Sqr2 0.5, k 1, N 20 and NoInt 0, dfResidual is 18 and F is (0.5/1)/(0.5/18) =
            ' 18. The guard also blocks division by zero when Sqr2 reaches 1.
            If _dfEntered > 0 AndAlso _dfResidual > 0 AndAlso 1 - _modelResults.Mat.Sqr2(_rowIndex) > 0 Then
                _fToEnter = (_modelResults.Mat.Sqr2(_rowIndex)) / _dfEntered / ((1 - _modelResults.Mat.Sqr2(_rowIndex)) / _dfResidual)
                _pToEnter = 1 - NormalDistribution.FCdf(_fToEnter, _dfEntered, _dfResidual)
            End If

            ' Tests the gain from this row's Sqr2 to RSquare over the remaining terms. With
            ' RSquare 0.8, Sqr2 0.5, NAX 3, k 1 and DFe 16, F is (0.3/2)/(0.2/16) = 12. It stays
            ' at the sentinel for the last row, where dfRemaining is 0.
            If _dfRemaining > 0 AndAlso _dfError > 0 AndAlso 1 - _modelResults.RSquare > 0 Then
                _fChange = (_modelResults.RSquare - _modelResults.Mat.Sqr2(_rowIndex)) / _dfRemaining / ((1 - _modelResults.RSquare) / _dfError)
                _pChange = 1 - NormalDistribution.FCdf(_fChange, _dfRemaining, _dfError)
            End If

            _rowValues(2) = ValueFormatter.FormatValue(_modelResults.Mat.Sqr2(_rowIndex), _modelResults.Fmt(2))
            _rowValues(3) = ValueFormatter.FormatValue(_fToEnter, _modelResults.Fmt(12))
            _rowValues(4) = ValueFormatter.FormatValue(_pToEnter, _modelResults.Fmt(8))
            _rowValues(5) = ValueFormatter.FormatValue(_modelResults.RSquare - _modelResults.Mat.Sqr2(_rowIndex), _modelResults.Fmt(2))
            _rowValues(6) = ValueFormatter.FormatValue(_fChange, _modelResults.Fmt(12)) : _rowValues(7) = ValueFormatter.FormatValue(_pChange, _modelResults.Fmt(8))
            ReportPrinter.WriteCellRow(7, _modelResults.SkipChars, _rowValues, DecimalPlaces, _header)

            ' Resetting _linesOnPage here makes the next iteration write a new title block and
            ' column headings.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit - 3 Or LoopIndex = _modelResults.NAX Then
                _linesOnPage = 0
                ReportPrinter.WriteCells(StringTable.GetString(37796), 0, _header)
                ReportPrinter.WriteCells(StringTable.GetString(863273), 0, _header)
                ReportPrinter.WriteCells(StringTable.GetString(863439), 0, _header)
                ReportPrinter.WriteSectionBreaks(_header)
            End If
        Next

    End Sub
#End Region


#Region "Routine 12450 of BBNCSS1"
    Private Sub AppendSectionNotes()
        _fontSize = 0
        If _annotationItems(3).Values(0) <> 0 Then
            If _modelResults.BT.Active Then
                ' The histogram built from B(0) is drawn only when NoInt is 0. After it, each
                ' variable gets one histogram from B at its _rowIndex, titled with its XLab label.
                If _modelResults.Mdl.NoInt = 0 Then
                    PlotRenderer.CreateHistogram("", _annotationItems(270).Values(0), CInt(_annotationItems(271).Values(0)), _annotationItems(270).Colum, _fontSize, _extraLabels, _modelResults.BT.Nb, _modelResults.BT.MRB.B(0).X, StringTable.GetString(39112), StringTable.GetString(1163377), _panelForm)
                End If

                For LoopIndex = 1 To _modelResults.NAX
                    _rowIndex = _modelResults.i(LoopIndex)
                    PlotRenderer.CreateHistogram("", _annotationItems(270).Values(0), CInt(_annotationItems(271).Values(0)), _annotationItems(270).Colum, _fontSize, _extraLabels, _modelResults.BT.Nb, _modelResults.BT.MRB.B(_rowIndex).X, StringTable.GetString(39112), StringTable.GetString(1163406) & _modelResults.Mdl.XLab(_rowIndex) & StringTable.GetString(36888), _panelForm)
                Next
            End If

        End If
    End Sub
#End Region


End Class
End Namespace
