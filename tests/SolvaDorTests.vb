Imports System.Globalization
Imports System.IO
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The assembly attribute above turns off parallel runs, because tests change process-wide state:
''' environment variables, the default web proxy, the registry and temp files.
''' </summary>
Public Class SolvaDorTests
    Private ReadOnly S As New SolvaDor.SolvaDor

    Public Sub New()
        ' Keeps parsing of "12.5" and date text from depending on regional settings.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    <Fact>
    Public Sub VietnameseTextLosesItsAccents()
        ' Lowercases, drops accents, collapses the double space and turns "." into a space.
        Assert.Equal("nguyen van a b", S.VietHoaKhongDau("Nguyễn  Văn Á.B"))
        ' The email form also removes every space.
        Assert.Equal("nguyenvana", S.VietHoaKhongDau_Email(" Nguyễn Văn Á "))
        ' Keeps case, joins words with "_" and drops "!". Blank input gives "".
        Assert.Equal("Nguyen_Van_A", S.RemoveSign4VietnameseString("Nguyễn Văn Á!"))
        Assert.Equal("", S.RemoveSign4VietnameseString("   "))
    End Sub

    <Fact>
    Public Sub KyTuDacBietKeepsLettersDigitsAndSingleUnderscores()
        ' Upper-cases, turns "đ" into "D" and each run of other characters into one "_", trimmed
        ' at both ends.
        Assert.Equal("DUONG_SO_1A_X", S.KyTuDacBiet(" đường số 1-A / ""x'"""))
        Assert.Equal("O_REILLY", S.KyTuDacBiet("O'Reilly"))
    End Sub

    <Fact>
    Public Sub CatChuShortensACompanyName()
        ' The company-type prefix is dropped and the rest shortened, for example "Sài Gòn" to its
        ' initials "SG".
        Assert.Equal("SG", S.CatChu("Công ty Cổ phần Xây dựng Sài Gòn"))
        Assert.Equal("VTHONG_HN", S.CatChu("Tổng công ty Viễn thông Hà Nội"))
    End Sub

    <Fact>
    Public Sub NumbersAreReadAndGrouped()
        ' Whitespace inside the text is removed too, not only at the ends, and DBNull gives "".
        Assert.Equal("ab", S.ConvertTo_String(" a" & vbTab & "b "))
        Assert.Equal("", S.ConvertTo_String(DBNull.Value))
        Assert.Equal(12.5, S.ConvertTo_Double("12.5"))
        ' Text that is not a number reads as 0.
        Assert.Equal(0, S.ConvertTo_Double("abc"))
        ' The point is the thousands separator and the comma the decimal one.
        Assert.Equal(1234.5, S.ConverStringToNumber("1.234,5"))
        ' The character given is the thousands separator, and the other one marks the decimals.
        Assert.Equal("1.234.567,5", S.HienThiTienTe(1234567.5, "."c))
        Assert.Equal("1,234,567.5", S.HienThiTienTe(1234567.5, ","c))
        Assert.Equal("-123.456", S.ConverNumberToString(-123456))
        ' Zero gives an empty string, not "0".
        Assert.Equal("", S.ConverNumberToString(0))
    End Sub

    <Fact>
    Public Sub MoneyInWordReadsEachGroup()
        Assert.Equal("Một triệu hai trăm năm mươi nghìn đồng.", S.MoneyInWord(1250000))
        ' A zero tens digit reads "linh", a 5 after a ten reads "lăm" and a 1 after twenty reads
        ' "mốt".
        Assert.Equal("Một trăm linh năm đồng.", S.MoneyInWord(105))
        Assert.Equal("Mười lăm đồng.", S.MoneyInWord(15))
        Assert.Equal("Hai mươi mốt đồng.", S.MoneyInWord(21))
        Assert.Equal("Năm đồng.", S.MoneyInWord(5))
        ' An empty group between billions and thousands still reads "không trăm linh một".
        Assert.Equal("Hai tỷ không trăm linh một nghìn đồng.", S.MoneyInWord(2000001000))
        Assert.Equal("Âm năm nghìn đồng.", S.MoneyInWord(-5000))
        ' A negative amount gets "Âm", and 1.6 is rounded to 2.
        Assert.Equal("Hai đồng.", S.MoneyInWord(1.6))
    End Sub

    <Fact>
    Public Sub DatesAreReadInBothOrders()
        Dim d As Date
        Assert.Equal(New Date(2024, 2, 29), S.ConvertToDate("2024-02-29"))
        Assert.Equal("Ngày 29 tháng 2 năm 2024", S.ConvertDatetoStringNgayThangNam(New Date(2024, 2, 29)))
        Assert.Equal("", S.ConvertDatetoStringNgayThangNam(DBNull.Value))
        Assert.Equal("", S.ConvertDatetoStringNgayThangNam("abc"))
        ' The result uses month/day/year order, and the time part is dropped.
        Assert.Equal("02/29/2024", S.ConvertStringtoString_Server("29/02/2024 10:00", "DD/MM/YYYY"))
        Assert.Equal("02/29/2024", S.ConvertStringtoString_Server("02/29/2024", "MM/DD/YYYY"))
        ' Case in the format does not matter: "dd/mm/yyyy" works like "DD/MM/YYYY".
        Assert.True(S.Check_StringisDate("29/02/2024", "dd/mm/yyyy", d))
        Assert.Equal(New Date(2024, 2, 29), d)
        Assert.True(S.Check_StringisDate("02/29/2024", "MM/DD/YYYY", d))
        ' Dashes do not fit a slash format, and 31 February is not a date.
        Assert.False(S.Check_StringisDate("29-02-2024", "DD/MM/YYYY", d))
        Assert.False(S.Check_StringisDate("02/31/2024", "MM/DD/YYYY", d))
        ' An impossible day is not rolled over into March.
        Assert.NotEqual(New Date(2024, 3, 2), S.Convert_StringtoDate("31/02/2024", "DD/MM/YYYY"))
        Assert.Equal(New Date(2024, 2, 29), S.Convert_StringtoDate("02/29/2024", "MM/DD/YYYY"))
        Assert.Equal(New Date(2024, 2, 29), S.Convert_StringtoDate("29/02/2024", "DD/MM/YYYY"))
        Assert.True(S.CheckDate("29/02/2024", "DD/MM/YYYY", d))
        Assert.Equal(New Date(2024, 2, 29), d)
        Assert.False(S.CheckDate("aa/bb/cccc", "DD/MM/YYYY", d))
        Assert.False(S.CheckDate("31/02/2024", "DD/MM/YYYY", d))
        ' A format without day and month parts is refused.
        Assert.False(S.CheckDate("29/02/2024", "YYYY", d))
        Assert.Equal(New Date(2024, 2, 29), S.EndMonth(2, 2024))
        ' String month and year are accepted, and 2023 is not a leap year.
        Assert.Equal(New Date(2023, 2, 28), S.EndMonth("2", "2023"))
        Assert.Equal(New Date(2024, 3, 1), S.FirstMonth(3, 2024))
    End Sub

    <Fact>
    Public Sub CompareStringMatchesAPrefix()
        Assert.True(S.CompareString("ABCDEF", "ABC", 3))
        ' The third argument is the prefix length. A length of 0 gives False, as does a string
        ' shorter than it.
        Assert.False(S.CompareString("ABCDEF", "ABC", 0))
        Assert.True(S.CompareString("ABC", "ABC", 3))
        Assert.False(S.CompareString("AB", "AB", 3))
    End Sub

    <Fact>
    Public Sub EncryptionRoundTripsAndNeedsTheKey()
        Dim rijndael As String = S.Encrypt("Xin chao 123", "khoa")
        Assert.NotEqual("Xin chao 123", rijndael)
        Assert.Equal("Xin chao 123", S.Decrypt(rijndael, "khoa"))
        ' A wrong key throws rather than returning other text.
        Assert.ThrowsAny(Of Exception)(Function() S.Decrypt(rijndael, "sai"))
        ' The same text and key give the same cipher text, so the output can be pinned.
        Assert.Equal("3wx+U27PAM8i/VdHEw7TPg==", rijndael)
        Assert.Equal("Việt Nam", S.Decrypt(S.Encrypt("Việt Nam", "khoa"), "khoa"))
        Dim tripleDes As String = S.EncryptData("Việt Nam", "khoa")
        Assert.Equal("Việt Nam", S.DecryptData(tripleDes, "khoa"))
        Assert.ThrowsAny(Of Exception)(Function() S.DecryptData(tripleDes, "sai"))
    End Sub

    <Fact>
    Public Sub Base64AndXmlText()
        ' Encoding and decoding round-trip for non-ASCII text.
        Assert.Equal("Vmnhu4d0", S.EncodeStringToBase64("Việt"))
        Assert.Equal("Việt", S.DecodeStringFromBase64("Vmnhu4d0"))
        Dim doc As New Xml.XmlDocument
        doc.LoadXml("<a><b>x</b></a>")
        ' The output has no XML declaration, and Nothing gives "".
        Assert.Equal("<a><b>x</b></a>", S.XmlDocument_AsString(doc))
        Assert.Equal("", S.XmlDocument_AsString(Nothing))
    End Sub

    <Fact>
    Public Sub FilesGoThroughBase64ForADatabase()
        Dim source As String = Path.GetTempFileName()
        File.WriteAllBytes(source, {0, 1, 2, 255})
        ' The file's bytes become Base64 text for storage.
        Dim data As String = S.SaveToDB(source)
        Assert.Equal("AAEC/w==", data)
        Dim copy1 As String = source & ".1", copy2 As String = source & ".2", copy3 As String = source & ".3"
        ' The Object and String overloads of LoadFromDB, and Save_FromDB, write the same bytes
        ' back.
        S.LoadFromDB(CObj(data), CObj(copy1))
        S.LoadFromDB(data, copy2)
        S.Save_FromDB(data, copy3)
        ' Text that is not Base64 writes no file and raises no exception.
        S.Save_FromDB("not base64!", source & ".4")
        For Each f In {copy1, copy2, copy3}
            Assert.Equal(New Byte() {0, 1, 2, 255}, File.ReadAllBytes(f))
        Next
        Assert.False(File.Exists(source & ".4"))
    End Sub

    <Fact>
    Public Sub TempNamesAndRelease()
        ' Creates a real file ending with the given extension.
        Dim temp As String = S.GetTempFileName("xlsx")
        Assert.True(File.Exists(temp))
        Assert.EndsWith(".xlsx", temp)
        ' The path version only returns a name: a bare GUID, plus ".pdf" when an extension is
        ' given.
        Assert.True(Guid.TryParse(S.GetTempFilePathWithExtension(""), Nothing))
        Assert.Matches("^[0-9a-f-]{36}\.pdf$", S.GetTempFilePathWithExtension("pdf"))
        ' A plain, non-COM object is accepted without an exception.
        S.releaseObject(New Object)
    End Sub

    <Fact>
    Public Sub TaxCodeCheckDigit()
        Assert.True(S.IsValid_MST("0100109106"))
        ' Changing the last digit from 6 to 7 makes the check digit fail.
        Assert.False(S.IsValid_MST("0100109107"))
        ' A "-001" branch suffix is accepted, but the same digits without the dash, nine digits or
        ' letters are not. Blank input passes.
        Assert.True(S.IsValid_MST("0100109106-001"))
        Assert.False(S.IsValid_MST("01001091060010"))
        Assert.False(S.IsValid_MST("010010910"))
        Assert.False(S.IsValid_MST("01001091AB"))
        Assert.True(S.IsValid_MST(" "))
    End Sub
End Class
