Option Strict Off
Option Explicit On

Namespace Reporting

Module ClusterModel

    ''' <summary>
    ''' Serializable is needed here as well as on RegressionType, because RegressionType holds two
    ''' of these and cannot be serialized without it.
    ''' </summary>
    <Serializable()>
    Public Structure ConLimitType
        Implements System.ICloneable
        Dim Upper As Double
        Dim Lower As Double
        Dim StdError As Double
        ''' <summary>
        ''' Clone is Friend, but it can still be called from any code through an ICloneable
        ''' reference. All three fields are Doubles, so the copy shares nothing with the original.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim temp As New ConLimitType
            temp.Upper = Upper
            temp.Lower = Lower
            temp.StdError = StdError
            Return temp
        End Function
    End Structure

    <Serializable()>
    Public Structure RegressionType
        Implements System.ICloneable
        Dim CooksD As Double
        Dim CovRatio As Double
        Dim DfFits As Double
        Dim Hat As Double
        ''' <summary>
        ''' Ind and Mean are nested structures. Clone copies them through their own Clone, not by
        ''' sharing.
        ''' </summary>
        Dim Ind As ConLimitType
        Dim Mean As ConLimitType
        Dim MSEi As Double
        Dim PressResidual As Double
        Dim Residual As Double
        Dim RStudent As Double
        Dim StdResidual As Double
        Dim Y As Double
        Dim Yhat As Double
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim temp As New RegressionType
            temp.CooksD = CooksD
            temp.CovRatio = CovRatio
            temp.DfFits = DfFits
            temp.Hat = Hat
            ' Clone returns Object. The assignment back into a ConLimitType field only compiles
            ' because Option Strict is Off, and the conversion happens at run time.
            temp.Ind = Ind.Clone
            temp.Mean = Mean.Clone
            temp.MSEi = MSEi
            temp.PressResidual = PressResidual
            temp.Residual = Residual
            temp.RStudent = RStudent
            temp.StdResidual = StdResidual
            temp.Y = Y
            temp.Yhat = Yhat
            Return temp
        End Function
    End Structure

    <Serializable()>
    Public Structure ClusterType
        Implements System.ICloneable
        Public NumRows As Integer 'Sample Size
        Public NumClusters As Integer 'Number of Clusters
        Public MaxRIndex As Integer 'Row Index of Maximum Distance in Distance Matrix
        Public MaxCIndex As Integer 'Column Index of Maximum Distance in Distance Matrix
        Public Sumsilhouette As Double 'Working Variable
        Public SumDistance As Double 'Working Variable
        Public MaxDistance As Double 'Working Variable
        Public Eps As Double 'Epsilon
        Public ObjFn As Double 'Objective Function
        Public DistTransform As Integer 'Distance Transformation
        Public FU As Double 'Total in-cluster distance (FCM Output)
        Public Fu1 As Double 'Total in-cluster distance previous step (FCM Output)
        Public Du As Double 'Maximum change in Memberships
        Public Du1 As Double 'Maximum change in Memberships previous step
        Public MaxIters As Integer 'Number of iterations (FCM Output)
        Public Fuzzifier As Double 'Fuzzifier (FCM Output)
        Public Rightspace As Integer 'FCM Text Output Indexes
        Public Color As Integer 'FCM Text Output Color
        Public LineWidth As Integer 'FCM Text Output Line Width
        Public LabelName As String 'FCM Text Output Label Name
        Public RowsPerPlot As Integer 'FCM Text Output Rows Per Plot
        Public XStart As Integer 'FCM Text Output Start of X-axis
        Public XStop As Integer 'FCM Text Output Stop of X-axis

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim temp As New ClusterType
            temp.NumRows = NumRows 'Sample Size
            temp.NumClusters = NumClusters 'Number of Clusters
            temp.MaxRIndex = MaxRIndex 'Row Index of Maximum Distance in Distance Matrix
            temp.MaxCIndex = MaxCIndex 'Column Index of Maximum Distance in Distance Matrix
            temp.Sumsilhouette = Sumsilhouette 'Working Variable
            temp.SumDistance = SumDistance 'Working Variable
            temp.MaxDistance = MaxDistance 'Working Variable
            temp.Eps = Eps 'Epsilon
            temp.ObjFn = ObjFn 'Objective Function
            temp.DistTransform = DistTransform 'Distance Transformation
            temp.FU = FU 'Total in-cluster distance (FCM Output)
            temp.Fu1 = Fu1 'Total in-cluster distance previous step (FCM Output)
            temp.Du = Du 'Maximum change in Memberships
            temp.Du1 = Du1 'Maximum change in Memberships previous step
            temp.MaxIters = MaxIters 'Number of iterations (FCM Output)
            temp.Fuzzifier = Fuzzifier 'Fuzzifier (FCM Output)
            temp.Rightspace = Rightspace 'FCM Text Output Indexes
            temp.Color = Color 'FCM Text Output Color
            temp.LineWidth = LineWidth 'FCM Text Output Line Width
            ' Strings cannot be changed in place, so sharing the same string between the original
            ' and the copy is enough here.
            temp.LabelName = LabelName 'FCM Text Output Label Name
            temp.RowsPerPlot = RowsPerPlot 'FCM Text Output Rows Per Plot
            temp.XStart = XStart 'FCM Text Output Start of X-axis
            temp.XStop = XStop 'FCM Text Output Stop of X-axis

            Return temp

        End Function

    End Structure

    ''' <summary>
    ''' Unlike the other record types, this structure has no Clone. Copying it copies the Object
    ''' slots by reference, so a copy can share objects with the original.
    ''' </summary>
    Public Structure CellInfo
        Dim Alpha As Double
        Dim Beta As Double
        Dim Slot01 As Object
        Dim Slot02 As Object
        Dim Slot03 As Object
        Dim Slot04 As Object
        Dim Slot05 As Object
        Dim Slot06 As Object
        Dim Slot07 As Object
        Dim Slot08 As Object
        Dim Slot09 As Object
        Dim Slot10 As Object
        Dim Slot11 As Object
        Dim Slot12 As Object
        Dim Slot13 As Object
        Dim Slot14 As Object
        Dim Slot15 As Object
        Dim Coefficient1 As Double
        Dim Coefficient2 As Double
        Dim Coefficient3 As Double
        Dim Coefficient4 As Double
        Dim Coefficient5 As Double
        Dim Coefficient6 As Double
        Dim Coefficient7 As Double
        Dim Coefficient8 As Double
        Dim Coefficient9 As Double
        Dim Slot16 As Object
        Dim Slot17 As Object
        Dim Slot18 As Object
        Dim Slot19 As Object
        Dim Slot20 As Object
        Dim Slot21 As Object
        Dim Slot22 As Object
        ''' <summary>The rate summary of a column, as SummaryStatistics computes it.</summary>
        Dim Count, Missing, Sum, TotalExposure, TotalEvents, OverallRate As Double
        Dim Mean, MeanLower, MeanUpper, Median, MedianLower, MedianUpper As Double
        Dim StdDev, StdError, CoefVariation, CoefDispersion, CoefError, Minimum, Maximum, NormalityProb As Double
    End Structure

    Public Structure Block
        Implements ICloneable
        Dim RowCount As Integer
        Dim ColumnCount As Integer
        Dim LayerCount As Integer
        Dim Title As String
        Dim Subtitle As String
        Dim Footer As String
        Dim Caption As String
        Dim RowLabels() As String
        Dim ColumnLabels() As String
        Dim LayerLabels() As String
        Dim Cells(,) As Cell
        ''' <summary>
        ''' Each label array gets one more slot than its count, because ReDim takes an upper bound:
        ''' 3 rows give RowLabels(0 To 3). Any earlier labels and cells are thrown away.
        ''' </summary>
        Public Sub Allocate(ByVal numRows As Integer, ByVal numColumns As Integer, ByVal numLayers As Integer)
            Me.RowCount = numRows
            Me.ColumnCount = numColumns
            Me.LayerCount = numLayers
            ReDim RowLabels(RowCount)
            ReDim ColumnLabels(ColumnCount)
            ReDim LayerLabels(LayerCount)
            If LayerCount > 0 Then
                ' With layers, the layers are stacked down the rows of one 2-D array. For 3 rows,
                ' 4 columns and 2 layers this is Cells(6, 4), which is 7 x 5 cells.
                ReDim Cells(LayerCount * RowCount, ColumnCount)
            Else
                ' When LayerCount is 0 or less, the table is a single plain grid, and LayerCount
                ' is not used for its size.
                ReDim Cells(RowCount, ColumnCount)
            End If

        End Sub
        'ICloneable isn't really supported in VB6, but this helps
        '   when debugging.
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            ' The copy is sized from the real array bounds, not from RowCount or ColumnCount. It
            ' stays right even when the counts and the array disagree. Label or cell arrays that
            ' were never allocated stay Nothing in the copy.
            Dim temp As New Block
            temp.RowCount = RowCount
            temp.ColumnCount = ColumnCount
            temp.LayerCount = LayerCount
            temp.Title = Title
            temp.Subtitle = Subtitle
            temp.Footer = Footer
            temp.Caption = Caption
            If Not RowLabels Is Nothing Then temp.RowLabels = RowLabels.Clone
            If Not ColumnLabels Is Nothing Then temp.ColumnLabels = ColumnLabels.Clone
            If Not LayerLabels Is Nothing Then temp.LayerLabels = LayerLabels.Clone
            If Not Cells Is Nothing Then
                Dim X, Y As Integer
                Dim M, N As Integer
                X = Cells.GetUpperBound(0)
                Y = Cells.GetUpperBound(1)
                ReDim temp.Cells(X, Y)
                For M = 0 To X
                    For N = 0 To Y
                        ' Each cell is copied through its own Clone, so each copy runs through
                        ' Cell.Clone.
                        temp.Cells(M, N) = Cells(M, N).Clone
                    Next N
                Next M
            End If
            Return temp
        End Function
    End Structure

    Public Structure Cell
        Implements System.ICloneable
        Dim Text As String
        Dim Value As Object
        'ICloneable isn't really supported in VB6, but this helps
        '   when debugging.
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim temp As New Cell
            temp.Text = Text
            ' Value is copied by reference. If it holds a reference-type object, the original and
            ' the copy share that object.
            temp.Value = Value
            Return temp
        End Function
        Public Overrides Function ToString() As String
            ' Text can be Nothing, and then ToString returns Nothing, not an empty string.
            ToString = Text
        End Function
    End Structure

    Public Structure Options
        Implements ICloneable
        Dim MaxLevel As Integer
        Dim Levels() As Block
        ''' <summary>
        ''' This gives MaxLevel + 1 blocks. Each new block has no labels or cells until its own
        ''' Allocate is called.
        ''' </summary>
        Public Sub Allocate(ByVal NumElme As Integer)
            MaxLevel = NumElme
            ReDim Levels(MaxLevel)
        End Sub
        'ICloneable isn't really supported in VB6, but this helps
        '   when debugging.
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim temp As New Options
            temp.MaxLevel = MaxLevel
            If Not Levels Is Nothing Then
                Dim NI As Integer
                Dim M As Integer
                ' The copy follows the size of the Levels array, not MaxLevel, so a Levels array
                ' of another size is still copied whole. Blocks that were never allocated copy as
                ' empty blocks.
                NI = Levels.GetUpperBound(0)
                ReDim temp.Levels(NI)
                For M = 0 To NI
                    temp.Levels(M) = Levels(M).Clone
                Next M
            End If
            Return temp
        End Function
    End Structure

    Public Structure MatrixSummary
        Dim Indices() As Integer
        Dim Mean2 As Double
        Dim Matrix(,) As Double
        Dim Total As Double
    End Structure

    Public Structure AnalysisState
        Dim RowCount As Integer
        Dim ColumnCount As Integer
        Dim MinIndex As Integer
        Dim MaxIndex As Integer
        Dim Weights() As Integer
        Dim Summary As CellInfo
        Dim Iterations As Integer
        Dim Assignments() As Integer
        Dim Labels() As String
        Dim Sizes() As Integer
        Dim Seed As Integer
        ''' <summary>Indent of the title lines, in half steps.</summary>
        Dim TitleIndent As Integer
        ''' <summary>
        ''' The buffers are fixed sizes no matter what RowCount or ColumnCount hold. Weights has 3
        ''' elements and the other arrays have 23 (0 To 22). Calling this again clears anything
        ''' already stored in them.
        ''' </summary>
        Public Sub AllocateBuffers()
            ReDim Me.Weights(2)
            ReDim Me.Assignments(22)
            ReDim Me.Labels(22)
            ReDim Me.Sizes(22)
        End Sub
    End Structure

    Public Structure GridSize
        Dim Rows As Integer
        Dim Columns As Integer
        Dim Depth As Integer
        Dim OuterMargin As Integer
        Dim InnerPadding As Integer
    End Structure

    Public Structure OutputSpec
        Implements ICloneable
        Dim Rows As Integer
        Dim Columns As Integer
        Dim Width As Integer
        Dim Height As Integer
        Dim Margin As Integer
        Dim TitleLocation As FENBEFEN.Enums._ItemLoc
        Dim LegendLocation As FENBEFEN.Enums._ItemLoc
        Dim XAxisLocation As FENBEFEN.Enums._ItemLoc
        Dim YAxisLocation As FENBEFEN.Enums._ItemLoc
        Dim HeaderContents As FENBEFEN.Enums._TableContents
        Dim BodyContents As FENBEFEN.Enums._TableContents
        Dim FooterContents As FENBEFEN.Enums._TableContents
        Dim SummaryContents As FENBEFEN.Enums._TableContents
        Dim Decimals As Integer
        Dim Labels() As String
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim temp As New OutputSpec
            temp.Rows = Rows
            temp.Columns = Columns
            temp.Width = Width
            temp.Height = Height
            temp.Margin = Margin
            temp.TitleLocation = TitleLocation
            temp.LegendLocation = LegendLocation
            temp.XAxisLocation = XAxisLocation
            temp.YAxisLocation = YAxisLocation
            temp.HeaderContents = HeaderContents
            temp.BodyContents = BodyContents
            temp.FooterContents = FooterContents
            temp.SummaryContents = SummaryContents
            temp.Decimals = Decimals
            ' If Labels is Nothing, the copy keeps Labels as Nothing, not an empty array. All the
            ' other fields are value types or enums and are copied directly.
            If Not Labels Is Nothing Then
                temp.Labels = Labels.Clone
            End If
            Return temp
        End Function
    End Structure

    Public Structure ReportInfo
        Dim Number As Integer
        Dim Version As Integer
        Dim ReportTitle As String
        Dim Headers() As String
        Dim Notes() As String
        Dim Footnotes() As String
        Dim PageWidth As Integer
        Dim PageHeight As Integer
        Dim PageOffset As Integer
        Dim ColumnIndices() As Integer
    End Structure

    Public Structure CellRange2
        Dim StartRow As Integer
        Dim StartColumn As Integer
        Dim EndRow As Integer
        Dim EndColumn As Integer
        Dim Name As String
    End Structure

    Public Structure SolverOptions
        Dim MaxIterations As Integer
        Dim MinIterations As Integer
        Dim Epsilon As Double
        Dim Tolerance As Double
        Dim Damping As Double
    End Structure

End Module
End Namespace
