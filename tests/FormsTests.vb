Imports System.Drawing
Imports System.Globalization
Imports System.Reflection
Imports System.Threading

Public Class FormsTests
    Implements IDisposable

    ''' <summary>
    ''' Host form for every control the tests create, so each control has a parent; it is disposed
    ''' with the test class in Dispose.
    ''' </summary>
    Private ReadOnly F As New Form
    ''' <summary>
    ''' Three rows of code, name and price serve as the data source. xUnit builds a new class
    ''' instance for each test, so a test that adds a row does not affect the others.
    ''' </summary>
    Private ReadOnly Table As New DataTable

    Public Sub New()
        ' Invariant culture keeps number text such as "12.5" and the Double column independent of
        ' the machine's regional settings.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Table.Columns.Add("Ma")
        Table.Columns.Add("Ten")
        Table.Columns.Add("Gia", GetType(Double))
        Table.Rows.Add("A01", "Ha Noi", 15000)
        Table.Rows.Add("A02", "Hai Phong", 22000)
        Table.Rows.Add("B01", "Hue", 35000)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        F.Dispose()
    End Sub

    ' Calls a control's own protected handler, as the window would.
    Private Shared Sub Raise(ByVal target As Object, ByVal handler As String, ByVal e As EventArgs)
        ' Finds the protected On... method by name through reflection and invokes it, so key,
        ' paint and leave handling runs without real input. It only runs the handler and never
        ' types the character, which is why the tests set Text or SelectedText themselves.
        target.GetType().GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, {e})
    End Sub

    Private Function Combo(Optional ByVal taoMoi As String = "") As Sac_Cbo.Sac_Cbo
        ' Column 1 (the name) is shown and column 0 (the code) is returned in _Ketqua. An empty
        ' taoMoi means no create-new entry, so the items are only the three rows. These are set
        ' before _Dulieu so they are in place when the data is bound.
        Dim cbo As New Sac_Cbo.Sac_Cbo With {._CotHien_Ketqua = 1, ._Cotlay_Ketqua = 0, ._Noidung_Taomoi = taoMoi}
        F.Controls.Add(cbo)
        cbo._Dulieu = Table
        Return cbo
    End Function

    <Fact>
    Public Sub BindingFillsItemsAndSizesTheDropDown()
        Dim cbo As Sac_Cbo.Sac_Cbo = Combo()
        Assert.Equal({"Ha Noi", "Hai Phong", "Hue"}, cbo.Items.Cast(Of Object).Select(Function(o) CStr(o)))
        Assert.Equal(-1, cbo.SelectedIndex)
        ' The drop-down is sized for twelve rows even with three items. For an ItemHeight of 15,
        ' 12 * 20 + 2.5 = 242.5, which CInt rounds to the even 242.
        Assert.Equal(CInt(12 * (cbo.ItemHeight + 5) + 2.5), cbo.DropDownHeight)
        Dim narrow As Integer = cbo.DropDownWidth
        ' A 40-character name widens the list once the table is bound again.
        Table.Rows.Add("C01", New String("W"c, 40), 1)
        cbo._Dulieu = Table
        Assert.True(cbo.DropDownWidth > narrow)
        ' A create-new text becomes item 0, ahead of the data rows.
        Assert.Equal("<Thêm mới>", Combo("<Thêm mới>").Items(0))
    End Sub

    <Fact>
    Public Sub KetquaFollowsTextAndSelection()
        Dim cbo As Sac_Cbo.Sac_Cbo = Combo()
        cbo.Text = "Hue"
        Assert.Equal("B01", cbo._Ketqua)
        cbo.SelectedIndex = 1
        Assert.Equal("A02", cbo._Ketqua)
        ' A partial name matches no row, so the key is Nothing rather than the first prefix match.
        cbo.Text = "Hu"
        Assert.Null(cbo._Ketqua)
        ' An Integer key column still comes back as text, "7".
        Dim intKey As New DataTable
        intKey.Columns.Add("Ma", GetType(Integer))
        intKey.Columns.Add("Ten")
        intKey.Rows.Add(7, "Hue")
        cbo._Dulieu = intKey
        cbo.Text = "Hue"
        Assert.Equal("7", cbo._Ketqua)
    End Sub

    <Fact>
    Public Sub TypingCompletesFromTheItems()
        Dim cbo As Sac_Cbo.Sac_Cbo = Combo()
        ' Simulates typing "Ha": the handler is raised, then the text and caret are set by hand.
        ' On KeyUp the first item starting with the text, "Ha Noi" before "Hai Phong", fills the
        ' box and the part after the caret stays selected.
        Raise(cbo, "OnKeyPress", New KeyPressEventArgs("H"c))
        cbo.Text = "Ha"
        cbo.SelectionStart = 2
        Raise(cbo, "OnKeyUp", New KeyEventArgs(Keys.A))
        Assert.Equal("Ha Noi", cbo.Text)
        Assert.Equal(" Noi", cbo.SelectedText)
        Raise(cbo, "OnKeyPress", New KeyPressEventArgs("x"c))
        ' No item starts with "hx", so nothing is selected.
        cbo.Text = "hx"
        Raise(cbo, "OnKeyUp", New KeyEventArgs(Keys.X))
        Assert.Equal(-1, cbo.SelectedIndex)
    End Sub

    <Fact>
    Public Sub DropDownListRefusesKeysThatMatchNoItem()
        Dim cbo As Sac_Cbo.Sac_Cbo = Combo()
        cbo.DropDownStyle = ComboBoxStyle.DropDownList
        Dim z As New KeyPressEventArgs("z"c), h As New KeyPressEventArgs("H"c)
        ' In DropDownList style a character that starts no item is marked handled and dropped,
        ' while "H" passes on.
        Raise(cbo, "OnKeyPress", z)
        Raise(cbo, "OnKeyPress", h)
        Assert.True(z.Handled)
        Assert.False(h.Handled)
    End Sub

    <Fact>
    Public Sub DeleteNeedsTheWholeText()
        ' With a create-new entry at index 0, index 1 is "Ha Noi".
        Dim cbo As Sac_Cbo.Sac_Cbo = Combo("<Thêm mới>")
        cbo.SelectedIndex = 1
        ' Delete with only part of the text selected is swallowed and the selection stays.
        cbo.Select(0, 2)
        Dim part As New KeyEventArgs(Keys.Delete)
        Raise(cbo, "OnKeyDown", part)
        Assert.True(part.Handled)
        Assert.Equal(1, cbo.SelectedIndex)
        ' Delete on the whole text clears the selection. The matching KeyUp ends the keystroke as
        ' a real key would, before index 3, "Hue", is checked to still map to "B01" despite the
        ' create-new entry's offset.
        cbo.SelectAll()
        Raise(cbo, "OnKeyDown", New KeyEventArgs(Keys.Delete))
        Assert.Equal(-1, cbo.SelectedIndex)
        Raise(cbo, "OnKeyUp", New KeyEventArgs(Keys.Delete))
        cbo.SelectedIndex = 3
        Assert.Equal("B01", cbo._Ketqua)
    End Sub

    <Fact>
    Public Sub CreateNewEntryOpensItsForm()
        Dim opened As Boolean = False
        Dim kichHoat As New Form
        ' Closing the activated form from its own Shown event records that it opened and lets the
        ' selection call return without user input.
        AddHandler kichHoat.Shown, Sub()
                                       opened = True
                                       kichHoat.Close()
                                   End Sub
        Dim cbo As Sac_Cbo.Sac_Cbo = Combo("<Thêm mới>")
        cbo._Form_Kichhoat = kichHoat
        ' The host is shown so the combo sits on a live window when item 0 is picked.
        F.Show()
        cbo.SelectedIndex = 0
        Assert.True(opened)
        ' After the form opens, the create-new text is not left in the box.
        Assert.Equal("", cbo.Text)
    End Sub

    <Fact>
    Public Sub UpAndDownSkipTheCreateNewEntry()
        Dim cbo As Sac_Cbo.Sac_Cbo = Combo("<Thêm mới>")
        cbo.SelectedIndex = 1
        ' Up from the first data row does not land on the create-new entry at index 0.
        Raise(cbo, "OnKeyDown", New KeyEventArgs(Keys.Up))
        Assert.Equal(1, cbo.SelectedIndex)
        Raise(cbo, "OnKeyDown", New KeyEventArgs(Keys.Down))
        Assert.Equal(2, cbo.SelectedIndex)
        Assert.Equal("A02", cbo._Ketqua)
        ' Two more Downs from index 2 stop at 3, the last row, without wrapping.
        Raise(cbo, "OnKeyDown", New KeyEventArgs(Keys.Down))
        Raise(cbo, "OnKeyDown", New KeyEventArgs(Keys.Down))
        Assert.Equal(3, cbo.SelectedIndex)
    End Sub

    <Fact>
    Public Sub LeavingWithoutARowClearsTheText()
        Dim cbo As Sac_Cbo.Sac_Cbo = Combo("<Thêm mới>")
        ' Leaving with text that names no row clears it, while a chosen row keeps its text and
        ' key.
        cbo.Text = "Hu"
        Raise(cbo, "OnLeave", EventArgs.Empty)
        Assert.Equal("", cbo.Text)
        cbo.SelectedIndex = 3
        Raise(cbo, "OnLeave", EventArgs.Empty)
        Assert.Equal("Hue", cbo.Text)
        Assert.Equal("B01", cbo._Ketqua)
    End Sub

    <Fact>
    Public Sub RowsArePaintedOnlyBehindTheUsageCode()
        Dim cbo As Sac_Cbo.Sac_Cbo = Combo()
        Using bmp As New Bitmap(200, 20), g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            ' Combo sets no usage code, so drawing item 0 as selected must leave the middle of its
            ' 200 by 20 rectangle white.
            Raise(cbo, "OnDrawItem", New DrawItemEventArgs(g, cbo.Font, New Rectangle(0, 0, 200, 20), 0, DrawItemState.Selected))
            Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(100, 10).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub BorderDrawsADottedUnderline()
        Dim cbo As Sac_Cbo.Sac_Cbo = Combo()
        F.Show()
        cbo._Border_Color = Color.Red
        cbo._Border_Show_Dotonly = True
        cbo._Border_Show = True
        cbo.Refresh()
        ' Lets the queued paint run before the screen is read.
        Application.DoEvents()
        Dim r As Rectangle = cbo.RectangleToScreen(cbo.ClientRectangle)
        Using shot As New Bitmap(r.Width, 1)
            Using g As Graphics = Graphics.FromImage(shot)
                ' The rectangle's Bottom is exclusive, so r.Bottom - 1 is the control's last pixel
                ' row, where the underline is drawn.
                g.CopyFromScreen(r.Left, r.Bottom - 1, 0, 0, shot.Size)
            End Using
            Dim red As Integer = Enumerable.Range(0, r.Width).Count(Function(x) shot.GetPixel(x, 0).ToArgb() = Color.Red.ToArgb())
            ' A dotted line is expected to colour about one pixel in eleven. For a width of 121,
            ' 10 to 12 red pixels pass.
            Assert.InRange(red, r.Width \ 11 - 1, r.Width \ 11 + 1)
        End Using
    End Sub

    Private Function Grid(ByVal column As DataGridViewColumn) As DataGridView
        ' With no data source, the grid's new-row line supplies row 0 for the single column. The
        ' form is shown so BeginEdit can create the editing control, and the assert stops the test
        ' if editing did not start.
        Dim g As New DataGridView With {.Width = 400}
        F.Controls.Add(g)
        g.Columns.Add(column)
        F.Show()
        g.CurrentCell = g(0, 0)
        Assert.True(g.BeginEdit(False))
        Return g
    End Function

    <Fact>
    Public Sub DgvMulComEditsThroughASacCbo()
        Dim taoMoi As New Form
        Dim column As New Sac_Dtgv.DgvMulCom With {._CotHien_Ketqua = 1, ._Cotlay_Ketqua = 0, ._Noidung_Taomoi = "<Thêm mới>", ._Mau_Noidung_Taomoi = Color.Blue, ._Form_Kichhoat = taoMoi, ._Dulieu = Table, ._Docao_Dong = 7}
        ' Clone must copy the custom properties and share the same DataTable reference.
        Dim clone As Sac_Dtgv.DgvMulCom = CType(column.Clone(), Sac_Dtgv.DgvMulCom)
        Assert.Equal(Color.Blue, clone._Mau_Noidung_Taomoi)
        Assert.Same(Table, clone._Dulieu)
        Dim g As DataGridView = Grid(column)
        Dim editor As Sac_Dtgv.MultiComboCellTextBox = Assert.IsType(Of Sac_Dtgv.MultiComboCellTextBox)(g.EditingControl)
        Assert.Equal(Color.Blue, editor._Mau_Noidung_Taomoi)
        Assert.Same(Table, editor._Dulieu)
        Assert.Same(taoMoi, editor.FormActive)
        Assert.Equal(7, editor._Docao_Dong)
        ' Three data rows plus the create-new entry.
        Assert.Equal(4, editor.Items.Count)
        Dim raised As Integer = 0
        AddHandler editor.SelectedIndexChanged, Sub() raised += 1
        editor.SelectedIndex = 2
        ' Setting the index raises SelectedIndexChanged exactly once. The cell's ToolTipText gets
        ' the row's position in the table, 2 - 1 = 1, because index 0 is the create-new entry.
        Assert.Equal(1, raised)
        Assert.Equal("1", g(0, 0).ToolTipText)
        Assert.Equal("A02", editor._Ketqua)
        Assert.True(g.EndEdit())
        ' Ending the edit stores the shown name, not the key, in the cell.
        Assert.Equal("Hai Phong", g(0, 0).Value)
    End Sub

    <Fact>
    Public Sub DgvMulComWithoutCreateNewKeepsTheIndex()
        Dim g As DataGridView = Grid(New Sac_Dtgv.DgvMulCom With {._CotHien_Ketqua = 1, ._Dulieu = Table})
        CType(g.EditingControl, Sac_Cbo.Sac_Cbo).SelectedIndex = 2
        ' Without a create-new entry the index is stored unchanged, "2".
        Assert.Equal("2", g(0, 0).ToolTipText)
    End Sub

    <Fact>
    Public Sub DgvMulComCompletesOnTheGridsKeyUp()
        Dim g As DataGridView = Grid(New Sac_Dtgv.DgvMulCom With {._CotHien_Ketqua = 1, ._Dulieu = Table})
        Dim editor As Sac_Cbo.Sac_Cbo = CType(g.EditingControl, Sac_Cbo.Sac_Cbo)
        Raise(editor, "OnKeyPress", New KeyPressEventArgs("i"c))
        editor.Text = "Hai"
        editor.SelectionStart = 3
        ' Completion is raised here from the grid's KeyUp, not the editor's, and still extends
        ' "Hai" to "Hai Phong".
        Raise(g, "OnKeyUp", New KeyEventArgs(Keys.I))
        Assert.Equal("Hai Phong", editor.Text)
        Assert.Equal(" Phong", editor.SelectedText)
    End Sub

    <Fact>
    Public Sub NumericColumnTakesOnlyNumbersAsText()
        Dim g As DataGridView = Grid(New Sac_Dtgv.NumericColumn With {._Masudung = "777"})
        Dim editor As Sac_Txt.Sac_Txt_Number = Assert.IsAssignableFrom(Of Sac_Txt.Sac_Txt_Number)(g.EditingControl)
        Assert.Equal("NumericCellTextBox", editor.GetType().Name)
        Assert.Equal("777", editor._Masudung)
        ' Each character goes to the handler and is typed only if not handled. Letters and the
        ' second point are refused, leaving "12.5".
        For Each c As Char In "12a.5.x"
            Dim e As New KeyPressEventArgs(c)
            Raise(editor, "OnKeyPress", e)
            If Not e.Handled Then editor.SelectedText = c
        Next
        Assert.Equal("12.5", editor.Text)
        editor.SelectAll()
        ' With all text selected, a minus sign and Backspace (character 8) are both let through.
        Dim minus As New KeyPressEventArgs("-"c), back As New KeyPressEventArgs(ChrW(8))
        Raise(editor, "OnKeyPress", minus)
        Raise(editor, "OnKeyPress", back)
        Assert.False(minus.Handled)
        Assert.False(back.Handled)
        Assert.True(g.EndEdit())
        ' The committed cell value is the text "12.5".
        Assert.Equal("12.5", g(0, 0).Value)
    End Sub

    <Fact>
    Public Sub NumericColumnShowsStoredValuesWithoutMarkingThemChanged()
        Dim t As New DataTable
        ' An untyped column holds the value as text. The second row is DBNull, which
        ' Convert.ToString turns into "".
        t.Columns.Add("So")
        t.Rows.Add("5")
        t.Rows.Add(DBNull.Value)
        Dim g As New DataGridView With {.AutoGenerateColumns = False}
        F.Controls.Add(g)
        g.Columns.Add(New Sac_Dtgv.NumericColumn With {.DataPropertyName = "So"})
        g.DataSource = t
        F.Show()
        For Each r As Integer In {0, 1}
            g.CurrentCell = g(0, r)
            Assert.True(g.BeginEdit(False))
            Assert.Equal(Convert.ToString(t.Rows(r)(0)), g.EditingControl.Text)
            ' Showing a stored value must not flag the editor as changed, so EndEdit does not
            ' write it back as an edit.
            Assert.False(CType(g.EditingControl, IDataGridViewEditingControl).EditingControlValueChanged)
            Assert.True(g.EndEdit())
        Next
    End Sub

    <Fact>
    Public Sub FormFilterKeepsTextOnEnterAndNoneOnEscape()
        Using filter As New Sac_Dtgv.FormFilter
            filter.Controls("TextBox1").Text = "abc"
            ' Enter copies TextBox1's text into the shared Sac_Dtgv.SearchText.
            Raise(filter, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            Assert.Equal("abc", Sac_Dtgv.SearchText)
        End Using
        Using filter As New Sac_Dtgv.FormFilter
            filter.Controls("TextBox1").Text = "abc"
            ' Escape sets SearchText to "" even though the previous form left "abc" there.
            Raise(filter, "OnKeyDown", New KeyEventArgs(Keys.Escape))
            Assert.Equal("", Sac_Dtgv.SearchText)
        End Using
    End Sub
End Class
