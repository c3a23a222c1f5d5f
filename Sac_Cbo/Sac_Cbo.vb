' Turns the WinForms ComboBox into a multi-column drop-down bound to a DataTable. Assigning
' _Dulieu fills the items from one display column and sizes the columns and the drop-down, and
' OnDrawItem paints each row cell by cell from the table. An optional caption entry can sit at
' index 0. Picking it opens a modal form, and the key, text, selection and leave handlers shift
' row indices by one and keep the caption from becoming a value. Outside the DropDown style,
' typing is limited to item prefixes and auto-completed, with OnKeyPress, OnKeyDown and OnKeyUp
' sharing the _pressedKey and _keyupdown flags. Text, selection and leave changes look up the
' matching row and store its result column's text in Ketqua, while WndProc draws over the
' control's edge.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Public Class Sac_Cbo
    ''' <summary>
    ''' Handle of the drop-down list window. The HandleCreated handler fills it when GetComboBoxInfo
    ''' succeeds; otherwise it stays IntPtr.Zero.
    ''' </summary>
    Private hWndComboListBox As IntPtr = IntPtr.Zero
    Private Const WM_CTLCOLORLISTBOX As Integer = 308
    Private Const WM_PAINT = 15
    Private buttonWidth As Integer = SystemInformation.HorizontalScrollBarArrowWidth
    Private _ButtonArea As Rectangle = New Rectangle()
    ''' <summary>
    ''' OnKeyPress sets this when it accepts a keystroke, and in the DropDown style it sets it for
    ''' every key. OnKeyUp reads it, auto-completes only when it is set, and then resets it.
    ''' </summary>
    Private _pressedKey As Boolean = False
    ''' <summary>
    ''' True between a Delete KeyDown that clears the whole text and the KeyUp that follows it.
    ''' While it is set, OnTextChanged and OnSelectedIndexChanged step past the create-new entry
    ''' instead of acting on it.
    ''' </summary>
    Private _keyupdown As Boolean = False
    ''' <summary>
    ''' Pixel width of each DataTable column, indexed by column number. Xacdinh_Dorong_Cot rebuilds
    ''' it on each AddItem, and AddItem and OnDrawItem both read it to place cells, so the two agree
    ''' on column positions.
    ''' </summary>
    Private _dorongCot As Integer()

    ''' <summary>
    ''' Sequential layout makes the fields marshal in the order of the Win32 COMBOBOXINFO structure
    ''' that GetComboBoxInfo fills in.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure COMBOBOXINFO
        Public cbSize As Integer
        Public rcItem As RECT
        Public rcButton As RECT
        Public buttonState As ComboBoxButtonState
        Public hwndCombo As IntPtr
        Public hwndEdit As IntPtr
        Public hwndList As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Private Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    Private Enum ComboBoxButtonState
        STATE_SYSTEM_NONE = 0
        STATE_SYSTEM_INVISIBLE = 32768
        STATE_SYSTEM_PRESSED = 8
    End Enum
    <DllImport("user32.dll")>
    Private Shared Function GetComboBoxInfo(hWnd As IntPtr, ByRef pcbi As COMBOBOXINFO) As Boolean
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)>
    Private Shared Function GetWindowRect(hwnd As IntPtr, ByRef lpRect As RECT) As Integer
    End Function
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function MoveWindow(hWnd As IntPtr, X As Integer, Y As Integer, nWidth As Integer, nHeight As Integer, bRepaint As Boolean) As Boolean
    End Function

    Private Sub Sac_Cbo_HandleCreated(sender As Object, e As EventArgs) Handles MyClass.HandleCreated
        Dim info As New COMBOBOXINFO()
        ' GetComboBoxInfo requires cbSize to hold the structure's size in bytes before the call,
        ' or the call fails and b stays False.
        info.cbSize = Marshal.SizeOf(info)
        Dim b As Boolean = False
        ' Off Windows (Mono) user32 has no GetComboBoxInfo; an exception here would cut short the
        ' base ComboBox's own handle set-up, which raises this event.
        Try
            b = GetComboBoxInfo(Me.Handle, info)
        Catch ex As TypeLoadException
        End Try
        If b Then
            ' Save the handle.
            hWndComboListBox = info.hwndList
        End If
    End Sub
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' The base paints first, so every line drawn below lands on top of the native control's
        ' own drawing.
        MyBase.WndProc(m)

        ' With Border_Show off, the edge is redrawn only after WM_PAINT and message 307. With
        ' Border_Show on, the Dotonly branch below draws after every message, with no filter.
        If Not Border_Show Then
            Select Case m.Msg
                Case WM_PAINT, 307
                    Using g = System.Drawing.Graphics.FromHwnd(Me.Handle)
                        g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
                        Using borderPen = New Pen(SystemColors.Window, 1)
                            ' A 1-pixel rectangle in the window background colour along the client
                            ' edge hides whatever the base drew there. It is Width-1 by Height-1
                            ' so its right and bottom lines stay inside the client area.
                            g.DrawRectangle(borderPen, ClientRectangle.Left, ClientRectangle.Top, ClientRectangle.Width - 1, ClientRectangle.Height - 1)
                        End Using
                        If Focused Then
                            Using borderPen = New Pen(SystemColors.Window, 1)
                                g.DrawRectangle(borderPen, ClientRectangle.Left, ClientRectangle.Top, ClientRectangle.Width - 1, ClientRectangle.Height - 1)
                            End Using
                            ' The focused state adds a dotted underline in Border_Color along the
                            ' bottom pixel row.
                            Using linefocusUnderline = New Pen(Border_Color, 1.0F)
                                ' With a 1-pixel pen, the pattern {1, 10} draws 1-pixel dots
                                ' separated by 10-pixel gaps.
                                linefocusUnderline.DashPattern = New Single() {1.0F, 10.0F}
                                g.DrawLine(linefocusUnderline, ClientRectangle.Left, ClientRectangle.Bottom - 1, ClientRectangle.Right, ClientRectangle.Bottom - 1)
                            End Using
                        Else
                            Using borderPen = New Pen(SystemColors.Window, 1)
                                g.DrawRectangle(borderPen, ClientRectangle.Left, ClientRectangle.Top, ClientRectangle.Width - 1, ClientRectangle.Height - 1)
                            End Using
                        End If
                    End Using
                    Exit Select
            End Select
        Else
            ' Border_Show with Dotonly draws the edge rectangle and the underline whether or not
            ' the control has focus. Border_Show alone draws nothing here and leaves the native
            ' border.
            If Border_Show_Dotonly Then
                Using g = System.Drawing.Graphics.FromHwnd(Me.Handle)
                    Using borderPen = New Pen(SystemColors.Window, 1)
                        g.DrawRectangle(borderPen, ClientRectangle.Left, ClientRectangle.Top, ClientRectangle.Width - 1, ClientRectangle.Height - 1)
                    End Using
                    Using linefocusUnderline = New Pen(Border_Color, 1.0F)
                        linefocusUnderline.DashPattern = New Single() {1.0F, 10.0F}
                        g.DrawLine(linefocusUnderline, ClientRectangle.Left, ClientRectangle.Bottom - 1, ClientRectangle.Right, ClientRectangle.Bottom - 1)
                    End Using
                End Using
            End If
        End If

    End Sub
    Public Sub New()
        MyBase.New()

        FlatStyle = FlatStyle.Standard
        ' OwnerDrawVariable makes the control raise MeasureItem for each item as well as DrawItem,
        ' so OnMeasureItem sets the row height and OnDrawItem paints every row.
        DrawMode = Windows.Forms.DrawMode.OwnerDrawVariable
        DoubleBuffered = True
    End Sub

    <Description("Masudung")>
    Public Property _Masudung() As String
        Get
            Return Masudung
        End Get
        Set(ByVal value As String)
            Masudung = value
        End Set
    End Property

    ''' <summary>
    ''' Caption of the create-new entry. Its setter does not rebuild the list, so it must be set
    ''' before _Dulieu for the caption to appear at index 0.
    ''' </summary>
    <Description("Thêm dòng mới để gọi một form yêu cầu")>
    Public Property _Noidung_Taomoi() As String
        Get
            Return Noidung_Taomoi
        End Get
        Set(ByVal value As String)
            Noidung_Taomoi = value
        End Set
    End Property
    <Description("Màu của thêm dòng mới")>
    Public Property _Mau_Noidung_Taomoi() As Color
        Get
            Return Mau_Noidung_Taomoi
        End Get
        Set(ByVal value As Color)
            Mau_Noidung_Taomoi = value
        End Set
    End Property

    ''' <summary>
    ''' OnSelectedIndexChanged shows this form modally when the create-new entry is picked. When it
    ''' is Nothing, the resulting exception is caught and nothing opens.
    ''' </summary>
    <Description("Form kich hoat")>
    Public Property _Form_Kichhoat() As Form
        Get
            Return Form_Kichhoat
        End Get
        Set(ByVal value As Form)
            Form_Kichhoat = value
        End Set
    End Property

    ''' <summary>
    ''' Extra pixels added to ItemHeight for each drop-down row, in OnMeasureItem and in the
    ''' drop-down height that AddItem sets.
    ''' </summary>
    <Description("Độ cao của 1 dòng  - Default = 5")>
    Public Property _Docao_Dong() As Integer
        Get
            Return Docao_Dong
        End Get
        Set(ByVal value As Integer)
            Docao_Dong = value
        End Set
    End Property

    ''' <summary>
    ''' Column whose value becomes each item's text and is matched against Text to find the row.
    ''' Negative values become 0. The value must name an existing column when _Dulieu is assigned,
    ''' because AddItem reads it from every row.
    ''' </summary>
    <Description("Giá trị cột hiển thị trong DataTable - VD: cột 0")>
    Public Property _CotHien_Ketqua() As Integer
        Get
            Return CotHien_Ketqua
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then value = 0
            CotHien_Ketqua = value
        End Set
    End Property

    ''' <summary>
    ''' Column whose text Find_Value_fromString returns into Ketqua for the matching row. It is
    ''' clamped to 0 in the same way as _CotHien_Ketqua.
    ''' </summary>
    <Description("Cột lấy dữ liệu")>
    Public Property _Cotlay_Ketqua() As Integer
        Get
            Return Cotlay_Ketqua
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then value = 0
            Cotlay_Ketqua = value
        End Set
    End Property

    ''' <summary>
    ''' The text, selection and leave handlers keep this looked-up result current. Assigning it here
    ''' changes neither Text nor the selection.
    ''' </summary>
    <Description("Ket qua")>
    Public Property _Ketqua() As String
        Get
            Return Ketqua
        End Get
        Set(ByVal value As String)
            Ketqua = value
        End Set
    End Property

    <Description("màu của dòng được chọn Color.DarkKhaki ")>
    Public Property _Mau_dongchon() As Color
        Get
            Return Mau_dongchon
        End Get
        Set(ByVal value As Color)
            Mau_dongchon = value
        End Set
    End Property

    ''' <summary>
    ''' When on, OnDrawItem draws dotted lines along the top and the bottom of each row.
    ''' </summary>
    <Description("Kẻ một đường đứng - Boolean = False")>
    Public Property _HienKedoc() As Boolean
        Get
            Return HienKedoc
        End Get
        Set(ByVal value As Boolean)
            HienKedoc = value
        End Set
    End Property

    ''' <summary>
    ''' When on, OnDrawItem draws dotted vertical separators between the columns of each row.
    ''' </summary>
    <Description("Kẻ một đường ngang - Boolean = False")>
    Public Property _HienKengang() As Boolean
        Get
            Return HienKengang
        End Get
        Set(ByVal value As Boolean)
            HienKengang = value
        End Set
    End Property

    <Description("màu của đường kẻ - Color.DarkKhaki")>
    Public Property _MauDuongke() As Color
        Get
            Return MauDuongke
        End Get
        Set(ByVal value As Color)
            MauDuongke = value
        End Set
    End Property
    ''' <summary>
    ''' Chooses what WndProc draws over the edge. Each setter below invalidates the control, so a
    ''' change shows at once.
    ''' </summary>
    Private Border_Show As Boolean = False

    Public Property _Border_Show() As Boolean
        Get
            Return Border_Show
        End Get
        Set(ByVal value As Boolean)
            Border_Show = value
            Me.Invalidate()
        End Set
    End Property
    Private Border_Show_Dotonly As Boolean = False

    Public Property _Border_Show_Dotonly() As Boolean
        Get
            Return Border_Show_Dotonly
        End Get
        Set(ByVal value As Boolean)
            Border_Show_Dotonly = value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Colour of the dotted underline that WndProc draws.
    ''' </summary>
    Private Border_Color As Color = Color.Silver

    Public Property _Border_Color() As Color
        Get
            Return Border_Color
        End Get
        Set(ByVal value As Color)
            Border_Color = value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' OnDrawItem paints nothing unless this equals the value it tests. The default does not, so
    ''' items stay unpainted until this is set.
    ''' </summary>
    Dim Masudung As String = "100"
    Dim Noidung_Taomoi As String = ""
    Dim Mau_Noidung_Taomoi As System.Drawing.Color = System.Drawing.Color.DarkRed
    Dim Form_Kichhoat As Form = Nothing

    Dim Docao_Dong As Integer = 5
    Dim CotHien_Ketqua As Integer = 0
    Dim Cotlay_Ketqua As Integer = 0
    Dim Ketqua As String = ""
    Dim Mau_dongchon As System.Drawing.Color = System.Drawing.Color.DarkKhaki

    Dim HienKedoc As Boolean = False
    Dim HienKengang As Boolean = False
    Dim MauDuongke As System.Drawing.Color = System.Drawing.Color.DarkKhaki

    ''' <summary>
    ''' Source table. Its rows map one to one onto items, shifted down by one when a create-new
    ''' caption is set.
    ''' </summary>
    Dim Dulieu As DataTable = Nothing
    <Description("Du lieu")>
    Public Property _Dulieu() As DataTable
        Get
            Return Dulieu
        End Get
        Set(ByVal value As DataTable)
            ' Each assignment clears and rebuilds the items, column widths and drop-down size.
            ' CotHien_Ketqua, Noidung_Taomoi and Docao_Dong must therefore already hold their
            ' values.
            Dulieu = value
            AddItem()
            Me.Invalidate()
        End Set
    End Property

    Private Sub Xacdinh_Dorong_Cot()
        ' The array gets two more slots than there are columns. A one-column table gets the whole
        ' control width less 5 pixels. Otherwise Get_ColumnSize measures each column. With no
        ' table or no rows, the previous widths are kept.
        If Dulieu IsNot Nothing AndAlso Dulieu.Rows.Count > 0 Then
            ReDim _dorongCot(Dulieu.Columns.Count + 1)
            If Dulieu.Columns.Count = 1 Then
                _dorongCot(0) = Me.Width - 5
            Else
                ReDim _dorongCot(Dulieu.Columns.Count + 1)
                For C As Integer = 0 To Dulieu.Columns.Count - 1
                    _dorongCot(C) = Get_ColumnSize(C)
                Next

            End If
        End If
    End Sub
    ''' <summary>
    ''' Scans every row in table order on each call. It is called on text and selection changes and
    ''' on leave.
    ''' </summary>
    Private Function Find_Value_fromString(st As String) As String
        If Dulieu IsNot Nothing AndAlso Dulieu.Rows.Count > 0 Then

            ' Both columns are compared and returned as their text, whatever their type (an empty
            ' cell gives ""). The comparison with st is exact and case-sensitive.
            Dim matches =
                        (From x As DataRow In Dulieu
                        Select New With {._FieldCompare = x(CotHien_Ketqua).ToString, ._FieldReturn = x(Cotlay_Ketqua).ToString}).Where(Function(s) s._FieldCompare = st)
            ' FirstOrDefault gives Nothing when no row matches, so the result is Nothing rather
            ' than "". When several rows share the same display text, the first one wins.
            Return matches.Select(Function(h) h._FieldReturn).FirstOrDefault
        Else
            ' With no table or no rows, the result is "" rather than Nothing.
            Return ""
        End If
    End Function
    Private Function Get_ColumnSize(col As Integer) As Integer
        Dim s As Integer = 0
        If Dulieu IsNot Nothing AndAlso Dulieu.Rows.Count > 0 Then
            ' Check text
            Dim g As Graphics = Graphics.FromHwnd(Me.Handle)

            ' The width is estimated from the length in characters of the longest cell, not from
            ' the cell's own glyphs. Numeric columns get about a third more plus one, dates a
            ' fixed 10 characters, and the result is clamped to 5..50 characters.
            Dim maxWidth As Integer = (From x As DataRow In Dulieu Select x(col).ToString.Length).Max
            Select Case Dulieu.Columns(col).DataType.ToString
                Case "System.Double", "System.Int32"
                    ' Example: a longest length of 7 gives 7 + 7/3 + 1 = 10.33, which the Integer
                    ' conversion stores as 10.
                    maxWidth += (maxWidth / 3) + 1
                Case "System.DateTime"
                    maxWidth = 10
            End Select
            Dim Strcheck As String = ""
            If maxWidth > 50 Then maxWidth = 50
            If maxWidth < 5 Then maxWidth = 5
            ' A run of "A"s of that length is measured, so the pixel width comes from one
            ' representative character repeated.
            For A = 0 To maxWidth - 1
                Strcheck &= "A"
            Next
            s = ConvertDouble(g.MeasureString(Strcheck, Me.Font).Width)
            g.Dispose()
        End If
        ' A 10% margin is added and converted back to Integer: 60 pixels give 66. A missing or
        ' empty table gives 0.
        Return (s * 1.1)
    End Function

    Private Sub AddItem()
        ' Rebuilds the list from scratch: the caption first if one is set, then one item per row
        ' in table order.
        Items.Clear()
        If Not Noidung_Taomoi = "" Then
            Items.Add(Noidung_Taomoi)
        End If
        If Dulieu IsNot Nothing AndAlso Dulieu.Rows.Count > 0 Then
            For Each hang As DataRow In Dulieu.Rows
                ' Each item holds the raw display-column value of its row, so item text follows
                ' that column's own ToString.
                Items.Add(hang(CotHien_Ketqua))
            Next
        End If
        ' Starts the new list with nothing selected, so no old selection points at a rebuilt item.
        SelectedIndex = -1

        Xacdinh_Dorong_Cot()
        Dim kichthuocCong As Integer = 0

        If Dulieu IsNot Nothing AndAlso Dulieu.Rows.Count > 0 Then
            Dim dongsokhong As Integer = 0
            If Not Noidung_Taomoi = "" Then

                dongsokhong += 1
            End If

            ' Reserves room for a vertical scroll bar when the rows, the caption and one spare row
            ' do not fit. The comparison uses DropDownHeight as left by the previous call, or the
            ' default, because the new height is only set at the end.
            If DropDownHeight <= (dongsokhong + Dulieu.Rows.Count + 1) * (ItemHeight + Docao_Dong) Then
                kichthuocCong += SystemInformation.VerticalScrollBarWidth * 2
            End If
            ' The total width adds each column plus 5, and the last column plus 10. Example:
            ' widths 66 and 88 give 66 + 5 + 88 + 10 = 169.
            For c As Integer = 0 To Dulieu.Columns.Count - 1
                If c = Dulieu.Columns.Count - 1 Then
                    kichthuocCong += _dorongCot(c) + 10
                Else
                    kichthuocCong += _dorongCot(c) + 5
                End If
            Next
        End If

        Dim g As Graphics = Graphics.FromHwnd(Me.Handle)
        Dim textSize As Integer
        ' The drop-down is never narrower than the caption's measured width plus 10 pixels.
        textSize = g.MeasureString(Noidung_Taomoi, Me.Font).Width + 10

        If kichthuocCong <= textSize Then
            kichthuocCong = textSize
        End If
        Me.DropDownWidth = kichthuocCong + 1
        ' The drop-down is always 12 rows high, whatever the row count. With ItemHeight 15 and
        ' Docao_Dong 5, the height is 12 × 20 + 2.5 = 242.5, which is stored as 242.
        Me.DropDownHeight = 12 * (ItemHeight + Docao_Dong) + 2.5
        g.Dispose()
    End Sub


    ''' <summary>
    ''' Marks the wheel event handled and skips the base, so the wheel never scrolls or changes the
    ''' selection while the pointer is over the control.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim handled As HandledMouseEventArgs = e
        handled.Handled = True
    End Sub


    Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
        e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighSpeed
        ' Returns before painting anything unless Masudung holds the value tested here.
        If Not Masudung = "121106" Then Exit Sub
        If e.Index >= 0 AndAlso e.Index < Items.Count Then
            Select Case e.State
                ' The state is matched exactly. Only Selected alone, Selected with NoAccelerator,
                ' or those two with NoFocusRect count as selected. Any other combination, such as
                ' one that includes Focus, is painted as an unselected row.
                Case (DrawItemState.NoAccelerator + DrawItemState.Selected), DrawItemState.Selected, (DrawItemState.NoAccelerator + DrawItemState.Selected + DrawItemState.NoFocusRect)
                    ' Selected rows get the Mau_dongchon background, and their cells are drawn in
                    ' the system highlight-text colour.
                    Using nen As New SolidBrush(Mau_dongchon)
                        e.Graphics.FillRectangle(nen, e.Bounds)
                    End Using
                    If HienKedoc Then
                        Using myPen As New Pen(MauDuongke)
                            myPen.DashStyle = Drawing2D.DashStyle.Dot
                            e.Graphics.DrawLine(myPen, New Point(e.Bounds.X, e.Bounds.Top), New Point(e.Bounds.Width, e.Bounds.Top))
                        End Using
                    End If
                    ' With no caption, the item index equals the row index. With a caption, index
                    ' 0 is the caption and item i shows row i-1.
                    Select Case Noidung_Taomoi
                        Case ""
                            Dim Str_Hienthi As String
                            Dim tbFlags As TextFormatFlags
                            Dim kc As Integer = 5
                            If Dulieu IsNot Nothing AndAlso Dulieu.Rows.Count > 0 Then
                                ' Cells are laid out left to right starting 5 pixels in. After
                                ' each cell, x moves by that column's width plus 10 after column
                                ' 0, or plus 5 after the others. Widths 66 and 88 put column 0 at
                                ' X+5 and column 1 at X+81.
                                Dim x As Integer = e.Bounds.X + 5
                                For C As Integer = 0 To Dulieu.Columns.Count - 1
                                    If C = 0 Then
                                        kc = 10
                                    Else
                                        kc = 5
                                    End If
                                    Select Case Dulieu.Columns(C).DataType.ToString
                                        Case "System.DateTime"
                                            ' ConvertDate returns Now for DBNull, so the IsDBNull
                                            ' check below is what keeps an empty date cell blank
                                            ' instead of showing today.
                                            Dim d As DateTime = ConvertDate(Dulieu.Rows(e.Index)(C))
                                            ' Dates are shown as day/month/year without leading
                                            ' zeros. An empty cell is shown blank.
                                            Str_Hienthi = d.Day & "/" & d.Month & "/" & d.Year
                                            If IsDBNull(Dulieu.Rows(e.Index)(C)) Then Str_Hienthi = ""
                                            tbFlags = TextFormatFlags.Right Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordEllipsis
                                        Case "System.Double", "System.Int32", "System.Int64"
                                            ' Numbers are right-aligned with '.' thousands
                                            ' grouping and ',' decimals. Zero, and anything that
                                            ' does not parse, prints as blank.
                                            Str_Hienthi = ConverNumberToString(Dulieu.Rows(e.Index)(C))
                                            If ConvertDouble(Dulieu.Rows(e.Index)(C)) = 0 Then Str_Hienthi = ""
                                            tbFlags = TextFormatFlags.Right Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordEllipsis
                                        Case Else
                                            Str_Hienthi = ConvertString(Dulieu.Rows(e.Index)(C))
                                            tbFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.WordEllipsis
                                    End Select
                                    ' Each cell is clipped to its column width and ends in an
                                    ' ellipsis when its text is too long.
                                    TextRenderer.DrawText(e.Graphics, Str_Hienthi, Me.Font, New Rectangle(x, e.Bounds.Y, _dorongCot(C), e.Bounds.Height), System.Drawing.SystemColors.HighlightText, tbFlags)

                                    x += _dorongCot(C) + kc
                                    If HienKengang Then
                                        Using myPen As New Pen(MauDuongke)
                                            myPen.DashStyle = Drawing2D.DashStyle.Dot
                                            If C < Dulieu.Columns.Count - 1 Then
                                                ' The separator sits 2 pixels left of the next
                                                ' cell's start, and none follows the last column.
                                                e.Graphics.DrawLine(myPen, New Point(x - 2, e.Bounds.Top), New Point(x - 2, e.Bounds.Bottom))
                                            End If
                                        End Using
                                    End If
                                Next
                            End If
                        Case Else
                            Select Case e.Index
                                Case 0
                                    Dim tbFlags As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.WordEllipsis
                                    ' The caption ignores the columns and spans the whole row
                                    ' width.
                                    TextRenderer.DrawText(e.Graphics, Noidung_Taomoi, Me.Font, New Rectangle(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height), System.Drawing.SystemColors.HighlightText, tbFlags)
                                Case Else
                                    Dim Str_Hienthi As String
                                    Dim tbFlags As TextFormatFlags
                                    Dim kc As Integer = 5
                                    If Dulieu IsNot Nothing AndAlso Dulieu.Rows.Count > 0 Then
                                        Dim x As Integer = e.Bounds.X + 5
                                        For C As Integer = 0 To Dulieu.Columns.Count - 1
                                            If C = 0 Then
                                                kc = 10
                                            Else
                                                kc = 5
                                            End If
                                            Select Case Dulieu.Columns(C).DataType.ToString
                                                Case "System.DateTime"
                                                    Dim d As DateTime = ConvertDate(Dulieu.Rows(e.Index - 1)(C))
                                                    Str_Hienthi = d.Day & "/" & d.Month & "/" & d.Year
                                                    If IsDBNull(Dulieu.Rows(e.Index - 1)(C)) Then Str_Hienthi = ""
                                                    tbFlags = TextFormatFlags.Right Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordEllipsis
                                                Case "System.Double", "System.Int32", "System.Int64"
                                                    Str_Hienthi = ConverNumberToString(Dulieu.Rows(e.Index - 1)(C))
                                                    If ConvertDouble(Dulieu.Rows(e.Index - 1)(C)) = 0 Then Str_Hienthi = ""
                                                    tbFlags = TextFormatFlags.Right Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordEllipsis
                                                Case Else
                                                    Str_Hienthi = ConvertString(Dulieu.Rows(e.Index - 1)(C))
                                                    tbFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.WordEllipsis
                                            End Select
                                            TextRenderer.DrawText(e.Graphics, Str_Hienthi, Me.Font, New Rectangle(x, e.Bounds.Y, _dorongCot(C), e.Bounds.Height), System.Drawing.SystemColors.HighlightText, tbFlags)
                                            x += _dorongCot(C) + kc
                                            If HienKengang Then
                                                Using myPen As New Pen(MauDuongke)
                                                    myPen.DashStyle = Drawing2D.DashStyle.Dot
                                                    If C < Dulieu.Columns.Count - 1 Then
                                                        e.Graphics.DrawLine(myPen, New Point(x - 2, e.Bounds.Top), New Point(x - 2, e.Bounds.Bottom))
                                                    End If
                                                End Using
                                            End If

                                        Next

                                    End If
                            End Select

                    End Select

                    e.DrawFocusRectangle()
                Case Else
                    ' Unselected rows use the control's BackColor for the background and ForeColor
                    ' for the cells.
                    Using nen As New SolidBrush(BackColor)
                        e.Graphics.FillRectangle(nen, e.Bounds)
                    End Using
                    If HienKedoc Then
                        Using myPen As New Pen(MauDuongke)
                            myPen.DashStyle = Drawing2D.DashStyle.Dot
                            e.Graphics.DrawLine(myPen, New Point(e.Bounds.X, e.Bounds.Top), New Point(e.Bounds.Width, e.Bounds.Top))
                        End Using
                    End If

                    Select Case Noidung_Taomoi
                        Case ""
                            If Dulieu IsNot Nothing AndAlso Dulieu.Rows.Count > 0 Then
                                Dim Str_Hienthi As String
                                Dim tbFlags As TextFormatFlags
                                Dim kc As Integer = 5
                                Dim x As Integer = e.Bounds.X + 5

                                For C As Integer = 0 To Dulieu.Columns.Count - 1
                                    If C = 0 Then
                                        kc = 10
                                    Else
                                        kc = 5
                                    End If
                                    Select Case Dulieu.Columns(C).DataType.ToString
                                        Case "System.DateTime"
                                            Dim d As DateTime = ConvertDate(Dulieu.Rows(e.Index)(C))
                                            Str_Hienthi = d.Day & "/" & d.Month & "/" & d.Year
                                            If IsDBNull(Dulieu.Rows(e.Index)(C)) Then Str_Hienthi = ""
                                            tbFlags = TextFormatFlags.Right Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordEllipsis
                                        Case "System.Double", "System.Int32", "System.Int64"
                                            Str_Hienthi = ConverNumberToString(Dulieu.Rows(e.Index)(C))
                                            If ConvertDouble(Dulieu.Rows(e.Index)(C)) = 0 Then Str_Hienthi = ""
                                            tbFlags = TextFormatFlags.Right Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordEllipsis
                                        Case Else
                                            Str_Hienthi = ConvertString(Dulieu.Rows(e.Index)(C))
                                            tbFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.WordEllipsis
                                    End Select
                                    TextRenderer.DrawText(e.Graphics, Str_Hienthi, Me.Font, New Rectangle(x, e.Bounds.Y, _dorongCot(C), e.Bounds.Height), ForeColor, tbFlags)
                                    x += _dorongCot(C) + kc
                                    If HienKengang Then
                                        Using myPen As New Pen(MauDuongke)
                                            myPen.DashStyle = Drawing2D.DashStyle.Dot
                                            If C < Dulieu.Columns.Count - 1 Then
                                                e.Graphics.DrawLine(myPen, New Point(x - 2, e.Bounds.Top), New Point(x - 2, e.Bounds.Bottom))
                                            End If
                                        End Using
                                    End If
                                Next
                            End If
                        Case Else
                            If e.Index < 1 Then
                                Dim tbFlags As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.WordEllipsis
                                ' The unselected caption is drawn in Mau_Noidung_Taomoi, which
                                ' sets it apart from the data rows.
                                TextRenderer.DrawText(e.Graphics, Noidung_Taomoi, Me.Font, New Rectangle(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height), Mau_Noidung_Taomoi, tbFlags)
                            Else
                                If Dulieu IsNot Nothing AndAlso Dulieu.Rows.Count > 0 Then

                                    Dim Str_Hienthi As String
                                    Dim tbFlags As TextFormatFlags
                                    Dim kc As Integer = 5
                                    Dim x As Integer = e.Bounds.X + 5

                                    For C As Integer = 0 To Dulieu.Columns.Count - 1
                                        If C = 0 Then
                                            kc = 10
                                        Else
                                            kc = 5
                                        End If
                                        Select Case Dulieu.Columns(C).DataType.ToString
                                            Case "System.DateTime"
                                                Dim d As DateTime = ConvertDate(Dulieu.Rows(e.Index - 1)(C))
                                                Str_Hienthi = d.Day & "/" & d.Month & "/" & d.Year
                                                If IsDBNull(Dulieu.Rows(e.Index - 1)(C)) Then Str_Hienthi = ""
                                                tbFlags = TextFormatFlags.Right Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordEllipsis
                                            Case "System.Double", "System.Int32", "System.Int64"
                                                Str_Hienthi = ConverNumberToString(Dulieu.Rows(e.Index - 1)(C))
                                                If ConvertDouble(Dulieu.Rows(e.Index - 1)(C)) = 0 Then Str_Hienthi = ""
                                                tbFlags = TextFormatFlags.Right Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordEllipsis
                                            Case Else
                                                Str_Hienthi = ConvertString(Dulieu.Rows(e.Index - 1)(C))
                                                tbFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.WordEllipsis
                                        End Select
                                        TextRenderer.DrawText(e.Graphics, Str_Hienthi, Me.Font, New Rectangle(x, e.Bounds.Y, _dorongCot(C), e.Bounds.Height), ForeColor, tbFlags)
                                        x += _dorongCot(C) + kc
                                        If HienKengang Then
                                            Using myPen As New Pen(MauDuongke)
                                                myPen.DashStyle = Drawing2D.DashStyle.Dot
                                                If C < Dulieu.Columns.Count - 1 Then
                                                    e.Graphics.DrawLine(myPen, New Point(x - 2, e.Bounds.Top), New Point(x - 2, e.Bounds.Bottom))
                                                End If
                                            End Using
                                        End If
                                    Next
                                End If
                            End If


                    End Select
                    e.DrawFocusRectangle()
            End Select

            If HienKedoc Then
                Using myPen As New Pen(MauDuongke)
                    myPen.DashStyle = Drawing2D.DashStyle.Dot
                    ' The bottom line is drawn after both branches, so with HienKedoc on every row
                    ' gets dotted lines at both top and bottom. The lines end at an x equal to the
                    ' row width.
                    e.Graphics.DrawLine(myPen, New Point(e.Bounds.X, e.Bounds.Bottom), New Point(e.Bounds.Width, e.Bounds.Bottom))
                End Using
            End If
        End If
    End Sub
    Protected Overrides Sub OnMeasureItem(ByVal e As MeasureItemEventArgs)
        ' Every item, caption included, gets the same height. Example: ItemHeight 15 plus
        ' Docao_Dong 5 gives 20 pixels.
        e.ItemHeight = ItemHeight + Docao_Dong
        MyBase.OnMeasureItem(e)
    End Sub
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Select Case DropDownStyle
            Case ComboBoxStyle.DropDown
                ' In the editable DropDown style, every key is accepted and only flagged for
                ' completion in OnKeyUp.
                _pressedKey = True
                If Asc(e.KeyChar) = Keys.Back Then
                    If Me.SelectedText = Me.Text Then
                        Me.SelectedIndex = -1
                    End If
                End If
                ' Enter is handled so no character goes into the text, and OnKeyDown sends the
                ' Tab.
                If Asc(e.KeyChar) = Keys.Return Then
                    e.Handled = True
                End If
            Case Else

                ' Backspace over the whole text clears the selection and returns before the prefix
                ' filtering below.
                If Asc(e.KeyChar) = Keys.Back Then
                    If Me.SelectedText = Me.Text Then
                        _pressedKey = True
                        Me.SelectedIndex = -1
                        Return
                    End If
                End If

                ' searchText is the text the keystroke would produce. The key is dropped when no
                ' item starts with it, since FindString matches prefixes without regard to case.
                ' Example: with items Apple and Banana and empty text, typing x gives "x", which
                ' matches nothing, so x never appears.
                Dim searchText As String
                If Me.SelectionLength > 0 Then
                    Dim selectionStart As Integer = Me.SelectionStart
                    Dim selectionLength As Integer = Me.SelectionLength

                    ' Create a string that contains the selected characters removed.
                    searchText = Me.AccessibilityObject.Value
                    Dim iPos As Long
                    ' Text is compared with the accessible value after its first '&' is removed,
                    ' without regard to case. When they match, Text is used as the base for the
                    ' edit.
                    iPos = InStr(Me.Text, "&")
                    Dim strLeft As String
                    If iPos > 0 Then
                        strLeft = Microsoft.VisualBasic.Left(Me.Text, iPos - 1)
                        strLeft = strLeft & Microsoft.VisualBasic.Right(Me.Text, Len(Me.Text) - iPos)
                    Else
                        strLeft = Me.Text
                    End If

                    If UCase(strLeft) = UCase(Me.AccessibilityObject.Value) Then
                        searchText = Me.Text
                    End If
                    searchText = searchText.Remove(selectionStart, selectionLength)

                    ' The selected run is replaced by the typed character at the selection start.
                    searchText = searchText.Insert(selectionStart, e.KeyChar)
                Else

                    Dim selectionStart As Integer = Me.SelectionStart
                    ' Create a string that adds on the current character.
                    searchText = Me.Text.Insert(selectionStart, e.KeyChar)
                End If
                Dim index As Integer
                index = Me.FindString(searchText)
                If index >= 0 Then
                    ' Indicate that the KeyUp event should update the SelectedIndex
                    ' and not do the autocomplete.
                    _pressedKey = True
                Else

                    ' No matches, so don't allow the keystroke.
                    e.Handled = True

                End If
        End Select
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        If e.KeyCode = Keys.Delete Then
            ' Delete is blocked unless the whole text is selected. Deleting the whole text clears
            ' the selection and sets _keyupdown until the key is released (OnKeyUp).
            If Not Me.Text = Me.SelectedText Then
                _keyupdown = False
                e.Handled = True
            Else
                Me.SelectedIndex = -1
                _keyupdown = True

            End If

        End If
        ' Every Ctrl combination is suppressed and handled here, so only C, X and V do anything. A
        ' clipboard error is swallowed before Text changes.
        If e.Control = True Then
            e.SuppressKeyPress = True
            Select Case e.KeyCode
                Case Keys.C
                    Try
                        Clipboard.SetText(Me.SelectedText)
                    Catch ex As Exception

                    End Try
                Case Keys.X
                    Try
                        Clipboard.SetText(Me.SelectedText)
                        ' Only the selected run is removed from Text.
                        Me.Text = Me.Text.Remove(Me.SelectionStart, Me.SelectionLength)
                    Catch ex As Exception

                    End Try
                Case Keys.V
                    Try
                        ' Paste rebuilds Text as the part before the caret, then the clipboard
                        ' text, then everything from the caret on. A selection is therefore kept
                        ' rather than replaced, and the caret returns ahead of the pasted text.
                        Dim caret As Integer = Me.SelectionStart
                        Me.Select(0, caret)
                        Dim before As String = Me.SelectedText
                        Me.Select(caret, Me.Text.Length)
                        Dim after As String = Me.SelectedText
                        Dim pasted As String = before & Clipboard.GetText(TextDataFormat.UnicodeText) & after
                        Me.Text = ""
                        Me.Text = pasted
                        Me.SelectionStart = caret
                    Catch ex As Exception

                    End Try
                Case Else
            End Select
            e.Handled = True
        End If
        ' With a caption, Up stops at index 1, so the caption is never reached by keyboard. The
        ' key is always handled, so the base never moves the selection.
        If e.KeyCode = Keys.Up Then
            If Not Noidung_Taomoi = "" Then
                If Me.SelectedIndex > 1 Then
                    Me.SelectedIndex -= 1
                    e.Handled = True
                Else
                    e.Handled = True
                End If
            End If
        End If
        ' Down moves only from a row that is already selected and stops at the last item. With
        ' nothing selected, it does nothing.
        If e.KeyCode = Keys.Down Then
            If Not Noidung_Taomoi = "" Then
                If Me.SelectedIndex > 0 AndAlso Me.SelectedIndex < Me.Items.Count - 1 Then
                    Me.SelectedIndex += 1
                    e.Handled = True
                Else
                    e.Handled = True
                End If
            End If
        End If
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control by sending Tab. It is not marked handled, so
            ' the base still receives it.
            SendKeys.Send(vbTab)
        End If

        ' A key handled above goes no further: Mono's ComboBox moves the selection on Up/Down in
        ' its own KeyDown handler whether or not the key was handled.
        If Not e.Handled Then MyBase.OnKeyDown(e)

    End Sub
    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)

        ' Completion runs only after a key that OnKeyPress flagged. Navigation keys and Delete
        ' leave the text as typed.
        If _pressedKey Then
            Select Case e.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Home, Keys.End, Keys.Delete
                    Return
            End Select
            Dim txt As String = Me.Text
            Dim index As Integer
            Select Case e.KeyCode
                Case Keys.Back
                    ' Backspace uses an exact match, so deleting a completed tail does not
                    ' complete it again. Other keys take the first item that starts with the text.
                    index = Me.FindStringExact(txt)
                Case Else
                    index = Me.FindString(txt)
            End Select
            If index >= 0 AndAlso Not Me.Text = "" Then
                Dim otext As Object = Me.Items(index)
                Dim ostr As String = Me.GetItemText(otext)
                ' Only the untyped tail is appended, so the typed letters keep their case.
                ' Example: text "ba" and item "Banana" give "banana" with "nana" selected (start
                ' 2, length 4).
                Dim str As String = ostr.Substring(txt.Length)
                Me.Text = txt & str
                Me.SelectionStart = txt.Length
                Me.SelectionLength = str.Length
                ' Enter on a completed item selects its exact match and then moves focus on.
                If e.KeyCode = Keys.Enter Then
                    index = Me.FindStringExact(Me.Text)
                    Me.SelectedIndex = index
                    SendKeys.Send(vbTab)
                    e.Handled = True
                End If
            Else

                ' No match, or empty text, clears the selection.
                Me.SelectedIndex = -1
                Me.SelectedItem = Nothing



            End If
        End If
        ' The flags are reset after every KeyUp, so completion only follows a key that OnKeyPress
        ' accepted.
        _pressedKey = False
        _keyupdown = False

    End Sub
    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        Select Case Noidung_Taomoi
            Case ""
                ' With no caption, every text change refreshes Ketqua from the row whose display
                ' column equals Text.
                Ketqua = Find_Value_fromString(Me.Text)
            Case Else
                Select Case _keyupdown
                    Case True
                        ' While a Delete of the whole text is down, landing on the create-new entry
                        ' moves on to the first data row, or to no selection when the list has no rows.
                        If SelectedIndex = 0 Then
                            If Me.Items.Count > 1 Then
                                SelectedIndex = 1

                            Else
                                SelectedIndex = -1
                            End If
                        End If
                    Case Else
                        Select Case Me.Text
                            ' Text equal to the create-new caption is not a value; it only clears
                            ' the selection. Entry 0 itself is left to OnSelectedIndexChanged, which
                            ' Mono raises after this text change.
                            Case Noidung_Taomoi
                                If SelectedIndex <> 0 Then SelectedIndex = -1
                            Case Else
                                Ketqua = Find_Value_fromString(Me.Text)
                        End Select
                End Select

        End Select
        MyBase.OnTextChanged(e)
    End Sub
    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As System.EventArgs)
        ' Does nothing while the list is empty. Otherwise it follows OnTextChanged, except that
        ' landing on the caption text opens Form_Kichhoat.
        If Items.Count > 0 Then
            Select Case Noidung_Taomoi
                Case ""
                    Ketqua = Find_Value_fromString(Me.Text)
                Case Else
                    Select Case _keyupdown
                        Case True
                            If SelectedIndex = 0 Then
                                If Me.Items.Count > 1 Then
                                    SelectedIndex = 1
                                Else
                                    SelectedIndex = -1
                                End If
                            End If
                        Case Else
                            Select Case Me.Text
                                Case Noidung_Taomoi
                                    Try
                                        ' Text is cleared first, so the caption never stays as the
                                        ' shown value, and Tab moves focus on after the dialog
                                        ' closes. Nothing here reloads the list, so rows the
                                        ' dialog adds appear only once _Dulieu is assigned again.
                                        ' Any exception, such as one from a missing form, is
                                        ' swallowed.
                                        Me.Text = ""
                                        Form_Kichhoat.ShowDialog()
                                        SendKeys.Send(vbTab)
                                    Catch ex As Exception

                                    End Try
                                Case Else
                                    Ketqua = Find_Value_fromString(Me.Text)
                            End Select
                    End Select

            End Select
        End If
        MyBase.OnSelectedIndexChanged(e)
    End Sub
    Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
        Select Case Noidung_Taomoi
            Case ""
                Ketqua = Find_Value_fromString(Me.Text)
            Case Else
                ' With a caption, leaving with nothing selected or with the caption selected
                ' empties Text, so free text that matches no item is dropped. Without a caption,
                ' the typed text stays and Ketqua is looked up from it.
                If Me.SelectedIndex < 1 Then
                    Me.Text = ""
                Else
                    Ketqua = Find_Value_fromString(Me.Text)
                End If
        End Select
        MyBase.OnLeave(e)
    End Sub

    '' chuyen doi du lieu
    Private Function ConvertString(ByVal objValue As Object) As String
        ' DBNull and Nothing give "". Other values are trimmed and stripped of control characters,
        ' so "  ab<tab>c " gives "abc". A conversion error is swallowed and the text built so far
        ' is returned.
        Dim returnValue As String = ""
        Try
            If Not IsDBNull(objValue) Then
                If objValue IsNot Nothing Then
                    If String.IsNullOrEmpty(objValue) Then
                        returnValue = ""
                    Else
                        returnValue = objValue.ToString().Trim()
                    End If
                End If
            End If
            returnValue = New String(returnValue.Where(Function(c) Not Char.IsControl(c)).ToArray())
        Catch ex As Exception
        End Try
        Return returnValue.Trim
    End Function
    Private Function ConvertDouble(ByVal objValue As Object) As Double
        ' DBNull, Nothing and text that does not parse all give 0, the same as a real zero. The
        ' value is turned into a string and parsed with the current culture's separators.
        If Not IsDBNull(objValue) Then
            If objValue IsNot Nothing Then
                Dim result As Double = 0
                If Double.TryParse(objValue, result) Then
                    Return result
                Else
                    Return 0
                End If
            Else
                Return 0
            End If
        Else
            Return 0
        End If

    End Function
    Private Function ConverNumberToString(ByVal Sotien As Object) As String
        ' Zero, empty and unparsable values give "". Any other value goes to HienThiTienTe with
        ' '.' as the thousands separator.
        Dim So As Double = ConvertDouble(Sotien)
        If So = 0 Then
            Return ""
        Else
            Return HienThiTienTe(So, ".")
        End If
    End Function
    Private Function HienThiTienTe(ByVal strChuoiSo As String, ByVal DauhangnganVN As Char) As String
        Dim strNgan, strDau As String

        Dim arrStr() As String
        ' The Double argument arrives as its current-culture string and is split on that culture's
        ' decimal separator. The output therefore uses '.' for thousands and ',' for decimals
        ' whatever the culture: 1234567.5 gives "1.234.567,5".
        Dim autoChangeDecimal_SEPARATOR As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Dim DauhangnganEN As String = ","

        ' A separator other than '.' switches the output to ',' for thousands and '.' for
        ' decimals.
        If DauhangnganVN = "." Then
            DauhangnganEN = ","
        Else
            DauhangnganVN = ","
            DauhangnganEN = "."
        End If


        '//Neu chuoi la dinh dang Dec Neu chuoi là Integer thì tham so thu 2 bo qua
        arrStr = Split(strChuoiSo, autoChangeDecimal_SEPARATOR)

        If arrStr.Length > 1 Then
            '// Neu chuoi la kieu Dec

            Dim byt As Short = Len(arrStr(0))

            If byt <= 3 Then
                strNgan = arrStr(0)

            Else
                strNgan = arrStr(0)
                strDau = ""
                ' Peels three digits at a time off the right of the whole part and prefixes each
                ' group with the separator, until three or fewer digits remain.
                Do
                    strDau = DauhangnganVN & Microsoft.VisualBasic.Right(strNgan, 3) & strDau
                    strNgan = Microsoft.VisualBasic.Left(strNgan, byt - 3)
                    byt = Len(strNgan)
                Loop While byt > 3
                strNgan = strNgan & strDau
            End If

            ' The replace handles a minus sign left alone in front of a group: -123456 first
            ' becomes "-.123.456", then "-123.456".
            Return (strNgan & DauhangnganEN & arrStr(1)).Replace("-.", "-")
        Else
            Dim byt As Short = Len(strChuoiSo)
            Dim strIns As String = ""

            If byt <= 3 Then
                strIns = strChuoiSo
            Else
                strIns = strChuoiSo
                strDau = ""
                Do
                    strDau = DauhangnganVN & Microsoft.VisualBasic.Right(strIns, 3) & strDau
                    strIns = Microsoft.VisualBasic.Left(strIns, byt - 3)
                    byt = Len(strIns)
                Loop While byt > 3
                strIns = strIns & strDau

            End If
            ' The same replace covers whole numbers: -1234 gives "-1.234" directly, and -123456 is
            ' mended from "-.123.456" to "-123.456".
            Return strIns.Replace("-.", "-")

        End If

    End Function
    Private Function ConvertDate(ByVal objValue As Object) As Date
        ' DBNull, Nothing and unparsable values give the current date and time rather than an
        ' empty date, so callers check for DBNull themselves.
        If Not IsDBNull(objValue) Then
            If objValue IsNot Nothing Then
                Dim d As Date
                If Date.TryParse(objValue, d) Then
                    Return d
                Else
                    Return Now
                End If
            Else
                Return Now
            End If
        Else
            Return Now
        End If

    End Function

End Class
