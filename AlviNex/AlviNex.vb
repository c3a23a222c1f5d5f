Imports System.CodeDom
Imports System.Data.Common
Imports System.Runtime.CompilerServices
Public Class AlviNex
#Region "FILTER dataTable - string - Datatable "
    ''' <summary>
    ''' Returns a new table of consecutive rows; the first argument is the number of rows skipped,
    ''' not a page index. For example, (dt, 20, 10) gives the 21st to 30th rows. Both counts pass
    ''' through Double and are narrowed to Integer by VB rounding, so 2.5 becomes 2. Non-numeric
    ''' input becomes 0, so Take(0) yields nothing. There is no handler here: an empty result makes
    ''' CopyToDataTable throw InvalidOperationException.
    ''' </summary>
    Public Function FilterDataTableSkipTake(dt As DataTable, TrangHienTaiIn As Object, SoDongIn As Object) As DataTable
        Dim TrangHienTai As Double = ConvertToDouble(TrangHienTaiIn)
        Dim SoDong As Double = ConvertToDouble(SoDongIn)
        Return dt.AsEnumerable().Skip(TrangHienTai).Take(SoDong).CopyToDataTable()
    End Function
    ''' <summary>
    ''' Normalizes any value to trimmed text with every control character removed; Nothing, DBNull
    ''' and values that CStr cannot convert all give "".
    ''' </summary>
    Private Function ConvertToString(objValue As Object) As String
        Dim s As String = ""
        Try
            If IsDBNull(objValue) = False Then
                If objValue IsNot Nothing Then
                    ' CStr throws for types with no string conversion; the Catch below then leaves
                    ' s as "".
                    If String.IsNullOrEmpty(CStr(objValue)) Then
                        s = ""
                    Else
                        s = objValue.ToString().Trim()
                    End If
                End If
            End If
            ' Control characters are removed anywhere in the text, not only at the ends, so "a" &
            ' vbTab & "b" becomes "ab".
            s = New String(s.Where(Function(c) Not Char.IsControl(c)).ToArray())
        Catch ex As Exception
        End Try
        ' This second Trim matters when a non-whitespace control character hid spaces from the
        ' first Trim: Chr(0) & " x" keeps its space after the first Trim, then loses it here and
        ' returns "x".
        Return s.Trim()
    End Function
    ''' <summary>
    ''' Parses the normalized text with Double.TryParse under the current culture; blank, DBNull,
    ''' Nothing and unparsable input all return 0. A real zero therefore cannot be told apart from
    ''' bad input. "12.5" gives 12.5 where "." is the decimal separator, and "abc" gives 0.
    ''' </summary>
    Private Function ConvertToDouble(objValue As Object) As Double
        Try
            Dim strValue As String = ConvertToString(objValue)
            If strValue = "" Then
                Return 0
            Else
            End If

            Try
                If IsDBNull(strValue) = False Then
                    If objValue IsNot Nothing Then
                        Dim parsedNumber As Double
                        If Double.TryParse(strValue, parsedNumber) Then
                            Return parsedNumber
                        Else
                            Return 0
                        End If
                    Else
                        Return 0
                    End If
                Else
                    Return 0
                End If


            Catch exQ As Exception
                Return 0

            End Try
        Catch ex As Exception
        End Try
        Return 0
    End Function
