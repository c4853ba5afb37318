' Plain stand-in for the vendor's web site (MileLix_Functions.asp, MileLix_nFunctions.asp, CodingStr.aspx).
' It listens on 127.0.0.1 at the port given, and answers every request, direct or sent to it as an HTTP proxy,
' with the page's name and the query's parameters, decoded, one name=value a line.
' The licence page (FuncName=UpdateLic) is always refused with 403, and nothing is stored.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Module VendorSite

    Sub Main(ByVal args() As String)
        Dim listener As TcpListener = Listen(CInt(args(0)))
        Console.WriteLine("Vendor site stand-in on http://" & listener.LocalEndpoint.ToString())
        Serve(listener)
    End Sub

    Public Function Listen(ByVal port As Integer) As TcpListener
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Return listener
    End Function

    Public Sub Serve(ByVal listener As TcpListener)
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Dim stream As NetworkStream = client.GetStream()
                Dim reader As New StreamReader(stream, Encoding.ASCII)
                Dim requestLine() As String = reader.ReadLine().Split(" "c)
                While reader.ReadLine() <> ""
                End While

                Dim url As New Uri(New Uri("http://127.0.0.1/"), requestLine(1))
                Dim answer As New StringBuilder(url.Segments(url.Segments.Length - 1))
                Dim refused As Boolean = False
                For Each pair As String In url.Query.TrimStart("?"c).Split("&"c)
                    If pair = "" Then Continue For
                    Dim nameAndValue() As String = pair.Split(New Char() {"="c}, 2)
                    Dim value As String = If(nameAndValue.Length > 1, Uri.UnescapeDataString(nameAndValue(1)), "")
                    answer.Append(vbLf & Uri.UnescapeDataString(nameAndValue(0)) & "=" & value)
                    If nameAndValue(0) = "FuncName" AndAlso value = "UpdateLic" Then refused = True
                Next
                Dim status As String = If(refused, "403 Forbidden", "200 OK")
                Dim bytes() As Byte = Encoding.UTF8.GetBytes(If(refused, "Refused: this licence is not accepted.", answer.ToString()))

                Dim head() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Type: text/plain; charset=utf-8" & vbCrLf &
                                                             "Content-Length: " & bytes.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                stream.Write(head, 0, head.Length)
                stream.Write(bytes, 0, bytes.Length)
            End Using
        Loop
    End Sub
End Module
