' Sends one Z-Wave command to a device through a controller's HTTP API on port 8083 and confirms
' that the device took the new value. razberry_sendit finds the controller's IP in
' frm_Data.o_controller_list and builds a Set URL from the device, instance and command-class ids.
' It then reads the device back with a second request, retrying until the read-back matches or
' five attempts are spent. The outcome, either the requested value or "ERR", is stored through
' copy_into_reference_value, and value is ByRef so the caller also sees "ERR" on failure.
Imports System.ServiceProcess									'<--- Needed to get service account
Imports System.Data.SqlClient
Imports System.Data.SqlClient.SqlConnection
Imports System.Data.SqlClient.SqlException
Imports System.IO.Ports
Imports System.Net									'<--- Needed for weather underground.
Imports System.ComponentModel
Imports System.Threading
Imports Microsoft.Win32
Imports System.Net.NetworkInformation				'<--- Needed for Network Information.
Imports System.Web
Imports System.Text.RegularExpressions              'Added 11/23/2020
Imports EASendMail
Imports System.Management
Imports Twilio
Imports Twilio.Rest.Api
Imports Twilio.Rest.Api.V2010.Account

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The two nested Try blocks split failures. Errors from the lookup, splitting or HTTP calls
    ''' reach the inner handler, while errors raised inside that handler reach try_catch_error.
    ''' </summary>
    Public Sub razberry_sendit(ByVal controller_id, ByVal device_id, ByVal instance_id, ByVal commandclass_id, ByRef value, ByVal reference_id)
        Dim response As String
        Dim tries As Integer
        Dim tries_max As Integer
        Dim device_status As String
        Dim response_data As String
        Dim controller_ip As String                   'This is the controller IP
        ' Captures the requested value before any failure branch overwrites value with "ERR", so
        ' copy_into_reference_value always receives both the outcome and the target.
        Dim expected_value As String = value          'This is the value it should be
        Dim reference_value(99) As String
        Dim response_string(99) As String
        Dim u As Integer                                'Universal Counter


        ' The inner handler logs, sets value to "ERR" and writes that back with
        ' copy_into_reference_value. The outer handler reports through try_catch_error and the
        ' error counters.
        Try
            Try
                'Read in the current switch status, do they match?

                For u = 0 To ((frm_Data.o_controller_list.Rows.Count) - 1)
                    Application.DoEvents()
                    ' Column 0 of the controller grid holds the controller id and column 2 its IP
                    ' address. The first matching row wins.
                    If (frm_Data.o_controller_list(0, u).Value = controller_id) Then
                        controller_ip = frm_Data.o_controller_list(2, u).Value
                        Exit For
                    End If
                Next

                ' Splits reference_id on dots, replacing the 100-element array. Only the
                ' thermostat branch reads a field from it, the fifth one at index 4.
                response_string = reference_id.Split(".")
                ' tries rises once per loop pass, so up to five Set requests are sent. On the
                ' sixth pass the device is declared failed.
                tries_max = 5
                tries = 0
                Select Case commandclass_id
                    Case 38
                        ' The loop ends only when the read-back text equals the requested value
                        ' exactly. A different number format or extra text in the response counts
                        ' as a mismatch and triggers another Set.
                        Do While (device_status <> value)
                            Application.DoEvents()
                            tries = tries + 1
                            If (tries <= tries_max) Then
                                ' The value is placed unescaped inside Set(...), so it must
                                ' already be in the form the controller's API expects.
                                response = "http://" & controller_ip & ":8083/" & "ZWaveAPI/Run/devices[" & device_id & "].instances[" & instance_id & "].commandClasses[" & commandclass_id & "].Set(" & value & ")"
                                If (LOG_LEVEL.ToUpper = "DEBUG") Then
                                    log("", "Sending Controller ID: " & device_id & " Value: " & value)
                                End If
                                'This is done in two parts. The first sets it, the second checks it.
                                device_status = get_url_content(response, "GET", controller_ip, "")
                                'There must be a delay for it to work. 
                                'It must also do this twice!
                                If (device_status <> "null") Then
                                    Application.DoEvents()
                                    ' This branch waits two seconds before reading .data, while
                                    ' the other branches wait one. The pause lets the device apply
                                    ' the change before it is queried.
                                    wait(2)
                                    response = "http://" & controller_ip & ":8083/" & "ZWaveAPI/Run/devices[" & device_id & "].instances[" & instance_id & "].commandClasses[" & commandclass_id & "].data"
                                    device_status = get_url_content(response, "GET", controller_ip, "")
                                    Application.DoEvents()
                                    wait(1)
                                End If
                            Else                                'Take into consideration that it gets over ridden.
                                ' Reached only after five unconfirmed attempts. Overwriting value
                                ' here also ends the loop and leaves "ERR" visible to the caller
                                ' through ByRef.
                                value = "ERR"
                                log("", "RETURNING AN ERROR FOR ABOVE ITEM!")
                                Exit Do
                            End If
                        Loop
                        Call copy_into_reference_value(reference_id, value, expected_value)
                    Case 67     'Thermostat Mode (heating_control)
                        response_data = "null"
                        Dim mode_value As Integer
                        ' The mode is the second comma-separated field of value. For example,
                        ' "0,1" gives mode_value 1, and the loop then waits for the Get request to
                        ' return "1". A value without a comma raises an index error that lands in
                        ' the inner handler.
                        mode_value = CType(value.Split(","), String())(1)
                        Do While (response_data <> CStr(mode_value))
                            Application.DoEvents()
                            tries = tries + 1
                            If (tries <= tries_max) Then
                                ' Here the whole value, including the comma, is sent inside
                                ' Set(...). Only the comparison uses the extracted mode number.
                                response = "http://" & controller_ip & ":8083/" & "ZWaveAPI/Run/devices[" & device_id & "].instances[" & instance_id & "].commandClasses[" & commandclass_id & "].Set(" & value & ")"
                                If (LOG_LEVEL.ToUpper = "DEBUG") Then
                                    log("", "Sending Controller ID: " & device_id & " Value: " & value)
                                End If
                                'We have to force it onto the device
                                '   http://192.168.16.29:8083/ZWaveAPI/Run/devices[5].instances[6].commandClasses[67].Set(1)

                                device_status = get_url_content(response, "GET", controller_ip, "")
                                'There must be a delay for it to work. 
                                'It must also do this twice!
                                If (device_status <> "null") Then
                                    Application.DoEvents()
                                    wait(1)
                                    ' Confirmation uses Get with the fifth dot-separated field of
                                    ' reference_id instead of reading .data. If reference_id has
                                    ' fewer than five parts, this throws and the item becomes
                                    ' "ERR".
                                    response = "http://" & controller_ip & ":8083/" & "ZWaveAPI/Run/devices[" & device_id & "].instances[" & instance_id & "].commandClasses[" & commandclass_id & "].Get(" & response_string(4) & ")"
                                    device_status = get_url_content(response, "GET", controller_ip, "")
                                    ' Only this copy is compared in the loop test, so a "null" Set
                                    ' response leaves response_data at its previous value and the
                                    ' loop keeps going.
                                    response_data = device_status
                                    Application.DoEvents()
                                    wait(1)
                                End If
                            Else                                'Take into consideration that it gets over ridden.
                                value = "ERR"
                                log("", "RETURNING AN ERROR FOR ABOVE ITEM!")
                                Exit Do
                            End If
                        Loop
                        Call copy_into_reference_value(reference_id, value, expected_value)
                    ' Uses the same Set-then-read-.data cycle as the class 38 branch but with
                    ' one-second waits. Its failure message is logged only at DEBUG level.
                    Case 135  'A switch is a special item
                        Do While (device_status <> value)
                            Application.DoEvents()
                            tries = tries + 1
                            If (tries <= tries_max) Then
                                response = "http://" & controller_ip & ":8083/" & "ZWaveAPI/Run/devices[" & device_id & "].instances[" & instance_id & "].commandClasses[" & commandclass_id & "].Set(" & value & ")"
                                If (LOG_LEVEL.ToUpper = "DEBUG") Then
                                    log("", "Sending Controller ID: " & device_id & " Value: " & value)
                                End If
                                device_status = get_url_content(response, "GET", controller_ip, "")
                                'There must be a delay for it to work. 
                                'It must also do this twice!
                                If (device_status <> "null") Then
                                    Application.DoEvents()
                                    wait(1)
                                    response = "http://" & controller_ip & ":8083/" & "ZWaveAPI/Run/devices[" & device_id & "].instances[" & instance_id & "].commandClasses[" & commandclass_id & "].data"
                                    device_status = get_url_content(response, "GET", controller_ip, "")
                                    Application.DoEvents()
                                    wait(1)
                                End If
                            Else                                'Take into consideration that it gets over ridden.
                                value = "ERR"
                                If (LOG_LEVEL.ToUpper = "DEBUG") Then
                                    log("", "RETURNING AN ERROR FOR ABOVE ITEM!")
                                End If
                                Exit Do
                            End If
                        Loop
                        Call copy_into_reference_value(reference_id, value, expected_value)
                    ' Any other command class follows the same Set, wait, read .data and compare
                    ' cycle with one-second pauses.
                    Case Else
                        Do While (device_status <> value)
                            Application.DoEvents()
                            tries = tries + 1
                            If (tries <= tries_max) Then
                                response = "http://" & controller_ip & ":8083/" & "ZWaveAPI/Run/devices[" & device_id & "].instances[" & instance_id & "].commandClasses[" & commandclass_id & "].Set(" & value & ")"
                                If (LOG_LEVEL.ToUpper = "DEBUG") Then
                                    log("", "Sending Controller ID: " & device_id & " Value: " & value)
                                End If
                                device_status = get_url_content(response, "GET", controller_ip, "")
                                If (device_status <> "null") Then
                                    Application.DoEvents()
                                    wait(1)
                                    response = "http://" & controller_ip & ":8083/" & "ZWaveAPI/Run/devices[" & device_id & "].instances[" & instance_id & "].commandClasses[" & commandclass_id & "].data"
                                    device_status = get_url_content(response, "GET", controller_ip, "")
                                    Application.DoEvents()
                                    wait(1)
                                End If
                            Else
                                value = "ERR"
                                If (LOG_LEVEL.ToUpper = "DEBUG") Then
                                    log("", "RETURNING AN ERROR FOR ABOVE ITEM!")
                                End If
                                Exit Do
                            End If
                        Loop
                        Call copy_into_reference_value(reference_id, value, expected_value)
                End Select

            Catch ex As Exception
                ' Every exception in the inner block is logged with this message, whatever the
                ' command class. The item is then stored as "ERR" with its expected value, so the
                ' reference is updated even on failure.
                log("", "Problem retrieving lock status  - " & reference_id & "")
                value = "ERR"
                Call copy_into_reference_value(reference_id, value, expected_value)
            End Try
        Catch ex As Exception
            ' The report carries the account, the admin email address, the cloud-status flag and
            ' the shared error counters, along with Err.Number, Err.Description and the exception
            ' text, to try_catch_error.
            try_catch_error(ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, CRITICAL_ERROR_COUNT, ERROR_COUNT, ERROR_TIME, "", Err.Number, Err.Description, "razberry_sendit", ex.ToString)
        End Try

    End Sub
End Class
