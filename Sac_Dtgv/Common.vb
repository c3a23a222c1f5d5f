' Defines two custom DataGridView column types, each pairing a column that carries editor settings
' with a text-box cell whose EditType names the editor control the grid hosts while a cell is
' edited. When editing begins, the cell reads its owning column's settings, copies them onto the
' editor and then loads the cell's text into it, so settings changed on the column apply from the
' next edit on. DgvMulCom feeds a MultiComboCellTextBox with a DataTable, column indexes, colours
' and line options, while NumericColumn feeds a NumericCellTextBox with one value. Both columns
' override Clone so their own settings survive when the grid copies columns.
Imports System.ComponentModel
Imports Sac_Cbo
Imports Sac_Txt

''' <summary>
''' Cell for DgvMulCom columns: it stores plain strings and edits them through a
''' MultiComboCellTextBox.
''' </summary>
Public Class DgvMCboTextBoxCell
    Inherits DataGridViewTextBoxCell

    ''' <summary>
    ''' The grid creates or reuses an editor of this type for the cell, which is why the cast in
    ''' InitializeEditingControl matches for this cell.
    ''' </summary>
    Public Overrides ReadOnly Property EditType() As Type
        Get
            Return GetType(MultiComboCellTextBox)
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType() As Type
        Get
            Return GetType(String)
        End Get
    End Property

    Protected Overrides Sub OnClick(e As DataGridViewCellEventArgs)
        MyBase.OnClick(e)

    End Sub

    ''' <summary>
    ''' New rows start with an empty string instead of Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Turns any cell value into trimmed text: Nothing and DBNull give "", and "  A01 " gives
    ''' "A01".
    ''' </summary>
    Private Function ConvertString(ByVal objValue As Object) As String
        Dim NewValue As String = ""
        If (Not IsDBNull(objValue)) AndAlso (Not objValue Is Nothing) Then
            If (String.IsNullOrEmpty(CType(objValue, String))) Then
                NewValue = ""
            Else
                NewValue = objValue.ToString.Trim
            End If
        End If
        Return NewValue.Trim
    End Function

    ''' <summary>
    ''' Runs when the user starts editing. It copies all thirteen display and data settings from a
    ''' DgvMulCom owner onto the editor, then sets the editor text from the formatted value.
    ''' </summary>
    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        ' Mono's DataGridViewTextBoxCell swaps in its own TextBox editor here, so under Mono only
        ' this cell's own editor setup runs; its grid applies the rest after this call.
        If Type.GetType("Mono.Runtime") Is Nothing Then MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        Dim ctlTextBox As MultiComboCellTextBox = CType(DataGridView.EditingControl, MultiComboCellTextBox)
        If (ctlTextBox IsNot Nothing) Then

            ' A formatted value that is not a String gives Nothing here, which ConvertString turns
            ' into "".
            Dim initialText As String = TryCast(initialFormattedValue, String)

            ' Only a DgvMulCom owner supplies settings; in any other column the editor keeps
            ' whatever settings it already had and only its text is set.
            Dim column As DgvMulCom = TryCast(OwningColumn, DgvMulCom)
            If (column IsNot Nothing) Then
                ctlTextBox._Noidung_Taomoi = column._Noidung_Taomoi
                ctlTextBox._Mau_Noidung_Taomoi = column._Mau_Noidung_Taomoi
                ctlTextBox._Docao_Dong = column._Docao_Dong
                ctlTextBox._CotHien_Ketqua = column._CotHien_Ketqua
                ctlTextBox._MauDuongke = column._MauDuongke
                ctlTextBox._HienKedoc = column._HienKedoc
                ctlTextBox._Mau_dongchon = column._Mau_dongchon
                ctlTextBox._HienKengang = column._HienKengang
                ctlTextBox._Cotlay_Ketqua = column._Cotlay_Ketqua
                ctlTextBox._Ketqua = column._Ketqua
                ctlTextBox._Masudung = column._Masudung
                ' The DataTable and the form are assigned by reference, so the editor works on the
                ' same objects the column holds.
                ctlTextBox._Dulieu = column._Dulieu
                ctlTextBox._Form_Kichhoat = column._Form_Kichhoat
            End If
            ctlTextBox.Text = ConvertString(initialText)
        Else
            ctlTextBox.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Up and Down also begin an edit on this cell; every other key is decided by the base text-box
    ''' cell.
    ''' </summary>
    Public Overrides Function KeyEntersEditMode(e As KeyEventArgs) As Boolean
        If e.KeyCode = Keys.Down Or e.KeyCode = Keys.Up Then
            Return True
        Else
            Return MyBase.KeyEntersEditMode(e)
        End If
    End Function

    ''' <summary>
    ''' Stores the value as given, while DgvTextBoxCell.SetValue converts it to String first.
    ''' </summary>
    Protected Overrides Function SetValue(rowIndex As Integer, value As Object) As Boolean

        Return MyBase.SetValue(rowIndex, value)

    End Function

    Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, ByVal valueTypeConverter As TypeConverter, ByVal formattedValueTypeConverter As TypeConverter, ByVal context As DataGridViewDataErrorContexts) As Object

        Return MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)

    End Function

End Class

''' <summary>
''' Column whose settings describe the dropdown editor; each cell it creates comes from a
''' DgvMCboTextBoxCell template.
''' </summary>
Public Class DgvMulCom
    Inherits DataGridViewColumn

    Public Sub New()

        MyBase.New()
        CellTemplate = New DgvMCboTextBoxCell

    End Sub

    ''' <summary>
    ''' The setter accepts Nothing, a DgvMCboTextBoxCell or a subclass, and throws
    ''' InvalidCastException for any other cell, so every cell cloned from the template runs the
    ''' editor setup in InitializeEditingControl.
    ''' </summary>
    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)

            'Ensure that the cell used for the template is a DgvMCboTextBoxCell.
            If value IsNot Nothing AndAlso Not GetType(DgvMCboTextBoxCell).IsAssignableFrom(value.GetType()) Then

                Throw New InvalidCastException("Must be a ComboBoxCell")

            End If

            MyBase.CellTemplate = value

        End Set
    End Property

    ''' <summary>
    ''' Default "100"; copied unchanged onto the editor's _Masudung at each edit.
    ''' </summary>
    Private Masudung As String = "100"
    <System.ComponentModel.Description("Masudung")> _
    Public Property _Masudung() As String
        Get
            Return Masudung
        End Get
        Set(ByVal value As String)
            Masudung = value
        End Set
    End Property

    Private Noidung_Taomoi As String = ""
    <System.ComponentModel.Description("Thêm dòng mới để gọi một form yêu cầu")> _
    Public Property _Noidung_Taomoi() As String
        Get
            Return Noidung_Taomoi
        End Get
        Set(ByVal value As String)
            Noidung_Taomoi = value
        End Set
    End Property

    Private Mau_Noidung_Taomoi As Color = Color.DarkRed
    <System.ComponentModel.Description("Màu của thêm dòng mới")> _
    Public Property _Mau_Noidung_Taomoi() As Color
        Get
            Return Mau_Noidung_Taomoi
        End Get
        Set(ByVal value As Color)
            Mau_Noidung_Taomoi = value
        End Set
    End Property

    Private Form_Kichhoat As Form = Nothing
    <System.ComponentModel.Description("Form kich hoat")> _
    Public Property _Form_Kichhoat() As Form
        Get
            Return Form_Kichhoat
        End Get
        Set(ByVal value As Form)
            Form_Kichhoat = value
        End Set
    End Property

    Private Docao_Dong As Integer = 5
    <System.ComponentModel.Description("Độ cao của 1 dòng  - Default = 5")> _
    Public Property _Docao_Dong() As Integer
        Get
            Return Docao_Dong
        End Get
        Set(ByVal value As Integer)
            Docao_Dong = value
        End Set
    End Property

    Private CotHien_Ketqua As Integer = 0
    <System.ComponentModel.Description("Giá trị cột hiển thị trong DataTable - VD: cột 0")> _
    Public Property _CotHien_Ketqua() As Integer
        Get
            Return CotHien_Ketqua
        End Get
        Set(ByVal value As Integer)
            ' Negative column indexes are clamped: setting -2 stores 0.
            If value < 0 Then
                value = 0
            End If
            CotHien_Ketqua = value
        End Set
    End Property

    Private Cotlay_Ketqua As Integer = 0
    <System.ComponentModel.Description("Cột lấy dữ liệu")> _
    Public Property _Cotlay_Ketqua() As Integer
        Get
            Return Cotlay_Ketqua
        End Get
        Set(ByVal value As Integer)
            ' Clamped like _CotHien_Ketqua: any negative value stores 0.
            If value < 0 Then
                value = 0
            End If
            Cotlay_Ketqua = value
        End Set
    End Property

    Private Ketqua As String = ""
    <System.ComponentModel.Description("Ket qua")> _
    Public Property _Ketqua() As String
        Get

            Return Ketqua


        End Get
        Set(ByVal value As String)
            Ketqua = value
        End Set
    End Property

    Private Mau_dongchon As Color = Color.DarkKhaki
    <System.ComponentModel.Description("màu của dòng được chọn Color.DarkKhaki ")> _
    Public Property _Mau_dongchon() As Color
        Get
            Return Mau_dongchon
        End Get
        Set(ByVal value As Color)
            Mau_dongchon = value
        End Set
    End Property

    Private HienKedoc As Boolean = False
    <System.ComponentModel.Description("Kẻ một đường đứng - Boolean = False")> _
    Public Property _HienKedoc() As Boolean
        Get
            Return HienKedoc
        End Get
        Set(ByVal value As Boolean)
            HienKedoc = value
        End Set
    End Property

    Private HienKengang As Boolean = False
    <System.ComponentModel.Description("Kẻ một đường ngang - Boolean = False")> _
    Public Property _HienKengang() As Boolean
        Get
            Return HienKengang
        End Get
        Set(ByVal value As Boolean)
            HienKengang = value
        End Set
    End Property

    Private MauDuongke As Color = Color.DarkKhaki
    <System.ComponentModel.Description("màu của đường kẻ - Color.DarkKhaki")> _
    Public Property _MauDuongke() As Color
        Get
            Return MauDuongke
        End Get
        Set(ByVal value As Color)
            MauDuongke = value
        End Set
    End Property

    ''' <summary>
    ''' Held by reference; clones of this column and each editor set up from it share the same
    ''' DataTable instance.
    ''' </summary>
    Private Dulieu As DataTable = Nothing
    <System.ComponentModel.Description("Du lieu")> _
    Public Property _Dulieu() As DataTable
        Get
            Return Dulieu
        End Get
        Set(ByVal value As DataTable)
            Dulieu = value
        End Set
    End Property


    ''' <summary>
    ''' All thirteen settings are copied onto the cloned column; _Dulieu and _Form_Kichhoat end up
    ''' pointing at the same objects as in this column.
    ''' </summary>
    Public Overrides Function Clone() As Object

        Dim column As DgvMulCom = DirectCast(MyBase.Clone(), DgvMulCom)

        With column
            ' assign here any new property defined on your custom column
            ' to make sure that clone contains the same values of this column

            ._Masudung = Me._Masudung
            ._Noidung_Taomoi = Me._Noidung_Taomoi
            ._Mau_Noidung_Taomoi = Me._Mau_Noidung_Taomoi
            ._CotHien_Ketqua = Me._CotHien_Ketqua
            ._MauDuongke = Me._MauDuongke
            ._HienKengang = Me._HienKengang
            ._Docao_Dong = Me._Docao_Dong
            ._Mau_dongchon = Me._Mau_dongchon
            ._HienKedoc = Me._HienKedoc
            ._Cotlay_Ketqua = Me._Cotlay_Ketqua
            ._Ketqua = Me._Ketqua
            ._Dulieu = Me._Dulieu
            ._Form_Kichhoat = Me._Form_Kichhoat
        End With

        Return column

    End Function

End Class

''' <summary>
''' Cell for NumericColumn: it keeps values as strings and edits them through a NumericCellTextBox.
''' </summary>
Public Class DgvTextBoxCell
    Inherits DataGridViewTextBoxCell

    Public Overrides ReadOnly Property EditType() As Type
        Get
            ' Return the type of the editing control that this cell uses.
            Return GetType(NumericCellTextBox)
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType() As Type
        Get
            ' Return the type of the value that this cell contains.
            Return GetType(String)
        End Get
    End Property

    Protected Overrides Sub OnClick(e As DataGridViewCellEventArgs)
        MyBase.OnClick(e)

    End Sub

    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            Return ""
        End Get
    End Property

    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)


        ' Mono's DataGridViewTextBoxCell swaps in its own TextBox editor here, so under Mono only
        ' this cell's own editor setup runs; its grid applies the rest after this call.
        If Type.GetType("Mono.Runtime") Is Nothing Then MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        ' Set the value of the editing control to the current cell value.
        Dim ctlTextBox As NumericCellTextBox = CType(DataGridView.EditingControl, NumericCellTextBox)
        If (ctlTextBox IsNot Nothing) Then

            ' A formatted value that is not a String gives Nothing here.
            Dim initialText As String = TryCast(initialFormattedValue, String)

            ' Only the _Masudung setting is passed on, and only from a NumericColumn owner.
            Dim column As NumericColumn = TryCast(OwningColumn, NumericColumn)
            If (column IsNot Nothing) Then
                ctlTextBox._Masudung = column._Masudung
            End If

            ' The cell's own value is not a change: it does not mark the cell dirty.
            ctlTextBox.EditingControlValueChanged = True
            ctlTextBox.Text = initialText
            ctlTextBox.EditingControlValueChanged = False

        End If

    End Sub

    ''' <summary>
    ''' Every value is stored as its string form: Nothing and DBNull become "", and the integer 42
    ''' becomes "42".
    ''' </summary>
    Protected Overrides Function SetValue(rowIndex As Integer, value As Object) As Boolean

        Dim newValue As String = Convert.ToString(value)
        Return MyBase.SetValue(rowIndex, newValue)

    End Function

    ''' <summary>
    ''' Both branches hand back what the base formatted: when the value is Nothing or the text is
    ''' empty, the base object is returned untouched, otherwise the same text as a String.
    ''' </summary>
    Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, ByVal valueTypeConverter As TypeConverter, ByVal formattedValueTypeConverter As TypeConverter, ByVal context As DataGridViewDataErrorContexts) As Object

        Dim formattedValue As Object = MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)

        Dim calValue As String = TryCast(formattedValue, String)

        If (value Is Nothing) OrElse (String.IsNullOrEmpty(calValue)) Then Return formattedValue

        Return calValue

    End Function

End Class

''' <summary>
''' Column for numeric text entry, built with a DgvTextBoxCell template passed to the base
''' constructor.
''' </summary>
Public Class NumericColumn
    Inherits DataGridViewColumn

    Public Sub New()
        MyBase.New(New DgvTextBoxCell)

    End Sub

    ''' <summary>
    ''' Default "100"; each editor started in this column receives it.
    ''' </summary>
    Private Masudung As String = "100"
    Public Property _Masudung() As String
        Get
            Return Masudung
        End Get
        Set(ByVal value As String)
            Masudung = value
        End Set
    End Property

    ''' <summary>
    ''' The Masudung field is copied by hand so a cloned column carries the same value to its
    ''' editors.
    ''' </summary>
    Public Overrides Function Clone() As Object

        Dim column As NumericColumn = DirectCast(MyBase.Clone(), NumericColumn)

        With column
            ' assign here any new property defined on your custom column
            ' to make sure that clone contains the same values of this column

            .Masudung = Masudung

        End With

        Return column

    End Function

End Class
