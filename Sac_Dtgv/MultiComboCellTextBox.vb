' Serves as the in-cell editor for DgvMCboTextBoxCell, built on the Sac_Cbo combo control; the
' cell copies its column's settings onto it before each edit. The grid reads the edited value
' straight from Text. Each selection change writes the chosen index into the current cell's
' tooltip and marks the cell dirty so the grid will commit it. Key handling records whether Up or
' Down was the last key seen, and under Mono the grid's key-up is forwarded here.
Imports Sac_Cbo
Public Class MultiComboCellTextBox
    Inherits Sac_Cbo.Sac_Cbo
    Implements IDataGridViewEditingControl
    ''' <summary>
    ''' Public flags: _keydown is True when the last key offered by the grid was Up or Down, and
    ''' _MouseClick is cleared on every key.
    ''' </summary>
    Public _keydown As Boolean = False
    Public _MouseClick As Boolean = False
    Public FormActive As Form

    Public ownerCell As DgvMCboTextBoxCell = Nothing
    Private _dataGridView As DataGridView
    Private _rowIndex As Integer
    Private _valueChanged As Boolean

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub ApplyCellStyleToEditingControl(dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        MyBase.FlatStyle = FlatStyle.Standard
        Me.BackColor = dataGridViewCellStyle.BackColor
        Me.Font = dataGridViewCellStyle.Font
        Me.ForeColor = dataGridViewCellStyle.ForeColor
        ' FormActive takes the base's _Form_Kichhoat value as it stands when the style is applied.
        FormActive = MyBase._Form_Kichhoat
    End Sub

    Public Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return _dataGridView
        End Get
        Set(value As DataGridView)
            ' Mono's grid hands only key-down and key-press on to its editor and raises the key-up
            ' on itself, so under Mono the grid's key-up is passed on to this editor.
            If _dataGridView IsNot Nothing Then RemoveHandler _dataGridView.KeyUp, AddressOf DataGridView_KeyUp
            ' The handler is removed from the previous grid before switching, so a grid the editor
            ' has left no longer forwards key-ups to it.
            _dataGridView = value
            If value IsNot Nothing AndAlso Type.GetType("Mono.Runtime") IsNot Nothing Then AddHandler value.KeyUp, AddressOf DataGridView_KeyUp
        End Set
    End Property

    ''' <summary>
    ''' Forwards only while this control is the grid's active editor, so key-ups on the grid outside
    ''' this edit are ignored.
    ''' </summary>
    Private Sub DataGridView_KeyUp(sender As Object, e As KeyEventArgs)
        If _dataGridView.EditingControl Is Me Then OnKeyUp(e)
    End Sub

    Public Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return Me.Text
        End Get
        Set(value As Object)
            Me.Text = CType(value, String)
        End Set
    End Property

    Public Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return _rowIndex
        End Get
        Set(value As Integer)
            _rowIndex = value
        End Set
    End Property

    Public Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return _valueChanged
        End Get
        Set(value As Boolean)
            _valueChanged = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True for every key, so the grid leaves all keys to the combo while this editor is
    ''' active; the only side effect is updating the two flags.
    ''' </summary>
    Public Function EditingControlWantsInputKey(key As Keys, dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        Select Case key
            Case Keys.Up, Keys.Down
                _keydown = True
            Case Else
                _keydown = False
        End Select
        _MouseClick = False
        Return True
    End Function

    Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return Me.Cursor
        End Get
    End Property

    Public Function GetEditingControlFormattedValue(context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return Me.Text
    End Function

    ' Implements the 
    '    IDataGridViewEditingControl.PrepareEditingControlForEdit method.
    Public Sub PrepareEditingControlForEdit(selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
        'Nothing to prepare

    End Sub

    ''' <summary>
    ''' The grid does not move or resize the editor when its value changes.
    ''' </summary>
    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' With a non-empty _Noidung_Taomoi the stored index is shifted down by one, so SelectedIndex 3
    ''' writes "2" to the tooltip, and "3" otherwise. Marking the cell dirty and setting
    ''' _valueChanged lets the grid commit the change. Any exception, such as there being no current
    ''' cell, is dropped after the base event has run.
    ''' </summary>
    Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
        MyBase.OnSelectedIndexChanged(e)
        Try

            If MyBase._Noidung_Taomoi <> "" Then
                _dataGridView.CurrentCell.ToolTipText = CStr(MyBase.SelectedIndex - 1)
            Else
                _dataGridView.CurrentCell.ToolTipText = CStr(MyBase.SelectedIndex)
            End If

            _dataGridView.NotifyCurrentCellDirty(True)

            Me._valueChanged = True
        Catch ex As Exception

        End Try


    End Sub

End Class
