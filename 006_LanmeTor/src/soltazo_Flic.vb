' Reports Flic hub and button status by reading a one-line JSON file named after the device serial
' under UPDATE_PATH, then deleting that file so each report is used once. get_hub_status combines
' a waiting file with the shared hub_last_scan table, which remembers when each serial last
' reported, to decide ONLINE, OFFLINE or UNKNOWN. get_button_status maps the button's command and
' battery. Both pass results back through ByRef arguments and return "SUCCESS" or a fallback
' string.
Imports System.IO
Imports Newtonsoft.Json

Public Class soltazo_Flic

    ''' <summary>
    ''' Row r holds a serial in column 0 and its last-seen time, as a string, in column 1. Rows fill
    ''' upward from index 0 and are never cleared, so up to 101 hubs fit.
    ''' </summary>
    Public Shared hub_last_scan(100, 2) As String

    Public Shared Function get_hub_status(serial_number As String, ByRef status As String)

        Try
            Dim filename As String = UPDATE_PATH & "\flic_hub_" & serial_number & ".txt"

            Dim elapsed_minutes As Integer
            Dim last_scan As DateTime
            Dim i As Integer
            Dim current_scan As String = ""
            Dim empty_index As Integer = -1
            Dim current_index As Integer = -1
            Dim max_minutes As Integer

            ' The loop stops at the first empty row, which is also kept as the slot for a new
            ' serial. If all 101 rows are used, empty_index stays -1 and the later write throws.
            For i = 0 To hub_last_scan.GetUpperBound(0)
                If hub_last_scan(i, 0) = serial_number Then
                    current_scan = hub_last_scan(i, 1)
                    current_index = i
                End If
                If hub_last_scan(i, 0) = "" Then
                    empty_index = i
                    Exit For
                End If
            Next

            If current_scan <> "" Then
                last_scan = FormatDateTime(CDate(current_scan))
                elapsed_minutes = DateDiff(DateInterval.Minute, last_scan, Now)
            Else
                elapsed_minutes = 999
            End If

            ' A waiting file means the hub reported. Status is ONLINE if the JSON serial matches
            ' and OFFLINE otherwise, and the last-seen time is set to now.
            If File.Exists(filename) Then
                Dim button_status As flic_hub_info
                button_status = JsonConvert.DeserializeObject(Of flic_hub_info)(read_file_first_line(filename))
                Dim serial As String = button_status.serial_number
                If serial = serial_number Then
                    status = "ONLINE"
                Else
                    status = "OFFLINE"
                End If
                get_hub_status = "SUCCESS"
                If current_index = -1 Then
                    hub_last_scan(empty_index, 0) = serial_number
                    hub_last_scan(empty_index, 1) = Now()
                Else
                    hub_last_scan(current_index, 1) = Now()
                End If
                Try
                    Kill(filename)
                Catch ex As Exception
                End Try
                Exit Function
            End If
            max_minutes = 10

            ' With no file the timestamp is not refreshed, so elapsed time runs from the last
            ' report. For example, a call 4 minutes after a report sets neither status nor the
            ' result, so the function returns Nothing. A call 11 minutes after gives OFFLINE,
            ' since 11 > 10. An unseen serial gives UNKNOWN and is added with the current time.
            If current_scan <> "" Then
                If elapsed_minutes > max_minutes Then
                    status = "OFFLINE"
                    get_hub_status = "SUCCESS"
                End If
            Else
                status = "UNKNOWN"
                get_hub_status = "SUCCESS"
            End If
            If current_index = -1 Then
                hub_last_scan(empty_index, 0) = serial_number
                hub_last_scan(empty_index, 1) = Now()
            End If
        Catch ex As Exception
            ' Any exception, such as a full table or unparsable JSON, returns "OFFLINE" as the
            ' result and leaves status unchanged. The file is then not deleted.
            get_hub_status = "OFFLINE"
        End Try

    End Function

    Public Shared Function get_button_status(serial_number As String, ByRef command As String, ByRef battery As String)
        Try
            Dim filename As String = UPDATE_PATH & "\flic_hub_" & serial_number & ".txt"
            If File.Exists(filename) Then
                Dim button_status As flic_button_info
                button_status = Newtonsoft.Json.JsonConvert.DeserializeObject(Of flic_button_info)(read_file_first_line(filename))
                Dim m_command As String = button_status.command.ToUpper
                ' Matching uses the upper-cased command, but DOWN, UP and HOLD return the command
                ' as written in the JSON. CLICK returns command UNKNOWN but still reports the
                ' battery. Any other value returns UNKNOWN for both and an empty result.
                Select Case m_command
                    Case "CLICK"
                        command = "UNKNOWN"
                        battery = button_status.battery
                        get_button_status = "SUCCESS"
                    Case "DOWN"
                        command = button_status.command
                        battery = button_status.battery
                        get_button_status = "SUCCESS"
                    Case "UP"
                        command = button_status.command
                        battery = button_status.battery
                        get_button_status = "SUCCESS"
                    Case "HOLD"
                        command = button_status.command
                        battery = button_status.battery
                        get_button_status = "SUCCESS"
                    Case Else
                        command = "UNKNOWN"
                        battery = "UNKNOWN"
                        get_button_status = ""
                End Select
                ' The file is deleted whether or not the command was recognised, so each button
                ' event is handled once. A null command throws in ToUpper instead, and the file
                ' stays.
                Try
                    Kill(filename)
                Catch ex As Exception

                End Try
                Exit Function
            End If

            command = "UNKNOWN"
            battery = "UNKNOWN"
            get_button_status = ""

        Catch ex As Exception
            command = "UNKNOWN"
            battery = "UNKNOWN"
            get_button_status = ""

        End Try
    End Function

End Class

''' <summary>
''' get_hub_status reads only serial_number from this.
''' </summary>
Public Class flic_hub_info
    Public Property device_type As String
    Public Property account_id As String
    Public Property serial_number As String
End Class

Public Class flic_button_info
    Public Property device_type As String
    Public Property account_id As String
    Public Property serial_number As String
    Public Property battery As Integer
    Public Property command As String
End Class
