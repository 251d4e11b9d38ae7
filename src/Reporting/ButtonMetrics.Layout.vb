Namespace Reporting
Partial Module ButtonMetrics

    Partial Public Structure ButtonWidthCalculator

        ''' <summary>
        ''' Extra steps CalculateWidth adds after a heading panel (TotalRows), a sub-heading (Top),
        ''' a heading line (Precision), a text box or list (Left), a check box (Right), a radio
        ''' button (Width), a label (Height), a plot button (DecimalPlaces) or an action button
        ''' (SignificantDigits). The layouts set none of them, so each stays 0.
        ''' </summary>
        Public TotalRows, Top, Precision, Left, Right, Width, Height, DecimalPlaces, SignificantDigits As Integer
        ''' <summary>Groups of field numbers kept together in tab order, from 1 to BorderWidth.</summary>
        Public Notes() As TableNote
        Public BorderWidth As Integer
        Private _savedLevel, _markedLevel, _savedPosition As Integer

        ''' <summary>True once a layout has started a tab.</summary>
        Public ReadOnly Property HasHeader As Boolean
            Get
                Return Rows > 0
            End Get
        End Property

        ''' <summary>
        ''' Starts the next tab: its label width (spacing) and control width, and the top its first
        ''' control is measured from (depth). A tab pushed with arrange set is laid out again, once,
        ''' when the panel is shown, so that hidden controls leave no gaps.
        ''' </summary>
        Public Sub Push(ByVal spacing As Integer, ByVal width As Integer, Optional ByVal depth As Integer = 0, Optional ByVal arrange As Boolean = False)
            Rows += 1
            ReDim Preserve CellStyles(Rows)
            With CellStyles(Rows)
                .Spacing = spacing
                .Width = width
                .Depth = depth
                .IsHidden = arrange
                .IsRequired = True
            End With
            Me.Spacing = spacing
            Padding = spacing
            MaxWidth = width
            Columns = depth
            FirstColumn = 25
            HeaderStyle = ButtonCategory.Blank
            StartsNewRow = True
            ShowTotals = False
            IsBold = False
            IsItalic = False
        End Sub

        Public Sub Push(ByVal spacing As Integer, ByVal width As Integer, ByVal arrange As Boolean)
            Push(spacing, width, 0, arrange)
        End Sub

        ''' <summary>Sets the label width (kept by later headings) and the control width; 0 keeps either.</summary>
        Public Sub SetState(ByVal spacing As Integer, ByVal width As Integer)
            If spacing <> 0 Then SetPosition(spacing)
            SetXOffset(width)
        End Sub

        ''' <summary>Sets the label width that this and later headings use.</summary>
        Public Sub SetPosition(ByVal spacing As Integer)
            Me.Spacing = spacing
            Padding = spacing
        End Sub

        ''' <summary>Moves to another column until the next heading: left edge, label width and control width; 0 keeps either.</summary>
        Public Sub SetLevels(ByVal left As Integer, ByVal spacing As Integer, ByVal width As Integer)
            SetYOffset(left)
            If spacing <> 0 Then Padding = spacing
            SetXOffset(width)
        End Sub

        ''' <summary>Controls built after EndScan stay on the row of the one before, until BeginScan.</summary>
        Public Sub EndScan()
            StartsNewRow = False
        End Sub

        Public Sub BeginScan()
            StartsNewRow = True
        End Sub

        ''' <summary>SaveLevel keeps the current top; each RestoreLevel goes back to it for another column.</summary>
        Public Sub SaveLevel()
            _savedLevel = Columns
        End Sub

        Public Sub RestoreLevel()
            Columns = _savedLevel
        End Sub

        ''' <summary>MarkLevel keeps the bottom of a column; ReturnToMark goes back below it.</summary>
        Public Sub MarkLevel()
            _markedLevel = Columns
        End Sub

        Public Sub ReturnToMark()
            Columns = _markedLevel
        End Sub

        ''' <summary>SavePosition keeps the left edge; RestorePosition goes back to it after other columns.</summary>
        Public Sub SavePosition()
            _savedPosition = FirstColumn
        End Sub

        Public Sub RestorePosition()
            FirstColumn = _savedPosition
        End Sub

        ''' <summary>Adds a group of field numbers that the panel keeps in this order when it sorts the tab order.</summary>
        Public Sub AddSequence(ByVal ids() As Integer)
            BorderWidth += 1
            ReDim Preserve Notes(BorderWidth)
            Notes(BorderWidth).Ids = ids
        End Sub

    End Structure

End Module
End Namespace
