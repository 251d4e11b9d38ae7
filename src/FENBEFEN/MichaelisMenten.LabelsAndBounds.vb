' Builds the report histograms and the parameter set-up for one fitted group of this model.
' BuildReportRows draws one histogram for each beta and two for each stored X value, all sharing
' one section counter and name list that it resets first. SetParameterBounds turns the label,
' lower, start and upper cells of the input matrix into one TheFit.Bound entry. InitializeGroup
' then sizes the group arrays, and for model type 8 it calls ResolveBounds to copy those bounds
' into the group by parameter letter before it sets the model text and the starting betas.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class MichaelisMenten
    '---------------------------------------------------------------------------
    Private Sub BuildReportRows()

        'Assemble labels of beta variables for multi-group regression report

        Dim GroupTag As String
        Dim G As Integer

        ' The section name list and counter are reset here and passed to every CreateHistogram
        ' call below, so the beta, YCL and YPL histograms form one sequence in that order.
        ReDim _sectionNames(4)
        _sectionCounter = 0

        ' The group tag is added only when there are several groups, so a single-group report has
        ' plain labels.
        If _fitSettings.NGrps > 1 Then
            GroupTag = "   (" & _fitSettings.GVarName & " = " & _groupSettings(_groupIndex).GroupLabel & ")"
        Else
            GroupTag = ""
        End If

        For G = 1 To _groupSettings(_groupIndex).NumParms
            _currentLabel = "b[" & _groupSettings(_groupIndex).BName0(G)
            Call PlotRenderer.CreateHistogram("", _cells(51).ParagraphValues(0), CInt(_cells(52).ParagraphValues(0)), _cells(51).ReportWidth, _sectionCounter, _sectionNames, _groupSettings(_groupIndex).BT.Nb, _groupSettings(_groupIndex).BT.MRB.B(G).X, " Beta Values", _currentLabel & GroupTag, _panel)
        Next G
        ' Gives one histogram for each stored X value, labelled by the Y column with the X column
        ' and its value formatted with FmtX, drawn from the YCL array of the group.
        For G = 1 To _groupSettings(_groupIndex).BT.NXVals
            _currentLabel = ReportSettings.Columns(_fitSettings.YVar) & "[" & ReportSettings.Columns(_fitSettings.XVar) & " = " & ValueFormatter.FormatValue(_groupSettings(_groupIndex).BT.XVals(G), _fitSettings.FmtX)
            Call PlotRenderer.CreateHistogram("", _cells(51).ParagraphValues(0), CInt(_cells(52).ParagraphValues(0)), _cells(51).ReportWidth, _sectionCounter, _sectionNames, _groupSettings(_groupIndex).BT.Nb, _groupSettings(_groupIndex).BT.MRB.YCL(G).X, " Beta Values", _currentLabel & GroupTag, _panel)
        Next G
        ' Leave room for the labels of the pred limits
        For G = 1 To _groupSettings(_groupIndex).BT.NXVals
            _currentLabel = ReportSettings.Columns(_fitSettings.YVar) & "[" & ReportSettings.Columns(_fitSettings.XVar) & " = " & ValueFormatter.FormatValue(_groupSettings(_groupIndex).BT.XVals(G), _fitSettings.FmtX)
            Call PlotRenderer.CreateHistogram("", _cells(51).ParagraphValues(0), CInt(_cells(52).ParagraphValues(0)), _cells(51).ReportWidth, _sectionCounter, _sectionNames, _groupSettings(_groupIndex).BT.Nb, _groupSettings(_groupIndex).BT.MRB.YPL(G).X, " Beta Values", _currentLabel & GroupTag, _panel)
        Next G

    End Sub
    ''' <summary>
    ''' Reads the cell at ValRow first, and a zero there selects the default case, which ignores the
    ''' LowerRow, StartRow and UpperRow cells.
    ''' </summary>
    Private Sub SetParameterBounds(ByRef BndNum As Integer, ByRef TheFit As FitModels.CFitType, ByRef LabRow As Integer, ByRef ValRow As Integer, ByRef LowerRow As Integer, ByRef StartRow As Integer, ByRef UpperRow As Integer, ByRef italS() As ReportTypes.CellRecord)
        '----------------------------------------------------------------------
        'This sub is used for picking out the lower and upper bounds from the input matrix.  TheFit.Bound(BndNum).Start and .StartFlag are then set up here.
        '----------------------------------------------------------------------
        Dim Imp As String
        Dim Up As String
        Dim Lwr As String
        With TheFit
            ' Bound 1 is named "A" and any other bound "B"; ResolveBounds finds bounds by these
            ' letters.
            If BndNum = 1 Then
                .Bound(BndNum).Parm = "A"
            Else
                .Bound(BndNum).Parm = "B"
            End If
            .Bound(BndNum).Parm0 = Trim(italS(LabRow).ParagraphValues(0))
            '--------- First do the Lower and Upper bounds
            Imp = ""
            Lwr = ""
            Up = ""
            ' In the default case the lower text becomes "NEG INFIN", the upper text "POS INFIN"
            ' and the start text "D", which leaves the range at -1E9 to 1E9 with Start 0 and
            ' StartFlag 0.
            If italS(ValRow).ParagraphValues(0) = 0 Then
                'This means that the "D)efault" has been selected
                Imp = "NEG INFIN"
                Lwr = "D"
                Up = "POS INFIN"
            Else
                'This is the normal case of finding bounds or starting points
                Imp = UCase(Trim(italS(LowerRow).ParagraphValues(0)))
                Lwr = UCase(Trim(italS(StartRow).ParagraphValues(0)))
                Up = UCase(Trim(italS(UpperRow).ParagraphValues(0)))
            End If
            ' The text "NEG INFIN" or "POS INFIN" maps to -1E9 or 1E9, and any other text is
            ' converted with AscToNum; Lwr holds the start text, not a lower bound.
            If Imp = "NEG INFIN" Then
                .Bound(BndNum).Lower = -1000000000.0
            ElseIf Imp = "POS INFIN" Then
                .Bound(BndNum).Lower = 1000000000.0
            Else
                .Bound(BndNum).Lower = MathHelper.AscToNum(Imp)
            End If
            If Up = "NEG INFIN" Then
                .Bound(BndNum).Upper = -1000000000.0
            ElseIf Up = "POS INFIN" Then
                .Bound(BndNum).Upper = 1000000000.0
            Else
                .Bound(BndNum).Upper = MathHelper.AscToNum(Up)
            End If
            ' Reversed bounds are swapped, so lower "5" with upper "2" gives Lower 2 and Upper 5.
            If .Bound(BndNum).Lower > .Bound(BndNum).Upper Then MathHelper.SwapVals(.Bound(BndNum).Upper, .Bound(BndNum).Lower)
            'Now do the starting value
            If Trim(Lwr) = "D" Then
                .Bound(BndNum).Start = 0
                .Bound(BndNum).StartFlag = 0 'This means that the Startvalue is presumed
            Else
                .Bound(BndNum).Start = MathHelper.AscToNum(Lwr)
                .Bound(BndNum).StartFlag = 1 'This is user specified StartVal
                ' A user start value outside the range is replaced by the midpoint; with bounds 2
                ' to 5, a start of 10 becomes 3.5. StartFlag stays 1.
                If .Bound(BndNum).Start < .Bound(BndNum).Lower Or .Bound(BndNum).Start > .Bound(BndNum).Upper Then
                    .Bound(BndNum).Start = (.Bound(BndNum).Upper + .Bound(BndNum).Lower) / 2
                End If
            End If
        End With
    End Sub
    Private Sub InitializeGroup(ByRef TheFit As FitModels.CFitType, ByRef MRBVars As FitModels.CFGroupType)
        '----------------------------------------------------------------------
        'This sub is used to set up the beta labels in the output matrix.
        '----------------------------------------------------------------------
        Dim BG(TheFit.MaxBetas) As Double
        Dim XF As Integer
        Dim XLab As Integer
        Dim J As Integer
        ' Every per-beta array is resized to MaxBetas, and ReDim clears any values left from an
        ' earlier set-up.
        ReDim MRBVars.SV(TheFit.MaxBetas) : ReDim MRBVars.SVFlag(TheFit.MaxBetas)
        ReDim MRBVars.BName(TheFit.MaxBetas) : ReDim MRBVars.BName0(TheFit.MaxBetas)
        ReDim MRBVars.Beta(TheFit.MaxBetas) : ReDim MRBVars.FBeta(TheFit.MaxBetas)
        ReDim MRBVars.FBnd(TheFit.MaxBetas) : ReDim MRBVars.LBnd(TheFit.MaxBetas)
        ReDim MRBVars.UBnd(TheFit.MaxBetas)
	    ' Only model type 8 sets the model text, the parameter count and the bounds here. Other
	    ' types skip to the label steps with the current model strings, and all their starting
	    ' betas are zero.
	    Select Case TheFit.FPT.ModelType
			Case 8
	            MRBVars.Model = "Y = (b[1] - ((b[2] + x)*(b[2]/b[1]))" & vbCrLf & "Y = Y*sqrt((b[1]+b[2]+x)*(b1+b2-x)" & vbCrLf & "Y = atn(Y/(b2^2-b1^2))" & vbCrLf & "Y = Y* 2/pi * b1 + b2 "
	            MRBVars.Model0 = "Y = (b[1] - ((b[2] + x)*(b[2]/b[1]))" & vbCrLf & "Y = Y*sqrt((b[1]+b[2]+x)*(b1+b2-x)" & vbCrLf & "Y = atn(Y/(b2^2-b1^2))" & vbCrLf & "Y = Y* 2/pi * b1 + b2 "
	            MRBVars.Mdl = "Y = (b[1] - ((b[2] + x)*(b[2]/b[1]))" & vbCrLf & "Y = Y*sqrt((b[1]+b[2]+x)*(b1+b2-x)" & vbCrLf & "Y = atn(Y/(b2^2-b1^2))" & vbCrLf & "Y = Y* 2/pi * b1 + b2 "
	            TheFit.FPT.PlotModel = "Y = b[1] + B2abs(x) "
	            MRBVars.NumParms = 2
	            ResolveBounds(XF, TheFit, MRBVars, XLab)
	            ' If a parameter letter has no matching bound, the sub returns before the model
	            ' text and betas are set; the error text is then in FPT.FormError.
	            If XLab = 1 Then Exit Sub
	            ' The default guesses are the largest transformed Y for b1 and a third of the
	            ' largest transformed X for b2; an XTranMax of 30 gives 10. A flagged user start
	            ' value replaces the guess.
	            BG(1) = TheFit.FPT.YTranMax
	            BG(2) = TheFit.FPT.XTranMax / 3
	            For J = 1 To MRBVars.NumParms
	                If MRBVars.SVFlag(J) Then BG(J) = MRBVars.SV(J)
	            Next J
	    End Select


	    ' Model gets the transformed Y label as a prefix and is resolved against the transformed X
	    ' label. Model0 is resolved in the same way and then against the names of both betas.
	    MRBVars.Model = TheFit.FPT.LabTranY & " = " & ValueFormatter.ResolveLabel(0, MRBVars.Model, "", TheFit.FPT.LabTranX)
	    MRBVars.Model0 = TheFit.FPT.LabTranY & " = " & ValueFormatter.ResolveLabel(0, MRBVars.Model0, "", TheFit.FPT.LabTranX)
	    MRBVars.Model0 = ValueFormatter.ResolveLabel(0, MRBVars.Model0, "", MRBVars.BName0(1))
	    MRBVars.Model0 = ValueFormatter.ResolveLabel(0, MRBVars.Model0, "", MRBVars.BName0(2))

		TheFit.FPT.Model = MRBVars.Model
		TheFit.FPT.Model0 = MRBVars.Model0

		' Copies only the first two guesses into Beta, which matches the two parameters of model
		' type 8.
		For J = 1 To 2
			MRBVars.Beta(J) = BG(J)
		Next J

	End Sub
	''' <summary>
	''' JFail returns the index of the last matched bound; InitializeGroup passes XF here and
	''' doesn't read it.
	''' </summary>
	Private Sub ResolveBounds(ByRef JFail As Integer, ByRef TheFit As FitModels.CFitType, ByRef MRBVars As FitModels.CFGroupType, ByRef iFail As Integer)
		'----------------------------------------------------------------------
		'This sub is used to match the selected beta names to the list of availible
		'constants for this model. It sets iFail to 1 if a name has no match and
		'to zero if all names are matched.
		'----------------------------------------------------------------------
		Dim J As Integer
		Dim M As Integer
		iFail = 0
		For M = 1 To MRBVars.NumParms
			' FBnd is set to 1 for every parameter reached, before its bound is looked up.
			MRBVars.FBnd(M) = 1
			' Parameter M is named by the letter at position M, so 1 gives "A" and 2 gives "B",
			' matching the names given in SetParameterBounds.
			MRBVars.BName(M) = VB.Chr(M + 64)
			JFail = 0
			' Only bounds 1 and 2 are searched, and the first bound whose letter matches supplies
			' the label and the limits.
			For J = 1 To 2
				If MRBVars.BName(M) = TheFit.Bound(J).Parm Then
					'This picks up a match on the parameter name
					MRBVars.BName0(M) = TheFit.Bound(J).Parm0
					JFail = J
					Exit For
				End If
			Next J
			' On the first unmatched letter the sub returns, so later parameters keep the values
			' set when their arrays were resized.
			If JFail = 0 Then
				TheFit.FPT.FormError = "Form Error: Constant " & MRBVars.BName(M)
				iFail = 1
				Exit Sub
			End If
			With TheFit.Bound(JFail)
				MRBVars.LBnd(M) = .Lower
				MRBVars.UBnd(M) = .Upper
				MRBVars.SVFlag(M) = .StartFlag
				MRBVars.SV(M) = .Start
			End With
		Next M

	End Sub
End Class
End Namespace
