' Connects the controller grid and the admin database to a lighting bridge's HTTP API.
' get_access_token asks the bridge at LOCAL_HTTP_HOST for a username token.
' get_philips_hue_controller_data uses a token to list the bridge's entries, adds any unseen one
' to the shared controller grid and to AM_CONTROLLERS, then saves the grid as XML.
' get_philips_hue_info and get_philips_hue_bulb_status read device state into ByRef outputs and
' return a status word. bridge_sendit drives a light toward a wanted value by alternating
' set_philips_hue_bulb_command with status reads, and set_philips_hue_bulb_command passes the
' bridge's reply to get_philips_hue_status.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web.Script.Serialization
Imports System.Net.Mail
Imports System.Data.SqlClient
Imports System.Threading
Imports Newtonsoft.Json

Public Class soltazo_philips
    ''' <summary>
    ''' Returns the bridge username string, or "No Access" when the reply holds "INVALID" or has no
    ''' "USERNAME". There is no Try, so a timeout or HTTP error goes to the caller as an exception.
    ''' </summary>
    Public Shared Function get_access_token() ' phillips hue function
        Dim device_name As String() = New String(99) {}
        Dim local_host As String = soltazo_public_variables.LOCAL_HTTP_HOST
        Dim httpreq As HttpWebRequest = WebRequest.Create("http://" & local_host & "/api/")
        httpreq.Method = "GET"
        httpreq.Timeout = 2000
        Dim httpres As HttpWebResponse
        httpres = httpreq.GetResponse
        Dim reader As StreamReader = New StreamReader(httpres.GetResponseStream)
        Dim line As String = reader.ReadToEnd()
        httpres.Close()
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer
        ' The cast to Object() needs the reply's top level to be a JSON array. A single JSON
        ' object fails here.
        Dim jsonObj As Object() = serializer.DeserializeObject(line)
        Dim ILine As Dictionary(Of String, Object)
        Dim ILItem As KeyValuePair(Of String, Object)

        Dim username As String
        ' username is only assigned from a USERNAME key, so when several entries carry one, the
        ' last one read wins.
        For i = 0 To jsonObj.Length - 1
            ILine = jsonObj(i)
            For Each ILItem In ILine
                If ILItem.Key.ToUpper = "USERNAME" Then
                    username = ILItem.Value
                End If
                If ILItem.Key.ToUpper = "RELATIONSHIP" Then
                End If
            Next
        Next

        Dim RequestData As HttpWebRequest
        RequestData = HttpWebRequest.Create("http://" & local_host & "/api/" & username & "/devices")

        RequestData.Timeout = 2000
        RequestData.Method = "PUT"
        RequestData.ContentType = "application/JSON"
        Dim encoding As New UTF8Encoding()
        ' String.Format("") gives an empty string, so ContentLength is 0 and the PUT carries no
        ' body.
        Dim postBytes As Byte() = encoding.GetBytes(String.Format(""))
        RequestData.ContentLength = postBytes.Length

        'post data
        Using stream = RequestData.GetRequestStream()
            stream.Write(postBytes, 0, postBytes.Length)
        End Using

        'get response
        Dim response As HttpWebResponse = RequestData.GetResponse()

        Dim reader2 As StreamReader = New StreamReader(response.GetResponseStream)
        Dim line2 As String = reader2.ReadToEnd()
        response.Close()

        ' These two Substring calls strip the first and last characters, so "[{...}]" becomes
        ' "{...}" and can be read as one container. A reply shorter than two characters throws.
        line2 = line2.Substring(1)
        line2 = line2.Substring(0, line2.Length - 1)

        ' INVALID is tested first, so a reply that mentions both words yields "No Access".
        If line2.ToUpper.IndexOf("INVALID") > -1 Then
            get_access_token = "No Access"
        ElseIf line2.ToUpper.IndexOf("USERNAME") > -1 Then
            Dim user_response As philips_hue_user_data_container = JsonConvert.DeserializeObject(Of philips_hue_user_data_container)(line2)
            ' The token is read from the SUCCESS part of the container, as mapped by
            ' philips_hue_user_data_container.
            get_access_token = user_response.SUCCESS.USERNAME

        Else
            get_access_token = "No Access"
        End If

    End Function
    ''' <summary>
    ''' Returns nothing. Its effects are new grid rows, new AM_CONTROLLERS rows and, when anything
    ''' was added, a rewritten controller XML file.
    ''' </summary>
    Public Shared Sub get_philips_hue_controller_data(ByVal account_id As String, ByVal mfg_name As String, ByVal access_token As String)
        Dim new_controller_count As Integer = 0

        ' Any exception ends the method silently. Rows already added stay in place, and
        ' save_controller_xml is then not called.
        Try
            ' The shared CONNECTION_COUNT counter goes up by one before the connection opens, and
            ' this method never lowers it.
            soltazo_public_variables.CONNECTION_COUNT = soltazo_public_variables.CONNECTION_COUNT + 1
            Dim SOLTAZO_ADMIN_DBO As New SqlConnection(common_database.SOLTAZO_ADMIN_CONNECTIONSTRING)
            SOLTAZO_ADMIN_DBO.Open()

            Dim httpreq As HttpWebRequest = WebRequest.Create("http://" & soltazo_public_variables.LOCAL_HTTP_HOST & "/api/")
            httpreq.Method = "GET"

            httpreq.Headers("Authorization") = "Bearer " & access_token

            httpreq.Timeout = 2000

            Dim httpres As HttpWebResponse
            httpres = httpreq.GetResponse

            Dim reader As StreamReader = New StreamReader(httpres.GetResponseStream)
            Dim line As String = reader.ReadToEnd()
            httpres.Close()

            ' The raw reply goes to philips-hue-data.json, the same file that get_philips_hue_info
            ' writes, so each call overwrites the other's copy.
            soltazo_general1.save_json_file(line, "philips-hue-data.json")


            Dim serializer As JavaScriptSerializer = New JavaScriptSerializer
            Dim jsonObj As Object() = serializer.DeserializeObject(line)
            Dim ILine As Dictionary(Of String, Object)
            Dim ILItem As KeyValuePair(Of String, Object)


            ' These are declared outside the entry loop and never reset, so an entry without one
            ' of the keys keeps the previous entry's value.
            Dim relationship As String = ""
            Dim username As String = ""

            Dim controller_count As Integer

            For i = 0 To jsonObj.Length - 1
                ILine = jsonObj(i)
                For Each ILItem In ILine

                    Select Case ILItem.Key.ToUpper
                        Case "RELATIONSHIP"
                            relationship = ILItem.Value

                        Case "USERNAME"
                            username = ILItem.Value

                    End Select
                Next

                ' Only entries that have produced a relationship value are registered. That value
                ' becomes the controller id.
                If relationship <> "" Then


                    'find highest count
                    controller_count = 0
                    ' Column 2 holds the controller id and column 5 its count. For example, filled
                    ' rows with counts 1 and 3 give 3 here, the new controller gets 4, and its
                    ' description is "ACTIVE CTRL 4". Rows with an empty column 2 are ignored.
                    For xd As Integer = 0 To Messaging.Forms2.AlertGridHolder.NodeGrid.o_controller_list.Rows.Count - 1
                        If Messaging.Forms2.AlertGridHolder.NodeGrid.o_controller_list.Item(2, xd).Value <> "" Then
                            If Messaging.Forms2.AlertGridHolder.NodeGrid.o_controller_list.Item(5, xd).Value > controller_count Then
                                controller_count = Messaging.Forms2.AlertGridHolder.NodeGrid.o_controller_list.Item(5, xd).Value
                            End If
                        End If
                    Next

                    'determine if controller already exists
                    Dim exists As Integer = 0

                    ' The duplicate test compares column 2 with relationship exactly, so a bridge
                    ' already in the grid is not added a second time.
                    For yy As Integer = 0 To Messaging.Forms2.AlertGridHolder.NodeGrid.o_controller_list.Rows.Count - 1


                        If Messaging.Forms2.AlertGridHolder.NodeGrid.o_controller_list.Item(2, yy).Value <> "" Then
                            If Messaging.Forms2.AlertGridHolder.NodeGrid.o_controller_list.Item(2, yy).Value = relationship Then
                                exists = -1
                                Exit For
                            End If
                        End If
                    Next


                    If exists = 0 Then

                        ' -1 acts as a flag that at least one controller was added, which triggers
                        ' the XML save after the loop.
                        new_controller_count = -1

                        controller_count = controller_count + 1


                        ' Both values go through common_osl.sanitize_data before they are placed
                        ' in the grid row.
                        common_osl.sanitize_data(access_token, 1)
                        common_osl.sanitize_data(mfg_name, 1)


                        ' The column order matches the reads above: column 2 gets relationship and
                        ' column 5 gets controller_count, so later calls see this row in both
                        ' scans.
                        Messaging.Forms2.AlertGridHolder.NodeGrid.o_controller_list.Rows.Add("ACTIVE CTRL " & controller_count, mfg_name, relationship, username, "LOADED", controller_count, access_token)


                        Dim insert_sql As String

                        ' NAME and CONTROLLER_TYPE are fixed literals in the SQL. Every other
                        ' column is passed as a parameter.
                        insert_sql = "INSERT INTO [AM_CONTROLLERS] "
                        insert_sql = insert_sql & "(DESCRIPTION,CONTROLLER_COUNT,NAME,OWNER_ACCT_ID,CONTROLLER_ID,USER_NAME,MFG_NAME,CONTROLLER_TYPE,CREATE_DATE)"
                        insert_sql = insert_sql & " VALUES (@DESCRIPTION,"
                        insert_sql = insert_sql & "@CONTROLLER_COUNT,"
                        insert_sql = insert_sql & "'*** BRIDGE V2 *** ',"
                        insert_sql = insert_sql & "@OWNER_ACCT_ID,"
                        insert_sql = insert_sql & "@CONTROLLER_ID,"
                        insert_sql = insert_sql & "@USER_NAME,"
                        insert_sql = insert_sql & "@MFG_NAME,"
                        insert_sql = insert_sql & "'PHILLIPSHUE',"
                        insert_sql = insert_sql & "@CREATE_DATE)"

                        Dim objCmd As New SqlClient.SqlCommand(insert_sql, SOLTAZO_ADMIN_DBO)
                        objCmd.Parameters.AddWithValue("@DESCRIPTION", "ACTIVE CTRL " & controller_count)
                        objCmd.Parameters.AddWithValue("@CONTROLLER_COUNT", controller_count)
                        ' If(x, "") turns a Nothing argument into an empty string, because
                        ' AddWithValue with Nothing would leave the parameter without a value.
                        objCmd.Parameters.AddWithValue("@OWNER_ACCT_ID", If(account_id, ""))
                        objCmd.Parameters.AddWithValue("@CONTROLLER_ID", If(relationship, ""))
                        objCmd.Parameters.AddWithValue("@USER_NAME", If(username, ""))
                        objCmd.Parameters.AddWithValue("@MFG_NAME", If(mfg_name, ""))
                        ' Now is local machine time.
                        objCmd.Parameters.AddWithValue("@CREATE_DATE", Now)
                        objCmd.ExecuteNonQuery()
                    End If
                End If
            Next

            SOLTAZO_ADMIN_DBO.Close()

            If new_controller_count = -1 Then
                ' The grid is written out only when a row was added in this call.
                soltazo_general2.save_controller_xml()

            End If

        Catch ex As Exception

        End Try

    End Sub



    ''' <summary>
    ''' Returns "OK" when a device matched, "NO MATCH" when none did, and "ERROR" on any exception.
    ''' Readings come back through the ByRef outputs, and an output this call does not assign keeps
    ''' its incoming value.
    ''' </summary>
    Public Shared Function get_philips_hue_info(ByVal subcategory As String, ByVal access_token As String, ByVal controller_ip As String, ByVal device_name As String, ByRef device_type As String, ByRef device_status As String, ByRef online_status As String, ByRef device_mfg As String, ByRef device_model As String, ByRef device_class As String, ByRef motion As String, ByRef lightlevel As String, ByRef temperature As String, ByRef battery As String)
        Dim url As String
        Dim lastinstall As String


        Try

            ' Light subcategories read /lights and sensor subcategories read /sensors. Any other
            ' subcategory leaves url as Nothing, WebRequest.Create throws, and the result is
            ' "ERROR".
            Select Case subcategory.ToUpper
                Case "LIGHT", "LIGHT_1", "LIGHT_2"
                    url = "http://" & controller_ip & "/api/" & access_token & "/lights"
                Case "MOTION_SENSOR", "TEMPERATURE", "LIGHTLEVEL"
                    url = "http://" & controller_ip & "/api/" & access_token & "/sensors"

            End Select

            Dim httpreq As HttpWebRequest = WebRequest.Create(url)
            httpreq.Method = "GET"

            httpreq.Headers("Authorization") = "Bearer " & access_token

            httpreq.Timeout = 2000

            Dim httpres As HttpWebResponse
            httpres = httpreq.GetResponse

            Dim reader As StreamReader = New StreamReader(httpres.GetResponseStream)
            Dim line As String = reader.ReadToEnd()
            httpres.Close()


            soltazo_general1.save_json_file(line, "philips-hue-data.json")

            Dim deviceid As String = ""

            Select Case subcategory.ToString.ToUpper

                Case "LIGHT", "LIGHT_1", "LIGHT_2"
                    ' The reply is a JSON object keyed by entry id. Only the values are used, so
                    ' the matching goes by fields and not by key.
                    Dim plhdp = JsonConvert.DeserializeObject(Of Dictionary(Of String, philips_hue_light_data))(line)
                    Dim plhd = plhdp.Values.ToList

                    For Each light_data As philips_hue_light_data In plhd


                        ' The name is matched without regard to case, and the first match wins
                        ' because of Exit For.
                        If light_data.name.ToUpper = device_name.ToString.ToUpper Then

                            deviceid = light_data.uniqueid
                            device_type = light_data.type

                            If light_data.state.on.ToUpper = "TRUE" Then
                                device_status = "ON"
                            Else
                                device_status = "OFF"
                            End If
                            If light_data.state.reachable.ToUpper = "TRUE" Then
                                online_status = "ONLINE"
                            Else
                                online_status = "OFFLINE"
                            End If
                            device_mfg = light_data.manufacturername
                            device_model = light_data.modelid
                            device_class = light_data.type
                            ' temperature and battery are cleared for lights, while motion and
                            ' lightlevel stay as they were passed in.
                            temperature = ""
                            battery = ""

                            Exit For

                        End If
                    Next

                Case "MOTION_SENSOR", "TEMPERATURE", "LIGHTLEVEL"
                    ' motion sensor
                    ' temperature
                    ' battery
                    ' lightlevel

                    Dim pmhdp = JsonConvert.DeserializeObject(Of Dictionary(Of String, philips_hue_motion_data))(line)
                    Dim pmhd = pmhdp.Values.ToList

                    ' The first pass finds only the named sensor's swupdate.lastinstall value,
                    ' which the second pass uses as a grouping key.
                    For Each mot As philips_hue_motion_data In pmhd
                        If mot.name.ToUpper = device_name.ToString.ToUpper Then
                            lastinstall = mot.swupdate.lastinstall
                            Exit For
                        End If
                    Next


                    ' Every entry that shares that lastinstall is treated as part of the same
                    ' device. Matching entries overwrite deviceid, type, battery and
                    ' online_status, and each fills only the reading for its own type.
                    For Each mot As philips_hue_motion_data In pmhd

                        ' This per-entry Try skips an entry whose fields are missing, for example
                        ' a null swupdate or config. Assignments made before the failure stay in
                        ' place.
                        Try

                            If lastinstall = mot.swupdate.lastinstall Then
                                deviceid = mot.uniqueid
                                device_type = mot.type
                                device_class = mot.type
                                battery = mot.config.battery

                                If mot.config.reachable.ToUpper = "TRUE" Then
                                    online_status = "ONLINE"
                                Else
                                    online_status = "OFFLINE"
                                End If

                                Select Case mot.type

                                    Case "ZLLPresence"
                                        motion = mot.state.presence


                                    Case "ZLLLightLevel"
                                        lightlevel = mot.state.lightlevel

                                    Case "ZLLTemperature"
                                        ' The reading is in hundredths of a degree Celsius and is
                                        ' converted to Fahrenheit. For example, 2150 gives 21.5,
                                        ' then 21.5 × 1.8 + 32 = 70.7, and Int truncates that to
                                        ' 70.
                                        temperature = Int(((mot.state.temperature) / 100) * 1.8 + 32)


                                End Select

                            End If

                        Catch ex As Exception

                        End Try

                    Next

            End Select


            ' Success depends only on deviceid. A matched entry with an empty uniqueid still
            ' reports "NO MATCH".
            If deviceid = "" Then
                get_philips_hue_info = "NO MATCH"
            Else
                get_philips_hue_info = "OK"

            End If


        Catch ex As Exception
            get_philips_hue_info = "ERROR"

        End Try


    End Function
    ''' <summary>
    ''' Looks up a light by uniqueid instead of by name and fills brightness, on/off state,
    ''' reachability, manufacturer and model. It returns "OK", or "ERROR" after logging a
    ''' communication failure.
    ''' </summary>
    Public Shared Function get_philips_hue_bulb_status(ByVal subcategory As String, ByVal access_token As String, ByVal controller_ip As String, ByVal device_id As String, ByRef device_status As String, ByRef brightness_level As String, ByRef online_status As String, ByRef device_mfg As String, ByRef device_model As String)

        Dim device_name As String() = New String(99) {}

        ' The /lights URL is used whatever the subcategory. A non-light subcategory still makes
        ' the request but then skips parsing and returns "OK".
        Dim url As String = "http://" & controller_ip & "/api/" & access_token & "/lights"

        soltazo_logger.log(LOG_TYPE, "GETTING PHILIPS HUE BULB STATUS")

        Try
            Dim httpreq As HttpWebRequest = WebRequest.Create(url)

            httpreq.Method = "GET"

            httpreq.Headers("Authorization") = "Bearer " & access_token

            httpreq.Timeout = 2000

            Dim httpres As HttpWebResponse
            httpres = httpreq.GetResponse

            Dim reader As StreamReader = New StreamReader(httpres.GetResponseStream)
            Dim line As String = reader.ReadToEnd()
            httpres.Close()

            Select Case subcategory.ToString.ToUpper
                Case "LIGHT", "LIGHT_1", "LIGHT_2"
                    Dim plhdp = JsonConvert.DeserializeObject(Of Dictionary(Of String, philips_hue_light_data))(line)
                    Dim plhd = plhdp.Values.ToList

                    For Each light_data As philips_hue_light_data In plhd

                        ' DoEvents keeps the Windows Forms UI processing messages while the
                        ' entries are scanned.
                        System.Windows.Forms.Application.DoEvents()

                        ' The id comparison ignores case. The first entry whose uniqueid matches
                        ' device_id fills the outputs.
                        If light_data.uniqueid.ToUpper = device_id.ToString.ToUpper Then

                            ' bri is passed through as the bridge reports it, with no scaling.
                            brightness_level = light_data.state.bri

                            If light_data.state.on.ToUpper = "TRUE" Then
                                device_status = "ON"
                            Else
                                device_status = "OFF"
                            End If
                            If light_data.state.reachable.ToUpper = "TRUE" Then
                                online_status = "ONLINE"
                            Else
                                online_status = "OFFLINE"
                            End If
                            device_mfg = light_data.manufacturername

                            device_model = light_data.modelid

                            Exit For

                        End If
                    Next

            End Select

            ' "OK" is returned even when no entry matched, and in that case the outputs keep their
            ' incoming values.
            get_philips_hue_bulb_status = "OK"

        Catch ex As Exception
            soltazo_logger.log(LOG_TYPE, "NO COMM PHILIPS HUE DEVICE")

            get_philips_hue_bulb_status = "ERROR"

        End Try

    End Function
    ''' <summary>
    ''' The parameters are untyped Object, and value is ByRef, so the caller sees any rewrite of
    ''' value made in the loop. The method returns the last status it read, or "OK"/"ERROR" from the
    ''' first status call when no loop ran.
    ''' </summary>
    Public Shared Function bridge_sendit(controller_ip, device_id, instance_id, commandclass_id, ByRef value, reference_id, access_token, system_category, system_subcategory, relationship, value_text, status_list)

        Dim mydongorastationid As String
        Dim retries As Integer
        ' retries starts at 0 and the exit test is retries > max_retries, so the loop makes at
        ' most 20 passes that send commands.
        Dim max_retries As Integer = 20

        Dim reference_parms(99) As String
        Dim string_parms(9) As String
        Dim value_parms(2) As String

        Dim current_status As String = ""
        Dim brightness_level As String = ""
        Dim hue_online_status As String = ""
        Dim hue_device_mfg As String = ""
        Dim hue_device_model As String = ""


        System.Windows.Forms.Application.DoEvents()

        Try
            Try
                ' reference_id is split on ";" into reference_parms.
                reference_parms = reference_id.Split(";")

                'check current status and see if mactches the desired value
                mydongorastationid = ""
                ' mydongorastationid starts as this call's result, "OK" or "ERROR". The loop below
                ' sets it to the light's status and compares that against value.
                mydongorastationid = get_philips_hue_bulb_status(system_subcategory, access_token, controller_ip, device_id, current_status, brightness_level, hue_online_status, hue_device_mfg, hue_device_model)

                'only perform actions on lights that are online
                If hue_online_status = "ONLINE" Then
                    ' Only these two command class ids send anything. Any other id returns the
                    ' result of the first status call without acting.
                    Select Case commandclass_id.ToString.ToUpper
                        Case "256", "4608"
                            'DIMMABLE LIGHT & TEMP SENSOR
                            mydongorastationid = current_status

                            ' The loop runs until the status read back equals value, or until the
                            ' retry limit or a rewrite of value stops it.
                            Do While mydongorastationid <> value

                                System.Windows.Forms.Application.DoEvents()

                                retries = retries + 1
                                If retries > max_retries Then
                                    Exit Do
                                End If

                                Select Case value
                                    Case "ON"
                                        ' ON and OFF are sent, then the light's status is read back.
                                        set_philips_hue_bulb_command(value, controller_ip, instance_id, access_token)
                                        ' mydongorastationid is passed in the device_status slot,
                                        ' so the bulb's "ON"/"OFF" lands in it directly. The
                                        ' function's own "OK"/"ERROR" result is discarded.
                                        get_philips_hue_bulb_status(system_subcategory, access_token, controller_ip, device_id, mydongorastationid, brightness_level, hue_online_status, hue_device_mfg, hue_device_model)
                                        If mydongorastationid = "UNKNOWN" Then
                                            value = "UNKNOWN"

                                        End If
                                        If mydongorastationid.ToUpper = "TRUE" Then
                                            value = mydongorastationid
                                        End If

                                    Case "OFF"
                                        set_philips_hue_bulb_command(value, controller_ip, instance_id, access_token)
                                        get_philips_hue_bulb_status(system_subcategory, access_token, controller_ip, device_id, mydongorastationid, brightness_level, hue_online_status, hue_device_mfg, hue_device_model)
                                        ' When the light reads back "OFF", value is set to the
                                        ' same text, so the While test ends the loop.
                                        If mydongorastationid.ToUpper = "OFF" Then
                                            value = mydongorastationid
                                        End If

                                    Case Else
                                        ' A compound value is split on ";". For example,
                                        ' "DIMMER;128" becomes value "DIMMER 128", and "X;50"
                                        ' becomes "50". mydongorastationid is set equal to value,
                                        ' so the loop ends without a request being sent.
                                        string_parms = value.Split(";")
                                        Select Case string_parms(0).ToUpper
                                            Case "DIMMER"
                                                value = "DIMMER " & string_parms(1)
                                                mydongorastationid = value
                                            Case Else
                                                value = string_parms(1)
                                                mydongorastationid = value
                                        End Select

                                End Select

                                ' The pause between attempts happens only when another pass is
                                ' needed. The wait length is whatever common_osl.wait(1) applies.
                                If mydongorastationid <> value Then
                                    common_osl.wait(1)
                                End If

                            Loop

                    End Select

                End If

            Catch ex As Exception
                soltazo_logger.log(LOG_TYPE, "**** PHILIPS HUE SEND ERROR - REFERENCE: " & reference_id)
            End Try
        Catch ex As Exception
            soltazo_logger.log(LOG_TYPE, "**** PHILIPS HUE SEND ERROR")
        End Try

        ' Both the final status and the final value are logged, which shows whether the light
        ' reached the value or the loop gave up.
        soltazo_logger.log(LOG_TYPE, "PHILIPS HUE SEND STATUS: " & mydongorastationid & " VALUE: " & value)
        Return mydongorastationid

    End Function
    ''' <summary>
    ''' Sends one on/off or brightness change to the light at instance_id and returns the value
    ''' parsed from the bridge's reply.
    ''' </summary>
    Public Shared Function set_philips_hue_bulb_command(ByVal cmd As String, ByVal controller_ip As String, ByVal instance_id As String, access_token As String)

        Dim postdata As String

        ' An empty string and "OFF" both switch the light off. Any other text is placed unquoted
        ' into the JSON, so "128" gives {"on":true,"bri":128}.
        Select Case cmd
            Case "", "OFF"
                postdata = "{""on"":false}"
            Case "ON"
                postdata = "{""on"":true}"
            Case Else
                ' This body sends "on" true together with bri, so dimming leaves the light on.
                postdata = "{""on"":true,""bri"":" & cmd & "}"
        End Select

        Dim url As String = "http://" & controller_ip & "/api/" & access_token & "/lights/" & instance_id & "/state"

        ' Turn the string into a byte code
        Dim postByteArray() As Byte = System.Text.Encoding.ASCII.GetBytes(postdata)
        Dim objhttpWebRequest As HttpWebRequest = CType(WebRequest.Create(String.Format(url)), HttpWebRequest)


        ' Set the HttpWebRequest object's properties
        objhttpWebRequest.Method = "PUT"
        ' No Timeout is set on this request, unlike the GET calls, so the HttpWebRequest default
        ' applies.
        objhttpWebRequest.Accept = "application/json"
        Using dataStream As Stream = objhttpWebRequest.GetRequestStream()
            dataStream.Write(postByteArray, 0, postByteArray.Length)
        End Using

        Dim objHttpWebResponse As HttpWebResponse = CType(objhttpWebRequest.GetResponse(), HttpWebResponse)

        Dim postReader As StreamReader = New StreamReader(objHttpWebResponse.GetResponseStream())
        Dim responseString As String = postReader.ReadToEnd()
        objHttpWebResponse.Close()
        ' The reply text is parsed by get_philips_hue_status, and the result is converted with
        ' CStr.
        Return CStr(get_philips_hue_status(responseString))

    End Function
    ''' <summary>
    ''' Reads a bridge reply that is a JSON array of objects and returns the value field from the
    ''' last element it visits. With an empty array, value is never assigned and Nothing is
    ''' returned.
    ''' </summary>
    Public Shared Function get_philips_hue_status(ByRef response) As Object

        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer
        Dim value As String
        ' As in get_access_token, the reply must be a top-level JSON array, or the cast to
        ' Object() fails and the exception goes to the caller.
        Dim jsonObj As Object() = serializer.DeserializeObject(response)

        Dim ILine As Dictionary(Of String, Object)
        Dim ILItem As KeyValuePair(Of String, Object)

        For Each ILine In jsonObj
            For Each ILItem In ILine
                ' The members are read by late binding, so this depends on Option Strict being
                ' off. Each entry is a name/value pair: the name is the state path, the value its result.
                For Each instance_data As Object In ILine(ILItem.Key)
                    ' Each pass overwrites value, so the result reflects only the final element of
                    ' the final entry.
                    value = instance_data.value

                Next
            Next
        Next

        Return value

    End Function
End Class
