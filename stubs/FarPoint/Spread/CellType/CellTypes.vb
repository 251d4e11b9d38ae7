' Stand-in for an outside library that cannot be had (FarPoint Spread): own code written from this
' program's calls only. Cell types are plain objects the sheet reads when text is typed or shown.
Namespace FarPoint.Win.Spread.CellType

    ''' <summary>A kind of cell. Cells of no known kind read typed numbers as Double and keep other text.</summary>
    Public Interface ICellType
    End Interface

    ''' <summary>Typed text is kept as text.</summary>
    Public Class TextCellType
        Implements ICellType
    End Class

    ''' <summary>A check box; the cell holds True or False and shows TextTrue or TextFalse.</summary>
    Public Class CheckBoxCellType
        Implements ICellType
        Private ReadOnly _pictures(3) As Image

        Public Property TextTrue As String
        Public Property TextFalse As String
        ''' <summary>Kept; the grid draws the check text only.</summary>
        Public Property FocusRectangle As FarPoint.Win.FocusRectangle
        ''' <summary>Kept; the grid draws the check text only.</summary>
        Public Property TextAlign As FarPoint.Win.ButtonTextAlign

        ''' <summary>Pictures for the states 0 to 3; kept, the grid draws the check text only.</summary>
        Public Property Picture(ByVal index As Integer) As Image
            Get
                Return _pictures(index)
            End Get
            Set(ByVal value As Image)
                _pictures(index) = value
            End Set
        End Property
    End Class

    ''' <summary>What a list cell holds: the chosen item's text, or its index.</summary>
    Public Enum EditorValue
        Text = 0
        Index = 1
    End Enum

    ''' <summary>A drop-down list of Items.</summary>
    Public Class ComboBoxCellType
        Implements ICellType

        Public Property Items As String()
        Public Property EditorValue As EditorValue
    End Class

    ''' <summary>The text editor the grid shows over a cell being typed into.</summary>
    Public Class GeneralEditor
        Inherits DataGridViewTextBoxEditingControl
    End Class

    ''' <summary>How a header cell is drawn; the grid takes its colours and font from it.</summary>
    Public MustInherit Class HeaderRenderer
        Friend MustOverride ReadOnly Property HeaderBackColor As Color

        Friend Overridable ReadOnly Property HeaderForeColor As Color
            Get
                Return Color.Empty
            End Get
        End Property

        Friend Overridable ReadOnly Property HeaderFont As Font
            Get
                Return Nothing
            End Get
        End Property
    End Class

    Public Class EnhancedColumnHeaderRenderer
        Inherits HeaderRenderer

        Public Property Name As String
        Public Property BackColor As Color
        Public Property ForeColor As Color
        Public Property Font As Font
        ''' <summary>Kept; header text is drawn level and on one line.</summary>
        Public Property TextRotationAngle As Double
        Public Property WordWrap As Boolean
        Public Property RightToLeft As RightToLeft

        Friend Overrides ReadOnly Property HeaderBackColor As Color
            Get
                Return BackColor
            End Get
        End Property

        Friend Overrides ReadOnly Property HeaderForeColor As Color
            Get
                Return ForeColor
            End Get
        End Property

        Friend Overrides ReadOnly Property HeaderFont As Font
            Get
                Return Font
            End Get
        End Property
    End Class

    ''' <summary>Header colours; the grid paints headers in the normal colour, the others are kept.</summary>
    Public Class EnhancedRowHeaderRenderer
        Inherits HeaderRenderer

        Public Property NormalBackgroundColor As Color
        Public Property NormalGridLineColor As Color
        Public Property ActiveBackgroundColor As Color
        Public Property SelectedBackgroundColor As Color
        Public Property SelectedActiveBackgroundColor As Color
        Public Property SelectedGridLineColor As Color
        Public Property WordWrap As Boolean

        Friend Overrides ReadOnly Property HeaderBackColor As Color
            Get
                Return NormalBackgroundColor
            End Get
        End Property
    End Class

End Namespace
