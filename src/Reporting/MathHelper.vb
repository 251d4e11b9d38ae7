Imports System.Globalization

Namespace Reporting
''' <summary>
''' Small numeric helpers the program calls under many names: reading numbers from entry text,
''' smaller and larger of two values, running minimum and maximum, swaps, the missing-value test
''' (-1.7E+308 marks a missing value), logs, angles and the log gamma function.
''' </summary>
Module MathHelper

    Private Const Missing As Double = -1.7E+308

#Region "Numbers from entry text"

    ''' <summary>
    ''' The number an entry holds, read in the current culture or else the invariant one; text that
    ''' is not a number gives the value of its leading digits as Val reads them (0 for none).
    ''' </summary>
    Function ReadDouble(ByVal text As String) As Double
        Dim value As Double
        TryReadDouble(text, value)
        Return value
    End Function

    Private Function TryReadDouble(ByVal text As String, ByRef value As Double) As Boolean
        text = Trim(text)
        If Double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, value) Then Return True
        If Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, value) Then Return True
        value = Val(text)
        Return False
    End Function

    ''' <summary>Reads an entry into value; status is 0 when the text is a number and 1 when it is not.</summary>
    Sub ParseNumber(ByVal text As String, ByRef value As Double, ByRef status As Integer)
        status = If(TryReadDouble(text, value), 0, 1)
    End Sub

    Function ParseNumber(ByVal text As String) As Double
        Return ReadDouble(text)
    End Function

    ''' <summary>The entry's number, or fallback when the entry is not a number.</summary>
    Function CheckDbl(ByVal text As String, ByVal fallback As Double) As Double
        Dim value As Double
        If TryReadDouble(text, value) Then Return value
        Return fallback
    End Function

    Function ToDouble(ByVal text As String) As Double
        Return ReadDouble(text)
    End Function

    Function ParseValue(ByVal text As String) As Double
        Return ReadDouble(text)
    End Function

    Function ParseValue(ByVal text As String, ByVal fallback As Double) As Double
        Return CheckDbl(text, fallback)
    End Function

    Sub ParseValue(ByVal text As String, ByRef value As Double, ByRef status As Integer)
        ParseNumber(text, value, status)
    End Sub

    Function ToNumber(ByVal text As String) As Double
        Return ReadDouble(text)
    End Function

    Function ParseDouble(ByVal text As String) As Double
        Return ReadDouble(text)
    End Function

    Sub ParseDouble(ByVal text As String, ByRef value As Double, ByRef status As Integer)
        ParseNumber(text, value, status)
    End Sub

    Function GetDouble(ByVal text As String, ByVal fallback As Double) As Double
        Return CheckDbl(text, fallback)
    End Function

    Sub GetDouble(ByVal text As String, ByRef value As Double, ByRef status As Integer)
        ParseNumber(text, value, status)
    End Sub

    Sub ReadAlpha(ByVal text As String, ByRef value As Double, ByRef status As Integer)
        ParseNumber(text, value, status)
    End Sub

    Sub ParseAlpha(ByVal text As String, ByRef value As Double, ByRef status As Integer)
        ParseNumber(text, value, status)
    End Sub

    Sub ParseConfidence(ByVal text As String, ByRef value As Double, ByRef status As Integer)
        ParseNumber(text, value, status)
    End Sub

    Sub ParsePercent(ByVal text As String, ByRef value As Double, ByRef status As Integer)
        ParseNumber(text, value, status)
    End Sub

    Function fCEditVal(ByVal text As String) As Double
        Return ReadDouble(text)
    End Function

    Function VariableFromTextbox(ByVal text As String) As Double
        Return ReadDouble(text)
    End Function

    Function ReadNumber(ByVal text As String) As Double
        Return ReadDouble(text)
    End Function

    Sub ReadNumber(ByVal text As String, ByRef value As Double, ByRef status As Integer)
        ParseNumber(text, value, status)
    End Sub

    Function ToDoubleValue(ByVal text As String) As Double
        Return ReadDouble(text)
    End Function

    Function StringToDouble(ByVal text As String) As Double
        Return ReadDouble(text)
    End Function

    Function AscToNum(ByVal text As String) As Double
        Return ReadDouble(text)
    End Function

    Function GetNumber(ByVal text As String) As Double
        Return ReadDouble(text)
    End Function

    Function SafeVal(ByVal text As String) As Double
        Return ReadDouble(text)
    End Function

    Function ReadWidth(ByVal text As String) As Double
        Return ReadDouble(text)
    End Function

    Function ReadConstant(ByVal text As String) As Double
        Return ReadDouble(text)
    End Function

    Function XVal(ByVal text As String) As Double
        Return ReadDouble(text)
    End Function

    Function ReadValue(ByVal text As String) As Double
        Return ReadDouble(text)
    End Function

    Function ImportCheckValue(ByVal text As String) As Double
        Return ReadDouble(text)
    End Function

    Function CDblq(ByVal text As String) As Double
        Return ReadDouble(text)
    End Function

    ''' <summary>A field read from a file without its null padding and surrounding blanks.</summary>
    Function CleanText(ByVal text As String) As String
        Return Trim(Replace(text, vbNullChar, ""))
    End Function

