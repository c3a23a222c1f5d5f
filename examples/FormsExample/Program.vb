' Start for the controls: one window with a Sac_Cbo, a grid with a DgvMulCom and a NumericColumn,
' and F3 for FormFilter.
Module Program
    Sub Main()
        Application.EnableVisualStyles()
        Dim table As New DataTable
        table.Columns.Add("Ma")
        table.Columns.Add("Ten")
        table.Columns.Add("Gia", GetType(Double))
        ' The Gia column is Double, so Rows.Add converts these integer literals to Double.
        table.Rows.Add("A01", "Ha Noi", 15000)
        table.Rows.Add("A02", "Hai Phong", 22000)
        table.Rows.Add("B01", "Hue", 35000)
        table.Rows.Add("B02", "Da Nang", 5000)
        table.Rows.Add("C01", "Can Tho", 42000)

        Dim form As New Form With {.Text = "FormsExample", .Width = 520, .Height = 350}
        Dim ketqua As New Label With {.Left = 240, .Top = 38, .Width = 250}
        Dim cbo As New Sac_Cbo.Sac_Cbo With {.Left = 10, .Top = 34, .Width = 220, ._CotHien_Ketqua = 1, ._Cotlay_Ketqua = 0}
        cbo._Dulieu = table
        ' Both handlers refresh the label, so _Ketqua is shown after typing as well as after
        ' picking an item from the list.
        AddHandler cbo.TextChanged, Sub() ketqua.Text = "_Ketqua: " & cbo._Ketqua
        AddHandler cbo.SelectedIndexChanged, Sub() ketqua.Text = "_Ketqua: " & cbo._Ketqua

        Dim grid As New DataGridView With {.Left = 10, .Top = 74, .Width = 480, .Height = 210}
        ' The column is given the same table as the combo box, plus its own separate Form as
        ' _Form_Kichhoat.
        grid.Columns.Add(New Sac_Dtgv.DgvMulCom With {.HeaderText = "Tỉnh (DgvMulCom)", .Width = 200, ._CotHien_Ketqua = 1, ._Cotlay_Ketqua = 0, ._Noidung_Taomoi = "<Thêm mới>", ._Form_Kichhoat = New Form With {.Text = "Thêm mới", .Width = 240, .Height = 120}, ._Dulieu = table})
        grid.Columns.Add(New Sac_Dtgv.NumericColumn With {.HeaderText = "Số (NumericColumn)", .Width = 200})

        ' F3 as a menu shortcut: Mono previews a key typed in a ComboBox twice, a shortcut once.
        Dim loc As New ToolStripMenuItem("Lọc (F3)") With {.ShortcutKeys = Keys.F3}
        AddHandler loc.Click, Sub()
                                  ' ShowDialog with this form as owner blocks until FormFilter
                                  ' closes. Its KeyDown handler stores the typed text on Enter, or
                                  ' an empty string on Escape, in SearchText before closing.
                                  ' Closing the dialog any other way leaves SearchText holding its
                                  ' previous value.
                                  Call New Sac_Dtgv.FormFilter().ShowDialog(form)
                                  ketqua.Text = "SearchText: " & Sac_Dtgv.SearchText
                              End Sub
        Dim menu As New MenuStrip
        menu.Items.Add(loc)
        ' The MenuStrip must be on the form for the F3 shortcut to reach loc.Click.
        form.Controls.AddRange({cbo, ketqua, grid, menu})
        Application.Run(form)
    End Sub
End Module