#End Region
#Region "Distinct - Remove Column- Datatable "
    ''' <summary>
    ''' Returns a one-column table holding each distinct value of the named column, e.g. A, B, A
    ''' gives A and B. A null or row-less table gives Nothing. An unknown column name throws, since
    ''' nothing here catches it.
    ''' </summary>
    Public Function DistinctDatabase(_Datatable As DataTable, TenCotIn As Object) As DataTable
        Dim TenCot As String = ConvertToString(TenCotIn)
        ' Distinct - Remove Column  
        Dim dt As DataTable = Nothing
        If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then
            Dim dtTemp As DataTable
            ' The copy has its own fresh DefaultView, so a RowFilter or Sort set on the caller's
            ' DefaultView does not narrow the result.
            dtTemp = _Datatable.Copy()
            dt = dtTemp.DefaultView.ToTable(True, {TenCot})
            dt.AcceptChanges()
            Return dt
        End If
        Return dt
    End Function


    ''' <summary>
    ''' Keeps only the columns named in a semicolon-separated list and removes every other column
    ''' from a copy; the caller's table is left unchanged. A null or row-less table gives Nothing.
    ''' </summary>
    Public Function RemoveColumnDatatable(_dt As DataTable, _ArrayCotIn As Object) As DataTable
        Dim _ArrayCot As String = ConvertToString(_ArrayCotIn)
        ' Distinct - Remove Column  
        Dim dt As DataTable = Nothing
        If _dt IsNot Nothing AndAlso _dt.Rows.Count > 0 Then
            Dim dtTemp As DataTable
            dtTemp = _dt.Copy()
            ' A single name with no ";" removes nothing and returns the full copy; "Ma;" splits
            ' into "Ma" and "", which keeps just Ma.
            If _ArrayCot.Contains(";") Then
                Dim dieukien As String()
                dieukien = _ArrayCot.Split(";")
                If dieukien.Count > 0 Then
                    ' The loop walks the original's columns, so removing columns from the copy
                    ' does not change the collection being enumerated. Names must match exactly
                    ' and case-sensitively, and pieces are not trimmed, so "Ma; Ten" does not keep
                    ' a column named Ten.
                    For Each column As DataColumn In _dt.Columns
                        If dieukien.Contains(column.ColumnName) = False Then
                            dtTemp.Columns.Remove(column.ColumnName)
                            dtTemp.AcceptChanges()
                        End If
                    Next
                End If
            End If

            Return dtTemp
        End If
        Return dt
    End Function

#End Region
#Region "FILTER dataTable - string - Datatable "
    ''' <summary>
    ''' Selects rows with a DataView RowFilter expression such as "Ma = 'X' AND SoLuong &gt; 5". An
    ''' invalid expression or unknown column returns Nothing. A filter that matches nothing returns
    ''' an empty table with the same columns, and "" returns every row. A null or row-less table
    ''' also gives Nothing.
    ''' </summary>
    Public Function Filter_Database(_Datatable As DataTable, _DieuKienIn As Object) As DataTable
        Dim _DieuKien As String = ConvertToString(_DieuKienIn)
        Dim _Ketqua As DataTable = Nothing
        If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then

            Try
                Dim dv As DataView
                dv = New DataView(_Datatable)
                dv.RowFilter = _DieuKien
                Using dv
                    _Ketqua = dv.ToTable()
                End Using

            Catch ex As Exception
                Return Nothing
            End Try

        End If
        Return _Ketqua
    End Function

#End Region
#Region "Get value if"

#Region "Check value If"
    ''' <summary>
    ''' Reports whether any row's field, compared as trimmed upper-case text, equals the given
    ''' value. A missing column raises inside the query, is caught, and returns False.
    ''' </summary>
    Public Function Check_String1If_ExistDatatable(_Datatable As DataTable, _FieldCompareIn As Object, _VarCompareIn As Object) As Boolean
        Dim _VarCompare As String = ConvertToString(_VarCompareIn)
        Dim _FieldCompare As String = ConvertToString(_FieldCompareIn)
        ' A blank value returns False at once, so rows with blank or DBNull cells are never
        ' reported as matches.
        If _VarCompare = "" Then
            Return False
        End If
        If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then

            Try
                If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then
                    Dim _query = _Datatable.AsEnumerable.Where(Function(c) ConvertToString(c.Field(Of Object)(_FieldCompare)).ToUpper = _VarCompare.ToUpper)
                    If _query IsNot Nothing AndAlso _query.Count > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                End If

            Catch ex As Exception

            End Try
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same test on two fields at once. There is no blank guard here, so passing "" for either
    ''' value matches rows whose cell is DBNull or empty.
    ''' </summary>
    Public Function Check_String2If_ExistDatatable(_Datatable As DataTable, _FieldCompare1In As Object, _VarCompare1In As Object, _FieldCompare2In As Object, _VarCompare2In As Object) As Boolean
        Dim _FieldCompare1 As String = ConvertToString(_FieldCompare1In)
        Dim _VarCompare1 As String = ConvertToString(_VarCompare1In)
        Dim _FieldCompare2 As String = ConvertToString(_FieldCompare2In)
        Dim _VarCompare2 As String = ConvertToString(_VarCompare2In)
        If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then

            Try
                If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then
                    Dim _query = _Datatable.AsEnumerable.Where(Function(c) ConvertToString(c.Field(Of Object)(_FieldCompare1)).ToUpper = _VarCompare1.ToUpper _
                                                          AndAlso ConvertToString(c.Field(Of Object)(_FieldCompare2)).ToUpper = _VarCompare2.ToUpper)
                    If _query IsNot Nothing AndAlso _query.Count > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                End If

            Catch ex As Exception

            End Try
        End If
        Return False
    End Function

#End Region
#Region "Get_Value2If_FromDataTable - GiaTriTra_If1  "
    ''' <summary>
    ''' Returns the return field of the first row matching both fields, compared case-insensitively
    ''' as trimmed text.
    ''' </summary>
    Public Function Get_Value2If_FromDataTable_string(_Datatable As DataTable, _FieldReturnIn As Object, _FieldCompare1In As Object, _VarCompare1In As Object, _FieldCompare2In As Object, _VarCompare2In As Object) As String
        Dim _FieldCompare1 As String = ConvertToString(_FieldCompare1In)
        Dim _VarCompare1 As String = ConvertToString(_VarCompare1In)
        Dim _FieldCompare2 As String = ConvertToString(_FieldCompare2In)
        Dim _VarCompare2 As String = ConvertToString(_VarCompare2In)
        Dim _Fieldreturn As String = ConvertToString(_FieldReturnIn)
        If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then

            Try
                Dim Ketqua As String = _Datatable.AsEnumerable().Where(Function(c) ConvertToString(c.Field(Of Object)(_FieldCompare1)).ToUpper = _VarCompare1.ToUpper _
                                                              AndAlso ConvertToString(c.Field(Of Object)(_FieldCompare2)).ToUpper = _VarCompare2.ToUpper).[Select](Function(c) ConvertToString(c.Field(Of Object)(_Fieldreturn))).FirstOrDefault()
                ' When no row matches, FirstOrDefault yields Nothing and ToString throws; the
                ' Catch turns that into "".
                Return Ketqua.ToString
            Catch ex As Exception

            End Try
        End If
        Return ""

    End Function
    ''' <summary>
    ''' Finds every row whose Double column equals the number and flattens all their cells into one
    ''' "^"-joined string.
    ''' </summary>
    Public Function Get_ValueIf_Double_FromDataTable_Allstring(_Datatable As DataTable, _FieldCompareIn As Object, _VarCompareIn As Object) As String
        Dim _VarCompare As Double = ConvertToDouble(_VarCompareIn)
        Dim _FieldCompare As String = ConvertToString(_FieldCompareIn)
        Dim dt As DataTable
        If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then
            Try
                dt = Nothing
                ' Field(Of Double?) needs a Double column; any other type throws and the method
                ' returns "". DBNull cells give Nothing, which If(…, False) treats as no match.
                Dim query = _Datatable.AsEnumerable.Where(Function(c) If(c.Field(Of Double?)(_FieldCompare) = _VarCompare, False))
                ' Nếu có giá trị thì tạo DataTable
                If query.Any Then
                    dt = query.CopyToDataTable()
                End If
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Dim TraVe As String = ""
                    ' Rows are not delimited separately, so two rows (1, "A") and (1, "B") give
                    ' "1^A^1^B", and callers must know the column count to split it.
                    For Each row As DataRow In dt.Rows
                        For i As Integer = 0 To dt.Columns.Count - 1
                            TraVe += ConvertToString(row(i)) & "^"
                        Next
                    Next
                    If TraVe.Length > 0 Then
                        ' Removes the trailing caret that the loop adds after the last cell.
                        TraVe = TraVe.Substring(0, TraVe.Length - 1)
                    End If
                    Return TraVe
                End If
            Catch ex As Exception
            End Try
        End If
        Return ""
    End Function
    ''' <summary>
    ''' String counterpart of the method above, producing the same "^"-joined output. Field(Of
    ''' String) needs a String column, and the cell is neither trimmed nor upper-cased.
    ''' </summary>
    Public Function Get_ValueIf_String_FromDataTable_Allstring(_Datatable As DataTable, _FieldCompareIn As Object, _VarCompareIn As Object) As String
        Dim _FieldCompare As String = ConvertToString(_FieldCompareIn)
        Dim _VarCompare As String = ConvertToString(_VarCompareIn)
        Dim dt As DataTable
        If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then
            Try
                dt = Nothing
                ' VB's = on strings is case-sensitive here, and Nothing equals "", so a blank
                ' value matches DBNull cells.
                Dim query = _Datatable.AsEnumerable.Where(Function(c) c.Field(Of String)(_FieldCompare) = _VarCompare)
                ' Nếu có giá trị thì tạo DataTable


                If query.Any Then
                    dt = query.CopyToDataTable()
                End If
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Dim TraVe As String = ""
                    For Each row As DataRow In dt.Rows
                        For i As Integer = 0 To dt.Columns.Count - 1
                            TraVe += ConvertToString(row(i)) & "^"
                        Next
                    Next
                    If TraVe.Length > 0 Then
                        TraVe = TraVe.Substring(0, TraVe.Length - 1)
                    End If
                    Return TraVe
                End If
            Catch ex As Exception
                ' Unlike its siblings, this method shows the exception text, such as a cast error,
                ' in a message box before returning "".
                MsgBox(ex.Message)
            End Try
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Returns the first matching row's return field as trimmed text. A blank value or no match
    ''' gives "", because ConvertToString turns Nothing into "".
    ''' </summary>
    Public Function Get_Value1If_FromDataTable_string(_Datatable As DataTable, _FieldReturnIn As Object, _FieldCompareIn As Object, _VarCompareIn As Object) As String
        Dim _FieldReturn As String = ConvertToString(_FieldReturnIn)
        Dim _FieldCompare As String = ConvertToString(_FieldCompareIn)
        Dim _VarCompare As String = ConvertToString(_VarCompareIn)
        If _VarCompare = "" Then
            Return ""
        End If
        If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then

            Try
                Dim _Ketqua = _Datatable.AsEnumerable().Where(Function(c) ConvertToString(c.Field(Of Object)(_FieldCompare)).ToUpper = _VarCompare.ToUpper).[Select](Function(c) ConvertToString(c.Field(Of Object)(_FieldReturn))).FirstOrDefault()
                Return ConvertToString(_Ketqua)
            Catch ex As Exception

            End Try
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Returns the first row's return field as a Double, where field1 matches case-insensitively
    ''' and field2 starts with the prefix case-sensitively. An empty prefix matches every row.
    ''' </summary>
    Public Function Get_Value2If_FromDataTable_Double_StartWith(_Datatable As DataTable, _FieldReturnIn As Object, _FieldCompare1In As Object, _VarCompare1In As Object, _FieldCompare2In As Object, _VarCompare2In As Object) As Double
        Dim _FieldReturn As String = ConvertToString(_FieldReturnIn)
        Dim _FieldCompare1 As String = ConvertToString(_FieldCompare1In)
        Dim _VarCompare1 As String = ConvertToString(_VarCompare1In)
        Dim _FieldCompare2 As String = ConvertToString(_FieldCompare2In)
        Dim _VarCompare2 As String = ConvertToString(_VarCompare2In)

        If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then

            Try
                Dim Ketqua = _Datatable.AsEnumerable().Where(Function(c) ConvertToString(c.Field(Of Object)(_FieldCompare1)).ToUpper = _VarCompare1.ToUpper _
                                                              AndAlso ConvertToString(c.Field(Of Object)(_FieldCompare2)).StartsWith(_VarCompare2)).[Select](Function(c) ConvertToString(c.Field(Of Object)(_FieldReturn))).FirstOrDefault()

                ' The String result is implicitly converted to Double. Non-numeric or empty text
                ' throws and is caught, so that case and no match both end as 0.
                Return Ketqua
            Catch ex As Exception

            End Try
        End If
        Return 0

    End Function
    ''' <summary>
    ''' Same as the StartsWith variant, but field2 must equal its value ignoring case. Unconvertible
    ''' text and no match both yield 0.
    ''' </summary>
    Public Function Get_Value2If_FromDataTable_Double(_Datatable As DataTable, _FieldReturnIn As Object, _FieldCompare1In As Object, _VarCompare1In As Object, _FieldCompare2In As Object, _VarCompare2In As Object) As Double
        Dim _FieldReturn As String = ConvertToString(_FieldReturnIn)
        Dim _FieldCompare1 As String = ConvertToString(_FieldCompare1In)
        Dim _VarCompare1 As String = ConvertToString(_VarCompare1In)
        Dim _FieldCompare2 As String = ConvertToString(_FieldCompare2In)
        Dim _VarCompare2 As String = ConvertToString(_VarCompare2In)
        If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then

            Try
                Dim Ketqua = _Datatable.AsEnumerable().Where(Function(c) ConvertToString(c.Field(Of Object)(_FieldCompare1)).ToUpper = _VarCompare1.ToUpper _
                                                              AndAlso ConvertToString(c.Field(Of Object)(_FieldCompare2)).ToUpper = _VarCompare2.ToUpper).[Select](Function(c) ConvertToString(c.Field(Of Object)(_FieldReturn))).FirstOrDefault()

                Return Ketqua
            Catch ex As Exception

            End Try
        End If
        Return 0

    End Function
    ''' <summary>
    ''' With no As clause this returns Object: Integer 0 for a blank value or an error, the trimmed
    ''' text on a match, and Nothing when no row matches.
    ''' </summary>
    Public Function Get_Value1If_FromDataTable_Object(_Datatable As DataTable, _FieldReturnIn As Object, _FieldCompareIn As Object, _VarCompareIn As Object)
        Dim _FieldReturn As String = ConvertToString(_FieldReturnIn)
        Dim _FieldCompare As String = ConvertToString(_FieldCompareIn)
        Dim _VarCompare As String = ConvertToString(_VarCompareIn)
        If _VarCompare = "" Then
            Return 0
        End If
        If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then

            Try
                Dim _Ketqua = _Datatable.AsEnumerable().Where(Function(c) ConvertToString(c.Field(Of Object)(_FieldCompare)).ToUpper = _VarCompare.ToUpper).[Select](Function(c) ConvertToString(c.Field(Of Object)(_FieldReturn))).FirstOrDefault()
                Return _Ketqua
            Catch ex As Exception

            End Try
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Single-condition lookup converted to Double. A blank value, no match and non-numeric text
    ''' all end as 0.
    ''' </summary>
    Public Function Get_Value1If_FromDataTable_Double(_Datatable As DataTable, _FieldReturnIn As Object, _FieldCompareIn As Object, _VarCompareIn As Object) As Double
        Dim _FieldReturn As String = ConvertToString(_FieldReturnIn)
        Dim _FieldCompare As String = ConvertToString(_FieldCompareIn)
        Dim _VarCompare As String = ConvertToString(_VarCompareIn)
        If _VarCompare = "" Then
            Return 0
        End If
        If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then

            Try
                Dim _Ketqua = _Datatable.AsEnumerable().Where(Function(c) ConvertToString(c.Field(Of Object)(_FieldCompare)).ToUpper = _VarCompare.ToUpper).[Select](Function(c) ConvertToString(c.Field(Of Object)(_FieldReturn))).FirstOrDefault()
                Return _Ketqua
            Catch ex As Exception

            End Try
        End If
        Return 0
    End Function

#End Region

#End Region
#Region "GetSum - Else "

    ''' <summary>
    ''' Sums a Double column over rows whose compare field starts with the prefix, ignoring case.
    ''' For example, rows "AB01"=5, "ab02"=3 and "AC"=7 with prefix "ab" give 8. Null amounts are
    ''' skipped, and a non-Double return column throws and gives 0.
    ''' </summary>
    Public Function Get_Sum1If_Startwith_from_datatable(_Datatable As DataTable, _FieldReturnIn As Object, _FieldCompareIn As Object, _VarCompareIn As Object) As Double
        Dim _FieldReturn As String = ConvertToString(_FieldReturnIn)
        Dim _FieldCompare As String = ConvertToString(_FieldCompareIn)
        Dim _VarCompare As String = ConvertToString(_VarCompareIn)
        ' A blank prefix would match every row, so it returns 0 instead.
        If _VarCompare.Trim = "" Then
            Return 0
        End If
        If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then
            Try
                Dim _result As Double = _Datatable _
                            .AsEnumerable() _
                            .Where(Function(row) ConvertToString(row.Field(Of Object)(_FieldCompare)).ToUpper.StartsWith(_VarCompare.ToUpper)) _
                            .Sum(Function(row) row.Field(Of Double?)(_FieldReturn))

                Return _result
            Catch ex As Exception

            End Try
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Totals the Double column over all rows, skipping DBNull cells. A non-Double column or
    ''' unknown name gives 0.
    ''' </summary>
    Public Function Get_Sum_Double_from_datatable(_Datatable As DataTable, _FieldReturnIn As Object) As Double
        Dim _FieldReturn As String = ConvertToString(_FieldReturnIn)
        If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then
            Try
                Dim _result As Double = _Datatable _
                            .AsEnumerable() _
                            .Sum(Function(row) row.Field(Of Double?)(_FieldReturn))

                Return _result
            Catch ex As Exception

            End Try
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Sums rows whose Double compare cell equals the number. Rows with a DBNull compare cell are
    ''' excluded.
    ''' </summary>
    Public Function Get_Sum1If_Double_from_datatable(_Datatable As DataTable, _FieldReturnIn As Object, _FieldCompareIn As Object, _VarCompareIn As Object) As Double
        Dim _FieldReturn As String = ConvertToString(_FieldReturnIn)
        Dim _FieldCompare As String = ConvertToString(_FieldCompareIn)
        ' Non-numeric input becomes 0 here, so the method then sums the rows whose compare cell is
        ' 0.
        Dim _varcompare As Double = ConvertToDouble(_VarCompareIn)

        If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then
            Try
                Dim _result As Double = _Datatable _
                            .AsEnumerable() _
                            .Where(Function(row) If(row.Field(Of Double?)(_FieldCompare) = _varcompare, False)) _
                            .Sum(Function(row) row.Field(Of Double?)(_FieldReturn))

                Return _result
            Catch ex As Exception

            End Try
        End If
        Return 0
    End Function

    ''' <summary>
    ''' The first value is used exactly as passed, without ConvertToDouble, in a late-bound
    ''' comparison forced through CBool. The second must equal a String column case-sensitively,
    ''' with Nothing equal to "". Any exception yields 0.
    ''' </summary>
    Public Function Get_Sum2If_Var1_Double_Var2_String_from_datatable(_Datatable As DataTable, _FieldReturnIn As Object, _FieldCompare1In As Object, _VarCompare1 As Object, _FieldCompare2In As Object, _VarCompare2In As Object) As Double
        Dim _FieldReturn As String = ConvertToString(_FieldReturnIn)
        Dim _FieldCompare1 As String = ConvertToString(_FieldCompare1In)
        Dim _FieldCompare2 As String = ConvertToString(_FieldCompare2In)
        Dim _VarCompare2 As String = ConvertToString(_VarCompare2In)
        If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then
            Try
                Dim _result As Double = _Datatable.AsEnumerable().Where(Function(row) CBool(row.Field(Of Double?)(_FieldCompare1) = _VarCompare1) AndAlso row.Field(Of String)(_FieldCompare2) = _VarCompare2).Sum(Function(row) row.Field(Of Double?)(_FieldReturn))
                Return _result
            Catch ex As Exception

            End Try
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Like the method above, except that the second condition is numeric. Its value goes through
    ''' ConvertToDouble, and a DBNull cell counts as no match.
    ''' </summary>
    Public Function Get_Sum2If_Double_from_datatable(_Datatable As DataTable, _FieldReturnIn As Object, _FieldCompare1In As Object, _VarCompare1 As Object, _FieldCompare2In As Object, _VarCompare2In As Object) As Double
        Dim _VarCompare2 As Double = ConvertToDouble(_VarCompare2In)
        Dim _FieldReturn As String = ConvertToString(_FieldReturnIn)
        Dim _FieldCompare1 As String = ConvertToString(_FieldCompare1In)
        Dim _FieldCompare2 As String = ConvertToString(_FieldCompare2In)
        If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then
            Try
                Dim _result As Double = _Datatable.AsEnumerable().Where(Function(row) CBool(row.Field(Of Double?)(_FieldCompare1) = _VarCompare1) AndAlso If(row.Field(Of Double?)(_FieldCompare2) = _VarCompare2, False)).Sum(Function(row) row.Field(Of Double?)(_FieldReturn))
                Return _result
            Catch ex As Exception

            End Try
        End If
        Return 0
    End Function
#End Region


End Class
