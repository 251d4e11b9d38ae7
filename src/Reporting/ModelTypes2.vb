' Declares plain value-type records: a three-Double triple, a spot entry, a fit record, experiment
' settings, a probe record and a ChipResult that gathers the others. ChipResult embeds one
' CoordinateTriple and one LoessFit inline and holds SpotEntry values in three arrays. Copying a
' ChipResult therefore duplicates Position and Fit's Double fields but shares the Spots, Controls
' and Negatives arrays. No member validates ranges or pairs such as Low and High.
Namespace Reporting

    Friend Module ModelTypes2

        ''' <summary>
        ''' Nothing ties these three Doubles together. Variance is stored rather than derived from
        ''' StdError, so setting StdError to 2 leaves Variance at its old value instead of 4.
        ''' </summary>
        Public Structure CoordinateTriple
            Dim Estimate As Double
            Dim StdError As Double
            Dim Variance As Double
        End Structure

        Public Structure SpotEntry
            Dim Intensity As Double
            Dim Index As Integer
            Dim Background As Double
            Dim Noise As Double
        End Structure

        ''' <summary>
        ''' Span and Bandwidth are Double here but Integer in NormalizationOptions. Under implicit
        ''' conversion, a value such as 0.3 copied into that Integer field becomes 0.
        ''' </summary>
        Public Structure LoessFit
            Dim Input As CategoryModels.SampleCell
            Dim Output As CategoryModels.SampleCell
            Dim Span As Double
            Dim Bandwidth As Double
            Dim Background As Double
            Dim Robustness As Double
        End Structure

        ''' <summary>
        ''' End is bracketed because it is a keyword. Names, Labels, Tags, Sizes and Indices are
        ''' independent arrays, each Nothing until assigned.
        ''' </summary>
        Public Structure ExperimentSettings
            Dim Threshold As Double
            Dim Title As String
            Dim Replicates As Integer
            Dim Rows As Integer
            Dim Scale As Double
            Dim Names() As String
            Dim Prefix As String
            Dim Labels() As String
            Dim Path As String
            Dim Format As String
            Dim Pattern As String
            Dim Cutoff As Double
            Dim Channels As Integer
            Dim Start As Integer
            Dim [End] As Integer
            Dim Mode As Integer
            Dim Order As Integer
            Dim Group As Integer
            Dim Sizes() As Integer
            Dim Tags() As String
            Dim Seed As Integer
            Dim Minimum As Double
            Dim Maximum As Double
            Dim Index As Integer
            Dim Storage As SectionVariable.StorageType
            Dim Indices() As Integer
            Dim Count As Integer
            Dim Depth As Integer
            Dim Width As Integer
            Dim Height As Integer
            Dim Limit As Integer
            Dim Offset As Integer
            Dim Note As String
            Dim Factors() As Factors.FactorType
            Dim Precision As Integer
            Dim Retries As Integer
            Dim Timeout As Integer
            Dim Tolerance As Double
        End Structure

        Public Structure ProbeRecord
            Dim Probe As Integer
            Dim Sequence As String
            Dim Mean As Double
            Dim Deviation As Double
            Dim Bandwidth As Double
            Dim Quality As Integer
            Dim Low As Double
            Dim High As Double
            Dim Tolerance As Double
        End Structure

        ''' <summary>
        ''' LowerLimits and UpperLimits are two unrelated arrays, so nothing keeps their lengths
        ''' equal. Editing Spots(i).Intensity through the array changes the stored SpotEntry in
        ''' place.
        ''' </summary>
        Public Structure ChipResult
            Dim Probe As String
            Dim Code As Integer
            Dim Sequence As String
            Dim Deviation As Double
            Dim Spots() As SpotEntry
            Dim Controls() As SpotEntry
            Dim Negatives() As SpotEntry
            Dim LowerLimits() As ConfidenceLimits.ConLimType
            Dim UpperLimits() As ConfidenceLimits.ConLimType
            Dim Position As CoordinateTriple
            Dim Fit As LoessFit
            Dim Calibration As CategoryModels.ReportOptions
            Dim Status As Integer
            Dim Attempts As Integer
            Dim Quality As Integer
            Dim Values() As Double
        End Structure

    End Module

End Namespace
