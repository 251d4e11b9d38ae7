' Copies report settings from a table of cell records into a linear regression descriptor, then
' sizes the descriptor's result arrays. LoadParameters reads the first paragraph value of
' fixed-index cells, converts it, and remaps or clamps it. Several reads go through late-bound
' calls whose argument can be written back into the source cell. AllocateArrays reads no settings
' and only redimensions arrays. Both take the descriptor ByRef, so the caller's variable receives
' every change.
Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting
  Partial Friend Module RegressionMethods


    Public Sub LoadParameters(ByRef d As Regression.LinRegType, ByRef e() As ReportTypes.CellRecord)

      Dim g As Integer
      Dim args() As Object
      Dim copyBack() As Boolean
      Dim result As Object

      ' The cell value is wrapped in an argument array with a copy-back flag for a late-bound call
      ' to a Math member named by a string table entry. If the call changes that argument, the new
      ' value is stored back into cell 14.
      args = New Object() {e(14).ParagraphValues(0)}
      copyBack = New Boolean() {True}
      result = NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), args, Nothing, Nothing, copyBack)
      If copyBack(0) Then e(14).ParagraphValues(0) = args(0)
      d.Notes = CInt(result)

      'Randomization test
      If e(7).ParagraphValues(0) <> 0 And e(27).ParagraphValues(0) <> 2 Then
        d.NRandTest = CInt(MathHelper.ReadNumber(e(106).ParagraphValues(0)))
      Else
        d.NRandTest = 0
      End If

      ' Cell 69 is remapped so that 1 becomes 0 and any other value becomes 2, for example 0 gives
      ' 2. The result is passed to every GetFormat call below.
      d.Dbl = CInt(e(69).ParagraphValues(0))
      If d.Dbl = 1 Then
        d.Dbl = 0
      Else
        d.Dbl = 2
      End If

      'Number formats
      d.FmtB = ValueFormatter.GetFormat(e(78).ParagraphValues(0), d.Dbl)
      d.FmtPr = ValueFormatter.GetFormat(e(77).ParagraphValues(0), d.Dbl)
      d.FmtSE = ValueFormatter.GetFormat(e(79).ParagraphValues(0), d.Dbl)
      d.FmtT = ValueFormatter.GetFormat(e(80).ParagraphValues(0), d.Dbl)
      d.FmtR2 = ValueFormatter.GetFormat(e(81).ParagraphValues(0), d.Dbl)
      d.FmtX = ValueFormatter.GetFormat(e(82).ParagraphValues(0), d.Dbl)
      d.FmtY = ValueFormatter.GetFormat(e(83).ParagraphValues(0), d.Dbl)
      d.FmtRes = ValueFormatter.GetFormat(e(84).ParagraphValues(0), d.Dbl)
      d.FmtStd = ValueFormatter.GetFormat(e(85).ParagraphValues(0), d.Dbl)
      d.FmtSS = ValueFormatter.GetFormat(e(86).ParagraphValues(0), d.Dbl)
      d.FmtMat = ValueFormatter.GetFormat(e(87).ParagraphValues(0), d.Dbl)

      'X values
      args = New Object() {e(91).ParagraphValues(0)}
      copyBack = New Boolean() {True}
      ' The late-bound Strings call's result is split into XVals, with each value bounded by plus
      ' or minus 1.7E+308. The count it returns goes to NXVals.
      result = NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), args, Nothing, Nothing, copyBack)
      If copyBack(0) Then e(91).ParagraphValues(0) = args(0)
      d.NXVals = StringSplitter.SplitValues(0, CStr(result), d.XVals, -1.7E+308, 1.7E+308)

      'Bootstrap
      args = New Object() {e(6).ParagraphValues(0)}
      copyBack = New Boolean() {True}
      result = NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), args, Nothing, Nothing, copyBack)
      If copyBack(0) Then e(6).ParagraphValues(0) = args(0)
      d.BT.Active = CDbl(result)
      ' Cell 27 equal to 2 switches the bootstrap off, which is the same condition that disables
      ' the randomization test.
      If e(27).ParagraphValues(0) = 2 Then
        d.BT.Active = 0
      End If
      If d.BT.Active = 1 Then
        ' Azero starts at Epsilon and is capped at 1.0E-20, so it ends as the smaller of the two.
        d.BT.Azero = ReportSettings.Epsilon
        ReDim d.BT.Beta(1)
        If d.BT.Azero > 1.0E-20 Then
          d.BT.Azero = 1.0E-20
        End If
        d.BT.Nb = CInt(MathHelper.ReadDouble(e(102).ParagraphValues(0)))
        d.BT.Method = CInt(e(103).ParagraphValues(0))
        d.BT.Redos = CInt(MathHelper.ReadDouble(e(104).ParagraphValues(0)))
        ' Percentiles is one above the cell value, for example 0 gives 1.
        d.BT.Percentiles = CInt(e(97).ParagraphValues(0) + 1)
        d.BT.CL_Type = CInt(e(98).ParagraphValues(0))
        d.BT.NoInt = d.NoInt
        args = New Object() {e(105).ParagraphValues(0)}
        copyBack = New Boolean() {True}
        result = NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), args, Nothing, Nothing, copyBack)
        If copyBack(0) Then e(105).ParagraphValues(0) = args(0)
        ' Confidence levels are bounded between 0.5 and 0.99999999.
        d.BT.NAlphas = StringSplitter.SplitValues(0, CStr(result), d.BT.Alpha, 0.5, 0.99999999)
      End If

      ' LevGroups is two above the cell value, for example 0 gives 2.
      d.LevGroups = CInt(e(24).ParagraphValues(0) + 2)

      'Alpha levels
      d.Alpha1 = MathHelper.ReadDouble(e(9).ParagraphValues(0))
      d.Alpha = MathHelper.ReadDouble(e(8).ParagraphValues(0))
      d.AlphaCL = Format(100 * (1 - d.Alpha), StringTable.GetString(896481))
      d.AlphaStr = Format(100 * d.Alpha, StringTable.GetString(896481))
      ' If the last two characters of the confidence string match a string table entry, both
      ' strings are reformatted with a second pattern.
      If Right(d.AlphaCL, 2) = StringTable.GetString(896490) Then
        d.AlphaStr = Format(100 * d.Alpha, StringTable.GetString(896495))
        d.AlphaCL = Format(100 * (1 - d.Alpha), StringTable.GetString(896495))
      End If

      'Picture sizes
      Select Case e(90).ParagraphValues(0)
        Case 0
          d.PictureSizeFlag = 0
        Case 1
          d.PictureSizeFlag = 1
        Case Else
          d.PictureSizeFlag = 9
      End Select

      Select Case e(88).ParagraphValues(0)
        Case 0
          d.PictureSizeXY = 0
        Case 1
          d.PictureSizeXY = 1
        Case Else
          d.PictureSizeXY = 9
      End Select

      'Loess
      d.Loess.P = CInt(e(93).ParagraphValues(0) + 1)
      d.Loess.NumIters = CInt(e(94).ParagraphValues(0))
      MathHelper.ParsePercent(e(92).ParagraphValues(0), d.Loess.Frac, g)
      ' The percentage becomes a fraction and is kept strictly between 0 and 1. A value of 0 or
      ' less becomes 0.1, and 1 or more becomes 0.9, so 150 percent gives 0.9.
      d.Loess.Frac = d.Loess.Frac / 100
      If d.Loess.Frac <= 0 Then
        d.Loess.Frac = 0.1
      End If
      If d.Loess.Frac >= 1 Then
        d.Loess.Frac = 0.9
      End If
    End Sub


    Public Sub AllocateArrays(ByRef d As Regression.LinRegType)
      ' VB upper bounds are inclusive, so Beta(1) holds indices 0 and 1. Without Preserve, any
      ' earlier contents are discarded.
      ReDim d.AX(4)
      ReDim d.Axx(4)
      ReDim d.Beta(1)
      ReDim d.BXY(1)
      ReDim d.BYX(1)
      ReDim d.BetaLCL(1)
      ReDim d.BetaUCL(1)
      ReDim d.Decision(1)
      ReDim d.Max(2)
      ReDim d.Mean(2)
      ReDim d.Min(2)
      ReDim d.Power(1)
      ReDim d.SeBeta(1)
      ReDim d.StdBeta(1)
      ReDim d.XX(2, 2)
      ReDim d.XXI(1, 1)
      ReDim d.TValue(1)
      ReDim d.TProb(1)
      ReDim d.Vc(1, 1)
    End Sub

  End Module
End Namespace
