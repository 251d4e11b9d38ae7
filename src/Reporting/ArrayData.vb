Namespace Reporting
''' <summary>
''' Parts of the microarray records.
''' Its types are always named through the container, so they stay out of the namespace where
''' other modules hold types of the same names.
''' </summary>
Partial Friend NotInheritable Class ArrayData

    ''' <summary>
    ''' Part of a microarray record; no caller reads or writes a part of it.
    ''' </summary>
    <Serializable()> Public Class AffyCDFType
    End Class

    ''' <summary>
    ''' Part of a microarray record; no caller reads or writes a part of it.
    ''' </summary>
    <Serializable()> Public Class AffyKDType
    End Class

    ''' <summary>
    ''' Part of a microarray record; no caller reads or writes a part of it.
    ''' </summary>
    <Serializable()> Public Class MAFileType
    End Class

    ''' <summary>
    ''' Part of a microarray record; no caller reads or writes a part of it.
    ''' </summary>
    <Serializable()> Public Class MAFilterType
    End Class

End Class
End Namespace
