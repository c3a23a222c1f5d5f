Imports System.Globalization
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class BuildTests
    Public Sub New()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    <Fact>
    Public Sub AlviNexLooksUpAValue()
        Dim dt As New DataTable
        dt.Columns.Add("Ma")
        dt.Columns.Add("Ten")
        dt.Rows.Add("A01", "Gạo")
        Assert.Equal("Gạo", New AlviNex.AlviNex().Get_Value1If_FromDataTable_string(dt, "Ten", "Ma", "a01"))
    End Sub

    <Fact>
    Public Sub SolvaDorSaysMoneyInWords()
        Assert.Equal("Một triệu hai trăm năm mươi nghìn đồng.", New SolvaDor.SolvaDor().MoneyInWord(1250000))
    End Sub

    <Fact>
    Public Sub SacCboFindsTheResult()
        Using f As New Form, cbo As New Sac_Cbo.Sac_Cbo
            f.Controls.Add(cbo)
            Dim dt As New DataTable
            dt.Columns.Add("Ma")
            dt.Columns.Add("Ten")
            dt.Rows.Add("A01", "Gạo")
            cbo._CotHien_Ketqua = 1
            cbo._Cotlay_Ketqua = 0
            cbo._Dulieu = dt
            cbo.Text = "Gạo"
            Assert.Equal("A01", cbo._Ketqua)
        End Using
    End Sub

    <Fact>
    Public Sub NumericColumnEditsWithNumericCellTextBox()
        Using f As New Form, g As New DataGridView
            f.Controls.Add(g)
            g.Columns.Add(New Sac_Dtgv.NumericColumn)
            f.Show()
            g.CurrentCell = g(0, 0)
            Assert.True(g.BeginEdit(False))
            Assert.Equal("NumericCellTextBox", g.EditingControl.GetType().Name)
        End Using
    End Sub
End Class
