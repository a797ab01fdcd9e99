Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' The small web server of the tray program: serves the files under a root folder to GET requests.
''' start returns at once; a background thread accepts the connections.
''' </summary>
Public Class Server
    Private listener As TcpListener
    Private content_path As String

    Public Function start(ByVal ip As IPAddress, ByVal port As Integer, ByVal maxConnections As Integer, ByVal contentPath As String) As Boolean
        Try
            ' A relative root folder is taken from the program's folder.
            content_path = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, contentPath))
            listener = New TcpListener(ip, port)
            listener.Start(maxConnections)
            Dim accept_thread As New Thread(AddressOf accept_loop)
            accept_thread.IsBackground = True
            accept_thread.Start()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub accept_loop()
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            ThreadPool.QueueUserWorkItem(AddressOf answer, client)
        Loop
    End Sub

    Private Sub answer(ByVal state As Object)
        Using client As TcpClient = state
            Try
                Dim stream As NetworkStream = client.GetStream()
                Dim reader As New StreamReader(stream)
                Dim request_line As String = reader.ReadLine()
                Do While reader.ReadLine() <> ""
                Loop
                Dim parts As String() = ("" & request_line).Split(" "c)
                If parts.Length < 2 OrElse parts(0) <> "GET" Then
                    send(stream, "405 Method Not Allowed", "text/plain", Text.Encoding.ASCII.GetBytes("Method not allowed"))
                    Return
                End If
                Dim local_name As String = Uri.UnescapeDataString(parts(1).Split("?"c)(0)).TrimStart("/"c)
                If local_name = "" Then local_name = "index.html"
                Dim file_name As String = Path.GetFullPath(Path.Combine(content_path, local_name))
                If Not file_name.StartsWith(content_path) OrElse Not File.Exists(file_name) Then
                    send(stream, "404 Not Found", "text/plain", Text.Encoding.ASCII.GetBytes("Not found"))
                Else
                    send(stream, "200 OK", content_type(file_name), File.ReadAllBytes(file_name))
                End If
            Catch ex As Exception
                soltazo_logger.log("", "Web server request failed: " & ex.Message)
            End Try
        End Using
    End Sub

    Private Sub send(ByVal stream As Stream, ByVal status As String, ByVal type As String, ByVal body As Byte())
        Dim head As Byte() = Text.Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Type: " & type & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
        stream.Write(head, 0, head.Length)
        stream.Write(body, 0, body.Length)
        stream.Flush()
    End Sub

    Private Function content_type(ByVal file_name As String) As String
        Select Case Path.GetExtension(file_name).ToLower
            Case ".htm", ".html" : Return "text/html"
            Case ".css" : Return "text/css"
            Case ".js" : Return "application/javascript"
            Case ".json" : Return "application/json"
            Case ".xml" : Return "text/xml"
            Case ".txt", ".log" : Return "text/plain"
            Case ".png" : Return "image/png"
            Case ".jpg", ".jpeg" : Return "image/jpeg"
            Case ".gif" : Return "image/gif"
            Case ".ico" : Return "image/x-icon"
            Case ".svg" : Return "image/svg+xml"
            Case ".pdf" : Return "application/pdf"
            Case Else : Return "application/octet-stream"
        End Select
    End Function
End Class
