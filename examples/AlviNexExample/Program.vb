' Start for AlviNex: AlviNexExample.exe <table.csv> <Function> [args...] reads the table and
' prints what that query gives.
Imports System.Globalization
Imports System.IO

Module Program
    Function Main(ByVal args As String()) As Integer
        If args.Length < 2 Then
            Console.WriteLine("Usage: AlviNexExample.exe <table.csv> <Function> [args...]")
            Return 2
        End If
        Dim query As New AlviNex.AlviNex
        ' Picks the first public method whose name is args(1) and whose parameter count is
        ' args.Length - 1, which is the table plus each extra argument. For example, "t.csv
        ' Filter_Database SoLuong>6" has three args and needs two parameters. When two overloads
        ' have the same count, whichever GetMethods lists first wins.
        Dim method = query.GetType().GetMethods().FirstOrDefault(Function(m) m.Name = args(1) AndAlso m.GetParameters().Length = args.Length - 1)
        If method Is Nothing Then
            Console.WriteLine("No function " & args(1) & " with " & (args.Length - 2) & " argument(s) after the table.")
            Return 1
        End If
        ' The parsed table is always the first argument. The remaining command-line strings follow
        ' unchanged, as strings, in order.
        Dim values As New List(Of Object) From {ReadCsv(args(0))}
        values.AddRange(args.Skip(2))
        Dim result As Object = method.Invoke(query, values.ToArray())
        Dim table As DataTable = TryCast(result, DataTable)
        If table IsNot Nothing Then
            Console.WriteLine(String.Join(",", table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
            For Each row As DataRow In table.Rows
                ' Values are written with the invariant culture, so a Double prints as 15000 or
                ' 2.5 whatever the machine's locale is. A DBNull cell prints as an empty field.
                Console.WriteLine(String.Join(",", row.ItemArray.Select(Function(v) Convert.ToString(v, CultureInfo.InvariantCulture))))
            Next
        Else
            Console.WriteLine(If(result, "(Nothing)"))
        End If
        Return 0
    End Function

    ' First line: column names. A column whose every non-empty value is a number is Double.
    Function ReadCsv(ByVal path As String) As DataTable
        ' Blank lines are dropped. Every comma splits a field, with no quote handling, so a quoted
        ' value containing a comma shifts the columns that follow it.
        Dim lines As String()() = File.ReadAllLines(path).Where(Function(l) l <> "").Select(Function(l) l.Split(","c)).ToArray()
        Dim table As New DataTable
        Dim number As Double
        For c As Integer = 0 To lines(0).Length - 1
            Dim col As Integer = c
            ' An empty cell does not block a Double column. A header-only file makes every column
            ' Double, since All over no rows is true. For example, a column with 5, "" and x
            ' becomes String.
            Dim isNumber As Boolean = lines.Skip(1).All(Function(l) l(col) = "" OrElse Double.TryParse(l(col), NumberStyles.Float, CultureInfo.InvariantCulture, number))
            table.Columns.Add(lines(0)(c), If(isNumber, GetType(Double), GetType(String)))
        Next
        For Each l In lines.Skip(1)
            ' Empty cells become DBNull. Cells in Double columns are parsed with the invariant
            ' culture, so 2.5 reads the same under any locale.
            table.Rows.Add(l.Select(Function(v, c) If(v = "", DBNull.Value, If(table.Columns(c).DataType Is GetType(Double), CObj(Double.Parse(v, CultureInfo.InvariantCulture)), v))).ToArray())
        Next
        Return table
    End Function
End Module
