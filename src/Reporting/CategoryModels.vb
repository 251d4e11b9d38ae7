Namespace Reporting
Partial Module CategoryModels

    ''' <summary>
    ''' Pairs two LSMeanType results, Adjusted and Unadjusted, with one PoissonModels.MLObsType
    ''' value. It is the element type of ComparisonSet.LSDiff and ComparisonSet.CtrlDiff. Like every
    ''' structure in this module it is marked Serializable, so any field added here must also be of
    ''' a serializable type, or serializing an enclosing structure such as Section fails at run
    ''' time.
    ''' </summary>
    <Serializable()> Structure AdjustedPairType : Implements ICloneable
        Dim Adjusted As LSMeanType
        Dim DesignColumns As PoissonModels.MLObsType
        Dim Unadjusted As LSMeanType

        ''' <summary>
        ''' Friend only limits calling Clone by name to this assembly; through the ICloneable
        ''' interface any caller can reach it. The result comes back boxed as Object, so callers
        ''' unbox it with CType, as ComparisonSet.Clone does for each LSDiff and CtrlDiff element.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            ' Assigning Me copies every field by value. Reference-typed data inside a nested
            ' member would still point at the source's instances, so the next lines replace each
            ' nested member with its own clone.
            Dim cloned As AdjustedPairType = Me
            ' LSMeanType.Clone returns Me, a boxed copy, and CType unboxes it. All LSMeanType
            ' fields are numbers, Strings or an LsLabelType of the same kinds, so this copy shares
            ' nothing mutable with the source.
            cloned.Adjusted = CType(Adjusted.Clone, LSMeanType)
            ' DesignColumns is copied through its own Clone, so how deep that copy goes is up to
            ' PoissonModels.MLObsType. The CType unboxing throws InvalidCastException if that
            ' Clone returns a boxed value of any other type.
            cloned.DesignColumns = CType(DesignColumns.Clone, PoissonModels.MLObsType)
            cloned.Unadjusted = CType(Unadjusted.Clone, LSMeanType)
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' These are the pairwise adjustment choices, and Section.PairwiseMethod holds one. The values
    ''' 0 to 4 are fixed by hand and are the integers that get stored and serialized, so renumbering
    ''' them changes the meaning of saved or passed values.
    ''' </summary>
    Public Enum AdjustmentMethod
        Standard = 0
        TukeyKramer = 1
        Bonferroni = 2
        Scheffe = 3
        Sidak = 4
    End Enum

    ''' <summary>
    ''' Wraps a single Double Alpha and is held by ReportOptions.Test. ConfidenceSettingsType keeps
    ''' its Alpha as an Integer, so a value moved between the two needs a conversion.
    ''' </summary>
    <Serializable()> Structure AlphaSettingType
        Dim Alpha As Double
    End Structure

    ''' <summary>
    ''' These are the choices held by Section.ControlMethod. Bonferroni is 2 in AdjustmentMethod but
    ''' 3 here, and Standard is 0 there but 1 here. Converting between the two enums through their
    ''' integers therefore lands on a different member, so map them by name.
    ''' </summary>
    Public Enum BlockKind
        None = 0
        Standard = 1
        Unadjusted_Means = 2
        Bonferroni = 3
        Dunnett = 4
    End Enum

    ''' <summary>
    ''' This is the element type of SectionCategoryType.C and carries one LSMeanType.
    ''' </summary>
    <Serializable()> Structure CategoryLevelType
        Dim MT As LSMeanType
    End Structure

    ''' <summary>
    ''' These are the kinds of a term description, stored in ComparisonSet.TermCase and passed to
    ''' Section.AddContrastType. Blank is 0, so a ComparisonSet that was never given a kind reads as
    ''' Blank.
    ''' </summary>
    Public Enum CellKind
        Blank = 0
        MainEffect = 1
        Interaction = 2
        ColCat = 3
        ct_y = 4
        ct_yx = 5
    End Enum

    ''' <summary>
    ''' This is the element type of ComparisonSet.Cells, pairing a Double level with its LSMeanType
    ''' result. Clone only has to replace Result, because the assignment of Me already copies Level
    ''' as a plain Double.
    ''' </summary>
    <Serializable()> Structure ComparisonCellType : Implements ICloneable
        Dim Level As Double
        Dim Result As LSMeanType

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As ComparisonCellType = Me
            cloned.Result = CType(Result.Clone, LSMeanType)
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' This is the element type of ComparisonSet.Rows and of MultXType.Rows, and holds three
    ''' LSMeanType results. Clone gives each of the three its own copy.
    ''' </summary>
    <Serializable()> Structure ComparisonRowType : Implements ICloneable
        Dim AdjustedStats As LSMeanType
        Dim CI As LSMeanType
        Dim Stats As LSMeanType

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As ComparisonRowType = Me
            cloned.AdjustedStats = CType(AdjustedStats.Clone, LSMeanType)
            cloned.CI = CType(CI.Clone, LSMeanType)
            cloned.Stats = CType(Stats.Clone, LSMeanType)
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' Holds one comparison table or one term description; Section.Sets, Section.MeanList and
    ''' Section.XDescr are arrays of it. The counts (NumContrast, NLSDiff, NCtrlDiff, RowCount,
    ''' CellCount) sit beside the arrays they describe, so code that grows an array must update its
    ''' count in the same step, as AddContrast does for Contrast.
    ''' </summary>
    <Serializable()> Structure ComparisonSet : Implements ICloneable
        Dim CellCount As Integer
        Dim Cells() As ComparisonCellType
        Dim Contrast() As ContrastSetType
        ''' <summary>
        ''' ControlIndex, VarId and VarNos are filled by Section.AddContrastType with copies of the
        ''' caller's arrays, so they never alias the caller's buffers.
        ''' </summary>
        Dim ControlIndex() As Integer
        Dim CtrlDiff() As AdjustedPairType
        Dim Kind As Integer
        ''' <summary>
        ''' This is set from the numVars argument of Section.AddContrastType. It is stored as given
        ''' and not checked against the lengths of VarId or VarNos.
        ''' </summary>
        Dim LenCI As Integer
        Dim LSDiff() As AdjustedPairType
        Dim MeanValues() As MeanValuesType
        Dim Name As String
        Dim NCtrlDiff As Integer
        Dim NLSDiff As Integer
        Dim NumCols As Integer
        ''' <summary>
        ''' This is the highest used index of Contrast, and index 0 is never written by AddContrast.
        ''' With NumContrast = 3 the array has four slots, numbered 0 to 3, and contrasts live in 1
        ''' to 3.
        ''' </summary>
        Dim NumContrast As Integer
        Dim NumText As String
        Dim RowCount As Integer
        Dim Rows() As ComparisonRowType
        ''' <summary>
        ''' This stays CellKind.Blank until Section.AddContrastType sets it.
        ''' </summary>
        Dim TermCase As CellKind
        Dim Title As String
        Dim VarId() As Integer
        Dim VarNos() As Integer

        ''' <summary>
        ''' Builds a copy that shares no array with the source. Each array is first copied with
        ''' Array.Clone, which is shallow, and each structure element that has a Clone of its own is
        ''' then replaced by that clone. Name, NumText and Title are Strings and stay shared, which
        ''' is harmless because Strings cannot change.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            ' This copies all counts, Strings and array references. Each array that is not Nothing
            ' is replaced below; one that is Nothing stays Nothing in the copy, so the copy keeps
            ' the same present or absent pattern as the source.
            Dim cloned As ComparisonSet = Me
            If Cells IsNot Nothing Then
                ' Array.Clone gives a new array of the same length holding the same element
                ' values. The loop then swaps each element for its own clone so the nested
                ' LSMeanType data is not shared.
                cloned.Cells = CType(Cells.Clone, ComparisonCellType())
                ' The loop runs over the source's length, which equals the new array's length,
                ' starting at index 0 whether or not that slot is in use.
                For index As Integer = 0 To Cells.Length - 1
                    cloned.Cells(index) = CType(Cells(index).Clone, ComparisonCellType)
                Next
            End If
            If Contrast IsNot Nothing Then
                ' ContrastSetType.Clone copies its own ContrastCoeff, Pairs and Values arrays.
                ' After this loop, replacing an element of a contrast's array in the copy does not
                ' reach the source, but objects stored in Values are still shared.
                cloned.Contrast = CType(Contrast.Clone, ContrastSetType())
                For index As Integer = 0 To Contrast.Length - 1
                    cloned.Contrast(index) = CType(Contrast(index).Clone, ContrastSetType)
                Next
            End If
            ' An Integer array needs only Array.Clone: its elements are values, so the new array
            ' shares nothing with the source.
            If ControlIndex IsNot Nothing Then cloned.ControlIndex = CType(ControlIndex.Clone, Integer())
            If CtrlDiff IsNot Nothing Then
                ' CtrlDiff and LSDiff hold AdjustedPairType elements, whose Clone also copies
                ' their two LSMeanType members and their MLObsType member.
                cloned.CtrlDiff = CType(CtrlDiff.Clone, AdjustedPairType())
                For index As Integer = 0 To CtrlDiff.Length - 1
                    cloned.CtrlDiff(index) = CType(CtrlDiff(index).Clone, AdjustedPairType)
                Next
            End If
            If LSDiff IsNot Nothing Then
                cloned.LSDiff = CType(LSDiff.Clone, AdjustedPairType())
                For index As Integer = 0 To LSDiff.Length - 1
                    cloned.LSDiff(index) = CType(LSDiff(index).Clone, AdjustedPairType)
                Next
            End If
            If MeanValues IsNot Nothing Then
                ' MeanValuesType.Clone copies both of its LSMeanType members, so each mean entry
                ' of the copy is independent.
                cloned.MeanValues = CType(MeanValues.Clone, MeanValuesType())
                For index As Integer = 0 To MeanValues.Length - 1
                    cloned.MeanValues(index) = CType(MeanValues(index).Clone, MeanValuesType)
                Next
            End If
            If Rows IsNot Nothing Then
                ' Each ComparisonRowType clone copies its three LSMeanType members.
                cloned.Rows = CType(Rows.Clone, ComparisonRowType())
                For index As Integer = 0 To Rows.Length - 1
                    cloned.Rows(index) = CType(Rows(index).Clone, ComparisonRowType)
                Next
            End If
            ' VarId and VarNos, like ControlIndex, are Integer arrays and need only the shallow
            ' copy.
            If VarId IsNot Nothing Then cloned.VarId = CType(VarId.Clone, Integer())
            If VarNos IsNot Nothing Then cloned.VarNos = CType(VarNos.Clone, Integer())
            ' The copy is returned boxed; callers unbox it with CType(..., ComparisonSet).
            Return cloned
        End Function

        ''' <summary>
        ''' Appends contrast NumContrast + 1 with its label, level values and level indices (the
        ''' coefficients a design row must match); Nothing arrays stay Nothing.
        ''' </summary>
        Friend Sub AddContrast(ByVal label As String, ByVal levelValues() As Object, ByVal levelIndexes() As Integer)
            ' Incrementing first keeps index 0 of Contrast unwritten. The first call after
            ' Section.AddContrastType raises NumContrast from 0 to 1 and writes Contrast(1); the
            ' second writes Contrast(2).
            NumContrast += 1
            ' A Nothing array is created with NumContrast + 1 slots; otherwise ReDim Preserve
            ' resizes it and keeps existing contrasts. After AddContrastType has left a one-slot
            ' array, the first call takes the Preserve path and the length goes from 1 to 2. The
            ' resize assumes the array held exactly NumContrast slots before the call; ReDim
            ' Preserve to a smaller size would drop the extra elements.
            If Contrast Is Nothing Then ReDim Contrast(NumContrast) Else ReDim Preserve Contrast(NumContrast)
            ' With on an array element changes the stored element in place. Because ComparisonSet
            ' is a structure, AddContrast itself must be called on a variable or array element
            ' such as XDescr(i). Called on a copy returned by a function or property, it changes
            ' only that copy.
            With Contrast(NumContrast)
                .Label = label
                ' The label is written in two places, the contrast's own Label and
                ' LSMean.Ls.Label, so code reading either finds the same text. LSMean.Label itself
                ' is not touched.
                .LSMean.Ls.Label = label
                ' An element added by ReDim already holds 0 here; the assignment makes the zero
                ' start of each contrast's count explicit.
                .NumRowsMdlxUsed = 0
                ' Copying the array lets the caller reuse or change its own levelValues after the
                ' call, but the objects inside are the caller's. With a Nothing argument the field
                ' keeps its value, which on a new element is Nothing.
                If levelValues IsNot Nothing Then .Values = CType(levelValues.Clone, Object())
                ' levelIndexes is copied the same way, so the stored ContrastCoeff cannot change
                ' through the caller's array.
                If levelIndexes IsNot Nothing Then .ContrastCoeff = CType(levelIndexes.Clone, Integer())
            End With
        End Sub
    End Structure

    ''' <summary>
    ''' This is the element type of CompType.Strucaa and carries one LSMeanType.
    ''' </summary>
    <Serializable()> Structure CompStructureType
        Dim CompStrucbb As LSMeanType
    End Structure

    ''' <summary>
    ''' This is the element type of Section.Comp. It has no Clone, so copying one shares its Strucaa
    ''' array with the source.
    ''' </summary>
    <Serializable()> Structure CompType
        Dim ArrayType As Integer
        Dim CompName As String
        Dim NumStrucLists As Integer
        Dim Strucaa() As CompStructureType
    End Structure

    ''' <summary>
    ''' Held by ReportOptions.Settings; both fields are Integers.
    ''' </summary>
    <Serializable()> Structure ConfidenceSettingsType
        Dim Alpha As Integer
        Dim ConfLevel As Integer
    End Structure

    ''' <summary>
    ''' One contrast of a ComparisonSet. AddContrast sets Label, LSMean.Ls.Label, Values,
    ''' ContrastCoeff and a zero NumRowsMdlxUsed; Pairs, DesignColumns and the LSMean numbers are
    ''' left at their defaults for other code to fill.
    ''' </summary>
    <Serializable()> Structure ContrastSetType : Implements ICloneable
        Dim ContrastCoeff() As Integer
        Dim DesignColumns As PoissonModels.MLObsType
        Dim Label As String
        Dim LSMean As LSMeanType
        Dim NumRowsMdlxUsed As Integer
        Dim Pairs() As Double
        Dim Values() As Object

        ''' <summary>
        ''' Arrays are copied only when present, so Nothing stays Nothing. DesignColumns and LSMean
        ''' are structures and are always cloned, since a default structure still has a value to
        ''' copy.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As ContrastSetType = Me
            ' ContrastCoeff and Pairs hold values, so their shallow copies share nothing with the
            ' source.
            If ContrastCoeff IsNot Nothing Then cloned.ContrastCoeff = CType(ContrastCoeff.Clone, Integer())
            cloned.DesignColumns = CType(DesignColumns.Clone, PoissonModels.MLObsType)
            cloned.LSMean = CType(LSMean.Clone, LSMeanType)
            If Pairs IsNot Nothing Then cloned.Pairs = CType(Pairs.Clone, Double())
            ' Object arrays copy references, so the new Values array holds the same objects as the
            ' source's.
            If Values IsNot Nothing Then cloned.Values = CType(Values.Clone, Object())
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' Held by ReportOptions.Counts as two Integers.
    ''' </summary>
    <Serializable()> Structure CountPairType
        Dim FirstCount As Integer
        Dim SecondCount As Integer
    End Structure

    ''' <summary>
    ''' Held by ReportOptions.Options.
    ''' </summary>
    <Serializable()> Structure DecimalOptionsType
        Dim Alpha As Double
        Dim nDecimals As Integer
    End Structure

    ''' <summary>One point of a density trace: the X value and the density there.</summary>
    <Serializable()> Structure DensityPoint
        Dim Density As Double
        Dim XValue As Double
    End Structure

    ''' <summary>
    ''' Held by ReportOptions.Design. ReportOptions also has four fields with the same p1hat names;
    ''' they are separate fields, and writing one set does not update the other.
    ''' </summary>
    <Serializable()> Structure DesignInputType
        Dim Alpha As Double
        Dim p1hatcc As Double
        Dim p1hatex As Double
        Dim p1hatnc As Double
        Dim p1hatno As Double
    End Structure

    ''' <summary>
    ''' This is the element type of Section.DetailLevel. NumFactors sits beside the Factor array,
    ''' and nothing in this structure keeps the two in step.
    ''' </summary>
    <Serializable()> Structure DetailLevelType
        Dim Factor() As FactorLevelType
        Dim NumFactors As Integer
        Dim SubHead As Double
        Dim Variable As Double
    End Structure

    ''' <summary>
    ''' Held by ReportOptions.ExactTest. The two estimates and the status are Integers and the three
    ''' probabilities are Doubles.
    ''' </summary>
    <Serializable()> Structure ExactTestResultType
        Dim Estimate1 As Integer
        Dim Estimate2 As Integer
        Dim ProbBoth As Double
        Dim ProbLower As Double
        Dim ProbUpper As Double
        Dim Status As Integer
    End Structure

    ''' <summary>
    ''' This is the element type of DetailLevelType.Factor and pairs a Double value with its
    ''' LSMeanType.
    ''' </summary>
    <Serializable()> Structure FactorLevelType
        Dim Stats As LSMeanType
        Dim Value As Double
    End Structure

    ''' <summary>
    ''' Held by ReportOptions.NonParGeoMeanRatio; both limits are Integers.
    ''' </summary>
    <Serializable()> Structure GeoMeanRatioLimitsType
        Dim XBarL As Integer
        Dim XBarU As Integer
    End Structure

    ''' <summary>
    ''' Holds the state of a search: four arrays (Fitness, P, Points, Y) beside scalar bounds,
    ''' counters and the best result found. It has no Clone, so assigning one GridParameters to
    ''' another copies the scalars while both go on sharing the same four arrays.
    ''' </summary>
    <Serializable()> Structure GridParameters
        Dim BestFitness As Double
        Dim BestIndex As Integer
        Dim BestPoint As Double
        Dim BlendFactor As Double
        ''' <summary>
        ''' Fitness, P, Points and Y are sized elsewhere. Code that indexes them with PointCount or
        ''' NumNodes relies on that sizing, since this structure does not check it.
        ''' </summary>
        Dim Fitness() As Double
        Dim Iteration As Integer
        Dim LowerBound As Double
        Dim MaxIterations As Integer
        Dim Maxptail As Double
        Dim Maxyield As Double
        Dim MutationThreshold As Double
        Dim NumNodes As Integer
        Dim P() As Double
        Dim PointCount As Integer
        Dim Points() As Double
        Dim SearchSpread As Double
        Dim UpperBound As Double
        Dim Y() As Double
        Dim yHi As Double
        Dim yLo As Double
    End Structure

    ''' <summary>
    ''' Held by ReportOptions.HypothesisRow. NullOddsRatio, NullDifference and NullRatio are Doubles
    ''' here, while ReportOptions declares fields with the same names as Integers.
    ''' </summary>
    <Serializable()> Structure HypothesisRowType
        Dim c0006bcc391eef26445ef58c235fbf2e0 As Integer
        Dim Successes1 As Integer
        Dim NullOddsRatio As Double
        Dim Failures2 As Integer
        Dim Failures1 As Integer
        Dim Successes2 As Integer
        Dim NullDifference As Double
        Dim cdefd5d64f0fb4482c0bfc0f41283fdf1 As Integer
        Dim NullRatio As Double
    End Structure

    ''' <summary>
    ''' Pairs an Integer Active flag with a ConfidenceLimits.ConLimType. ReportOptions uses it for
    ''' DiffPrimary, DiffSecondary, RatioPrimary, RatioSecondary, OddsRatio, RankDiff, IntRateDiff
    ''' and meanRank1.
    ''' </summary>
    <Serializable()> Structure IntervalOptionType
        Dim Active As Integer
        Dim CI As ConfidenceLimits.ConLimType
    End Structure

    <Serializable()> Structure ItemGroupType
        Dim Stats As LSMeanType
    End Structure

    ''' <summary>
    ''' This is the element type of Section.MLev. NumTRows sits beside the TRows array.
    ''' </summary>
    <Serializable()> Structure LevelRowsType
        Dim FacName As String
        Dim NumTRows As Integer
        Dim TRows() As LevelRowType
    End Structure

    ''' <summary>
    ''' This is the element type of LevelRowsType.TRows and holds a mean and a standard deviation as
    ''' LSMeanType values.
    ''' </summary>
    <Serializable()> Structure LevelRowType
        Dim Mean As LSMeanType
        Dim StdDev As LSMeanType
    End Structure

    ''' <summary>
    ''' This is the element type of MLDFType.LSMean and the type of MLTermType.Test0.
    ''' </summary>
    <Serializable()> Structure LinTestType : Implements ICloneable
        Dim Ls As LsLabelType
        ''' <summary>A term's test of its fixed-effect columns: the columns, F, its degrees of freedom and probability.</summary>
        Dim Columns() As Integer
        Dim F As Double
        Dim NumDF As Double
        Dim DenDF As Double
        Dim Prob As Double

        ''' <summary>
        ''' Return Me boxes a copy of every field. Columns is an array, so the copy and the source
        ''' hold the same Columns instance, and writing an element of it shows in both.
        ''' MLDFType.Clone copies its LSMean entries through this method, so its copies share each
        ''' entry's Columns too.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Return Me
        End Function
    End Structure

    ''' <summary>
    ''' This is held as Ls in LinTestType and LSMeanType and as Entry in PointerItemType.
    ''' AddContrast writes its Label through ContrastSetType.LSMean.
    ''' </summary>
    <Serializable()> Structure LsLabelType
        Dim Alpha As Double
        Dim Label As String
        Dim Mean As Double
    End Structure

    ''' <summary>
    ''' This is the result record used throughout this module. It has both its own Label and
    ''' Ls.Label; these are separate Strings, and AddContrast sets only Ls.Label.
    ''' </summary>
    <Serializable()> Structure LSMeanType : Implements ICloneable
        Dim DenDF As Double
        Dim Label As String
        Dim LCL As Double
        Dim Ls As LsLabelType
        Dim Mean As Double
        Dim ProbLevel As Double
        Dim SE As Double
        Dim T As Double
        Dim UCL As Double

        ''' <summary>
        ''' Return Me is a complete copy, because every field is a number, a String or an
        ''' LsLabelType made of the same kinds.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Return Me
        End Function
    End Structure

    ''' <summary>
    ''' Holds a model description and is kept in MRSubMDLType.Mdl. Clone copies Cat, df and Terms
    ''' element by element and copies the other arrays shallowly. COV is a structure copied by
    ''' value, but its CovVarId and Value arrays stay shared between the source and the copy.
    ''' </summary>
    <Serializable()> Structure MdlModelType : Implements ICloneable
        Dim Cat() As MLCatType
        ''' <summary>
        ''' NumCatVarIdUsed sits beside this array.
        ''' </summary>
        Dim CatVarIdUsed() As Integer
        Dim COV As MLCovType
        Dim CVars() As Factors.FactorType
        Dim df() As MLDFType
        Dim FName As String
        Dim FormError As String
        Dim FPos As Integer
        Dim FVarNo As Double
        Dim FVars() As Factors.FactorType
        Dim InModel As String
        Dim Intercept As Integer
        Dim MaxColumnUsed As Integer
        Dim MaxHold() As Double
        Dim MaxOrder As Integer
        Dim Mean() As Double
        Dim MinHold() As Double
        Dim MyType As Integer
        Dim MuBar As Double
        Dim N As Integer
        Dim NoInt As Integer
        Dim NumCatVarIdUsed As Integer
        Dim NumCXVars As Integer
        Dim NumFreqs As Integer
        Dim NumMissing As Integer
        Dim NumNXVars As Integer
        ''' <summary>
        ''' MLCountType holds only Integers, so the assignment in Clone copies it completely.
        ''' </summary>
        Dim NumRows As MLCountType
        Dim NumTerms As Integer
        Dim NumTVars As Integer
        Dim NumVars As Integer
        Dim NumXs As Integer
        Dim NumXVars As Integer
        Dim NumYVars As Integer
        Dim OutModel As String
        Dim SumLogGammaY1 As Double
        Dim SumT As Double
        Dim SumWeights As Double
        Dim SumY As Double
        Dim SumYLnT As Double
        Dim SumYLnY As Double
        Dim Terms() As MLTermType
        Dim TName As String
        Dim TPos As Integer
        Dim TVarNo As Double
        Dim TVars() As Factors.FactorType
        Dim VariableNames As Integer
        Dim Vars() As Factors.FactorType
        Dim VLab() As String
        Dim Vt() As DataTypes.ValueType
        Dim XLab() As String
        Dim XLab1() As String
        Dim XLab2() As String
        Dim XMissing As Integer
        Dim XObs() As Object
        Dim Xi() As Integer
        Dim XVars() As Factors.FactorType
        Dim YName As String
        Dim YPos As Integer
        Dim YVarNo As Double
        Dim YVars() As Factors.FactorType

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            ' The value-type members, such as NumRows, the counts and the sums, are fully copied
            ' by this assignment. COV is copied too, but only as references to its arrays.
            Dim cloned As MdlModelType = Me
            If Cat IsNot Nothing Then
                ' Cat, df and Terms are the arrays whose elements have a Clone of their own. Each
                ' element is replaced so their inner arrays are not shared.
                cloned.Cat = CType(Cat.Clone, MLCatType())
                For index As Integer = 0 To Cat.Length - 1
                    cloned.Cat(index) = CType(Cat(index).Clone, MLCatType)
                Next
            End If
            If CatVarIdUsed IsNot Nothing Then cloned.CatVarIdUsed = CType(CatVarIdUsed.Clone, Integer())
            ' The Factors.FactorType arrays (CVars, FVars, TVars, Vars, XVars, YVars) get a new
            ' array only. Their elements are not cloned one by one here, so whether they share
            ' state depends on FactorType itself.
            If CVars IsNot Nothing Then cloned.CVars = CType(CVars.Clone, Factors.FactorType())
            If df IsNot Nothing Then
                cloned.df = CType(df.Clone, MLDFType())
                For index As Integer = 0 To df.Length - 1
                    cloned.df(index) = CType(df(index).Clone, MLDFType)
                Next
            End If
            If FVars IsNot Nothing Then cloned.FVars = CType(FVars.Clone, Factors.FactorType())
            ' MaxHold, Mean and MinHold are Double arrays, so the shallow copy is enough for them
            ' to be independent.
            If MaxHold IsNot Nothing Then cloned.MaxHold = CType(MaxHold.Clone, Double())
            If Mean IsNot Nothing Then cloned.Mean = CType(Mean.Clone, Double())
            If MinHold IsNot Nothing Then cloned.MinHold = CType(MinHold.Clone, Double())
            If Terms IsNot Nothing Then
                cloned.Terms = CType(Terms.Clone, MLTermType())
                For index As Integer = 0 To Terms.Length - 1
                    cloned.Terms(index) = CType(Terms(index).Clone, MLTermType)
                Next
            End If
            If TVars IsNot Nothing Then cloned.TVars = CType(TVars.Clone, Factors.FactorType())
            If Vars IsNot Nothing Then cloned.Vars = CType(Vars.Clone, Factors.FactorType())
            ' VLab, XLab, XLab1 and XLab2 hold Strings, which cannot change, so a shallow copy
            ' makes them independent.
            If VLab IsNot Nothing Then cloned.VLab = CType(VLab.Clone, String())
            ' Vt gets a new array, but its DataTypes.ValueType elements are not cloned
            ' individually.
            If Vt IsNot Nothing Then cloned.Vt = CType(Vt.Clone, DataTypes.ValueType())
            If XLab IsNot Nothing Then cloned.XLab = CType(XLab.Clone, String())
            If XLab1 IsNot Nothing Then cloned.XLab1 = CType(XLab1.Clone, String())
            If XLab2 IsNot Nothing Then cloned.XLab2 = CType(XLab2.Clone, String())
            If XVars IsNot Nothing Then cloned.XVars = CType(XVars.Clone, Factors.FactorType())
            If Xi IsNot Nothing Then cloned.Xi = CType(Xi.Clone, Integer())
            ' XObs holds Objects, so the new array refers to the same objects as the source.
            If XObs IsNot Nothing Then cloned.XObs = CType(XObs.Clone, Object())
            If YVars IsNot Nothing Then cloned.YVars = CType(YVars.Clone, Factors.FactorType())
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' This is the element type of ComparisonSet.MeanValues, holding two LSMeanType values that
    ''' Clone copies separately.
    ''' </summary>
    <Serializable()> Structure MeanValuesType : Implements ICloneable
        Dim ProbValue As LSMeanType
        Dim Stats As LSMeanType

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As MeanValuesType = Me
            cloned.ProbValue = CType(ProbValue.Clone, LSMeanType)
            cloned.Stats = CType(Stats.Clone, LSMeanType)
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' All four fields are value types, so Return Me in Clone is a complete copy.
    ''' </summary>
    <Serializable()> Structure MinMaxType : Implements ICloneable
        Dim Init As Integer
        Dim Max As Double
        Dim Min As Double
        Dim Range As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Return Me
        End Function
    End Structure

    ''' <summary>
    ''' This is the element type of MdlModelType.Cat. NumC and RefIndex sit beside the C, CI and CIS
    ''' arrays.
    ''' </summary>
    <Serializable()> Structure MLCatType : Implements ICloneable
        Dim C() As Object
        Dim CI() As Integer
        Dim CIS() As Double
        Dim NumC As Integer
        Dim RefIndex As Integer

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As MLCatType = Me
            ' C holds Objects, so the copy refers to the same objects; CI and CIS hold values and
            ' become fully independent.
            If C IsNot Nothing Then cloned.C = CType(C.Clone, Object())
            If CI IsNot Nothing Then cloned.CI = CType(CI.Clone, Integer())
            If CIS IsNot Nothing Then cloned.CIS = CType(CIS.Clone, Double())
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' Row counts of a model's data: all rows, and the rows filtered out, missing X, Y or frequency,
    ''' kept for validation, and used in the fit.
    ''' </summary>
    <Serializable()> Structure MLCountType
        Dim Filtered As Integer
        Dim FMissing As Integer
        Dim Total As Integer
        Dim Used As Integer
        Dim Validation As Integer
        Dim XMissing As Integer
        Dim YMissing As Integer
    End Structure

    ''' <summary>
    ''' Covariate settings of a model: the covariate variables, their values per combination row.
    ''' </summary>
    <Serializable()> Structure MLCovType
        Dim CovVarId() As Integer
        Dim NumCombos As Integer
        Dim NumCovVars As Integer
        ''' <summary>
        ''' Value is two-dimensional. MdlModelType.Clone does not copy it, so a cloned model and its
        ''' source read and write the same Value array.
        ''' </summary>
        Dim Value(,) As Double
    End Structure

    ''' <summary>
    ''' This is the element type of MdlModelType.df. Its own df array holds Doubles, while
    ''' MLTermType.df holds Integers.
    ''' </summary>
    <Serializable()> Structure MLDFType : Implements ICloneable
        Dim Active As Integer
        Dim df() As Double
        Dim Label As String
        Dim LSMean() As LinTestType
        Dim Lvl() As Integer
        Dim NameLevels() As String
        Dim NameVars() As String
        Dim NumVars As Integer
        Dim Term As Integer
        Dim [Type] As Integer
        Dim V As MLVarCountType
        Dim VarId() As Integer

        ''' <summary>
        ''' Array fields are copied only when present, and LSMean entries are cloned one by one.
        ''' Each LinTestType clone still shares its Columns array with the source entry.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As MLDFType = Me
            If df IsNot Nothing Then cloned.df = CType(df.Clone, Double())
            If LSMean IsNot Nothing Then
                cloned.LSMean = CType(LSMean.Clone, LinTestType())
                For index As Integer = 0 To LSMean.Length - 1
                    cloned.LSMean(index) = CType(LSMean(index).Clone, LinTestType)
                Next
            End If
            If Lvl IsNot Nothing Then cloned.Lvl = CType(Lvl.Clone, Integer())
            ' NameLevels and NameVars hold Strings, so a shallow copy is enough.
            If NameLevels IsNot Nothing Then cloned.NameLevels = CType(NameLevels.Clone, String())
            If NameVars IsNot Nothing Then cloned.NameVars = CType(NameVars.Clone, String())
            If VarId IsNot Nothing Then cloned.VarId = CType(VarId.Clone, Integer())
            Return cloned
        End Function
    End Structure

    ''' <summary>How many class (categorical) and continuous variables a model term or column holds.</summary>
    <Serializable()> Structure MLVarCountType
        Dim NumClassVars As Integer
        Dim NumContinuousVars As Integer
    End Structure

    ''' <summary>
    ''' This is the element type of MdlModelType.Terms.
    ''' </summary>
    <Serializable()> Structure MLTermType : Implements ICloneable
        Dim Active As Integer
        Dim df() As Integer
        Dim LogLike As Double
        Dim Name As String
        Dim NameCase As String
        Dim NumDF As Integer
        Dim NumSubTerms As Integer
        Dim NumVars As Integer
        Dim Order As Integer
        Dim R2 As Double
        Dim SubTerms() As Integer
        Dim Terms() As Double
        Dim Test0 As LinTestType
        Dim TestInfo As TermTestInfoType
        Dim [Type] As Integer
        Dim V As MLVarCountType
        Dim VarId() As Integer

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            ' Test0 is a LinTestType copied by value through this assignment, so its Columns array
            ' stays shared with the source term.
            Dim cloned As MLTermType = Me
            If df IsNot Nothing Then cloned.df = CType(df.Clone, Integer())
            If SubTerms IsNot Nothing Then cloned.SubTerms = CType(SubTerms.Clone, Integer())
            If Terms IsNot Nothing Then cloned.Terms = CType(Terms.Clone, Double())
            ' TestInfo is cloned unconditionally. TermTestInfoType.Clone skips its own Nothing
            ' arrays, so a default TestInfo clones without error.
            cloned.TestInfo = CType(TestInfo.Clone, TermTestInfoType)
            If VarId IsNot Nothing Then cloned.VarId = CType(VarId.Clone, Integer())
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' Pairs an MdlModelType with a Double. It has no Clone, so assigning one shares all of Mdl's
    ''' arrays; use Mdl.Clone for an independent model.
    ''' </summary>
    <Serializable()> Structure MRSubMDLType
        Dim Mdl As MdlModelType
        Dim NumActiveXs As Double
    End Structure

    ''' <summary>
    ''' This is the element type of Section.MultX. MultN sits beside the Rows array.
    ''' </summary>
    <Serializable()> Structure MultXType
        Dim MultN As Integer
        Dim Rows() As ComparisonRowType
        Dim Title As String
    End Structure

    <Serializable()> Structure PointerItemType
        Dim Entry As LsLabelType
    End Structure

    ''' <summary>
    ''' This is the element type of Section.Ptr, holding an array of PointerItemType entries and a
    ''' Double.
    ''' </summary>
    <Serializable()> Structure PointerType
        Dim Items() As PointerItemType
        Dim Macro As Double
    End Structure

    ''' <summary>
    ''' Held by ReportOptions.Stats. Proportion1 and Proportion2 are Integers here, while
    ''' ReportOptions has its own Double fields with the same names.
    ''' </summary>
    <Serializable()> Structure ProportionStatsType
        Dim DiffStatistic1 As Double
        Dim DiffStatistic2 As Double
        Dim DiffStatistic3 As Double
        Dim OddsLimit1 As ConfidenceLimits.ConLimType
        Dim OddsLimit2 As ConfidenceLimits.ConLimType
        Dim OddsLimit3 As ConfidenceLimits.ConLimType
        Dim OddsLimit4 As ConfidenceLimits.ConLimType
        Dim OddsRatio As Double
        Dim OddsRatioLimit As ConfidenceLimits.ConLimType
        Dim OddsRatioLower As Double
        Dim OddsRatioUpper As Double
        Dim Proportion1 As Integer
        Dim Proportion2 As Integer
        Dim RatioLower As Double
        Dim RatioUpper As Double
        Dim RatioValue As Double
        Dim ZeroCellFlag As Integer
    End Structure

    ''' <summary>
    ''' Held by ReportOptions.P2T.
    ''' </summary>
    <Serializable()> Structure RatioEstimatesType
        Dim EQIIatXVal As ConfidenceLimits.ConLimType
        Dim EQIIIatXVal As ConfidenceLimits.ConLimType
        Dim GeoMeanRatio As Double
        Dim GeoMeanRatioLower As Double
        Dim GeoMeanRatioUpper As Double
        Dim meanXVal As ConfidenceLimits.ConLimType
        Dim meanYVal As ConfidenceLimits.ConLimType
        Dim SlopeRatio As Double
        Dim SlopeRatioLower As Double
        Dim SlopeRatioUpper As Double
        Dim varianceX As ConfidenceLimits.ConLimType
        Dim varianceY As ConfidenceLimits.ConLimType
    End Structure

    ''' <summary>
    ''' Held by ReportOptions.Ratios as two Doubles.
    ''' </summary>
    <Serializable()> Structure RatioPairType
        Dim ROR As Double
        Dim RRR As Double
    End Structure

    ''' <summary>
    ''' Gathers a report's option flags, labels, formats, inputs and results in one structure. Among
    ''' members whose types are declared in this module, only Hypotheses and Tests are arrays. With
    ''' no Clone, a copy made by assignment shares those two arrays with the source, so a test row
    ''' written through one copy shows in the other.
    ''' </summary>
    <Serializable()> Structure ReportOptions
        Dim AccrossClrs As Double
        Dim Adj As Double
        Dim aij As Double
        Dim AliasDefn As Integer
        Dim Alpha As Double
        Dim AlphaLabel As String
        Dim AlphaText As String
        Dim AvsBGraphClrs As Double
        Dim bij As Double
        Dim bndns As String
        Dim BoxGraphClrs As Double
        Dim BvsAGraphClrs As Double
        Dim c0006bcc391eef26445ef58c235fbf2e0 As Integer
        Dim DoExactRatioGN As Integer
        Dim RatioSectionRatio2 As Integer
        Dim OddsSectionRatio1 As Integer
        Dim ExactEqualityOption1 As Integer
        Dim Successes1 As Integer
        Dim EquivalenceSection As Integer
        Dim DoExactDiffMN As Integer
        Dim ExactEqualityOption3 As Integer
        Dim DoExactEqualityTest As Integer
        ''' <summary>
        ''' NullOddsRatio, NullDifference and NullRatio are Integers here but Doubles in
        ''' HypothesisRow. Moving a Double into them needs CInt or CType, which rounds half to even,
        ''' so 2.5 becomes 2 and 3.5 becomes 4.
        ''' </summary>
        Dim NullOddsRatio As Integer
        Dim Failures2 As Integer
        Dim OddsSectionDifference2 As Integer
        Dim Failures1 As Integer
        Dim ReservedSection As Integer
        Dim DoAsymptoticTests As Integer
        Dim DoExactOddsMN As Integer
        Dim Successes2 As Integer
        Dim DoExactTests As Integer
        Dim DoOddsRatioTests As Integer
        Dim DoExactDiffFM As Integer
        Dim EqualitySection As Integer
        Dim OddsSectionDifference1 As Integer
        Dim RatioSectionRatio1 As Integer
        Dim TestAlpha As Integer
        Dim CaClrs As Double
        Dim RatioSectionDifference1 As Integer
        Dim RatioSectionOddsRatio2 As Integer
        Dim DoRatioTests As Integer
        Dim DoExactRatioMN As Integer
        Dim ExactEqualityOption4 As Integer
        Dim DoExactOddsFM As Integer
        Dim NullDifference As Integer
        Dim OddsSectionOddsRatio2 As Integer
        Dim DoExactDiffGN As Integer
        Dim OddsSectionOddsRatio1 As Integer
        Dim OddsSectionRatio2 As Integer
        Dim RatioSection As Integer
        Dim DoDifferenceTests As Integer
        Dim DoExactRatioFM As Integer
        Dim ExactEqualityOption2 As Integer
        Dim RatioSectionOddsRatio1 As Integer
        Dim cdefd5d64f0fb4482c0bfc0f41283fdf1 As Integer
        Dim NullRatio As Integer
        ''' <summary>
        ''' This is a separate structure from the same-named fields above it, and writing one does
        ''' not update the other.
        ''' </summary>
        Dim HypothesisRow As HypothesisRowType
        Dim RatioSectionDifference2 As Integer
        Dim OddsSection As Integer
        Dim CellA As Double
        Dim CellB As Double
        Dim CellC As Double
        Dim CellD As Double
        Dim DoSectionTests As Integer
        Dim Ch2Lev As ConfidenceLimits.ConLimType
        Dim CIDiffObandTwoClrs As Double
        Dim cij As Double
        Dim cmax As Double
        Dim Col As Double
        Dim Col1 As Double
        Dim Col2 As Double
        Dim ColLabel1 As String
        Dim ColLabel2 As String
        Dim Color1 As Double
        Dim Color2 As Double
        Dim Color3 As Double
        Dim Color4 As Double
        Dim Color5 As Double
        Dim Color6 As Double
        Dim ColTotal1 As Double
        Dim ColTotal2 As Double
        Dim ColumnCount As Integer
        Dim ColumnHeading1 As String
        Dim ColumnHeading2 As String
        Dim ColumnHeadingText As String
        Dim ColumnLabel1 As String
        Dim ColumnLabel2 As String
        Dim ColumnLabelCount As Integer
        Dim ColumnNamesOne As Double
        Dim ColumnNamesTwo As Double
        Dim ColumnTitle As String
        Dim ColumnTotal1 As Integer
        Dim ColumnTotal2 As Integer
        Dim ColVar2 As Integer
        Dim ColVarString2 As String
        Dim ComparisonValue As Double
        Dim ConfidenceLabel As String
        Dim ConfidenceText As String
        Dim CornerText As String
        Dim CornerTitle As String
        Dim Correction As Double
        Dim CorrectionValue As String
        Dim Count As Double
        Dim Count001 As Integer
        Dim Count002 As Integer
        Dim Count003 As Integer
        Dim Count004 As Integer
        Dim Count005 As Integer
        Dim Count006 As Integer
        Dim Count007 As Integer
        Dim Count008 As Integer
        Dim Count009 As Integer
        Dim Count010 As Integer
        Dim Count011 As Integer
        Dim Count012 As Integer
        Dim Count013 As Integer
        Dim Count014 As Integer
        Dim Count015 As Integer
        Dim Count016 As Integer
        Dim Count017 As Integer
        Dim Count018 As Integer
        Dim Count019 As Integer
        Dim Count020 As Integer
        Dim Count021 As Integer
        Dim Count022 As Integer
        Dim Count023 As Integer
        Dim Count024 As Integer
        Dim Count025 As Integer
        Dim Count026 As Integer
        Dim Count027 As Integer
        Dim Count028 As Integer
        Dim Count029 As Integer
        Dim Count030 As Integer
        Dim Count031 As Integer
        Dim Count032 As Integer
        Dim Count033 As Integer
        Dim Count034 As Integer
        Dim Count035 As Integer
        Dim Count036 As Integer
        Dim Count037 As Integer
        Dim Count038 As Integer
        Dim Count039 As Integer
        Dim Count040 As Integer
        Dim Count041 As Integer
        Dim Count042 As Integer
        Dim Count043 As Integer
        Dim Count044 As Integer
        Dim Count045 As Integer
        Dim Count046 As Integer
        Dim Count047 As Integer
        Dim Count048 As Integer
        Dim Count049 As Integer
        Dim Count050 As Integer
        Dim Count051 As Integer
        Dim Count052 As Integer
        Dim Count053 As Integer
        Dim Count054 As Integer
        Dim Count055 As Integer
        Dim Count056 As Integer
        Dim Count057 As Integer
        Dim Count058 As Integer
        Dim Count059 As Integer
        Dim Count060 As Integer
        Dim Count061 As Integer
        Dim Count062 As Integer
        Dim Count063 As Integer
        Dim Count064 As Integer
        Dim Count065 As Integer
        Dim Count066 As Integer
        Dim Count067 As Integer
        Dim Count068 As Integer
        Dim Count069 As Integer
        Dim Count070 As Integer
        Dim Count071 As Integer
        Dim Count072 As Integer
        Dim Count073 As Integer
        Dim Count074 As Integer
        Dim Count075 As Integer
        Dim Count076 As Integer
        Dim Count077 As Integer
        Dim Count078 As Integer
        Dim Count079 As Integer
        Dim Count080 As Integer
        Dim Count081 As Integer
        Dim Count082 As Integer
        Dim Count083 As Integer
        Dim Count084 As Integer
        Dim Count085 As Integer
        Dim Count086 As Integer
        Dim Count087 As Integer
        Dim Count088 As Integer
        Dim Count089 As Integer
        Dim Count090 As Integer
        Dim Count091 As Integer
        Dim Count092 As Integer
        Dim Count093 As Integer
        Dim Count094 As Integer
        Dim Count095 As Integer
        Dim Count096 As Integer
        Dim Count097 As Integer
        Dim Count098 As Integer
        Dim Count099 As Integer
        ''' <summary>
        ''' Count1 to Count4 are Strings, while Count001 to Count166 and Count11, Count12, Count21
        ''' and Count22 are Integers. They are separate fields despite the shared prefix.
        ''' </summary>
        Dim Count1 As String
        Dim Count100 As Integer
        Dim Count101 As Integer
        Dim Count102 As Integer
        Dim Count103 As Integer
        Dim Count104 As Integer
        Dim Count105 As Integer
        Dim Count106 As Integer
        Dim Count107 As Integer
        Dim Count108 As Integer
        Dim Count109 As Integer
        Dim Count11 As Integer
        Dim Count110 As Integer
        Dim Count111 As Integer
        Dim Count112 As Integer
        Dim Count113 As Integer
        Dim Count114 As Integer
        Dim Count115 As Integer
        Dim Count116 As Integer
        Dim Count117 As Integer
        Dim Count118 As Integer
        Dim Count119 As Integer
        Dim Count12 As Integer
        Dim Count120 As Integer
        Dim Count121 As Integer
        Dim Count122 As Integer
        Dim Count123 As Integer
        Dim Count124 As Integer
        Dim Count125 As Integer
        Dim Count126 As Integer
        Dim Count127 As Integer
        Dim Count128 As Integer
        Dim Count129 As Integer
        Dim Count130 As Integer
        Dim Count131 As Integer
        Dim Count132 As Integer
        Dim Count133 As Integer
        Dim Count134 As Integer
        Dim Count135 As Integer
        Dim Count136 As Integer
        Dim Count137 As Integer
        Dim Count138 As Integer
        Dim Count139 As Integer
        Dim Count140 As Integer
        Dim Count141 As Integer
        Dim Count142 As Integer
        Dim Count143 As Integer
        Dim Count144 As Integer
        Dim Count145 As Integer
        Dim Count146 As Integer
        Dim Count147 As Integer
        Dim Count148 As Integer
        Dim Count149 As Integer
        Dim Count150 As Integer
        Dim Count151 As Integer
        Dim Count152 As Integer
        Dim Count153 As Integer
        Dim Count154 As Integer
        Dim Count155 As Integer
        Dim Count156 As Integer
        Dim Count157 As Integer
        Dim Count158 As Integer
        Dim Count159 As Integer
        Dim Count160 As Integer
        Dim Count161 As Integer
        Dim Count162 As Integer
        Dim Count163 As Integer
        Dim Count164 As Integer
        Dim Count165 As Integer
        Dim Count166 As Integer
        Dim Count2 As String
        Dim Count21 As Integer
        Dim Count22 As Integer
        Dim Count3 As String
        Dim Count4 As String
        Dim CountDecimals As Integer
        Dim Counter1 As Integer
        Dim Counter2 As Integer
        Dim CountFmt As String
        Dim CountFormat As String
        Dim CountLabel As String
        Dim Counts As CountPairType
        Dim CovariatesName As String
        Dim CriticalValue As Double
        Dim Denominator1 As Double
        Dim Denominator2 As Double
        Dim Design As DesignInputType
        Dim df As Double
        Dim DifferenceInterval As SectionVariable.P2IntervalType
        Dim DiffFormat As String
        Dim DiffLimit1 As ConfidenceLimits.ConLimType
        Dim DiffLimit2 As ConfidenceLimits.ConLimType
        Dim DiffLimit3 As ConfidenceLimits.ConLimType
        Dim DiffLimit4 As ConfidenceLimits.ConLimType
        Dim DiffLimit5 As ConfidenceLimits.ConLimType
        Dim DiffLimit6 As ConfidenceLimits.ConLimType
        Dim DiffLimit7 As ConfidenceLimits.ConLimType
        Dim DiffLowerBound As Double
        Dim DiffMargin As Double
        Dim DiffPrimary As IntervalOptionType
        Dim DiffSecondary As IntervalOptionType
        Dim DiffTest1 As Double
        Dim DiffTest2 As Double
        Dim DiffTest3 As Double
        Dim DiffUpperBound As Double
        Dim DiffValue1 As Double
        Dim DiffValue2 As Double
        Dim DiffValue3 As Double
        Dim dij As Double
        Dim DoMCSims As Double
        Dim DoSeparateVarB As Integer
        Dim DoSeparateVarHighDiffCI As Integer
        Dim DoTwoByTwoColTable1 As Integer
        Dim DoTwoByTwoColTable1b As Integer
        Dim DoTwoByTwoRowTable1 As Integer
        Dim DoTwoByTwoRowTable1b As Integer
        Dim DR As ConfidenceLimits.ConLimType
        Dim EffectiveAlpha As Double
        Dim EqualClrs As Double
        Dim equalv As Integer
        Dim Estimate As ConfidenceLimits.ConLimType
        Dim EstimateFmt As String
        Dim ExactTest As ExactTestResultType
        Dim F1N111 As Double
        Dim F1NN11 As Double
        Dim FactorLabel As String
        Dim FirstDecimals As Integer
        Dim FirstHeaderPrinted As Integer
        Dim FirstHigh As String
        Dim FirstLow As String
        Dim FirstStat As Double
        Dim FirstVarName As String
        Dim Flag01 As Integer
        Dim Flag02 As Integer
        Dim Flag03 As Integer
        Dim Flag04 As Integer
        Dim Flag05 As Integer
        Dim Flag06 As Integer
        Dim Flag07 As Integer
        Dim Flag08 As Integer
        Dim Flag09 As Integer
        Dim Flag10 As Integer
        Dim Flag11 As Integer
        Dim Flag12 As Integer
        Dim Flag13 As Integer
        Dim Flag14 As Integer
        Dim Flag15 As Integer
        Dim Flag16 As Integer
        Dim Flag17 As Integer
        Dim Flag18 As Integer
        Dim Flag19 As Integer
        Dim Flag20 As Integer
        Dim Flag21 As Integer
        Dim Flag22 As Integer
        Dim Flag23 As Integer
        Dim fltInProfStudy1 As Integer
        Dim fltInProfStudy2 As Integer
        Dim fltInStudy1GivProf2 As Integer
        Dim fltInStudy1Only As Integer
        Dim fltInStudy2GivProf1 As Integer
        Dim fltInStudy2Only As Integer
        Dim fltNotInProfStudy1 As Integer
        Dim fltNotInProfStudy2 As Integer
        Dim fltTotalCases As Integer
        Dim FreqVarLabel As String
        Dim FromtoClrs As Double
        Dim GrandTotal As Integer
        Dim Graph As Integer
        Dim GraphBox As Integer
        Dim GraphIMR As Integer
        Dim GraphMeans As Integer
        Dim GraphNP As Integer
        Dim Group1Estimate As Double
        Dim Group1Failures As Double
        Dim Group1Label As String
        Dim Group1Name As String
        Dim Group1Successes As Double
        Dim Group1Total As Integer
        Dim Group1Value1 As Double
        Dim Group1Value2 As Double
        Dim Group1Value3 As Double
        Dim Group2Estimate As Double
        Dim Group2Failures As Double
        Dim Group2Label As String
        Dim Group2Name As String
        Dim Group2Successes As Double
        Dim Group2Total As Integer
        Dim Group2Value1 As Double
        Dim Group2Value2 As Double
        Dim Group2Value3 As Double
        Dim GroupLabel As String
        Dim GroupName1 As String
        Dim GroupName2 As String
        Dim GroupPointer As Integer
        Dim GroupVar1 As Double
        Dim GroupVar1Unquoted As Double
        Dim GroupVar2 As Double
        Dim GroupVar2Unquoted As Double
        Dim GroupVarName As String
        Dim GVR As ConfidenceLimits.ConLimType
        Dim H22NN11 As TailProbabilityType
        Dim H2NN11 As TailProbabilityType
        Dim HasFreqVar As Integer
        Dim HighDiffCIClrs As Double
        ''' <summary>
        ''' MaxHypotheses sits beside this array, and nothing here keeps the two in step.
        ''' </summary>
        Dim Hypotheses() As Double
        Dim HypothesisLabel As String
        Dim IAdj As Integer
        Dim InputRecord As SectionVariable.P2TableType
        Dim IntRateDiff As IntervalOptionType
        Dim Iterations As Integer
        Dim Label1 As String
        Dim Label2 As String
        Dim Label3 As String
        Dim Label4 As String
        Dim Label5 As String
        Dim Label6 As String
        Dim LCMH As Double
        Dim LCMH1 As Double
        Dim LCMHW1 As Double
        Dim LevelLabel As String
        Dim LevelText As String
        Dim LineCount As Integer
        Dim LocationDiffCI As Double
        Dim MaxHypotheses As Integer
        Dim MaxSum As String
        Dim MD As ConfidenceLimits.ConLimType
        Dim Mean1 As Double
        Dim Mean2 As Double
        Dim MeanDiffAltCIClrs As Double
        Dim MeanDiffCIClrs As Double
        Dim MeanFlag As Integer
        Dim MeanLimit As SampleLimitType
        Dim meanRank1 As IntervalOptionType
        Dim MeanSD1 As Double
        Dim MeanSD2 As Double
        Dim MeasurementName As String
        Dim med1 As ConfidenceLimits.ConLimType
        Dim med2 As ConfidenceLimits.ConLimType
        Dim MedDiff As ConfidenceLimits.ConLimType
        Dim MedSRankedDiff As ConfidenceLimits.ConLimType
        Dim mi As Double
        Dim njub As Double
        Dim njubtext As String
        Dim njump As Integer
        Dim NonParGeoMeanRatio As GeoMeanRatioLimitsType
        Dim NoteText As String
        Dim NumberFormat As String
        Dim NumDiff As Integer
        Dim Numerator1 As Double
        Dim Numerator2 As Double
        Dim OddsLimitA As ConfidenceLimits.ConLimType
        Dim OddsLimitB As ConfidenceLimits.ConLimType
        Dim OddsMargin As Double
        Dim OddsRatio As IntervalOptionType
        Dim OddsTest1 As Double
        Dim OddsTest2 As Double
        Dim OnetoTwoClrs As Double
        Dim Options As DecimalOptionsType
        Dim OtherDecimals As Integer
        Dim OutcomeLabel As String
        Dim OutputWidth As Double
        Dim P1 As Double
        Dim p11 As Double
        Dim p1hatcc As Double
        Dim p1hatex As Double
        Dim p1hatnc As Double
        Dim p1hatno As Double
        Dim P2 As Double
        Dim p21 As Double
        Dim P2Mess As Double
        Dim P2MessFoot As Double
        Dim p2mi As Double
        Dim P2T As RatioEstimatesType
        ''' <summary>
        ''' TestRowCount returns this value as the number of test rows.
        ''' </summary>
        Dim PageLimit As Integer
        Dim PairFlag As Integer
        Dim PairLimit As SampleLimitType
        Dim PercentDecimals As Integer
        Dim pij As Double
        Dim pk As Double
        Dim PooledProportion As Double
        Dim PopulationVarName As String
        Dim PowerLabel As String
        Dim PrimaryStage As SectionVariable.P2ScoreType
        Dim ProbFormat As String
        Dim Prop2CriticalValue As Double
        Dim PropCriticalValue As Double
        Dim Proportion1 As Double
        Dim Proportion2 As Double
        Dim ProportionCount As Double
        Dim ProportionCount1 As Double
        Dim ProportionCount2 As Double
        Dim ProportionFormat As String
        Dim Q As Double
        Dim QuaternaryStage As SectionVariable.P2ScoreType
        Dim RankDiff As IntervalOptionType
        Dim Rate1 As ConfidenceLimits.ConLimType
        Dim Rate2 As ConfidenceLimits.ConLimType
        Dim RatioFormat As String
        Dim RatioLimit1 As ConfidenceLimits.ConLimType
        Dim RatioLimit2 As ConfidenceLimits.ConLimType
        Dim RatioLimit3 As ConfidenceLimits.ConLimType
        Dim RatioLimit4 As ConfidenceLimits.ConLimType
        Dim RatioLimit5 As ConfidenceLimits.ConLimType
        Dim RatioLowerBound As Double
        Dim RatioMargin As Double
        Dim RatioPrimary As IntervalOptionType
        Dim Ratios As RatioPairType
        Dim RatioSecondary As IntervalOptionType
        Dim RatioTest1 As Double
        Dim RatioTest2 As Double
        Dim RatioTest3 As Double
        Dim RatioUpperBound As Double
        Dim Report1 As Integer
        Dim Report10 As Integer
        Dim Report100 As Integer
        Dim Report101 As Integer
        Dim Report102 As Integer
        Dim Report103 As Integer
        Dim Report104 As Integer
        Dim Report105 As Integer
        Dim Report106 As Integer
        Dim Report107 As Integer
        Dim Report108 As Integer
        Dim Report109 As Integer
        Dim Report11 As Integer
        Dim Report110 As Integer
        Dim Report111 As Integer
        Dim Report112 As Integer
        Dim Report113 As Integer
        Dim Report114 As Integer
        Dim Report115 As Integer
        Dim Report116 As Integer
        Dim Report117 As Integer
        Dim Report118 As Integer
        Dim Report119 As Integer
        Dim Report12 As Integer
        Dim Report120 As Integer
        Dim Report121 As Integer
        Dim Report122 As Integer
        Dim Report123 As Integer
        Dim Report124 As Integer
        Dim Report125 As Integer
        Dim Report126 As Integer
        Dim Report127 As Integer
        Dim Report128 As Integer
        Dim Report129 As Integer
        Dim Report13 As Integer
        Dim Report130 As Integer
        Dim Report131 As Integer
        Dim Report132 As Integer
        Dim Report133 As Integer
        Dim Report134 As Integer
        Dim Report135 As Integer
        Dim Report136 As Integer
        Dim Report137 As Integer
        Dim Report138 As Integer
        Dim Report139 As Integer
        Dim Report14 As Integer
        Dim Report140 As Integer
        Dim Report141 As Integer
        Dim Report142 As Integer
        Dim Report143 As Integer
        Dim Report144 As Integer
        Dim Report145 As Integer
        Dim Report146 As Integer
        Dim Report147 As Integer
        Dim Report148 As Integer
        Dim Report149 As Integer
        Dim Report15 As Integer
        Dim Report150 As Integer
        Dim Report151 As Integer
        Dim Report152 As Integer
        Dim Report153 As Integer
        Dim Report154 As Integer
        Dim Report155 As Integer
        Dim Report156 As Integer
        Dim Report157 As Integer
        Dim Report158 As Integer
        Dim Report159 As Integer
        Dim Report16 As Integer
        Dim Report160 As Integer
        Dim Report161 As Integer
        Dim Report162 As Integer
        Dim Report163 As Integer
        Dim Report164 As Integer
        Dim Report165 As Integer
        Dim Report166 As Integer
        Dim Report169 As Integer
        Dim Report17 As Integer
        Dim Report170 As Integer
        Dim Report171 As Integer
        Dim Report172 As Integer
        Dim Report173 As Integer
        Dim Report174 As Integer
        Dim Report18 As Integer
        Dim Report19 As Integer
        Dim Report2 As Integer
        Dim Report20 As Integer
        Dim Report21 As Integer
        Dim Report22 As Integer
        Dim Report23 As Integer
        Dim Report24 As Integer
        Dim Report25 As Integer
        Dim Report26 As Integer
        Dim Report27 As Integer
        Dim Report28 As Integer
        Dim Report29 As Integer
        Dim Report3 As Integer
        Dim Report30 As Integer
        Dim Report31 As Integer
        Dim Report32 As Integer
        Dim Report33 As Integer
        Dim Report34 As Integer
        Dim Report35 As Integer
        Dim Report36 As Integer
        Dim Report37 As Integer
        Dim Report38 As Integer
        Dim Report39 As Integer
        Dim Report4 As Integer
        Dim Report40 As Integer
        Dim Report41 As Integer
        Dim Report42 As Integer
        Dim Report43 As Integer
        Dim Report44 As Integer
        Dim Report45 As Integer
        Dim Report46 As Integer
        Dim Report47 As Integer
        Dim Report48 As Integer
        Dim Report49 As Integer
        Dim Report5 As Integer
        Dim Report50 As Integer
        Dim Report51 As Integer
        Dim Report52 As Integer
        Dim Report53 As Integer
        Dim Report54 As Integer
        Dim Report55 As Integer
        Dim Report56 As Integer
        Dim Report57 As Integer
        Dim Report58 As Integer
        Dim Report59 As Integer
        Dim Report6 As Integer
        Dim Report60 As Integer
        Dim Report61 As Integer
        Dim Report62 As Integer
        Dim Report63 As Integer
        Dim Report64 As Integer
        Dim Report65 As Integer
        Dim Report66 As Integer
        Dim Report67 As Integer
        Dim Report68 As Integer
        Dim Report69 As Integer
        Dim Report7 As Integer
        Dim Report70 As Integer
        Dim Report71 As Integer
        Dim Report72 As Integer
        Dim Report73 As Integer
        Dim Report74 As Integer
        Dim Report75 As Integer
        Dim Report76 As Integer
        Dim Report77 As Integer
        Dim Report78 As Integer
        Dim Report79 As Integer
        Dim Report8 As Integer
        Dim Report80 As Integer
        Dim Report81 As Integer
        Dim Report82 As Integer
        Dim Report83 As Integer
        Dim Report84 As Integer
        Dim Report85 As Integer
        Dim Report86 As Integer
        Dim Report87 As Integer
        Dim Report88 As Integer
        Dim Report89 As Integer
        Dim Report9 As Integer
        Dim Report90 As Integer
        Dim Report91 As Integer
        Dim Report92 As Integer
        Dim Report93 As Integer
        Dim Report94 As Integer
        Dim Report95 As Integer
        Dim Report96 As Integer
        Dim Report97 As Integer
        Dim Report98 As Integer
        Dim Report99 As Integer
        Dim ReportEnabled As Integer
        Dim ResetFlag As Integer
        Dim ResponseLabel1 As String
        Dim ResponseLabel2 As String
        Dim ResponseName As String
        Dim ResponseName1 As String
        Dim ResponseName2 As String
        Dim ResponseVarName As String
        Dim Row As Double
        Dim Row1 As Double
        Dim Row2 As Double
        Dim RowHeading1 As String
        Dim RowHeading2 As String
        Dim RowLabel1 As String
        Dim RowLabel2 As String
        Dim RowLabelCount As Integer
        Dim RowNamesOne As Double
        Dim RowNamesTwo As Double
        Dim RowTitle As String
        Dim RowTotal1 As Double
        Dim RowTotal2 As Double
        Dim RR As ConfidenceLimits.ConLimType
        Dim RRate As ConfidenceLimits.ConLimType
        Dim Ruler As ReportTypes.RulerType
        Dim S1 As Double
        Dim S2 As Double
        Dim SampleLabel As String
        Dim sampleN As Double
        Dim sampleN1 As Double
        Dim sampleN2 As Double
        Dim sampleNx1 As Double
        Dim sampleNx2 As Double
        Dim sampleP1 As Double
        Dim sampleP2 As Double
        Dim sampleR1 As Double
        Dim sampleR2 As Double
        Dim sampleSx1 As Double
        Dim sampleSx2 As Double
        Dim ScaleDiffCI As Double
        Dim SecondaryStage As SectionVariable.P2ScoreType
        Dim SecondHeaderPrinted As Integer
        Dim SecondHigh As String
        Dim SecondLow As String
        Dim SecondStat As Double
        Dim Section1 As Integer
        Dim Section10 As Integer
        Dim Section101 As Integer
        Dim Section102 As Integer
        Dim Section103 As Integer
        Dim Section104 As Integer
        Dim Section11 As Integer
        Dim Section111 As Integer
        Dim Section112 As Integer
        Dim Section113 As Integer
        Dim Section114 As Integer
        Dim Section12 As Integer
        Dim Section127 As Integer
        Dim Section128 As Integer
        Dim Section129 As Integer
        Dim Section13 As Integer
        Dim Section130 As Integer
        Dim Section14 As Integer
        Dim Section143 As Integer
        Dim Section144 As Integer
        Dim Section145 As Integer
        Dim Section146 As Integer
        Dim Section15 As Integer
        Dim Section159 As Integer
        Dim Section16 As Integer
        Dim Section160 As Integer
        Dim Section161 As Integer
        Dim Section162 As Integer
        Dim Section17 As Integer
        Dim Section175 As Integer
        Dim Section176 As Integer
        Dim Section177 As Integer
        Dim Section178 As Integer
        Dim Section18 As Integer
        Dim Section19 As Integer
        Dim Section1Printed As Integer
        Dim Section2 As Integer
        Dim Section20 As Integer
        Dim Section21 As Integer
        Dim Section22 As Integer
        Dim Section23 As Integer
        Dim Section2Printed As Integer
        Dim Section3 As Integer
        Dim Section3Printed As Integer
        Dim Section4 As Integer
        Dim Section5 As Integer
        Dim Section6 As Integer
        Dim Section7 As Integer
        Dim Section70 As Integer
        Dim Section71 As Integer
        Dim Section72 As Integer
        Dim Section73 As Integer
        Dim Section74 As Integer
        Dim Section75 As Integer
        Dim Section76 As Integer
        Dim Section77 As Integer
        Dim Section78 As Integer
        Dim Section79 As Integer
        Dim Section8 As Integer
        Dim Section82 As Integer
        Dim Section83 As Integer
        Dim Section84 As Integer
        Dim Section87 As Integer
        Dim Section88 As Integer
        Dim Section89 As Integer
        Dim Section9 As Integer
        Dim Section92 As Integer
        Dim Section93 As Integer
        Dim Section94 As Integer
        Dim SectionFlag As Integer
        Dim Settings As ConfidenceSettingsType
        Dim ShowAdjusted As Integer
        Dim ShowApproxTests As Double
        Dim ShowChiSquareTests As Double
        Dim ShowCorrectedTests As Integer
        Dim ShowCounts As Integer
        Dim ShowCrossTab As Integer
        Dim ShowDifferenceTests As Integer
        Dim ShowExactTests As Double
        Dim ShowItem1 As Integer
        Dim ShowItem10 As Integer
        Dim ShowItem11 As Integer
        Dim ShowItem115 As Integer
        Dim ShowItem116 As Integer
        Dim ShowItem117 As Integer
        Dim ShowItem118 As Integer
        Dim ShowItem119 As Integer
        Dim ShowItem12 As Integer
        Dim ShowItem120 As Integer
        Dim ShowItem13 As Integer
        Dim ShowItem131 As Integer
        Dim ShowItem132 As Integer
        Dim ShowItem133 As Integer
        Dim ShowItem134 As Integer
        Dim ShowItem135 As Integer
        Dim ShowItem136 As Integer
        Dim ShowItem14 As Integer
        Dim ShowItem147 As Integer
        Dim ShowItem148 As Integer
        Dim ShowItem149 As Integer
        Dim ShowItem15 As Integer
        Dim ShowItem150 As Integer
        Dim ShowItem151 As Integer
        Dim ShowItem152 As Integer
        Dim ShowItem16 As Integer
        Dim ShowItem163 As Integer
        Dim ShowItem164 As Integer
        Dim ShowItem165 As Integer
        Dim ShowItem166 As Integer
        Dim ShowItem167 As Integer
        Dim ShowItem168 As Integer
        Dim ShowItem17 As Integer
        Dim ShowItem18 As Integer
        Dim ShowItem19 As Integer
        Dim ShowItem2 As Integer
        Dim ShowItem20 As Integer
        Dim ShowItem21 As Integer
        Dim ShowItem22 As Integer
        Dim ShowItem23 As Integer
        Dim ShowItem24 As Integer
        Dim ShowItem25 As Integer
        Dim ShowItem26 As Integer
        Dim ShowItem27 As Integer
        Dim ShowItem28 As Integer
        Dim ShowItem29 As Integer
        Dim ShowItem3 As Integer
        Dim ShowItem30 As Integer
        Dim ShowItem31 As Integer
        Dim ShowItem32 As Integer
        Dim ShowItem33 As Integer
        Dim ShowItem34 As Integer
        Dim ShowItem35 As Integer
        Dim ShowItem36 As Integer
        Dim ShowItem37 As Integer
        Dim ShowItem38 As Integer
        Dim ShowItem39 As Integer
        Dim ShowItem4 As Integer
        Dim ShowItem40 As Integer
        Dim ShowItem41 As Integer
        Dim ShowItem42 As Integer
        Dim ShowItem5 As Integer
        Dim ShowItem55 As Integer
        Dim ShowItem56 As Integer
        Dim ShowItem57 As Integer
        Dim ShowItem58 As Integer
        Dim ShowItem59 As Integer
        Dim ShowItem6 As Integer
        Dim ShowItem60 As Integer
        Dim ShowItem7 As Integer
        Dim ShowItem8 As Integer
        Dim ShowItem9 As Integer
        Dim ShowMarginal As Integer
        Dim ShowOddsLimits As Double
        Dim ShowOddsRatios As Double
        Dim ShowOtherLimits As Integer
        Dim ShowPearson As Integer
        Dim ShowPercent As Integer
        Dim ShowProportions As Integer
        Dim ShowRatioTests As Integer
        Dim ShowRowPercents As Integer
        Dim ShowSummary As Integer
        Dim ShowTotalPercents As Integer
        Dim ShowVariant0 As Integer
        Dim ShowVariant1 As Integer
        Dim ShowVariant2 As Integer
        Dim ShowVariant3 As Integer
        Dim ShowVariants As Integer
        Dim SigDigits As Integer
        Dim SizeLabel As String
        Dim Slope1 As ConfidenceLimits.ConLimType
        Dim Slope2 As ConfidenceLimits.ConLimType
        Dim sm1 As Double
        Dim SpecifiedNames As String
        Dim ST2 As Double
        Dim ST2C As Double
        Dim StandardError As Double
        Dim StatFormat As String
        Dim Stats As ProportionStatsType
        Dim Status As Integer
        Dim StdError As Double
        Dim SubtitleText As String
        Dim sumadded As Integer
        Dim SumFlag As Integer
        Dim Summary As SampleSummaryType
        Dim sw_tab As Integer
        Dim T1 As Double
        Dim T2 As Double
        Dim T2C As Double
        Dim T2MC As Double
        Dim TableCounts As DataRecords.ColorSetting
        Dim TableOpen As Integer
        Dim TableRows As Integer
        Dim TempColVarName As String
        Dim TempRowVarName As String
        Dim TertiaryStage As SectionVariable.P2ScoreType
        Dim Test As AlphaSettingType
        ''' <summary>
        ''' This one array is what both TestRows and TestResults read and replace.
        ''' </summary>
        Dim Tests() As TestStatisticType
        Dim ThirdHeaderPrinted As Integer
        Dim Title As String
        Dim TitleText As String
        Dim Total As Double
        Dim txtMVar As String
        Dim UCMH As Double
        Dim UCMHW1 As Double
        Dim UserSpecifiedNames As String
        Dim Value10 As Double
        Dim Value11 As Double
        Dim Value12 As Double
        Dim Value13 As Double
        Dim Value14 As Double
        Dim Value15 As Double
        Dim Value16 As Double
        Dim Value17 As Double
        Dim Value18 As Double
        Dim Value19First As Double
        Dim Value19Second As Double
        Dim Value20First As Double
        Dim Value20Second As Double
        Dim Value21First As Double
        Dim Value21Second As Double
        Dim Value4 As Double
        Dim Value5 As Double
        Dim Value6 As Double
        Dim Value7 As Double
        Dim Value8 As Double
        Dim Value9 As Double
        Dim ValueFormat As String
        Dim ValueMess As String
        Dim VarErrorsLine2 As Integer
        Dim varh1 As Double
        Dim Variable As VariableNameType
        Dim VDiffCI As Double
        Dim vSampleFreq1 As Double
        Dim vSampleFreq2 As Double
        Dim vSampleMean2 As Double
        Dim vSampleProp1 As Double
        Dim vSampleProp2 As Double
        Dim vSamplesize As Double
        Dim XValStr As String
        Dim XValue As Integer
        Dim YValBStr As String
        Dim YValue As Integer
        Dim Z2 As Double
        Dim Z2C As Double

        ' The hypothesis rows FillPanelResults fills (and the panel sizes by PageLimit) are the
        ' test rows the report reads.
        Property TestRows As TestStatisticType()
            Get
                ' TestRows and TestResults return this same array, so either name reads the same
                ' rows.
                Return Tests
            End Get
            Set(value As TestStatisticType())
                ' This stores the caller's array reference, not a copy. Later changes the caller
                ' makes to that array show here, and TestResults returns the same array.
                Tests = value
            End Set
        End Property

        ''' <summary>
        ''' This is a second name for Tests with identical behavior; setting it through one name
        ''' replaces what the other returns.
        ''' </summary>
        Property TestResults As TestStatisticType()
            Get
                Return Tests
            End Get
            Set(value As TestStatisticType())
                Tests = value
            End Set
        End Property

        ReadOnly Property TestRowCount As Integer
            Get
                ' The count is PageLimit, not Tests.Length, and it is returned even when Tests is
                ' Nothing. A loop from 0 to TestRowCount - 1 over TestRows therefore depends on
                ' the array holding at least PageLimit elements.
                Return PageLimit
            End Get
        End Property
    End Structure

    <Serializable()> Structure SampleCell
        Dim Count As Double
        Dim Mean As Double
        Dim StdDev As Double
    End Structure

    ''' <summary>
    ''' MaxN is a String. ReportOptions.MeanLimit and ReportOptions.PairLimit each hold one.
    ''' </summary>
    <Serializable()> Structure SampleLimitType
        Dim MaxN As String
    End Structure

    ''' <summary>
    ''' Held by ReportOptions.Summary. ReportOptions also declares vSampleFreq1, vSampleFreq2,
    ''' vSampleProp1 and vSampleProp2 directly; those are separate fields that are not linked to
    ''' these.
    ''' </summary>
    <Serializable()> Structure SampleSummaryType
        Dim vSampleFreq1 As Double
        Dim vSampleFreq2 As Double
        Dim vSampleMean1 As Double
        Dim vSampleProp1 As Double
        Dim vSampleProp2 As Double
    End Structure

    ''' <summary>
    ''' Holds one report section: its term descriptions (XDescr, counted by NumXCoeff), comparison
    ''' sets (Sets, MeanList), categories, items, work columns and display options. OrgMlxVars and
    ''' AddContrastType keep NumXCoeff and XDescr in step. With no Clone, assigning a Section copies
    ''' references to all its arrays.
    ''' </summary>
    <Serializable()> Structure Section
        Dim Adjustment As Double
        Dim AlternativeHypo As Double
        Dim BaseX As String
        Dim Cat() As SectionCategoryType
        Dim CBYValueIndicator() As Boolean
        Dim ColIndex() As Double
        Dim Comp() As CompType
        Dim ControlAltHypo As FENBEFEN.Enums._AlternativeHypo
        ''' <summary>
        ''' This holds a BlockKind; its integer values differ from AdjustmentMethod's for members
        ''' with the same names.
        ''' </summary>
        Dim ControlMethod As BlockKind
        Dim DetailLevel() As DetailLevelType
        Dim FacName As String
        Dim FactorName As String
        Dim FixedX As Boolean
        Dim Frequency As Boolean
        Dim Grp1Name As String
        Dim HasExtraColumns As Boolean
        Dim HOTCont As Boolean
        Dim IsVars() As Boolean
        Dim ItemCount As Integer
        Dim Items() As SectionItemType
        Dim Kind As Integer
        Dim LineSerYValueIndicator() As Boolean
        Dim MCnt As Integer
        Dim MeanList() As ComparisonSet
        Dim MLev() As LevelRowsType
        Dim Mtype As Integer
        Dim MultX() As MultXType
        Dim NoIntcpt As Boolean
        Dim NumArrayDataset As Integer
        Dim NumBaseX As Integer
        Dim NumC As Integer
        Dim NumCols As Integer
        Dim NumCX_0_MdlxUsed As Integer
        Dim NumLevels As Integer
        Dim NumMeans As Integer
        Dim NumPCols As Integer
        Dim NumStructGrp_Keys As Integer
        Dim NumWCols As Integer
        Dim Numx_0_MdlxUsed As Integer
        ''' <summary>
        ''' This is the last used index of XDescr. Index 0 holds the default entry left by
        ''' OrgMlxVars, so term descriptions run from 1 to NumXCoeff.
        ''' </summary>
        Dim NumXCoeff As Integer
        Dim NVars As Integer
        Dim NXCount As Integer
        Dim PairwiseMaxVars As Integer
        ''' <summary>
        ''' This holds an AdjustmentMethod and defaults to Standard, value 0.
        ''' </summary>
        Dim PairwiseMethod As AdjustmentMethod
        Dim Ptr() As PointerType
        Dim RegioMult As Integer
        Dim SectionLabel As String
        Dim SectionTitle As String
        Dim SetCount As Integer
        ''' <summary>
        ''' SetCount sits beside Sets, and nothing in this structure keeps the two in step.
        ''' </summary>
        Dim Sets() As ComparisonSet
        Dim ShowControl As Integer
        Dim ShowDetail As Integer
        Dim ShowNotes As Boolean
        Dim ShowPairwise As Integer
        Dim ShowReport As Integer
        Dim ShowSummary As Integer
        Dim TRep As Integer
        Dim TRepFact As Double
        Dim Valid As Boolean
        Dim ValueCount As Integer
        Dim Vars() As Double
        Dim VarsOD() As Double
        ''' <summary>
        ''' This holds the work columns, each with its own array of levels.
        ''' </summary>
        Dim WCol() As WorkColumnType
        Dim XDescr() As ComparisonSet
        Dim XValue() As Double

        ''' <summary>Empties the list of term descriptions built by AddContrastType.</summary>
        Friend Sub OrgMlxVars()
            ' Resetting the count first makes the next AddContrastType write index 1.
            NumXCoeff = 0
            ' ReDim without Preserve drops every earlier description and leaves a single default
            ' ComparisonSet at index 0. The array is no longer Nothing, so AddContrastType takes
            ' its ReDim Preserve path.
            ReDim XDescr(0)
        End Sub

        ''' <summary>
        ''' Appends term description NumXCoeff + 1: its name, kind, number of variables, the model
        ''' variable ids, variable numbers and reference indexes, with no contrasts yet.
        ''' </summary>
        Friend Sub AddContrastType(ByVal termName As String, ByVal termKind As CellKind, ByVal numVars As Integer, ByVal varIds() As Integer, ByVal varNumbers() As Integer, ByVal refIndexes() As Integer)
            ' The count goes up first and is then used as the index. After OrgMlxVars, the first
            ' call writes XDescr(1) and the array grows to two slots.
            NumXCoeff += 1
            ' When XDescr is Nothing, a fresh array of NumXCoeff + 1 slots is made, so any earlier
            ' count leaves default entries below the new one. Otherwise ReDim Preserve keeps
            ' existing descriptions; for example, NumXCoeff 2 with three slots becomes NumXCoeff 3
            ' with four slots.
            If XDescr Is Nothing Then ReDim XDescr(NumXCoeff) Else ReDim Preserve XDescr(NumXCoeff)
            ' With on the array element changes the stored description in place. Contrasts are
            ' then added by calling AddContrast on XDescr(NumXCoeff) itself, not on a copy of it.
            With XDescr(NumXCoeff)
                .Name = termName
                .TermCase = termKind
                .LenCI = numVars
                ' NumContrast = 0 with a one-slot Contrast array is the state
                ' ComparisonSet.AddContrast expects: its first call grows the array to two slots
                ' and writes index 1.
                .NumContrast = 0
                ' This ReDim also discards any contrasts the slot held before.
                ReDim .Contrast(0)
                ' Each array is copied so the description keeps its own data even if the caller
                ' reuses its buffers. A Nothing argument leaves the field Nothing on a newly added
                ' entry.
                If varIds IsNot Nothing Then .VarId = CType(varIds.Clone, Integer())
                If varNumbers IsNot Nothing Then .VarNos = CType(varNumbers.Clone, Integer())
                If refIndexes IsNot Nothing Then .ControlIndex = CType(refIndexes.Clone, Integer())
            End With
        End Sub
    End Structure

    ''' <summary>
    ''' This is the element type of Section.Cat. NumC sits beside the C array; [Type] is bracketed
    ''' because Type is a reserved word in Visual Basic.
    ''' </summary>
    <Serializable()> Structure SectionCategoryType
        Dim C() As CategoryLevelType
        Dim NumC As Integer
        Dim [Type] As Integer
        Dim VLab As String
    End Structure

    ''' <summary>
    ''' This is the element type of Section.Items. GroupCount sits beside Groups, and
    ''' MedianGroupCount sits beside MedianGroups.
    ''' </summary>
    <Serializable()> Structure SectionItemType
        Dim GroupCount As Integer
        Dim Groups() As ItemGroupType
        Dim Kind As Integer
        Dim MedianGroupCount As Integer
        Dim MedianGroups() As ItemGroupType
        Dim VariableName As String
    End Structure

    ''' <summary>
    ''' Held by ReportOptions.H22NN11 and ReportOptions.H2NN11 as three Doubles.
    ''' </summary>
    <Serializable()> Structure TailProbabilityType
        Dim Both As Double
        Dim Lower As Double
        Dim Upper As Double
    End Structure

    ''' <summary>
    ''' Held by MLTermType.TestInfo. It has four parallel-looking arrays, and nothing here checks
    ''' that their lengths agree.
    ''' </summary>
    <Serializable()> Structure TermTestInfoType : Implements ICloneable
        Dim BaseId() As Integer
        Dim C_Type() As Integer
        Dim NumLevels() As Double
        Dim VarId() As Integer

        ''' <summary>
        ''' Each array is copied only when present. Its elements are Integers or Doubles, so the
        ''' result shares nothing with the source.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As TermTestInfoType = Me
            If BaseId IsNot Nothing Then cloned.BaseId = CType(BaseId.Clone, Integer())
            If C_Type IsNot Nothing Then cloned.C_Type = CType(C_Type.Clone, Integer())
            If NumLevels IsNot Nothing Then cloned.NumLevels = CType(NumLevels.Clone, Double())
            If VarId IsNot Nothing Then cloned.VarId = CType(VarId.Clone, Integer())
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' A test of a report: its level Alpha, statistic Ts and probability Prob (-1.7E+308 when not
    ''' computed), the estimate Value, and for a two one-sided tests procedure the two tests
    ''' (TS1, Prob1 and TS2, Prob2).
    ''' </summary>
    <Serializable()> Structure TestStatisticType
        Dim Alpha As Double
        Dim Prob As Double
        Dim Prob1 As Double
        Dim Prob2 As Double
        Dim Ts As Double
        Dim TS1 As Double
        Dim TS2 As Double
        Dim Value As Double
    End Structure

    <Serializable()> Structure VariableNameType
        Dim Name As String
    End Structure

    ''' <summary>
    ''' This is the element type of Section.WCol. [CType] is bracketed because CType is a Visual
    ''' Basic keyword, and code refers to it as .CType through the structure.
    ''' </summary>
    <Serializable()> Structure WorkColumnType
        Dim ComputeVarName As String
        Dim [CType] As Integer
        Dim Level() As WorkLevelType
        Dim MaxIndex As Integer
        Dim OldNumLevels As Integer
    End Structure

    ''' <summary>
    ''' This is the element type of WorkColumnType.Level. It holds a String array, a Double array
    ''' and one LSMeanType, and has no Clone, so copying one shares both arrays.
    ''' </summary>
    <Serializable()> Structure WorkLevelType
        Dim arLp() As String
        Dim sbLvl() As Double
        Dim Stats As LSMeanType
    End Structure

End Module
End Namespace
