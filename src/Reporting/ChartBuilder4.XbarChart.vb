' Builds an Xbar-style QC chart and the values and titles that go with it, all from shared class
' state such as QcParams, XbarItems and ParentPanel. WriteNoteAndXbarChart appends a note and,
' when the Xbar plot is switched on, resets SampleCount and calls DrawXbarChart. DrawXbarChart
' fills an array of plot lines with points or bands for each observation, adds a fitted line and a
' spec band across the whole range, sets the labels and passes everything to
' DensityPlotTypes.RenderPlot. StoreXbarValues writes each observation's xbar to storage by row,
' and SetReportTitles fills the header. XbarItems must hold entries 1 to obscount before drawing
' or storing.
Namespace Reporting
Partial Friend NotInheritable Class ChartBuilder4

	Private Sub WriteNoteAndXbarChart()

		Call NoteWriter.AppendText(ParentPanel.RichTextBox_Notes, StringTable.GetString(809633))

		' The note is appended every time, but the chart is drawn only when ShowXBARplot is
		' nonzero.
		If QcParams.ShowXBARplot <> 0 Then

			SampleCount = 1

			DrawXbarChart()

		End If

	End Sub

	Private Sub DrawXbarChart()

		' With no observations there is nothing to plot, and the code below reads XbarItems(1) and
		' XbarItems(obscount).
		If QcParams.obscount < 1 Then

			Exit Sub

		End If

		Try

		' Slot 1 receives the plotted values, 2 the per-observation reference, 3 the fitted line,
		' 4 and 5 the primary and secondary limit bands, and 9 the spec band. The k bands go into
		' consecutive slots that start at PlotLineKind.Start.
		Dim QCPlotLineArray(9) As DensityPlotTypes.QCPlotLineDataType
			Dim i As Integer, nextpl As Integer, maxcol As Integer
			For i = 0 To 9
				Call QCPlotLineArray(i).Initialize(1)
			Next

			' nextpl and maxcol are passed unchanged to RenderPlot.
			nextpl = 44
			maxcol = 45

		Dim LabTypeC As ScatterPlots.LabelSubstitutesType
		Dim xtype As DensityPlotTypes.PlotLineKind
		Dim k As Integer, kstart As Double, kfinish As Double
		Dim lims() As Double, cumdiff As Double
		
		    For LabelCount = 1 To QcParams.obscount

		        ' ChartType 0 plots each item's xbar, and any other type plots SSTotal. When
		        ' PrimaryFlag is 0, every point gets the flag True. Otherwise the flag is True
		        ' only when the value lies strictly outside XPriLimits: with Lower 4 and Upper 6,
		        ' a value of 6.2 gives True and a value of 6 gives False.
		        If QcParams.ChartType = 0 Then

		            If QcParams.PrimaryFlag = 0 Then

		                Call DensityPlotTypes.AddXbarPoints(CDbl(LabelCount), _
		                                     XbarItems(LabelCount).xbar, True, _
		                                     QCPlotLineArray(1).Groups(1), _
		                                     XbarItems(LabelCount).Xruns, _
		                                     ColumnNames(LabelCount), _
		                                     "", _
		                                     FooterLabels(LabelCount))
		            Else

		                Call DensityPlotTypes.AddXbarPoints(CDbl(LabelCount), _
		                                     XbarItems(LabelCount).xbar, _
		                                     XbarItems(LabelCount).xbar > _
		                                     XbarItems(LabelCount).XPriLimits.Upper Or _
		                                     XbarItems(LabelCount).xbar < _
		                                     XbarItems(LabelCount).XPriLimits.Lower, _
		                                     QCPlotLineArray(1).Groups(1), _
		                                     XbarItems(LabelCount).Xruns, _
		                                     ColumnNames(LabelCount), _
		                                     "", _
		                                     FooterLabels(LabelCount))
		            End If
		        Else
		            If QcParams.PrimaryFlag = 0 Then

		                Call DensityPlotTypes.AddXbarPoints(CDbl(LabelCount), _
		                     XbarItems(LabelCount).SSTotal, True, _
		                                     QCPlotLineArray(1).Groups(1), _
		                                     XbarItems(LabelCount).Xruns, _
		                                     ColumnNames(LabelCount), _
		                                     "", _
		                                     FooterLabels(LabelCount))
		            Else

		                Call DensityPlotTypes.AddXbarPoints(CDbl(LabelCount), _
		                                     XbarItems(LabelCount).SSTotal, _
		                                     XbarItems(LabelCount).SSTotal > _
		                                     XbarItems(LabelCount).XPriLimits.Upper Or _
		                                     XbarItems(LabelCount).SSTotal < _
		                                     XbarItems(LabelCount).XPriLimits.Lower, _
		                                     QCPlotLineArray(1).Groups(1), _
		                                     XbarItems(LabelCount).Xruns, _
		                                     ColumnNames(LabelCount), _
		                                     "", _
		                                     FooterLabels(LabelCount))
		            End If
		        End If

		        ' The reference for each observation is the GridValues entry for its segment and
		        ' DecimalPlaces on ChartType 0, and EwmaRbar on any other type.
		        If QcParams.ChartType = 0 Then
		        Call DensityPlotTypes.AddPlotPoint(LabelCount, _
		            GridValues(XbarItems(LabelCount).Segment, DecimalPlaces), _
		                              QCPlotLineArray(2).Groups(1))

		        Else
		            Call DensityPlotTypes.AddPlotPoint(CDbl(LabelCount), _
		                                      XbarItems(LabelCount).EwmaRbar, _
		                                      QCPlotLineArray(2).Groups(1))

		        End If

		        ' Each limit band is added as a lower/upper pair, and only when its flag is set.
		        If QcParams.PrimaryFlag <> 0 Then
		            Call DensityPlotTypes.AddPlotPoint(CDbl(LabelCount), _
		                                      XbarItems(LabelCount).XPriLimits.Lower, _
		                                      XbarItems(LabelCount).XPriLimits.Upper, _
		                                      QCPlotLineArray(4).Groups(1))
		        End If

		        If QcParams.SecondaryFlag <> 0 Then
		            Call DensityPlotTypes.AddPlotPoint(CDbl(LabelCount), _
		                                      XbarItems(LabelCount).XSecLimits.Lower, _
		                                      XbarItems(LabelCount).XSecLimits.Upper, _
		                                      QCPlotLineArray(5).Groups(1))
		        End If

		' Three bands are built for each observation, for k = 3, 2 and 1. cumdiff is the distance
		' from the reference to the primary upper limit, divided by PrimaryMult. With reference
		' 10, Upper 13 and PrimaryMult 3, cumdiff is 1 and the bands are 7..13, 8..12 and 9..11.
		' If PrimaryMult is not positive, cumdiff is 0 and all three bands collapse onto the
		' reference without any division.
		xtype = DensityPlotTypes.PlotLineKind.Start
		For k = 3 To 1 Step -1
		    
		    If QcParams.ChartType = 0 Then
		        If QcParams.PrimaryMult > 0 Then
		            cumdiff = (XbarItems(LabelCount).XPriLimits.Upper - _
		                       GridValues(XbarItems(LabelCount).Segment, DecimalPlaces)) / _
		                QcParams.PrimaryMult
		        Else
		            cumdiff = 0.0#
		        End If
		        kstart = GridValues(XbarItems(LabelCount).Segment, DecimalPlaces) + (cumdiff * k)
		        kfinish = GridValues(XbarItems(LabelCount).Segment, DecimalPlaces) + (cumdiff * (-k))
		    Else
		       
		        If QcParams.PrimaryMult > 0 Then
		            cumdiff = (XbarItems(LabelCount).XPriLimits.Upper - _
		                      XbarItems(LabelCount).EwmaRbar) / QcParams.PrimaryMult
		        Else
		            cumdiff = 0.0#
		        End If
		        kstart = XbarItems(LabelCount).EwmaRbar + (cumdiff * k)
		        kfinish = XbarItems(LabelCount).EwmaRbar + (cumdiff * (-k))
		    End If

		    ' kfinish is passed before kstart, so when cumdiff is positive the lower end comes
		    ' first.
		    Call DensityPlotTypes.AddPlotPoint(CDbl(LabelCount), _
		                              kfinish, _
		                              kstart, _
		                              QCPlotLineArray(xtype).Groups(1))

		    xtype += 1

		Next

		Next 'LabelCount

		

		    ' ExtraOffset and ExtraLength are the positions at which the fitted line is evaluated
		    ' for the first and last observation. Depending on CalcRows.Method, they come from
		    ' obscount, from the ChartRows bounds or from the Row of the first and last items. A
		    ' Method outside 0 to 5 leaves whatever values they already held.
		    Select Case QcParams.CalcRows.Method
		        Case 0
		            ExtraOffset = 1
		            ExtraLength = QcParams.obscount
		        Case 1
		            ExtraOffset = QcParams.ChartRows.FirstRow
		            ExtraLength = QcParams.ChartRows.LastRow
		        Case 2
		            ExtraOffset = 1
		            ExtraLength = QcParams.obscount
		        Case 3
		            ' Covers the last N rows; for example, Last 50 and N 20 give 31 to 50.
		            ExtraOffset = QcParams.ChartRows.Last - QcParams.ChartRows.N + 1
		            ExtraLength = QcParams.ChartRows.Last
		        Case 4
		            ExtraOffset = XbarItems(1).Row
		            ExtraLength = XbarItems(QcParams.obscount).Row
		        Case 5
		            ExtraOffset = XbarItems(1).Row
		            ExtraLength = XbarItems(QcParams.obscount).Row
		    End Select

			ReDim lims(2)
		    ' Each end uses the intercept axbar and slope bxbar of its own item's segment, and
		    ' Math.Abs makes a negative segment number index the same coefficients as its positive
		    ' counterpart. Only two points are added, at x = 1 and x = obscount, so the fitted
		    ' line runs straight between them.
		    lims(1) = QcParams.axbar(Math.Abs(XbarItems(1).Segment)) + _
		              QcParams.bxbar(Math.Abs(XbarItems(1).Segment)) * ExtraOffset
		    lims(2) = QcParams.axbar(Math.Abs(XbarItems(QcParams.obscount).Segment)) + _
		             QcParams.bxbar(Math.Abs(XbarItems(QcParams.obscount).Segment)) * ExtraLength

			Call DensityPlotTypes.AddPlotPoint(1.0#, lims(1), _
			                          QCPlotLineArray(3).Groups(1))

			Call DensityPlotTypes.AddPlotPoint(CDbl(QcParams.obscount), lims(2), _
			                          QCPlotLineArray(3).Groups(1))

			ReDim lims(2)
			' A disabled spec limit becomes -1.7E+308, close to the most negative Double. The same
			' pair is added at x = 1 and at x = obscount, so the band spans the whole chart.
			lims(1) = If(QcParams.LowerSpecFlag <> 0, _
			                QcParams.LowerSpec, _
			                -1.7E+308)
			lims(2) = If(QcParams.UpperSpecFlag <> 0, _
			                QcParams.UpperSpec, _
			                -1.7E+308)

			Call DensityPlotTypes.AddPlotPoint(1.0#, lims(1), lims(2), _
			                      QCPlotLineArray(9).Groups(1))


			Call DensityPlotTypes.AddPlotPoint(CDbl(QcParams.obscount), _
			                           lims(1), lims(2), _
			                           QCPlotLineArray(9).Groups(1))



			' ChartType chooses the main and Y-axis label strings. A value outside 0 to 3 leaves M
			' and Y unset, and the title T is M followed by a fixed suffix.
			Select Case QcParams.ChartType
				Case 0
					LabTypeC.M = StringTable.GetString(198185)
					LabTypeC.Y = StringTable.GetString(220365)
				Case 1
					LabTypeC.M = StringTable.GetString(374161)
					LabTypeC.Y = StringTable.GetString(923481)
				Case 2
					LabTypeC.M = StringTable.GetString(2586)
					LabTypeC.Y = StringTable.GetString(911305)
				Case 3
					LabTypeC.M = StringTable.GetString(42260)
					LabTypeC.Y = StringTable.GetString(1335499)
			End Select

			LabTypeC.T = LabTypeC.M & StringTable.GetString(223631)


			' When a label variable is set, the X-axis label is taken from AxisLabels at
			' HighlightIndex.
			If QcParams.LabelVar > 0 Then
		        LabTypeC.X = AxisLabels(HighlightIndex)
			Else
				LabTypeC.X = StringTable.GetString(553675)
			End If

			LabTypeC.G = StringTable.GetString(24172)
			LabTypeC.XVarDataType = QcParams.LabelVarDataType
			Call DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Xbar, _
			                   QcParams.obscount, _
			                   QCPlotLineArray, _
			                   LabTypeC, _
			                   nextpl, maxcol, _
			                   ZeroLineIndex, _
			                   TitleLabels, _
			                   ActiveCount, _
			                   StatusText, _
			                   SeriesSettings, _
			                   ParentPanel, _
			                   0)
		Catch exc As Exception
		' Any exception while building or rendering ends up here, so no chart is drawn and
		' FormatText is set to a table string.
		FormatText = StringTable.GetString(1335548)
		End Try

	End Sub

	Private Sub StoreXbarValues()


		' A FontSize of zero exits early, so no note is added and no values are written.
		If FontSize = 0 Then

			Exit Sub

		End If


		Call NoteWriter.AppendText(ParentPanel.RichTextBox_Notes, StringTable.GetString(809692))

		' PointIndexes(1) starts at 1. It and GridCounts are passed to every WriteStorageValue
		' call together with the item's Row.
		PointIndexes(1) = 1


		For SelectedIndex = 1 To QcParams.obscount
			' The loop calls ProgressReporter.DoEvents every 500 items, and once more after the
			' loop so the remaining items are covered.
			If SelectedIndex Mod 500 = 0 Then
					ProgressReporter.DoEvents()
				End If


			Call CellWriter.WriteStorageValue(XbarItems(SelectedIndex).xbar, _
			                   1, _
			                   1, _
			        XbarItems(SelectedIndex).Row, _
			        PointIndexes, _
			        GridCounts)


		Next SelectedIndex
		ProgressReporter.DoEvents()

	End Sub

	Private Sub SetReportTitles()

		HeaderInfo.Ptt.Title = StringTable.GetString(882381)
		' Comparing a string with > "" is true for any non-empty string. Only then is the second
		' title line set, from a fixed prefix plus the subtitle; otherwise Line1a and Line1b keep
		' their previous values.
		If QcParams.ReportSubTitle > "" Then
			HeaderInfo.Ptt.Line1a = StringTable.GetString(842272)
			HeaderInfo.Ptt.Line1b = _
			        QcParams.ReportSubTitle
		End If

	End Sub

End Class
End Namespace
