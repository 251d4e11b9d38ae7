Namespace Reporting
Partial Friend NotInheritable Class ContourGridBuilder


#Region " Globals "

#End Region

	Private Sub ComputeGradientStats()
	   ' CALCULATE MEAN OF EACH TREATMENT (SUBPLOT LEVEL) OF EFFECT OF INTEREST
	   ' EFFECT FOR CURRENT ROW (WORKSPACE SET LEVEL FROM THE LOOP)

	   ReDim ProbabilityValues(OffsetEnd)
	   ' ReDim clears both arrays, so the per-level counts in ConfidenceValues start from zero on
	   ' every call. Slot 0 is never used.
	   ReDim ConfidenceValues(OffsetEnd)

	   ProgressReporter.DoEvents()

       ' FOR ALL SUBPLOTS IN THE CURRENT ROW
       Layout = 0
       For Anchor = 1 To OffsetEnd

           For Justification = 1 To DotSize
               FlagValues(Justification) = 1
               For Orientation = Justification To DotSize
                   ' The copy covers only the upper triangle, where Orientation is at least
                   ' Justification. It repeats for every level, so these cells are refreshed
                   ' before each level's eliminations.
                   MatrixPrinter.MapToBlockIndex(Justification, Orientation, ShowTitle, _colIndex)
                   CovarianceMatrix(ShowTitle, _colIndex) = MatrixValues(ShowTitle, _colIndex)
               Next
           Next

           ' FOR ALL SUBPLOTS IN THIS SET OF THE CURRENT ROW
           For Scheme = 1 To SortMode
               ' A negative zone index excludes the record from every level.
               If ZoneIndices(Scheme) > -1 Then

                   ' IF THE RECORD IS OUT OF RANGE THEN SKIP IT
                   If Len(SeriesNames(Scheme)) = 4 Then
                       ' Only names exactly four characters long are read, using the first and
                       ' third characters as level digits. A non-digit gives Val 0, which never
                       ' matches because Anchor starts at 1. Levels above 9 can never match.
                       ShowLegend = CInt(Val(Mid(SeriesNames(Scheme), 1, 1)))
                       ShowGrid = CInt(Val(Mid(SeriesNames(Scheme), 3, 1)))

                       ' A record whose two levels are both Anchor is still counted only once.
                       If ShowLegend = Anchor Or ShowGrid = Anchor Then
                           EliminateColumn()
                           ConfidenceValues(Anchor) = ConfidenceValues(Anchor) + 1
                       End If
                   End If
               End If
           Next

           ProbabilityValues(Anchor) = Math.Abs(CovarianceMatrix(Rows, Columns) - MatrixValues(Rows, Columns))
           ' Differences below ReportSettings.Epsilon are treated as rounding noise and stored as
           ' zero.
           If ProbabilityValues(Anchor) < ReportSettings.Epsilon Then ProbabilityValues(Anchor) = 0.0#
       Next

       'MarginRight = CONTRAST OF INTEREST MEAN VALUE
       MarginRight = TransformMatrix(Rows, Columns)                    '=SS.CUML(1, I, EFVAL)

       'ScaleFactor = SUM OF SQUARES OF ALL RECORDS OF CURRENT EFFECT OF INTEREST TREATMENT
       ScaleFactor = WeightFactors(SortMode + 1)                        '=SS.CUML(2, I, e)

       '****************************************************************************************
       'CALCULATE W SUM OF SQUARES AND VARIANCES WITHIN EACH TREATMENT MEAN VALUE GROUP
       '****************************************************************************************

       'IF THE DENOMINATOR IS 0 THE VARIANCE CANNOT BE CALCULATED

       ScaleOffset = PaperHeight - 1 - PaperWidth                        '=SS.CUML(4, I, W - 1)
       Nu = TickSpacing                                                   '=SS.CUML(5, I, 1)

       ' For example, PaperHeight 20, PaperWidth 3 and TickSpacing 2 give ScaleOffset 16 and Mu
       ' 14.
       Mu = ScaleOffset - Nu                         '=SS.CUML(11, i, T - v)
       If Mu > 0 Then
           ' The 0.01 nudge keeps a value such as 13.9999 from truncating to 13.
           Lambda = ScaleFactor / Int(Mu + 0.01)
       Else
           Lambda = 0.0#
       End If
       If ScaleOffset > 0 Then
           Theta = MarginRight / ScaleOffset
       Else
           Theta = 0.0#
       End If

       '****************************************************************************************
       'CALCULATE BETWEEN MEANS SUM OF SQUARES AND VARIANCES
       '****************************************************************************************
       Eta = MarginRight - ScaleFactor                '=SS.CUML(6,i,r-e)
       ' Zeta and Delta are not set in this method and keep whatever values they held before the
       ' call.
       Epsilon = ScaleFactor - Zeta                              '=SS.CUML(9, I, A - a)

       '****************************************************************************************
       'CALCULATE THE BETWEEN MEANS MEAN SQUARE
       '****************************************************************************************
       Beta = Mu - Delta                         '=SS.CUML(12, I, s - S)
       ' Alpha stays zero when Delta is not positive, which avoids dividing by zero.
       If Delta > 0 Then
           Alpha = Zeta / Delta                       '=SS.CUML(10, I, a / s)
       Else
           Alpha = 0.0#
       End If
	End Sub

End Class
End Namespace
