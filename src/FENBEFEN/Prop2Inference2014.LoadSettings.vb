' LoadSettings copies values from numbered Records entries into Profile and _bootModel: which
' analysis stages run and their step, bin and size limits, bootstrap parameters, interval levels,
' display values and labels. The order of steps matters. The stage blocks must run before the
' sample-size checks, because the check against TertiaryStage.MaxN can switch stages off again.
' Color2 and Color3 must be normalized before Color5 and Color6 are derived from them.
Namespace FENBEFEN
Partial Public NotInheritable Class Prop2Inference2014

    Private Sub LoadSettings()

    	' The product is nonzero only when both counts are nonzero, so the primary stage turns on
    	' only when both are present.
    	If(Profile.RowNamesOne * Profile.RowLabelCount) <> 0 Then

    		Profile.PrimaryStage.Active = 1

    		Profile.PrimaryStage.NumSteps = 5

    		' Every active stage takes its bin count from record 219, the same entry that later
    		' sets nDecimals. CInt rounds half to even, so 2.5 gives 2.
    		Profile.PrimaryStage.NumBins = CInt(Reporting.MathHelper.ToDouble(Records(219).ParagraphValues(0)))

    		Profile.PrimaryStage.Reduct = 0.1

    	End If
    	If(Profile.ColumnNamesOne * Profile.ColumnLabelCount) <> 0 Then

    		Profile.SecondaryStage.Active = 1

    		' The secondary and quaternary stages use 7 steps, while the primary and tertiary
    		' stages use 5.
    		Profile.SecondaryStage.NumSteps = 7

    		Profile.SecondaryStage.NumBins = CInt(Reporting.MathHelper.ToDouble(Records(219).ParagraphValues(0)))

    		Profile.SecondaryStage.Reduct = 0.1

    	End If
    	' Record 218 is the size limit. VarErrorsLine2 and InputRecord.MaxN get the rounded
    	' integer, but the secondary and quaternary MaxN keep the raw double, so 30.5 becomes 30
    	' in one and stays 30.5 in the other.
    	Profile.VarErrorsLine2 = CInt(Reporting.MathHelper.ToDouble(Records(218).ParagraphValues(0)))

    	Profile.InputRecord.MaxN = Profile.VarErrorsLine2

    	Profile.SecondaryStage.MaxN = Reporting.MathHelper.ToDouble(Records(218).ParagraphValues(0))

    	Profile.QuaternaryStage.MaxN = Reporting.MathHelper.ToDouble(Records(218).ParagraphValues(0))

    	If(Profile.RowNamesOne * Profile.RowNamesTwo) <> 0 Then

    		Profile.TertiaryStage.Active = 1

    		Profile.TertiaryStage.NumSteps = 5

    		Profile.TertiaryStage.NumBins = CInt(Reporting.MathHelper.ToDouble(Records(219).ParagraphValues(0)))

    		Profile.TertiaryStage.Reduct = 0.1

    	End If
    	If(Profile.ColumnNamesOne * Profile.ColumnNamesTwo) <> 0 Then

    		Profile.QuaternaryStage.Active = 1

    		Profile.QuaternaryStage.NumSteps = 7

    		Profile.QuaternaryStage.NumBins = CInt(Reporting.MathHelper.ToDouble(Records(219).ParagraphValues(0)))

    		Profile.QuaternaryStage.Reduct = 0.1

    	End If
    	' When the sample count exceeds PrimaryStage.MaxN, the row form of the two-by-two table is
    	' chosen over the column form.
    	If(Profile.InputRecord.nn > Profile.PrimaryStage.MaxN) Then

    		Profile.DoTwoByTwoRowTable1 = 1

    		Profile.DoTwoByTwoColTable1 = 0

    	End If
    	If(Profile.InputRecord.nn > Profile.VarErrorsLine2) Then

    		Profile.DoTwoByTwoRowTable1b = 1

    		Profile.DoTwoByTwoColTable1b = 0

    	End If
    	' Above the tertiary limit, this block overrides the activation done earlier in the
    	' method, turning off both the tertiary and the quaternary stage and switching on
    	' DoSeparateVarB.
    	If(Profile.InputRecord.nn > Profile.TertiaryStage.MaxN) Then

    		Profile.DoSeparateVarHighDiffCI = 0

    		Profile.TertiaryStage.Active = 0

    		Profile.QuaternaryStage.Active = 0

    		Profile.DoSeparateVarB = 1

    	End If
    	Reporting.RandomSource.ParseSeed(Records(35).ParagraphValues(0), _bootModel.Seed)

    	' The absolute value is taken before rounding, so an entry of -3 still gives 3.
    	_bootModel.MCActive = CInt(Math.Abs(Records(22).ParagraphValues(0)))

    	_bootModel.MCIters = CInt(Reporting.MathHelper.ToDouble(Records(33).ParagraphValues(0)))

    	_bootModel.Active = Profile.DoMCSims

    	_bootModel.Azero = Reporting.ReportSettings.Epsilon

    	' Azero is capped at 1e-20. A tolerance of 1e-15 becomes 1e-20, and smaller values are
    	' kept.
    	If(_bootModel.Azero > 1.0E-20) Then

    		_bootModel.Azero = 1.0E-20
    	End If
    	_bootModel.Nb = CInt(Reporting.MathHelper.ToDouble(Records(23).ParagraphValues(0)))

    	_bootModel.Redos = CInt(Reporting.MathHelper.ToDouble(Records(24).ParagraphValues(0)))

    	' The stored option is zero-based, so an entry of 0 gives 1.
    	_bootModel.Percentiles = CInt(Records(26).ParagraphValues(0) + 1)

    	_bootModel.CL_Type = CInt(Records(25).ParagraphValues(0))

    	_bootModel.NAlphas = 1

    	' ReDim with upper bound 1 creates two elements, indices 0 and 1, and clears any earlier
    	' values, even though NAlphas is 1.
    	ReDim _bootModel.Alpha(1)

    	Profile.VDiffCI = Reporting.MathHelper.ToDouble(Records(28).ParagraphValues(0))

    	Profile.LocationDiffCI = Reporting.MathHelper.ToDouble(Records(30).ParagraphValues(0))

    	Profile.ScaleDiffCI = Reporting.MathHelper.ToDouble(Records(31).ParagraphValues(0))

    	Profile.FromtoClrs = Reporting.MathHelper.ToDouble(Records(339).ParagraphValues(0))

    	Profile.OnetoTwoClrs = Reporting.MathHelper.ToDouble(Records(322).ParagraphValues(0))

    	Profile.EqualClrs = Reporting.MathHelper.ToDouble(Records(332).ParagraphValues(0))

    	Profile.MeanDiffCIClrs = Reporting.MathHelper.ToDouble(Records(302).ParagraphValues(0))

    	Profile.MeanDiffAltCIClrs = Reporting.MathHelper.ToDouble(Records(304).ParagraphValues(0))

    	Profile.BoxGraphClrs = Reporting.MathHelper.ToDouble(Records(314).ParagraphValues(0))

    	Profile.AvsBGraphClrs = Reporting.MathHelper.ToDouble(Records(369).ParagraphValues(0))

    	Profile.CIDiffObandTwoClrs = Reporting.MathHelper.ToDouble(Records(379).ParagraphValues(0))

    	Profile.CaClrs = Reporting.MathHelper.ToDouble(Records(389).ParagraphValues(0))

    	Profile.HighDiffCIClrs = Reporting.MathHelper.ToDouble(Records(341).ParagraphValues(0))

    	Profile.AccrossClrs = Reporting.MathHelper.ToDouble(Records(464).ParagraphValues(0))

    	Profile.BvsAGraphClrs = Reporting.MathHelper.ToDouble(Records(361).ParagraphValues(0))

    	Profile.Color1 = Reporting.MathHelper.ToDouble(Records(53).ParagraphValues(0))

    	Profile.Color2 = Math.Abs(Reporting.MathHelper.ToDouble(Records(54).ParagraphValues(0)))

    	' Color2 is forced to be strictly greater than 1. An entry of 0 or 1 becomes 1.01, and a
    	' fraction is inverted, so 0.5 becomes 2.
    	If(Profile.Color2 = 0.0 Or Profile.Color2 = 1.0) Then

    		Profile.Color2 = 1.01

    	End If
    	If(Profile.Color2 < 1.0) Then

    		Profile.Color2 = 1.0 / Profile.Color2

    	End If
    	' Color3 gets the same normalization as Color2, so both stay above 1.
    	Profile.Color3 = Math.Abs(Reporting.MathHelper.ToDouble(Records(55).ParagraphValues(0)))

    	If(Profile.Color3 = 0.0 Or Profile.Color3 = 1.0) Then

    		Profile.Color3 = 1.01

    	End If
    	If(Profile.Color3 < 1.0) Then

    		Profile.Color3 = 1.0 / Profile.Color3

    	End If
    	' A blank entry falls back to the negated Color1. A supplied entry is made non-positive.
    	If(Trim(Records(56).ParagraphValues(0)) <> "") Then

    		Profile.Color4 = -Math.Abs(Reporting.MathHelper.ToDouble(Records(56).ParagraphValues(0)))

    	Else
    		Profile.Color4 = -Profile.Color1

    	End If
    	' Color5 must end up strictly between 0 and 1. Because Color2 is already above 1, the
    	' ElseIf branch always runs for a blank entry, and 1/Color2 lies in that range.
    	If(Trim(Records(57).ParagraphValues(0)) <> "") Then

    		Profile.Color5 = Math.Abs(Reporting.MathHelper.ToDouble(Records(57).ParagraphValues(0)))

    	ElseIf(Profile.Color2 > 0.0) Then

    		Profile.Color5 = 1.0 / Profile.Color2

    	End If
    	' An out-of-range entry is replaced by 1/Color2. With Color2 = 2, an entry of 3 becomes
    	' 0.5.
    	If(Profile.Color5 = 0.0 Or Profile.Color5 >= 1.0) Then

    		Profile.Color5 = 1.0 / Profile.Color2

    	End If
    	' Color6 mirrors Color5, using Color3 as its fallback.
    	If(Trim(Records(58).ParagraphValues(0)) <> "") Then

    		Profile.Color6 = Math.Abs(Reporting.MathHelper.ToDouble(Records(58).ParagraphValues(0)))

    	ElseIf(Profile.Color3 > 0.0) Then

    		Profile.Color6 = 1.0 / Profile.Color3

    	End If
    	If(Profile.Color6 = 0.0 Or Profile.Color6 >= 1.0) Then

    		Profile.Color6 = 1.0 / Profile.Color3

    	End If
    	Profile.Options.nDecimals = CInt(Reporting.MathHelper.ToDouble(Records(219).ParagraphValues(0)))

    	' A positive record 91 enables the difference count, which is record 43 plus one.
    	' Otherwise it is zero. The Profile and InputRecord copies are always set together.
    	If(Records(91).ParagraphValues(0) > 0) Then

    		Profile.NumDiff = CInt(Records(43).ParagraphValues(0) + 1)

    		Profile.InputRecord.NumDiff = CInt(Records(43).ParagraphValues(0) + 1)

    	Else
    		Profile.NumDiff = 0

    		Profile.InputRecord.NumDiff = 0

    	End If
    	Profile.EffectiveAlpha = Math.Abs(Reporting.MathHelper.ToDouble(Records(44).ParagraphValues(0)))

    	Profile.InputRecord.EffectiveAlpha = Math.Abs(Reporting.MathHelper.ToDouble(Records(44).ParagraphValues(0)))

    	' Every label goes through FormatLabel with _sampleTotal. Record 20 feeds both
    	' PopulationVarName and ResponseVarName.
    	Profile.MeasurementName = Reporting.ValueFormatter.FormatLabel(Records(457).ParagraphValues(0), _sampleTotal)

    	Profile.ResponseName = Reporting.ValueFormatter.FormatLabel(Records(456).ParagraphValues(0), _sampleTotal)

    	Profile.PopulationVarName = Reporting.ValueFormatter.FormatLabel(Records(20).ParagraphValues(0), _sampleTotal)

    	Profile.CovariatesName = Reporting.ValueFormatter.FormatLabel(Records(7).ParagraphValues(0), _sampleTotal)

    	Profile.GroupVarName = Reporting.ValueFormatter.FormatLabel(Records(19).ParagraphValues(0), _sampleTotal)

    	Profile.ResponseVarName = Reporting.ValueFormatter.FormatLabel(Records(20).ParagraphValues(0), _sampleTotal)

    	Profile.FirstVarName = Reporting.ValueFormatter.FormatLabel(Records(15).ParagraphValues(0), _sampleTotal)

    End Sub

End Class
End Namespace
