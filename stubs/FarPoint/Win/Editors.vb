' Stand-in for an outside library that cannot be had (FarPoint Spread): own code written from this
' program's calls only. The editors the grid shows over check and list cells.
Namespace FarPoint.Win

    Public Enum FocusRectangle
        None = 0
    End Enum

    Public Enum ButtonTextAlign
        TextRightPictureLeft = 0
    End Enum

    ''' <summary>The drop-down list shown over a list cell being edited.</summary>
    Public Class FpCombo
        Inherits DataGridViewComboBoxEditingControl

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
        End Sub
    End Class

    ''' <summary>The check box shown over a check cell being edited; its value is "True" or "False".</summary>
    Public Class FpCheckBox
        Inherits CheckBox
        Implements IDataGridViewEditingControl

        Private _grid As DataGridView
        Private _rowIndex As Integer
        Private _valueChanged As Boolean
        Private _loading As Boolean

        ''' <summary>Shows the cell's state without counting it as a change.</summary>
        Friend Sub LoadState(ByVal state As Boolean)
            _loading = True
            Checked = state
            _loading = False
        End Sub

        Protected Overrides Sub OnCheckedChanged(ByVal e As EventArgs)
            MyBase.OnCheckedChanged(e)
            If _loading Then Return
            _valueChanged = True
            If _grid IsNot Nothing Then _grid.NotifyCurrentCellDirty(True)
        End Sub

        Public Property EditingControlDataGridView As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
            Get
                Return _grid
            End Get
            Set(ByVal value As DataGridView)
                _grid = value
            End Set
        End Property

        Public Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
            Get
                Return Checked.ToString()
            End Get
            Set(ByVal value As Object)
                ' The grid hands back the shown text; the state itself is set from the cell value.
            End Set
        End Property

        Public Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
            Get
                Return _rowIndex
            End Get
            Set(ByVal value As Integer)
                _rowIndex = value
            End Set
        End Property

        Public Property EditingControlValueChanged As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
            Get
                Return _valueChanged
            End Get
            Set(ByVal value As Boolean)
                _valueChanged = value
            End Set
        End Property

        Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
            Get
                Return Cursors.Default
            End Get
        End Property

        Public ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
            Get
                Return False
            End Get
        End Property

        Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
            Font = dataGridViewCellStyle.Font
            BackColor = dataGridViewCellStyle.BackColor
            ForeColor = dataGridViewCellStyle.ForeColor
        End Sub

        Public Function EditingControlWantsInputKey(ByVal keyData As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
            Return keyData = Keys.Space
        End Function

        Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
            Return EditingControlFormattedValue
        End Function

        Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
            _valueChanged = False
        End Sub
    End Class

End Namespace
