Namespace Reporting
''' <summary>
''' Confidence limits and the records built on them: 2 x 2 table statistics, equivalence tests
''' and the procedure categories of the start window.
''' </summary>
Partial Module ConfidenceLimits

    ''' <summary>
    ''' Search words of one procedure; entries run from index 1.
    ''' </summary>
    <Serializable()> Structure CategoryItem
        Dim Message() As String
    End Structure

    ''' <summary>
    ''' One category node of the procedure tree and the procedures under it, numbered from 1.
    ''' </summary>
    <Serializable()> Structure CategoryRule
        Dim Description As String
        Dim GroupNumber As Integer
        Dim OriginalOrder() As Integer
        Dim ProcNumber As Integer
        Dim SubGroupNumber As Integer

        ' The start window reads the node's title, its group (0 past the last node) and its
        ' procedures under the names below; PassForm.FillNode sets them as Description,
        ' GroupNumber and OriginalOrder.
        ReadOnly Property CategoryName As String
            Get
                Return Description
            End Get
        End Property
        ReadOnly Property Keywords As String
            Get
                Return Description
            End Get
        End Property
        ReadOnly Property Id As Integer
            Get
                Return GroupNumber
            End Get
        End Property
        ReadOnly Property ProcIds As Integer()
            Get
                Return OriginalOrder
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' An estimate with its standard error and interval. All fields are values, so Clone is a
    ''' plain copy.
    ''' </summary>
    <Serializable()> Structure ConLimType : Implements ICloneable
        Dim Lower As Double
        Dim SE As Double
        Dim Upper As Double
        Dim Value As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Return Me
        End Function
    End Structure

    ''' <summary>
    ''' An equivalence (two one-sided) test: the interval, the two p-values and the decisions
    ''' against the bounds.
    ''' </summary>
    <Serializable()> Structure EquivTestType
        Dim CI As ConLimType
        Dim Decision As String
        Dim Decision1 As String
        Dim Decision2 As String
        Dim LowBound As Double
        Dim MinBound As Double
        Dim PValue As Double
        Dim PValue1 As Double
        Dim PValue2 As Double
        Dim UpBound As Double
        Dim Z As Double
    End Structure

    ''' <summary>
    ''' A 2 x 2 table (cell ij: row i, column j): counts, totals, proportions and their limits.
    ''' Proportions that cannot be formed hold -1.7E+308.
    ''' </summary>
    <Serializable()> Structure SampleStatistics
        Dim Accuracy As ConLimType
        Dim Col1Prop As Double
        Dim Col1Total As Double
        Dim Col2Prop As Double
        Dim Col2Total As Double
        Dim ColProp11 As Double
        Dim ColProp12 As Double
        Dim ColProp21 As Double
        Dim ColProp22 As Double
        Dim ColPropRow1 As Double
        Dim ColPropRow2 As Double
        Dim CorrectCount As Double
        Dim Count11 As Double
        Dim Count12 As Double
        Dim Count21 As Double
        Dim Count22 As Double
        Dim DiagPropLimits As ConLimType
        Dim DiagTotal As Double
        Dim DifferenceLimits As ConLimType
        Dim DifferenceMethod As Integer
        Dim ErrorRate As ConLimType
        Dim FalseDiscoveryRate As ConLimType
        Dim FalseNegativeCount As Double
        Dim FalseNegativeRate As ConLimType
        Dim FalseOmissionRate As ConLimType
        Dim FalsePositiveCount As Double
        Dim FalsePositiveRate As ConLimType
        Dim Freq11 As Double
        Dim Freq12 As Double
        Dim Freq21 As Double
        Dim Freq22 As Double
        Dim GrandTotal As Double
        Dim IncorrectCount As Double
        Dim N11 As Double
        Dim N12 As Double
        Dim N21 As Double
        Dim N22 As Double
        Dim NegativeLikelihoodRatio As ConLimType
        Dim NegativePredictive As ConLimType
        Dim OddsRatioCIMethod As Integer
        Dim OddsRatioLimits1 As ConLimType
        Dim OddsRatioLimits2 As ConLimType
        Dim OddsRatioLimits3 As ConLimType
        Dim OffDiagPropLimits As ConLimType
        Dim OffDiagTotal As Double
        Dim P11Col As Double
        Dim P11ColLimits As ConLimType
        Dim P11Row As Double
        Dim P11RowLimits As ConLimType
        Dim P12Col As Double
        Dim P12ColLimits As ConLimType
        Dim P12Row As Double
        Dim P12RowLimits As ConLimType
        Dim P21Col As Double
        Dim P21ColLimits As ConLimType
        Dim P21Row As Double
        Dim P21RowLimits As ConLimType
        Dim P22Col As Double
        Dim P22ColLimits As ConLimType
        Dim P22Row As Double
        Dim P22RowLimits As ConLimType
        Dim PositiveLikelihoodRatio As ConLimType
        Dim PositivePredictive As ConLimType
        Dim PrevalenceRate As ConLimType
        Dim ProportionCIMethod As Integer
        Dim ProportionMethod As Integer
        Dim RatioCIMethod As Integer
        Dim ReverseDifferenceLimits As ConLimType
        Dim Row1Prop As Double
        Dim Row1PropLimits As ConLimType
        Dim Row1Total As Double
        Dim Row2Prop As Double
        Dim Row2Total As Double
        Dim RowLimitsSum As Double
        Dim RowProp11 As Double
        Dim RowProp12 As Double
        Dim RowProp21 As Double
        Dim RowProp22 As Double
        Dim RowPropTotal1 As Double
        Dim RowPropTotal2 As Double
        Dim Sensitivity As ConLimType
        Dim Specificity As ConLimType
        Dim TrueNegativeCount As Double
        Dim TruePositiveCount As Double
        Dim YoudenIndex As Double
    End Structure

End Module
End Namespace
