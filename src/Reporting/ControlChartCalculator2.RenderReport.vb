' Writes the charts and notes section of a control chart report from data already stored in this
' class's fields. The fields below are shared with the plotting and section-writing routines this
' method calls: chart parameters, per-observation points with their raw data, captions, labels and
' the chart counts in _chartNumbers. When _bayCount is 2 it produces the enabled overall charts,
' then the histograms, then a picture section for the first chart set. It then walks the segments,
' writing per-segment sections, and finally reserves section slots.
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class ControlChartCalculator2


#Region " PLOT "

	Private _panelForm As FENBEFEN.PanelFrm
	Private _heightData As ReportTypes.HeType
	''' <summary>
	''' Loop counters are kept as class fields rather than locals, so each loop below leaves its
	''' last value behind in the shared state.
	''' </summary>
	Private _rawDataIndex As Integer
	Private _currentIndex As Integer
	Private _bayCount As Integer
	Private _blankText As String
	Private _chartCount As Integer
	Private _segmentCount2 As Integer
	Private _chartFields() As ReportTypes.CellRecord
	''' <summary>
	''' One entry per observation, indexed from 1 to obscount; each entry carries its segment number
	''' and its raw values, indexed from 1 to NumRawData.
	''' </summary>
	Private _xbarPoints() As ChartTypes.Xbartype
	Private _chartParams As ChartTypes.QCXbarParmsType
	Private _groupLabel As String
	Private _chartLabel As String
	Private _captions() As String
	Private _rulerCount2 As Integer
	Private _currentSubgroup As Integer
	Private _sectionListStart As Integer
	Private _sectionListEnd As Integer
	Private _scatterIndex As Integer
	Private _levelValue As Double
	Private _labelTexts() As String
	Private _secondaryLabels() As String


	''' <summary>
	''' Each chart flag is tested on its own, so any mix of charts can be produced; _chartCount is
	''' set just before each producer call.
	''' </summary>
	Private Sub RenderReport()

		ReportSettings.PageLayout.PageBreakFlag = 0

		' Both captions are appended to the notes box before any chart is produced.
		NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _captions(33))

		NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _captions(46))

		If _bayCount = 2 Then

			If _chartParams.ShowXBARplot <> 0 Then
				_chartCount = 1
				FillXbarPlotData()
			End If

			If _chartParams.ShowEwmaXbar <> 0 Then
				_chartCount = 1
				PlotEwmaXbar()
			End If

			If _chartParams.ShowMA <> 0 Then
				_chartCount = 1
				PlotMovingAverage()
			End If

			If _chartParams.showCusum <> 0 Then
				_chartCount = 1
				PlotCusum() ' cusum
			End If

			If _chartParams.ShowRplot <> 0 Then
				_chartCount = 1
				BuildXbarPlotLines()
			End If

			If _chartParams.ShowEwmaR <> 0 Then
				_chartCount = 1
				BuildEwmaPlotLines()
			End If


			If _chartParams.ShowHistogram <> 0 Then
				_chartCount = 2 ' Overlaid
				Dim specText As String
				specText = ""
				' Spec markers are added only when field 203's first value is nonzero. Each
				' enabled limit is appended in the order lower, target, upper, each one preceded
				' by string 50054.
				If _chartFields(203).Values(0) <> 0 Then
					If _chartParams.LowerSpecFlag <> 0 Then
						specText = specText & StringTable.GetString(50054) & _chartParams.LowerSpec.ToString
					End If
					If _chartParams.TargetFlag <> 0 Then
						specText = specText & StringTable.GetString(50054) & _chartParams.Target.ToString
					End If
					If _chartParams.UpperSpecFlag <> 0 Then
						specText = specText & StringTable.GetString(50054) & _chartParams.UpperSpec.ToString
					End If
				End If
				Dim segmentData() As Double
				Dim allData() As Double, valueCount As Integer
				' Zero or one segment gives a single histogram over every observation; more
				' segments give one histogram per segment, with that segment's label added to the
				' title.
				Select Case _chartParams.CalcRows.NumSegments
					Case 0, 1
						' The buffer is sized NumVars times obscount, with index 0 unused, so each
						' observation is expected to hold at most NumVars raw values.
						ReDim allData(_chartParams.NumVars * _chartParams.obscount)
						valueCount = 0
						For _currentIndex = 1 To _chartParams.obscount
							' Observations with segment 0 are left out of the pooled data. For
							' example, 20 observations of 5 values each, two of them in segment 0,
							' give valueCount 90.
							If _xbarPoints(_currentIndex).Segment > 0 Then
								For _rawDataIndex = 1 To _xbarPoints(_currentIndex).NumRawData
									valueCount = valueCount + 1
									allData(valueCount) = _xbarPoints(_currentIndex).RawData(_rawDataIndex)
								Next _rawDataIndex
							End If
						Next _currentIndex
						' The buffer is trimmed to valueCount, so the histogram receives exactly
						' the values that were gathered, at indices 1 to valueCount.
						ReDim Preserve allData(valueCount)
						PlotRenderer.CreateHistogram(specText, _chartFields(20).Values(0), _chartFields(21).Values(0), _chartFields(20).ListIndex, _chartNumbers(2), _secondaryLabels, valueCount, allData, StringTable.GetString(39112), StringTable.GetString(199037), _panelForm)

					Case Else
						For _currentSubgroup = 1 To _chartParams.CalcRows.NumSegments
							ReDim segmentData(_chartParams.NumVars * _chartParams.obscount)
							' Row input labels a segment by its first and last row, adding
							' _blankText when RowKeepMethod is nonzero. Stage input uses
							' _blankText, followed by the stage number only when StageType is 1.
							If _chartParams.InputType = 1 Then ' rows
								If _chartParams.CalcRows.RowKeepMethod = 0 Then
									_groupLabel = StringTable.GetString(987166) & CStr(_chartParams.CalcRows.rFirst(_currentSubgroup)) & StringTable.GetString(920361) & CStr(_chartParams.CalcRows.RLast(_currentSubgroup))
								Else
									_groupLabel = StringTable.GetString(987166) & CStr(_chartParams.CalcRows.rFirst(_currentSubgroup)) & StringTable.GetString(920361) & CStr(_chartParams.CalcRows.RLast(_currentSubgroup)) & _blankText
								End If
							Else  ' stage
								If _chartParams.StageType = 1 Then
									_groupLabel = _blankText & StringTable.GetString(920774) & CStr(_currentSubgroup)
								Else
									_groupLabel = _blankText
								End If
							End If
							valueCount = 0
							For _currentIndex = 1 To _chartParams.obscount
								' Only observations whose Segment equals the current segment
								' number are gathered, and the buffer is refilled from index 1 for
								' each segment.
								If _xbarPoints(_currentIndex).Segment = _currentSubgroup Then
									For _rawDataIndex = 1 To _xbarPoints(_currentIndex).NumRawData
										valueCount = valueCount + 1
										segmentData(valueCount) = _xbarPoints(_currentIndex).RawData(_rawDataIndex)
									Next _rawDataIndex
								End If
							Next _currentIndex
							ReDim Preserve segmentData(valueCount)
							PlotRenderer.CreateHistogram(specText, _chartFields(20).Values(0), _chartFields(21).Values(0), _chartFields(20).ListIndex, _chartNumbers(2), _secondaryLabels, valueCount, segmentData, StringTable.GetString(39112) & _groupLabel, StringTable.GetString(199037), _panelForm)
						Next _currentSubgroup
				End Select
			End If ' Hist


			_chartCount = 1 'Seperate Output


			' A positive _chartNumbers(1) means there are first-set charts to place. Their section
			' title uses the whole ChartRows range rather than a single segment's rows.
			If _chartNumbers(1) > 0 Then
				NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _captions(138))
				_heightData.PictureSizeFlag = 1

				If _chartParams.InputType = 1 Then
					If _chartParams.CalcRows.RowKeepMethod = 0 Then
						_chartLabel = StringTable.GetString(987166) & CStr(_chartParams.ChartRows.First) & StringTable.GetString(920361) & CStr(_chartParams.ChartRows.Last)
					Else
						_chartLabel = StringTable.GetString(987166) & CStr(_chartParams.ChartRows.First) & StringTable.GetString(920361) & CStr(_chartParams.ChartRows.Last) & _blankText
					End If
				Else ' stage
					_chartLabel = _blankText
				End If
				' FirstSectionTitle and PictureSizeFlag are set on the shared height data just
				' before each WritePictureSection call that takes them.
				_heightData.FirstSectionTitle = 1
				ReportPrinter.WritePictureSection(_chartNumbers(1), _captions(129) & _chartLabel, 129, 130, 7, _labelTexts, _rulerCount2, _captions, _rulers, _sectionLists, _heightData)
			End If
		End If   ' plot = 2 Xbar

		'- separate plots for each segments

		For _currentSubgroup = 1 To _segmentCount2

			' For a _bayCount of 1, each segment gets its Xbar section, written only when
			' _sectionListStart is nonzero, and a capability report when showCap is set.
			If _bayCount = 1 Then

				If _chartParams.InputType = 1 Then
					If _chartParams.CalcRows.RowKeepMethod = 0 Then
						_groupLabel = StringTable.GetString(987166) & CStr(_chartParams.CalcRows.rFirst(_currentSubgroup)) & StringTable.GetString(920361) & CStr(_chartParams.CalcRows.RLast(_currentSubgroup))
					Else
						_groupLabel = StringTable.GetString(987166) & CStr(_chartParams.CalcRows.rFirst(_currentSubgroup)) & StringTable.GetString(920361) & CStr(_chartParams.CalcRows.RLast(_currentSubgroup)) & _blankText
					End If
				Else  ' stage
					If _chartParams.StageType = 1 Then
						_groupLabel = _blankText & StringTable.GetString(920774) & CStr(_currentSubgroup)
					Else
						_groupLabel = _blankText
					End If
				End If
				If _sectionListStart <> 0 Then
					WriteXbarSection()
				End If

				If _chartParams.showCap <> 0 Then
					BuildCapabilityReport()
				End If
			End If
			_chartCount = 2 'Overlaid

			If _bayCount = 2 Then

				If _chartParams.InputType = 1 Then
					If _chartParams.CalcRows.RowKeepMethod = 0 Then
						_groupLabel = StringTable.GetString(987166) & CStr(_chartParams.CalcRows.rFirst(_currentSubgroup)) & StringTable.GetString(920361) & CStr(_chartParams.CalcRows.RLast(_currentSubgroup))
					Else
						_groupLabel = StringTable.GetString(987166) & CStr(_chartParams.CalcRows.rFirst(_currentSubgroup)) & StringTable.GetString(920361) & CStr(_chartParams.CalcRows.RLast(_currentSubgroup)) & _blankText
					End If
				Else  ' stage
					If _chartParams.StageType = 1 Then
						_groupLabel = _blankText & StringTable.GetString(920774) & CStr(_currentSubgroup)
					Else
						_groupLabel = _blankText
					End If
				End If
				' A picture is written for a segment only while its number is within
				' _chartNumbers(2). For example, with 3 such charts and 5 segments, segments 4 and
				' 5 get none.
				If _chartNumbers(2) > 0 Then
					NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _captions(138))
					_heightData.PictureSizeFlag = 1
					' A two-slot array is built so that index 1 holds just this segment's label
					' from _secondaryLabels, and the section is written with a count of 1.
					Dim sectionLabels(1) As String
					If _chartNumbers(2) >= _currentSubgroup Then
						sectionLabels(1) = _secondaryLabels(_currentSubgroup)
						_heightData.FirstSectionTitle = 1
						ReportPrinter.WritePictureSection(1, _captions(131) & _groupLabel, 131, 132, 7, sectionLabels, _rulerCount2, _captions, _rulers, _sectionLists, _heightData)
					End If
				End If ' Rplot > 0 

				' The segment section is written after the segment's picture, and only when
				' _sectionListEnd is nonzero.
				If _sectionListEnd <> 0 Then
					WriteSegmentSection()
				End If

			End If  ' plot = 2 Xbar

		Next _currentSubgroup

		' Runs after every segment has been processed and uses the final ruler count and section
		' lists.
		ReportPrinter.ReserveSectionSlots(_scatterIndex, _rulerCount2, _sectionLists, _captions)

	End Sub


#End Region

End Class
End Namespace
