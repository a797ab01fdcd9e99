' Sends a value to a device through a controller's /zway/v1 HTTP interface and retries until a
' read-back reply matches the value, or gives up. Two helpers sit alongside it. razberry_sendit
' finds the controller's IP in frm_Data.o_controller_list and builds a Run/...Set(...) URL from
' the device, instance and command class ids. It posts that URL with get_url_content and, when the
' reply is not "okay", posts a second read-back or Set request. The caller's value is passed ByRef
' and is replaced with "False" on failure; buildup_reference_id_with_passed_values then gets it
' along with the original. wait pauses between attempts while keeping the form's message loop
' running.
Imports System.ServiceProcess
Imports System.Threading
Imports Microsoft.Win32
Imports System.Net.Mail

Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports System.Net.NetworkInformation
Imports System.Management

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Each branch allows at most max_tries (5) passes of its loop. The reply to the last request
    ''' is kept for the loop test, so the loop stops once that reply equals the target. On the sixth
    ''' pass the branch sets value to "False" and exits.
    ''' </summary>
    Sub razberry_sendit(ByVal controller_id, ByVal device_id, ByVal instance_id, ByVal commandclass_id, ByRef value, ByVal reference_id)

        Dim response As String
        Dim htmlcode As String
        Dim str_current_value As String
        Dim max_tries As Integer = 5
        Dim tries As Integer
        Dim url_id(99) As String
        Dim ip_address As String
        Dim value_passed As String

        ' This copy is taken before any branch can overwrite the ByRef value with "False", so the
        ' builder call still sees what was requested.
        value_passed = value

        ' The outer handler discards anything thrown inside the inner handler itself, so this
        ' method does not raise to its caller.
        Try

            Try

                ' This is a linear search of the controller grid, where column 0 holds the
                ' controller id and column 2 its IP. The first matching row wins; with no match,
                ' ip_address stays unset and the URLs are built with an empty host.
                For f As Integer = 0 To frm_Data.o_controller_list.Rows.Count - 1
                    Application.DoEvents()
                    If frm_Data.o_controller_list.Item(0, f).Value = controller_id Then
                        ip_address = frm_Data.o_controller_list.Item(2, f).Value
                        Exit For
                    End If
                Next

                ' The reference is the "~" list of column 4. The thermostat branch reads field 4, so it
                ' needs at least five fields, or the handler below logs the failure.
                url_id = reference_id.Split("~")


                ' One counter is enough, because only one branch runs per call.
                tries = 0

                Select Case commandclass_id

                    Case Is = 38 'switch_multilevel

                        ' htmlcode starts unset, so the body runs at least once unless value is
                        ' empty. The loop ends only when the last reply string equals value
                        ' exactly.
                        Do While htmlcode <> value
                            Application.DoEvents()
                            tries += 1
                            If tries <= max_tries Then

                                response = "http://" & ip_address & "/zway/v1/Run/devices[" & device_id & "].instances[" & instance_id & "].commandClasses[" & commandclass_id & "].Set(" & value & ")"


                                If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log(SCAN_GROUP, "write " & device_id & " " & value)

                                htmlcode = get_url_content(response, "POST", ip_address, "")


                                If htmlcode <> "okay" Then
                                    Application.DoEvents()

                                    ' This branch pauses two seconds before its read-back, while
                                    ' the other branches pause one.
                                    wait(2)

                                    'read it back, we don’t care about the values that are returned because they are returned by reference
                                    response = "http://" & ip_address & "/zway/v1/Run/devices[" & device_id & "].instances[" & instance_id & "].commandClasses[" & commandclass_id & "].data.level.value"
                                    ' The reply to the data.level.value query replaces htmlcode
                                    ' and is what the loop test compares with value.
                                    htmlcode = get_url_content(response, "POST", ip_address, "")
                                    Application.DoEvents()
                                    wait(1)
                                End If


                            Else

                                ' Written through the ByRef parameter so the caller sees the
                                ' failure; this branch logs it at every log level.
                                value = "False"

                                soltazo_logger.log(SCAN_GROUP, "razberry_sendit tried several times and failed")

                                Exit Do

                            End If

                        Loop

                        ' Gets the value, possibly replaced by "False", together with the
                        ' untouched value_passed.
                        buildup_reference_id_with_passed_values(reference_id, value, value_passed)

                    Case Is = 67 'thermostat_setpoint
                        Dim htmlcode_p As Double
                        ' This seed makes the loop body run unless the target is 999999.
                        str_current_value = "999999"

                        ' The value is expected as "x:setpoint", and the part after the colon
                        ' becomes the numeric target. For example, "1:21.5" gives 21.5. A value
                        ' without a colon or with a non-numeric setpoint throws, and the handler
                        ' below logs it.
                        htmlcode_p = CType(value.Split(":"), String())(1)

                        ' The string reply is compared with the Double target under Visual Basic's
                        ' conversion rules, so "21.5" matches 21.5. A reply that cannot convert
                        ' throws, and the handler below logs it.
                        Do While str_current_value <> htmlcode_p
                            Application.DoEvents()
                            tries += 1
                            If tries <= max_tries Then

                                response = "http://" & ip_address & "/zway/v1/Run/devices[" & device_id & "].instances[" & instance_id & "].commandClasses[" & commandclass_id & "].Set(" & value & ")"

                                If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log(SCAN_GROUP, "write " & device_id & " " & value)

                                htmlcode = get_url_content(response, "POST", ip_address, "")

                                If htmlcode <> "okay" Then
                                    Application.DoEvents()
                                    wait(1)
                                    ' The retry Set sends a fixed first argument of 1 and the
                                    ' reference's fifth field as the setpoint, not the part taken
                                    ' from value.
                                    response = "http://" & ip_address & "/zway/v1/Run/devices[" & device_id & "].instances[" & instance_id & "].commandClasses[" & commandclass_id & "].Set(1," & url_id(4) & ")"
                                    htmlcode = get_url_content(response, "POST", ip_address, "")

                                    ' Only this retry's reply updates the compared value; when the
                                    ' first Set replies "okay", str_current_value keeps its
                                    ' previous content.
                                    str_current_value = htmlcode
                                    Application.DoEvents()
                                    wait(1)
                                End If

                            Else

                                ' Same failure signal as the other branches, again logged at every
                                ' level.
                                value = "False"

                                soltazo_logger.log(SCAN_GROUP, "razberry_sendit command failed")

                                Exit Do

                            End If

                        Loop

                        buildup_reference_id_with_passed_values(reference_id, value, value_passed)

                    Case Is = 135 'sound_switch

                        Do While htmlcode <> value
                            Application.DoEvents()
                            tries += 1
                            If tries <= max_tries Then

                                response = "http://" & ip_address & "/zway/v1/Run/devices[" & device_id & "].instances[" & instance_id & "].commandClasses[" & commandclass_id & "].Set(" & value & ")"

                                If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log(SCAN_GROUP, "write " & device_id & " " & value)

                                htmlcode = get_url_content(response, "POST", ip_address, "")

                                If htmlcode <> "okay" Then
                                    Application.DoEvents()
                                    wait(1)
                                    'read it back, we don’t care about the values that are returned because they are returned by reference
                                    response = "http://" & ip_address & "/zway/v1/Run/devices[" & device_id & "].instances[" & instance_id & "].commandClasses[" & commandclass_id & "].data.tone.value"
                                    ' The reply to the data.tone.value query becomes the value the
                                    ' loop compares.
                                    htmlcode = get_url_content(response, "POST", ip_address, "")
                                    Application.DoEvents()
                                    wait(1)
                                End If

                            Else
                                ' In this branch the failure is logged only when LOG_LEVEL is
                                ' DEBUG, unlike the first two branches.
                                value = "False"
                                If LOG_LEVEL.ToUpper = "DEBUG" Then
                                    soltazo_logger.log(SCAN_GROUP, "razberry_sendit command failed")
                                End If
                                Exit Do

                            End If
                        Loop

                        buildup_reference_id_with_passed_values(reference_id, value, value_passed)

                    Case Else

                        ' Any other command class follows the sound_switch pattern, including the
                        ' data.tone.value read-back.
                        Do While htmlcode <> value
                            Application.DoEvents()
                            tries += 1
                            If tries <= max_tries Then

                                response = "http://" & ip_address & "/zway/v1/Run/devices[" & device_id & "].instances[" & instance_id & "].commandClasses[" & commandclass_id & "].Set(" & value & ")"

                                If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log(SCAN_GROUP, "write " & device_id & " " & value)

                                htmlcode = get_url_content(response, "POST", ip_address, "")

                                If htmlcode <> "okay" Then
                                    Application.DoEvents()
                                    wait(1)
                                    'read it back, we don’t care about the values that are returned because they are returned by reference
                                    response = "http://" & ip_address & "/zway/v1/Run/devices[" & device_id & "].instances[" & instance_id & "].commandClasses[" & commandclass_id & "].data.tone.value"
                                    htmlcode = get_url_content(response, "POST", ip_address, "")
                                    Application.DoEvents()
                                    wait(1)
                                End If

                            Else
                                value = "False"
                                If LOG_LEVEL.ToUpper = "DEBUG" Then
                                    soltazo_logger.log(SCAN_GROUP, "razberry_sendit command failed")
                                End If
                                Exit Do

                            End If
                        Loop

                        buildup_reference_id_with_passed_values(reference_id, value, value_passed)

                End Select


            Catch ex As Exception

                ' Lands here on any exception from the lookup, the split, the setpoint parsing,
                ' the comparison or a request. The reference is logged and value set to "False";
                ' buildup_reference_id_with_passed_values is skipped on this path.
                soltazo_logger.log(SCAN_GROUP, "frm_main.vb:razberry_sendit: Condition 1: " & reference_id)

                value = "False"

            End Try

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Sleeps about seconds × 1000 ms in 25 ms steps, pumping messages after each so other queued
    ''' events can run meanwhile. For example, wait(2) runs 2 × 10 × 4 = 80 sleeps of 25 ms, which
    ''' is 2000 ms plus DoEvents time. Zero or a negative count returns at once, and any exception
    ''' is swallowed.
    ''' </summary>
    Public Sub wait(ByVal seconds)

        Try

            For b = 1 To seconds
                Application.DoEvents()
                For a As Integer = 1 To 10
                    Thread.Sleep(25)
                    Application.DoEvents()
                    Thread.Sleep(25)
                    Application.DoEvents()
                    Thread.Sleep(25)
                    Application.DoEvents()
                    Thread.Sleep(25)
                    Application.DoEvents()
                Next
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Binds through the winmgmts moniker to WMI's root\CIMV2 namespace on the local machine, where
    ''' "." names the local host. It returns the late-bound service object; a failing GetObject is
    ''' not caught here.
    ''' </summary>
    Function GetWMIService() As Object

        Dim strMachine As String
        Dim objWMIService As Object

        strMachine = "."

        objWMIService = GetObject("winmgmts:\\" & strMachine & "\root\CIMV2")

        Return objWMIService

    End Function

End Class