#End Region

#Region "Smaller, larger, running range and swaps"

    ''' <summary>The smaller of two values.</summary>
    Function Min(ByVal first As Double, ByVal second As Double) As Double
        Return If(first < second, first, second)
    End Function

    ''' <summary>The larger of two values.</summary>
    Function Max(ByVal first As Double, ByVal second As Double) As Double
        Return If(first > second, first, second)
    End Function

    ''' <summary>The largest of three values.</summary>
    Function Max(ByVal first As Double, ByVal second As Double, ByVal third As Double) As Double
        Return Max(Max(first, second), third)
    End Function

    Function MinValue(ByVal first As Double, ByVal second As Double) As Double
        Return Min(first, second)
    End Function

    Function MinOf(ByVal first As Double, ByVal second As Double) As Double
        Return Min(first, second)
    End Function

    Function MinDouble(ByVal first As Double, ByVal second As Double) As Double
        Return Min(first, second)
    End Function

    Function Minimum(ByVal first As Double, ByVal second As Double) As Double
        Return Min(first, second)
    End Function

    Function GetMinimum(ByVal first As Double, ByVal second As Double) As Double
        Return Min(first, second)
    End Function

    Function SmallerOf(ByVal first As Double, ByVal second As Double) As Double
        Return Min(first, second)
    End Function

    Function MinInt(ByVal first As Integer, ByVal second As Integer) As Integer
        Return If(first < second, first, second)
    End Function

    Function MaxOf(ByVal first As Double, ByVal second As Double) As Double
        Return Max(first, second)
    End Function

    Function MaxInteger(ByVal first As Integer, ByVal second As Integer) As Integer
        Return If(first > second, first, second)
    End Function

    ''' <summary>Widens the running range lowest..highest to take in value; a missing value is skipped.</summary>
    Sub WidenRange(ByVal value As Double, ByRef lowest As Double, ByRef highest As Double)
        If value = Missing Then Exit Sub
        If value < lowest Then lowest = value
        If value > highest Then highest = value
    End Sub

    Sub SwapElements(ByRef first As Double, ByRef second As Double)
        Dim held As Double = first
        first = second
        second = held
    End Sub

    Sub Swap(ByRef first As Integer, ByRef second As Integer)
        Dim held As Integer = first
        first = second
        second = held
    End Sub

    Sub SwapInts(ByRef first As Integer, ByRef second As Integer)
        Swap(first, second)
    End Sub

    Sub SwapIntegers(ByRef first As Integer, ByRef second As Integer)
        Swap(first, second)
    End Sub

    Sub SwitchNum(ByRef first As Integer, ByRef second As Integer)
        Swap(first, second)
    End Sub

    Sub SwapDoubles(ByRef first As Double, ByRef second As Double)
        SwapElements(first, second)
    End Sub

    Sub SwapVals(ByRef first As Double, ByRef second As Double)
        SwapElements(first, second)
    End Sub

#End Region

