' Fits a linear model by ordinary least squares and by two-stage least squares from a precomputed
' cross-product matrix. It then runs a Hausman comparison of the two fits and a first-stage
' regression for each endogenous variable. Everything is read from _model.AX and _model.Sum, where
' index 1 is the dependent variable and the exogenous, instrument and endogenous variables occupy
' the index ranges the model names, and all results are written back onto _model. OLS runs first
' because its coefficients and covariance feed the Hausman step, and the inverse of Z'Z formed for
' the second stage is reused by the first-stage loop. An inversion that reports a Kc of 1 sets a
' message string rather than stopping the computation.
Imports System.Math

Namespace Reporting
    Partial Friend NotInheritable Class TwoStageRegression

        ''' <summary>
        ''' Needs _model's counts, index ranges, AX, Sum and an already sized Mean array set
        ''' beforehand; every result array it writes is rebuilt with ReDim, so a rerun starts from
        ''' zeros.
        ''' </summary>
        Private Sub ComputeRegression()
            Dim J As Integer
            Dim K As Integer
            Dim L As Integer
            Dim row As Integer
            Dim col As Integer
            Dim Kc As Integer
            Dim Temp As Double
            Dim TempRow1 As Double

            Dim tSS As Double
            Dim tSum As Double
            Dim tResults1 As Integer

            Dim XX(,) As Double
            Dim XPXI(,) As Double
            Dim XPY() As Double
            Dim ZPY() As Double
            Dim XPX(,) As Double
            Dim XZ(,) As Double
            Dim XZI(,) As Double
            Dim XZIXPX(,) As Double
            Dim XPXXZI(,) As Double
            Dim XZIXZXXIXPX(,) As Double
            Dim Diff() As Double
            Dim DiffV(,) As Double
            Dim DiffVI(,) As Double
            Dim XZFS(,) As Double

            ' Kex counts the intercept as an exogenous column, so an intercept plus two exogenous
            ' variables gives Kex 3; Kx sizes the structural regressors (exogenous plus
            ' endogenous) and Kz the instrument set (exogenous plus excluded instruments).
            _model.Kex = _model.Intercept + _model.NumXexVars
            _model.Kiv = _model.NumXivVars
            _model.Ken = _model.NumVenVars
            _model.Kx = _model.Kex + _model.Ken
            _model.Kz = _model.Kex + _model.Kiv

            'Find the sums of squares and cross products
            '-------------------------------------------------------------------------
            ReDim XX(_model.Kx, _model.Kx)

            row = 0

            ' The index run from iXex_First to iVen_Last must hold exactly Kx variables, exogenous
            ' then endogenous with nothing between them, or row would run past the Kx bound of XX.
            For J = _model.iXex_First To _model.iVen_Last
                row += 1
                col = 0
                For K = _model.iXex_First To _model.iVen_Last
                    col += 1
                    XX(row, col) = _model.AX(J, K)
                Next
            Next J

            ReDim XPXI(_model.Kx, _model.Kx)
            ' Kc is cleared before each inversion because the routine reports through it, and a
            ' value of 1 afterwards triggers the warning; Temp receives a second output that this
            ' step does not read.
            Kc = 0
            MatrixPrinter.InvertAndGetRank(0, XX, XPXI, _model.Kx, Temp, Kc, ReportSettings.Epsilon)

            If Kc = 1 Then _warningMessage = StringTable.GetString(1333993)

            'Ordinary Least Squares
            '-------------------------------------------------------------------------
            ReDim XPY(_model.Kx)

            ' X'Y is column 1 of AX over the same regressors in the same order as XX, so BetaOLS =
            ' (X'X)^-1 X'Y lines up with the rows of XX.
            row = 0
            For J = _model.iXex_First To _model.iVen_Last
                row += 1
                XPY(row) = _model.AX(J, 1)
            Next

            ReDim _model.BetaOLS(_model.Kx)
            MatrixPrinter.MultiplyMatrixVector(0, _model.Kx, _model.Kx, XPXI, XPY, _model.BetaOLS)

            ' tSS becomes b'X'Xb and tSum becomes b'X'Y; both feed the residual sum of squares
            ' below.
            tSS = 0.0
            tSum = 0.0
            MatrixPrinter.ComputeQuadraticForm(_model.Kx, _model.BetaOLS, XX, tSS)
            MatrixPrinter.DotProduct(_model.Kx, _model.BetaOLS, XPY, tSum)

            'Calc SST and SSE
            '-------------------------------------------------------------------------
            'In addition to the normal equations as computed above, called "means-adjusted," PROC REG 
            'considers two other versions. First, you can consider that the model has no intercept,
            'and computes without making any centering adjustments for the means. Secondly, you can 
            'consider that the forced zero intercept model is being fit on the centered data (with the 
            'means subtracted). The intercept is then estimated, which will be the mean of Y.

            If _model.SampleSize > 0 Then
                ' Correction for the mean, Sum(Y)^2 / n: a sum of 20 over n 4 gives 100, which is
                ' subtracted from Y'Y when there is an intercept. -1.7E+308 marks a value that
                ' cannot be computed, and the mean loop further down compares against the same
                ' marker.
                _model.SSMeanOLS = _model.Sum(1) / _model.SampleSize * _model.Sum(1)
            Else
                _model.SSMeanOLS = -1.7E+308
            End If

            ' Without an intercept the totals are uncentred and every regressor costs one model
            ' degree of freedom; with one, a degree is dropped from both totals, so n 50 and Kx 4
            ' give DFT 49, DFM 3 and DFE 46.
            If _model.Intercept = 0 Then
                _model.SSTOLS = _model.AX(1, 1)
                _model.DFTOLS = _model.SampleSize
                _model.DFMOLS = _model.Kx
                _model.DFEOLS = _model.DFTOLS - _model.DFMOLS
            Else
                If _model.SampleSize > 0 Then
                    _model.SSTOLS = _model.AX(1, 1) - _model.SSMeanOLS
                Else
                    _model.SSTOLS = _model.AX(1, 1)
                End If

                _model.DFTOLS = _model.SampleSize - 1
                _model.DFMOLS = _model.Kx - 1
                _model.DFEOLS = _model.DFTOLS - _model.DFMOLS
            End If

            ' Expands (Y - Xb)'(Y - Xb) = Y'Y - 2b'X'Y + b'X'Xb so no raw data are needed: Y'Y 10,
            ' b'X'Y 6 and b'X'Xb 6 give SSE 4. The full expansion matters later because for the
            ' two-stage coefficients b'X'Xb and b'X'Y differ.
            _model.SSEOLS = _model.AX(1, 1) - 2.0 * tSum + tSS
            _model.SSMOLS = _model.SSTOLS - _model.SSEOLS

            ' VCOLS is allocated even when DFE is not positive, so it then stays all zero, and
            ' that zero matrix is what the Hausman difference subtracts.
            ReDim _model.VCOLS(_model.Kx, _model.Kx)
            If _model.DFEOLS > 0 Then
                _model.MSEOLS = _model.SSEOLS / _model.DFEOLS
                ' Abs keeps a slightly negative MSE from rounding from turning into NaN in Sqrt.
                _model.RootMSEOLS = Sqrt(Abs(_model.MSEOLS))
                For row = 1 To _model.Kx
                    For col = 1 To _model.Kx
                        _model.VCOLS(row, col) = XPXI(row, col) * _model.MSEOLS
                    Next
                Next
                ' R-squared sits inside the DFE check, so with no error degrees of freedom
                ' OlsRSquared keeps whatever it held before; a negative ratio is clipped to 0.
                If _model.SSTOLS > 0 Then
                    _model.OlsRSquared = _model.SSMOLS / _model.SSTOLS
                    If _model.OlsRSquared < 0 Then _model.OlsRSquared = 0
                Else
                    _model.OlsRSquared = -1.7E+308
                End If
            Else
                _model.MSEOLS = -1.7E+308
                _model.RootMSEOLS = -1.7E+308
            End If

            ' Z'Y in instrument order, exogenous first and then excluded instruments, matching the
            ' column order of XPX and XZ built next.
            ReDim ZPY(_model.Kz)
            row = 0
            For J = _model.iXex_First To _model.iXex_Last
                row += 1
                ZPY(row) = _model.AX(J, 1)
            Next
            For J = _model.iXiv_First To _model.iXiv_Last
                row += 1
                ZPY(row) = _model.AX(J, 1)
            Next

            'Form X'Z matrix for final TSLS regression
            ReDim XPX(_model.Kx, _model.Kz)
            ' XPX here holds X'Z, Kx by Kz, filled in four blocks: rows are exogenous then
            ' endogenous variables, columns are exogenous then instruments, and the Kex offset
            ' places each second block after the first.
            row = 0
            For J = _model.iXex_First To _model.iXex_Last
                row += 1
                col = 0
                For K = _model.iXex_First To _model.iXex_Last
                    col += 1
                    XPX(row, col) = _model.AX(J, K)
                Next
            Next

            row = 0
            For J = _model.iXex_First To _model.iXex_Last
                row += 1
                col = _model.Kex
                For K = _model.iXiv_First To _model.iXiv_Last
                    col += 1
                    XPX(row, col) = _model.AX(J, K)
                Next
            Next

            row = _model.Kex
            For J = _model.iVen_First To _model.iVen_Last
                row += 1
                col = 0
                For K = _model.iXex_First To _model.iXex_Last
                    col += 1
                    XPX(row, col) = _model.AX(J, K)
                Next
            Next

            row = _model.Kex
            For J = _model.iVen_First To _model.iVen_Last
                row += 1
                col = _model.Kex
                For K = _model.iXiv_First To _model.iXiv_Last
                    col += 1
                    XPX(row, col) = _model.AX(J, K)
                Next
            Next

            'Form Z'Z matrix
            ReDim XZ(_model.Kz, _model.Kz)
            ' Z'Z is filled the same way from the exogenous and instrument ranges, giving the Kz
            ' by Kz matrix that the first stage also uses.
            row = 0
            For J = _model.iXex_First To _model.iXex_Last
                row += 1
                col = 0
                For K = _model.iXex_First To _model.iXex_Last
                    col += 1
                    XZ(row, col) = _model.AX(J, K)
                Next
            Next

            row = 0
            For J = _model.iXex_First To _model.iXex_Last
                row += 1
                col = _model.Kex
                For K = _model.iXiv_First To _model.iXiv_Last
                    col += 1
                    XZ(row, col) = _model.AX(J, K)
                Next
            Next

            row = _model.Kex
            For J = _model.iXiv_First To _model.iXiv_Last
                row += 1
                col = 0
                For K = _model.iXex_First To _model.iXex_Last
                    col += 1
                    XZ(row, col) = _model.AX(J, K)
                Next
            Next

            row = _model.Kex
            For J = _model.iXiv_First To _model.iXiv_Last
                row += 1
                col = _model.Kex
                For K = _model.iXiv_First To _model.iXiv_Last
                    col += 1
                    XZ(row, col) = _model.AX(J, K)
                Next
            Next

            'Invert Z'Z matrix
            ReDim XZI(_model.Kz, _model.Kz)
            ReDim XZIXPX(_model.Kx, _model.Kx)
            ReDim _model.XZXI(_model.Kx, _model.Kx)
            Kc = 0
            ' XZI, the inverse of Z'Z, is kept beyond this step: the first-stage loop reuses it
            ' for the coefficients and their standard errors.
            MatrixPrinter.InvertAndGetRank(0, XZ, XZI, _model.Kz, Temp, Kc, ReportSettings.Epsilon)
            If Kc = 1 Then _warningMessage = StringTable.GetString(1334050)

            'Form X'Z*(Z'Z)^-1*Z'X matrix and invert it
            MatrixPrinter.MultiplyTripleProductSkipZeros(_model.Kx, _model.Kz, XPX, XZI, XZIXPX)

            ' XZXI, the inverse of X'Z(Z'Z)^-1 Z'X, is both the core of the coefficient formula
            ' and, scaled by MSE, the two-stage covariance matrix.
            MatrixPrinter.InvertAndGetRank(0, XZIXPX, _model.XZXI, _model.Kx, Temp, Kc, ReportSettings.Epsilon)

            'Form X'Z*(Z'Z)^-1 matrix
            ReDim XPXXZI(_model.Kx, _model.Kz)
            ' Builds X'Z(Z'Z)^-1 and then premultiplies it by XZXI, so Beta = [X'Z(Z'Z)^-1 Z'X]^-1
            ' X'Z(Z'Z)^-1 Z'Y. The size arguments give the product's rows, the inner dimension and
            ' the product's columns, as the array bounds show.
            MatrixPrinter.MultiplyMatrices(0, _model.Kx, _model.Kz, _model.Kz, XPX, XZI, XPXXZI)

            ReDim XZIXZXXIXPX(_model.Kx, _model.Kz)
            MatrixPrinter.MultiplyMatrices(0, _model.Kx, _model.Kx, _model.Kz, _model.XZXI, XPXXZI, XZIXZXXIXPX)

            ReDim _model.Beta(_model.Kx)
            MatrixPrinter.MultiplyMatrixVector(0, _model.Kx, _model.Kz, XZIXZXXIXPX, ZPY, _model.Beta)

            ' The two-stage residuals use the actual regressors through XX and XPY, not their
            ' first-stage fitted values, which is why the full SSE expansion is needed here.
            tSS = 0.0
            tSum = 0.0
            MatrixPrinter.ComputeQuadraticForm(_model.Kx, _model.Beta, XX, tSS)
            MatrixPrinter.DotProduct(_model.Kx, _model.Beta, XPY, tSum)

            'Calc SST and SSE
            '-------------------------------------------------------------------------
            'In addition to the normal equations as computed above, called "means-adjusted," PROC REG 
            'considers two other versions. First, you can consider that the model has no intercept,
            'and computes without making any centering adjustments for the means. Secondly, you can 
            'consider that the forced zero intercept model is being fit on the centered data (with the 
            'means subtracted). The intercept is then estimated, which will be the mean of Y.

            If _model.SampleSize > 0 Then
                _model.SSMean = _model.Sum(1) / _model.SampleSize * _model.Sum(1)
            Else
                _model.SSMean = -1.7E+308
            End If

            If _model.Intercept = 0 Then
                _model.SST = _model.AX(1, 1)
                _model.DFT = _model.SampleSize
                _model.DFM = _model.Kx
                _model.DFE = _model.DFT - _model.DFM
            Else
                If _model.SampleSize > 0 Then
                    _model.SST = _model.AX(1, 1) - _model.SSMean
                Else
                    _model.SST = _model.AX(1, 1)
                End If
                _model.DFT = _model.SampleSize - 1
                _model.DFM = _model.Kx - 1
                _model.DFE = _model.DFT - _model.DFM
            End If

            _model.SSE = _model.AX(1, 1) - 2.0 * tSum + tSS
            _model.SSM = _model.SST - _model.SSE

            ReDim _model.VC(_model.Kx, _model.Kx)
            If _model.DFE > 0 Then
                _model.MSE = _model.SSE / _model.DFE
                _model.RootMSE = Sqrt(Abs(_model.MSE))
                For row = 1 To _model.Kx
                    For col = 1 To _model.Kx
                        ' Covariance of the two-stage coefficients, the inverse XZXI scaled by
                        ' MSE; it stays all zero when DFE is not positive.
                        _model.VC(row, col) = _model.XZXI(row, col) * _model.MSE
                    Next
                Next
            Else
                _model.MSE = -1.7E+308
                _model.RootMSE = -1.7E+308
            End If

            ' Unlike the OLS fit, R2 is computed whether or not DFE is positive; SSE can exceed
            ' SST for two-stage coefficients, and the negative ratio is then clipped to 0.
            If _model.SST > 0 Then
                _model.R2 = _model.SSM / _model.SST
                If _model.R2 < 0 Then _model.R2 = 0
            Else
                _model.R2 = -1.7E+308
            End If

            ' Calc means and standard deviation
            ReDim _model.StandardDeviations(_model.NumVars)
            ' Mean is written but not resized here, so it must already have at least NumVars + 1
            ' slots.
            For J = 1 To _model.NumVars
                If _model.SampleSize > 0 And _model.Sum(J) <> -1.7E+308 Then
                    _model.Mean(J) = _model.Sum(J) / _model.SampleSize
                Else
                    _model.Mean(J) = -1.7E+308
                End If
                If _model.AX(J, J) = 0 Then
                    _model.StandardDeviations(J) = 0
                ElseIf _model.AX(J, J) > 0 And _model.SampleSize > 1 And _model.Sum(J) <> -1.7E+308 Then
                    ' Sample standard deviation from raw sums: values 1, 2 and 3 give Sum 6, AX 14
                    ' and n 3, so (14 - 36 / 3) / 2 = 1 and the deviation is 1. A zero diagonal
                    ' gives 0; a marked sum or n below 2 gives the marker.
                    _model.StandardDeviations(J) = Sqrt(Abs((_model.AX(J, J) - _model.Sum(J) * _model.Sum(J) / _model.SampleSize) / (_model.SampleSize - 1)))
                Else
                    _model.StandardDeviations(J) = -1.7E+308
                End If
            Next

            ' The Hausman comparison covers only the endogenous coefficients, which sit at
            ' positions Kex + 1 to Kx in both coefficient vectors and both covariance matrices.
            ReDim Diff(_model.Ken)
            ReDim DiffV(_model.Ken, _model.Ken)
            For J = 1 To _model.Ken
                K = J + _model.Kex
                Diff(J) = _model.Beta(K) - _model.BetaOLS(K)
                For col = 1 To _model.Ken
                    L = col + _model.Kex
                    DiffV(J, col) = _model.VC(K, L) - _model.VCOLS(K, L)
                Next
            Next

            ReDim DiffVI(_model.Ken, _model.Ken)
            Kc = 0
            ' TempRow1 is the inversion's second output; only Kc 0 together with a positive
            ' TempRow1 lets the statistic be formed.
            MatrixPrinter.InvertAndGetRank(0, DiffV, DiffVI, _model.Ken, TempRow1, Kc, ReportSettings.Epsilon)
            If Kc = 1 Then _hausmanMessage = StringTable.GetString(1334107)

            If Kc = 0 And TempRow1 > 0 Then
                ' H = d'(V2SLS - VOLS)^-1 d on Ken degrees of freedom, with p = 1 - chi-square
                ' CDF: one endogenous variable with difference 0.5 and variance difference 0.05
                ' gives H = 5 and p about 0.025.
                MatrixPrinter.ComputeQuadraticForm(_model.Ken, Diff, DiffVI, _model.HausmanX2)
                _model.HausmanPr = 1.0 - NormalDistribution.ChiSquareCdf(_model.HausmanX2, CDbl(_model.Ken))
            Else
                _model.HausmanX2 = -1.7E+308
                _model.HausmanPr = -1.7E+308
            End If

            '*****************************************************************************************
            'First, do first stage regression to use for effectiveness ratios
            '*****************************************************************************************
            ReDim XZFS(_model.Kz, _model.Ken)
            ' Z'x for each endogenous variable: rows are exogenous then instruments, matching XZI,
            ' and columns follow the endogenous range.
            row = 0
            For J = _model.iXex_First To _model.iXex_Last
                row += 1
                col = 0
                For K = _model.iVen_First To _model.iVen_Last
                    col += 1
                    XZFS(row, col) = _model.AX(J, K)
                Next
            Next

            row = _model.Kex
            For J = _model.iXiv_First To _model.iXiv_Last
                row += 1
                col = 0
                For K = _model.iVen_First To _model.iVen_Last
                    col += 1
                    XZFS(row, col) = _model.AX(J, K)
                Next
            Next

            ' Column J of BetaStg1 becomes (Z'Z)^-1 Z'x_J, the first-stage coefficients for
            ' endogenous variable J, reusing XZI from the second stage.
            ReDim _model.BetaStg1(_model.Kz, _model.Ken)
            ReDim _model.SbStg1(_model.Kz, _model.Ken)
            ReDim _model.DFEstg1(_model.Ken)
            ReDim _model.DFMstg1(_model.Ken)
            ReDim _model.DFTstg1(_model.Ken)
            ReDim _model.MSEstg1(_model.Ken)
            ReDim _model.R2stg1(_model.Ken)

            'First stage coefficients
            MatrixPrinter.MultiplyMatrices(0, _model.Kz, _model.Kz, _model.Ken, XZI, XZFS, _model.BetaStg1)

            Dim SSX() As Double
            Dim SSY() As Double
            Dim SSXY As Double
            Dim SSX2 As Double
            Dim SSMeanI As Double
            Dim SSTI As Double
            Dim SSEI As Double
            Dim SSMI As Double

            ' Each endogenous variable gets its own sums of squares by the same expansion as
            ' above, with Z'Z and Z'x in place of X'X and X'Y.
            For J = 1 To _model.Ken
                ReDim SSX(_model.Kz)
                ReDim SSY(_model.Kz)
                For row = 1 To _model.Kz
                    SSX(row) = _model.BetaStg1(row, J)
                    SSY(row) = XZFS(row, J)
                Next
                SSX2 = 0.0
                SSXY = 0.0
                MatrixPrinter.ComputeQuadraticForm(_model.Kz, SSX, XZ, SSX2)
                MatrixPrinter.DotProduct(_model.Kz, SSX, SSY, SSXY)

                'Calc SST and SSE
                '-------------------------------------------------------------------------
                'In addition to the normal equations as computed above, called "means-adjusted," PROC REG 
                'considers two other versions. First, you can consider that the model has no intercept,
                'and computes without making any centering adjustments for the means. Secondly, you can 
                'consider that the forced zero intercept model is being fit on the centered data (with the 
                'means subtracted). The intercept is then estimated, which will be the mean of Y.

                SSMeanI = 0.0
                ' Endogenous variable J sits at index Kex + J + 1 of AX and Sum, just after Y and
                ' the exogenous block; with Kex 3, the first endogenous variable is index 5.
                tResults1 = _model.Kex + J + 1
                If _model.SampleSize > 0 Then
                    SSMeanI = _model.Sum(tResults1) / _model.SampleSize * _model.Sum(tResults1)
                Else
                    SSMeanI = -1.7E+308
                End If

                ' The same degree-of-freedom rules as before, but counted over the Kz instruments,
                ' since they are the regressors of the first stage.
                If _model.Intercept = 0 Then
                    SSTI = _model.AX(tResults1, tResults1)
                    _model.DFTstg1(J) = _model.SampleSize
                    _model.DFMstg1(J) = _model.Kz
                    _model.DFEstg1(J) = _model.DFTstg1(J) - _model.DFMstg1(J)
                Else
                    If _model.SampleSize > 0 Then
                        SSTI = _model.AX(tResults1, tResults1) - SSMeanI
                    Else
                        SSTI = _model.AX(tResults1, tResults1)
                    End If

                    _model.DFTstg1(J) = _model.SampleSize - 1
                    _model.DFMstg1(J) = _model.Kz - 1
                    _model.DFEstg1(J) = _model.DFTstg1(J) - _model.DFMstg1(J)
                End If

                SSEI = _model.AX(tResults1, tResults1) - 2.0 * SSXY + SSX2
                SSMI = SSTI - SSEI

                ' R2stg1(J) is set only when SSTI is positive, otherwise it keeps the 0 from
                ' ReDim; unlike the earlier R-squared values it is not clipped.
                If SSTI > 0 Then _model.R2stg1(J) = 1.0 - SSEI / SSTI
                If _model.DFEstg1(J) > 0 Then
                    _model.MSEstg1(J) = SSEI / _model.DFEstg1(J)
                    For row = 1 To _model.Kz
                        ' Each first-stage standard error is the square root of the matching
                        ' diagonal of (Z'Z)^-1 times MSE; when DFEstg1 is not positive, that
                        ' column of SbStg1 stays 0.
                        _model.SbStg1(row, J) = Sqrt(Abs(XZI(row, row) * _model.MSEstg1(J)))
                    Next
                Else
                    _model.MSEstg1(J) = -1.7E+308
                End If
            Next

        End Sub

    End Class
End Namespace
