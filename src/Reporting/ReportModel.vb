Namespace Reporting
''' <summary>
''' Records of the plot, design and fit reports. A module, so the files that use them name them
''' without a prefix.
''' </summary>
Partial Module ReportModel

    ''' <summary>
    ''' Which residual column a Deming plot series shows; 0 is none.
    ''' </summary>
    Public Enum ColumnKind
        None = 0
        First = 1
        Second = 2
        Third = 3
        Fourth = 4
        Fifth = 5
    End Enum

    ''' <summary>
    ''' One row of a fit or plot: its values, weight and diagnostics. The Poisson fits and the forest
    ''' plot rows use different parts of it.
    ''' </summary>
    <Serializable()> Public Structure DataPoint
        Dim Deviation As Double
        Dim Dispersion As Double
        Dim Flags As Integer
        Dim Gamma As Double
        Dim Gradient As Double
        Dim High As Double
        Dim Ids() As Integer
        Dim Index As Integer
        Dim Leverage As Double
        Dim Low As Double
        Dim Mean As Double
        Dim Probe As Integer
        Dim Quality As Integer
        Dim Rank As Integer
        Dim Scale As Double
        Dim Sequence As String
        Dim Shrinkage As Double
        Dim Steps As Integer
        Dim Targets() As Double
        Dim Tolerance As Double
        Dim Values2() As Double
        Dim Weight As Double
    End Structure

    ''' <summary>
    ''' Settings of the density traces of a box plot, like HistoParmsStructure for its histograms.
    ''' </summary>
    <Serializable()> Public Structure DensityParmsStructure : Implements ICloneable
        Dim Active As Integer
        Dim Border As ScatterPlots.LineType
        Dim Fill As ScatterPlots.FillGroupsStructure
        Dim IntWidthMethod As Integer
        Dim IntWidthPctRange As Double
        Dim NumCalcPoints As Integer
        Dim PercentWidth As Integer
        Dim Shape As Integer
        Dim ShowBorder As Integer
        Dim ShowDensity As Integer
        Dim ShowFill As Integer
        Dim SmoothMethod As Integer
        Dim Version As Integer

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim copy As DensityParmsStructure = Me
            copy.Border = CType(Border.Clone, ScatterPlots.LineType)
            copy.Fill = CType(Fill.Clone, ScatterPlots.FillGroupsStructure)
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' State of an optimal design search: the model, the candidate set and the blocks.
    ''' </summary>
    <Serializable()> Public Structure ModelState
        Dim AdditionCount As Integer
        Dim BlockSizes() As Integer
        Dim CandidatesPerBlock As Integer
        Dim Combinations(,) As Integer
        Dim DeletionCount As Integer
        Dim Determinants() As Double
        Dim ErrorMessage As String
        Dim Factors() As FactorEntry
        Dim GenerateCandidates As Integer
        Dim Intercept As Integer
        Dim MaxOrder As Integer
        Dim NumBlocks As Integer
        Dim NumCandidates As Integer
        Dim NumCombinations As Integer
        Dim NumFactors As Integer
        Dim NumForced As Integer
        Dim NumForcedBlocks As Integer
        Dim NumInputCandidates As Integer
        Dim NumInputRows As Integer
        Dim NumParameters As Integer
        Dim NumRuns As Integer
        Dim NumScaledFactors As Integer
        Dim NumStarts As Integer
        Dim NumTerms As Integer
        Dim Terms() As TermEntry

        ''' <summary>
        ''' One factor of the model: its name, whether it is categorical (Count 1) and its number of
        ''' levels or highest power (Index).
        ''' </summary>
        Public Structure FactorEntry
            Dim Count As Integer
            Dim Index As Integer
            Dim Name As String
            Dim Values() As Double
        End Structure

        ''' <summary>
        ''' One model term: its text, the number of factors in it (Version) and their numbers and names.
        ''' </summary>
        Public Structure TermEntry
            Dim ColumnNames() As String
            Dim Title As String
            Dim Version As Integer
            Dim Widths() As Integer
        End Structure
    End Structure

    ''' <summary>
    ''' Which column a Deming plot series is drawn over.
    ''' </summary>
    Public Enum PlotAxis
        Zero = 0
        One = 1
        Two = 2
        Three = 3
        Four = 4
        Five = 5
    End Enum

    ''' <summary>
    ''' How much a proportion interval report prints.
    ''' </summary>
    Public Enum PrintMode
        Extended = 1
    End Enum

    ''' <summary>
    ''' Reads and writes a plain value file, one value to a line. Numbers are written in invariant
    ''' form, enumerations as their numbers, so the Read methods give back what Write stored.
    ''' </summary>
    Public Class FileListReader
        Private _reader As IO.StreamReader
        Private _writer As IO.StreamWriter

        ''' <summary>True while a file is open.</summary>
        Public ReadOnly Property IsOpen As Boolean
            Get
                Return _reader IsNot Nothing OrElse _writer IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Opens fileName for reading or writing; with append set, writing adds to the end. Returns
        ''' False when the file cannot be opened.
        ''' </summary>
        Public Function Open(ByVal mode As FileHelper.FileMode, ByVal fileName As String, ByVal append As Boolean) As Boolean
            Close()
            Try
                If mode = FileHelper.FileMode.Input Then
                    _reader = New IO.StreamReader(fileName, Text.Encoding.UTF8)
                Else
                    _writer = New IO.StreamWriter(fileName, append, Text.Encoding.UTF8)
                End If
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>Closes the open file, if any. Returns False when nothing was open.</summary>
        Public Function Close() As Boolean
            Dim wasOpen As Boolean = IsOpen
            If _reader IsNot Nothing Then _reader.Dispose()
            If _writer IsNot Nothing Then _writer.Dispose()
            _reader = Nothing
            _writer = Nothing
            Return wasOpen
        End Function

        Public Sub Write(ByVal value As Object)
            If value Is Nothing Then
                _writer.WriteLine("")
            ElseIf TypeOf value Is [Enum] Then
                _writer.WriteLine(System.Convert.ToInt64(value).ToString(Globalization.CultureInfo.InvariantCulture))
            Else
                _writer.WriteLine(System.Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
            End If
        End Sub

        Public Sub WriteValue(ByVal value As Object)
            Write(value)
        End Sub

        ''' <summary>The next line; an empty string at the end of the file.</summary>
        Public Function ReadString() As String
            Dim line As String = _reader.ReadLine()
            Return If(line, "")
        End Function

        Public Function ReadInteger() As Integer
            Return Integer.Parse(ReadString(), Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Function ReadBoolean() As Boolean
            Return Boolean.Parse(ReadString())
        End Function

        ''' <summary>True when no line is left to read.</summary>
        Public Function AtEnd() As Boolean
            Return _reader.Peek() = -1
        End Function

        Public Function ReadLine() As String
            Return ReadString()
        End Function

        ''' <summary>Moves the open file to offset bytes from origin; the next read starts there.</summary>
        Public Sub Seek(ByVal offset As Long, ByVal origin As IO.SeekOrigin)
            If _reader IsNot Nothing Then
                _reader.BaseStream.Seek(offset, origin)
                _reader.DiscardBufferedData()
            Else
                _writer.Flush()
                _writer.BaseStream.Seek(offset, origin)
            End If
        End Sub

        ''' <summary>Writes a record whole (serialized) at the end of the file opened for writing.</summary>
        Public Sub WriteRecord(Of T)(ByVal record As T)
            Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            formatter.Serialize(_writer.BaseStream, record)
        End Sub

        ''' <summary>Reads the next record, stored whole (serialized) in the file, into record.</summary>
        Public Sub ReadRecord(Of T)(ByRef record As T)
            record = CType(New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Deserialize(_reader.BaseStream), T)
        End Sub
    End Class

    ''' <summary>
    ''' Reads model terms from the specification text of a regression or design search.
    ''' </summary>
    Partial Public Class StringScanner

        ''' <summary>
        ''' Reads the term list names(row, column) of a rational model into codes(variable, term), the
        ''' power of each predictor in each term, and their number into termCount. A term is written
        ''' as letters U, V, W, X for predictors 1 to 4 (Chr(84 + i), as the reports print them),
        ''' each followed by its power when above 1, lowercase for a negative power: "U2v" is U^2 / V.
        ''' "^" and "*" may stand inside a term; spaces, commas, semicolons and "+" part terms. The
        ''' last slot of varNos is the response; a letter beyond the predictors, of a predictor not
        ''' chosen (varNos 0), or more than maxTerms terms sets errorText to label and the term.
        ''' </summary>
        Public Sub ParseDesign(ByVal maxTerms As Integer, ByVal column As Integer, ByVal row As Integer, ByVal varNos() As Integer, ByVal names(,) As String, ByVal label As String, ByRef termCount As Integer, ByRef codes(,) As Integer, ByRef errorText As String)
            Dim numPredictors As Integer = varNos.GetUpperBound(0) - 1
            Dim terms() As String = If(names(row, column), "").Split({" "c, ","c, ";"c, "+"c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            termCount = 0
            ReDim codes(varNos.GetUpperBound(0), terms.Length)
            For Each term As String In terms
                termCount += 1
                If termCount > maxTerms Then
                    errorText = label & term
                    Exit Sub
                End If
                Dim position As Integer = 0
                Do While position < term.Length
                    Dim letter As Char = term(position)
                    position += 1
                    If letter = "^"c OrElse letter = "*"c Then Continue Do
                    Dim variable As Integer = AscW(Char.ToUpperInvariant(letter)) - 84
                    If variable < 1 OrElse variable > numPredictors OrElse varNos(variable) <= 0 Then
                        errorText = label & term
                        Exit Sub
                    End If
                    Do While position < term.Length AndAlso term(position) = "^"c
                        position += 1
                    Loop
                    Dim digits As Integer = position
                    Do While position < term.Length AndAlso Char.IsDigit(term(position))
                        position += 1
                    Loop
                    Dim power As Integer = If(position > digits, CInt(term.Substring(digits, position - digits)), 1)
                    codes(variable, termCount) += If(Char.IsLower(letter), -power, power)
                Loop
            Next
        End Sub

        ''' <summary>The term list reader under the name the rational regression calls.</summary>
        Public Sub ReadTerms(ByVal maxTerms As Integer, ByVal column As Integer, ByVal row As Integer, ByVal varNos() As Integer, ByVal names(,) As String, ByVal label As String, ByRef termCount As Integer, ByRef codes(,) As Integer, ByRef errorText As String)
            ParseDesign(maxTerms, column, row, varNos, names, label, termCount, codes, errorText)
        End Sub
    End Class

    ''' <summary>
    ''' Undo entry for a change of the filters of a variable: the filter and advanced filter it is
    ''' given, beside those it had. FirstChanged and SecondChanged tell which of the two differ.
    ''' </summary>
    Partial Public Class ViewportUndo
        Inherits FarPoint.Win.Spread.UndoRedo.UndoAction
        Private ReadOnly _varNo As Integer
        Private ReadOnly _before As ImportModels.VarInfoType
        Private ReadOnly _after As ImportModels.VarInfoType
        Public ReadOnly FirstChanged As Boolean
        Public ReadOnly SecondChanged As Boolean

        Public Sub New(ByVal varNo As Integer, ByVal filter As String, ByVal advancedFilter As String)
            _varNo = varNo
            CellWriter.GetVarInfo(ImportModels.ChartColumnCodes.Filter, varNo, _before)
            _after = _before
            _after.Filter = filter
            _after.AdvancedFilter = advancedFilter
            FirstChanged = _before.Filter <> filter
            SecondChanged = _before.AdvancedFilter <> advancedFilter
        End Sub

        Public Overrides Function PerformUndoAction(ByVal sender As Object) As Boolean
            Return Apply(_after)
        End Function

        Protected Overrides Function SaveUndoState() As Boolean
            Return True
        End Function

        Public Overrides Function Undo(ByVal sender As Object) As Boolean
            Return Apply(_before)
        End Function

        Private Function Apply(ByVal info As ImportModels.VarInfoType) As Boolean
            CellWriter.PutVarInfo(ImportModels.ChartColumnCodes.Filter, _varNo, info)
            CellWriter.PutVarInfo(ImportModels.ChartColumnCodes.AdvancedFilter, _varNo, info)
            Return True
        End Function
    End Class

End Module
End Namespace
