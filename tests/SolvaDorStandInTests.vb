Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Microsoft.Win32

Public Class SolvaDorStandInTests
    Private ReadOnly S As New SolvaDor.SolvaDor

    <Fact>
    Public Sub PublicIpComesThroughTheProxy()
        ' Binding to port 0 lets the system pick a free port, which is then released so the helper
        ' server can take it.
        Dim free As New TcpListener(IPAddress.Loopback, 0)
        free.Start()
        Dim port As Integer = CType(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()
        Dim server As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "IpServer.exe") & """ " & port) With {.UseShellExecute = False})
        Dim oldProxy As IWebProxy = WebRequest.DefaultWebProxy
        Try
            ' Polls up to 300 times, 100 ms apart (about 30 seconds), until the server accepts a
            ' connection.
            For i As Integer = 1 To 300
                Try
                    Using New TcpClient("127.0.0.1", port)
                    End Using
                    Exit For
                Catch ex As SocketException
                    Threading.Thread.Sleep(100)
                End Try
            Next
            ' Routing every WebRequest through the local server makes GetIP and LayIP read their
            ' answer from it, and it reports the loopback address.
            WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & port)
            Assert.Equal("127.0.0.1", S.GetIP())
            Assert.Equal("127.0.0.1", S.LayIP())
        Finally
            ' The process-wide proxy is restored and the server stopped even when an assert fails.
            WebRequest.DefaultWebProxy = oldProxy
            server.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub SerialsComeFromTheSysfsFolder()
        ' Builds a fake sysfs tree under a unique temp folder, which the code under test finds
        ' through WMI_SYSFS.
        Dim root As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(Path.Combine(root, "class/dmi/id"))
        File.WriteAllText(Path.Combine(root, "class/dmi/id/board_serial"), "BSN12345" & vbLf)
        For Each disk In {"sda/device", "sdb/device", "sdc/device", "loop0"}
            Directory.CreateDirectory(Path.Combine(root, "block", disk))
        Next
        ' sda's serial sits under device and has spaces that GetSerial removes. sdc's sits
        ' directly in its folder and is what HDD_Serial returns. loop0's is not used, and sdb has
        ' none.
        File.WriteAllText(Path.Combine(root, "block/sda/device/serial"), " AB 12 " & vbLf)
        File.WriteAllText(Path.Combine(root, "block/sdc/serial"), "XYZ")
        File.WriteAllText(Path.Combine(root, "block/loop0/serial"), "LOOP")
        Environment.SetEnvironmentVariable("WMI_SYSFS", root)
        Try
            ' The board serial is expected to differ from the raw file text.
            Assert.Equal("N12345", S.SystemSerialNumber())
            Assert.Equal("XYZ", S.HDD_Serial())
            Assert.Equal("AB12", S.GetSerial())
        Finally
            Environment.SetEnvironmentVariable("WMI_SYSFS", Nothing)
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub ChromeVersionComesFromTheRegisteredFile()
        Const key As String = "Software\Microsoft\Windows\CurrentVersion\App Paths\chrome.exe"
        Registry.CurrentUser.CreateSubKey(key).SetValue("", GetType(SolvaDorStandInTests).Assembly.Location)
        Try
            Assert.Equal("1.2.3.4", S.GetChromePath())
            Registry.CurrentUser.CreateSubKey(key).SetValue("", "/khong/co/chrome.exe")
            Assert.Equal("", S.GetChromePath())
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(key)
        End Try
    End Sub
End Class
