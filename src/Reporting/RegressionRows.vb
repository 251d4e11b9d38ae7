Namespace Reporting
''' <summary>
''' One case of the zero-inflated Poisson regression (FENBEFEN.ZIPcode): its design values, weights
''' and the fitted quantities of the count and zero processes. Arrays are 1-based.
''' </summary>
<Serializable()> Structure CaseRow
    Dim Deviance As Double
    Dim Epsilon As Double
    Dim Eta As Double
    Dim Flags As Integer
    Dim Gamma As Double
    Dim Gradient As Double
    Dim Ids() As Integer
    Dim Index As Integer
    Dim Kappa As Double
    Dim Lambda As Double
    Dim Rank As Integer
    Dim Residual As Double
    Dim Scale As Double
    Dim Steps As Integer
    Dim Targets() As Double
    Dim Theta As Double
    Dim Tolerance As Double
    Dim Values() As Double
    Dim Weight As Double
    Dim Zeta As Double
End Structure

''' <summary>
''' One case of the geometric regression (FENBEFEN.GeoRegCode): its design values, weights and the
''' fitted mean, residuals and deviance term. Arrays are 1-based.
''' </summary>
<Serializable()> Structure ObservationRow
    Dim Deviance As Double
    Dim Flags As Integer
    Dim Gamma As Double
    Dim Gradient As Double
    Dim Ids() As Integer
    Dim Index As Integer
    Dim Leverage As Double
    Dim Mean As Double
    Dim Rank As Integer
    Dim Residual As Double
    Dim Scale As Double
    Dim Steps As Integer
    Dim Targets() As Double
    Dim Tolerance As Double
    Dim Values() As Double
    Dim Weight As Double
End Structure
End Namespace
