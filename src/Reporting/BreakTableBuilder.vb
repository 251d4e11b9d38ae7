' Holds the per-instance state of BreakTableBuilder as private fields and declares no methods, so
' every value here is shared by whatever members of the class read or write it. Array fields with
' an initializer start as fixed-size arrays, while those without one stay Nothing until assigned.
' Scalar fields start at zero, False or Nothing, except IsEnabled, which starts True.
Namespace Reporting
    Partial Friend NotInheritable Class BreakTableBuilder
        Private HeaderRows As Int32
        Private ColumnCount As Int32
        Private MinValue As Double
        Private MaxValue As Double
        Private DecimalPlaces As Int32
        Private SampleSize As Int32
        ''' <summary>
        ''' VB array sizes are upper bounds, so New String(0) {} makes a one-element array holding a
        ''' single Nothing at index 0, not an empty array; a Length check reads 1.
        ''' </summary>
        Private LabelNames As String() = New String(0) {}
        ''' <summary>
        ''' Starts as a 1 by 1 matrix, so GetUpperBound(0) and GetUpperBound(1) both return 0 until
        ''' a larger array replaces it.
        ''' </summary>
        Private ValueMatrix As Double(,) = New Double(0, 0) {}
        ''' <summary>
        ''' Upper bound 3 gives four ReportRow slots, indices 0 through 3.
        ''' </summary>
        Private ResultItems As Options.ReportRow() = New Options.ReportRow(3) {}
        Private Title As String
        Private Threshold As Double
        ''' <summary>
        ''' Upper bound 2 gives three BreakParmType slots, indices 0 through 2.
        ''' </summary>
        Private BreakParams As ReportTypes.BreakParmType() = New ReportTypes.BreakParmType(2) {}
        ''' <summary>
        ''' Upper bound 10 gives eleven FactorType slots, indices 0 through 10.
        ''' </summary>
        Private Factors As Factors.FactorType() = New Factors.FactorType(10) {}
        ''' <summary>
        ''' No initializer, so Weights is Nothing; reading Weights.Length or any element before an
        ''' assignment throws NullReferenceException.
        ''' </summary>
        Private Weights As Double()
        ''' <summary>
        ''' A 1 by 1 Object grid whose only cell, (0, 0), holds Nothing until the field is
        ''' reassigned.
        ''' </summary>
        Private CellGrid As Object(,) = New Object(0, 0) {}
        Private Section As Int32
        ''' <summary>
        ''' Nothing until assigned, like Weights, so indexing it first throws
        ''' NullReferenceException.
        ''' </summary>
        Private RowFlags As Int32()
        Private SectionCount As Int32
        ''' <summary>
        ''' Same 1 by 1 start as CellGrid, with one Nothing cell.
        ''' </summary>
        Private SourceGrid As Object(,) = New Object(0, 0) {}
        Private SourceTag As Object
        Private RowIndex As Int32
        Private ColumnIndex As Int32
        Private OutputTag As Object
        Private RowFactors As Factors.FactorType()
        Private ColumnFactors As Factors.FactorType()
        ''' <summary>
        ''' Unlike RowFactors and ColumnFactors, which start as Nothing, this starts with three
        ''' FactorType slots, indices 0 through 2.
        ''' </summary>
        Private LayerFactors As Factors.FactorType() = New Factors.FactorType(2) {}
        Private CurrentColumn As Int32
        Private CurrentRow As Int32
        Private Scale As Double
        Private Level As Int32
        Private Offset As Double
        Private Precision As Int32
        Private ColumnHeadingText As String
        Private Width As Int32
        Private LeftMargin As Double
        Private RightMargin As Double
        Private TopMargin As Double
        Private BottomMargin As Double
        Private GutterWidth As Double
        Private HeaderHeight As Double
        Private FooterHeight As Double
        Private PageNumber As Int32
        Private FileName As String
        ''' <summary>
        ''' Same 1 by 1 start as CellGrid and SourceGrid.
        ''' </summary>
        Private InputGrid As Object(,) = New Object(0, 0) {}
        Private RowOffset As Int32
        Private ContextObject As Object
        Private DoubleFlag As Int32
        Private Caption As String
        Private Mean As Double
        Private StdDev As Double
        Private Median As Double
        Private Variance As Double
        ''' <summary>
        ''' Upper bound 8 gives nine string slots, each Nothing until set.
        ''' </summary>
        Private GroupNames As String() = New String(8) {}
        Private HasTotal As Int32
        Private RowMeta As DataTypes.DataKind
        Private PendingValue As Object
        Private Ratio As Double
        Private Ceiling As Double
        Private Start As Int32
        ''' <summary>
        ''' The brackets escape the reserved word End so it can name a field; an unqualified
        ''' reference must also write [End], while Me.End works without them.
        ''' </summary>
        Private [End] As Int32
        Private Tolerance As Double
        Private ColorSetting As DataRecords.ColorSetting
        Private Pitch As Double
        Private ItemCount As Int32
        Private RowLabelFlag As Int32
        Private Index As Int32
        Private Alpha As Double
        Private Footer As String
        Private Beta As Double
        Private Gap As Int32
        Private Gamma As Double
        Private SectionTitle As String
        Private Header As ReportTypes.HeType
        Private Rows As Int32
        Private Columns As Int32
        Private Depth As Int32
        Private Stride As Int32
        Private PrimaryStyle As Options.MarginSet
        Private SecondaryStyle As Options.MarginSet
        Private TertiaryStyle As Options.MarginSet
        Private IsBusy As Boolean
        Private ExtraCount As Int32
        ''' <summary>
        ''' Same 1 by 1 Object start as the other grid fields.
        ''' </summary>
        Private OutputGrid As Object(,) = New Object(0, 0) {}
        Private Anchor As Int32
        Private FirstSection As Int32
        Private IsDirty As Boolean
        Private X As Double
        Private Y As Double
        Private Z As Double
        Private ScaleX As Double
        Private Repeat As Int32
        Private FooterValue As Double
        Private LineCount As Int32
        Private Prefix As String
        Private PrintSettings As MatrixPrinter.MatPrintType
        Private PrintExtras As MatrixPrinter.MatPrintExtraType
        Private Padding As Double
        Private Phase As Int32
        Private Weight As Double
        Private SpanWidth As Int32
        Private SpanHeight As Int32
        Private RowSpan As Int32
        Private ColSpan As Int32
        Private Row As Int32
        Private LastColumn As Int32
        Private LastRow As Int32
        ''' <summary>
        ''' Upper bound 2 gives three integer slots, each starting at 0.
        ''' </summary>
        Private Bins As Int32() = New Int32(2) {}
        Private MinBin As Int32
        Private MaxBin As Int32
        Private RowTotal As Int32
        Private ColumnTotal As Int32
        Private Rank As Int32
        Private Order As Int32
        Private Group As Int32
        ''' <summary>
        ''' Brackets escape the reserved word Step, as with [End].
        ''' </summary>
        Private [Step] As Int32
        Private Marker As Int32
        Private Slope As Double
        Private CurrentRowIndex As Int32
        Private PreviousRow As Int32
        Private Intercept As Double
        Private Kind As Int32
        Private Lower As Double
        Private Upper As Double
        Private Left As Int32
        Private Top As Int32
        Private Right As Int32
        Private Bottom As Int32
        Private Pass As Int32
        Private Density As Double
        Private Choice As Int32
        Private ColumnLabels As String()
        Private _rulers As ReportTypes.RulerType()
        Private Sequence As Int32
        Private Mode As Int32
        ''' <summary>
        ''' Upper bound 1 gives two SectionListType slots, indices 0 and 1.
        ''' </summary>
        Private Sections As ReportTypes.SectionListType() = New ReportTypes.SectionListType(1) {}
        Private Multiplier As Double
        Private Selected As Int32
        Private Trim As Int32
        Private Inner As Int32
        Private Outer As Int32
        Private Tick As Int32
        Private Column As Int32
        Private Line As Int32
        Private Shift As Int32
        Private Fill As Int32
        Private Pad As Int32
        Private Mark As Int32
        Private Limit As Int32
        Private Spacing As Int32
        Private Height As Int32
        Private Slot As Int32
        Private Segment As Int32
        ''' <summary>
        ''' RowBreaks, ColumnBreaks and SectionFlags each start with nine zero-filled slots, indices
        ''' 0 through 8, so the three arrays match in length until one is replaced.
        ''' </summary>
        Private RowBreaks As Int32() = New Int32(8) {}
        Private ColumnBreaks As Int32() = New Int32(8) {}
        Private SectionFlags As Int32() = New Int32(8) {}
        Private Ordinals As Int32()
        Private _rowValues As Object()
        Private ScatterPlots As ScatterPlots.ScatterPlotType()
        Private TitleMode As Int32
        Private Stage As Int32
        ''' <summary>
        ''' Brackets escape Variant, which is still a reserved word in Visual Basic even though the
        ''' language has no Variant type.
        ''' </summary>
        Private [Variant] As Int32
        ''' <summary>
        ''' The only 16-bit integer field, limited to -32768 through 32767; storing a wider value
        ''' outside that range raises OverflowException while integer overflow checks are on, which
        ''' is the Visual Basic default.
        ''' </summary>
        Private Code As Int16
        Private Epsilon As Double
        Private Delta As Double
        Private RowWidths As Int32()
        Private SectionIndex As Int32
        Private Cutoff As Double
        Private Samples As Double()
        Private Coefficients As Double()
        Private Ranks As Int32()
        Private RowCapacity As Int32
        Private Factor As Double
        Private Jitter As Double
        Private Axis As ReportTypes.AxisSettingsType
        Private Sigma As Double
        Private Mu As Double
        Private Theta As Double
        Private Phi As Double
        Private Stepping As Int32
        Private Angle As Double
        Private Radius As Double
        Private Skew As Double
        Private ValueKind As DataTypes.ValueType
        ''' <summary>
        ''' Upper bound 3 gives four string slots, each Nothing.
        ''' </summary>
        Private Names As String() = New String(3) {}
        Private Values As Double()
        Private Sum As Double
        Private ItemTotal As Int32
        Private Bias As Double
        Private Notes As String
        Private Rate As Double
        Private Label As String
        Private Buckets As Double()
        Private Legends As ReportTypes.CellRecord()
        Private Panel As FENBEFEN.PanelFrm
        ''' <summary>
        ''' Upper bound 5 gives six Object slots, indices 0 through 5, each Nothing.
        ''' </summary>
        Private Arguments As Object() = New Object(5) {}
        Private State As Object
        Private Bandwidth As Double
        Private FirstRow As Int32
        Private LastRowIndex As Int32
        Private BoxPlot As BoxPlotRendering.BoxPlotInStructure
        ''' <summary>
        ''' The only field given a non-default starting value; IsBusy and IsDirty start False.
        ''' </summary>
        Private IsEnabled As Boolean = True
        Private Heading As String
        Private SectionTreeTitle As String
        Private Subtitle As String
        Private Comment As String
        Private Unit As String
        Private Source As String
        Private Category As String
        Private Suffix As String
        Private Quality As Double
        ''' <summary>
        ''' The PrintOptions qualifier is BreakTableBuilder, so this field's type is declared inside
        ''' this class.
        ''' </summary>
        Private OutputOptions As BreakTableBuilder.PrintOptions
        Private Extent As Int32
        Private Length As Int32
    End Class
End Namespace
