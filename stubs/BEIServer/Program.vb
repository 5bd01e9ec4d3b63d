' Stand-in for two servers that can't be had here: the exchange's data server, whose daily archives
' it serves from a folder, and the ticket web service (a licence server), whose ValidateTicket it
' always refuses. It listens on 127.0.0.1 only and prints one line per request.
'   mono BEIServer.exe PORT [FOLDER]
' A GET of /a/b/C.ZIP answers FOLDER/a/b/C.ZIP, or 404 where the folder lacks it. A SOAP
' ValidateTicket request, whatever its host and path (the program reaches it as its proxy), gets a
' well-formed reply that refuses the ticket.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Program

    Private Const RefusalReply As String =
        "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"">" &
        "<soap:Body><ValidateTicketResponse xmlns=""http://www.ticket-service.example/"">" &
        "<ValidateTicketResult>Invalid</ValidateTicketResult></ValidateTicketResponse></soap:Body></soap:Envelope>"

    Private sFolder As String

    Sub Main(ByVal args() As String)
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: BEIServer PORT [FOLDER]")
            Environment.Exit(2)
        End If
        sFolder = If(args.Length > 1, args(1), Nothing)
        Dim oListener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        oListener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & args(0))
        Do
            Dim oClient As TcpClient = oListener.AcceptTcpClient()
            ThreadPool.QueueUserWorkItem(Sub() Serve(oClient))
        Loop
    End Sub

    Private Sub Serve(ByVal oClient As TcpClient)
        Try
            Using oStream As NetworkStream = oClient.GetStream(), oReader As New StreamReader(oStream, Encoding.UTF8)
                Dim aRequest() As String = oReader.ReadLine().Split(" "c)
                Dim oHeaders As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                Dim sLine As String = oReader.ReadLine()
                Do While Not String.IsNullOrEmpty(sLine)
                    Dim iPos As Integer = sLine.IndexOf(":"c)
                    If iPos > 0 Then oHeaders(sLine.Substring(0, iPos).Trim()) = sLine.Substring(iPos + 1).Trim()
                    sLine = oReader.ReadLine()
                Loop
                If oHeaders.ContainsKey("Expect") Then Reply(oStream, "100 Continue", Nothing, Nothing, False)
                If oHeaders.ContainsKey("Content-Length") Then
                    Dim aBody(CInt(oHeaders("Content-Length")) - 1) As Char
                    oReader.ReadBlock(aBody, 0, aBody.Length)
                End If

                Dim sPath As String = New Uri(New Uri("http://127.0.0.1/"), aRequest(1)).AbsolutePath
                If oHeaders.ContainsKey("SOAPAction") AndAlso oHeaders("SOAPAction").Contains("ValidateTicket") Then
                    Console.WriteLine(aRequest(0) & " " & aRequest(1) & " ValidateTicket refused")
                    Reply(oStream, "200 OK", "text/xml; charset=utf-8", Encoding.UTF8.GetBytes(RefusalReply))
                    Return
                End If
                Dim sFile As String = Nothing
                If sFolder IsNot Nothing Then sFile = Path.Combine(sFolder, Uri.UnescapeDataString(sPath).TrimStart("/"c))
                If aRequest(0) = "GET" AndAlso sFile IsNot Nothing AndAlso File.Exists(sFile) Then
                    Console.WriteLine("GET " & sPath & " 200")
                    Reply(oStream, "200 OK", "application/zip", File.ReadAllBytes(sFile))
                Else
                    Console.WriteLine(aRequest(0) & " " & sPath & " 404")
                    Reply(oStream, "404 Not Found", "text/plain", Encoding.ASCII.GetBytes("Not Found"))
                End If
            End Using
        Catch ex As Exception
            Console.WriteLine("error: " & ex.Message)
        Finally
            oClient.Close()
        End Try
    End Sub

    Private Sub Reply(ByVal oStream As Stream, ByVal sStatus As String, ByVal sType As String, ByVal aBody() As Byte, Optional ByVal bFinal As Boolean = True)
        Dim sHead As String = "HTTP/1.1 " & sStatus & vbCrLf
        If bFinal Then
            sHead &= "Content-Type: " & sType & vbCrLf & "Content-Length: " & aBody.Length & vbCrLf & "Connection: close" & vbCrLf
        End If
        Dim aHead() As Byte = Encoding.ASCII.GetBytes(sHead & vbCrLf)
        oStream.Write(aHead, 0, aHead.Length)
        If bFinal Then oStream.Write(aBody, 0, aBody.Length)
        oStream.Flush()
    End Sub

End Module
