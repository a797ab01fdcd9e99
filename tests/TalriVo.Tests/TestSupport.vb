Imports System.IO
Imports System.Net

<Assembly: TestFramework("TestSupport.XServerHold", "TalriVo.Tests")>

Module TestSupport
    Function temp_folder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "talrivo_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Function http_get(ByVal url As String, ByRef content_type As String) As Object
        Try
            Using resp As HttpWebResponse = WebRequest.Create(url).GetResponse()
                content_type = resp.ContentType
                Using ms As New MemoryStream
                    resp.GetResponseStream().CopyTo(ms)
                    Return ms.ToArray()
                End Using
            End Using
        Catch ex As WebException When ex.Response IsNot Nothing
            Return CInt(CType(ex.Response, HttpWebResponse).StatusCode)
        End Try
    End Function

    ' A local HTTP server on 127.0.0.1 that answers /status with 200 and anything else with 404.
    Function start_status_server(ByVal port As Integer) As HttpListener
        Return serve_http(port, Sub(ctx) ctx.Response.StatusCode = If(ctx.Request.Url.AbsolutePath = "/status", 200, 404))
    End Function
End Module
