Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.NetworkInformation
Imports System.Text
Imports Newtonsoft.Json.Linq

''' <summary>
''' The device calls that the scans make: HTTP content, Trend BCV readings, ping and TCP checks,
''' TP-Link plugs and MSG-wheel tokens.
''' </summary>
Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The body that url answers, or "" when it gives none. mode "POST" posts an empty body; any
    ''' other mode reads with GET. ip names the controller asked (for the log), flag is passed by
    ''' the callers unchanged.
    ''' </summary>
    Public Function get_url_content(ByVal url As Object, ByVal mode As Object, ByVal ip As Object, ByVal flag As Object) As String
        Try
            Dim req As HttpWebRequest = DirectCast(WebRequest.Create(CStr(url)), HttpWebRequest)
            req.Timeout = 5000
            If CStr(mode).ToUpper = "POST" Then
                req.Method = "POST"
                req.ContentLength = 0
            Else
                req.Method = "GET"
            End If
            Using response As HttpWebResponse = DirectCast(req.GetResponse(), HttpWebResponse)
                Using reader As New StreamReader(response.GetResponseStream())
                    Return reader.ReadToEnd()
                End Using
            End Using
        Catch ex As Exception
            If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "get_url_content() => " & ip & " " & ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reads one Trend BCV value through the node's translator (host[:port]): GET
    ''' http://translator/request~command. action receives the reading and operand the command;
    ''' returns "OK", "ERROR" when the translator refuses, and "ERROR-NO RESPONSE" (also in
    ''' operand) when it does not answer.
    ''' </summary>
    Public Function get_trend_data(ByVal node_type As String, ByVal location As String, ByVal request As String, ByVal translator As String, ByVal command As String, ByRef action As String, ByRef operand As String) As String
        Try
            Dim req As HttpWebRequest = DirectCast(WebRequest.Create("http://" & translator & "/" & Uri.EscapeDataString(request & "~" & command)), HttpWebRequest)
            req.Timeout = 5000
            Using response As HttpWebResponse = DirectCast(req.GetResponse(), HttpWebResponse)
                Using reader As New StreamReader(response.GetResponseStream())
                    action = reader.ReadToEnd().Trim()
                End Using
            End Using
            operand = command
            Return "OK"
        Catch ex As WebException When ex.Response IsNot Nothing
            Return "ERROR"
        Catch ex As Exception
            operand = "ERROR-NO RESPONSE"
            Return operand
        End Try
    End Function

    ''' <summary>
    ''' Copies the outcome of a Z-Way write into the node whose column 4 is reference_id: a write
    ''' that took (value is what was passed) clears the pending value in column 39; a failed one
    ''' ("False") leaves it, so the next pass sends it again.
    ''' </summary>
    Public Sub buildup_reference_id_with_passed_values(ByVal reference_id As Object, ByVal value As Object, ByVal value_passed As Object)
        For row As Integer = 0 To frm_Data.o_node_list.Rows.Count - 1
            If frm_Data.o_node_list(4, row).Value = reference_id Then
                If CStr(value) <> "False" Then frm_Data.o_node_list(39, row).Value = ""
                If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "write " & reference_id & " " & value_passed & " => " & value)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The ping result in upper case (e.g. SUCCESS, TIMEDOUT), NULL_STRING when no ping could be
    ''' sent.
    ''' </summary>
    Public Function get_ping(ByVal address As Object) As String
        Try
            Using p As New Ping()
                Return p.Send(CStr(address), 2000).Status.ToString.ToUpper
            End Using
        Catch ex As Exception
            Return NULL_STRING
        End Try
    End Function

    ''' <summary>
    ''' TCP check: connects to host:port, sends send_text (when given) and returns the first line
    ''' of the reply; TCP_TEST_FAILED when the connection fails or the reply lacks expected_text.
    ''' </summary>
    Public Function get_page_value2(ByVal host As Object, ByVal port As Object, ByVal send_text As Object, ByVal expected_text As Object) As String
        Try
            Using client As New TcpClient()
                If Not client.ConnectAsync(CStr(host), CInt(port)).Wait(3000) Then Return TCP_TEST_FAILED
                Dim stream As NetworkStream = client.GetStream()
                stream.ReadTimeout = 3000
                If CStr(send_text) <> "" Then
                    Dim bytes() As Byte = Encoding.ASCII.GetBytes(CStr(send_text) & vbCrLf)
                    stream.Write(bytes, 0, bytes.Length)
                End If
                Dim reply As String = New StreamReader(stream).ReadLine()
                If reply Is Nothing OrElse (CStr(expected_text) <> "" AndAlso reply.IndexOf(CStr(expected_text)) = -1) Then Return TCP_TEST_FAILED
                Return reply.Trim()
            End Using
        Catch ex As Exception
            Return TCP_TEST_FAILED
        End Try
    End Function

    ' The TP-Link cloud; the setting TPLINK_CLOUD_URL points it elsewhere (tests: this machine).
    Private Shared Function tplink_cloud_url() As String
        Dim url As String = Environment.GetEnvironmentVariable("TPLINK_CLOUD_URL")
        If String.IsNullOrEmpty(url) Then url = "http://127.0.0.1"
        Return url
    End Function

    Private Function tplink_post(ByVal url As String, ByVal body As JObject) As JObject
        Dim req As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)
        req.Method = "POST"
        req.ContentType = "application/json"
        req.Timeout = 5000
        Dim bytes() As Byte = Encoding.UTF8.GetBytes(body.ToString())
        Using s As Stream = req.GetRequestStream()
            s.Write(bytes, 0, bytes.Length)
        End Using
        Using response As HttpWebResponse = DirectCast(req.GetResponse(), HttpWebResponse)
            Return JObject.Parse(New StreamReader(response.GetResponseStream()).ReadToEnd())
        End Using
    End Function

    ''' <summary>
    ''' Logs into the TP-Link cloud; the session token, or "" on failure.
    ''' </summary>
    Public Function tplink_get_token(ByVal user As String, ByVal password As String, ByVal terminal_id As String) As String
        Try
            Dim body As New JObject(New JProperty("method", "login"), New JProperty("params", New JObject(
                New JProperty("appType", "Kasa_Android"), New JProperty("cloudUserName", user),
                New JProperty("cloudPassword", password), New JProperty("terminalUUID", terminal_id))))
            Return CStr(tplink_post(tplink_cloud_url(), body).SelectToken("result.token"))
        Catch ex As Exception
            log(SCAN_GROUP, "tplink_get_token() => " & ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The plug's relay state, "ON" or "OFF" ("ERROR" on failure), read through the cloud for
    ''' device_id. relay_state, rssi, on_time and err_code receive the plug's system values.
    ''' </summary>
    Public Function tplink_get_device_status(ByVal cmd As String, ByVal user As String, ByVal password As String, ByVal device_id As String, ByVal terminal_id As String, ByVal token As String, ByRef relay_state As Integer, ByRef rssi As Integer, ByRef on_time As Integer, ByRef err_code As Integer) As String
        Try
            Dim body As New JObject(New JProperty("method", "passthrough"), New JProperty("params", New JObject(
                New JProperty("deviceId", device_id), New JProperty("requestData", "{""system"":{""get_sysinfo"":{}}}"))))
            Dim reply As JObject = tplink_post(tplink_cloud_url() & "/?token=" & Uri.EscapeDataString(token) & "&termID=" & Uri.EscapeDataString(terminal_id), body)
            Dim info As JToken = JObject.Parse(CStr(reply.SelectToken("result.responseData"))).SelectToken("system.get_sysinfo")
            relay_state = CInt(info("relay_state"))
            rssi = CInt(If(info("rssi"), 0))
            on_time = CInt(If(info("on_time"), 0))
            err_code = CInt(If(info("err_code"), 0))
            Return If(relay_state = 1, "ON", "OFF")
        Catch ex As Exception
            log(SCAN_GROUP, "tplink_get_device_status() => " & ex.Message)
            Return "ERROR"
        End Try
    End Function

    ''' <summary>
    ''' Asks the MSG-wheel token service (setting MSGWHEEL_TOKEN_URL) for the account's scanned id
    ''' and its three tokens; the reply is "id|token1|token2|token3". Nothing changes on failure.
    ''' </summary>
    Public Sub get_scanned_token(ByVal account_id As String, ByVal user_id As String, ByVal password As String, ByRef scanned_id As String, ByRef token_1 As String, ByRef token_2 As String, ByRef token_3 As String)
        Try
            Dim url As String = Environment.GetEnvironmentVariable("MSGWHEEL_TOKEN_URL")
            Dim reply As String = get_url_content(url & "?account_id=" & Uri.EscapeDataString(account_id & "") & "&userid=" & Uri.EscapeDataString(user_id & "") & "&password=" & Uri.EscapeDataString(password & ""), "GET", url, "")
            Dim fields() As String = reply.Split("|"c)
            If fields.Length < 4 Then Exit Sub
            scanned_id = fields(0)
            token_1 = fields(1)
            token_2 = fields(2)
            token_3 = fields(3)
        Catch ex As Exception
            log(SCAN_GROUP, "get_scanned_token() => " & ex.Message)
        End Try
    End Sub

End Class
