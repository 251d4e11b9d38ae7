Namespace Reporting
''' <summary>
''' Records of the group sequential analyses.
''' Its types are always named through the container, so they stay out of the namespace where
''' other modules hold types of the same names.
''' </summary>
Partial Friend NotInheritable Class Results

    ''' <summary>
    ''' Settings of a group sequential boundary plot. Clone gives the copy its own arrays.
    ''' </summary>
    <Serializable()> Public Structure GSPlotParms : Implements ICloneable
        Dim ActiveLabel() As String
        Dim CrossedEfficacy As Integer
        Dim CrossedFutility As Integer
        Dim GSDesign As Integer
        Dim GSDirection As Integer
        Dim GSPlotType As Integer
        ''' <summary>Whether overlapping efficacy and futility bounds are kept as solved.</summary>
        Dim KeepOverlapped As Integer
        Dim LineUpDown() As Integer
        Dim OrigLabel() As String

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim copy As GSPlotParms = Me
            If ActiveLabel IsNot Nothing Then copy.ActiveLabel = CType(ActiveLabel.Clone, String())
            If OrigLabel IsNot Nothing Then copy.OrigLabel = CType(OrigLabel.Clone, String())
            If LineUpDown IsNot Nothing Then copy.LineUpDown = CType(LineUpDown.Clone, Integer())
            Return copy
        End Function

        ''' <summary>
        ''' Starts the shown labels from the original ones.
        ''' </summary>
        Public Sub Initialize()
            If OrigLabel Is Nothing Then Return
            ReDim ActiveLabel(OrigLabel.GetUpperBound(0))
            Array.Copy(OrigLabel, ActiveLabel, OrigLabel.Length)
        End Sub
    End Structure

    ''' <summary>
    ''' Mean and normal multiplier of one side of a subject or design.
    ''' </summary>
    <Serializable()> Public Structure GSMoments
        Dim Mean As Double
        Dim mi As Integer
        Dim ZCIAlpha As Double
        Dim ZMult As Double
    End Structure

    ''' <summary>
    ''' One subject of a group sequential design: its values in both groups and their difference.
    ''' </summary>
    <Serializable()> Public Structure GSSubjectType
        Dim D As GSMoments
        Dim Diff() As Double
        Dim Row As Integer
        Dim SubjectNo As Integer
        Dim X As GSMoments
        Dim X1() As Double
        Dim X2() As Double
        Dim Y As GSMoments
    End Structure

    ''' <summary>
    ''' Settings and running results of a group sequential comparison of two means.
    ''' </summary>
    <Serializable()> Public Structure GroupSequentialType
        Dim Alpha As Double
        Dim AlphaAssumptions As Double
        Dim AlphaStr As String
        Dim CIAlpha As Double
        Dim CILevel As Double
        Dim CLAlphaStr As String
        Dim Corr As Double
        Dim D As GSMoments
        Dim DecisionStr As String
        Dim Diff As Boundaries.MeanType
        Dim GSParms As GSPlotParms
        Dim Layout As Integer
        Dim LoaCiType As Integer
        Dim M1 As Boundaries.MeanType
        Dim M2 As Boundaries.MeanType
        Dim MeanDiffType As Integer
        Dim NumMeasurements As Integer
        Dim NumPlots As Integer
        Dim NumPlots1 As Integer
        Dim NumRows As Integer
        Dim NumSubjects As Integer
        Dim NumVars1 As Integer
        Dim WmfName1() As String
        Dim X As GSMoments
        Dim Y As GSMoments
        Dim ZCIAlpha As Double
    End Structure

End Class
End Namespace
