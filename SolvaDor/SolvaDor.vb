Imports System.IO
Imports System.Xml
Imports Microsoft.Win32
Imports System.Net
Imports System.Diagnostics
Imports System.Management
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Shared text, number, date, encoding and machine-information helpers. Most public methods take
''' Object and pass it through ConvertTo_String or ConvertTo_Double first, so DBNull, Nothing,
''' surrounding blanks and control characters are normalised before any parsing. The only instance
''' state is the TripleDes field, which is used by EncryptData and DecryptData.
''' </summary>
Public Class SolvaDor

    ''' <summary>
    ''' Row 0 lists the plain target letters. Row i (1 to 14) lists the accented forms that
    ''' RemoveSign4VietnameseString maps to character i-1 of row 0. For example, row 1 maps to 'a',
    ''' row 2 to 'A', row 11 ("đ") to 'd' and row 14 to 'Y'. Rows and target letters must stay
    ''' aligned one-to-one when entries are added.
    ''' </summary>
    Private ReadOnly VietnameseSigns As String() = New String() {"aAeEoOuUiIdDyY", "áàạảãâấầậẩẫăắằặẳẵ", "ÁÀẠẢÃÂẤẦẬẨẪĂẮẰẶẲẴ", "éèẹẻẽêếềệểễ", "ÉÈẸẺẼÊẾỀỆỂỄ", "óòọỏõôốồộổỗơớờợởỡ", "ÓÒỌỎÕÔỐỒỘỔỖƠỚỜỢỞỠ", "úùụủũưứừựửữ", "ÚÙỤỦŨƯỨỪỰỬỮ", "íìịỉĩ", "ÍÌỊỈĨ", "đ", "Đ", "ýỳỵỷỹ", "ÝỲỴỶỸ"}
    ''' <summary>
    ''' Shared by EncryptData and DecryptData. Each call overwrites Key and IV before use, so no key
    ''' survives from one call to the next.
    ''' </summary>
    Dim TripleDes As New TripleDESCryptoServiceProvider
    ''' <summary>
    ''' Builds a lowercase, accent-free, space-free token, for example " Nguyễn Văn A " becomes
    ''' "nguyenvana". Characters outside the replacement list, such as '@' and '.', pass through
    ''' unchanged.
    ''' </summary>
    Public Function VietHoaKhongDau_Email(ByVal valueIn As Object) As String
        Dim _RESULT As String = ConvertTo_String(valueIn)
        ' Nothing, DBNull and blank input all arrive here as "" through ConvertTo_String and
        ' return "" without running the replacement passes.
        If _RESULT = "" Then
            Return ""
        End If
        ' Lowercasing first is what lets the table below list only lowercase accented letters.
        ' Uppercase accented input is covered because ToLower turns it into these forms.
        _RESULT = _RESULT.Trim.ToLower
        ' The whole replacement list runs five times. Each Replace is a full string scan, so the
        ' cost grows with input length times about 450 scans.
        For i As Integer = 1 To 5
            _RESULT = _RESULT.Replace("ấ", "a")
            _RESULT = _RESULT.Replace("ầ", "a")
            _RESULT = _RESULT.Replace("ẩ", "a")
            _RESULT = _RESULT.Replace("ẫ", "a")
            _RESULT = _RESULT.Replace("ậ", "a")
            _RESULT = _RESULT.Replace("ắ", "a")
            _RESULT = _RESULT.Replace("ằ", "a")
            _RESULT = _RESULT.Replace("ẳ", "a")
            _RESULT = _RESULT.Replace("ẵ", "a")
            _RESULT = _RESULT.Replace("ặ", "a")
            _RESULT = _RESULT.Replace("á", "a")
            _RESULT = _RESULT.Replace("à", "a")
            _RESULT = _RESULT.Replace("ả", "a")
            _RESULT = _RESULT.Replace("ã", "a")
            _RESULT = _RESULT.Replace("ạ", "a")
            _RESULT = _RESULT.Replace("â", "a")
            _RESULT = _RESULT.Replace("ă", "a")
            _RESULT = _RESULT.Replace("ế", "e")
            _RESULT = _RESULT.Replace("ề", "e")
            _RESULT = _RESULT.Replace("ể", "e")
            _RESULT = _RESULT.Replace("ễ", "e")
            _RESULT = _RESULT.Replace("ệ", "e")
            _RESULT = _RESULT.Replace("é", "e")
            _RESULT = _RESULT.Replace("è", "e")
            _RESULT = _RESULT.Replace("ẻ", "e")
            _RESULT = _RESULT.Replace("ẽ", "e")
            _RESULT = _RESULT.Replace("ẹ", "e")
            _RESULT = _RESULT.Replace("ê", "e")
            _RESULT = _RESULT.Replace("í", "i")
            _RESULT = _RESULT.Replace("ì", "i")
            _RESULT = _RESULT.Replace("ỉ", "i")
            _RESULT = _RESULT.Replace("ĩ", "i")
            _RESULT = _RESULT.Replace("ị", "i")
            _RESULT = _RESULT.Replace("ố", "o")
            _RESULT = _RESULT.Replace("ồ", "o")
            _RESULT = _RESULT.Replace("ổ", "o")
            _RESULT = _RESULT.Replace("ỗ", "o")
            _RESULT = _RESULT.Replace("ộ", "o")
            _RESULT = _RESULT.Replace("ớ", "o")
            _RESULT = _RESULT.Replace("ờ", "o")
            _RESULT = _RESULT.Replace("ở", "o")
            _RESULT = _RESULT.Replace("ỡ", "o")
            _RESULT = _RESULT.Replace("ợ", "o")
            _RESULT = _RESULT.Replace("ứ", "u")
            _RESULT = _RESULT.Replace("ừ", "u")
            _RESULT = _RESULT.Replace("ử", "u")
            _RESULT = _RESULT.Replace("ữ", "u")
            _RESULT = _RESULT.Replace("ự", "u")
            _RESULT = _RESULT.Replace("ý", "y")
            _RESULT = _RESULT.Replace("ỳ", "y")
            _RESULT = _RESULT.Replace("ỷ", "y")
            _RESULT = _RESULT.Replace("ỹ", "y")
            _RESULT = _RESULT.Replace("ỵ", "y")
            _RESULT = _RESULT.Replace("ó", "o")
            _RESULT = _RESULT.Replace("ò", "o")
            _RESULT = _RESULT.Replace("ỏ", "o")
            _RESULT = _RESULT.Replace("õ", "o")
            _RESULT = _RESULT.Replace("ọ", "o")
            _RESULT = _RESULT.Replace("ô", "o")
            _RESULT = _RESULT.Replace("ơ", "o")
            _RESULT = _RESULT.Replace("ú", "u")
            _RESULT = _RESULT.Replace("ù", "u")
            _RESULT = _RESULT.Replace("ủ", "u")
            _RESULT = _RESULT.Replace("ũ", "u")
            _RESULT = _RESULT.Replace("ụ", "u")
            _RESULT = _RESULT.Replace("ư", "u")
            ' "đ" is the only consonant in the list, and it maps to plain "d".
            _RESULT = _RESULT.Replace("đ", "d")
            _RESULT = _RESULT.Replace("à", "a")
            _RESULT = _RESULT.Replace("ạ", "a")
            _RESULT = _RESULT.Replace("á", "a")
            _RESULT = _RESULT.Replace("ò", "o")
            _RESULT = _RESULT.Replace("ỷ", "y")
            _RESULT = _RESULT.Replace("ọ", "o")
            _RESULT = _RESULT.Replace("è", "e")
            _RESULT = _RESULT.Replace("ẻ", "e")
            _RESULT = _RESULT.Replace("ẹ", "e")
            _RESULT = _RESULT.Replace("ị", "i")
            _RESULT = _RESULT.Replace("ụ", "u")
            _RESULT = _RESULT.Replace("ó", "o")
            _RESULT = _RESULT.Replace("ũ", "u")
            _RESULT = _RESULT.Replace("ì", "i")
            _RESULT = _RESULT.Replace("ủ", "u")
            _RESULT = _RESULT.Replace("ỏ", "o")
            _RESULT = _RESULT.Replace("é", "e")
            _RESULT = _RESULT.Replace("é", "e")
            _RESULT = _RESULT.Replace("ả", "a")
            _RESULT = _RESULT.Replace("ã", "a")
            _RESULT = _RESULT.Replace("ả", "a")
            _RESULT = _RESULT.Replace("ẽ", "e")
            ' Every space is dropped, including spaces between words, so the result is one
            ' unbroken token.
            _RESULT = _RESULT.Replace(" ", "")
        Next
        Return _RESULT.Trim
    End Function
    ''' <summary>
    ''' Lowercases the input and strips Vietnamese accents like VietHoaKhongDau_Email. It also turns
    ''' '.', '?' and ':' into spaces and keeps the words separated instead of joining them.
    ''' </summary>
    Public Function VietHoaKhongDau(ByVal value1 As Object) As String
        Dim _RESULT As String = ConvertTo_String(value1).ToLower
        If _RESULT = "" Then
            Return ""
        End If
        ' Each pass halves any run of spaces through the final Replace("  ", " "). Five passes
        ' therefore shrink a run of up to 32 spaces to one: 32→16→8→4→2→1.
        For i As Integer = 1 To 5
            ' Punctuation becomes a space rather than being deleted, so "a.b" stays two words ("a
            ' b").
            _RESULT = _RESULT.Replace(".", " ")
            _RESULT = _RESULT.Replace("?", " ")
            _RESULT = _RESULT.Replace("ấ", "a")
            _RESULT = _RESULT.Replace("ầ", "a")
            _RESULT = _RESULT.Replace("ẩ", "a")
            _RESULT = _RESULT.Replace("ẫ", "a")
            _RESULT = _RESULT.Replace("ậ", "a")
            _RESULT = _RESULT.Replace("ắ", "a")
            _RESULT = _RESULT.Replace("ằ", "a")
            _RESULT = _RESULT.Replace("ẳ", "a")
            _RESULT = _RESULT.Replace("ẵ", "a")
            _RESULT = _RESULT.Replace("ặ", "a")
            _RESULT = _RESULT.Replace("á", "a")
            _RESULT = _RESULT.Replace("à", "a")
            _RESULT = _RESULT.Replace("ả", "a")
            _RESULT = _RESULT.Replace("ã", "a")
            _RESULT = _RESULT.Replace("ạ", "a")
            _RESULT = _RESULT.Replace("â", "a")
            _RESULT = _RESULT.Replace("ă", "a")
            _RESULT = _RESULT.Replace("ế", "e")
            _RESULT = _RESULT.Replace("ề", "e")
            _RESULT = _RESULT.Replace("ể", "e")
            _RESULT = _RESULT.Replace("ễ", "e")
            _RESULT = _RESULT.Replace("ệ", "e")
            _RESULT = _RESULT.Replace("é", "e")
            _RESULT = _RESULT.Replace("è", "e")
            _RESULT = _RESULT.Replace("ẻ", "e")
            _RESULT = _RESULT.Replace("ẽ", "e")
            _RESULT = _RESULT.Replace("ẹ", "e")
            _RESULT = _RESULT.Replace("ê", "e")
            _RESULT = _RESULT.Replace("í", "i")
            _RESULT = _RESULT.Replace("ì", "i")
            _RESULT = _RESULT.Replace("ỉ", "i")
            _RESULT = _RESULT.Replace("ĩ", "i")
            _RESULT = _RESULT.Replace("ị", "i")
            _RESULT = _RESULT.Replace("ố", "o")
            _RESULT = _RESULT.Replace("ồ", "o")
            _RESULT = _RESULT.Replace("ổ", "o")
            _RESULT = _RESULT.Replace("ỗ", "o")
            _RESULT = _RESULT.Replace("ộ", "o")
            _RESULT = _RESULT.Replace("ớ", "o")
            _RESULT = _RESULT.Replace("ờ", "o")
            _RESULT = _RESULT.Replace("ở", "o")
            _RESULT = _RESULT.Replace("ỡ", "o")
            _RESULT = _RESULT.Replace("ợ", "o")
            _RESULT = _RESULT.Replace("ứ", "u")
            _RESULT = _RESULT.Replace("ừ", "u")
            _RESULT = _RESULT.Replace("ử", "u")
            _RESULT = _RESULT.Replace("ữ", "u")
            _RESULT = _RESULT.Replace("ự", "u")
            _RESULT = _RESULT.Replace("ý", "y")
            _RESULT = _RESULT.Replace("ỳ", "y")
            _RESULT = _RESULT.Replace("ỷ", "y")
            _RESULT = _RESULT.Replace("ỹ", "y")
            _RESULT = _RESULT.Replace("ỵ", "y")
            _RESULT = _RESULT.Replace("ó", "o")
            _RESULT = _RESULT.Replace("ò", "o")
            _RESULT = _RESULT.Replace("ỏ", "o")
            _RESULT = _RESULT.Replace("õ", "o")
            _RESULT = _RESULT.Replace("ọ", "o")
            _RESULT = _RESULT.Replace("ô", "o")
            _RESULT = _RESULT.Replace("ơ", "o")
            _RESULT = _RESULT.Replace("ú", "u")
            _RESULT = _RESULT.Replace("ù", "u")
            _RESULT = _RESULT.Replace("ủ", "u")
            _RESULT = _RESULT.Replace("ũ", "u")
            _RESULT = _RESULT.Replace("ụ", "u")
            _RESULT = _RESULT.Replace("ư", "u")
            _RESULT = _RESULT.Replace("đ", "d")
            _RESULT = _RESULT.Replace("à", "a")
            _RESULT = _RESULT.Replace("ạ", "a")
            _RESULT = _RESULT.Replace("á", "a")
            _RESULT = _RESULT.Replace("ò", "o")
            _RESULT = _RESULT.Replace("ỷ", "y")
            _RESULT = _RESULT.Replace("ọ", "o")
            _RESULT = _RESULT.Replace("è", "e")
            _RESULT = _RESULT.Replace("ẻ", "e")
            _RESULT = _RESULT.Replace("ẹ", "e")
            _RESULT = _RESULT.Replace("ị", "i")
            _RESULT = _RESULT.Replace("ụ", "u")
            _RESULT = _RESULT.Replace("ó", "o")
            _RESULT = _RESULT.Replace("ũ", "u")
            _RESULT = _RESULT.Replace("ì", "i")
            _RESULT = _RESULT.Replace("ủ", "u")
            _RESULT = _RESULT.Replace("ỏ", "o")
            _RESULT = _RESULT.Replace("é", "e")
            _RESULT = _RESULT.Replace("é", "e")
            _RESULT = _RESULT.Replace("ả", "a")
            _RESULT = _RESULT.Replace("ã", "a")
            _RESULT = _RESULT.Replace("ả", "a")
            _RESULT = _RESULT.Replace("ẽ", "e")
            _RESULT = _RESULT.Replace(":", " ")
            _RESULT = _RESULT.Replace("  ", " ")
        Next
        ' The result is not trimmed. A trailing '.' therefore leaves a trailing space, for example
        ' "Hà Nội." becomes "ha noi ".
        Return _RESULT
    End Function

    ''' <summary>
    ''' Produces an identifier-like ASCII string. Accents are mapped through VietnameseSigns, every
    ''' other non-alphanumeric character becomes '_', and one leading and one trailing '_' are
    ''' removed. Example: "Hà Nội!" becomes "Ha-Noi-" after filtering, then "Ha_Noi_", then
    ''' "Ha_Noi".
    ''' </summary>
    Public Function RemoveSign4VietnameseString(ByVal str1 As Object) As String
        Dim str As String = ConvertTo_String(str1)
        ' Whitespace-only input falls through to the final Return "".
        If str.Trim().Length > 0 Then
            Dim strFormD As String = str
            ' Starts at row 1 because row 0 holds the targets. Each accented character is replaced
            ' across the whole string before the next one is handled.
            For i As Integer = 1 To VietnameseSigns.Length - 1
                For j As Integer = 0 To VietnameseSigns(i).Length - 1
                    strFormD = strFormD.Replace(VietnameseSigns(i)(j), VietnameseSigns(0)(i - 1))
                Next
            Next
            ' Keeps only ASCII letters, digits and '-'. Spaces, punctuation and any letter not
            ' covered by VietnameseSigns all become '-', and the next step turns them into '_'.
            Dim Result1 = strFormD.Select(Function(ch) If(((ch >= "a"c) AndAlso (ch <= "z"c)) OrElse ((ch >= "A"c) AndAlso (ch <= "Z"c)) OrElse ((ch >= "0"c) AndAlso (ch <= "9"c)) OrElse (ch = "-"c), ch, "-"c)).ToArray()
            str = New String(Result1)
            ' Two rounds of "__"→"_" shrink runs of up to four underscores to one. Because spaces
            ' were already turned into '-', the later space replacements have nothing left to
            ' change.
            str = str.Replace("-", "_").Replace("__", "_")
            'Continue to clean
            str = str.Replace("__", "_").Replace("  ", " ").Replace(" ", "_").Trim()

            ' Only one underscore is removed at each end. For example, "__x" that survived the
            ' collapsing would still start with '_'.
            If (str.Length > 0) Then
                If (str.Substring(0, 1) = "_") Then
                    str = str.Substring(1, str.Length - 1)
                End If
            End If

            If (str.Length > 0) Then
                If (str.Substring(str.Length - 1, 1) = "_") Then
                    str = str.Substring(0, str.Length - 1)
                End If
            End If

            Return str
        End If

        Return ""
    End Function
    ''' <summary>
    ''' Reads text written with '.' as the thousands separator and ',' as the decimal separator.
    ''' With a culture whose decimal separator is '.', "1.234,5" becomes "1234,5", then "1234.5",
    ''' then 1234.5. Note that "12.5" also loses its dot and yields 125.
    ''' </summary>
    Public Function ConverStringToNumber(ByVal _Str As Object) As Double
        Try
            Dim _s As String = ConvertTo_String(_Str)
            If _s = "" Then
                Return 0
            End If
            ' The comma is swapped for the current culture's separator so that the culture-aware
            ' Double.TryParse inside ConvertTo_Double accepts it.
            Dim decimalSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            Dim _strtemp As String = _s
            If Not (_s = "") Then
                _strtemp = _strtemp.Replace(".", "")
                _strtemp = _strtemp.Replace(",", decimalSeparator)
                Return ConvertTo_Double(_strtemp)
            Else
                Return 0

            End If
        Catch ex As Exception
            Return 0

        End Try
    End Function

    ''' <summary>
    ''' Formats a number with DauhangnganVN inserted every three digits from the right of the
    ''' integer part. The decimal mark is ',' when the grouping character is '.', and '.' for any
    ''' other grouping character. Zero, empty and unparseable values return "".
    ''' </summary>
    Public Function HienThiTienTe(ByVal Sotien As Object, ByVal DauhangnganVN As Char) As String
        If ConvertTo_Double(Sotien) = 0 Then Return ""
        Dim NumberDecimalSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Dim strDecimalSeparator As String = ","
        ' This pairing keeps the two marks distinct, so '.' grouping gives "1.234,5" and ','
        ' grouping gives "1,234.5".
        Select Case DauhangnganVN
            Case "."
                strDecimalSeparator = ","
            Case Else
                strDecimalSeparator = "."
        End Select
        ' The value's own ToString is split on the current culture's decimal separator. Input must
        ' therefore already use that culture's separator for the fraction to be recognised.
        Dim tmp As String() = Split(Sotien.ToString, NumberDecimalSeparator)
        If tmp.Length > 1 Then
            Dim slen As Int16 = Len(tmp(0))
            Dim S1 As String = ""
            If slen > 3 Then
                Dim Str1 As String = tmp(0)
                S1 = ""
                ' Peels three digits at a time from the right. For "1234567": S1 becomes ".567"
                ' with Str1 "1234", then ".234.567" with Str1 "1", and the result is "1.234.567".
                ' With a fraction "5" and '.' grouping, the method returns "1.234.567,5".
                Do Until slen <= 3
                    S1 = DauhangnganVN & Right(Str1, 3) & S1
                    Str1 = Left(Str1, (slen - 3))
                    slen = Len(Str1)
                Loop
                S1 = (Str1 & S1)
            Else
                S1 = tmp(0)
            End If
            ' A minus sign counts as a character in the grouping. "-123456" becomes "-" +
            ' ".123.456", and this Replace removes the separator right after the sign.
            Return (S1 & strDecimalSeparator & tmp(1)).Replace("-.", "-")
        Else
            ' The branch for values with no fractional part in their string form. It uses the same
            ' grouping loop on the whole string.
            Dim slen As Int16 = Len(Sotien.ToString)
            Dim S1 As String = ""
            If slen > 3 Then
                Dim Str1 As String = Sotien.ToString()
                S1 = ""
                Do Until slen <= 3
                    S1 = DauhangnganVN & Right(Str1, 3) & S1
                    Str1 = Left(Str1, (slen - 3))
                    slen = Len(Str1)
                Loop
                S1 = (Str1 & S1)
            Else
                S1 = Sotien.ToString()
            End If
            Return S1.Replace("-.", "-")
        End If


    End Function
    ''' <summary>
    ''' Formats with '.' grouping and ',' decimals, and returns "" for zero.
    ''' </summary>
    Public Function ConverNumberToString(ByVal Sotien As Object) As String
        Return HienThiTienTe(Sotien, ".")
    End Function


    ''' <summary>
    ''' Produces an uppercase A–Z/0–9/_ key from arbitrary text. For example, "Công ty ABC" becomes
    ''' "CONG_TY_ABC". Runs of underscores collapse to one, and leading and trailing underscores are
    ''' removed unless they are the only character left.
    ''' </summary>
    Public Function KyTuDacBiet(ByVal Str1 As Object) As String
        Dim S As String = ConvertTo_String(Str1).ToUpper
        Dim chuso As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"
        ' Apostrophes become separators before the other cleaning runs, so "O'NEIL" keeps two
        ' parts ("O_NEIL").
        If S.Contains("'") Then
            S = S.Replace("'", "_")
        End If

        If S.Length > 0 Then
            ' Hyphens are deleted, not turned into separators, so "A-B" becomes "AB".
            ' RemoveSign4VietnameseString would otherwise turn them into '_'.
            S = S.Replace("-", "")
            ' Input is already uppercase, so only the uppercase rows of VietnameseSigns apply
            ' here.
            S = RemoveSign4VietnameseString(S)
            S = S.Replace("""", "")
            If S.Trim.Length > 0 Then
                Dim l As Integer = S.Length

                ' GetChar is 1-based. Each replacement swaps one character for one, so S keeps
                ' length l throughout the loop.
                For i As Integer = 1 To l
                    Dim s2 As Char = GetChar(S, i)
                    If Not s2 = "_" Then
                        If chuso.Contains(s2) = False Then

                            S = S.Replace(s2, "_")
                        End If
                    End If
                Next
            End If
            ' Each of these loops stops as soon as the pattern is gone. The 100-iteration cap only
            ' bounds the work.
            For i As Integer = 1 To 100
                If S.Contains(" ") Then
                    S = S.Replace(" ", "_")
                Else
                    Exit For
                End If
            Next
            For i As Integer = 1 To 100
                If S.Contains("__") Then
                    S = S.Replace("__", "_")
                Else
                    Exit For
                End If
            Next
            ' Strips leading underscores one by one but never empties the string. A string of just
            ' "_" stays "_".
            For i As Integer = 1 To 100
                If S.Length = 0 Then Exit For
                Dim X As Char = GetChar(S, 1)
                If X = "_" Then
                    If S.Length - 1 > 0 Then
                        S = S.Substring(1, S.Length - 1)
                    Else
                        Exit For
                    End If
                Else
                    Exit For
                End If
            Next
            ' Same as the previous loop but for trailing underscores, checked with GetChar at
            ' position S.Length.
            For i As Integer = 1 To 100
                If S.Length = 0 Then Exit For
                Dim X As Char = GetChar(S, S.Length)
                If X = "_" Then
                    If S.Length - 1 > 0 Then
                        S = S.Substring(0, S.Length - 1)
                    Else
                        Exit For
                    End If
                Else
                    Exit For
                End If
            Next


        End If
        ' The last cleanup runs even when S was empty: apostrophes are removed, and '^', '|' and
        ' '-' become '_'.
        S = S.Replace("'", "").Replace("^", "_").Replace("|", "_")
        S = S.Replace("-", "_").Replace("^", "_").Replace("|", "_")
        Return S
    End Function

    ''' <summary>
    ''' Converts any value to a trimmed string with all control characters (tabs, newlines and
    ''' similar) removed. DBNull and Nothing give "", and an exception while converting also leaves
    ''' "". Example: " a" &amp; vbTab &amp; "b " becomes "ab".
    ''' </summary>
    Public Function ConvertTo_String(ByVal objValue As Object) As String
        Dim strReturn As String = ""
        Try
            If Not IsDBNull(objValue) Then
                If Not objValue Is Nothing Then
                    ' Works on an Object argument through late-bound conversion to String.
                    ' Non-string values therefore go through ToString in the Else branch.
                    If String.IsNullOrEmpty(objValue) Then
                        strReturn = ""
                    Else
                        strReturn = objValue.ToString.Trim
                    End If
                End If
            End If
            strReturn = New String(strReturn.Where(Function(c) Not Char.IsControl(c)).ToArray)
        Catch ex As Exception

        End Try
        Return strReturn.Trim
    End Function
    ''' <summary>
    ''' Returns 0 for Nothing, DBNull, blank and unparseable input instead of throwing. Callers
    ''' cannot tell a real 0 from a failed parse.
    ''' </summary>
    Public Function ConvertTo_Double(ByVal objValue As Object) As Double

        Try
            Dim S As String = ConvertTo_String(objValue)
            If Not S = "" Then
            Else
                Return 0
            End If
            Try
                If Not IsDBNull(S) Then
                    If Not objValue Is Nothing Then
                        Dim outNumber As Double
                        ' Double.TryParse uses the current culture, so "1,5" and "1.5" parse
                        ' differently depending on the machine's regional settings.
                        If Double.TryParse(S, outNumber) = True Then
                            Return outNumber
                        Else
                            Return 0
                        End If
                    Else
                        Return 0
                    End If

                Else
                    Return 0
                End If
            Catch ex As Exception
                Return 0
            End Try
        Catch ex As Exception
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' Parses with Date.TryParse under the current culture. Nothing, DBNull and unparseable input
    ''' all return the current date and time rather than failing.
    ''' </summary>
    Public Function ConvertToDate(ByVal objValue As Object) As Date
        If Not IsDBNull(objValue) Then
            If Not objValue Is Nothing Then
                Dim datevalue As Date

                If Date.TryParse(objValue, datevalue) Then
                    Return datevalue
                Else
                    Return Now()
                End If
            Else
                Return Now()
            End If
        Else
            Return Now()
        End If

    End Function
    ''' <summary>
    ''' Reads an amount in Vietnamese words in groups of three digits. Example: 1250000 splits into
    ''' "000" (skipped), "250" → "hai trăm năm mươi " plus "nghìn ", and "1" → "một " plus "triệu ".
    ''' The result is "Một triệu hai trăm năm mươi nghìn đồng.".
    ''' </summary>
    Public Function MoneyInWord(ByVal sSoTien1 As Double) As String

        Try
            ' Whole đồng, digits only: the sign is read out in front, a fraction is rounded.
            Dim sSoTien As String = Math.Abs(sSoTien1).ToString("0")
            ' Indexed by group position counted from the right. A seventh non-empty group would
            ' index past the array and end in the catch below.
            Dim sUnits() As String = {"", "nghìn ", "triệu ", "tỷ ", "nghìn ", "triệu "}
            Dim sRowNum As String
            Dim sResult As String = ""
            Dim i As Byte
            Dim sNumber As String

            ' getNum takes up to three trailing digits, and Left then removes that many, so the
            ' loop ends once the string is empty.
            While Not sSoTien.Equals("")
                If (sSoTien.Length <> 0) Then
                    sRowNum = getNum(sSoTien)
                    sSoTien = Left(sSoTien, sSoTien.Length - sRowNum.Length)
                    sNumber = numInWords(sRowNum)
                    sRowNum = sNumber
                    ' An all-zero group produces no words and therefore no unit. The counter i
                    ' still advances, so later groups get the correct unit.
                    If Not sRowNum.Equals("") Then
                        sNumber = sNumber + sUnits(i)
                        sResult = sNumber + sResult
                    End If
                    i = i + 1
                End If
            End While
            ' The existing sign comment is carried out here. The word is added only when there are
            ' words to prefix.
            If sSoTien1 < 0 AndAlso sResult <> "" Then sResult = "âm " & sResult
            ' Capitalises the first letter. For an amount of 0, sResult is empty, Right is called
            ' with length -1 and throws, and the catch returns "Không đồng.".
            sNumber = UCase(Microsoft.VisualBasic.Left(sResult, 1))

            Return (sNumber & Right(sResult, Len(sResult) - 1)).Trim & " đồng."
        Catch ex As Exception
            Return "Không đồng."

        End Try
    End Function

    ''' <summary>
    ''' Returns the last three characters, or the whole string when it is shorter. That is the next
    ''' group to read, working right to left.
    ''' </summary>
    Private Function getNum(ByVal sSoTienIn As Object) As String
        Dim SSotien As String = ConvertTo_String(sSoTienIn)
        If SSotien.Length >= 3 Then
            Return Right(SSotien, 3)
        Else
            Return Right(SSotien, SSotien.Length)
        End If

    End Function
    ''' <summary>
    ''' Converts a one- to three-digit group into words. Examples: "105" → "một trăm linh năm ",
    ''' "215" → "hai trăm mười lăm ", "21" → "hai mươi mốt ", "5" → "năm ". Digit comparisons rely
    ''' on late-bound conversion of single characters to numbers.
    ''' </summary>
    Private Function numInWords(ByVal sSoTienIn As Object) As String
        Dim Value As String = ConvertTo_String(sSoTienIn)
        Dim sResult As String = ""
        Dim linh As Boolean
        Dim muoi As Boolean
        Dim nTemp As String = Value
        Dim sDigits() As String = {"không ", "một ", "hai ", "ba ", "bốn ", "năm ", "sáu ", "bảy ", "tám ", "chín "}

        ' "000" gives no "trăm" and so yields "". Any other three-digit group reads its hundreds
        ' digit, including "không trăm" for inner groups such as "050".
        If Value.Length = 3 Then
            If (Left(Value, 1) = 0 And Left(Right(Value, 2), 1) = 0 And Right(Value, 1) = 0) Then
            Else
                sResult = sDigits(Left(Value, 1)) & "trăm "

            End If

            Value = Right(Value, 2)

        End If
        ' A zero tens digit sets linh and writes "linh" only when a units digit follows. A tens
        ' digit of 1 gives "mười" without setting muoi. Digits 2–9 give "<digit> mươi" and set
        ' muoi.
        If Value.Length = 2 Then
            If Left(Value, 1) = 0 Then
                If Not Right(Value, 1) = 0 Then
                    sResult = sResult & "linh "
                End If

                linh = True
            Else
                If Left(Value, 1) = 1 Then
                    sResult = sResult & "mười "
                Else
                    sResult = sResult & sDigits(Left(Value, 1)) & "mươi "
                    muoi = True
                End If
            End If

            Value = Right(Value, 1)
        End If
        ' A zero units digit adds nothing, which is why "50" reads "năm mươi " with no trailing
        ' word.
        If Not Right(Value, 1) = 0 Then
            ' 5 reads "lăm" after a tens word and "năm" when the group is a single digit. After
            ' "linh" it falls to the plain digit branch and reads "năm".
            If Left(Value, 1) = 5 And Not linh = True Then
                If nTemp.Length = 1 Then
                    sResult = sResult & "năm "
                Else
                    sResult = sResult & "lăm "
                End If
            Else
                ' 1 reads "mốt" only after "<digit> mươi". After "mười", "linh" or alone it reads
                ' "một", for example "11" → "mười một".
                If Left(Value, 1) = 1 And muoi = True And Not linh = True And Not sResult = "" Then
                    sResult = sResult & "mốt "
                Else
                    sResult = sResult & sDigits(Left(Value, 1))
                End If
            End If

        Else

        End If

        Return sResult

    End Function


    ''' <summary>
    ''' With SokyTuIn 0 the two strings must be equal. With n &gt; 0, the first n characters of
    ''' strCompare must equal StrValue, for example ("ABCDEF", "ABC", 3) → True. Negative n, or n
    ''' longer than strCompare, gives False.
    ''' </summary>
    Public Function CompareString(ByVal strCompare As Object, ByVal StrValue As Object, ByVal SokyTuIn As Object) As Boolean
        Dim cmp As String = ConvertTo_String(strCompare)
        Dim val As String = ConvertTo_String(StrValue)
        Dim sokytu As Double = ConvertTo_Double(SokyTuIn)

        If sokytu = 0 Then
            If cmp = val Then
                Return True
            Else
                Return False
            End If
        ElseIf sokytu > 0 Then
            Dim l As Integer = cmp.Length
            ' Checked before Substring, which would otherwise throw for a length past the end of
            ' cmp.
            If sokytu > l Then
                Return False
            ElseIf sokytu = l Then
                If cmp = val Then
                    Return True
                Else
                    Return False
                End If
            Else

                ' Only strCompare is cut. StrValue must equal that prefix exactly, so a longer
                ' StrValue never matches.
                If cmp.Substring(0, sokytu) = val Then
                    Return True
                Else
                    Return False
                End If

            End If


        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Formats a date as "Ngày &lt;d&gt; tháng &lt;m&gt; năm &lt;yyyy&gt;" without zero padding.
    ''' Nothing, DBNull and values that Convert.ToDateTime rejects all return "".
    ''' </summary>
    Public Function ConvertDatetoStringNgayThangNam(ByVal _st As Object) As String

        If IsNothing(_st) Then Return ""
        If IsDBNull(_st) Then Return ""
        Try
            ' Convert.ToDateTime parses strings with the current culture, so the same text can
            ' give a different day and month on another machine.
            _st = Convert.ToDateTime(_st)
            If IsDate(_st) Then
                Dim _s As Date = _st
                Return "Ngày " & _s.Day & " tháng " & _s.Month & " năm " & _s.Year
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Reorders a slash-separated date string for the server format. "DD/MM/YYYY" input has its
    ''' first two parts swapped, so parts 25, 12 and a year come out as 12/25/year. Any other format
    ''' string returns the text unchanged.
    ''' </summary>
    Public Function ConvertStringtoString_Server(ByVal _ngayIn As Object, ByVal _KieuIn As Object) As String
        Dim _Kieu As String = ConvertTo_String(_KieuIn)
        Dim _ngay As String = ConvertTo_String(_ngayIn)
        ' Only the first 10 characters are kept, which drops any time part after a dd/mm/yyyy
        ' date.
        If _ngay.Length >= 10 Then
            _ngay = _ngay.Substring(0, 10)
        End If

        Dim _tach As String() = _ngay.Trim.Split("/")
        If _tach.Count < 3 Then
            Return _ngay
        End If
        ' The format name is compared trimmed and case-insensitively, so "dd/mm/yyyy" also
        ' matches.
        Select Case _Kieu.Trim.ToUpper()
            Case "DD/MM/YYYY"
                Return _tach(1) & "/" & _tach(0) & "/" & _tach(2)
            Case "MM/DD/YYYY"
                Return _ngay
            Case Else
        End Select
        Return _ngay
    End Function
    ''' <summary>
    ''' Validates a slash date in the named order and returns it through Date_return. Input must be
    ''' at least 8 characters after truncation to 10, and must contain '/' and at least three parts.
    ''' An unknown format name returns False.
    ''' </summary>
    Public Function Check_StringisDate(ByVal _ngayIn As Object, ByVal _KieuIn As Object, ByRef Date_return As Date) As Boolean
        Dim _Kieu As String = ConvertTo_String(_KieuIn)
        Dim _ngay As String = ConvertTo_String(_ngayIn)
        If _ngay.Length >= 10 Then
            _ngay = _ngay.Substring(0, 10)
        End If
        If _ngay <> "" Then
            If _ngay.Contains("/") = False Then
                Return False
            End If
        Else
            Return False
        End If
        ' Eight characters is the shortest d/m/yyyy form, for example 1/1/ plus a four-digit year.
        If _ngay.Length < 8 Then Return False
        Dim _tach As String() = _ngay.Trim.Split("/")
        If _tach.Count < 3 Then
            Return False
        End If
        Select Case _Kieu.Trim.ToUpper()
            Case "DD/MM/YYYY"
                Try
                    ' DateSerial rolls over out-of-range parts, so day 31 of month 2 lands in
                    ' early March. Comparing Month and Day back with the input detects this.
                    ' Non-numeric parts make the conversion throw, which the catch turns into
                    ' False.
                    Date_return = DateSerial(_tach(2), _tach(1), _tach(0))
                    If Date_return.Month <> CInt(_tach(1)) OrElse Date_return.Day <> CInt(_tach(0)) Then Return False
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            Case "MM/DD/YYYY"
                Try
                    Date_return = DateSerial(_tach(2), _tach(0), _tach(1))
                    If Date_return.Month <> CInt(_tach(0)) OrElse Date_return.Day <> CInt(_tach(1)) Then Return False
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            Case Else
                Return False
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Same parsing as CheckDate, but it returns the date itself and falls back to the current date
    ''' and time on any failure. Callers cannot tell a parsed value from a failure except by
    ''' comparing with Now.
    ''' </summary>
    Public Function Convert_StringtoDate(ByVal _ngayIn As Object, ByVal _KieuIn As Object) As Date

        Dim _Kieu As String = ConvertTo_String(_KieuIn)
        Dim _ngay As String = ConvertTo_String(_ngayIn)
        If _ngay.Length >= 10 Then
            _ngay = _ngay.Substring(0, 10)
        End If
        Dim _thang, _nam, _ngaykq As Integer
        _nam = 0
        _thang = 0
        _ngaykq = 0
        Dim _ngayreturn As DateTime

        If _ngay.Trim <> "" Then
            If _ngay.Contains("/") = False Then
                Return Now
            End If
        Else
            Return Now
        End If
        ' The same minimum-length and part-count rules as Check_StringisDate apply before any
        ' number is parsed.
        If _ngay.Length < 8 Then Return Now
        Dim _tach As String() = _ngay.Trim.Split("/")

        If _tach.Count < 3 Then
            Return Now
        End If
        Select Case _Kieu.Trim.ToUpper()
            Case "DD/MM/YYYY"
                _ngaykq = ConvertTo_Double(_tach(0))
                _thang = ConvertTo_Double(_tach(1))
                Try
                    ' The year is the first four characters of the third part. A shorter year part
                    ' makes Substring throw, and in this branch that returns Now.
                    _nam = ConvertTo_Double(_tach(2).Substring(0, 4))
                Catch ex As Exception
                    Return Now
                End Try
                If _nam = 0 Then
                    Return Now
                End If
                If _thang = 0 Then
                    Return Now
                End If
                If _ngaykq = 0 Then
                    Return Now
                End If
                Try
                    _ngayreturn = DateSerial(_nam, _thang, _ngaykq)
                    ' A rolled-over date, such as day 30 of month 2, fails this round-trip check
                    ' and returns Now.
                    If _ngayreturn.Month <> _thang OrElse _ngayreturn.Day <> _ngaykq Then Return Now
                    Return _ngayreturn
                Catch ex As Exception
                    Return Now
                End Try

            Case "MM/DD/YYYY"
                _ngaykq = ConvertTo_Double(_tach(1))
                _thang = ConvertTo_Double(_tach(0))
                ' In this branch an exception is swallowed and _nam stays 0, so the check below
                ' still returns Now.
                Try
                    _nam = ConvertTo_Double(_tach(2).Substring(0, 4))
                Catch ex As Exception

                End Try
                If _nam = 0 Then
                    Return Now
                End If
                If _thang = 0 Then
                    Return Now
                End If
                If _ngaykq = 0 Then
                    Return Now
                End If
                Try
                    _ngayreturn = DateSerial(_nam, _thang, _ngaykq)
                    If _ngayreturn.Month <> _thang OrElse _ngayreturn.Day <> _ngaykq Then Return Now
                    Return _ngayreturn
                Catch ex As Exception
                    Return Now
                End Try

            Case Else
        End Select
        Return Now
    End Function
    ''' <summary>
    ''' Like Check_StringisDate, but it reads the year from the first four characters of the third
    ''' part through ConvertTo_Double. When the round-trip check fails, Ngayreturn keeps the
    ''' rolled-over date while the result is False.
    ''' </summary>
    Public Function CheckDate(ByVal _ngayIn As Object, ByVal _KieuIn As Object, ByRef Ngayreturn As Date) As Boolean

        Dim _Kieu As String = ConvertTo_String(_KieuIn)
        Dim _ngay As String = ConvertTo_String(_ngayIn)
        If _ngay.Length >= 10 Then
            _ngay = _ngay.Substring(0, 10)
        End If

        Dim _thang, _nam, _ngaykq As Integer
        _nam = 0
        _thang = 0
        _ngaykq = 0

        If _ngay.Trim <> "" Then
            If _ngay.Contains("/") = False Then
                Return False
            End If
        Else
            Return False
        End If

        If _ngay.Length < 8 Then Return False
        Dim _tach As String() = _ngay.Trim.Split("/")
        If _tach.Count < 3 Then
            Return False
        End If
        Select Case _Kieu.Trim.ToUpper()
            Case "DD/MM/YYYY"

                _ngaykq = ConvertTo_Double(_tach(0))

                _thang = ConvertTo_Double(_tach(1))
                Try
                    _nam = ConvertTo_Double(_tach(2).Substring(0, 4))

                Catch ex As Exception
                    Return False
                End Try

                If _nam = 0 Then
                    Return False
                End If
                If _thang = 0 Then
                    Return False
                End If
                If _ngaykq = 0 Then
                    Return False
                End If
                Try
                    ' DateSerial receives month and day as read. Month 13 or day 0 would roll over
                    ' and is rejected by the comparison on the next line.
                    Ngayreturn = DateSerial(_nam, _thang, _ngaykq)
                    If Ngayreturn.Month <> _thang OrElse Ngayreturn.Day <> _ngaykq Then Return False

                    Return True
                Catch ex As Exception
                    Return False
                End Try


            Case "MM/DD/YYYY"

                _ngaykq = ConvertTo_Double(_tach(1))

                _thang = ConvertTo_Double(_tach(0))
                Try
                    _nam = ConvertTo_Double(_tach(2).Substring(0, 4))
                Catch ex As Exception

                End Try
                If _nam = 0 Then
                    Return False
                End If
                If _thang = 0 Then
                    Return False
                End If
                If _ngaykq = 0 Then
                    Return False
                End If
                Try
                    Ngayreturn = DateSerial(_nam, _thang, _ngaykq)
                    If Ngayreturn.Month <> _thang OrElse Ngayreturn.Day <> _ngaykq Then Return False
                    Return True
                Catch ex As Exception
                    ' Only the MM/DD/YYYY branch shows the exception text to the user before
                    ' returning False.
                    MsgBox(ex.Message)
                    Return False
                End Try

            Case Else

        End Select
        Return False
    End Function
    ''' <summary>
    ''' Returns the last day of the given month. Non-numeric month or year input becomes 0 through
    ''' ConvertTo_Double before reaching DateSerial.
    ''' </summary>
    Public Function EndMonth(ByVal intMonthIn As Object, ByVal intYearIn As Object) As Date
        Dim ToiKy As Date
        Dim Ky, Nam As Double
        Ky = ConvertTo_Double(intMonthIn)
        Nam = ConvertTo_Double(intYearIn)
        ' Day 0 of the following month is the last day of this one. For month 2 in a leap year
        ' this gives the 29th, and month 12 rolls into January of the next year.
        ToiKy = DateSerial(Nam, Ky + 1, 0)

        ' FormatDateTime yields a short-date string, which is converted back to Date under the
        ' current culture.
        Return FormatDateTime(ToiKy, DateFormat.ShortDate)
    End Function
    ''' <summary>
    ''' Returns the first day of the given month. Month values outside 1–12 roll into neighbouring
    ''' years through DateSerial.
    ''' </summary>
    Public Function FirstMonth(ByVal intMonthIn As Object, ByVal intYearIn As Object) As Date
        Dim ongoaiky As Date
        Dim Ky, Nam As Double
        Ky = ConvertTo_Double(intMonthIn)
        Nam = ConvertTo_Double(intYearIn)

        ongoaiky = DateSerial(Nam, Ky, 1)

        Return FormatDateTime(ongoaiky, DateFormat.ShortDate)
    End Function
    ''' <summary>
    ''' Reverses Encrypt. It needs the same password and Base64 text produced by Encrypt. Malformed
    ''' Base64 throws FormatException from Convert.FromBase64String, and nothing here catches it.
    ''' </summary>
    Public Function Decrypt(ByVal textIn As Object, ByVal passwordIn As Object) As String
        Dim textinput As String = ConvertTo_String(textIn)
        Dim Password As String = ConvertTo_String(passwordIn)

        Dim RijndaelCipher As New RijndaelManaged
        Dim HashProvider As New MD5CryptoServiceProvider
        Dim PlainText As String = ""
        Dim Key As Byte() = New Byte(31) {}

        ' The 16-byte MD5 of the ASCII password fills a 32-byte key twice. Bytes 0–15 receive the
        ' hash, then bytes 15–30 receive it again, so Key(15) ends as HashKey(0) and Key(31) is
        ' never written. Encrypt must build the key identically.
        Dim HashKey As Byte() = HashProvider.ComputeHash(Encoding.ASCII.GetBytes(Password))
        Array.Copy(HashKey, 0, Key, 0, 16)
        Array.Copy(HashKey, 0, Key, 15, 16)

        RijndaelCipher.Key = Key
        ' ECB mode uses no IV, so encryption and decryption need only the key. RijndaelManaged's
        ' default padding and block size apply on both sides.
        RijndaelCipher.Mode = CipherMode.ECB

        Dim decryptor As ICryptoTransform = RijndaelCipher.CreateDecryptor()
        Dim encryptedText As Byte() = Convert.FromBase64String(textinput)

        ' The plaintext bytes are decoded as UTF-8, which matches the encoding Encrypt uses.
        PlainText = Encoding.UTF8.GetString(decryptor.TransformFinalBlock(encryptedText, 0, encryptedText.Length))
        Return PlainText
    End Function
    ''' <summary>
    ''' Encrypts UTF-8 text with the password-derived 256-bit key and returns Base64. The output is
    ''' only readable by Decrypt, not by DecryptData.
    ''' </summary>
    Public Function Encrypt(ByVal textIn As Object, ByVal passwordIn As Object) As String
        Dim Text1 As String = ConvertTo_String(textIn)
        Dim Password As String = ConvertTo_String(passwordIn)


        Dim RijndaelCipher As New RijndaelManaged
        Dim HashProvider As New MD5CryptoServiceProvider
        Dim CipherText As String = ""
        Dim Key As Byte() = New Byte(31) {}

        Dim HashKey As Byte() = HashProvider.ComputeHash(Encoding.ASCII.GetBytes(Password))
        Array.Copy(HashKey, 0, Key, 0, 16)
        Array.Copy(HashKey, 0, Key, 15, 16)

        RijndaelCipher.Key = Key
        RijndaelCipher.Mode = CipherMode.ECB


        Dim Encryptor As ICryptoTransform = RijndaelCipher.CreateEncryptor()

        ' UTF-8 here, unlike the UTF-16 used by EncryptData, so the two pairs of methods do not
        ' interoperate.
        Dim TextBytes As Byte() = Encoding.UTF8.GetBytes(Text1)

        CipherText = Convert.ToBase64String(Encryptor.TransformFinalBlock(TextBytes, 0, TextBytes.Length))

        Return CipherText
    End Function
    '****************************************************
    '*Purpose: Encrypt a sensitive string
    '*Inputs:  plainText - String to encrypt
    '*         key - Key used to encrypt string
    '*Returns: Base64 string containing the encrypted text
    '****************************************************
    Public Function EncryptData(ByVal plaintextIn As Object, ByVal keyIn As Object) As String

        ' Encrypts UTF-16 text with TripleDES and returns Base64. The key and IV are both derived
        ' from SHA1 hashes through TruncateHash, so DecryptData can rebuild them from the same key
        ' string.
        Dim plaintext As String = ConvertTo_String(plaintextIn)
        Dim key As String = ConvertTo_String(keyIn)
        ' TripleDES's default 192-bit key size gives 24 bytes. The 20-byte SHA1 hash is padded
        ' with four zero bytes by ReDim Preserve.
        TripleDes.Key = TruncateHash(key, TripleDes.KeySize \ 8)
        ' The IV comes from a fixed input, so it is the same on every call. The BlockSize of 64
        ' bits gives 8 bytes, taken from the start of the hash.
        TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)

        ''Transform the specified region of bytes.

        Dim textBytes As Byte() = UnicodeEncoding.Unicode.GetBytes(plaintext)
        Dim ms As New MemoryStream()
        Dim cs As New CryptoStream(ms, TripleDes.CreateEncryptor(), CryptoStreamMode.Write)

        cs.Write(textBytes, 0, textBytes.Length)
        ' FlushFinalBlock writes the padded last block. Without it, ms would miss the tail of the
        ' ciphertext.
        cs.FlushFinalBlock()
        Return Convert.ToBase64String(ms.ToArray())
    End Function

    '****************************************************
    '*Purpose: Decrypt a string that was encrypted using EncryptData
    '*Inputs:  encryptedtext - Base64 string to decrypt
    '*         key - Key used to encrypt string
    '*Assumes: key  contains what was used to encrypt string
    '*Returns: decrypted String
    '****************************************************
    Public Function DecryptData(ByVal encryptedtextIn As Object, ByVal keyIn As Object) As String

        ' Must derive key and IV exactly as EncryptData does. A different key string changes the
        ' key bytes while the IV stays the same.
        Dim encryptedtext As String = ConvertTo_String(encryptedtextIn)
        Dim key As String = ConvertTo_String(keyIn)
        ''Initialise Triple DES crypto service provider
        TripleDes.Key = TruncateHash(key, TripleDes.KeySize \ 8)
        TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)

        ''Transform the specified region of bytes.

        Dim encryptedBytes As Byte() = Convert.FromBase64String(encryptedtext)
        Dim ms As New MemoryStream()
        Dim cs As New CryptoStream(ms, TripleDes.CreateDecryptor(), CryptoStreamMode.Write)

        cs.Write(encryptedBytes, 0, encryptedBytes.Length)
        ' Padding is checked and removed here, so a wrong key or damaged data surfaces as an
        ' exception from this call.
        cs.FlushFinalBlock()

        ''Return the new string
        Return UnicodeEncoding.Unicode.GetString(ms.ToArray())
    End Function
    '****************************************************
    '*Purpose: Truncate hash to required length.
    '*Background:  Triple DES supports key lengths
    '*  of 128 or 192 bits, so the 160-bit SHA1 hash
    '*  is truncated or padded to the required size.
    '*
    '*Inputs:  key - key to hash
    '*         length - length of key in bytes
    '*Returns: truncated Byte Array of required size
    '****************************************************

    Private Function TruncateHash(ByVal keyIn As Object, ByVal lengthIn As Object) As Byte()

        ' Hashes the key string as UTF-16 with SHA1. ReDim Preserve then cuts the 20-byte hash to
        ' the requested length or pads it with zero bytes, for example 8 bytes for an IV or 24 for
        ' a key.
        Dim key As String = ConvertTo_String(keyIn)
        Dim length As Integer = ConvertTo_Double(lengthIn)
        Dim sha1 As New SHA1CryptoServiceProvider()

        ''Hash the key
        Dim keyBytes As Byte() = UnicodeEncoding.Unicode.GetBytes(key)
        Dim hash As Byte() = sha1.ComputeHash(keyBytes)

        ''Truncate or pad if necessary
        ReDim Preserve hash(length - 1)
        Return hash
    End Function
    '****************************************************
    '*Purpose: Encode string unicode character for database storage
    '*Inputs:  string to encode
    '*Assumes: Nothing
    '*Returns: Encoded String
    '****************************************************
    Public Function EncodeStringToBase64(ByVal stringToEncodeIn As Object) As String
        ' Base64 of the UTF-8 bytes. ConvertTo_String first trims the text and removes control
        ' characters, so line breaks in the input are not preserved.
        Dim stringtoEncode As String = ConvertTo_String(stringToEncodeIn)
        Return Convert.ToBase64String(Encoding.UTF8.GetBytes(stringtoEncode))
    End Function
    '****************************************************
    '*Purpose: Decode string unicode char from database
    '*Inputs:  string to decode
    '*Assumes: Nothing
    '*Returns: decoded String
    '****************************************************
    Public Function DecodeStringFromBase64(ByVal stringToDecodeIn As Object) As String
        ' Invalid Base64 throws FormatException to the caller.
        Dim stringtoDecode As String = ConvertTo_String(stringToDecodeIn)
        Return Encoding.UTF8.GetString(Convert.FromBase64String(stringtoDecode))
    End Function
    '****************************************************
    '*Purpose: Write xmlDocument as string
    '*Inputs:  XmlDocument
    '*Assumes: xmlDoc contains XmlDocument
    '*Returns: String with XmlDocument
    '****************************************************
    Public Function XmlDocument_AsString(ByVal xmlDoc As XmlDocument) As String

        ' Any write error returns "", so an empty result can mean failure or an empty document.
        Try
            Using sw As New StringWriter()
                Using xmlTextWriter As New XmlTextWriter(sw)
                    xmlDoc.WriteTo(xmlTextWriter)
                    Return sw.ToString()
                End Using
            End Using
        Catch ex As Exception

        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Functions to handle storing of files into a database
    ''' </summary>
    ''' <param name="fullfilenameIn"></param>
    ''' <returns></returns>
    Public Function SaveToDB(ByVal fullfilenameIn As Object) As String
        ' Reads the whole file into memory and returns it as one Base64 string. A missing file
        ' throws from File.ReadAllBytes.
        Dim fullfilename As String = ConvertTo_String(fullfilenameIn)
        Return Convert.ToBase64String(File.ReadAllBytes(fullfilename))
    End Function

    ''' <summary>
    ''' The Object overload cleans both arguments with ConvertTo_String. Calls with String arguments
    ''' bind to the String overload further down instead, which skips that cleaning.
    ''' </summary>
    Public Sub LoadFromDB(ByVal filedataIn As Object, ByVal Path_fullfilenameIn As Object)
        Dim filedata As String = ConvertTo_String(filedataIn)
        Dim Path_fullfilename As String = ConvertTo_String(Path_fullfilenameIn)

        File.WriteAllBytes(Path_fullfilename, Convert.FromBase64String(filedata))
    End Sub
    ''' <summary>
    ''' Creates a new empty file with a random name and the given extension in the temp folder, and
    ''' returns its path. The file stays on disk for the caller to use or delete.
    ''' </summary>
    Public Function GetTempFileName(ByVal [extension] As String) As String
        Dim Cout As Integer = 0
        Try
            ' Any exception from this delete attempt is ignored, so the method continues whatever
            ' happens here.
            System.IO.File.Delete(Path.GetTempPath() & "*.*")
        Catch ex As Exception

        End Try

        ' Up to 100 tries. FileMode.CreateNew raises IOException if the name already exists, which
        ' moves on to the next random name.
        For i As Integer = 1 To 100


            Dim temp As String = Path.GetRandomFileName()
            temp = Path.ChangeExtension(temp, [extension])
            temp = Path.Combine(Path.GetTempPath(), temp)
            Try
                ' Opening and closing the stream reserves the name by creating a zero-length file.
                Using newtemp = New FileStream(temp, FileMode.CreateNew)
                End Using
                Return temp
            Catch ex As IOException
                ' Ignore; try again
            End Try


        Next
        ' Reached only after 100 name collisions. Exceptions other than IOException are not caught
        ' and propagate instead.
        Return ""

    End Function
    ''' <summary>
    ''' Returns only a GUID file name with an optional extension. It has no directory, and no file
    ''' is created.
    ''' </summary>
    Public Function GetTempFilePathWithExtension(ByVal [extension] As String) As String
        If [extension] = "" Then
            Return Guid.NewGuid.ToString()
        End If
        Return Guid.NewGuid.ToString() + "." + [extension]
    End Function
    ''' <summary>
    ''' Releases a COM wrapper. Non-COM objects make ReleaseComObject throw, and the catch ignores
    ''' that.
    ''' </summary>
    Public Sub releaseObject(ByVal obj As Object)
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            obj = Nothing
        Catch ex As Exception
            obj = Nothing
        Finally
            ' Runs after both success and failure, forcing a full collection on every call.
            GC.Collect()
        End Try
    End Sub
    ''' <summary>
    ''' Validates a 10-digit number, or a 14-character one containing '-', by a check digit over the
    ''' first 10 characters. Blank input, after spaces are removed, counts as valid. Lengths other
    ''' than 10 or 14 are rejected.
    ''' </summary>
    Public Function IsValid_MST(ByVal MST As String) As Boolean

        MST = MST.Replace(" ", "")
        ' Empty is accepted as True, so callers that require a value must check for blank
        ' themselves.
        If MST.Trim = "" Then
            Return True
        End If
        If MST.Length < 10 Then
            Return False
        End If

        ' Only these two lengths are checked. For length 14, only the first 10 characters take
        ' part in the check, and the rest just needs to contain '-'.
        If (MST.Length = 10) Or (MST.Length = 14) Then
            Select Case MST.Length
                Case 10
                    Dim strMST As String = MST.Substring(0, 10)
                    If Not IsNumeric(strMST) Then
                        Return False
                    End If
                    ' The first nine digits are multiplied by these weights and summed. The tenth
                    ' digit must equal 10 minus the sum mod 11. For example, a remainder of 3
                    ' requires a last digit of 7, while a remainder of 0 requires 10, which no
                    ' single digit matches.
                    Dim multCode() As Integer = {31, 29, 23, 19, 17, 13, 7, 5, 3}
                    Dim sum As Double = 0
                    Try
                        For i As Integer = 0 To strMST.Length - 1 - 1
                            sum = sum + ConvertTo_Double(strMST.Substring(i, 1)) * multCode(i)
                        Next
                        If ConvertTo_Double(strMST.Substring(9, 1)) = (10 - (sum Mod 11)) Then
                            Return True
                        Else
                            Return False
                        End If


                    Catch ex As Exception
                        Return False

                    End Try
                Case 14

                    ' The hyphen may be anywhere in the 14 characters. The first 10 must still
                    ' pass IsNumeric.
                    If MST.Contains("-") Then
                        Dim strMST As String = MST.Substring(0, 10)
                        If Not IsNumeric(strMST) Then
                            Return False
                        End If
                        Dim multCode() As Integer = {31, 29, 23, 19, 17, 13, 7, 5, 3}
                        Dim sum As Double = 0
                        Try
                            For i As Integer = 0 To strMST.Length - 1 - 1
                                sum = sum + ConvertTo_Double(strMST.Substring(i, 1)) * multCode(i)
                            Next
                            If ConvertTo_Double(strMST.Substring(9, 1)) = (10 - (sum Mod 11)) Then
                                Return True
                            Else
                                Return False
                            End If


                        Catch ex As Exception
                            Return False

                        End Try
                    Else
                        Return False
                    End If
                Case Else

            End Select


        Else
            Return False
        End If
        Return False

    End Function

    ''' <summary>
    ''' Shortens a name into a compact key. KyTuDacBiet first turns it into an underscore-separated
    ''' uppercase form, then known phrases are abbreviated or removed in list order. Example: "Công
    ''' ty TNHH Thương mại ABC" → "CONG_TY_TNHH_THUONG_MAI_ABC" → "___ABC" → "ABC".
    ''' </summary>
    Public Function CatChu(ByVal tencongty As String) As String
        Dim t = KyTuDacBiet(tencongty)
        ' Order matters because each Replace sees the output of the ones before it. Longer phrases
        ' listed earlier win over shorter ones listed later, and an abbreviation inserted late
        ' (such as "TP" for THUC_PHAM) survives an earlier removal of the same letters.
        t = t.Replace("TRUONG_DAI_HOC", "DH")
        t = t.Replace("THUONG_MA_I_DI_CH_VU", "")
        t = t.Replace("CONG_NGHE_MOI", "")
        t = t.Replace("QUOC_TE", "QT")
        t = t.Replace("KHA_CH_SA_N", "KS")
        t = t.Replace("TU_VAN", "")
        t = t.Replace("(", "")
        t = t.Replace(")", "")
        t = t.Replace("KY_THUAT", "KT")
        t = t.Replace("GIAO_DUC_THUONG_XUYEN", "GDTX")
        t = t.Replace("_TINH_", "_")
        t = t.Replace("PHONG_KHAM", "PK")
        t = t.Replace("BENH_VIEN", "BV")
        t = t.Replace("NHA_HANG", "")
        t = t.Replace("TONG_CONG_TY", "")
        t = t.Replace("CONG_TY", "")
        t = t.Replace("TNHH", "")
        t = t.Replace("TRACH_NHIEM_HUU_HAN", "")
        t = t.Replace("CO_PHAN", "")
        ' Plain substrings like "CP", "TM", "DV" and "TP" are removed wherever they occur,
        ' including inside other words.
        t = t.Replace("CP", "")
        t = t.Replace("THUONG_MAI", "")
        t = t.Replace("TM", "")
        t = t.Replace("DICH_VU", "")
        t = t.Replace("DV", "")
        t = t.Replace("TM-DV", "")
        t = t.Replace("TM_DV", "")
        t = t.Replace("XAY_DUNG", "")
        t = t.Replace("CHAN_NUOI", "")
        t = t.Replace("CHE_BIEN", "")
        t = t.Replace("LIEN_DOANH", "")
        t = t.Replace("JSC", "")
        t = t.Replace("JOIN_STOCK", "")
        t = t.Replace("_MTV_", "_")
        t = t.Replace("MOT_THANH_VIEN", "")
        t = t.Replace("XUAT_KHAU", "XK")
        t = t.Replace("XUAT_NHAP_KHAU", "XNK")
        t = t.Replace("NHAP_KHAU", "NK")
        t = t.Replace("CHI_NHANH", "CN")
        t = t.Replace("PHAT_TRIEN", "")
        t = t.Replace("VIET_NAM", "VN")
        t = t.Replace("SAN_XUAT", "")
        t = t.Replace("HOP_TAC_XA", "HTX")
        t = t.Replace("THIET_BI", "")
        t = t.Replace("_VA_", "_")
        t = t.Replace("DAU_TU", "")
        t = t.Replace("DIA_DIEM", "")
        t = t.Replace("VAN_PHONG_DAI_DIEN", "VPDD")
        t = t.Replace("VAN_PHONG", "")
        t = t.Replace("DAI_DIEN", "")
        t = t.Replace("CONG_NGHE", "")
        t = t.Replace("PHAN_MEM", "")
        t = t.Replace("NONG_NGHIEP", "")
        t = t.Replace("VIET_NAM", "VN")
        t = t.Replace("THANH_PHO", "")
        t = t.Replace("TP", "")
        t = t.Replace("HO_KINH_DOANH", "")
        t = t.Replace("KINH_DOANH", "")
        t = t.Replace("VAN_TAI", "")
        t = t.Replace("VAT_TU", "")
        t = t.Replace("VLXD", "")
        t = t.Replace("VAT_LIEU_XAY_DUNG", "")
        t = t.Replace("CUNG_CAP", "")
        t = t.Replace("HA_NOI", "HN")
        t = t.Replace("HO_CHI_MINH", "HCM")
        t = t.Replace("HAI_PHONG", "HP")
        t = t.Replace("NUOI_TRONG", "")
        t = t.Replace("THUY_SAN", "")
        t = t.Replace("GIAI_PHAP", "")
        t = t.Replace("DU_LICH", "")
        t = t.Replace("DIEN_TU", "")
        t = t.Replace("TIN_HOC", "")
        t = t.Replace("GIAO_DUC", "")
        t = t.Replace("KHACH_SAN", "KS")
        t = t.Replace("VIEN_THONG", "VTHONG")
        t = t.Replace("TRUNG_TAM", "")
        t = t.Replace("BENH_VIEN", "BV")
        t = t.Replace("TAP_DOAN", "")
        t = t.Replace("KHOA_HOC", "")
        t = t.Replace("VAT_LIEU", "VLI")
        t = t.Replace("CUA_HANG", "CH")
        t = t.Replace("SAI_GON", "SG")
        t = t.Replace("BAO_HO_LAO_DONG", "BHLD")
        t = t.Replace("PHONG_CHAY_CHUA_CHAY", "PCCC")
        t = t.Replace("XAY_LAP", "XLA")
        t = t.Replace("THUC_PHAM_CHUC_NANG", "TPCN")
        t = t.Replace("THUC_PHAM", "TP")
        t = t.Replace("CUNG_UNG_LAO_DONG", "CULD")
        t = t.Replace("DOANH_NGHIEP_TU_NHAN", "DNTN")
        t = t.Replace("QUAN_LY", "QL")
        t = t.Replace("BAT_DONG_SAN", "BDS")
        t = t.Replace("BAO_HIEM", "BH")
        t = t.Replace("XANG_DAU", "XDAU")
        t = t.Replace("CONG_TRINH", "CTR")
        t = t.Replace("NHA_MAY", "NM")
        t = t.Replace("VAN_TAI", "VT")
        t = t.Replace("O_TO", "OTO")
        t = t.Replace("MIEN_NAM", "MN")
        t = t.Replace("DAI_HOC", "DH")
        t = t.Replace("THIET_KE", "TKE")
        t = t.Replace("TRANG_TRI_NOI_THAT", "TTNT")
        t = t.Replace("KHU_VUC", "KV")
        t = t.Replace("CHUYEN_PHAT_NHANH", "CPN")
        t = t.Replace("PHAN_PHOI", "PP")
        t = t.Replace("QUOC_TE", "QT")
        t = t.Replace("CONG_NGHIEP", "CN")
        t = t.Replace("CHU_KY_SO", "CKS")
        t = t.Replace("HE_THONG", "HT")
        t = t.Replace("NHA_XUAT_BAN", "NXB")
        t = t.Replace("QUOC_GIA", "QG")
        t = t.Replace("VIEN_NGHIEN_CUU", "VNC")
        t = t.Replace("NUOC_GIAI_KHAT", "NGK")
        t = t.Replace("BO_CONG_THUONG", "BCT")
        t = t.Replace("BO_TAI_CHINH", "BTC")
        t = t.Replace("HAI_QUAN", "HQ")
        t = t.Replace("NGAN_HANG", "NH")
        t = t.Replace("MIEN_NAM", "MN")
        t = t.Replace("MIEN_BAC", "MB")
        t = t.Replace("MIEN_TRUNG", "MT")
        t = t.Replace("MIEN_TAY_NAM_BO", "MTNB")
        t = t.Replace("TRUYEN_THONG", "TT")
        t = t.Replace("BAN_QUAN_TRI", "BQT")
        t = t.Replace("TRUNG_UONG", "TW")
        t = t.Replace("BV_DA_KHOA", "BVDK")
        t = t.Replace("TRUONG_TRUNG_HOC", "TTH")
        t = t.Replace("CO_SO", "CS")
        t = t.Replace("TU_NHAN", "TN")
        t = t.Replace("Y_TE", "YT")
        t = t.Replace("BAN_QUAN_LY", "BQL")
        t = t.Replace("QUAN_LY", "QL")
        t = t.Replace("TAI_SAN", "TS")
        t = t.Replace("DUO_C_PHA_M", "DP")
        t = t.Replace("DAI_TRUYEN_HINH", "DTH")
        t = t.Replace("NGUOI_LAO_DONG", "NLD")
        t = t.Replace("UY_BAN_NHAN_DAN", "UBND")

        ' Five passes of "__"→"_" collapse the gaps left by removed phrases. Each pass roughly
        ' halves a run, so runs of up to 32 underscores end as one.
        For i = 1 To 5
            t = t.Replace("__", "_")
        Next
        ' Only a leading underscore is stripped. A trailing one left by a removed last word
        ' remains.
        If t.Length > 0 Then
            If t.Substring(0, 1) = "_" Then t = t.Substring(1, t.Length - 1)

        End If

        Return t
    End Function
    ''' <summary>
    ''' Despite the name, it returns the FileVersion of the executable registered under App Paths,
    ''' or "" when the file is not found. The per-user registration is tried first, then the
    ''' machine-wide one, then a fixed install path.
    ''' </summary>
    Public Function GetChromePath() As String
        Dim _Result As String = ""
        Try
            Dim val As Object

            ' Registry.GetValue returns Nothing when the key is absent. Passing Nothing as the
            ' default also makes a missing value return Nothing.
            val = Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\App Paths\chrome.exe", "", Nothing)

            If val IsNot Nothing Then
                _Result = val.ToString()
            Else
                val = Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\App Paths\chrome.exe", "", Nothing)


                If val IsNot Nothing Then
                    _Result = val.ToString()
                End If

            End If

        Catch ex As Exception
        End Try

        ' The fixed path applies only when neither registry lookup produced text.
        If _Result = "" Then _Result = "C:\Program Files (x86)\Google\Chrome\Application\chrome.exe"
        If Not File.Exists(_Result) Then Return ""

        ' The version comes from the file's version resource, and ConvertTo_String turns a missing
        ' version into "".
        Dim myFileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(_Result)

        Return ConvertTo_String(myFileVersionInfo.FileVersion)
    End Function

    ''' <summary>
    ''' Writes without cleaning the strings and lets any exception propagate. Save_FromDB does the
    ''' same write but swallows errors.
    ''' </summary>
    Public Sub LoadFromDB(ByVal filedata As String, ByVal Path_fullfilename As String)
        File.WriteAllBytes(Path_fullfilename, Convert.FromBase64String(filedata))
    End Sub
    ''' <summary>
    ''' Fetches a public IP-echo page and returns the first dotted IPv4 pattern in it, or "" on any
    ''' network or parsing failure.
    ''' </summary>
    Public Function GetIP() As String
        Dim publicip As String
        Try
            Using external As New WebClient()
                publicip = external.DownloadString("http://checkip.dyndns.org")
                ' Each part matches one to three digits with no range check. Match.Value is ""
                ' when nothing matches.
                publicip = New Regex("\b\d{1,3}\.\d{1,3}\.\d{1,3}\.\d{1,3}\b").Match(publicip).Value
            End Using
            Return publicip
        Catch ex As Exception

        End Try
        Return ""

    End Function
    ''' <summary>
    ''' Returns the entire response body as text. Any failure during the request or read returns "".
    ''' </summary>
    Public Function LayIP() As String
        Dim _IP As String = ""
        Dim mang As String = "https://invoice.example/ip.aspx"
        Dim Request As WebRequest = WebRequest.Create(mang)
        ' Sends the current user's default credentials with the request.
        Request.Credentials = CredentialCache.DefaultCredentials
        Try
            Using Response As WebResponse = Request.GetResponse()
                Using dataStream As Stream = Response.GetResponseStream()
                    Dim reader As New StreamReader(dataStream)
                    _IP = reader.ReadToEnd()
                End Using
            End Using

        Catch ex As Exception
        End Try
        Return _IP
    End Function
    ''' <summary>
    ''' Same as LoadFromDB, but any failure (bad Base64, bad path, access denied) is silently
    ''' ignored.
    ''' </summary>
    Public Sub Save_FromDB(ByVal filedata As String, ByVal Path_fullfilename As String)
        Try
            File.WriteAllBytes(Path_fullfilename, Convert.FromBase64String(filedata))
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Reads the SerialNumber of the first Win32_BaseBoard instance through WMI and drops its first
    ''' two characters. No exceptions are caught, so WMI failures reach the caller.
    ''' </summary>
    Public Function SystemSerialNumber() As String
        Dim strBoardSerial As String = ""
        Dim mc As New System.Management.ManagementClass("Win32_BaseBoard")
        Dim moc As System.Management.ManagementObjectCollection = mc.GetInstances()
        If moc.Count > 0 Then
            strBoardSerial = CStr(moc.Cast(Of Object).ElementAtOrDefault(0)("SerialNumber"))
            If strBoardSerial.Length > 0 Then
                ' Substring(2) removes exactly two leading characters of the reported serial.
                strBoardSerial = strBoardSerial.Substring(2)
            End If
        End If
        Return strBoardSerial
    End Function



    ''' <summary>
    ''' Queries every Win32_DiskDrive. Each non-empty serial overwrites the previous one, so the
    ''' last disk enumerated wins. Only ManagementException is caught.
    ''' </summary>
    Public Function HDD_Serial() As String
        Dim Serial_HD As String = ""
        Try
            Dim searcher As New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_DiskDrive")
            ' The comparison with "" is late-bound on the WMI property value.
            For Each wmi_HD As ManagementObject In searcher.Get()
                If wmi_HD("SerialNumber") <> "" Then
                    Serial_HD = ConvertTo_String(wmi_HD("SerialNumber"))
                End If
            Next
        Catch ex As ManagementException
        End Try

        Return Serial_HD


    End Function
    ''' <summary>
    ''' Returns the serial, with spaces removed, of the first disk whose DeviceID contains "0" and
    ''' whose serial is not blank. Otherwise it returns the first disk's serial. With no disks,
    ''' ListSerial(0) throws, the catch absorbs it, and "" is returned.
    ''' </summary>
    Public Function GetSerial() As String
        Dim _SerialNumber As String = ""
        Try
            Dim objClass As New System.Management.ManagementClass("Win32_DiskDrive")
            Dim objDisks As System.Management.ManagementObjectCollection = objClass.GetInstances()
            Dim ListSerial As New List(Of String)(objDisks.Count)
            For Each objItem As System.Management.ManagementObject In objDisks
                Try
                    _SerialNumber = ConvertTo_String(objItem("SerialNumber")).Replace(" ", String.Empty)
                    ListSerial.Add(_SerialNumber)

                    ' This is a substring test, so any DeviceID containing the digit 0 qualifies,
                    ' not only one ending in 0.
                    If ConvertTo_String(objItem("DeviceID")).Replace(" ", String.Empty).Contains("0") Then


                        If Not String.IsNullOrWhiteSpace(_SerialNumber) Then Return _SerialNumber
                    End If
                Catch
                End Try
            Next
            ' This fallback is reached when no disk qualified. Its result may be blank, in which
            ' case the final Return still gives the blank value.
            _SerialNumber = ListSerial(0)
            If Not String.IsNullOrWhiteSpace(_SerialNumber) Then Return _SerialNumber
        Catch
        End Try
        Return _SerialNumber
    End Function


End Class
