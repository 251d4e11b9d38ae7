Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.PowerPacks
Imports System.Math

Namespace FENBEFEN
Partial Public NotInheritable Class Props2corr2014

	Private Sub FillReportFields()
		' AliasDefn stays zero unless row 91's value is positive; otherwise it is one more than row 43's
		' value, so 4 gives 5. The state and its input record must hold the same value.
		If _dataRows(91).ParagraphValues(0) > 0 Then
			_calcState.AliasDefn = _dataRows(43).ParagraphValues(0) + 1
			_calcState.InputRecord.Psi = _dataRows(43).ParagraphValues(0) + 1
		Else
			_calcState.AliasDefn = 0
			_calcState.InputRecord.Psi = 0
		End If

		' Abs keeps vSamplesize non-negative whatever sign the cumulative probability returns. Both
		' copies are computed from the same input.
		_calcState.vSamplesize = Abs(Reporting.MathHelper.ReadDouble(_dataRows(44).ParagraphValues(0)))
		_calcState.InputRecord.Kappa = Abs(Reporting.MathHelper.ReadDouble(_dataRows(44).ParagraphValues(0)))

		' Every text uses the same _lookupOffset, so changing it shifts all labels together.
		_calcState.TitleText = Reporting.ValueFormatter.GetFormat(_dataRows(457).ParagraphValues(0), _lookupOffset)
		_calcState.SubtitleText = Reporting.ValueFormatter.GetFormat(_dataRows(456).ParagraphValues(0), _lookupOffset)
		_calcState.SizeLabel = Reporting.ValueFormatter.GetFormat(_dataRows(20).ParagraphValues(0), _lookupOffset)
		_calcState.LevelLabel = Reporting.ValueFormatter.GetFormat(_dataRows(7).ParagraphValues(0), _lookupOffset)
		_calcState.PowerLabel = Reporting.ValueFormatter.GetFormat(_dataRows(19).ParagraphValues(0), _lookupOffset)
		_calcState.SampleLabel = Reporting.ValueFormatter.GetFormat(_dataRows(20).ParagraphValues(0), _lookupOffset)
		_calcState.AlphaLabel = Reporting.ValueFormatter.GetFormat(_dataRows(15).ParagraphValues(0), _lookupOffset)

		' The heading reuses row 457, so it matches TitleText.
		_cellRow.HeadingText = Reporting.ValueFormatter.GetFormat(_dataRows(457).ParagraphValues(0), _lookupOffset)
		_cellRow.AlphaLabel = Reporting.ValueFormatter.GetFormat(_dataRows(15).ParagraphValues(0), _lookupOffset)
		_cellRow.LevelLabel = Reporting.ValueFormatter.GetFormat(_dataRows(7).ParagraphValues(0), _lookupOffset)
		_cellRow.PowerLabel = Reporting.ValueFormatter.GetFormat(_dataRows(19).ParagraphValues(0), _lookupOffset)
		_cellRow.SampleLabel = Reporting.ValueFormatter.GetFormat(_dataRows(20).ParagraphValues(0), _lookupOffset)
		_cellRow.LowerLabel = Reporting.ValueFormatter.GetFormat(_dataRows(508).ParagraphValues(0), _lookupOffset)
		_cellRow.UpperLabel = Reporting.ValueFormatter.GetFormat(_dataRows(509).ParagraphValues(0), _lookupOffset)
	End Sub
End Class
End Namespace
