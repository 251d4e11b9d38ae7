Namespace Reporting
''' <summary>
''' Settings and quadrature tables of the multivariate normal probabilities used by the power
''' calculations, and the Wilcoxon result they report.
''' </summary>
Partial Module PowerModel

    ''' <summary>
    ''' Gauss-Hermite (Ph, Wh) and Gauss-Laguerre (Pl, Wl) points and weights with their
    ''' working arrays. InitFlag = 1 once the tables are filled.
    ''' </summary>
    <Serializable()> Structure MCProbType
        Dim A() As Double
        Dim AH() As Double
        Dim B() As Double
        Dim Bh() As Double
        Dim C() As Double
        Dim CCEps As Double
        Dim DEps As Double
        Dim DFerror As Double
        Dim DFError2 As Double
        Dim DFErrorMax As Double
        Dim Fact1() As Double
        Dim Fact2() As Double
        Dim IFact As Integer
        Dim InitFlag As Integer
        Dim LGDFE As Double
        Dim MaxIters As Integer
        Dim NDim As Integer
        Dim PD As Integer
        Dim Ph() As Double
        Dim Pl() As Double
        Dim Precision As Integer
        Dim Sqr2 As Double
        Dim Wh() As Double
        Dim WhLn() As Double
        Dim Wl() As Double
        Dim ZH() As Double
    End Structure

    <Serializable()> Structure WilcoxonType
        Dim HypoProb As Double
        ''' <summary>Signed-rank sum, its normal score and two-sided probability (Charting.WilcoxonTest).</summary>
        Dim Statistic As Double
        Dim Z As Double
        Dim Prob As Double
    End Structure

End Module
End Namespace
