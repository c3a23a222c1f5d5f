Imports System.Globalization
Imports System.Threading

Public Class AlviNexTests
    Private ReadOnly A As New AlviNex.AlviNex
    Private ReadOnly T As New DataTable

    Public Sub New()
        ' Fixing the invariant culture makes the numeric results below, such as "15000", the same
        ' on any machine.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        T.Columns.Add("Ma")
        T.Columns.Add("Ten")
        T.Columns.Add("Nhom")
        T.Columns.Add("SoLuong", GetType(Double))
        T.Columns.Add("DonGia", GetType(Double))
        T.Rows.Add("A01", "Gạo tẻ", "LT", 10, 15000)
        ' The padded name checks trimming. Row B02 has a null SoLuong and row C01 a null Ten, to
        ' check DBNull handling.
        T.Rows.Add("A02", " Gạo nếp ", "LT", 5, 22000)
        T.Rows.Add("B01", "Nước mắm", "GV", 12, 35000)
        T.Rows.Add("B02", "Muối", "GV", DBNull.Value, 15000)
        T.Rows.Add("C01", DBNull.Value, "BK", 5, 42000)
    End Sub

    Private Shared Function Column(ByVal dt As DataTable, ByVal name As String) As String()
        ' Convert.ToString turns DBNull into "", so null cells compare as empty strings.
        Return dt.AsEnumerable().Select(Function(r) Convert.ToString(r(name))).ToArray()
    End Function

    <Fact>
    Public Sub PagingSkipsThenTakes()
        ' Skips 1 row and takes 2, giving A02 and B01; the take count is accepted as the string
        ' "2". Skipping 20 of 5 rows must throw InvalidOperationException.
        Assert.Equal({"A02", "B01"}, Column(A.FilterDataTableSkipTake(T, 1, "2"), "Ma"))
        Assert.Throws(Of InvalidOperationException)(Function() A.FilterDataTableSkipTake(T, 20, 5))
    End Sub

    <Fact>
    Public Sub DistinctValuesOfAColumn()
        ' The padded column name " Nhom " still matches. Values come in order of first appearance.
        ' A table with no rows gives Nothing.
        Assert.Equal({"LT", "GV", "BK"}, Column(A.DistinctDatabase(T, " Nhom "), "Nhom"))
        Assert.Null(A.DistinctDatabase(T.Clone(), "Nhom"))
    End Sub

    <Fact>
    Public Sub RemoveColumnKeepsTheListedOnesWithASemicolon()
        ' Only a list containing a semicolon narrows the columns: "Ma" alone keeps all 5. The
        ' unknown name NhomHang is skipped, "Ma;" keeps 1 column, and T itself keeps its 5.
        Dim kept As DataTable = A.RemoveColumnDatatable(T, "Ma;Ten")
        Assert.Equal({"Ma", "Ten"}, kept.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal(5, A.RemoveColumnDatatable(T, "Ma").Columns.Count)
        Assert.Equal({"Ten"}, A.RemoveColumnDatatable(T, "Ten;NhomHang").Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal(1, A.RemoveColumnDatatable(T, "Ma;").Columns.Count)
        Assert.Equal(5, T.Columns.Count)
    End Sub

    <Fact>
    Public Sub FilterTakesARowFilterExpression()
        ' SoLuong values 10 and 12 pass. B02's null fails the test. An empty expression returns
        ' every row. A malformed expression or an unknown column gives Nothing.
        Assert.Equal({"A01", "B01"}, Column(A.Filter_Database(T, "SoLuong > 6"), "Ma"))
        Assert.Equal(5, A.Filter_Database(T, "").Rows.Count)
        Assert.Null(A.Filter_Database(T, "SoLuong >"))
        Assert.Null(A.Filter_Database(T, "Khong = 1"))
    End Sub

    <Fact>
    Public Sub ExistenceChecks()
        ' The match ignores case and surrounding spaces on both sides but must cover the whole
        ' value, so "Gạo" fails. An empty value or an unknown column gives False.
        Assert.True(A.Check_String1If_ExistDatatable(T, "Ten", "  GẠO NẾP"))
        Assert.False(A.Check_String1If_ExistDatatable(T, "Ten", "Gạo"))
        Assert.False(A.Check_String1If_ExistDatatable(T, "Ten", ""))
        Assert.False(A.Check_String1If_ExistDatatable(T, "Khong", "A01"))
        Assert.True(A.Check_String2If_ExistDatatable(T, "Nhom", "gv", "Ma", "b02"))
        Assert.False(A.Check_String2If_ExistDatatable(T, "Nhom", "LT", "Ma", "b02"))
        ' In the two-condition check, "" matches C01's null Ten, unlike the one-condition check
        ' above. A Nothing table gives False.
        Assert.True(A.Check_String2If_ExistDatatable(T, "Nhom", "BK", "Ten", ""))
        Assert.False(A.Check_String2If_ExistDatatable(Nothing, "Nhom", "BK", "Ten", ""))
    End Sub

    <Fact>
    Public Sub LookUpsByOneCondition()
        ' The result is trimmed, and the key " a02 " matches A02 despite its case and spaces. A
        ' missing row or column gives "".
        Assert.Equal("Gạo nếp", A.Get_Value1If_FromDataTable_string(T, "Ten", "Ma", " a02 "))
        Assert.Equal("", A.Get_Value1If_FromDataTable_string(T, "Ten", "Ma", "Z99"))
        Assert.Equal("", A.Get_Value1If_FromDataTable_string(T, "Khong", "Ma", "A02"))
        Assert.Equal(22000.0, A.Get_Value1If_FromDataTable_Double(T, "DonGia", "Ma", "A02"))
        ' A non-numeric result column gives 0.
        Assert.Equal(0.0, A.Get_Value1If_FromDataTable_Double(T, "Ten", "Ma", "A02"))
        ' The Double 15000 comes back as the string "15000". A missing row gives Nothing, while an
        ' empty key or a Nothing table gives 0.
        Assert.Equal("15000", A.Get_Value1If_FromDataTable_Object(T, "DonGia", "Ma", "a01"))
        Assert.Null(A.Get_Value1If_FromDataTable_Object(T, "DonGia", "Ma", "Z99"))
        Assert.Equal(0, A.Get_Value1If_FromDataTable_Object(T, "DonGia", "Ma", ""))
        Assert.Equal(0, A.Get_Value1If_FromDataTable_Object(Nothing, "DonGia", "Ma", "A01"))
    End Sub

    <Fact>
    Public Sub LookUpsByTwoConditions()
        ' SoLuong 12 is compared as the text "12", so "13" finds nothing.
        Assert.Equal("Nước mắm", A.Get_Value2If_FromDataTable_string(T, "Ten", "Nhom", "gv", "SoLuong", "12"))
        Assert.Equal("", A.Get_Value2If_FromDataTable_string(T, "Ten", "Nhom", "gv", "SoLuong", "13"))
        Assert.Equal(35000.0, A.Get_Value2If_FromDataTable_Double(T, "DonGia", "Nhom", "GV", "Ma", "b01"))
        ' Nhom "gv" matches regardless of case, but the StartsWith prefix is case-sensitive: "Mu"
        ' matches Muối and "mu" does not.
        Assert.Equal(15000.0, A.Get_Value2If_FromDataTable_Double_StartWith(T, "DonGia", "Nhom", "gv", "Ten", "Mu"))
        Assert.Equal(0.0, A.Get_Value2If_FromDataTable_Double_StartWith(T, "DonGia", "Nhom", "gv", "Ten", "mu"))
    End Sub

    <Fact>
    Public Sub AllstringJoinsEveryMatchingRow()
        ' Rows with SoLuong 5 are A02 and C01. Their trimmed fields are joined with ^, with no
        ' separator between rows, and a null becomes empty. The non-numeric column Ma gives "".
        Assert.Equal("A02^Gạo nếp^LT^5^22000^C01^^BK^5^42000", A.Get_ValueIf_Double_FromDataTable_Allstring(T, "SoLuong", "5"))
        Assert.Equal("", A.Get_ValueIf_Double_FromDataTable_Allstring(T, "Ma", "5"))
        Assert.Equal("B01^Nước mắm^GV^12^35000^B02^Muối^GV^^15000", A.Get_ValueIf_String_FromDataTable_Allstring(T, "Nhom", "GV"))
        ' The string version is case-sensitive, so "gv" matches nothing.
        Assert.Equal("", A.Get_ValueIf_String_FromDataTable_Allstring(T, "Nhom", "gv"))
    End Sub

    <Fact>
    Public Sub Sums()
        ' Nulls are skipped, so 10 + 5 + 12 + 5 = 32. A non-numeric column sums to 0.
        Assert.Equal(32.0, A.Get_Sum_Double_from_datatable(T, "SoLuong"))
        Assert.Equal(0.0, A.Get_Sum_Double_from_datatable(T, "Ma"))
        ' DonGia of the rows with SoLuong 5 is 22000 + 42000 = 64000.
        Assert.Equal(64000.0, A.Get_Sum1If_Double_from_datatable(T, "DonGia", "SoLuong", "5"))
        ' The prefix "a" matches A01 and A02 regardless of case, giving 10 + 5 = 15. A prefix of
        ' one space sums nothing.
        Assert.Equal(15.0, A.Get_Sum1If_Startwith_from_datatable(T, "SoLuong", "Ma", "a"))
        Assert.Equal(0.0, A.Get_Sum1If_Startwith_from_datatable(T, "SoLuong", "Ma", " "))
        ' SoLuong 5 with DonGia "22000" leaves only A02. DonGia 15000 matches A01 and B02, and
        ' SoLuong "10" keeps only A01. The non-numeric "abc" gives 0 rather than throwing.
        Assert.Equal(22000.0, A.Get_Sum2If_Double_from_datatable(T, "DonGia", "SoLuong", 5.0, "DonGia", "22000"))
        Assert.Equal(15000.0, A.Get_Sum2If_Double_from_datatable(T, "DonGia", "DonGia", 15000.0, "SoLuong", "10"))
        Assert.Equal(0.0, A.Get_Sum2If_Double_from_datatable(T, "DonGia", "DonGia", 15000.0, "SoLuong", "abc"))
        ' The string condition is case-sensitive: "LT" with SoLuong 5 gives A02's 22000, and "lt"
        ' gives 0.
        Assert.Equal(22000.0, A.Get_Sum2If_Var1_Double_Var2_String_from_datatable(T, "DonGia", "SoLuong", 5.0, "Nhom", "LT"))
        Assert.Equal(0.0, A.Get_Sum2If_Var1_Double_Var2_String_from_datatable(T, "DonGia", "SoLuong", 5.0, "Nhom", "lt"))
    End Sub
End Class
