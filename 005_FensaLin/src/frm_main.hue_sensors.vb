' Talks to a lighting hub over HTTP for the main form. PostDataAndParse sends an ASCII-encoded
' body by POST and passes the JSON reply to ExtractJsonValue, which pulls a single value out of
' it. GetHueSensorState fetches the hub's device listing by GET and finds the record whose unique
' id matches. It reports that record's reachability and one reading through ByRef arguments, and
' returns only a status word. The loops call Application.DoEvents so the form keeps handling
' messages while parsing.
Imports System.IO
Imports System.Resources
Imports System.Security
Imports System.Text
Imports System.Threading
Imports EASendMail
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json

Partial Public Class frm_main
    Inherits Form

    ''' <summary>
    ''' Returns whatever ExtractJsonValue pulls from the reply. Network and parse failures are not
    ''' caught here, so they propagate to the caller.
    ''' </summary>
    Private Function PostDataAndParse(ByRef http_url As Object, ByRef post As Object) As Object
        ' https://stackoverflow.com/questions/47506020/c-sharp-httppost-using-streamwriter
        Dim enc As System.Text.Encoding
        ' ASCII encoding turns any non-ASCII character in the body into '?', so the body must be
        ' plain ASCII to arrive intact.
        enc = System.Text.Encoding.ASCII
        ' Create the data we want to send
        Dim data As Object = enc.GetBytes(post)
        Dim request As System.Net.HttpWebRequest = System.Net.WebRequest.Create(String.Format(CStr(http_url)))
        request.Method = "POST"
        request.Accept = "application/json"
        ' Get a request stream and write the data to it
        Using requestStream As Stream = request.GetRequestStream()
            ' The body is written and its stream closed before GetResponse is called, because the
            ' request is only sent once the response is requested.
            requestStream.Write(data, 0, data.Length)
        End Using
        ' Get the response
        Using response As System.Net.HttpWebResponse = request.GetResponse()
            Using reader As New StreamReader(response.GetResponseStream())
                Dim text As String = reader.ReadToEnd()
                Return CStr(ExtractJsonValue(text))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Expects a JSON array of objects whose properties are themselves objects, and walks every
    ''' inner entry. Each step overwrites the result, so the value of the last inner entry of the
    ''' last object wins: [{"a":{"x":1}},{"b":{"y":2}}] returns 2. An empty array leaves the result
    ''' Nothing, and a top-level value that is not an array fails the cast and throws.
    ''' </summary>
    Private Function ExtractJsonValue(ByRef _json_data As Object) As Object
        Dim serialised = New System.Web.Script.Serialization.JavaScriptSerializer()
        Dim data As Object() = serialised.DeserializeObject(CStr(_json_data))
        Dim result_key As String
        For i As Integer = 0 To data.Length - 1
            Dim item As Dictionary(Of String, Object) = data(i)
            Application.DoEvents()
            For Each kvp As KeyValuePair(Of String, Object) In item
                Application.DoEvents()
                ' Enumerating an inner dictionary yields key/value pairs, and the late-bound
                ' .value reads each pair's Value.
                For Each item_dat As Object In item.Item(kvp.Key)
                    Application.DoEvents()
                    result_key = item_dat.value
                Next
            Next
        Next
        Return result_key
    End Function

    ''' <summary>
    ''' Returns "OK" whenever the request and parsing succeed, even if no device matched; in that
    ''' case both ByRef outputs are empty strings. Any exception returns "ERROR" instead.
    ''' </summary>
    Private Function GetHueSensorState(ByVal _device_class As Object, ByVal _current_hue_user As Object, ByVal _current_hue_hub As Object, ByVal _device_uid As Object, ByVal _device_type As Object, ByRef _reachable As Object, ByRef _reachable_state As Object) As Object

        Dim available_devices(99) As String
        Try
            Dim request As System.Net.HttpWebRequest = System.Net.WebRequest.Create(_current_hue_hub)
            request.Method = "GET"
            request.Headers("hue-application-key") = "" & _current_hue_user
            ' The timeout is in milliseconds. A hub that takes longer than two seconds raises an
            ' exception, so the caller gets "ERROR".
            request.Timeout = 2000
            Dim responseText As String
            Using response As System.Net.HttpWebResponse = request.GetResponse()
                Using reader As New StreamReader(response.GetResponseStream())
                    responseText = reader.ReadToEnd()
                End Using
            End Using

            ' The outputs are cleared only after a successful response. If the request fails, they
            ' keep whatever the caller passed in.
            _reachable = ""
            _reachable_state = ""

            ' The class and type are compared upper-cased, so a case is taken only if its constant
            ' is upper-case too.
            Select Case _device_class.ToString.ToUpper
                Case P_UL.BARC_OBJ.device_light
                    ' The reply is a JSON object keyed by device id. Only the values are kept,
                    ' because matching is done on uniqueid.
                    Dim items As List(Of philips_hue_light_data) = JsonConvert.DeserializeObject(Of Dictionary(Of String, philips_hue_light_data))(responseText).Values.ToList
                    For Each _data In items
                        Application.DoEvents()
                        If _data.uniqueid.ToUpper = _device_uid.ToString.ToUpper Then
                            If _data.state.reachable.ToUpper = "TRUE" Then
                                _reachable_state = "CONNECTED"
                            Else
                                _reachable_state = "DISCONNECTED"
                            End If
                            ' Unlike the reachable check, this comparison is case-sensitive. When
                            ' the light is on, the output is the on flag itself; otherwise it is
                            ' the brightness. Example: on "true" gives "true", while on "false"
                            ' with bri 120 gives 120.
                            If _data.state.on = "true" Then
                                _reachable = _data.state.on
                            Else
                                _reachable = _data.state.bri
                            End If
                            Exit For
                        End If
                    Next
                Case P_UL.BARC_OBJ.device_light_2, P_UL.BARC_OBJ.device_socket
                    ' Within this class, the device type decides which reading is returned:
                    ' battery, presence, temperature or light level.
                    Select Case _device_type.ToString.ToUpper
                        Case P_UL.BARC_OBJ.device_socket_2
                            Dim items As List(Of philips_hue_motion_data) = JsonConvert.DeserializeObject(Of Dictionary(Of String, philips_hue_motion_data))(responseText).Values.ToList
                            For Each _data In items
                                Application.DoEvents()
                                ' Entries whose type is DEVICE_POWER are skipped even when their
                                ' uniqueid matches.
                                If _data.type.ToUpper <> "DEVICE_POWER" AndAlso _data.uniqueid.ToUpper = _device_uid.ToString.ToUpper Then
                                    If _data.config.reachable.ToUpper = "TRUE" Then
                                        _reachable_state = "CONNECTED"
                                    Else
                                        _reachable_state = "DISCONNECTED"
                                    End If
                                    _reachable = _data.config.battery
                                    Exit For
                                End If
                            Next
                        Case P_UL.BARC_OBJ.device_motion
                            Dim items As List(Of philips_hue_motion_data) = JsonConvert.DeserializeObject(Of Dictionary(Of String, philips_hue_motion_data))(responseText).Values.ToList
                            For Each _data In items
                                Application.DoEvents()
                                If _data.type.ToUpper <> "DEVICE_POWER" AndAlso _data.uniqueid.ToUpper = _device_uid.ToString.ToUpper Then
                                    ' The entry type must also equal the requested device type, so
                                    ' entries sharing a uniqueid are told apart by type.
                                    If _data.type.ToUpper = _device_type.ToString.ToUpper Then
                                        If _data.config.reachable.ToUpper = "TRUE" Then
                                            _reachable_state = "CONNECTED"
                                        Else
                                            _reachable_state = "DISCONNECTED"
                                        End If
                                        _reachable = _data.state.presence
                                        Exit For
                                    End If

                                End If
                            Next
                        Case P_UL.BARC_OBJ.device_temp
                            Dim items As List(Of philips_hue_motion_temperature_data) = JsonConvert.DeserializeObject(Of Dictionary(Of String, philips_hue_motion_temperature_data))(responseText).Values.ToList
                            For Each _data In items
                                Application.DoEvents()
                                If _data.type.ToUpper <> "DEVICE_POWER" AndAlso _data.uniqueid.ToUpper = _device_uid.ToString.ToUpper Then
                                    If _data.type.ToUpper = _device_type.ToString.ToUpper Then
                                        If _data.config.reachable.ToUpper = "TRUE" Then
                                            _reachable_state = "CONNECTED"
                                        Else
                                            _reachable_state = "DISCONNECTED"
                                        End If
                                        ' The temperature is passed on exactly as the hub reports
                                        ' it, with no unit conversion.
                                        _reachable = _data.state.temperature
                                        Exit For
                                    End If
                                End If
                            Next
                        Case P_UL.BARC_OBJ.device_lightlevel
                            Dim items As List(Of philips_hue_motion_lightlevel_data) = JsonConvert.DeserializeObject(Of Dictionary(Of String, philips_hue_motion_lightlevel_data))(responseText).Values.ToList
                            For Each _data In items
                                Application.DoEvents()
                                If _data.type.ToUpper <> "DEVICE_POWER" AndAlso _data.uniqueid.ToUpper = _device_uid.ToString.ToUpper Then
                                    If _data.type.ToUpper = _device_type.ToString.ToUpper Then
                                        If _data.config.reachable.ToUpper = "TRUE" Then
                                            _reachable_state = "CONNECTED"
                                        Else
                                            _reachable_state = "DISCONNECTED"
                                        End If
                                        ' The light level is likewise passed on unconverted.
                                        _reachable = _data.state.lightlevel
                                        Exit For
                                    End If
                                End If
                            Next
                    End Select
            End Select
        Catch ex As Exception
            ' The exception details are discarded, so the caller sees only the status word.
            Return "ERROR"
        End Try
        Return "OK"
    End Function


End Class
