' Stand-in for the two outside servers that SolvaDor asks for the public IP (GetIP's plain HTTP
' page and LayIP's https://invoice.example/ip.aspx). It is an HTTP proxy on 127.0.0.1:<port>;
' point SolvaDor at it with http_proxy=http://127.0.0.1:<port> (or WebRequest.DefaultWebProxy).
' Each answer holds the address of the connection's remote end.
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Module Program
    Private ChungChi As X509Certificate2

    Sub Main(ByVal args As String())
        ChungChi = LayChungChi()
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("IpServer listening on 127.0.0.1:" & args(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Phucvu(client))
        Loop
    End Sub

    ' The certificate for invoice.example, made once with openssl in this user's settings folder
    ' (shared by every copy of this program) and added to Mono's trust store of this user. Its O
    ' name is new each time, since that store files a certificate under its subject's hash.
    Private Function LayChungChi() As X509Certificate2
        Dim thumuc As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "IpServer")
        Directory.CreateDirectory(thumuc)
        Dim pfx As String = Path.Combine(thumuc, "invoice.example.pfx")
        If Not File.Exists(pfx) Then
            Dim pem As String = Path.Combine(thumuc, "invoice.example.pem")
            Dim key As String = Path.Combine(thumuc, "invoice.example.key")
            Chay("openssl", "req -x509 -newkey rsa:2048 -nodes -days 3650 -subj /O=IpServer" & Now.Ticks & "/CN=invoice.example -addext subjectAltName=DNS:invoice.example -keyout """ & key & """ -out """ & pem & """")
            Chay("openssl", "pkcs12 -export -legacy -passout pass: -inkey """ & key & """ -in """ & pem & """ -out """ & pfx & """")
            Chay("cert-sync", "--quiet --user """ & pem & """")
        End If
        Return New X509Certificate2(pfx, "")
    End Function

    Private Sub Chay(ByVal lenh As String, ByVal thamso As String)
        Using p As Process = Process.Start(New ProcessStartInfo(lenh, thamso) With {.UseShellExecute = False, .RedirectStandardError = True})
            Dim loi As String = p.StandardError.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception(lenh & " failed: " & loi)
        End Using
    End Sub

    Private Sub Phucvu(ByVal client As TcpClient)
        Try
            Using client
                Dim diachi As String = CType(client.Client.RemoteEndPoint, IPEndPoint).Address.ToString()
                Dim luong As Stream = client.GetStream()
                Dim yeucau As String = DocDau(luong)
                If yeucau.StartsWith("CONNECT ") Then
                    GuiChu(luong, "HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf)
                    Dim ssl As New SslStream(luong)
                    ssl.AuthenticateAsServer(ChungChi)
                    luong = ssl
                    yeucau = DocDau(luong)
                    TraLoi(luong, If(yeucau.StartsWith("GET /ip.aspx "), "200 OK", "404 Not Found"), diachi)
                ElseIf yeucau.StartsWith("GET http://") Then
                    TraLoi(luong, "200 OK", "<html><head><title>Current IP Check</title></head><body>Current IP Address: " & diachi & "</body></html>")
                Else
                    TraLoi(luong, "400 Bad Request", "")
                End If
                luong.Flush()
            End Using
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        End Try
    End Sub

    ' Reads the request line and headers, up to the blank line.
    Private Function DocDau(ByVal luong As Stream) As String
        Dim sb As New Text.StringBuilder
        Do Until sb.ToString().EndsWith(vbCrLf & vbCrLf)
            Dim b As Integer = luong.ReadByte()
            If b < 0 Then Exit Do
            sb.Append(ChrW(b))
        Loop
        Return sb.ToString()
    End Function

    Private Sub TraLoi(ByVal luong As Stream, ByVal trangthai As String, ByVal noidung As String)
        Dim than As Byte() = Text.Encoding.UTF8.GetBytes(noidung)
        GuiChu(luong, "HTTP/1.1 " & trangthai & vbCrLf & "Content-Type: text/html" & vbCrLf & "Content-Length: " & than.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
        luong.Write(than, 0, than.Length)
    End Sub

    Private Sub GuiChu(ByVal luong As Stream, ByVal chu As String)
        Dim b As Byte() = Text.Encoding.ASCII.GetBytes(chu)
        luong.Write(b, 0, b.Length)
    End Sub
End Module
