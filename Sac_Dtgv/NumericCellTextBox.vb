' Serves as the in-cell editor for DgvTextBoxCell, built on the Sac_Txt_Number text box. The cell
' copies _Masudung onto it and sets its text, and ApplyCellStyleToEditingControl reloads the
' stored cell value; both set _valueChanged around the write so that loading does not count as a
' change. The first real text change in an edit sets _valueChanged and marks the current cell
' dirty, and the grid reads the value back as the control's Text.
Imports Sac_Txt.Sac_Txt_Number
Friend Class NumericCellTextBox
    Inherits Sac_Txt_Number
    Implements IDataGridViewEditingControl
    Public ownerCell As DgvTextBoxCell = Nothing
    Private _dataGridView As DataGridView
    Private _rowIndex As Integer
    Private _valueChanged As Boolean

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub ApplyCellStyleToEditingControl(dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle) Implements System.Windows.Forms.IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        Me.BackColor = dataGridViewCellStyle.BackColor
        Me.Font = dataGridViewCellStyle.Font
        Me.ForeColor = dataGridViewCellStyle.ForeColor
        MyBase.BorderStyle = BorderStyle.None
        ' CType throws when the current cell is not a DgvTextBoxCell, so this editor must only be
        ' hosted by that cell type. Nothing and DBNull give empty text. The stored value is shown
        ' only until the user changes the text, and showing it does not mark the cell dirty.
        Dim cell As DgvTextBoxCell = CType(_dataGridView.CurrentCell, DgvTextBoxCell)
        If cell IsNot Nothing AndAlso Not _valueChanged Then
            _valueChanged = True
            Me.Text = Convert.ToString(cell.Value)
            _valueChanged = False
        End If
    End Sub

    Public Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return _dataGridView
        End Get
        Set(value As DataGridView)
            _dataGridView = value
        End Set
    End Property

    Public Overridable Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            ' The formatted value is always the current text, whatever context is asked for.
            Return GetEditingControlFormattedValue(DataGridViewDataErrorContexts.Formatting)
        End Get
        Set(value As Object)
            Me.Text = DirectCast(value, String)
        End Set
    End Property

    Public Overridable Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return _rowIndex
        End Get
        Set(value As Integer)
            _rowIndex = value
        End Set
    End Property

    Public Overridable Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return _valueChanged
        End Get
        Set(value As Boolean)
            _valueChanged = value
        End Set
    End Property

    ''' <summary>
    ''' Masking with Keys.KeyCode drops modifiers, so Shift+Left counts as Left. The caret and
    ''' Delete keys listed stay in the text box; any other key goes to the grid when the grid wants
    ''' it and to the text box otherwise.
    ''' </summary>
    Public Overridable Function EditingControlWantsInputKey(keyData As Keys, dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        ' Let the text box handle the keys listed.
        Select Case keyData And Keys.KeyCode
            Case Keys.Left, Keys.Up, Keys.Down, Keys.Right,
                 Keys.Home, Keys.End, Keys.Delete
                Return True

            Case Else
                Return Not dataGridViewWantsInputKey
        End Select
    End Function

    Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return Me.Cursor
        End Get
    End Property

    ''' <summary>
    ''' If reading the base Text throws, the grid gets "" instead of the exception.
    ''' </summary>
    Public Function GetEditingControlFormattedValue(context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Dim formattedValue As Object
        Try
            formattedValue = MyBase.Text
        Catch ex As Exception
            formattedValue = ""

        End Try

        Return formattedValue

    End Function

    ' Implements the 
    '    IDataGridViewEditingControl.PrepareEditingControlForEdit method.
    Public Overridable Sub PrepareEditingControlForEdit(selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
        ' With selectAll the whole text is selected for overwriting; otherwise the caret goes to
        ' the end of the text, for example position 4 for "1250".
        Select Case selectAll
            Case True
                MyBase.SelectAll()
            Case Else
                MyBase.SelectionStart = Me.Text.Length
        End Select
    End Sub

    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Only the first change reports to the grid. Later changes see _valueChanged already True and
    ''' skip the call until the flag is cleared again, which is also how the guarded text loads
    ''' avoid marking the cell dirty.
    ''' </summary>
    Private Sub NotifyDataGridViewOfValueChange()
        If Not _valueChanged Then
            _valueChanged = True
            _dataGridView.NotifyCurrentCellDirty(True)
        End If
    End Sub

    ''' <summary>
    ''' The grid is told the cell is dirty before the base raises TextChanged to its subscribers.
    ''' </summary>
    Protected Overrides Sub OnTextChanged(e As EventArgs)
        NotifyDataGridViewOfValueChange()
        MyBase.OnTextChanged(e)
    End Sub

End Class
