Namespace Reporting
''' <summary>
''' The program's one stream of random numbers. Each analysis starts the stream from a seed: a
''' fixed value gives the same draws on every run, and a seed entry of 0 or blank takes one from
''' the clock and hands it back so the report can show it.
''' </summary>
Module RandomSource

    Private _stream As New Random(0)

    ''' <summary>Restarts the stream from seed; equal seeds give equal draws.</summary>
    Sub Seed(ByVal seedValue As Double)
        _stream = New Random(CInt(Math.Floor(seedValue)) Xor &H5DEECE6)
    End Sub

    ''' <summary>
    ''' Restarts the stream from the seed entered in text. An entry of 0 or blank takes a seed from
    ''' the clock; the seed used is returned in seedValue.
    ''' </summary>
    Sub SeedFrom(ByVal text As String, ByRef seedValue As Integer)
        seedValue = CInt(Math.Abs(MathHelper.ReadDouble(text)))
        If seedValue = 0 Then seedValue = CInt(DateTime.Now.Ticks Mod 1000000) + 1
        Seed(seedValue)
    End Sub

    ''' <summary>A uniform draw in [0, 1).</summary>
    Function NextRandom() As Double
        Return _stream.NextDouble()
    End Function

    ''' <summary>A whole random number from 0 to 2^31 - 2, for unique file names.</summary>
    Function NextNumber() As Double
        Return _stream.Next()
    End Function

    Function NextUniform() As Double
        Return NextRandom()
    End Function

    Function NextValue() As Double
        Return NextNumber()
    End Function

    Sub Reseed(ByVal seedValue As Double)
        Seed(seedValue)
    End Sub

    Sub SetSeed(ByVal seedValue As Double)
        Seed(seedValue)
    End Sub

    Sub Reset(ByVal seedValue As Double)
        Seed(seedValue)
    End Sub

    Sub InitSeed(ByVal seedValue As Double)
        Seed(seedValue)
    End Sub

    Sub InitializeSeed(ByVal seedValue As Double)
        Seed(seedValue)
    End Sub

    Sub Initialize(ByVal seedValue As Double)
        Seed(seedValue)
    End Sub

    Sub Initialize(ByVal text As String, ByRef seedValue As Integer)
        SeedFrom(text, seedValue)
    End Sub

    Sub ParseSeed(ByVal text As String, ByRef seedValue As Integer)
        SeedFrom(text, seedValue)
    End Sub

    Sub SetSeed(ByVal text As String, ByRef seedValue As Integer)
        SeedFrom(text, seedValue)
    End Sub

End Module
End Namespace
