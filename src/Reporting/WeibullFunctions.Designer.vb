Namespace Reporting
Module WeibullFunctions
    Public Function DistributionDensity(ByRef time As Double, ByRef distribution As Integer, ByRef parms As Double()) As Double
        Dim result As Double
        Dim inverseScale As Double
        Dim expTerm As Double
        If (((parms(2) <> 0) And (time > 0)) = True) Then
            Dim density As Double
            Dim hazard As Double = 0
            Select Case distribution
                Case 8
                    hazard = ((parms(1) / parms(2)) * Math.Pow(time / parms(2), parms(1) - 1))
                Case 4
                    hazard = 1 / parms(2)
                Case 5
                    hazard = (1 / parms(2)) * Math.Exp((time - parms(1)) / parms(2))
                Case 3
                    Dim z As Double
                    z = (time - parms(1)) / parms(2)
                    density = 1 / Math.Sqrt(6.28318530717958) / parms(2) * Math.Exp(-z * z / 2)
                    Dim survival As Double
                    survival = 1 - NormalDistribution.NormalCdf(z)
                    If (survival > 0) = True Then
                        hazard = density / survival
                    End If
                Case 1
                    Dim factor As Double
                    factor = 0.173258430976242
                    Dim z As Double
                    z = (MathHelper.CommonLog(time) - parms(1)) / parms(2)
                    density = (factor / parms(2)) * Math.Exp(-z * z / 2) / time
                    Dim survival As Double
                    survival = 1 - NormalDistribution.NormalCdf(z)
                    If (survival > 0) = True Then
                        hazard = density / survival
                    End If
                Case 2
                    Dim z As Double
                    z = (Math.Log(time) - parms(1)) / parms(2)
                    density = 1 / Math.Sqrt(6.28318530717958) / parms(2) * Math.Exp(-z * z / 2) / time
                    Dim survival As Double
                    survival = 1 - NormalDistribution.NormalCdf(z)
                    If (survival > 0) = True Then
                        hazard = density / survival
                    End If
                Case 6
                    inverseScale = 1 / parms(2)
                    expTerm = (-parms(1) / parms(2))
                    If (expTerm < 300) = True Then
                        expTerm = Math.Exp(expTerm)
                        Dim powTerm As Double
                        powTerm = Math.Pow(time, inverseScale)
                        hazard = (inverseScale * expTerm * powTerm / time) / (1 + expTerm * powTerm)
                    End If
                Case 7
                    Dim z As Double
                    z = (time - parms(1)) / parms(2)
                    If (z > -300) = True Then
                        hazard = 1 / parms(2) / (1 + Math.Exp(-z))
                    End If
            End Select
            result = hazard
        Else
            result = 0
        End If
        Return result
    End Function
    Public Function EvaluateKernel(ByRef kernelType As Integer, ByRef bandwidth As Double, ByRef position As Double, ByRef dataPoint As Double, ByRef upperLimit As Double) As Double
        Dim boundary As Integer = 0
        Dim result As Double = 0
        Dim coefA As Double
        Dim denominator As Double
        Dim coefB As Double
        Dim ratioPlusOne As Double
        Dim power As Double
        Dim ratioSquared As Double
        Dim ratioCubed As Double
        Dim ratio As Double
        Dim scaled As Double
        Dim scaledSquared As Double
        If position >= bandwidth Then
            If position <= upperLimit - bandwidth Then 'default interior kernel
                scaled = (position - dataPoint) / bandwidth
                scaledSquared = scaled * scaled
                If Not (scaledSquared > 1 Or scaledSquared < 0) Then
                    If kernelType = 0 Then
                        result = 0.5
                    ElseIf kernelType = 1 Then 'Epanechnikov kernal
                        result = 0.75 * (1 - scaledSquared)
                    ElseIf kernelType = 2 Then
                        result = 0.9375 * Math.Pow(1 - scaledSquared, 2)
                    End If
                End If
            ElseIf position < upperLimit Then 'default upper end kernel
                ratio = (upperLimit - position) / bandwidth
                scaled = (dataPoint - position) / bandwidth
                If (-1 <= scaled) And (scaled <= ratio) Then
                    boundary = 1
                End If
            End If
        Else 'default lower end kernel
            ratio = position / bandwidth
            scaled = (position - dataPoint) / bandwidth
            If (-1 <= scaled) And (scaled <= ratio) Then
                boundary = 1
            End If
        End If
        If boundary = 1 Then
            ratioPlusOne = 1 + ratio
            If kernelType = 0 Then
                result = 6 * (1 - ratio) / Math.Pow(ratioPlusOne, 3) * scaled
                result = result + 4 * (1 + ratio * ratio * ratio) / Math.Pow(ratioPlusOne, 4)
            ElseIf kernelType = 1 Then
                power = Math.Pow(ratioPlusOne, 4)
                ratioSquared = ratio * ratio
                denominator = 19 - 18 * ratio + 3 * ratioSquared
                coefA = 64 * (2 - 4 * ratio + 6 * ratioSquared - 3 * ratioSquared * ratio)
                coefA = coefA / (power * denominator)
                coefB = 240 * Math.Pow(1 - ratio, 2)
                coefB = coefB / (power * denominator)
                result = 0.75 * (1 - scaled * scaled) * (coefA + coefB * scaled)
            ElseIf kernelType = 2 Then
                power = Math.Pow(ratioPlusOne, 5)
                ratioSquared = ratio * ratio
                ratioCubed = ratioSquared * ratio
                Dim ratioFourth As Double
                ratioFourth = ratioCubed * ratio
                denominator = power * (81 - 168 * ratio + 126 * ratioSquared - 40 * ratioCubed + 5 * ratioFourth)
                coefA = 64 * (8 - 24 * ratio + 48 * ratioSquared - 45 * ratioCubed + 15 * ratioFourth)
                coefA = coefA / denominator
                coefB = 1120 * Math.Pow(1 - ratio, 3)
                coefB = coefB / denominator
                result = 0.9375 * Math.Pow(1 - scaled * scaled, 2)
                result = result * (coefA + coefB * scaled)
            End If
        End If
        EvaluateKernel = result
    End Function
    Public Function GroupLogLikelihood(ByRef row As Integer, ByRef data As PoissonModels.AnalysisData, ByRef rows As PoissonModels.WeibullRowType()) As Double
        Dim result As Double
        Dim term As Double
        Dim total As Double
        Dim other As Double
        Dim expTerm As Double
        Dim groupIndex As Integer = data.GroupIndex
        Dim index As Integer
        Dim constant As Double
        Dim logScale As Double
        Dim location As Double
        Dim rowCount As Integer = data.Groups(groupIndex).N
        Dim scale As Double
        Dim threshold As Double
        Dim timeValue As Double
        Dim startValue As Double
        Dim z As Double
        Dim startZ As Double
        With data.Groups(groupIndex)
            threshold = .wMLE.Threshold.Value
            location = .wMLE.B(row, 1)
            scale = .wMLE.B(row, 2)
            Select Case data.Distribution
                Case 4, 8
                    total = 0
                    If (scale > 0) = True Then
                        logScale = Math.Log(scale)
                        For index = 1 To rowCount
                            With rows(index)
                                If (.Count > 0) = True Then
                                    timeValue = .Time - threshold
                                    If (timeValue <= 0) = True Then
                                        If .Censor = 0 Then
                                            term = 0
                                        Else
                                            term = -1.0E+24
                                        End If
                                    Else
                                        timeValue = Math.Log(timeValue) 'logarithm of time
                                        z = (timeValue - location) / scale
                                        Select Case .Censor
                                            Case 0
                                                If (z < 300) = True Then
                                                    term = -Math.Exp(z)
                                                Else
                                                    term = -Math.Exp(300)
                                                End If
                                            Case 1
                                                If (z < 300) = True Then
                                                    expTerm = Math.Exp(z)
                                                Else
                                                    expTerm = Math.Exp(300)
                                                End If
                                                term = z - logScale - expTerm - timeValue
                                            Case 2
                                                If (z < 300) = True Then
                                                    expTerm = Math.Exp(z)
                                                Else
                                                    expTerm = Math.Exp(300)
                                                End If
                                                expTerm = Math.Exp(-expTerm)
                                                If (expTerm < 1) = True Then
                                                    term = Math.Log(Math.Abs(1 - expTerm))
                                                Else
                                                    term = -1.0E+24
                                                End If
                                            Case 3
                                                startValue = .Time0 - threshold
                                                If (startValue <= 0) = True Then
                                                    If (z < 300) = True Then
                                                        expTerm = Math.Exp(z)
                                                    Else
                                                        expTerm = Math.Exp(300)
                                                    End If
                                                    expTerm = Math.Exp(-expTerm)
                                                    If (expTerm < 1) = True Then
                                                        term = Math.Log(Math.Abs(1 - expTerm))
                                                    Else
                                                        term = -1.0E+24
                                                    End If
                                                Else
                                                    startValue = Math.Log(startValue)
                                                    startZ = (startValue - location) / scale
                                                    If (z < 300) = True Then
                                                        term = Math.Exp(-Math.Exp(z))
                                                    Else
                                                        term = 0
                                                    End If

                                                    If (startZ < 300) = True Then
                                                        other = Math.Exp(-Math.Exp(startZ))
                                                    Else
                                                        other = 0
                                                    End If

                                                    If (Math.Abs(term - other) > 0) = True Then
                                                        term = Math.Log(Math.Abs(term - other))
                                                    Else
                                                        If (z < 300) = True Then
                                                            expTerm = Math.Exp(z)
                                                        Else
                                                            expTerm = Math.Exp(300)
                                                        End If
                                                        term = z - logScale - expTerm - timeValue
                                                    End If
                                                End If
                                        End Select
                                    End If
                                    total = total + term * .Count
                                End If
                            End With
                        Next
                        If (total = 0) = True Then
                            total = -1.7E+308
                        End If
                        result = total
                    Else
                        total = -1.7E+308
                        result = -1.7E+308
                    End If
                Case 1
                    total = 0
                    If (scale > 0) = True Then
                        constant = -1.75297097845263
                        logScale = Math.Log(scale)
                        For index = 1 To rowCount
                            With rows(index)
                                If (.Count > 0) = True Then
                                    timeValue = .Time - threshold
                                    If (timeValue <= 0) = True Then
                                        If .Censor = 0 Then
                                            term = 0
                                        Else
                                            term = -1.0E+24
                                        End If
                                    Else
                                        timeValue = MathHelper.CommonLog(timeValue)
                                        z = (timeValue - location) / scale
                                        Select Case .Censor
                                            Case 0
                                                term = 1 - NormalDistribution.NormalCdf(z)
                                                If (term > 0) = True Then
                                                    term = Math.Log(term)
                                                Else
                                                    term = -1.0E+24
                                                End If
                                            Case 1
                                                term = constant - logScale - 0.5 * z * z - timeValue * 2.30258509299405
                                            Case 2
                                                term = NormalDistribution.NormalCdf(z)
                                                If (term > 0) = True Then
                                                    term = Math.Log(term)
                                                Else
                                                    term = -1.0E+24
                                                End If
                                            Case 3
                                                startValue = .Time0 - threshold
                                                If (startValue <= 0) = True Then
                                                    term = NormalDistribution.NormalCdf(z)
                                                    If (term > 0) = True Then
                                                        term = Math.Log(term)
                                                    Else
                                                        term = -1.0E+24
                                                    End If
                                                Else
                                                    startValue = MathHelper.CommonLog(startValue)
                                                    startZ = (startValue - location) / scale
                                                    term = NormalDistribution.NormalCdf(z)
                                                    other = NormalDistribution.NormalCdf(startZ)
                                                    If (Math.Abs(term - other) > 0) = True Then
                                                        term = Math.Log(Math.Abs(term - other))
                                                    Else
                                                        term = constant - logScale - 0.5 * z * z - timeValue * 2.30258509299405
                                                    End If
                                                End If
                                        End Select
                                    End If
                                    total = total + term * .Count
                                End If
                            End With
                        Next
                        If (total = 0) = True Then
                            total = -1.7E+308
                        End If
                        result = total
                    Else
                        total = -1.7E+308
                        result = -1.7E+308
                    End If
                Case 2
                    total = 0
                    If (scale > 0) = True Then
                        constant = -0.918938533204672
                        logScale = Math.Log(scale)
                        For index = 1 To rowCount
                            With rows(index)
                                If (.Count > 0) = True Then
                                    timeValue = .Time - threshold
                                    If (timeValue <= 0) = True Then
                                        If .Censor = 0 Then
                                            term = 0
                                        Else
                                            term = -1.0E+24
                                        End If
                                    Else
                                        timeValue = Math.Log(timeValue)
                                        z = (timeValue - location) / scale
                                        Select Case .Censor
                                            Case 0
                                                term = 1 - NormalDistribution.NormalCdf(z)
                                                If (term > 0) = True Then
                                                    term = Math.Log(term)
                                                Else
                                                    term = -1.0E+24
                                                End If
                                            Case 1
                                                term = constant - logScale - 0.5 * z * z - timeValue
                                            Case 2
                                                term = NormalDistribution.NormalCdf(z)
                                                If (term > 0) = True Then
                                                    term = Math.Log(term)
                                                Else
                                                    term = -1.0E+24
                                                End If
                                            Case 3
                                                startValue = .Time0 - threshold
                                                If (startValue <= 0) = True Then
                                                    term = NormalDistribution.NormalCdf(z)
                                                    If (term > 0) = True Then
                                                        term = Math.Log(term)
                                                    Else
                                                        term = -1.0E+24
                                                    End If
                                                Else
                                                    startValue = Math.Log(startValue)
                                                    startZ = (startValue - location) / scale
                                                    term = NormalDistribution.NormalCdf(z)
                                                    other = NormalDistribution.NormalCdf(startZ)
                                                    If (Math.Abs(term - other) > 0) = True Then
                                                        term = Math.Log(Math.Abs(term - other))
                                                    Else
                                                        term = -1.0E+24
                                                    End If
                                                End If
                                        End Select
                                    End If
                                    total = total + term * .Count
                                End If
                            End With
                        Next
                        If (total = 0) = True Then
                            total = -1.7E+308
                        End If
                        result = total
                    Else
                        total = -1.7E+308
                        result = -1.7E+308
                    End If
                Case 3
                    total = 0
                    If (scale > 0) = True Then
                        constant = -0.918938533204672
                        logScale = Math.Log(scale)
                        For index = 1 To rowCount
                            With rows(index)
                                If (.Count > 0) = True Then
                                    timeValue = .Time - threshold
                                    If (timeValue <= 0) = True Then
                                        If .Censor = 0 Then
                                            term = 0
                                        Else
                                            term = -1.0E+24
                                        End If
                                    Else
                                        z = (timeValue - location) / scale
                                        Select Case .Censor
                                            Case 0
                                                term = 1 - NormalDistribution.NormalCdf(z)
                                                If (term > 0) = True Then
                                                    term = Math.Log(term)
                                                Else
                                                    term = -1.0E+24
                                                End If
                                            Case 1
                                                term = constant - logScale - 0.5 * z * z
                                            Case 2
                                                term = NormalDistribution.NormalCdf(z)
                                                If (term > 0) = True Then
                                                    term = Math.Log(term)
                                                Else
                                                    term = -1.0E+24
                                                End If
                                            Case 3
                                                startValue = .Time0 - threshold
                                                If (startValue <= 0) = True Then
                                                    term = NormalDistribution.NormalCdf(z)
                                                    If (term > 0) = True Then
                                                        term = Math.Log(term)
                                                    Else
                                                        term = -1.0E+24
                                                    End If
                                                Else
                                                    startValue = .Time0 - threshold
                                                    startZ = (startValue - location) / scale
                                                    term = NormalDistribution.NormalCdf(z)
                                                    other = NormalDistribution.NormalCdf(startZ)
                                                    If (Math.Abs(term - other) > 0) = True Then
                                                        term = Math.Log(Math.Abs(term - other))
                                                    Else
                                                        term = -1.0E+24
                                                    End If
                                                End If
                                        End Select
                                    End If
                                    total = total + term * .Count
                                End If
                            End With
                        Next
                        If (total = 0) = True Then
                            total = -1.7E+308
                        End If
                        result = total
                    Else
                        total = -1.7E+308
                        result = -1.7E+308
                    End If
                Case 5
                    total = 0
                    If (scale > 0) = True Then
                        logScale = Math.Log(scale)
                        For index = 1 To rowCount
                            With rows(index)
                                If (.Count > 0) = True Then
                                    timeValue = .Time - threshold
                                    If (timeValue <= 0) = True Then
                                        If .Censor = 0 Then
                                            term = 0
                                        Else
                                            term = -1.0E+24
                                        End If
                                    Else
                                        z = (timeValue - location) / scale
                                        Select Case .Censor
                                            Case 0
                                                If (z < 300) = True Then
                                                    term = -Math.Exp(z)
                                                Else
                                                    term = -Math.Exp(300)
                                                End If
                                            Case 1
                                                If (z < 300) = True Then
                                                    expTerm = Math.Exp(z)
                                                Else
                                                    expTerm = Math.Exp(300)
                                                End If
                                                term = z - logScale - expTerm
                                            Case 2
                                                If (z < 300) = True Then
                                                    expTerm = Math.Exp(z)
                                                Else
                                                    expTerm = Math.Exp(300)
                                                End If
                                                expTerm = Math.Exp(-expTerm)
                                                If (expTerm < 1) = True Then
                                                    term = Math.Log(Math.Abs(1 - expTerm))
                                                Else
                                                    term = -1.0E+24
                                                End If
                                            Case 3
                                                startValue = .Time0 - threshold
                                                If (startValue <= 0) = True Then
                                                    If (z < 300) = True Then
                                                        expTerm = Math.Exp(z)
                                                    Else
                                                        expTerm = Math.Exp(300)
                                                    End If
                                                    expTerm = Math.Exp(-expTerm)
                                                    If (expTerm < 1) = True Then
                                                        term = Math.Log(Math.Abs(1 - expTerm))
                                                    Else
                                                        term = -1.0E+24
                                                    End If
                                                Else
                                                    startZ = (startValue - location) / scale
                                                    If (z < 300) = True Then
                                                        term = Math.Exp(-Math.Exp(z))
                                                    Else
                                                        term = 0
                                                    End If

                                                    If (startZ < 300) = True Then
                                                        other = Math.Exp(-Math.Exp(startZ))
                                                    Else
                                                        other = 0
                                                    End If

                                                    If (Math.Abs(term - other) > 0) = True Then
                                                        term = Math.Log(Math.Abs(term - other))
                                                    Else
                                                        If (z < 300) = True Then
                                                            expTerm = Math.Exp(z)
                                                        Else
                                                            expTerm = Math.Exp(300)
                                                        End If
                                                        term = z - logScale - expTerm
                                                    End If
                                                End If
                                        End Select
                                    End If
                                    total = total + term * .Count
                                End If
                            End With
                        Next
                        If (total = 0) = True Then
                            total = -1.7E+308
                        End If
                        result = total
                    Else
                        total = -1.7E+308
                        result = -1.7E+308
                    End If
                Case 6
                    total = 0
                    If (scale > 0) = True Then
                        logScale = Math.Log(scale)
                        For index = 1 To rowCount
                            With rows(index)
                                If (.Count > 0) = True Then
                                    timeValue = .Time - threshold
                                    If (timeValue <= 0) = True Then
                                        If .Censor = 0 Then
                                            term = 0
                                        Else
                                            term = -1.0E+24
                                        End If
                                    Else
                                        timeValue = Math.Log(timeValue)
                                        z = (timeValue - location) / scale
                                        Select Case .Censor
                                            Case 0
                                                If (z < 300) = True Then
                                                    term = -Math.Log(1 + Math.Exp(z))
                                                Else
                                                    term = -z
                                                End If
                                            Case 1
                                                If (z < 300) = True Then
                                                    term = -timeValue - logScale + z - 2 * Math.Log(1 + Math.Exp(z))
                                                Else
                                                    term = -logScale + z - 2 * z
                                                End If
                                            Case 2
                                                term = NormalDistribution.LogisticCdf(z)
                                                If (term > 0) = True Then
                                                    term = Math.Log(term)
                                                Else
                                                    term = -1.0E+24
                                                End If
                                            Case 3
                                                startValue = .Time0 - threshold
                                                If (startValue <= 0) = True Then
                                                    term = NormalDistribution.LogisticCdf(z)
                                                    If (term > 0) = True Then
                                                        term = Math.Log(term)
                                                    Else
                                                        term = -1.0E+24
                                                    End If
                                                Else
                                                    startValue = Math.Log(startValue)
                                                    startZ = (startValue - location) / scale
                                                    term = NormalDistribution.LogisticCdf(z)
                                                    other = NormalDistribution.LogisticCdf(startZ)
                                                    If (Math.Abs(term - other) > 0) = True Then
                                                        term = Math.Log(Math.Abs(term - other))
                                                    Else
                                                        term = -1.0E+24
                                                    End If
                                                End If
                                        End Select
                                    End If
                                    total = total + term * .Count
                                End If
                            End With
                        Next
                        If (total = 0) = True Then
                            total = -1.7E+308
                        End If
                        result = total
                    Else
                        total = -1.7E+308
                        result = -1.7E+308
                    End If
                Case 7
                    total = 0
                    If (scale > 0) = True Then
                        logScale = Math.Log(scale)
                        For index = 1 To rowCount
                            With rows(index)
                                If (.Count > 0) = True Then
                                    timeValue = .Time - threshold
                                    If (timeValue <= 0) = True Then
                                        timeValue = -1.7E+308
                                    End If
                                    If (timeValue = -1.7E+308) = True Then
                                        If .Censor = 0 Then
                                            term = 0
                                        Else
                                            term = -1.0E+24
                                        End If
                                    Else
                                        z = (timeValue - location) / scale
                                        Select Case .Censor
                                            Case 0
                                                If (z < 300) = True Then
                                                    term = Math.Log(1 / (1 + Math.Exp(z)))
                                                Else
                                                    term = -z
                                                End If
                                            Case 1
                                                If (z < 300) = True Then
                                                    term = -logScale + z - 2 * Math.Log(1 + Math.Exp(z))
                                                Else
                                                    term = -logScale + z - 2 * z
                                                End If
                                            Case 2
                                                term = NormalDistribution.LogisticCdf(z)
                                                If (term > 0) = True Then
                                                    term = Math.Log(term)
                                                Else
                                                    term = -1.0E+24
                                                End If
                                            Case 3
                                                startValue = .Time0 - threshold
                                                If (startValue <= 0) = True Then
                                                    term = NormalDistribution.LogisticCdf(z)
                                                    If (term > 0) = True Then
                                                        term = Math.Log(term)
                                                    Else
                                                        term = -1.0E+24
                                                    End If
                                                Else
                                                    startZ = (startValue - location) / scale
                                                    term = NormalDistribution.LogisticCdf(z)
                                                    other = NormalDistribution.LogisticCdf(startZ)
                                                    If (Math.Abs(term - other) > 0) = True Then
                                                        term = Math.Log(Math.Abs(term - other))
                                                    Else
                                                        term = -1.0E+24
                                                    End If
                                                End If
                                        End Select
                                    End If
                                    total = total + term * .Count
                                End If
                            End With
                        Next
                        If (total = 0) = True Then
                            total = -1.7E+308
                        End If
                        result = total
                    Else
                        total = -1.7E+308
                        result = -1.7E+308
                    End If
            End Select
            If (total > .wMLE.MxLike.Likelihood) = True Then
                .wMLE.MxLike.Likelihood = total
                For index = 1 To .wMLE.M
                    .wMLE.MxLike.B(index) = .wMLE.B(row, index)
                Next
            End If
        End With
        GroupLogLikelihood = result
    End Function
    Public Sub FitWeibullModel(ByRef data As PoissonModels.AnalysisData, ByRef rows As PoissonModels.WeibullRowType(), ByRef panel As FENBEFEN.PanelFrm)
        Dim bestIndex As Integer = 0
        Dim inverseStatus As Double = 0
        Dim change As Double
        Dim maxChange As Double
        Dim candidate As Double
        Dim plusValues As Double()
        Dim upperValue As Double
        Dim lowerValue As Double
        Dim pairValue As Double
        Dim mixFactor As Double
        Dim groupIndex As Integer = data.GroupIndex 'groupindex
        Dim deltas As Double()
        Dim parm As Integer
        Dim iteration As Integer
        Dim converged As Integer
        Dim parm2 As Integer
        Dim index As Integer
        Dim pick1 As Integer
        Dim pick2 As Integer
        Dim trialValue As Double
        Dim stepSize As Double
        Dim parmCount As Integer 'parameter counter
        Dim freeCount As Integer
        Dim bestFitness As Double
        Dim crossover As Double
        Dim eps As Double
        Dim location As Double
        Dim shapeSE As Double
        Dim lastLikelihood As Double
        Dim rowCount As Integer = data.Groups(groupIndex).N
        Dim replacements As Integer
        Dim countSum As Double
        Dim popSize As Integer
        Dim spread As Double
        Dim restarts As Integer 'newton-raphson restart counter
        Dim shape As Double
        Dim sigma As Double
        Dim scaleSE As Double
        Dim shapeCount As Double
        Dim sumSquares As Double
        Dim startShape As Double
        Dim threshold As Double
        Dim message As String
        Dim mean As Double
        Dim midpoint As Double
        Dim zValue As Double
        Dim halfWidth As Double
        Dim population As Double(,)
        Dim steps As Double()
        Dim fitness As Double()
        Dim gradient As Double()
        With data.Groups(groupIndex)
            .wMLE.M = 2 'number of parameters
            parmCount = .wMLE.M
            If data.Distribution = 4 Then 'fixed shape parameter
                freeCount = 1
            Else
                freeCount = parmCount
            End If

            ReDim .wMLE.B(3, parmCount)
            .wMLE.MxLike.Likelihood = -1.7E+308
            ReDim data.Groups(groupIndex).wMLE.MxLike.B(0 To parmCount)
            threshold = (.wMLE.Threshold.Value) 'threshold value
            'compute starting values
            countSum = 0 'sum counts
            mean = 0 'sum values
            For index = 1 To rowCount
                With rows(index)
                    If ((.Count > 0) And ((.Time - threshold) > 0)) = True Then

                        Select Case .Censor
                            Case 0, 1, 2
                                countSum = countSum + .Count
                                Select Case data.TransformMode
                                    Case 1
                                        mean = mean + Math.Log(.Time - threshold) * .Count
                                    Case 2
                                        mean = mean + MathHelper.CommonLog(.Time - threshold) * .Count
                                    Case Else
                                        mean = mean + (.Time - threshold) * .Count
                                End Select

                            Case 3
                                If (.Time0 > 0) = True Then
                                    midpoint = (.Time + .Time0) / 2 - threshold
                                    Select Case data.TransformMode
                                        Case 1
                                            mean = mean + Math.Log(midpoint) * .Count
                                        Case 2
                                            mean = mean + MathHelper.CommonLog(midpoint) * .Count
                                        Case Else
                                            mean = mean + midpoint * .Count
                                    End Select

                                    countSum = countSum + .Count
                                End If

                        End Select
                    End If
                End With
            Next

            If (countSum > 0) = True Then
                mean = mean / countSum
            Else
                mean = 0
            End If
            location = mean

            If data.Distribution <> 4 Then
                'use moment to estimate initial shape if user does not know it
                If data.InitialShape = 0 Then
                    sumSquares = 0 'sum count * (value - mean)**2
                    shapeCount = 0 'sum counts
                    For index = 1 To rowCount
                        With rows(index)
                            If (.Count > 0.0 AndAlso threshold < .Time) = True Then
                                shapeCount = shapeCount + .Count
                                Select Case data.TransformMode
                                    Case 1
                                        sumSquares = sumSquares + .Count * Math.Pow(Math.Log(.Time - threshold) - location, 2)
                                    Case 2
                                        sumSquares = sumSquares + .Count * Math.Pow(MathHelper.CommonLog(.Time - threshold) - location, 2)
                                    Case Else
                                        sumSquares = sumSquares + .Count * Math.Pow(.Time - threshold - location, 2)
                                End Select

                            End If
                        End With
                    Next

                    If (shapeCount > 0) = True Then
                        shape = Math.Sqrt(Math.Abs(sumSquares / shapeCount))
                    Else
                        shape = 1
                    End If
                Else
                    shape = data.InitialShape
                End If
            Else 'shape fixed at 1 for exponential
                shape = 1
            End If


            .wMLE.B(1, 1) = location 'initial scale estimate
            .wMLE.B(1, 2) = shape 'initial shape estimate
            popSize = data.PopulationSize
            spread = data.StartSpread
            ReDim population(0 To popSize, 0 To parmCount)
            ReDim fitness(0 To popSize)
            bestFitness = -1.7E+308
            mixFactor = data.MixFactor
            crossover = data.CrossoverProbability
            'generate the candidate points
            ProgressReporter.DoEvents()

            For index = 1 To popSize
                For parm = 1 To parmCount
                    If parm <= freeCount Then
                        population(index, parm) = .wMLE.B(1, parm) + (2 * RandomSource.NextRandom() - 1) * spread
                        If parm = 2 Then
                            population(index, parm) = Math.Abs(population(index, parm))
                            'force shape to be positive
                        End If
                        .wMLE.B(2, parm) = population(index, parm)
                    Else
                        population(index, parm) = .wMLE.B(1, parm)
                        .wMLE.B(2, parm) = .wMLE.B(1, parm)
                    End If
                Next
                fitness(index) = GroupLogLikelihood(2, data, rows) 'find log-likelihood for each start point
                If fitness(index) > bestFitness Then
                    bestFitness = fitness(index) 'save largest ll value
                    bestIndex = index 'index of largest value
                End If
            Next
            If (bestIndex = 0) = True Then
                bestIndex = 1
            End If

            For iteration = 1 To data.MaxSearchIterations
                .wMLE.DeIters = iteration
                If ((iteration Mod 5) = 0) = True Then
                    With panel
                        NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1019945) & iteration)
                    End With
                    ProgressReporter.DoEvents()
                End If
                'generate test points
                replacements = 0
                For index = 1 To popSize
                    pick1 = CInt(CSng(RandomSource.NextRandom() * popSize)) + 1 'randomly selected index1
                    If pick1 > popSize Then
                        pick1 = popSize
                    End If
                    pick2 = CInt(CSng(RandomSource.NextRandom() * popSize)) + 1 'randomly selected index2
                    If pick2 > popSize Then
                        pick2 = popSize
                    End If
                    For parm = 1 To freeCount
                        'generate new point
                        candidate = population(index, parm) * (1 - mixFactor) + population(bestIndex, parm) * mixFactor
                        'if randnu is greater than pr, use 2 new point mutation
                        If RandomSource.NextRandom() > crossover Then
                            candidate = candidate + mixFactor * (population(pick1, parm) - population(pick2, parm))
                        End If
                        .wMLE.B(2, parm) = candidate
                        If parm = 2 Then
                            .wMLE.B(2, parm) = Math.Abs(.wMLE.B(2, parm))
                            'force shape to be positive
                        End If
                    Next
                    trialValue = GroupLogLikelihood(2, data, rows)
                    If trialValue > fitness(index) Then
                        replacements = replacements + 1
                        For parm = 1 To freeCount
                            population(index, parm) = .wMLE.B(2, parm)
                        Next
                        fitness(index) = trialValue 'save likelihood
                        If trialValue > bestFitness Then
                            bestFitness = trialValue 'save largest ll value
                            bestIndex = index 'index of largest value
                        End If
                    End If
                Next
                If (replacements = 0) = True Then
                    Exit For
                End If
            Next
            'save final point
            For parm = 1 To freeCount
                .wMLE.B(1, parm) = population(bestIndex, parm)
            Next

            startShape = shape
            'Loop until convergence criteria are achieved.
            restarts = 0
            lastLikelihood = -1.7E+308
            stepSize = data.InitialStepSize
            Do
                restarts = restarts + 1
                .wMLE.NwRestarts = restarts
                If (restarts > 1) = True Then
                    If (restarts > data.MaxRestarts) OrElse Not (.wMLE.MxLike.Likelihood > -1.7E+308) Then
                        GoTo ReportFailure
                    End If
                    stepSize = stepSize * data.StepReduction 'reduce delta-step size each restart
                    If (stepSize < 0.001) = True Then
                        stepSize = data.InitialStepSize
                        'randomly perturb the best point found
                        For parm = 1 To freeCount
                            .wMLE.B(1, parm) = (.wMLE.MxLike.B(parm) * RandomSource.NextRandom())
                        Next
                    Else
                        If (lastLikelihood = .wMLE.MxLike.Likelihood) = True Then
                            stepSize = stepSize * data.StepReduction
                        End If
                        'continue restarting on the same point
                        For parm = 1 To freeCount
                            .wMLE.B(1, parm) = (.wMLE.MxLike.B(parm))
                        Next
                    End If
                    lastLikelihood = .wMLE.MxLike.Likelihood
                End If
                'start newton-raphson calculations
                steps = New Double(parmCount) {}
                gradient = New Double(parmCount) {}
                converged = 0
                For parm = 1 To freeCount
                    .wMLE.B(0, parm) = .wMLE.B(1, parm) 'save starting values
                    .wMLE.B(3, parm) = .wMLE.B(1, parm)
                Next
                For iteration = 1 To data.MaxNewtonIterations
                    If ((iteration Mod 5) = 0) = True Then
                        With panel
                            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1019978) & iteration)
                        End With
                        ProgressReporter.DoEvents()
                    End If
                    .wMLE.iter = iteration
                    .wMLE.NwIters = iteration
                    ReDim .wMLE.Vc(0 To parmCount, 0 To parmCount)
                    ReDim gradient(0 To parmCount)
                    'calculate value of ll function and 1st + 2nd partial derivs.
                    trialValue = GroupLogLikelihood(1, data, rows)
                    .wMLE.LogLikelihood = trialValue
                    For parm = 1 To parmCount
                        .wMLE.B(2, parm) = .wMLE.B(1, parm)
                    Next
                    eps = data.DerivativeEpsilon 'small positive number
                    ReDim plusValues(0 To parmCount)
                    ReDim deltas(0 To parmCount)
                    For parm = 1 To freeCount 'safe step size
                        deltas(parm) = (eps * (Math.Abs(.wMLE.B(1, parm)) + eps)) 'delta i
                        .wMLE.B(2, parm) = (.wMLE.B(1, parm) + deltas(parm)) 'add delta i to parm
                        deltas(parm) = (.wMLE.B(2, parm) - .wMLE.B(1, parm)) 'determine actual delta step size
                        plusValues(parm) = GroupLogLikelihood(2, data, rows) 'value function w/changed point
                        .wMLE.B(2, parm) = (.wMLE.B(1, parm) + (deltas(parm) / 2))
                        upperValue = GroupLogLikelihood(2, data, rows) 'value function w/changed point
                        .wMLE.B(2, parm) = (.wMLE.B(1, parm) - (deltas(parm) / 2))
                        lowerValue = GroupLogLikelihood(2, data, rows) 'value function w/changed point
                        If ((deltas(parm) <> 0) And (upperValue <> -1.7E+308) And (lowerValue <> -1.7E+308)) = True Then
                            gradient(parm) = ((upperValue - lowerValue) / deltas(parm))
                        End If
                        .wMLE.B(2, parm) = (.wMLE.B(1, parm)) 'back to original
                    Next

                    'find information matrix for new theta_ks
                    'find elements of hessian
                    For parm = 1 To freeCount
                        For parm2 = 1 To parm
                            .wMLE.B(2, parm) = (.wMLE.B(2, parm) + deltas(parm)) 'add deltas to parms
                            .wMLE.B(2, parm2) = (.wMLE.B(2, parm2) + deltas(parm2))
                            pairValue = GroupLogLikelihood(2, data, rows)
                            If (pairValue <> -1.7E+308) = True Then
                                .wMLE.Vc(parm, parm2) = (-(((((pairValue - plusValues(parm)) - plusValues(parm2)) + trialValue) / deltas(parm)) / deltas(parm2)))
                                .wMLE.Vc(parm2, parm) = (.wMLE.Vc(parm, parm2))
                            End If
                            .wMLE.B(2, parm2) = (.wMLE.B(1, parm2)) 'back to original values
                            .wMLE.B(2, parm) = (.wMLE.B(1, parm))
                        Next
                    Next
                    'invert information matrix --> information matrix is inverse of estimate of var
                    MatrixPrinter.InvertMatrixInPlace(.wMLE.Vc, freeCount, inverseStatus, ReportSettings.Epsilon)
                    If (converged = 1) = True Then
                        For parm = 1 To freeCount
                            .wMLE.B(1, parm) = .wMLE.B(0, parm)
                        Next
                        .wMLE.LogLikelihood = GroupLogLikelihood(1, data, rows)
                        Exit For
                    End If
                    If (inverseStatus <= 0) = True Then
                        Continue Do
                    End If
                    'find new values of theta_ks(taylor series)
                    MatrixInversion.MultiplyByMode(0, freeCount, freeCount, .wMLE.Vc, gradient, steps)
                    'find new guess at point of maximum likelihood
                    maxChange = 0
                    For parm = 1 To freeCount
                        candidate = (.wMLE.B(1, parm) + stepSize * steps(parm))
                        change = Math.Abs((candidate - .wMLE.B(1, parm)))
                        If (change > maxChange) = True Then
                            maxChange = change
                        End If
                        .wMLE.B(1, parm) = (candidate)
                    Next
                    'perform the convergence criteria to see if we go back and perform more nr iterations
                    If (maxChange < data.ConvergenceTolerance) = True Then
                        converged = 1
                    End If
                    If ((iteration = data.MaxNewtonIterations) And (restarts >= data.MaxRestarts)) = True Then
                        converged = 1
                        iteration = iteration - 1 'last point is at a maximum num of iterations
                    End If
                    For parm = 1 To freeCount
                        .wMLE.B(0, parm) = (.wMLE.B(1, parm)) 'set b(i,0)(x1 for next iteration) equal to current estimate
                    Next
                Next
                Exit Do
            Loop
            'end newton-raphson calculations
            ProgressReporter.DoEvents()
            'save information matrix
            ReDim .wMLE.Vc1(0 To parmCount, 0 To parmCount)
            For parm = 1 To freeCount
                For parm2 = 1 To freeCount
                    .wMLE.Vc1(parm, parm2) = .wMLE.Vc(parm, parm2)
                Next
            Next
            data.Groups(groupIndex).LogLikelihood = .wMLE.LogLikelihood
            zValue = (Math.Abs(NormalDistribution.ComputeNormalQuantile(data.Alpha / 2)))
            Select Case data.Distribution
                Case 4, 8
                    location = .wMLE.B(1, 1) 'lna
                    sigma = .wMLE.B(1, 2) 'b
                    If (location < 300) = True Then
                        .wMLE.Scale.Value = (Math.Exp(location))
                    Else
                        .wMLE.Scale.Value = (0)
                    End If

                    If (sigma <> 0) = True Then
                        .wMLE.Shape.Value = (1.0# / sigma)
                    Else
                        .wMLE.Shape.Value = 0
                    End If

                    'compute original scale variance
                    .wMLE.Vc1(2, 2) = (.wMLE.Vc(1, 1) * Math.Pow(.wMLE.Scale.Value, 2))
                    'compute original shape variance
                    .wMLE.Vc1(1, 1) = (.wMLE.Vc(2, 2) / Math.Pow(sigma, 4))
                    'compute original covariance
                    .wMLE.Vc1(1, 2) = (-.wMLE.Vc1(1, 2) * .wMLE.Scale.Value / Math.Pow(sigma, 2))
                    .wMLE.Vc1(2, 1) = .wMLE.Vc1(1, 2)
                    'compute standard error of shape
                    shapeSE = Math.Sqrt(Math.Abs(.wMLE.Vc1(1, 1))) 'shape standard error
                    'compute standard error of scale
                    scaleSE = Math.Sqrt(Math.Abs(.wMLE.Vc1(2, 2))) 'scale standard error
                    .wMLE.Shape.SE = shapeSE
                    .wMLE.Scale.SE = scaleSE
                    If (.wMLE.Scale.Value <> 0) = True Then
                        halfWidth = zValue * scaleSE / .wMLE.Scale.Value
                        If (halfWidth < 300) = True Then
                            .wMLE.Scale.Lower = .wMLE.Scale.Value / Math.Exp(halfWidth)
                            .wMLE.Scale.Upper = .wMLE.Scale.Value * Math.Exp(halfWidth)
                        End If
                    End If
                    If (.wMLE.Shape.Value <> 0) = True Then
                        halfWidth = zValue * shapeSE / .wMLE.Shape.Value
                        If (halfWidth < 300) = True Then
                            .wMLE.Shape.Lower = .wMLE.Shape.Value / Math.Exp(halfWidth)
                            .wMLE.Shape.Upper = .wMLE.Shape.Value * Math.Exp(halfWidth)
                        End If
                    End If
                    Exit Sub
                Case Else
                    location = .wMLE.B(1, 1)
                    sigma = .wMLE.B(1, 2)
                    shapeSE = Math.Sqrt(Math.Abs(.wMLE.Vc(1, 1)))
                    scaleSE = Math.Sqrt(Math.Abs(.wMLE.Vc(2, 2)))
                    .wMLE.Shape.Value = location
                    .wMLE.Scale.Value = sigma
                    .wMLE.Shape.SE = shapeSE
                    .wMLE.Scale.SE = scaleSE
                    .wMLE.Shape.Lower = location - zValue * shapeSE
                    .wMLE.Shape.Upper = location + zValue * shapeSE
                    If (sigma <> 0) = True Then
                        halfWidth = zValue * scaleSE / sigma
                        If (halfWidth < 300) = True Then
                            .wMLE.Scale.Lower = sigma / Math.Exp(halfWidth)
                            .wMLE.Scale.Upper = sigma * Math.Exp(halfWidth)
                        End If
                    End If
                    Exit Sub
            End Select
        End With
ReportFailure:
        data.Groups(groupIndex).wMLE.LogLikelihood = GroupLogLikelihood(1, data, rows)
        message = (StringTable.GetString(1020015) & CSng(startShape))
        message = message & (StringTable.GetString(1020155))
        Dim answer As MsgBoxResult = MsgBox(message)
        message = ("")
    End Sub
    Public Sub SetTransformMode(ByRef data As PoissonModels.AnalysisData)
        'select the transform applied to time values for each distribution
        Select Case data.Distribution
            Case 8
                data.TransformMode = 1
            Case 1
                data.TransformMode = 2
            Case 2
                data.TransformMode = 1
            Case 3
                data.TransformMode = 0
            Case 4
                data.TransformMode = 1
            Case 5
                data.TransformMode = 0
            Case 6
                data.TransformMode = 1
            Case 7
                data.TransformMode = 0
        End Select
    End Sub
End Module
End Namespace
