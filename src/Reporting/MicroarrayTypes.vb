' Declares plain data records used by the reporting code: a serializable settings record, plot and
' scan settings, CEL file details, chip groups of sample records, file summaries and normalization
' options. No structure here has methods, constructors or validation. Every field therefore starts
' at its default value: 0 for numbers and Nothing for strings and arrays. Each type is a value
' type, so assigning one to another variable copies its scalar fields, but array fields such as
' Percentile, Files or Records stay shared references between the copies. ChipGroupInfo holds
' SampleRecord values through its Records array.
Namespace Reporting

    ''' <summary>
    ''' Because the module is Friend, its Public structures are reachable only inside this assembly,
    ''' and code in the namespace can name them directly, as Reporting.AffyType, without naming the
    ''' module.
    ''' </summary>
    Friend Module MicroarrayTypes

        ''' <summary>
        ''' AffyType is the only structure in this module marked Serializable. Runtime serialization
        ''' needs every field type to be serializable as well, including ArrayData.AffyCDFType,
        ''' Factors.FactorType, ScatterPlots.DensityTraceType, HeatMapPlots.HeatMapPlotType and
        ''' ArrayData.AffyKDType. A field of a non-serializable type makes serialization throw at
        ''' run time.
        ''' </summary>
        <Serializable>
        Public Structure AffyType
            Dim CDF As ArrayData.AffyCDFType
            Dim BGMethod As Integer
            Dim BGAlpha As Double
            Dim BGMu As Double
            Dim BGSigma As Double
            Dim CDFName As String
            Dim CDFNameBase As String
            Dim CelVar As Factors.FactorType
            Dim ChunkSize As Integer
            Dim DecMean As Integer
            Dim DfmtMean As String
            Dim Dbl As Integer
            Dim Dtrace As ScatterPlots.DensityTraceType
            Dim FormError As String
            Dim FileNameAdd As String
            Dim HM As HeatMapPlots.HeatMapPlotType
            Dim KD As ArrayData.AffyKDType
            Dim Log As Integer
            Dim LogName As String
            ''' <summary>
            ''' Nothing here keeps OMin at or below OMax, and the same holds for the EMin/EMax and
            ''' ZMin/ZMax pairs. All six start at 0, so an unset pair describes an empty range.
            ''' </summary>
            Dim OMin As Double
            Dim OMax As Double
            Dim EMin As Double
            Dim EMax As Double
            Dim OutDir As String
            Dim OutFlag As Integer
            Dim OutVar As Factors.FactorType
            ''' <summary>
            ''' A structure field cannot declare bounds, so Percentile stays Nothing until ReDim or
            ''' assignment. Code reading it must check for Nothing before calling UBound.
            ''' </summary>
            Dim Percentile() As Double
            Dim QCFlag As Integer
            Dim MaxP As Integer
            Dim MaxPD As Integer
            Dim MinP As Integer
            Dim MaxPDim As Integer
            Dim MaxSpots As Integer
            Dim MaxRows As Integer
            Dim NorMethod As Integer
            Dim NumActiveSpots As Integer
            Dim NumPD As Integer
            Dim NumPlots As Integer
            Dim NumPlots1 As Integer
            Dim NumPlots2 As Integer
            Dim NumPlots3 As Integer
            Dim NumPM As Integer
            Dim NumRows As Integer
            Dim NumZ As Integer
            Dim OverWrite As Integer
            Dim PCount As Integer
            Dim ShowFSummary As Integer
            Dim ShowDSummary As Integer
            Dim ShowChipPlots As Integer
            Dim ShowBoxPlots As Integer
            Dim SkippedRows As Integer
            ''' <summary>
            ''' Wmf through Wmf3 are four independent string arrays. After copying an AffyType, an
            ''' element assignment on the copy shows in the original because both hold the same
            ''' array. A ReDim on the copy gives only that copy a new array.
            ''' </summary>
            Dim Wmf() As String
            Dim Wmf1() As String
            Dim Wmf2() As String
            Dim Wmf3() As String
            Dim Version As Integer
            Dim ZMin As Double
            Dim ZMax As Double
            Dim SumMethod As Integer
            Dim FCom As String
        End Structure

        ''' <summary>
        ''' Factor holds a single FactorType and Factors holds an unsized array of them. They are
        ''' separate fields, so setting one never fills the other.
        ''' </summary>
        Public Structure PlotSettings
            Dim Width As Integer
            Dim Height As Integer
            Dim Level As Integer
            Dim Title As String
            Dim Caption As String
            Dim Label As String
            Dim Path As String
            Dim Format As String
            Dim Quality As Integer
            Dim Prefix As String
            Dim Style As Integer
            Dim Suffix As String
            Dim Index As Integer
            Dim Count As Integer
            Dim Mode As Integer
            Dim Flags As Integer
            Dim Order As Integer
            Dim Minimum As Double
            Dim Maximum As Double
            Dim Scale As Double
            Dim Name As String
            Dim Group As Integer
            Dim Factor As Factors.FactorType
            Dim Section As Integer
            ''' <summary>
            ''' Brackets let the keyword Step serve as a field name; after a dot, callers can write
            ''' .Step without them.
            ''' </summary>
            Dim [Step] As Integer
            Dim Offset As Integer
            Dim Limit As Integer
            Dim Description As String
            Dim Precision As Integer
            Dim Note As String
            Dim Factors() As Factors.FactorType
            Dim Notes() As String
        End Structure

        ''' <summary>
        ''' Files and Notes are Nothing until assigned, so a loop over Files needs a Nothing check
        ''' first. Source, Destination and Path are unrelated strings that nothing here combines.
        ''' </summary>
        Public Structure CelFileInfo
            Dim CdfType As ArrayData.AffyCDFType
            Dim Source As String
            Dim Destination As String
            Dim Treatment As Factors.FactorType
            Dim Comment As String
            Dim Batch As Factors.FactorType
            Dim Level As Integer
            Dim Label As String
            Dim Rows As Integer
            Dim Prefix As String
            Dim Format As String
            Dim Maximum As Double
            Dim Scale As Double
            Dim Name As String
            Dim Factor As Factors.FactorType
            Dim Index As Integer
            Dim Channel As Integer
            Dim Order As Integer
            Dim Mode As Integer
            Dim Minimum As Double
            Dim Section As Integer
            Dim Offset As Integer
            Dim [Step] As Integer
            Dim Bins As Integer
            Dim Precision As Integer
            Dim Description As String
            Dim Note As String
            Dim Notes() As String
            Dim Version2 As Integer
            Dim Path As String
            Dim Files() As String
        End Structure

        ''' <summary>
        ''' Records stores SampleRecord values inside the array, so Records(i).Total = n changes the
        ''' stored element in place. Copying Records(i) into a local variable and editing the local
        ''' leaves the array unchanged. Start, End, Span, Size and Capacity are independent
        ''' integers; Span is never recomputed from Start and End.
        ''' </summary>
        Public Structure ChipGroupInfo
            Dim Records() As SampleRecord
            Dim Header As String
            Dim Identifier As String
            Dim Owner As String
            Dim Total As Integer
            Dim Columns() As String
            Dim Headers() As String
            Dim Start As Integer
            ''' <summary>
            ''' The brackets are needed because End is a keyword.
            ''' </summary>
            Dim [End] As Integer
            Dim Span As Integer
            Dim Size As Integer
            Dim Capacity As Integer
            Dim Mode As Integer
            Dim Status As Integer
        End Structure

        ''' <summary>
        ''' MAFileSummary has Identifier, Revision, Samples and Total, which FileSummaryRecord
        ''' lacks. Moving data between the two needs those fields handled explicitly.
        ''' </summary>
        Public Structure MAFileSummary
            Dim Identifier As String
            Dim FileType As ArrayData.MAFileType
            Dim Location As String
            Dim Tag As String
            Dim Revision As String
            Dim Samples As Integer
            Dim Status As Integer
            Dim Summary As ScatterPlots.FiveNumberSummaryType
            Dim Total As Integer
        End Structure

        ''' <summary>
        ''' Grid is two-dimensional, and each ReDim bound is the highest index, so ReDim Grid(2, 3)
        ''' gives 3 by 4 = 12 cells. Starts, Ends, Counts, Offsets, Lengths, Orders and Steps are
        ''' separate arrays with no shared length, so code that walks them in parallel must size
        ''' them together.
        ''' </summary>
        Public Structure NormalizationOptions
            Dim MinIterations As Integer
            Dim MaxIterations As Integer
            Dim Passes As Integer
            Dim Window As Integer
            Dim Bandwidth As Integer
            Dim Path As String
            Dim Method As Integer
            Dim Filters() As ArrayData.MAFilterType
            Dim Format As String
            Dim Iterations As Integer
            Dim Degree As Integer
            Dim Pattern As String
            Dim Threshold As Integer
            Dim Prefix As String
            Dim HeatMap As HeatMapPlots.HeatMapPlotType
            Dim Grid(,) As String
            Dim Loess As PatternCatalog.LoessType
            Dim Span As Integer
            Dim Skip As Integer
            Dim Index As Integer
            Dim Cutoff As Integer
            Dim Ratio As Integer
            Dim Gap As Integer
            Dim Width As Integer
            Dim Height As Integer
            Dim Depth As Integer
            Dim Mode As Integer
            Dim Code As Integer
            Dim Sizes() As Integer
            Dim Name As String
            Dim Rank As Integer
            Dim Group As Integer
            Dim Weight As Integer
            Dim Weights() As Double
            Dim Labels() As String
            Dim Starts() As Integer
            Dim Ends() As Integer
            Dim Counts() As Integer
            Dim Offsets() As Integer
            Dim Lengths() As Integer
            Dim Orders() As Integer
            Dim Steps() As Integer
            Dim Factors() As Factors.FactorType
        End Structure

        ''' <summary>
        ''' Every field defaults to 0 or Nothing; Notes in particular is Nothing until assigned.
        ''' </summary>
        Public Structure ScanSettings
            Dim Rows As Integer
            Dim Level As Integer
            Dim Title As String
            Dim Caption As String
            Dim Label As String
            Dim Path As String
            Dim Format As String
            Dim Prefix As String
            Dim Suffix As String
            Dim Index As Integer
            Dim Channel As Integer
            Dim Mode As Integer
            Dim Flags As Integer
            Dim Order As Integer
            Dim Maximum As Double
            Dim Scale As Double
            Dim Name As String
            Dim Section As Integer
            Dim Width As Integer
            Dim Height As Integer
            Dim Depth As Integer
            Dim Count As Integer
            Dim Gap As Integer
            Dim [Step] As Integer
            Dim Offset As Integer
            Dim Limit As Integer
            Dim Span As Integer
            Dim Description As String
            Dim Factor As Factors.FactorType
            Dim Notes() As String
        End Structure

        Public Structure FileSummaryRecord
            Dim FileType As ArrayData.MAFileType
            Dim Location As String
            ''' <summary>
            ''' Date is a value type, so an unset Created holds Date.MinValue rather than Nothing;
            ''' test against that value to spot an unset record.
            ''' </summary>
            Dim Created As Date
            Dim Tag As String
            Dim Status As Integer
            Dim Summary As ScatterPlots.FiveNumberSummaryType
        End Structure

        ''' <summary>
        ''' Values is Nothing until assigned, while Samples and Total are plain integers that
        ''' nothing checks against the length of Values.
        ''' </summary>
        Public Structure SampleRecord
            Dim Sample As String
            Dim Barcode As String
            Dim Batch As String
            Dim Summary As ScatterPlots.FiveNumberSummaryType
            Dim Comment As String
            Dim Samples As Integer
            Dim Status As Integer
            Dim Values() As Double
            Dim Total As Integer
        End Structure

    End Module

End Namespace