#Region "Sums and the missing-value test"

    ''' <summary>The sum of two values (the callers pass a negated second value for a difference).</summary>
    Function AddValues(ByVal first As Double, ByVal second As Double) As Double
        Return first + second
    End Function

    Function SafeAdd(ByVal first As Double, ByVal second As Double) As Double
        Return first + second
    End Function

    Function AddMath(ByVal first As Double, ByVal second As Double) As Double
        Return first + second
    End Function

    Function Accumulate(ByVal first As Double, ByVal second As Double) As Double
        Return first + second
    End Function

    Function AddR(ByVal first As Double, ByVal second As Double) As Double
        Return first + second
    End Function

    Function AddTotal(ByVal first As Double, ByVal second As Double) As Double
        Return first + second
    End Function

    Function AddOffset(ByVal first As Double, ByVal second As Double) As Double
        Return first + second
    End Function

    Function Add(ByVal first As Double, ByVal second As Double) As Double
        Return first + second
    End Function

    Function Sum(ByVal first As Double, ByVal second As Double) As Double
        Return first + second
    End Function

    ''' <summary>1 when value is the missing marker -1.7E+308, else 0.</summary>
    Function CheckMissing(ByVal value As Double) As Integer
        Return If(value = Missing, 1, 0)
    End Function

    Function IsMissing(ByVal value As Double) As Integer
        Return CheckMissing(value)
    End Function

    Function MissingFlag(ByVal value As Double) As Integer
        Return CheckMissing(value)
    End Function

    Function IsOdd(ByVal value As Double) As Boolean
        Return CLng(Math.Floor(value)) Mod 2 <> 0
    End Function

#End Region

#Region "Rounding, logs and angles"

    Function RoundNearest(ByVal value As Double) As Integer
        Return CInt(Math.Floor(value + 0.5))
    End Function

    Function TruncateValue(ByVal value As Double) As Integer
        Return CInt(Int(value))
    End Function

    Function ToInt(ByVal value As Double) As Integer
        Return CInt(Int(value))
    End Function

    ''' <summary>The nearest of 1, 2, 5 and 10 times a power of ten, for axis and break steps.</summary>
    Function RoundNice(ByVal value As Double) As Double
        If value <= 0 Then Return value
        Dim magnitude As Double = Math.Pow(10, Math.Floor(Math.Log10(value)))
        Dim scaled As Double = value / magnitude
        If scaled < 1.5 Then Return magnitude
        If scaled < 3.5 Then Return 2 * magnitude
        If scaled < 7.5 Then Return 5 * magnitude
        Return 10 * magnitude
    End Function

    ''' <summary>Natural logarithm.</summary>
    Function SafeLog(ByVal value As Double) As Double
        Return Math.Log(value)
    End Function

    ''' <summary>Common (base 10) logarithm.</summary>
    Function CommonLog(ByVal value As Double) As Double
        Return Math.Log10(value)
    End Function

    ''' <summary>The logarithm of value to the given base.</summary>
    Function LogToBase(ByVal value As Double, ByVal base As Double) As Double
        Return Math.Log(value) / Math.Log(base)
    End Function

    ''' <summary>ln Gamma(x).</summary>
    Function LogGamma(ByVal x As Double) As Double
        Return MathNet.Numerics.SpecialFunctions.GammaLn(x)
    End Function

    Function mlogmf(ByVal x As Double) As Double
        Return LogGamma(x)
    End Function

    ''' <summary>The back-transform the callers pass kind 3 for: tanh, the inverse of Fisher's z.</summary>
    Function HyperbolicTangent(ByVal kind As Integer, ByVal z As Double) As Double
        Return Math.Tanh(z)
    End Function

    ''' <summary>The transform the callers pass kind 4 for: the inverse hyperbolic sine.</summary>
    Function ArcSinh(ByVal kind As Integer, ByVal x As Double) As Double
        Return Math.Log(x + Math.Sqrt(x * x + 1))
    End Function

    ''' <summary>|magnitude| with the sign of signOf (Fortran SIGN).</summary>
    Function FSign(ByVal magnitude As Double, ByVal signOf As Double) As Double
        Return If(signOf >= 0, Math.Abs(magnitude), -Math.Abs(magnitude))
    End Function

    Function ArcSin(ByVal value As Double) As Double
        Return Math.Asin(value)
    End Function

    Function ASin(ByVal value As Double) As Double
        Return Math.Asin(value)
    End Function

    Function ArcSine(ByVal value As Double) As Double
        Return Math.Asin(value)
    End Function

    Function ArcCos(ByVal value As Double) As Double
        Return Math.Acos(value)
    End Function

    ''' <summary>The angle of the point (x, y) in radians, in (-pi, pi].</summary>
    Function ArcTan2(ByVal y As Double, ByVal x As Double) As Double
        Return Math.Atan2(y, x)
    End Function

#End Region

End Module
End Namespace
