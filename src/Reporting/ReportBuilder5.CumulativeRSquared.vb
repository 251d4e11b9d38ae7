' Writes a table with one row per independent variable, taken in the order given by _model.i, and
' then draws bootstrap histograms. Each row shows the R-squared stored for that step with its F
' test and p-value. It also shows the R-squared the full model adds beyond that step, with a
' partial F test. Both methods drive shared class fields such as _rowIndex2, _rowIndex, _header
' and _linesOnPage. BuildPrimaryReport sets the output width, registers the section and builds the
' title ruler before its loop relies on them.
Imports System.Drawing.Drawing2D
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder5

	Private Sub BuildPrimaryReport()

	Dim ni() As Integer
	Dim px() As Double
	Dim ttl As ReportTypes.RulerType

	With _panelForm
	NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1163328))
	End With

	'Insure that there is enough output columns - 6.0.0 - Vibration
	ReportSettings.PageLayout.OutputWidth = 7 + _baseOffset

	'Start the section counter.
	_linesOnPage = 0
	Call ReportPrinter.AddSectionEntry ( 29, 89, _sectionCount, _sectionLists )
	_header.FirstSectionTitle=1

	'Set up the title ruler.
	ni = {0, _model.FmtV(0), _model.FmtV(2), _model.FmtV(12), _model.FmtV(8), _model.FmtV(2), _model.FmtV(12), _model.FmtV(8), _model.FmtV(0)}
	' The nine widths in px pair position by position with the nine format values in ni when the
	' ruler is built.
	px = {0.0, 0.5, 2.0, 0.9, 0.9, 0.9, 0.8, 0.8, 0.7}
	Call ReportPrinter.BuildRulerFromSpacing(ttl, _sectionNumber, px, ni)

	'Loop over the independent variables.
	For _rowIndex2 = 1 To _model.NAX
		' _rowIndex2 counts steps from 1 to NAX, and _rowIndex is the model's variable index for
		' that step.
		_rowIndex = _model.i( _rowIndex2 )
		' Cells 1 to 7 are filled below, and cell 0 is left unused.
		ReDim _rowValues(7)
		'Write title if needed.
		If _linesOnPage = 0 Then

			'Write the title.

			_header.TitleRuler = ttl
			' Titles are written only when _linesOnPage is 0, which happens at the start and after
			' each page break below.
			Call ReportPrinter.WriteTitleBlock ( _header)
			Call ReportPrinter.ApplyTabStops(_rulers(1),_header)
			Call ReportPrinter.ApplyFormatting(_header,1,1)
			Call ReportPrinter.WriteSectionTitle(StringTable.GetString(865479),0, _header )
			Call ReportPrinter.WriteBlankLine( _header)
			Call ReportPrinter.ApplyTabStops(ttl,_header)
			Call ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(863256), 0, StringTable.GetString(863256), 0, StringTable.GetString(863256), 0, StringTable.GetString(853160), 0, StringTable.GetString(853160), 0, StringTable.GetString(853160), 0, _header)
			Call ReportPrinter.WriteRow(StringTable.GetString(951465), 0, StringTable.GetString(650404), 0, StringTable.GetString(799438), 0, StringTable.GetString(845474), 0, StringTable.GetString(650404), 0, StringTable.GetString(799438), 0, StringTable.GetString(845474), 0, _header)
			Call ReportPrinter.ApplyFormatting(_header,0,0)
		End If
		_linesOnPage = _linesOnPage + 1

		_rowValues(1)=_model.Mdl.XLab(_rowIndex)
		_dfRegression = _rowIndex2
		' For example, N=20, NoInt=0 and step 2 give 20+0-2-1=17 residual degrees of freedom.
		_dfResidual = _model.N + _model.Mdl.NoInt - _rowIndex2 - 1
		_dfRegressionPartial = _model.NAX - _rowIndex2
		_dfResidualPartial = _model.DFe

		' The sentinel -1.7e308 stays in place whenever degrees of freedom are not positive or
		' R-squared reaches 1, and it is formatted as is.
		_fStatistic = -1.7e308
		_pValue = -1.7e308
		_fStatisticPartial = -1.7e308
		_median = -1.7e308
		If _dfRegression > 0 AndAlso _dfResidual > 0 Then
			If 1 - _model.Mat.Sqr2(_rowIndex) > 0 Then
				' For example, R-squared 0.6 with 2 and 17 degrees of freedom gives
				' 0.3/(0.4/17)=12.75.
				_fStatistic = _model.Mat.Sqr2(_rowIndex) / _dfRegression / ((1 - _model.Mat.Sqr2(_rowIndex)) / _dfResidual)
				_pValue = 1 - NormalDistribution.FCdf(_fStatistic,_dfRegression,_dfResidual)
			End If
		End If
		If _dfRegressionPartial > 0 AndAlso _dfResidualPartial > 0 Then
			If 1 - _model.RSquare > 0 Then
				' The gain of the full RSquare over this step is spread over the variables not yet
				' entered and tested against the full model's residual. For example, 0.8 and 0.6
				' with 2 and 15 degrees of freedom give 0.1/(0.2/15)=7.5.
				_fStatisticPartial = (_model.RSquare - _model.Mat.Sqr2(_rowIndex)) / _dfRegressionPartial / ((1 - _model.RSquare) / _dfResidualPartial)
				' _median holds the p-value of this partial F.
				_median = 1 - NormalDistribution.FCdf(_fStatisticPartial,_dfRegressionPartial,_dfResidualPartial)
			End If
		End If

		_rowValues(2) = ValueFormatter.FormatValue(_model.Mat.Sqr2(_rowIndex),_model.Fmt(2))
		_rowValues(3) = ValueFormatter.FormatValue(_fStatistic,_model.Fmt(12))
		_rowValues(4) = ValueFormatter.FormatValue(_pValue,_model.Fmt(8))
		_rowValues(5) = ValueFormatter.FormatValue(_model.RSquare - _model.Mat.Sqr2(_rowIndex),_model.Fmt(2))
		_rowValues(6) = ValueFormatter.FormatValue(_fStatisticPartial,_model.Fmt(12))
		_rowValues(7) = ValueFormatter.FormatValue(_median,_model.Fmt(8))

		Call ReportPrinter.WriteCellRow(7, _model.SkipChars, _rowValues,_sectionNumber, _header)
		' The page is closed near the page limit or after the last variable, and the reset forces
		' titles on the next row.
		If ReportSettings.PageLayout.CurrentPage >= (ReportSettings.PageLayout.PageLimit - 3) Or _rowIndex2 = _model.NAX Then
			_linesOnPage = 0
			Call ReportPrinter.WriteBlankLine( _header)
			Call ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _header )
			Call ReportPrinter.WriteCells(StringTable.GetString(863273), 0, _header )
			Call ReportPrinter.WriteCells(StringTable.GetString(863439), 0, _header )
			Call ReportPrinter.WriteSectionBreaks( _header)
		End If
	Next _rowIndex2

	End Sub

	Private Sub AppendBtNotes()

	Dim tx As String
	Dim ax As String
	Dim co() As Object

	_lastRow = 0
	' Histograms are drawn only when this paragraph flag is nonzero and bootstrap results are
	' active.
	If _dataRows(3).ParagraphValues(0) <> 0 Then
		If _model.BT.Active <> 0 Then
			' The intercept histogram uses B(0) and is drawn only when the model has an intercept.
			If _model.Mdl.NoInt = 0 Then
				tx = ""
				co = _dataRows(270).ParagraphValues
				ax = co(0)
				Call PlotRenderer.CreateHistogram(tx,ax,_dataRows(271).ParagraphValues(0),_dataRows(270).MaxLength,_lastRow,_errors,_model.BT.Nb,_model.BT.MRB.B(0).X,StringTable.GetString(39112),StringTable.GetString(1163377),_panelForm)
				' Whatever ax holds after the call is written back into co(0).
				co(0) = ax
			End If
			For _rowIndex2 = 1 To _model.NAX
				_rowIndex = _model.i(_rowIndex2)
				tx = ""
				co = _dataRows(270).ParagraphValues
				ax = co(0)
				Call PlotRenderer.CreateHistogram(tx,ax,_dataRows(271).ParagraphValues(0),_dataRows(270).MaxLength,_lastRow,_errors,_model.BT.Nb,_model.BT.MRB.B(_rowIndex).X,StringTable.GetString(39112),StringTable.GetString(1163406) & _model.Mdl.XLab(_rowIndex) & StringTable.GetString(36888),_panelForm)
				co(0) = ax
			Next _rowIndex2
		End If
	End If

	End Sub

End Class
End Namespace
