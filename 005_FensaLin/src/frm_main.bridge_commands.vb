' Pushes a value to a device through a bridge controller and keeps retrying until the controller's
' answer matches that value or five attempts are used up. The method first scans the node grid for
' the row whose reference column matches the reference id, and takes that row's port, controller
' name, directory and node address. It then branches on controller type. The "Sub" branch reads
' sensor state and, on an "ERROR" answer, posts a gate command. The "OSMIOT" branch builds
' device/instance/command-class URLs, sends the value, and reads state back after any non-OK
' answer. A failed OSMIOT retry loop returns "error" through the ByRef value, and most loops end
' by handing the new and prior values to get_reference.
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports Messaging.Forms2.AlertGridHolder.NodeGrid
Partial Public Class frm_main
    Inherits Form

    ''' <summary>
    ''' The parameters have no declared types, so they are Object and every comparison and string
    ''' join below is late-bound. The value parameter is ByRef: when an OSMIOT loop runs out of
    ''' attempts, the caller sees "error" in it.
    ''' </summary>
    Sub bridge_sendit(ByVal controller_id, ByVal controller_type, ByVal controller_ip, ByVal device_id, ByVal instance_id, ByVal command_class, ByRef value, ByVal reference_id, ByVal access_token)
        Dim new_uri As String
        Dim compare_value As String
        Dim comp_ver As Integer
        Dim controller_name As String
        Dim current_value As String
        ' This caps attempts per loop. The counter i goes up once per pass, passes 1 to 5 send,
        ' and pass 6 takes the give-up branch.
        Dim counter As Integer = 5
        ' node_instance is replaced at the split of reference_id below, so its 100-slot start size
        ' does not limit the parts that can be read from it.
        Dim node_cc() As String = New String(99) {}
        Dim node_instance() As String = New String(99) {}
        Dim currstate As String
        Dim x As Integer
        Dim address_name As String = ""
        Dim address_name_2 As String = ""
        Dim directory_list As String
        Dim port_number As String
        Dim node_address As String
        Dim i As Integer
        If LOG_LEVEL.ToUpper = "DEBUG" Then
            log("", "SENDIT-START")
        End If
        ' device_url is the same host string as controller_ip. Classes 67, 135 and the default
        ' class build their URLs from it.
        Dim device_url As String = controller_ip
        ' This keeps the caller's original value, because value may be overwritten with "error"
        ' later; get_reference receives both.
        current_value = value
        ' Every matching row overwrites the four fields, so the last matching row wins. Rows with
        ' an empty first column are skipped. If no row matches, the fields stay Nothing. DoEvents
        ' keeps the form responsive while a long grid is walked.
        For x = 0 To o_node_list.Rows.Count - 1
            Application.DoEvents()
            If o_node_list.Item(0, x).Value <> "" Then
                If o_node_list.Item(4, x).Value = reference_id Then
                    port_number = o_node_list.Item(27, x).Value
                    controller_name = o_node_list.Item(13, x).Value
                    directory_list = o_node_list.Item(47, x).Value
                    node_address = o_node_list.Item(48, x).Value
                End If
            End If
        Next
        Try
            Try
                ' For a reference id with five dot-separated parts, this gives indexes 0 to 4.
                ' Class 67 reads index 4, so a shorter id raises an exception there, which the
                ' inner Catch logs.
                node_instance = reference_id.split(".")
                compare_value = ""
                ' Controller types other than "Sub" and "OSMIOT" reach the empty Case Else and
                ' send nothing.
                Select Case controller_type
                    Case "Sub"
                        ' The sensor read goes to port 8081 on the controller host, with the
                        ' access token as a path segment of the macro URL.
                        compare_value = GetHueSensorState(controller_name, access_token, "http://" & controller_ip & ":8081/macros/sub/" & access_token & "", device_id, command_class, address_name, address_name_2)
                        ' The retry path runs when the sensor call returns "ERROR" (the hub's
                        ' sub answers no readable sensor state).
                        If compare_value = "ERROR" Then
                            ' Only the HISTORYGRAPHDATA command class acts on the error answer;
                            ' any other class leaves the call without sending anything.
                            Select Case command_class.ToString.ToUpper
                                Case "HISTORYGRAPHDATA"
                                    ' i has not been reset on this path, so it starts at its
                                    ' default of 0. An "OK" reply ends the loop by copying value
                                    ' into compare_value. A value other than "open" or "close"
                                    ' leaves compare_value unchanged, so the loop just waits and
                                    ' retries until the cap.
                                    Do While compare_value <> value
                                        Application.DoEvents()
                                        i = i + 1
                                        ' On this path, reaching the cap exits without setting
                                        ' value to "error"; that is unlike the OSMIOT loops.
                                        If i <= counter Then
                                            Select Case value
                                                Case "open"
                                                    compare_value = PostDataAndParse("http://" & controller_ip & ":8081/macros/sub/" & access_token & "/closegate?id=", "")
                                                    If compare_value.ToUpper = "OK" Then
                                                        compare_value = value
                                                    End If
                                                Case "close"
                                                    compare_value = PostDataAndParse("http://" & controller_ip & ":8081/macros/sub/" & access_token & "/closegate?id=", "")
                                                    If compare_value.ToUpper = "OK" Then
                                                        compare_value = value
                                                    End If
                                            End Select
                                            If LOG_LEVEL.ToUpper = "DEBUG" Then
                                                log("", "SetValue" & device_id & "..." & value)
                                            End If
                                            ' The one-second pause happens only when another
                                            ' attempt will follow.
                                            If compare_value <> value Then
                                                wait(1)
                                            End If
                                        Else
                                            Exit Do
                                        End If
                                    Loop
                                    ' get_reference runs whether or not the loop reached the
                                    ' requested value.
                                    get_reference(reference_id, value, current_value)
                            End Select
                        Else
                            If LOG_LEVEL.ToUpper = "DEBUG" Then
                                log("", "Get Value" & device_id & "..." & command_class)
                            End If
                        End If
                    Case "OSMIOT"
                        ' The counter is reset so each OSMIOT loop gets the full five attempts.
                        i = 0
                        ' command_class is compared with integer literals, so a string such as
                        ' "37" also matches through late-bound conversion.
                        Select Case command_class
                            Case 37
                                Do While compare_value <> value
                                    Application.DoEvents()
                                    i = i + 1
                                    If i <= counter Then
                                        new_uri = "http://" & controller_ip & "/devices/" & device_id & "/instances/" & instance_id & "/commandClasses/" & command_class & "/command/" & value & "/?format=json"
                                        compare_value = get_url_content(new_uri, "OSMIOT", controller_ip, "")
                                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                                            log("", "SetValue" & device_id & "..." & value)
                                        End If
                                        ' An "OK" answer skips the read-back; the loop condition
                                        ' alone then decides whether the command is sent again.
                                        If compare_value = "OK" Then
                                        Else
                                            Application.DoEvents()
                                            wait(2)
                                            ' The read-back URL drops the value segment, and the
                                            ' answer returned becomes the new compare_value
                                            ' checked by the loop.
                                            new_uri = "http://" & controller_ip & "/devices/" & device_id & "/instances/" & instance_id & "/commandClasses/" & command_class & "/command/?format=json"
                                            compare_value = get_url_content(new_uri, "OSMIOT", controller_ip, "")
                                            ' These mappings turn the controller's "ERROR" and
                                            ' "OVER" answers into the lowercase words callers pass
                                            ' as values, so a matching state can end the loop.
                                            If compare_value = "ERROR" Then
                                                compare_value = "error"
                                            End If
                                            If compare_value = "OVER" Then
                                                compare_value = "closed"
                                            End If
                                            Application.DoEvents()
                                            wait(1)
                                        End If
                                    Else
                                        ' This marks failure for the caller. This branch does not
                                        ' call get_reference afterwards, unlike the other command
                                        ' classes.
                                        value = "error"
                                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                                            log("", "COUNTER LIMIT REACHED")
                                        End If
                                        Exit Do
                                    End If
                                Loop
                            Case 38
                                Do While compare_value <> value
                                    Application.DoEvents()
                                    i = i + 1
                                    If i <= counter Then
                                        ' This is the same send-then-read-back cycle as class 37,
                                        ' but the read-back answer is compared as returned, with
                                        ' no word mapping.
                                        new_uri = "http://" & controller_ip & "/devices/" & device_id & "/instances/" & instance_id & "/commandClasses/" & command_class & "/command/" & value & "/?format=json"
                                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                                            log("", "SetValue" & device_id & "..." & value)
                                        End If
                                        compare_value = get_url_content(new_uri, "OSMIOT", controller_ip, "")
                                        If compare_value = "OK" Then
                                        Else
                                            Application.DoEvents()
                                            wait(2)
                                            new_uri = "http://" & controller_ip & "/devices/" & device_id & "/instances/" & instance_id & "/commandClasses/" & command_class & "/command/?format=json"
                                            compare_value = get_url_content(new_uri, "OSMIOT", controller_ip, "")
                                            Application.DoEvents()
                                            wait(1)
                                        End If
                                    Else
                                        value = "error"
                                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                                            log("", "COUNTER LIMIT REACHED")
                                        End If
                                        Exit Do
                                    End If
                                Loop
                                ' If the cap was hit, get_reference receives "error" as the new
                                ' value and the original request as the prior one.
                                get_reference(reference_id, value, current_value)
                            Case 67
                                ' currstate starts at "closed", and only the read-back path
                                ' changes it.
                                currstate = "closed"
                                comp_ver = CType(value.split(""), String())(1)
                                ' This loop compares the read-back state with the number in
                                ' comp_ver instead of with compare_value, so an "OK" send alone
                                ' never ends it.
                                Do While currstate <> comp_ver
                                    Application.DoEvents()
                                    i = i + 1
                                    If i <= counter Then
                                        new_uri = "http://" & device_url & "/devices/" & device_id & "/instances/" & instance_id & "/commandClasses/" & command_class & "/command/" & value & "/?format=json"
                                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                                            log("", "SetValue" & device_id & "..." & value)
                                        End If
                                        compare_value = get_url_content(new_uri, "OSMIOT", device_url, "")
                                        If compare_value = "OK" Then
                                        Else
                                            Application.DoEvents()
                                            wait(1)
                                            ' The query string carries the fifth dot-separated
                                            ' part of the reference id, placed right after
                                            ' format=json.
                                            new_uri = "http://" & device_url & "/devices/" & device_id & "/instances/" & instance_id & "/commandClasses/" & command_class & "/command/?query=1&format=json" & node_instance(4) & ""
                                            compare_value = get_url_content(new_uri, "OSMIOT", device_url, "")
                                            currstate = compare_value
                                            Application.DoEvents()
                                            wait(1)
                                        End If
                                    Else
                                        value = "error"
                                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                                            log("", "COUNTER LIMIT REACHED")
                                        End If
                                        Exit Do
                                    End If
                                Loop
                                get_reference(reference_id, value, current_value)
                            Case 135
                                ' Class 135 uses the same retry cap and error marking as the other
                                ' classes.
                                Do While compare_value <> value
                                    Application.DoEvents()
                                    i = i + 1
                                    If i <= counter Then
                                        new_uri = "" & device_url & "/devices/" & device_id & "/instances/" & instance_id & "/commandClasses/" & command_class & "/command/" & value & "/?format=json"
                                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                                            log("", "SetValue" & device_id & "..." & value)
                                        End If
                                        compare_value = get_url_content(new_uri, "OSMIOT", device_url, "")
                                        If compare_value = "OK" Then
                                        Else
                                            Application.DoEvents()
                                            wait(1)
                                            ' The read-back for this class requests the
                                            ' command-class resource itself, without a /command/
                                            ' segment, and compares that answer with value.
                                            new_uri = "http://" & device_url & "/devices/" & device_id & "/instances/" & instance_id & "/commandClasses/" & command_class & ""
                                            compare_value = get_url_content(new_uri, "OSMIOT", device_url, "")
                                            Application.DoEvents()
                                            wait(1)
                                        End If
                                    Else
                                        value = "error"
                                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                                            log("", "COUNTER LIMIT REACHED")
                                        End If
                                        Exit Do
                                    End If
                                Loop
                                get_reference(reference_id, value, current_value)
                            Case Else
                                ' Any other command class uses the same send-then-read pattern as
                                ' class 135, with one-second waits.
                                Do While compare_value <> value
                                    Application.DoEvents()
                                    i = i + 1
                                    If i <= counter Then
                                        new_uri = "http://" & device_url & "/devices/" & device_id & "/instances/" & instance_id & "/commandClasses/" & command_class & "/command/" & value & "/?format=json"
                                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                                            log("", "SetValue" & device_id & "..." & value)
                                        End If
                                        compare_value = get_url_content(new_uri, "OSMIOT", device_url, "")
                                        If compare_value = "OK" Then
                                        Else
                                            Application.DoEvents()
                                            wait(1)
                                            new_uri = "http://" & device_url & "/devices/" & device_id & "/instances/" & instance_id & "/commandClasses/" & command_class & ""
                                            compare_value = get_url_content(new_uri, "OSMIOT", device_url, "")
                                            Application.DoEvents()
                                            wait(1)
                                        End If
                                    Else
                                        value = "error"
                                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                                            log("", "COUNTER LIMIT REACHED")
                                        End If
                                        Exit Do
                                    End If
                                Loop
                                get_reference(reference_id, value, current_value)
                        End Select
                    Case Else
                End Select
            Catch ex As Exception
                ' This inner handler catches every exception from the branches and logs only the
                ' reference id. The outer handler below is reached only if this logging itself
                ' throws.
                log("", "ERROR SETTING VALUE:" & reference_id & "")
            End Try
        Catch ex As Exception
            ' The report includes the account id, admin address field, cloud status checkbox and
            ' the shared error counters, along with the exception text.
            try_catch_error(ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, CRITICAL_ERROR_COUNT, ERROR_COUNT, ERROR_TIME, "", Err.Number, Err.Description, "", ex.ToString)
        End Try
        ' The closing debug entry comes after both Try blocks, so it is written even when an
        ' exception was caught.
        If LOG_LEVEL.ToUpper = "DEBUG" Then
            log("", "SENDIT-START")
        End If

    End Sub

End Class
