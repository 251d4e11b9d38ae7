Imports Reporting

''' <summary>The main window's own commands and the count of procedure windows held open.</summary>
Public Class MainWindowTests

    ''' <summary>
    ''' Each menu item is clicked twice, the second clicks in reverse order, so the filter is off
    ''' again afterwards; only the checked state is asserted, with no condition typed.
    ''' </summary>
    <Fact>
    Public Sub FilterAndHideExcludedRowsActBeforeAnyConditionIsTyped()
        Dim f = AppContext.ActiveDocument.MainForm
        f.Show()
        f.MenuFilterOnOff.PerformClick()
        Assert.True(f.MenuFilterOnOff.Checked)
        f.MenuView_NoFlagCases.PerformClick()
        Assert.True(f.MenuView_NoFlagCases.Checked)
        f.MenuView_NoFlagCases.PerformClick()
        f.MenuFilterOnOff.PerformClick()
        Assert.False(f.MenuFilterOnOff.Checked)
    End Sub

    <Fact>
    Public Sub NameTypedIntoTheVariableSheetIsOfferedByTheVariablePicker()
        Dim f = AppContext.ActiveDocument.MainForm
        f.Show()
        Dim grid = f.GetOutputSpread()
        ' The name is typed through the cell's editing control, and EndEdit commits it, just as a
        ' user finishes typing.
        grid.CurrentCell = grid(0, 0)
        grid.BeginEdit(True)
        grid.EditingControl.Text = "Typed"
        grid.EndEdit()
        Dim chosen As String = ""
        ' The picker is modal, so this timer, ticking on the same message loop while GetVariable
        ' waits, selects the typed name and presses OK; the picker's choice comes back in chosen.
        Using chooser As New Timer With {.Interval = 300}
            AddHandler chooser.Tick, Sub() Application.OpenForms.OfType(Of FENBEFEN.VarSelFrm).ToList().ForEach(
                Sub(p)
                    p.ListBox_Variables.SelectedItem = "Typed"
                    p.Button_OK.PerformClick()
                End Sub)
            chooser.Start()
            FENBEFEN.VarSelFrm.GetVariable(chosen, False, False, "", "", Nothing)
        End Using
        Assert.Equal("Typed", chosen)
    End Sub

    <Fact>
    Public Sub TenProcedureWindowsOpenedAndClosedInTurnAllOpen()
        MenuSetup.ShowPassForm()
        Dim n = AppContext.ActiveDocument.PassWindow
        ' The first four items come again after their windows close, so reopening a procedure is
        ' checked as well as opening it.
        Dim items() As ToolStripMenuItem = {n.P_072_ProbCalc, n.P_137_SDCalc, n.P_138_ChiSquareESCalc, n.P_139_SurvParmConvTool_1,
            n.P_144_ORPropCalc, n.P_200_MacroHome, n.P_072_ProbCalc, n.P_137_SDCalc, n.P_138_ChiSquareESCalc, n.P_139_SurvParmConvTool_1}
        ' A refusal's message box is closed, so the test fails instead of waiting.
        Using closer As New Timer With {.Interval = 500}
            AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList().ForEach(Sub(f) f.Close())
            closer.Start()
            For Each item As ToolStripMenuItem In items
                ' The procedure number sits in the item's name: "P_072_ProbCalc".Substring(2, 3)
                ' is "072", so id is 72.
                Dim id As Integer = CInt(item.Name.Substring(2, 3))
                ' Only the windows this click opened are closed below, so the main and navigator
                ' windows stay open for the next item.
                Dim before = Application.OpenForms.Cast(Of Form).ToList()
                item.PerformClick()
                Assert.Equal(1, ReportSettings.Procs(id).InMemory)
                Application.OpenForms.Cast(Of Form).Except(before).ToList().ForEach(Sub(f) f.Close())
                Assert.Equal(0, ReportSettings.Procs(id).InMemory)
            Next
        End Using
    End Sub

End Class
