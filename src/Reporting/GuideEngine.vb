Namespace Reporting
''' <summary>
''' The step-by-step guide of a procedure panel: it walks through the panel's entry fields in
''' order, colouring the field of the current step. After the last field the run button is the
''' step (HighlightMode 1).
''' </summary>
Module GuideEngine

    ''' <summary>
    ''' Builds the steps from the panel's fields (those placed on it and not hidden), in field
    ''' order, and sets the guide's colours.
    ''' </summary>
    Public Sub LoadGuide(ByVal panel As FENBEFEN.PanelFrm, ByRef session As ReportTypes.GuideSession)
        Dim steps As New List(Of ReportTypes.GuideStep)
        steps.Add(New ReportTypes.GuideStep())
        For i As Integer = 1 To UBound(panel.ControlDefs)
            If panel.ControlDefs(i).Position > 0 And panel.ControlDefs(i).Hidden = 0 AndAlso FieldControl(panel, i) IsNot Nothing Then
                steps.Add(New ReportTypes.GuideStep With {.ControlIndex = i, .FieldIndex = i})
            End If
        Next
        session.Steps = steps.ToArray()
        session.StepCount = steps.Count - 1
        session.StepNumber = 0
        session.CurrentStep = 0
        session.CurrentStepIndex = 0
        session.HighlightColor = Color.Yellow
        session.ActiveMenuColor = Color.Yellow
        session.Initialized = 1
    End Sub

    ''' <summary>
    ''' Moves the guide: direction 1 forward, 2 back, 0 back to the start. The field left gets its
    ''' colour back and the field reached is coloured.
    ''' </summary>
    Public Sub MoveStep(ByVal direction As Integer, ByRef session As ReportTypes.GuideSession, ByVal fields() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim unused As Color
        If session.CurrentStep > 0 Then
            ClearHighlight(session.Steps(session.CurrentStep).ControlIndex, session.HighlightColor, unused, session.BaseColor, unused, fields, panel)
        End If
        Select Case direction
            Case 1
                session.StepNumber += 1
            Case 2
                session.StepNumber = Math.Max(0, session.StepNumber - 1)
            Case Else
                session.StepNumber = 0
        End Select
        session.HighlightMode = If(session.StepNumber > session.StepCount, 1, 0)
        session.CurrentStep = Math.Min(session.StepNumber, session.StepCount)
        session.CurrentStepIndex = session.CurrentStep
        If session.CurrentStep > 0 And session.HighlightMode = 0 Then
            Dim c As Control = FieldControl(panel, session.Steps(session.CurrentStep).ControlIndex)
            session.BaseColor = c.BackColor
            c.BackColor = session.HighlightColor
            c.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Gives the field of a step its own colour back. The colours passed out are the ones the
    ''' field had before (highlight) and has now (base).
    ''' </summary>
    Public Sub ClearHighlight(ByVal index As Integer, ByVal highlightColor As Color, ByRef oldColor As Color, ByVal baseColor As Color, ByRef newColor As Color, ByVal fields() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim c As Control = FieldControl(panel, index)
        If c Is Nothing Then Exit Sub
        oldColor = c.BackColor
        c.BackColor = If(baseColor.IsEmpty, SystemColors.Window, baseColor)
        newColor = c.BackColor
    End Sub

    ''' <summary>
    ''' Colours a field's text box with highlightColor, or gives it fieldBackColor back when
    ''' highlightColor is empty.
    ''' </summary>
    Public Sub ColorField(ByVal index As Integer, ByVal highlightColor As Color, ByRef oldColor As Color, ByVal fieldBackColor As Color, ByRef newColor As Color, ByVal fields() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim c As Control = FieldControl(panel, index)
        If c Is Nothing Then Exit Sub
        oldColor = c.BackColor
        If highlightColor.IsEmpty Then
            c.BackColor = If(fieldBackColor.IsEmpty, SystemColors.Window, fieldBackColor)
        Else
            c.BackColor = highlightColor
        End If
        newColor = c.BackColor
    End Sub

    ''' <summary>
    ''' The control that shows field index on the panel: its text box, list, combo box or button.
    ''' </summary>
    Private Function FieldControl(ByVal panel As FENBEFEN.PanelFrm, ByVal index As Integer) As Control
        For Each controls As Control() In New Control()() {panel.Textbox1, panel.CheckedListbox1, panel.Combobox1, panel.DateTime1, panel.Button1}
            If controls IsNot Nothing AndAlso index >= 0 AndAlso index <= UBound(controls) AndAlso controls(index) IsNot Nothing Then Return controls(index)
        Next
        Return Nothing
    End Function

End Module
End Namespace
