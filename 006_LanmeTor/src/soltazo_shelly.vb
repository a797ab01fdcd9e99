' Reads device status from a cloud HTTP endpoint and flattens it into label/value rows. It also
' sends switch commands and converts between DateTime values and Julian day numbers.
' shelly_get_device_status clears the shared RETURN_DATA field and starts the asynchronous POST in
' shelly_cloud_get_status. It then pumps messages until that method stores either the response
' body or a failure string. Newtonsoft.Json turns the JSON into a type chosen by device_type, and
' the result is copied into the caller's two-column array. shelly_cloud_set_switch and the Julian
' helpers work independently of that shared field.
Imports LanmeTor.A.cf84543f90617a42ff99ff7679759b5f7
Imports System.IO
Imports System.Net
Imports Newtonsoft.Json
Imports System.Net.Http

''' <summary>
''' Every member is Shared, so the only state is RETURN_DATA, and it is common to all callers in the
''' process.
''' </summary>
Public Class soltazo_Shelly
    ''' <summary>
    ''' Serves as the hand-off slot between the fire-and-forget request and the waiting caller;
    ''' overlapping status requests write the same field.
    ''' </summary>
    Public Shared RETURN_DATA As String

    ''' <summary>
    ''' Results go only into device_data as rows of (label, value) in columns 0 and 1, so the caller
    ''' must allocate enough rows for the chosen device type, up to six rows for the I4DC case. Rows
    ''' a branch does not touch keep their earlier contents. Any exception is swallowed, so a
    ''' failure partway leaves the rows filled so far.
    ''' </summary>
    Public Shared Function shelly_get_device_status(device_type As String, url As String, auth_key As String, device_id As String, ByRef device_data As String(,))
        Try

            ' Must be cleared before the request starts, because the wait loop below treats this
            ' value as "no answer yet".
            RETURN_DATA = ""

            url &= getstring(34585)
            ' This is an Async Sub, so it returns to this line at its first Await, before the
            ' response arrives.
            shelly_cloud_get_status(url, auth_key, device_id)
            ' Application.DoEvents lets queued messages run, including the continuation that
            ' writes RETURN_DATA when it is posted back to this thread. The Sleep keeps the loop
            ' from spinning at full speed.
            Do While RETURN_DATA = ""
                Application.DoEvents()
                Threading.Thread.Sleep(100)
            Loop
            ' Both sides are upper-cased, so device_type matches without regard to case. A type
            ' that matches no Case leaves device_data unchanged.
            Select Case device_type.ToUpper
                Case getstring(34614).ToUpper 'I4DC
                    Dim shelly_obj As shelly_i4DC_info = JsonConvert.DeserializeObject(Of shelly_i4DC_info)(RETURN_DATA)
                    device_data(0, 0) = getstring(34637)
                    device_data(0, 1) = shelly_obj.data.device_status.wifi.sta_ip
                    ' Connection and input flags are compared as strings against getstring(34658);
                    ' any other value, including a missing one, takes the Else branch.
                    If shelly_obj.data.device_status.cloud.connected = getstring(34658) Then
                        device_data(1, 0) = getstring(34667)
                        device_data(1, 1) = getstring(17231)
                    Else
                        device_data(1, 0) = getstring(34667)
                        device_data(1, 1) = getstring(17244)
                    End If
                    device_data(2, 0) = getstring(34678)
                    If shelly_obj.data.device_status.input0.state = getstring(34658) Then
                        device_data(2, 1) = getstring(34691)
                    Else
                        device_data(2, 1) = getstring(34696)
                    End If
                    device_data(3, 0) = getstring(34703)
                    If shelly_obj.data.device_status.input1.state = getstring(34658) Then
                        device_data(3, 1) = getstring(34691)
                    Else
                        device_data(3, 1) = getstring(34696)
                    End If
                    device_data(4, 0) = getstring(34716)
                    If shelly_obj.data.device_status.input2.state = getstring(34658) Then
                        device_data(4, 1) = getstring(34691)
                    Else
                        device_data(4, 1) = getstring(34696)
                    End If
                    device_data(5, 0) = getstring(34729)
                    If shelly_obj.data.device_status.input3.state = getstring(34658) Then
                        device_data(5, 1) = getstring(34691)
                    Else
                        device_data(5, 1) = getstring(34696)
                    End If
                Case getstring(34742).ToUpper 'Smart Plug 1 Gen
                    Dim shelly_obj As shelly_1Gen3_info = JsonConvert.DeserializeObject(Of shelly_1Gen3_info)(RETURN_DATA)
                    device_data(0, 0) = getstring(34667)
                    ' The switch output is reported only when the device is online; otherwise the
                    ' row gets the same text used for a disconnected cloud in the I4DC case.
                    If shelly_obj.data.online = getstring(34658) Then
                        If shelly_obj.data.device_status.switch.output = getstring(34658) Then
                            device_data(0, 1) = getstring(34691)
                        Else
                            device_data(0, 1) = getstring(34696)
                        End If
                    Else
                        device_data(0, 1) = getstring(17244)
                    End If

                    device_data(1, 0) = getstring(34637)
                    device_data(1, 1) = shelly_obj.data.device_status.wifi.sta_ip
                Case getstring(34767).ToUpper 'Smart Plug 1 Gen + Power
                    Dim shelly_obj As shelly_1PMGen3_info = JsonConvert.DeserializeObject(Of shelly_1PMGen3_info)(RETURN_DATA)
                    device_data(0, 0) = getstring(34667)
                    If shelly_obj.data.online = getstring(34658) Then
                        If shelly_obj.data.device_status.switch.output = getstring(34658) Then
                            device_data(0, 1) = getstring(34691)
                        Else
                            device_data(0, 1) = getstring(34696)
                        End If
                    Else
                        device_data(0, 1) = getstring(17244)
                    End If
                    device_data(1, 0) = getstring(34637)
                    device_data(1, 1) = shelly_obj.data.device_status.wifi.sta_ip
                    device_data(2, 0) = getstring(34796)
                    ' Row 2 holds the text produced from the per-minute energy timestamp by
                    ' shared_epoch.from_Epoch; rows 3 to 5 then take numeric fields that become
                    ' strings on assignment to the String array.
                    device_data(2, 1) = shared_epoch.from_Epoch(shelly_obj.data.device_status.switch.aenergy.minute_ts, -6)
                    device_data(3, 0) = getstring(34847)
                    device_data(3, 1) = shelly_obj.data.device_status.switch.aenergy.total
                    device_data(4, 0) = getstring(34878)
                    device_data(4, 1) = shelly_obj.data.device_status.switch.apower
                    device_data(5, 0) = getstring(34889)
                    device_data(5, 1) = shelly_obj.data.device_status.switch.voltage

                Case getstring(34904).ToUpper 'Temp/Rel Hum
                    Dim shelly_obj As shelly_HTGen3_info = JsonConvert.DeserializeObject(Of shelly_HTGen3_info)(RETURN_DATA)
                    device_data(0, 0) = getstring(34667)
                    ' Unlike the plug cases, this branch reports cloud connection rather than
                    ' switch output, using a different pair of status strings.
                    If shelly_obj.data.device_status.cloud.connected = getstring(34658) Then
                        device_data(0, 1) = getstring(34931)
                    Else
                        device_data(0, 1) = getstring(34944)
                    End If

                    device_data(1, 0) = getstring(34637)
                    device_data(1, 1) = shelly_obj.data.device_status.wifi.sta_ip
                    device_data(2, 0) = getstring(34959)
                    device_data(2, 1) = shelly_obj.data.device_status.temperature.tF
                    device_data(3, 0) = getstring(34982)
                    device_data(3, 1) = shelly_obj.data.device_status.humidity.rh
                    device_data(4, 0) = getstring(34999)
                    device_data(4, 1) = shelly_obj.data.device_status.devicepower.battery.percent
                Case getstring(35014).ToUpper 'Smart Plug 1 Mini 
                    Dim shelly_obj As shelly_1MiniGen3_info = JsonConvert.DeserializeObject(Of shelly_1MiniGen3_info)(RETURN_DATA)
                    device_data(0, 0) = getstring(34667)
                    If shelly_obj.data.online = getstring(34658) Then
                        If shelly_obj.data.device_status.switch.output = getstring(34658) Then
                            device_data(0, 1) = getstring(34691)
                        Else
                            device_data(0, 1) = getstring(34696)
                        End If
                    Else
                        device_data(0, 1) = getstring(34944)
                    End If

                    device_data(1, 0) = getstring(34637)
                    device_data(1, 1) = shelly_obj.data.device_status.wifi.sta_ip

                Case getstring(35047).ToUpper, getstring(35076).ToUpper 'Button, Button Plus
                    Dim shelly_obj As shelly_button1_info = JsonConvert.DeserializeObject(Of shelly_button1_info)(RETURN_DATA)
                    device_data(0, 0) = getstring(34667)
                    If shelly_obj.data.online = getstring(34658) Then
                        device_data(0, 1) = getstring(34931)
                    Else
                        device_data(0, 1) = getstring(34944)
                    End If
                    device_data(1, 0) = getstring(34637)
                    device_data(1, 1) = shelly_obj.data.device_status.wifi_sta.ip
                    device_data(2, 0) = getstring(34999)
                    device_data(2, 1) = shelly_obj.data.device_status.bat.value
                    device_data(3, 0) = getstring(35105)
                    ' Reads only the first entry of inputs. An empty or absent list throws, and
                    ' the catch then leaves rows 0 to 2 filled and row 3 unset.
                    device_data(3, 1) = shelly_obj.data.device_status.inputs(0).button_event

                Case getstring(35130).ToUpper 'Plug US
                    Dim shelly_obj As shelly_plugUS_info = JsonConvert.DeserializeObject(Of shelly_plugUS_info)(RETURN_DATA)
                    device_data(0, 0) = getstring(34667)
                    ' This branch compares against getstring(35157) rather than getstring(34658),
                    ' with the two output strings in the opposite branches.
                    If shelly_obj.data.device_status.switch0.output = getstring(35157) Then
                        device_data(0, 1) = getstring(34696)
                    Else
                        device_data(0, 1) = getstring(34691)
                    End If

                    device_data(1, 0) = getstring(34637)
                    device_data(1, 1) = shelly_obj.data.device_status.wifi.sta_ip
                    device_data(2, 0) = getstring(34847) 'energy
                    device_data(2, 1) = shelly_obj.data.device_status.switch0.aenergy.total
                    device_data(3, 0) = getstring(35168) 'power
                    device_data(3, 1) = shelly_obj.data.device_status.switch0.apower

                Case getstring(35195).ToUpper 'Flood
                    Dim shelly_obj As shelly_flood_info = JsonConvert.DeserializeObject(Of shelly_flood_info)(RETURN_DATA)
                    device_data(0, 0) = getstring(34667)
                    ' The flood field itself goes into the status row, not an online or connection
                    ' flag.
                    device_data(0, 1) = shelly_obj.data.device_status.flood

                    device_data(1, 0) = getstring(34637)
                    device_data(1, 1) = shelly_obj.data.device_status.wifi_sta.ip
                    device_data(2, 0) = getstring(34959)
                    device_data(2, 1) = shelly_obj.data.device_status.tmp.value
                    device_data(3, 0) = getstring(35220)
                    device_data(3, 1) = shelly_obj.data.device_status.tmp.units
                    device_data(4, 0) = getstring(34999)
                    device_data(4, 1) = shelly_obj.data.device_status.bat.value
            End Select


        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Builds a new HttpClient per call and posts device_id and auth_key, joined by two fixed
    ''' separators, as the request body. EnsureSuccessStatusCode turns any non-success HTTP status
    ''' into an exception, so callers see either the raw JSON or the catch's string, never a partial
    ''' result.
    ''' </summary>
    Public Shared Async Sub shelly_cloud_get_status(url As String, auth_key As String, device_id As String)
        Try
            Dim httpClient = New System.Net.Http.HttpClient()
            Dim request = New HttpRequestMessage(HttpMethod.Post, url)
            request.Content = New StringContent(getstring(100448) & device_id & getstring(100455) & auth_key)
            request.Content.Headers.ContentType = New Headers.MediaTypeHeaderValue(getstring(33284))

            Dim response As HttpResponseMessage = Await httpClient.SendAsync(request)
            response.EnsureSuccessStatusCode()

            Dim responseJson As String = Await response.Content.ReadAsStringAsync()
            RETURN_DATA = responseJson
        Catch ex As Exception
            ' Writing a value here on every failure path is what lets the waiting loop in
            ' shelly_get_device_status end after errors.
            RETURN_DATA = getstring(4708)
        End Try
    End Sub
    ''' <summary>
    ''' The method contains no Await, so despite Async it runs synchronously on the calling thread
    ''' and blocks while waiting for the response. Errors raised inside the inner Try are shown in a
    ''' message box rather than returned.
    ''' </summary>
    Public Shared Async Sub shelly_cloud_set_switch(url As String, auth_key As String, device_id As String, channel As String, cmd As String)
        Try
            Dim response As String = ""
            Try
                url &= getstring(100476)
                Dim request As HttpWebRequest
                Dim parameters As String = ""
                ' Builds the body as four name/value pairs: device id, auth key, channel and
                ' command, each preceded by its own fixed prefix.
                parameters &= getstring(100448) & device_id
                parameters &= getstring(100455) & auth_key
                parameters &= getstring(100519) & channel
                parameters &= getstring(100538) & cmd
                request = HttpWebRequest.Create(url)

                request.ContentType = getstring(33284)
                request.Method = getstring(25045)
                Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(parameters)
                ' Uses the UTF-8 byte count rather than the string length, so non-ASCII text in
                ' cmd or auth_key still matches the bytes written below.
                request.ContentLength = bytes.Length
                ' now send the request

                Using requestStream As Stream = request.GetRequestStream()
                    requestStream.Write(bytes, 0, bytes.Length)
                End Using

                Using responseStream As Stream = request.GetResponse.GetResponseStream()
                    response = (New StreamReader(responseStream)).ReadToEnd
                End Using
            Catch ex As Exception
                Dim msg As MsgBoxResult
                msg = MsgBox(ex.Message)
            End Try
        Catch ex As Exception
        End Try


    End Sub
    ''' <summary>
    ''' Returns the Julian day number, counting from noon, for the calendar fields of dt;
    ''' milliseconds and DateTime.Kind are ignored. Example: 2000-01-01 12:00:00 gives hms 0.5 and
    ''' day 1.5. Month 1 becomes 13 of 1999, and B = 2 - 19 + 4 = -13. Then 2452653 + 428 + 1.5 - 13
    ''' - 1524.5 = 2451545.0.
    ''' </summary>
    Public Shared Function toJulian(ByVal dt As DateTime) As Double
        Dim hms As Double  ' holds day fraction
        Dim day As Double
        Dim month As Double
        Dim year As Double
        Dim B As Double

        ' hms = (second/3600 + minute/60 + hour)/24;
        hms = (dt.Hour * 60 * 60 + dt.Minute * 60 + dt.Second) / 86400

        day = CDbl(dt.Day) + hms ' DateTime objects Day Property + decimal from above
        month = CDbl(dt.Month)
        year = CDbl(dt.Year)

        ' January and February are counted as months 13 and 14 of the previous year, which keeps
        ' leap day at the end of the counted year for the floor terms below.
        If month < 3 Then
            month += 12
            year -= 1
        End If

        ' The Gregorian correction is applied to every date, so dates before the calendar reform
        ' are treated as proleptic Gregorian.
        B = 2 - Math.Floor(year / 100) + Math.Floor(year / 400)
        toJulian = Math.Floor(1461 * (year + 4716) / 4) + Math.Floor(153 * (month + 1) / 5) + day + B - 1524.5
    End Function
    ''' <summary>
    ''' Inverse of toJulian using integer floor arithmetic; the fraction after the half-day shift
    ''' becomes the time of day. Example: 2451545.0 gives Z 2451545, L 2520114, century 68,
    ''' dayOfCentury 36465, yearInCentury 99 and dayOfYear 337. M is 11, so monthNum 1, Y 2000, and
    ''' dayFull 1.5, which yields 2000-01-01 12:00.
    ''' </summary>
    Public Shared Function fromJulian(JDt As Double) As DateTime
        Dim retd As DateTime
        Dim dayFull, dayOfMonth, dayFraction, yearInCentury, monthNum, century As Double
        ' Adding 0.5 moves the day boundary from noon to midnight before taking the whole day.
        Dim Z As Double = Math.Floor(JDt + 0.5)
        Dim M As Double
        Dim L As Double = Z + 68569
        century = Math.Floor(4 * L / 146097)
        Dim dayOfCentury As Double = L - Math.Floor((146097 * century + 3) / 4)
        yearInCentury = Math.Floor(4000 * (dayOfCentury + 1) / 1461001)
        Dim dayOfYear As Double = dayOfCentury - Math.Floor(1461 * yearInCentury / 4) + 31
        M = Math.Floor(80 * dayOfYear / 2447)
        dayOfMonth = dayOfYear - Math.Floor(2447 * M / 80)
        Dim yearAdj As Double = Math.Floor(M / 11)
        monthNum = M + 2 - 12 * yearAdj
        Dim Y As Double = 100 * (century - 49) + yearInCentury + yearAdj
        dayFull = dayOfMonth + JDt - Z + 0.5
        dayFraction = dayFull - Math.Floor(dayFull)
        dayFull -= dayFraction
        ' DateSerial builds the date from the whole day only, and AddDays then restores the time
        ' from the fractional part.
        retd = DateSerial(CInt(Y), CInt(monthNum), CInt(dayFull))
        retd = retd.AddDays(dayFraction)
        Return retd
    End Function
    Public Shared Function Julian2Gregorian(ByVal vDate As Integer, ByVal yDigits As Integer) As DateTime
        'Description: return Gregorian Date
        'Parameter: yDigits - number of digits in the Year part (4 or 2)

        'get year
        Dim Y As String = vDate.ToString().Substring(0, yDigits)
        ' The string is converted to DateTime implicitly, so the result depends on
        ' getstring(35255) and the current culture, and an invalid combination throws.
        Dim yDate As DateTime = getstring(35255) & Y
        ' The digits after the year are read as a day number and added minus one. For example,
        ' 2024060 with yDigits 4 adds 59 days to the date built from "2024", so day 1 returns that
        ' date itself.
        Return yDate.AddDays(CInt(Right(vDate.ToString(), (vDate.ToString().Length - yDigits))) - 1)

    End Function

End Class
