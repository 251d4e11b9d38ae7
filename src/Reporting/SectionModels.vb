Namespace Reporting
''' <summary>
''' Records of model and report sections.
''' Its types are always named through the container, so they stay out of the namespace where
''' other modules hold types of the same names.
''' </summary>
Partial Friend NotInheritable Class SectionModels

    ''' <summary>
    ''' One candidate model of a design search: its design, terms and fit.
    ''' </summary>
    <Serializable()> Public Structure SectionItem
        Dim DesignIndex As Integer
        Dim Fraction As Double
        Dim Powers() As Integer
        Dim TermCount As Integer
    End Structure

    ''' <summary>
    ''' Part of a correlation or cross-tabulation report; no caller reads or writes a part of it.
    ''' </summary>
    <Serializable()> Public Class BlockItem
    End Class

End Class
End Namespace
