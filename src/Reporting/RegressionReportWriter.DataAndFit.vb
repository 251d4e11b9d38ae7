' Prepares and fits a count regression with optional frequency weights and exposure. SummarizeData
' makes one pass over the filtered records and keeps each row that has all its predictors, storing
' its predictors, weight, exposure and outcome in _dataRows. In the same pass it builds the
' weighted sums behind the null and saturated log-likelihoods and per-column sums, minima and
' maxima. It then fixes the categorical levels, builds terms and contrasts, and calls
' BuildDesignMatrix to fill each row's X1. RunFit must come after SummarizeData, because FitModel
' reads the _dataRows and D.Model.df that SummarizeData fills.
Imports System.Math
Imports FENBEFEN

Namespace Reporting

   Partial Friend NotInheritable Class RegressionReportWriter

      ''' <summary>
      ''' Results go into D and SubModel. On any error D.FormError is set and the sub returns early,
      ''' so callers must check FormError before using the sums.
      ''' </summary>
      Private Sub SummarizeData(ByRef D As NBRegSumType, ByRef SubModel As NBSubModelType)
         Dim PS As String
         Dim varids() As Integer
         Dim J, M1, i, mv, MSng, ixv, I3, K As Integer
         Dim XX As Double

         PS = ""

         '---------------------------------------------------
         'This will be the dimension used throughout this proc
         ReDim WeightedSums(D.NumNXVars + 3)
         ReDim WeightedTotals(D.NumNXVars + 3)
         ReDim WeightedSquares(D.NumNXVars + 3)
         ' Column layout is 1..NumNXVars for numeric x's, then NumNXVars+1 for Y, +2 for frequency
         ' and +3 for T. WeightedTotals starts at +1.7e308 and holds running minima;
         ' WeightedSquares starts at -1.7e308 and holds running maxima. Any first value replaces
         ' these starting values.
         For J = 1 To D.NumNXVars + 3
            WeightedTotals(J) = 1.7 * 10 ^ 308
            WeightedSquares(J) = -1.7 * 10 ^ 308
         Next J
         D.SumWeights = 0
         '---------------------------------------------------
         ReDim _rawValues(_numActive)
         ReDim varids(D.NumVars)
         For M1 = 1 To D.NumVars
            varids(M1) = D.Model.Vars(M1).Var.VarNo
         Next M1
         ReDim D.Model.Cat(D.NumCXVars)
         D.NumRows.Total = 0 'This counter keeps track of rows with non missing data
         ' Sized for every record and trimmed to the kept rows after the pass.
         ReDim _dataRows(_numRecords)
         D.SumWeights = 0
         D.N = 0
         For i = 1 To _numRecords
            If i Mod 20 = 0 Then
               ProgressReporter.DoEvents()
               NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(920181) & i)
            End If
            If FilterEngine.IsRowAllowed(i) Then
               Call CellWriter.ReadRecord(i, D.NumVars, _valueTypes, _rawValues, mv)
               MSng = 0
               ' The x's are scanned only when the read reports missing values. A numeric cell
               ' counts as missing when it equals the -1.7e308 marker, a non-numeric one when it
               ' is blank. The first missing x drops the whole row.
               If mv > 0 Then
                  For J = 1 To D.Model.NumXVars 'Find missing values in the x's used
                     If IsNumeric(_rawValues(varids(J))) = True Then
                        If _rawValues(varids(J)) = -1.7 * 10 ^ 308 Then
                           MSng = 1
                           Exit For
                        End If
                     Else
                        If _rawValues(varids(J)) = "" Then
                           MSng = 1
                           Exit For
                        End If
                     End If
                  Next J
               End If
               If MSng = 0 Then 'Data present for all variables
                  D.NumRows.Total = D.NumRows.Total + 1
                  With _dataRows(D.NumRows.Total)
                     .RowNo = i
                     ' Slot 1 holds the constant when there is an intercept, so numeric x J lands
                     ' at J+Intercept. For example, with an intercept, J=2 goes to X(3).
                     ReDim .X(D.NumNXVars + D.Model.Intercept)
                     ReDim .Cp(D.NumCXVars)
                     If D.Model.Intercept <> 0 Then .X(1) = 1
                     If D.NumNXVars > 0 Then
                        For J = 1 To D.NumNXVars
                           ixv = J + D.Model.Intercept
                           .X(ixv) = _rawValues(varids(J))
                        Next J
                     End If
                     If D.NumCXVars > 0 Then
                        For J = 1 To D.NumCXVars
                           ' Categorical variables follow the numeric ones in Model.Vars. .Cp(J)
                           ' gets a raw code here and is only mapped to the sorted level after all
                           ' rows are read.
                           ixv = J + D.NumNXVars
                           Call LogLinearModelHelpers.AddUniqueObject(_rawValues(D.Model.Vars(ixv).Var.VarNo), D.Model.Vars(ixv).Var.DataType, D.Model.Cat(J).NumC, D.Model.Cat(J).C, .Cp(J))
                        Next
                     End If

                     '----------------------------------
                     'Find the frequencies
                     .Freq = 0
                     If D.FVarNo > 0 Then
                        .Fr = _rawValues(D.FVarNo)
                        ' A non-positive frequency gives the row zero weight and sets Freq=1. The
                        ' row stays in _dataRows but is left out of every sum below.
                        If .Fr <= 0 Then .Freq = 1 : .Fr = 0
                     Else
                        .Fr = 1
                     End If
                     '----------------------------------
                     'T Variable
                     .T0 = 0
                     If D.TPos > 0 Then
                        .T = _rawValues(D.TVarNo)
                        ' A non-positive exposure sets T0 and uses T=1, so its log term is 0.
                        If .T <= 0 Then .T0 = 1 : .T = 1
                     Else
                        .T = 1
                     End If
                     If .T0 = 0 Then
                        .LnT = Log(.T)
                     Else
                        .LnT = 0
                     End If

                     '----------------------------------
                     'Find the y value
                     .Y = _rawValues(D.YVarNo)
                     ' A negative outcome is flagged by Yn0 and replaced by the marker, and its
                     ' LogGamma is skipped.
                     If .Y < 0 Then
                        .Yn0 = 1
                        .Y = -1.7 * 10 ^ 308
                     Else
                        .Yn0 = 0
                        .LnGYplus1 = MathHelper.LogGamma(.Y + 1)
                     End If
                     ' Only rows with positive weight and Y>=0 enter the sums. Example: Y=3, Fr=2,
                     ' T=4 adds 6 to SumY, 8 to SumT, 2*ln(6) to SumLogGammaY1 and 6*ln(4) to
                     ' SumYLnT.
                     If .Freq = 0 And .Yn0 = 0 Then
                        D.N = D.N + 1
                        D.SumWeights = D.SumWeights + .Fr
                        D.SumLogGammaY1 = D.SumLogGammaY1 + .LnGYplus1 * .Fr
                        ' Y=0 is skipped because y*ln(y) tends to 0 and Log(0) cannot be
                        ' evaluated.
                        If .Y > 0 Then D.SumYLnY = D.SumYLnY + .Y * Log(.Y) * .Fr
                        D.SumT = D.SumT + .T * .Fr
                        D.SumYLnT = D.SumYLnT + .Y * Log(.T) * .Fr
                        D.SumY = D.SumY + .Y * .Fr
                        For J = 1 To D.NumNXVars
                           ' Sums are weighted by Fr, but minima and maxima ignore the weight.
                           XX = _rawValues(_valueTypes(J).VarNo)
                           If XX < WeightedTotals(J) Then WeightedTotals(J) = XX 'Used for looking at nos near min
                           If XX > WeightedSquares(J) Then WeightedSquares(J) = XX 'Used for looking at nos near max
                           WeightedSums(J) = WeightedSums(J) + XX * .Fr
                        Next J
                        I3 = D.NumNXVars + 1
                        'Either way, find min/max and sum of y
                        WeightedSums(I3) = WeightedSums(I3) + .Y * .Fr
                        If .Y < WeightedTotals(I3) Then WeightedTotals(I3) = .Y
                        If .Y > WeightedSquares(I3) Then WeightedSquares(I3) = .Y
                        If D.NumFreqs > 0 Then
                           I3 = D.NumNXVars + 2
                           WeightedSums(I3) = WeightedSums(I3) + .Fr 'Sum of freq weights
                           If .Fr < WeightedTotals(I3) Then WeightedTotals(I3) = .Fr
                           If .Fr > WeightedSquares(I3) Then WeightedSquares(I3) = .Fr
                        End If
                        If D.NumTVars > 0 Then
                           I3 = D.NumNXVars + 3
                           WeightedSums(I3) = WeightedSums(I3) + .T * .Fr 'Sum of T values
                           If .T < WeightedTotals(I3) Then WeightedTotals(I3) = .T
                           If .T > WeightedSquares(I3) Then WeightedSquares(I3) = .T
                        End If
                     End If
                  End With
               End If
            End If
         Next i
         Call ProgressReporter.DoEvents()
         ' Stops when no complete row or no positive weight remains, which also keeps the division
         ' below from being by zero.
         If D.NumRows.Total <= 0 Or D.SumWeights <= 0 Then D.FormError = StringTable.GetString(949624) : Exit Sub
         ' Weighted mean rate, e.g. SumY=6 and SumT=8 give 0.75.
         D.MuBar = D.SumY / D.SumT
         ' Log-likelihood of the constant-rate model with mean MuBar*T for each row: the
         ' Fr-weighted sum of y*ln T + y*ln MuBar - MuBar*T - ln(y!).
         D.LogLike0 = D.SumYLnT + Log(Abs(D.MuBar)) * D.SumY - D.MuBar * D.SumT - D.SumLogGammaY1
         ' Saturated log-likelihood, where each fitted mean equals its own y: the weighted sum of
         ' y*ln y - y - ln(y!).
         D.LogLikeMax = D.SumYLnY - D.SumY - D.SumLogGammaY1
         ReDim Preserve _dataRows(D.NumRows.Total)

         '-----------------------------------------------------------------------------------
         'At this point we have completed pass 1 of the model - X matrix.  Now complete it.
         'This includes establishing the levels of the cat variables once Ns are all obtained.
         If D.NumCXVars > 0 Then
            ' Levels can be sorted only after every row has been seen. NumLevels then takes the
            ' final count for each categorical variable.
            For J = 1 To D.NumCXVars : ixv = J + D.NumNXVars
               Call ColumnWriter.SortCategories(D.Model.Cat(J).NumC, D.Model.Cat(J).C, D.Model.Vars(ixv).RefFlag, D.Model.Vars(ixv).Ref, D.Model.Cat(J).CI, D.Model.Cat(J).CIS)
               Call ColumnWriter.TabulateCategories(D.Model.Cat(J).NumC, D.Model.Cat(J).C, D.Model.Cat(J).CI, D.Model.Cat(J).CIS, D.Model.Vars(ixv).Var)
               D.Model.Vars(ixv).NumLevels = D.Model.Cat(J).NumC
            Next J
            For i = 1 To D.NumRows.Total
               With _dataRows(i)
                  For J = 1 To D.NumCXVars
                     ' Replaces each row's raw code with its sorted level index through CIS.
                     ' BuildDesignMatrix looks up contrasts by this index.
                     .Cp(J) = D.Model.Cat(J).CIS(.Cp(J))
                  Next J
               End With
            Next i
            '-----------------------------------------------------------------------------
            'Now set up term structures array.
            Call ModelBuilder2.SetCategoryCoding(1, D.NumNXVars, D.NumCXVars, D.YPos, _categoryState, D.Model)
         End If

         If Len(D.Model.FormError) > 0 Then D.FormError = D.Model.FormError : Exit Sub
         'Now all levels and levelids are as intended.  Translate these to Numxs dfx and NX.
         'Check ordering for reference effects on first pass at formula.
         Call LogLinearModelHelpers.BuildTerms(D.Model)
         If Len(D.Model.FormError) > 0 Then D.FormError = D.Model.FormError : Exit Sub
         Call ModelBuilder2.BuildContrasts(D.NumNXVars, D.NumCXVars, D.Model)
         ' NX is the number of design columns the contrasts produced.
         D.NX = D.Model.NumXs

         '---------------------------------------------------------------------------
         'Set up X Matrix
         Call BuildDesignMatrix(D, _dataRows)
         ' The sub-model starts with every column, and IXD is the identity map 1..NumXs.
         SubModel.NumActiveXs = D.Model.NumXs
         SubModel.SumLogFactorialY = D.SumLogGammaY1
         ReDim SubModel.IXD(SubModel.NumActiveXs)
         For K = 1 To SubModel.NumActiveXs
            SubModel.IXD(K) = K
         Next K
         If Len(D.FormError) > 0 Then Exit Sub
      End Sub 'SummarizeData


      ''' <summary>
      ''' Fills each row's X1 with one value per active term, packed in order so that inactive terms
      ''' leave no gap. D.Nrows and D.Nobs are added to without being reset here.
      ''' </summary>
      Private Sub BuildDesignMatrix(ByRef D As NBRegSumType, ByRef Rows() As DataRow)
         Dim J, K, I1, I2, KK As Integer
         Dim RV As Double
         Dim RV1 As Double
         '-----------------------------------------------------------
         'Set up X Variables
         '-----------------------------------------------------------
         If D.Model.NumXs = 0 Then Exit Sub
         'Generate values for factors, interactions, etc.
         For J = 1 To D.NumRows.Total
            With Rows(J)
               ReDim .X1(D.Model.NumXs)
               ' Nobs adds the raw Fr, which is 0 for rows flagged by Freq.
               D.Nrows = D.Nrows + 1 : D.Nobs = D.Nobs + .Fr
               I2 = 0
               For K = 1 To D.Model.NumXs
                  With D.Model.df(K)
                     If .Active = 1 Then
                        I2 = I2 + 1
                        ' A term with no variables is the constant column.
                        If .NumVars = 0 Then
                           Rows(J).X1(I2) = 1
                        Else
                           For I1 = 1 To .NumVars
                              KK = .VarId(I1)
                              ' A term's value is the product over its variables. A numeric
                              ' variable supplies its X value, shifted by the intercept slot. A
                              ' categorical one supplies its contrast coefficient for the term's
                              ' level at the row's level. Example: x=2.5 times contrast 1 gives
                              ' 2.5.
                              If D.Model.Vars(KK).NumLevels <= 1 Then
                                 If I1 = 1 Then RV = Rows(J).X(KK + D.Model.Intercept) Else RV = RV * Rows(J).X(KK + D.Model.Intercept)
                              Else
                                 ' Categorical variables follow the numeric ones, so KK-NumNXVars
                                 ' is the index into Cp.
                                 RV1 = D.Model.Vars(KK).Contrast(.Lvl(I1), Rows(J).Cp(KK - D.NumNXVars))
                                 If I1 = 1 Then RV = RV1 Else RV = RV * RV1
                              End If
                           Next I1
                           Rows(J).X1(I2) = RV
                        End If
                     End If
                  End With
               Next K
            End With
         Next J
      End Sub 'BuildDesignMatrix


      ''' <summary>
      ''' Status is sized to one entry per design column before the fit.
      ''' </summary>
      Private Sub RunFit(ByRef D As NBRegSumType, ByRef SubModel As NBSubModelType)
         ReDim D.Status(D.Model.NumXs)
         ' NumActiveXs is set to 1 just before FitModel, replacing the full count SummarizeData
         ' left.
         SubModel.NumActiveXs = 1 : Call FitModel(D, SubModel, _dataRows, _panelForm)
         If Len(D.FormError) > 0 Then Exit Sub
         ' The fit results are copied only when FitModel reported no error.
         D.Iterations = SubModel.Iterations : D.LogLike = SubModel.LogLike
      End Sub 'RunFit

   End Class 'RegressionReportWriter
End Namespace
