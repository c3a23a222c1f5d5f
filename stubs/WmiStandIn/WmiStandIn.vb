' Stand-in for WMI (System.Management), which Mono lacks. It holds only what SolvaDor calls and
' answers Win32_BaseBoard and Win32_DiskDrive from sysfs: the folder named by the environment
' variable WMI_SYSFS, else /sys.
Public Class ManagementObject
    Private ReadOnly Thuoctinh As New Dictionary(Of String, Object)

    Friend Sub New(ParamArray cap As Object())
        For i As Integer = 0 To cap.Length - 1 Step 2
            Thuoctinh(CStr(cap(i))) = cap(i + 1)
        Next
    End Sub

    Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
        Get
            Dim giatri As Object = Nothing
            If Not Thuoctinh.TryGetValue(propertyName, giatri) Then
                Throw New ManagementException("Not found: " & propertyName)
            End If
            Return giatri
        End Get
    End Property
End Class

Public Class ManagementObjectCollection
    Inherits List(Of ManagementObject)
End Class

Public Class ManagementException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class ManagementClass
    Private ReadOnly TenLop As String

    Public Sub New(ByVal className As String)
        TenLop = className
    End Sub

    Public Function GetInstances() As ManagementObjectCollection
        Dim ketqua As New ManagementObjectCollection
        Dim goc As String = Environment.GetEnvironmentVariable("WMI_SYSFS")
        If String.IsNullOrEmpty(goc) Then goc = "/sys"
        Select Case TenLop.ToUpperInvariant()
            Case "WIN32_BASEBOARD"
                Dim tep As String = Path.Combine(goc, "class/dmi/id/board_serial")
                If File.Exists(tep) Then ketqua.Add(New ManagementObject("SerialNumber", File.ReadAllText(tep).Trim()))
            Case "WIN32_DISKDRIVE"
                Dim thumuc As String = Path.Combine(goc, "block")
                If Directory.Exists(thumuc) Then
                    For Each o As String In Directory.GetDirectories(thumuc).Where(Function(d) Directory.Exists(Path.Combine(d, "device")) OrElse File.Exists(Path.Combine(d, "device"))).OrderBy(Function(d) Path.GetFileName(d), StringComparer.Ordinal)
                        Dim serial As String = Nothing
                        For Each tep As String In {Path.Combine(o, "serial"), Path.Combine(o, "device", "serial")}
                            If serial Is Nothing AndAlso File.Exists(tep) Then serial = File.ReadAllText(tep).Trim()
                        Next
                        ketqua.Add(New ManagementObject("SerialNumber", serial, "DeviceID", "\\.\PHYSICALDRIVE" & ketqua.Count))
                    Next
                End If
            Case Else
                Throw New ManagementException("Invalid class: " & TenLop)
        End Select
        Return ketqua
    End Function
End Class

Public Class ManagementObjectSearcher
    Private ReadOnly Lop As ManagementClass

    ''' <summary>
    ''' The scope argument is ignored and only the class name after FROM is kept, so WHERE clauses
    ''' and property lists have no effect, unlike WMI, which runs the whole query in the given
    ''' namespace.
    ''' </summary>
    Public Sub New(ByVal scope As String, ByVal queryString As String)
        Lop = New ManagementClass(queryString.Substring(queryString.ToUpperInvariant().IndexOf(" FROM ") + 6).Trim().Split(" "c)(0))
    End Sub

    Public Function [Get]() As ManagementObjectCollection
        Return Lop.GetInstances()
    End Function
End Class
