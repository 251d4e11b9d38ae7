' Handles a click on one of the panel's graph buttons by opening the plot form that matches the
' button's item type, and carries that button's saved plot settings through the form and back. The
' clicked button's position in Button1 selects its ControlDefs entry, and the entry's ItemType
' picks a branch of the Select Case. Each branch loads the entry's Values(0) into the form's setup
' string, copies the entry's display options onto the form, and records any linked checkbox's
' value in the shared ReportSettings fields. It then shows the form modally. When the form does
' not report Aborted, the branch writes the edited setup string and ReportSettings.CheckedValue
' back to the entry and the Checkbox1 control, and every branch ends by disposing its form.
Namespace FENBEFEN
Partial Public NotInheritable Class PanelFrm
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Keeps no state of its own. Everything it reads or writes lives in ControlDefs, the Checkbox1
	''' controls, Reporting.ReportSettings, ProcIdNum and the plot forms reached through
	''' Reporting.AppContext.ActiveDocument, so all of these must be set up before a graph button
	''' can be clicked.
	''' </summary>
	Private Sub OnGraphButtonClick(ByVal d As Object, ByVal e As EventArgs)
		
		' Array.IndexOf returns the sender's position in Button1, and that same number then
		' indexes ControlDefs, so the Nth graph button has to correspond to the Nth ControlDefs
		' entry. If d is not an element of Button1 the result is -1, and every ControlDefs(g)
		' access below uses that index.
		Dim g As Integer = Array.IndexOf(Button1, d)
		
		' While ReportSettings.LockCount is nonzero the click has no effect at all: the cursor is
		' not changed, no form opens and nothing is written back.
		If Reporting.ReportSettings.LockCount = 0 Then
			' The clicked entry's item type picks the branch. A type with no matching Case leaves
			' the Select without doing anything.
			Dim i As Integer = ControlDefs(g).ItemType
			' j and m are filled and read only in the item type 74 branch, where they are the two
			' direction candidates that GSDirection can take.
			Dim j As Integer
			Dim m As Integer
			
			Select Case i
				' Item type 46 drives ScatterPlotFrm1, the same form used by item type 50, and
				' passes all four display options from the entry.
				Case 46
					' The wait cursor is set before the form is touched, so it shows while the
					' setup string is loaded and the dialog is prepared.
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					
					With Reporting.AppContext.ActiveDocument.ScatterPlotFrm1
						' Every branch sets GraphicsInitType to 1 before it assigns InString, so
						' each plot form's setup receives the same init mode whichever graph is
						' opened.
						.PlotSetup.SPL.GraphicsInitType = 1
						' Values(0) of the button's own entry holds the saved settings string for
						' this graph. CStr converts whatever object is stored there, and the same
						' slot receives the edited string after the dialog closes.
						.PlotSetup.InString = CStr(ControlDefs(g).Values(0))
					End With
					
					' Copying the options, showing the dialog and writing back all sit inside a
					' Try with an empty Catch. An exception anywhere in that span ends the
					' branch's work without a message, and execution continues at Dispose. Any
					' write-back finished before the exception stays in place.
					Try
						With ControlDefs(g)
							' PlotSubType, ShowRadiusPct, ShowAlpha and ShowNoInt are copied from
							' the clicked entry onto the form's SPL before ShowDialog, so the
							' dialog opens with the panel's per-button display options.
							Reporting.AppContext.ActiveDocument.ScatterPlotFrm1.PlotSetup.SPL.PlotSubType = .PlotSubType
							Reporting.AppContext.ActiveDocument.ScatterPlotFrm1.PlotSetup.SPL.ShowRadiusPct = .ShowRadiusPct
							Reporting.AppContext.ActiveDocument.ScatterPlotFrm1.PlotSetup.SPL.ShowAlpha = .ShowAlpha
							Reporting.AppContext.ActiveDocument.ScatterPlotFrm1.PlotSetup.SPL.ShowNoInt = .ShowNoInt
							' CheckBoxIndex serves both as an index into ControlDefs and as an
							' index into Checkbox1. Any value above zero links a checkbox; zero or
							' less means the button has none.
							Reporting.ReportSettings.HasCheckedBox = (ControlDefs(g).CheckBoxIndex > 0)
							If Reporting.ReportSettings.HasCheckedBox Then
								' The linked checkbox's own ControlDefs entry keeps its state in
								' Values(0). If CBool cannot convert that value, it throws inside
								' the Try, so the dialog is never shown, but the form is still
								' disposed.
								Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(.CheckBoxIndex).Values(0))
							Else
								Reporting.ReportSettings.HasCheckedBox = False
							End If
						End With
						
						' show the graph.
						Dim dg As System.Windows.Forms.DialogResult = Reporting.AppContext.ActiveDocument.ScatterPlotFrm1.ShowDialog
						' see what to do.
						If Not Reporting.AppContext.ActiveDocument.ScatterPlotFrm1.Aborted Then '/ plot form was terminated normally
							' Success is judged by the form's Aborted flag, not by the
							' DialogResult returned. On success this single-line If puts
							' ReportSettings.CheckedValue, as it stands after the dialog, onto the
							' Checkbox1 control at CheckBoxIndex, so any change the plot form made
							' to that shared value shows on the panel.
							If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
							' Values(0) is replaced only here, after a non-aborted close. An
							' aborted close leaves the stored settings string exactly as it was
							' before the click.
							ControlDefs(g).Values(0) = Reporting.AppContext.ActiveDocument.ScatterPlotFrm1.PlotSetup.InString
						End If
					Catch
					End Try
					
					' A form shown with ShowDialog is not disposed when it closes, so each branch
					' disposes its form itself. Because it sits after the Try, this line runs even
					' when the Try caught an exception.
					Reporting.AppContext.ActiveDocument.ScatterPlotFrm1.Dispose()
				' Item type 54 opens ScatterPlotErrorFrm. Before copying the display options, it
				' decides from the procedure id how the data and error inputs are read.
				Case 54
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					
					With Reporting.AppContext.ActiveDocument.ScatterPlotErrorFrm
						.PlotSetup.SPL.GraphicsInitType = 1
						.PlotSetup.InString = CStr(ControlDefs(g).Values(0))
					End With
					
					Try
						With ControlDefs(g)
							' ProcIdNum 387 takes ProcDataInputType directly from
							' ControlDefs(23).Values(0) and leaves both error input types as the
							' form already held them.
							If ProcIdNum = 387 Then
								Reporting.AppContext.ActiveDocument.ScatterPlotErrorFrm.PlotSetup.SPL.ProcDataInputType = CInt(ControlDefs(23).Values(0))
							ElseIf ProcIdNum = 388 Then
								' Procedure 388 fixes the data input type at 4 and reads the Y and
								' X error input types from ControlDefs(20) and ControlDefs(22).
								' For example, a stored 2 in ControlDefs(20) gives YErrorInputType
								' 2.
								Reporting.AppContext.ActiveDocument.ScatterPlotErrorFrm.PlotSetup.SPL.ProcDataInputType = 4
								Reporting.AppContext.ActiveDocument.ScatterPlotErrorFrm.PlotSetup.SPL.YErrorInputType = CInt(ControlDefs(20).Values(0))
								Reporting.AppContext.ActiveDocument.ScatterPlotErrorFrm.PlotSetup.SPL.XErrorInputType = CInt(ControlDefs(22).Values(0))
							Else
								' Any other procedure uses data input type 4 with both error input
								' types set to 1.
								Reporting.AppContext.ActiveDocument.ScatterPlotErrorFrm.PlotSetup.SPL.ProcDataInputType = 4
								Reporting.AppContext.ActiveDocument.ScatterPlotErrorFrm.PlotSetup.SPL.YErrorInputType = 1
								Reporting.AppContext.ActiveDocument.ScatterPlotErrorFrm.PlotSetup.SPL.XErrorInputType = 1
							End If
							
							' The display options are copied only after the input layout is
							' chosen, using the same four fields as the type 46 branch.
							Reporting.AppContext.ActiveDocument.ScatterPlotErrorFrm.PlotSetup.SPL.PlotSubType = .PlotSubType
							Reporting.AppContext.ActiveDocument.ScatterPlotErrorFrm.PlotSetup.SPL.ShowRadiusPct = .ShowRadiusPct
							Reporting.AppContext.ActiveDocument.ScatterPlotErrorFrm.PlotSetup.SPL.ShowAlpha = .ShowAlpha
							
							Reporting.AppContext.ActiveDocument.ScatterPlotErrorFrm.PlotSetup.SPL.ShowNoInt = .ShowNoInt
							' The checkbox link is captured last, right before the dialog, in the
							' same way as in the other scatter branches.
							Reporting.ReportSettings.HasCheckedBox = (ControlDefs(g).CheckBoxIndex > 0)
							If Reporting.ReportSettings.HasCheckedBox Then
								Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(.CheckBoxIndex).Values(0))
							Else
								Reporting.ReportSettings.HasCheckedBox = False
							End If
						End With
						
						' show the graph.
						Dim ez As System.Windows.Forms.DialogResult = Reporting.AppContext.ActiveDocument.ScatterPlotErrorFrm.ShowDialog
						' see what to do.
						If Not Reporting.AppContext.ActiveDocument.ScatterPlotErrorFrm.Aborted Then '/ plot form was terminated normally
							If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
							ControlDefs(g).Values(0) = Reporting.AppContext.ActiveDocument.ScatterPlotErrorFrm.PlotSetup.InString
						End If
					Catch
					End Try
					
					Reporting.AppContext.ActiveDocument.ScatterPlotErrorFrm.Dispose()
				' Item type 94 opens LinePlotFrm and passes only PlotSubType and ShowRadiusPct.
				' ShowAlpha and ShowNoInt on that form keep whatever values they already had.
				Case 94
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					Reporting.AppContext.ActiveDocument.LinePlotFrm.PlotSetup.SPL.GraphicsInitType = 1
					Reporting.AppContext.ActiveDocument.LinePlotFrm.PlotSetup.InString = CStr(ControlDefs(g).Values(0))
					
					Try
						Reporting.AppContext.ActiveDocument.LinePlotFrm.PlotSetup.SPL.PlotSubType = ControlDefs(g).PlotSubType
						Reporting.AppContext.ActiveDocument.LinePlotFrm.PlotSetup.SPL.ShowRadiusPct = ControlDefs(g).ShowRadiusPct
						' Here HasCheckedBox comes from the comparison alone, which already yields
						' False when no checkbox is linked.
						Reporting.ReportSettings.HasCheckedBox = ControlDefs(g).CheckBoxIndex > 0
						If Reporting.ReportSettings.HasCheckedBox Then
							Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(ControlDefs(g).CheckBoxIndex).Values(0))
						End If
						
						' show the graph.
						Dim fv As System.Windows.Forms.DialogResult = Reporting.AppContext.ActiveDocument.LinePlotFrm.ShowDialog
						' see what to do.
						If Not Reporting.AppContext.ActiveDocument.LinePlotFrm.Aborted Then '/ plot form was terminated normally
							If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
							ControlDefs(g).Values(0) = Reporting.AppContext.ActiveDocument.LinePlotFrm.PlotSetup.InString
						End If
					Catch
					End Try
					
					Reporting.AppContext.ActiveDocument.LinePlotFrm.Dispose()
				' Item type 50 drives ScatterPlotFrm1 with the same four display options as item
				' type 46, and both the input and the read-back go through PlotSetup.InString.
				Case 50
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					Reporting.AppContext.ActiveDocument.ScatterPlotFrm1.PlotSetup.SPL.GraphicsInitType = 1
					Reporting.AppContext.ActiveDocument.ScatterPlotFrm1.PlotSetup.InString = CStr(ControlDefs(g).Values(0))
					
					Try
						With ControlDefs(g)
							Reporting.AppContext.ActiveDocument.ScatterPlotFrm1.PlotSetup.SPL.PlotSubType = .PlotSubType
							Reporting.AppContext.ActiveDocument.ScatterPlotFrm1.PlotSetup.SPL.ShowRadiusPct = .ShowRadiusPct
							Reporting.AppContext.ActiveDocument.ScatterPlotFrm1.PlotSetup.SPL.ShowAlpha = .ShowAlpha
							Reporting.AppContext.ActiveDocument.ScatterPlotFrm1.PlotSetup.SPL.ShowNoInt = .ShowNoInt
							Reporting.ReportSettings.HasCheckedBox = (ControlDefs(g).CheckBoxIndex > 0)
							If Reporting.ReportSettings.HasCheckedBox Then
								Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(.CheckBoxIndex).Values(0))
							End If
						End With
						
						' show the graph.
						Dim gw As System.Windows.Forms.DialogResult = Reporting.AppContext.ActiveDocument.ScatterPlotFrm1.ShowDialog
						' see what to do.
						If Not Reporting.AppContext.ActiveDocument.ScatterPlotFrm1.Aborted Then '/ plot form was terminated normally
							If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
							ControlDefs(g).Values(0) = Reporting.AppContext.ActiveDocument.ScatterPlotFrm1.PlotSetup.InString
						End If
					Catch
					End Try
					
					Reporting.AppContext.ActiveDocument.ScatterPlotFrm1.Dispose()
				' Item type 52 works through PlotSetup3D rather than PlotSetup, so both the loaded
				' string and the read-back string are ScatterPlot3DFrm.PlotSetup3D.InString.
				Case 52
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					
					With Reporting.AppContext.ActiveDocument.ScatterPlot3DFrm
						.PlotSetup3D.SPL.GraphicsInitType = 1
						.PlotSetup3D.InString = CStr(ControlDefs(g).Values(0))
					End With
					
					Try
						With ControlDefs(g)
							Reporting.AppContext.ActiveDocument.ScatterPlot3DFrm.PlotSetup3D.SPL.PlotSubType = .PlotSubType
							Reporting.AppContext.ActiveDocument.ScatterPlot3DFrm.PlotSetup3D.SPL.ShowRadiusPct = .ShowRadiusPct
							Reporting.AppContext.ActiveDocument.ScatterPlot3DFrm.PlotSetup3D.SPL.ShowAlpha = .ShowAlpha
							
							Reporting.AppContext.ActiveDocument.ScatterPlot3DFrm.PlotSetup3D.SPL.ShowNoInt = .ShowNoInt
							Reporting.ReportSettings.HasCheckedBox = (ControlDefs(g).CheckBoxIndex > 0)
							If Reporting.ReportSettings.HasCheckedBox Then
								Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(.CheckBoxIndex).Values(0))
							Else
								Reporting.ReportSettings.HasCheckedBox = False
							End If
						End With
						
						' show the graph.
						Dim hv As System.Windows.Forms.DialogResult = Reporting.AppContext.ActiveDocument.ScatterPlot3DFrm.ShowDialog
						' see what to do.
						If Not Reporting.AppContext.ActiveDocument.ScatterPlot3DFrm.Aborted Then '/ plot form was terminated normally
							If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
							ControlDefs(g).Values(0) = Reporting.AppContext.ActiveDocument.ScatterPlot3DFrm.PlotSetup3D.InString
						End If
					Catch
					End Try
					
					Reporting.AppContext.ActiveDocument.ScatterPlot3DFrm.Dispose()
				' Item type 53 follows the same 3D path with SurfacePlot3DFrm and its PlotSetup3D.
				Case 53
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					
					With Reporting.AppContext.ActiveDocument.SurfacePlot3DFrm
						.PlotSetup3D.SPL.GraphicsInitType = 1
						.PlotSetup3D.InString = CStr(ControlDefs(g).Values(0))
					End With
					
					Try
						With ControlDefs(g)
							Reporting.AppContext.ActiveDocument.SurfacePlot3DFrm.PlotSetup3D.SPL.PlotSubType = .PlotSubType
							Reporting.AppContext.ActiveDocument.SurfacePlot3DFrm.PlotSetup3D.SPL.ShowRadiusPct = .ShowRadiusPct
							Reporting.AppContext.ActiveDocument.SurfacePlot3DFrm.PlotSetup3D.SPL.ShowAlpha = .ShowAlpha
							
							Reporting.AppContext.ActiveDocument.SurfacePlot3DFrm.PlotSetup3D.SPL.ShowNoInt = .ShowNoInt
							Reporting.ReportSettings.HasCheckedBox = (ControlDefs(g).CheckBoxIndex > 0)
							If Reporting.ReportSettings.HasCheckedBox Then
								Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(.CheckBoxIndex).Values(0))
							Else
								Reporting.ReportSettings.HasCheckedBox = False
							End If
						End With
						
						' show the graph.
						Dim iu As System.Windows.Forms.DialogResult = Reporting.AppContext.ActiveDocument.SurfacePlot3DFrm.ShowDialog
						' see what to do.
						If Not Reporting.AppContext.ActiveDocument.SurfacePlot3DFrm.Aborted Then '/ plot form was terminated normally
							If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
							ControlDefs(g).Values(0) = Reporting.AppContext.ActiveDocument.SurfacePlot3DFrm.PlotSetup3D.InString
						End If
					Catch
					End Try
					
					Reporting.AppContext.ActiveDocument.SurfacePlot3DFrm.Dispose()
				' Item type 58 opens ProbabilityPlotFrm, whose setup object is ProbabilitySetup.
				' PlotSubType and ShowNoInt are assigned before InString and outside the Try,
				' while ShowRadiusPct is assigned inside it.
				Case 58
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					Reporting.AppContext.ActiveDocument.ProbabilityPlotFrm.ProbabilitySetup.SPL.GraphicsInitType = 1
					Reporting.AppContext.ActiveDocument.ProbabilityPlotFrm.ProbabilitySetup.SPL.PlotSubType = ControlDefs(g).PlotSubType
					Reporting.AppContext.ActiveDocument.ProbabilityPlotFrm.ProbabilitySetup.SPL.ShowNoInt = ControlDefs(g).ShowNoInt
					Reporting.AppContext.ActiveDocument.ProbabilityPlotFrm.ProbabilitySetup.InString = CStr(ControlDefs(g).Values(0))
					
					Try
						Reporting.AppContext.ActiveDocument.ProbabilityPlotFrm.ProbabilitySetup.SPL.ShowRadiusPct = ControlDefs(g).ShowRadiusPct
						Reporting.ReportSettings.HasCheckedBox = ControlDefs(g).CheckBoxIndex > 0
						If Reporting.ReportSettings.HasCheckedBox Then
							Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(ControlDefs(g).CheckBoxIndex).Values(0))
						End If
						
						' show the graph.
						Dim js As System.Windows.Forms.DialogResult = Reporting.AppContext.ActiveDocument.ProbabilityPlotFrm.ShowDialog
						' see what to do.
						If Not Reporting.AppContext.ActiveDocument.ProbabilityPlotFrm.Aborted Then '/ plot form was terminated normally
							If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
							ControlDefs(g).Values(0) = Reporting.AppContext.ActiveDocument.ProbabilityPlotFrm.ProbabilitySetup.InString
						End If
					Catch
					End Try
					
					Reporting.AppContext.ActiveDocument.ProbabilityPlotFrm.Dispose()
				' Item type 59 mirrors item type 58 with CurvePlotFrm and its CurveSetup,
				' including the same split of assignments before and inside the Try.
				Case 59
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					Reporting.AppContext.ActiveDocument.CurvePlotFrm.CurveSetup.SPL.GraphicsInitType = 1
					Reporting.AppContext.ActiveDocument.CurvePlotFrm.CurveSetup.SPL.PlotSubType = ControlDefs(g).PlotSubType
					Reporting.AppContext.ActiveDocument.CurvePlotFrm.CurveSetup.SPL.ShowNoInt = ControlDefs(g).ShowNoInt
					Reporting.AppContext.ActiveDocument.CurvePlotFrm.CurveSetup.InString = CStr(ControlDefs(g).Values(0))
					
					Try
						Reporting.AppContext.ActiveDocument.CurvePlotFrm.CurveSetup.SPL.ShowRadiusPct = ControlDefs(g).ShowRadiusPct
						Reporting.ReportSettings.HasCheckedBox = ControlDefs(g).CheckBoxIndex > 0
						If Reporting.ReportSettings.HasCheckedBox Then
							Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(ControlDefs(g).CheckBoxIndex).Values(0))
						End If
						
						' show the graph.
						Dim kq As System.Windows.Forms.DialogResult = Reporting.AppContext.ActiveDocument.CurvePlotFrm.ShowDialog
						' see what to do.
						If Not Reporting.AppContext.ActiveDocument.CurvePlotFrm.Aborted Then '/ plot form was terminated normally
							If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
							ControlDefs(g).Values(0) = Reporting.AppContext.ActiveDocument.CurvePlotFrm.CurveSetup.InString
						End If
					Catch
					End Try
					
					Reporting.AppContext.ActiveDocument.CurvePlotFrm.Dispose()
				' Item type 60 opens ResponsePlotFrm and passes PlotSubType and ShowRadiusPct, but
				' no ShowNoInt or ShowAlpha.
				Case 60
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					Reporting.AppContext.ActiveDocument.ResponsePlotFrm.ResponseSetup.SPL.GraphicsInitType = 1
					Reporting.AppContext.ActiveDocument.ResponsePlotFrm.ResponseSetup.SPL.PlotSubType = ControlDefs(g).PlotSubType
					Reporting.AppContext.ActiveDocument.ResponsePlotFrm.ResponseSetup.InString = CStr(ControlDefs(g).Values(0))
					
					Try
						Reporting.AppContext.ActiveDocument.ResponsePlotFrm.ResponseSetup.SPL.ShowRadiusPct = ControlDefs(g).ShowRadiusPct
						Reporting.ReportSettings.HasCheckedBox = ControlDefs(g).CheckBoxIndex > 0
						If Reporting.ReportSettings.HasCheckedBox Then
							Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(ControlDefs(g).CheckBoxIndex).Values(0))
						End If
						
						' show the graph.
						Dim lm As System.Windows.Forms.DialogResult = Reporting.AppContext.ActiveDocument.ResponsePlotFrm.ShowDialog
						' see what to do.
						If Not Reporting.AppContext.ActiveDocument.ResponsePlotFrm.Aborted Then '/ plot form was terminated normally
							If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
							ControlDefs(g).Values(0) = Reporting.AppContext.ActiveDocument.ResponsePlotFrm.ResponseSetup.InString
						End If
					Catch
					End Try
					
					Reporting.AppContext.ActiveDocument.ResponsePlotFrm.Dispose()
				Case 73
					' Pareto Chart
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					
					' For the Pareto chart, the With block spans the whole branch, including the
					' Try and Dispose, so every step acts on the single ParetoFrm reference
					' fetched once. FormKind is set before the setup string is loaded.
					With Reporting.AppContext.ActiveDocument.ParetoFrm
						.FormKind = Enums._FormType.ParetoFrm
						.ChartSetup.SPL.GraphicsInitType = 1
						.ChartSetup.InString = CStr(ControlDefs(g).Values(0))
						
						Try
							Reporting.ReportSettings.HasCheckedBox = ControlDefs(g).CheckBoxIndex > 0
							If Reporting.ReportSettings.HasCheckedBox Then
								Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(ControlDefs(g).CheckBoxIndex).Values(0))
							End If
							
							' show the graph.
							Dim mb As System.Windows.Forms.DialogResult = .ShowDialog
							' see what to do.
							If Not .Aborted Then '/ plot form was terminated normally
								If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
								ControlDefs(g).Values(0) = .ChartSetup.InString
							End If
						Catch
						End Try
						
						.Dispose()
					End With
				' Item types 71 and 72 share BarChartFrm. Only FormKind differs between them,
				' chosen by the inner Select on the same item type.
				Case 71, 72
					' Bar Chart
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					
					With Reporting.AppContext.ActiveDocument.BarChartFrm
						Select Case i
							Case 71 ' Bar Chart 1
								.FormKind = Enums._FormType.BarChartFrm1
							Case 72 ' Bar Chart 2
								.FormKind = Enums._FormType.BarChartFrm2
						End Select
						' CType carries the stored PlotSubType number over to
						' ReportWriter4.FormOption unchanged. It does not check that the number is
						' a defined member of that enum.
						.ChartOptions.PlotType = CType( _
						ControlDefs(g).PlotSubType, _
						Reporting.ReportWriter4.FormOption _
					)
						.ChartSetup.SPL.GraphicsInitType = 1
						.ChartSetup.InString = CStr(ControlDefs(g).Values(0))
						
						Try
							Reporting.ReportSettings.HasCheckedBox = ControlDefs(g).CheckBoxIndex > 0
							If Reporting.ReportSettings.HasCheckedBox Then
								Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(ControlDefs(g).CheckBoxIndex).Values(0))
							End If
							
							' show the graph.
							Dim mj As System.Windows.Forms.DialogResult = .ShowDialog
							' see what to do.
							If Not .Aborted Then '/ plot form was terminated normally
								If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
								ControlDefs(g).Values(0) = .ChartSetup.InString
							End If
						Catch
						End Try
						
						.Dispose()
					End With
				' Item type 74 opens GSPlotFrm and computes its GSParms from fixed ControlDefs
				' slots 41, 64, 65 and 101 before showing it, so any panel that has this graph
				' button needs those entries.
				Case 74
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					
					' Initialize
					Reporting.AppContext.ActiveDocument.GSPlotFrm.GSSetup.SPL.GraphicsInitType = 1
					Reporting.AppContext.ActiveDocument.GSPlotFrm.GSSetup.SPL.PlotSubType = ControlDefs(g).PlotSubType
					Reporting.AppContext.ActiveDocument.GSPlotFrm.GSSetup.SPL.ShowNoInt = ControlDefs(g).ShowNoInt
					
					' Calculate
					With Reporting.AppContext.ActiveDocument.GSPlotFrm
						' Determine the alternative hypothesis
						j = CInt(ControlDefs(64).Values(0) + 1)
						' Like j on the line above, m is the stored value plus one: a stored 0
						' becomes 1 and a stored 1 becomes 2. The + works on the Object in
						' Values(0) before CInt converts the sum.
						m = CInt(ControlDefs(65).Values(0) + 1)
						' KeepOverlapped is read from ControlDefs(101) with CInt and no offset.
						.GSSetup.SPL.GSParms.KeepOverlapped = CInt(ControlDefs(101).Values(0))
						' GSDesign is ControlDefs(41) plus one, so stored values 0 to 8 give
						' designs 1 to 9.
						.GSSetup.SPL.GSParms.GSDesign = CInt(ControlDefs(41).Values(0) + 1)
						' The nine designs follow a repeating three-step pattern. Designs 1, 4 and
						' 7 take j, designs 2, 5 and 8 take 0, and designs 3, 6 and 9 take m. For
						' example, a stored 3 in ControlDefs(41) gives design 4, so GSDirection =
						' j, which is 2 when ControlDefs(64) holds 1. A design outside 1 to 9
						' leaves GSDirection at its previous value.
						Select Case .GSSetup.SPL.GSParms.GSDesign
							Case 1
								.GSSetup.SPL.GSParms.GSDirection = j
							Case 2
								.GSSetup.SPL.GSParms.GSDirection = 0
							Case 3
								.GSSetup.SPL.GSParms.GSDirection = m
							Case 4
								.GSSetup.SPL.GSParms.GSDirection = j
							Case 5
								.GSSetup.SPL.GSParms.GSDirection = 0
							Case 6
								.GSSetup.SPL.GSParms.GSDirection = m
							Case 7
								.GSSetup.SPL.GSParms.GSDirection = j
							Case 8
								.GSSetup.SPL.GSParms.GSDirection = 0
							Case 9
								.GSSetup.SPL.GSParms.GSDirection = m
						End Select
					End With
					
					' Display
					Reporting.AppContext.ActiveDocument.GSPlotFrm.GSSetup.InString = CStr(ControlDefs(g).Values(0))
					
					' The setup string is assigned only after GSParms are filled, and
					' ShowRadiusPct and the checkbox link are then set inside the Try as in the
					' other branches.
					Try
						Reporting.AppContext.ActiveDocument.GSPlotFrm.GSSetup.SPL.ShowRadiusPct = ControlDefs(g).ShowRadiusPct
						Reporting.ReportSettings.HasCheckedBox = ControlDefs(g).CheckBoxIndex > 0
						If Reporting.ReportSettings.HasCheckedBox Then
							Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(ControlDefs(g).CheckBoxIndex).Values(0))
						End If
						
						' show the graph.
						Dim nl As System.Windows.Forms.DialogResult = Reporting.AppContext.ActiveDocument.GSPlotFrm.ShowDialog
						' see what to do.
						If Not Reporting.AppContext.ActiveDocument.GSPlotFrm.Aborted Then '/ plot form was terminated normally
							If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
							ControlDefs(g).Values(0) = Reporting.AppContext.ActiveDocument.GSPlotFrm.GSSetup.InString
						End If
					Catch
					End Try
					
					Reporting.AppContext.ActiveDocument.GSPlotFrm.Dispose()
				' Item types 56 and 57 share BarChart3DFrm and differ only in FormKind3D. This
				' form's members are Chart3DOptions and Chart3DSetup rather than ChartOptions and
				' ChartSetup.
				Case 56, 57
					' 3D Bar Chart
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					
					With Reporting.AppContext.ActiveDocument.BarChart3DFrm
						Select Case i
							Case 56 ' 3d Bar Chart 1
								.FormKind3D = Enums._FormType.BarChart3DFrm1
							Case 57 ' 3d Bar Chart 2
								.FormKind3D = Enums._FormType.BarChart3DFrm2
						End Select
						' As for the 2D bar charts, PlotSubType is cast to
						' ReportWriter4.FormOption with no range check.
						.Chart3DOptions.PlotType = CType( _
						ControlDefs(g).PlotSubType, _
						Reporting.ReportWriter4.FormOption _
					)
						.Chart3DSetup.SPL.GraphicsInitType = 1
						.Chart3DSetup.InString = CStr(ControlDefs(g).Values(0))
						
						Try
							Reporting.ReportSettings.HasCheckedBox = ControlDefs(g).CheckBoxIndex > 0
							If Reporting.ReportSettings.HasCheckedBox Then
								Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(ControlDefs(g).CheckBoxIndex).Values(0))
							End If
							
							' show the graph.
							Dim oa As System.Windows.Forms.DialogResult = .ShowDialog
							' see what to do.
							If Not .Aborted Then '/ plot form was terminated normally
								If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
								ControlDefs(g).Values(0) = .Chart3DSetup.InString
							End If
						Catch
						End Try
						
						.Dispose()
					End With
				Case 86
					' Mosaic Plot
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					
					' The mosaic plot sets FormKind and casts PlotSubType to the same
					' ReportWriter4.FormOption enum that the bar charts use, then loads
					' MosaicSetup.
					With Reporting.AppContext.ActiveDocument.MosaicPlotFrm
						.FormKind = Enums._FormType.MosaicPlotFrm
						.MosaicOptions.PlotType = CType( _
						ControlDefs(g).PlotSubType, _
						Reporting.ReportWriter4.FormOption _
					)
						.MosaicSetup.SPL.GraphicsInitType = 1
						.MosaicSetup.InString = CStr(ControlDefs(g).Values(0))
						
						Try
							Reporting.ReportSettings.HasCheckedBox = ControlDefs(g).CheckBoxIndex > 0
							If Reporting.ReportSettings.HasCheckedBox Then
								Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(ControlDefs(g).CheckBoxIndex).Values(0))
							End If
							
							' show the graph.
							Dim oi As System.Windows.Forms.DialogResult = .ShowDialog
							' see what to do.
							If Not .Aborted Then '/ plot form was terminated normally
								If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
								ControlDefs(g).Values(0) = .MosaicSetup.InString
							End If
						Catch
						End Try
						
						.Dispose()
					End With
				' Nineteen item types share BoxPlotFrm. The form learns which plot to draw only
				' from FormKind, which the inner Select sets for each of those nineteen types.
				Case 61, 62, 63, 64, 65, 66, 67, 68, 69, 70, 81, 82, 95, 96, 103, 104, 105, 106, 107
					' Box Plot and related plots
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					
					With Reporting.AppContext.ActiveDocument.BoxPlotFrm
						Select Case i
							Case 61 'Box Plot
								.FormKind = Enums._FormType.BoxPlotFrm1
							Case 63 'Density Plot
								.FormKind = Enums._FormType.DensityPlotFrm1
							Case 65 'Dot Plot
								.FormKind = Enums._FormType.DotPlotFrm1
							Case 67 'Error Bar
								.FormKind = Enums._FormType.ErrorBarFrm1
							Case 81 'Histogram
								.FormKind = Enums._FormType.HistogramFrm1
							Case 69 'Percentile Plot
								.FormKind = Enums._FormType.PercentileFrm1
							Case 95 'Combo Scatter Plot
								.FormKind = Enums._FormType.ComboFrm1
							Case 62 'Box Plot
								.FormKind = Enums._FormType.BoxPlotFrm2
							Case 64
								.FormKind = Enums._FormType.DensityPlotFrm2
							Case 66
								.FormKind = Enums._FormType.DotPlotFrm2
							Case 68
								.FormKind = Enums._FormType.ErrorBarFrm2
							Case 82
								.FormKind = Enums._FormType.HistogramFrm2
							Case 70
								.FormKind = Enums._FormType.PercentileFrm2
							Case 96
								.FormKind = Enums._FormType.ComboFrm2
							' Item types 103, 105 and 107 all map to ErrorBarFrm1, and 104 and 106
							' map to ErrorBarFrm2. For these types, FormKind matches item type 67
							' or 68, and they differ only in the input types set below.
							Case 103
								.FormKind = Enums._FormType.ErrorBarFrm1
							Case 105
								.FormKind = Enums._FormType.ErrorBarFrm1
							Case 107
								.FormKind = Enums._FormType.ErrorBarFrm1
							Case 104
								.FormKind = Enums._FormType.ErrorBarFrm2
							Case 106
								.FormKind = Enums._FormType.ErrorBarFrm2
						End Select
						' ProcIdNum 391 or 392 fixes ProcDataInputType at 4 and reads
						' YErrorInputType from ControlDefs(25). Procedures 427 to 430 choose by
						' item type instead. For those procedures, an item type with no case
						' below, such as 61, changes neither value.
						If ProcIdNum = 391 Or ProcIdNum = 392 Then
							.BoxSetup.SPL.ProcDataInputType = 4
							.BoxSetup.SPL.YErrorInputType = _
								CInt(ControlDefs(25).Values(0))
						ElseIf ProcIdNum = 427 Or ProcIdNum = 428 Or ProcIdNum = 429 Or ProcIdNum = 430 Then
							' new PCAM/distribution procedures
							Select Case i
								' 103 and 104 use data input type 5 with the Y error input type
								' from ControlDefs(25). 105 and 106 use type 6 and 107 uses type
								' 7, each with Y error input type 2.
								Case 103
									.BoxSetup.SPL.ProcDataInputType = 5
									.BoxSetup.SPL.YErrorInputType = _
											CInt(ControlDefs(25).Values(0))
								Case 104
									.BoxSetup.SPL.ProcDataInputType = 5
									.BoxSetup.SPL.YErrorInputType = _
											CInt(ControlDefs(25).Values(0))
								Case 105
									.BoxSetup.SPL.ProcDataInputType = 6
									.BoxSetup.SPL.YErrorInputType = 2
								Case 106
									.BoxSetup.SPL.ProcDataInputType = 6
									.BoxSetup.SPL.YErrorInputType = 2
								Case 107
									.BoxSetup.SPL.ProcDataInputType = 7
									.BoxSetup.SPL.YErrorInputType = 2
							End Select
						Else
							' most procedures
							.BoxSetup.SPL.YErrorInputType = 1
						End If
						' Reached for every procedure after the input types are settled. In the
						' Else branch above, only YErrorInputType is set to 1, so
						' ProcDataInputType keeps whatever value the form already held.
						.BoxSetup.SPL.GraphicsInitType = 1
						.BoxSetup.InString = _
							CStr(ControlDefs(g).Values(0))
						
						Try
							Reporting.ReportSettings.HasCheckedBox = ControlDefs(g).CheckBoxIndex > 0
							If Reporting.ReportSettings.HasCheckedBox Then
								Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(ControlDefs(g).CheckBoxIndex).Values(0))
							End If
							
							' show the graph.
							Dim ou As System.Windows.Forms.DialogResult = _
									.ShowDialog
							' see what to do.
							If Not .Aborted Then '/ plot form was terminated normally
								If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1 _
								(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = _
								Reporting.ReportSettings.CheckedValue
								' The read-back uses BoxSetup.InString for all nineteen item
								' types, so each button's entry gets back the string of the plot
								' kind it opened.
								ControlDefs(g).Values(0) = .BoxSetup.InString
							End If
						Catch
						End Try
						
						.Dispose()
					End With
				' Item type 47 opens HistogramFrm with HistogramMode 1, set before the other
				' setup. Only PlotSubType is passed from the entry; no other display option is
				' copied.
				Case 47
					' Histogram
					Reporting.AppContext.ActiveDocument.HistogramFrm.HistogramMode = 1
					With Reporting.AppContext.ActiveDocument.HistogramFrm
						
						.PlotSetup.SPL.PlotSubType = ControlDefs(g).PlotSubType
						.PlotSetup.SPL.GraphicsInitType = 1
						.PlotSetup.InString = CStr(ControlDefs(g).Values(0))
					End With
					
					Try
						Reporting.ReportSettings.HasCheckedBox = ControlDefs(g).CheckBoxIndex > 0
						If Reporting.ReportSettings.HasCheckedBox Then
							Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(ControlDefs(g).CheckBoxIndex).Values(0))
						End If
						
						' show the graph.
						Dim pf As System.Windows.Forms.DialogResult = Reporting.AppContext.ActiveDocument.HistogramFrm.ShowDialog
						' see what to do.
						If Not Reporting.AppContext.ActiveDocument.HistogramFrm.Aborted Then '/ plot form was terminated normally
							If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
							ControlDefs(g).Values(0) = Reporting.AppContext.ActiveDocument.HistogramFrm.PlotSetup.InString
						End If
					Catch
					End Try
					
					Reporting.AppContext.ActiveDocument.HistogramFrm.Dispose()
				' Item type 83 opens DendroFrm. Unlike most branches, it leaves the cursor
				' unchanged and passes no display options, only the init type and setup string.
				Case 83
					' dendrogram
					With Reporting.AppContext.ActiveDocument.DendroFrm
						
						.DendroSetup.SPL.GraphicsInitType = 1
						.DendroSetup.InString = CStr(ControlDefs(g).Values(0))
						
						Try
							Reporting.ReportSettings.HasCheckedBox = ControlDefs(g).CheckBoxIndex > 0
							If Reporting.ReportSettings.HasCheckedBox Then
								Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(ControlDefs(g).CheckBoxIndex).Values(0))
							End If
							
							' show the graph.
							Dim pt As System.Windows.Forms.DialogResult = .ShowDialog
							' see what to do.
							If Not .Aborted Then '/ plot form was terminated normally
								If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
								ControlDefs(g).Values(0) = .DendroSetup.InString
							End If
						Catch
						End Try
						
						.Dispose()
					End With
				' Item type 75 opens DblDendroFrm, which also keeps its string in DendroSetup.
				Case 75
					' dendrogram in a grid
					With Reporting.AppContext.ActiveDocument.DblDendroFrm
						.DendroSetup.SPL.GraphicsInitType = 1
						.DendroSetup.InString = CStr(ControlDefs(g).Values(0))
						' RowOption and ColumnOption come from ControlDefs(25) and
						' ControlDefs(15). They are assigned outside the Try, so a failed CInt
						' here is not caught by this branch's Catch.
						.RowOption = CInt(ControlDefs(25).Values(0))
						.ColumnOption = CInt(ControlDefs(15).Values(0))
						Try
							Reporting.ReportSettings.HasCheckedBox = ControlDefs(g).CheckBoxIndex > 0
							If Reporting.ReportSettings.HasCheckedBox Then
								Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(ControlDefs(g).CheckBoxIndex).Values(0))
							End If
							
							' show the graph.
							Dim qe As System.Windows.Forms.DialogResult = .ShowDialog
							' see what to do.
							If Not .Aborted Then '/ plot form was terminated normally
								If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
								ControlDefs(g).Values(0) = .DendroSetup.InString
							End If
						Catch
						End Try
						
						.Dispose()
					End With
					
				' Item type 77 opens ProfilePlotFrm, passing only the init type and the setup
				' string.
				Case 77
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					Reporting.AppContext.ActiveDocument.ProfilePlotFrm.PlotSetup.SPL.GraphicsInitType = 1
					Reporting.AppContext.ActiveDocument.ProfilePlotFrm.PlotSetup.InString = CStr(ControlDefs(g).Values(0))
					
					Try
						Reporting.ReportSettings.HasCheckedBox = ControlDefs(g).CheckBoxIndex > 0
						If Reporting.ReportSettings.HasCheckedBox Then
							Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(ControlDefs(g).CheckBoxIndex).Values(0))
						End If
						
						' show the graph.
						Dim qq As System.Windows.Forms.DialogResult = Reporting.AppContext.ActiveDocument.ProfilePlotFrm.ShowDialog
						' see what to do.
						If Not Reporting.AppContext.ActiveDocument.ProfilePlotFrm.Aborted Then '/ plot form was terminated normally
							If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
							ControlDefs(g).Values(0) = Reporting.AppContext.ActiveDocument.ProfilePlotFrm.PlotSetup.InString
						End If
					Catch
					End Try
					
					Reporting.AppContext.ActiveDocument.ProfilePlotFrm.Dispose()
				' Item type 80 reaches its form through ActiveDocument.GetRosePlotForm on every
				' line. The setup, dialog, Aborted check, read-back and Dispose act on a single
				' form only if each access yields the same instance.
				Case 80
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					Reporting.AppContext.ActiveDocument.GetRosePlotForm.PlotSetup.SPL.GraphicsInitType = 1
					Reporting.AppContext.ActiveDocument.GetRosePlotForm.PlotSetup.InString = CStr(ControlDefs(g).Values(0))
					
					Try
						Reporting.ReportSettings.HasCheckedBox = ControlDefs(g).CheckBoxIndex > 0
						If Reporting.ReportSettings.HasCheckedBox Then
							Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(ControlDefs(g).CheckBoxIndex).Values(0))
						End If
						
						' show the graph.
						Dim rj As System.Windows.Forms.DialogResult = Reporting.AppContext.ActiveDocument.GetRosePlotForm.ShowDialog
						' see what to do.
						If Not Reporting.AppContext.ActiveDocument.GetRosePlotForm.Aborted Then '/ plot form was terminated normally
							If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
							ControlDefs(g).Values(0) = Reporting.AppContext.ActiveDocument.GetRosePlotForm.PlotSetup.InString
						End If
					Catch
					End Try
					
					Reporting.AppContext.ActiveDocument.GetRosePlotForm.Dispose()
				Case 84
					' Forest Plot
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					' The forest plot loads ChartSetup first and then sets
					' ChartOptions.PlotSubType, cast from the entry's number to
					' Enums._ForestSubType.
					With Reporting.AppContext.ActiveDocument.ForestPlotFrm
						.FormKind = Enums._FormType.ForestPlotFrm
						.ChartSetup.SPL.GraphicsInitType = 1
						.ChartSetup.InString = CStr(ControlDefs(g).Values(0))
						.ChartOptions.PlotSubType = _
						CType( _
						ControlDefs(g).PlotSubType, _
						Enums._ForestSubType _
						)
						
						Try
							Reporting.ReportSettings.HasCheckedBox = ControlDefs(g).CheckBoxIndex > 0
							If Reporting.ReportSettings.HasCheckedBox Then
								Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(ControlDefs(g).CheckBoxIndex).Values(0))
							End If
							
							Dim ry As System.Windows.Forms.DialogResult = _
							.ShowDialog
							If Not .Aborted Then '/ plot form was terminated normally
								If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1 _
								(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = _
								Reporting.ReportSettings.CheckedValue
								ControlDefs(g).Values(0) = .ChartSetup.InString
							End If
						Catch
						End Try
						
						.Dispose()
					End With
					' ADD NEW CASES HERE! It is important that the form is disposed
					' right after the new case statement. Otherwise the new case
					' is likely to call the crash handler and cause problems for the
					' later set ups. Here is a sample of a correct new case.
					' 11.02 never forget to add new forms here
				Case 78
					' Contour Plot
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					' The contour plot fills ContourSetup and casts PlotSubType to
					' Enums._ContourSubType for ContourOptions before the Try.
					With Reporting.AppContext.ActiveDocument.ContourPlotFrm
						.ContourSetup.SPL.GraphicsInitType = 1
						.ContourSetup.InString = CStr(ControlDefs(g).Values(0))
						.ContourOptions.PlotSubType = _
						CType( _
						ControlDefs(g).PlotSubType, _
						Enums._ContourSubType _
						)
						
						Try
							Reporting.ReportSettings.HasCheckedBox = ControlDefs(g).CheckBoxIndex > 0
							If Reporting.ReportSettings.HasCheckedBox Then
								Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(ControlDefs(g).CheckBoxIndex).Values(0))
							End If
							
							Dim sg As System.Windows.Forms.DialogResult = _
							.ShowDialog
							If Not .Aborted Then '/ plot form was terminated normally
								If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1 _
								(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = _
								Reporting.ReportSettings.CheckedValue
								ControlDefs(g).Values(0) = .ContourSetup.InString
							End If
						Catch
						End Try
						
						.Dispose()
					End With
				' Item type 79 opens CorrelogramFrm. Its PlotType is the entry's PlotSubType cast
				' to Reporting.PlotWriter.ChartState, assigned outside the Try.
				Case 79
					' CORRELOGRAM
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					Reporting.AppContext.ActiveDocument.CorrelogramFrm.CorrelogramSetup.SPL.GraphicsInitType = 1
					Reporting.AppContext.ActiveDocument.CorrelogramFrm.CorrelogramSetup.InString = CStr(ControlDefs(g).Values(0))
					Reporting.AppContext.ActiveDocument.CorrelogramFrm.CorrelogramOptions.PlotType = _
					CType( _
					ControlDefs(g).PlotSubType, _
					Reporting.PlotWriter.ChartState _
					)
					
					Try
						Reporting.ReportSettings.HasCheckedBox = ControlDefs(g).CheckBoxIndex > 0
						If Reporting.ReportSettings.HasCheckedBox Then
							Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(ControlDefs(g).CheckBoxIndex).Values(0))
						End If
						
						' show the graph.
						Dim su As System.Windows.Forms.DialogResult = Reporting.AppContext.ActiveDocument.CorrelogramFrm.ShowDialog
						' see what to do.
						If Not Reporting.AppContext.ActiveDocument.CorrelogramFrm.Aborted Then '/ plot form was terminated normally
							If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
							ControlDefs(g).Values(0) = Reporting.AppContext.ActiveDocument.CorrelogramFrm.CorrelogramSetup.InString
						End If
					Catch
					End Try
					
					Reporting.AppContext.ActiveDocument.CorrelogramFrm.Dispose()
				' Item type 85 opens CapabilityFrm. Its PlotType is the entry's PlotSubType cast
				' to Reporting.DensityPlotTypes.PlotLineStyles, and as with the other casts, CType
				' does not check that the number is a defined member.
				Case 85
					' CAPABILITY Study
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
					Reporting.AppContext.ActiveDocument.CapabilityFrm.CapabilitySetup.SPL.GraphicsInitType = 1
					Reporting.AppContext.ActiveDocument.CapabilityFrm.CapabilitySetup.InString = CStr(ControlDefs(g).Values(0))
					Reporting.AppContext.ActiveDocument.CapabilityFrm.CapabilityOptions.PlotType = _
					CType( _
					ControlDefs(g).PlotSubType, _
					Reporting.DensityPlotTypes.PlotLineStyles _
					)
					
					Try
						Reporting.ReportSettings.HasCheckedBox = ControlDefs(g).CheckBoxIndex > 0
						If Reporting.ReportSettings.HasCheckedBox Then
							Reporting.ReportSettings.CheckedValue = CBool(ControlDefs(ControlDefs(g).CheckBoxIndex).Values(0))
						End If
						
						' show the graph.
						Dim tp As System.Windows.Forms.DialogResult = Reporting.AppContext.ActiveDocument.CapabilityFrm.ShowDialog
						' see what to do.
						If Not Reporting.AppContext.ActiveDocument.CapabilityFrm.Aborted Then '/ plot form was terminated normally
							If Reporting.ReportSettings.HasCheckedBox Then CType(Checkbox1(ControlDefs(g).CheckBoxIndex), System.Windows.Forms.CheckBox).Checked = Reporting.ReportSettings.CheckedValue
							' This is the last branch, so an item type above 107 or in a gap
							' between the listed ones reaches End Select without opening any form.
							ControlDefs(g).Values(0) = Reporting.AppContext.ActiveDocument.CapabilityFrm.CapabilitySetup.InString
						End If
					Catch
					End Try
					
					Reporting.AppContext.ActiveDocument.CapabilityFrm.Dispose()
			End Select
			
		End If
	End Sub
End Class
End Namespace
