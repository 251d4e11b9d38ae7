' Turns a range of data rows into a subgroup table for a control chart, with one Matrix row per
' subgroup. ComputeSubgroupSizes walks the rows first to set Mode, the subgroup count, and, when
' subgroups come from an identifier variable, the largest subgroup size. FillSubgroupTable then
' uses those two values to size Matrix and walks the same rows again to fill it. Both passes use
' only rows that FilterEngine allows and QXValid accepts, and they share the class fields
' [Option], IsValid, IsActive and Mode. Along the way, segment bounds held as source row numbers
' are rewritten as subgroup row numbers in Matrix.
Option Strict Off
Option Explicit On

Namespace Reporting

  Partial Friend NotInheritable Class ControlChartBuilder2


    ''' <summary>
    ''' With SubgroupType 0, a subgroup is a run of consecutive rows sharing the same identifier
    ''' text, so an identifier that reappears after a different one starts a new subgroup.
    ''' Otherwise, subgroups are fixed blocks of SubgroupSize active rows.
    ''' </summary>
    Private Sub ComputeSubgroupSizes()

      Dim Mn As Integer
      Dim MaxSubgroupSize As Integer
      Dim SgIdent As Object
      Dim SgIdentHold As Object
      Dim ValueType1 As DataTypes.ValueType
      ValueType1.VarNo = _chartParams.SubgroupVar
      ValueType1.InternalType = FENBEFEN.Enums._InternalType.Text

      ' IsValid True marks that no subgroup has started yet. It flips to False at the first active
      ' row with a non-empty identifier.
      IsValid = True

      'find out what the subgroup sizes are - the max subgroup size
      If _chartParams.SubgroupType = 0 Then
        _chartParams.SubgroupSize = 0
        For [Option] = _chartParams.First To _chartParams.Last
          If FilterEngine.IsRowAllowed([Option]) Then
            IsActive = QXValid([Option])
            If IsActive Then
              ' A first active row with an empty identifier leaves IsValid True, so the next
              ' active row is tried as the start again.
              If IsValid Then
                Mn = 1
                MaxSubgroupSize = 1
                ValueType1.Row = [Option]
                SgIdent = CellWriter.GetValue(ValueType1)
                SgIdentHold = CellWriter.GetValue(ValueType1)

                If SgIdent <> "" Then
                  IsValid = False
                End If

                Mode = 1
              Else
                ValueType1.Row = [Option]
                SgIdent = CellWriter.GetValue(ValueType1)

                ' Rows with an empty identifier are skipped without ending the current run or
                ' changing SgIdentHold.
                If SgIdent <> "" Then
                  If SgIdent = SgIdentHold Then
                    Mn = Mn + 1
                    If Mn > MaxSubgroupSize Then MaxSubgroupSize = Mn
                  Else
                    Mn = 1
                    Mode = Mode + 1
                  End If
                  SgIdentHold = SgIdent
                End If
              End If
            End If
          End If
        Next [Option]
        ' MaxSubgroupSize is the longest run: identifiers A,A,B,B,B,C give 3, with Mode 3. With no
        ' active rows it is 0.
        _chartParams.SubgroupSize = MaxSubgroupSize
      Else

        ' Mode ends as active rows divided by SubgroupSize, rounded up. With SubgroupSize 5 and 12
        ' active rows, Mn wraps at the 6th and 11th rows, giving Mode 3. With no active rows, Mode
        ' is still 1.
        Mn = 0
        Mode = 1

        For [Option] = _chartParams.First To _chartParams.Last
          If FilterEngine.IsRowAllowed([Option]) Then
            IsActive = QXValid([Option])

            If IsActive Then
              Mn = Mn + 1
              If Mn > _chartParams.SubgroupSize Then
                Mn = 1
                Mode = Mode + 1
              End If
            End If
          End If
        Next [Option]
      End If

    End Sub

    ''' <summary>
    ''' Relies on Mode and SubgroupSize as left by ComputeSubgroupSizes, since they set the Matrix
    ''' bounds. Column SubgroupSize+1 holds the label and SubgroupSize+2 the point label, each read
    ''' from the first row of its subgroup.
    ''' </summary>
    Private Sub FillSubgroupTable()

      Dim SgIdent As Object
      Dim SgIdentHold As Object
      Dim R1 As Integer
      Dim Mn As Integer
      Dim j As Integer
      Dim LabelT As DataTypes.ValueType
      Dim PointLabelT As DataTypes.ValueType
      Dim ValueType1 As DataTypes.ValueType
      ValueType1.VarNo = _chartParams.SubgroupVar
      ValueType1.InternalType = FENBEFEN.Enums._InternalType.Text

      Dim ValueType2 As DataTypes.ValueType
      ValueType2.VarNo = _chartParams.RespVar
      ValueType2.InternalType = FENBEFEN.Enums._InternalType.Numeric

      If _chartParams.LabelVar > 0 Then
        ReDim Matrix(Mode, _chartParams.SubgroupSize + 1)
        LabelT.VarNo = _chartParams.LabelVar
        LabelT.InternalType = FENBEFEN.Enums._InternalType.Text
      End If

      If _chartParams.PointLabelVar > 0 Then
        ' Each ReDim starts a fresh array, so when a point label is used this +2 shape replaces
        ' the one above and still keeps a column for the label.
        ReDim Matrix(Mode, _chartParams.SubgroupSize + 2)
        PointLabelT.VarNo = _chartParams.PointLabelVar
        PointLabelT.InternalType = FENBEFEN.Enums._InternalType.Text
      End If

      If _chartParams.LabelVar <= 0 And _chartParams.PointLabelVar <= 0 Then
        ReDim Matrix(Mode, _chartParams.SubgroupSize)
      End If

      IsValid = True


      ' Must come before any RecordRowInSegments call, which reads the held source bounds and
      ' fills the cleared ones.
      BackupSegmentRows()
      OptionCode = 0

      If _chartParams.SubgroupType = 0 Then

        For [Option] = _chartParams.First To _chartParams.Last
          If FilterEngine.IsRowAllowed([Option]) Then
            IsActive = QXValid([Option])

            If IsActive Then
              If IsValid Then
                ValueType1.Row = [Option]
                ValueType2.Row = [Option]
                SgIdent = CellWriter.GetValue(ValueType1)
                SgIdentHold = CellWriter.GetValue(ValueType1)

                If SgIdent <> "" Then
                  IsValid = False
                  R1 = 1
                  Mn = 1
                  Matrix(R1, Mn) = CellWriter.GetValue(ValueType2)
                  RecordRowInSegments(R1)

                  If _chartParams.LabelVar > 0 Then
                    LabelT.Row = [Option]
                    Matrix(R1, _chartParams.SubgroupSize + 1) = CellWriter.GetValue(LabelT)
                  End If

                  If _chartParams.PointLabelVar > 0 Then
                    PointLabelT.Row = [Option]
                    Matrix(R1, _chartParams.SubgroupSize + 2) = CellWriter.GetValue(PointLabelT)
                  End If

                End If
              Else
                ValueType1.Row = [Option]
                ValueType2.Row = [Option]
                SgIdent = CellWriter.GetValue(ValueType1)
                If SgIdent <> "" Then
                  If SgIdent = SgIdentHold Then
                    Mn = Mn + 1
                    Matrix(R1, Mn) = CellWriter.GetValue(ValueType2)
                    RecordRowInSegments(R1)

                  Else

                    ' A run shorter than SubgroupSize gets -1.7E+308 in its unused cells before
                    ' the next subgroup row starts. With SubgroupSize 4, a run of 2 fills columns
                    ' 3 and 4.
                    If Mn < _chartParams.SubgroupSize Then
                      For j = Mn + 1 To _chartParams.SubgroupSize
                        Matrix(R1, j) = -1.7E+308
                      Next j

                      Mn = 1
                      R1 = R1 + 1
                      Matrix(R1, Mn) = CellWriter.GetValue(ValueType2)
                      RecordRowInSegments(R1)

                    Else
                      Mn = 1
                      R1 = R1 + 1
                      Matrix(R1, Mn) = CellWriter.GetValue(ValueType2)
                      RecordRowInSegments(R1)

                    End If

                    If _chartParams.LabelVar > 0 Then
                      LabelT.Row = [Option]
                      Matrix(R1, _chartParams.SubgroupSize + 1) = CellWriter.GetValue(LabelT)

                    End If

                    If _chartParams.PointLabelVar > 0 Then
                      PointLabelT.Row = [Option]
                      Matrix(R1, _chartParams.SubgroupSize + 2) = CellWriter.GetValue(PointLabelT)
                    End If

                  End If
                  SgIdentHold = SgIdent
                Else
                  ' Active rows with an empty identifier still count toward the segment of the
                  ' current subgroup.
                  RecordRowInSegments(R1)
                End If
              End If
            End If
          Else
            ' Rows rejected by the filter are recorded against the current subgroup too. Before
            ' the first subgroup R1 is 0, which leaves segment bounds unchanged.
            RecordRowInSegments(R1)
          End If
        Next [Option]

      Else

        R1 = 1
        Mn = 0

        For [Option] = _chartParams.First To _chartParams.Last
          If FilterEngine.IsRowAllowed([Option]) Then
            IsActive = QXValid([Option])

            If IsActive Then

              Mn = Mn + 1
              ' The first subgroup's labels are read here from its first active row, because the
              ' wrap below only fires for later subgroups.
              If R1 = 1 And Mn = 1 Then
                If _chartParams.LabelVar > 0 Then
                  LabelT.Row = [Option]
                  Matrix(R1, _chartParams.SubgroupSize + 1) = CellWriter.GetValue(LabelT)

                End If

                If _chartParams.PointLabelVar > 0 Then
                  PointLabelT.Row = [Option]
                  Matrix(R1, _chartParams.SubgroupSize + 2) = CellWriter.GetValue(PointLabelT)
                End If

              End If
              ' Mn passing SubgroupSize starts the next Matrix row, with this row as its first
              ' value and its label source.
              If Mn > _chartParams.SubgroupSize Then
                R1 = R1 + 1
                Mn = 1

                If _chartParams.LabelVar > 0 Then
                  LabelT.Row = [Option]
                  Matrix(R1, _chartParams.SubgroupSize + 1) = CellWriter.GetValue(LabelT)

                End If

                If _chartParams.PointLabelVar > 0 Then
                  PointLabelT.Row = [Option]
                  Matrix(R1, _chartParams.SubgroupSize + 2) = CellWriter.GetValue(PointLabelT)
                End If

              End If
              ValueType2.Row = [Option]
              Matrix(R1, Mn) = CellWriter.GetValue(ValueType2)

              RecordRowInSegments(R1)

            End If
          Else
            RecordRowInSegments(R1)
          End If
        Next [Option]

        ' Pads the last, partial block with the -1.7E+308 marker. Blocks before it were filled to
        ' SubgroupSize by the wrap.
        If Mn < _chartParams.SubgroupSize Then
          For j = Mn + 1 To _chartParams.SubgroupSize
            Matrix(R1, j) = -1.7E+308

            RecordRowInSegments(R1)

          Next j
        End If
      End If

    End Sub

    ''' <summary>
    ''' Copies each segment's first and last source rows into the Hold arrays, then ReDims rFirst
    ''' and RLast, which zeroes them. Index 0 is left unused because the loops run from 1. A zero in
    ''' rFirst is later read as not yet set.
    ''' </summary>
    Private Sub BackupSegmentRows()

      Dim R As Integer

      ReDim _chartParams.CalcRows.rFirstHold(_chartParams.CalcRows.NumSegments)
      ReDim _chartParams.CalcRows.RLastHold(_chartParams.CalcRows.NumSegments)

      For R = 1 To _chartParams.CalcRows.NumSegments
        _chartParams.CalcRows.rFirstHold(R) = _chartParams.CalcRows.rFirst(R)
        _chartParams.CalcRows.RLastHold(R) = _chartParams.CalcRows.RLast(R)
      Next R
      ReDim _chartParams.ChartRows.rFirstHold(_chartParams.ChartRows.NumSegments)
      ReDim _chartParams.ChartRows.RLastHold(_chartParams.ChartRows.NumSegments)

      For R = 1 To _chartParams.ChartRows.NumSegments
        _chartParams.ChartRows.rFirstHold(R) = _chartParams.ChartRows.rFirst(R)
        _chartParams.ChartRows.RLastHold(R) = _chartParams.ChartRows.RLast(R)
      Next R

      ReDim _chartParams.CalcRows.rFirst(_chartParams.CalcRows.NumSegments)
      ReDim _chartParams.CalcRows.RLast(_chartParams.CalcRows.NumSegments)
      ReDim _chartParams.ChartRows.rFirst(_chartParams.ChartRows.NumSegments)
      ReDim _chartParams.ChartRows.RLast(_chartParams.ChartRows.NumSegments)
    End Sub

    ''' <summary>
    ''' Maps the current source row, read from the shared [Option] field, onto subgroup row R1 for
    ''' every segment whose held range contains it. The first hit sets rFirst, and later hits only
    ''' raise RLast. Take a segment over source rows 10 to 25, with fixed subgroups of 5 and every
    ''' row active from row 1: it ends with rFirst 2 and RLast 5.
    ''' </summary>
    Private Sub RecordRowInSegments(ByVal R1 As Integer)

      Dim j As Integer

      For j = 1 To _chartParams.CalcRows.NumSegments
        If [Option] >= _chartParams.CalcRows.rFirstHold(j) And [Option] <= _chartParams.CalcRows.RLastHold(j) Then
          If _chartParams.CalcRows.rFirst(j) = 0 Then
            _chartParams.CalcRows.rFirst(j) = R1
          End If
          If R1 > _chartParams.CalcRows.RLast(j) Then
            _chartParams.CalcRows.RLast(j) = R1


          End If
        End If
      Next j

      For j = 1 To _chartParams.ChartRows.NumSegments
        If [Option] >= _chartParams.ChartRows.rFirstHold(j) And [Option] <= _chartParams.ChartRows.RLastHold(j) Then
          If _chartParams.ChartRows.rFirst(j) = 0 Then
            _chartParams.ChartRows.rFirst(j) = R1
          End If
          If R1 > _chartParams.ChartRows.RLast(j) Then
            _chartParams.ChartRows.RLast(j) = R1
          End If
        End If
      Next j
    End Sub
  End Class
End Namespace
