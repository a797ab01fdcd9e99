' Refreshes the status columns of each row in the node grid on frm_nodes. update_scan_status walks
' the non-empty rows and rescans a row once the seconds since its column 15 timestamp exceed its
' column 54 interval. For a due HIGH row whose column 51 is "schedular", it reads a TP-Link plug's
' state, stamps the scan time and maps the state through the "~"-separated list from
' get_operand_and_commands, saving XML only when column 7 changes. delete_completed_keyboarding
' probes WEBSITE rows over HTTP and marks them online or offline. Both call Application.DoEvents
' on every row so the form keeps responding during long passes.
Imports System.IO
Imports System.Net

Partial Public Class frm_main
    Inherits Form

#Region "HELPER Functions"
    
    ''' <summary>
    ''' Shares the mapping arrays and the last switch status across all rows, so values set for one
    ''' row are still present when the next row is handled.
    ''' </summary>
    Private Sub update_scan_status()

        Dim updateDir As New DirectoryInfo(UPDATE_PATH)
        Dim updateFiles() As FileInfo = updateDir.GetFiles()
        Dim MSFT_File_Name() As String
        Dim MSFT_File_Action() As String
        Dim iDEV_NAME() As String
        Dim mIp As String
        Dim new_version As String
        Dim KB_ARTICLES() As String
        Dim os_string As String
        Dim current_switch_status As String
        Dim arr() As String

        iDEV_NAME = New String(99) {}
        MSFT_File_Name = New String(99) {}
        KB_ARTICLES = New String(9) {}
        MSFT_File_Action = New String(99) {}
        arr = New String(9) {}

        If LOG_LEVEL.ToUpper = "SCAN" Then
            log(SCAN_GROUP, "SOLTAZO.update_scan_status.start:......")
        End If

        Dim smart_10, smart_26, smart_51, smart_32 As Integer

        Dim os_version As String

        Try

            ' An exception outside the inner Try jumps to the outer Catch and skips every
            ' remaining row in this pass.
            For row_num As Integer = 0 To frm_nodes.o_node_list.Rows.Count - 1
                Application.DoEvents()

                If Not frm_nodes.o_node_list(0, row_num).Value = "" Then


                    If Not frm_nodes.o_node_list(0, row_num).Value = "" Then

                        Dim lastscantime As Integer

                        Try


                            lastscantime = False

                            ' For example, if column 15 was stamped 400 seconds ago and column 54
                            ' holds 300, then 400 > 300 and the row is due; at 200 seconds it is
                            ' left alone.
                            Dim datecnv As Date = CDate(FormatDateTime(frm_nodes.o_node_list(15, row_num).Value, DateFormat.GeneralDate))
                            Dim seconds_since_scan As Integer = DateDiff(DateInterval.Second, datecnv, Now)

                            If seconds_since_scan > Int(frm_nodes.o_node_list(54, row_num).Value) Then
                                lastscantime = True
                            End If
                        Catch ex As Exception
                            ' A date or interval that cannot be parsed makes the row due rather
                            ' than skipping it, so malformed rows are rescanned on every pass.
                            lastscantime = True
                        End Try

                        If lastscantime = True Then

                            If frm_nodes.o_node_list(27, row_num).Value = "HIGH" Then
                                If frm_nodes.o_node_list(51, row_num).Value = "schedular" Then
                                    If Not frm_nodes.o_node_list(50, row_num).Value.ToString.ToUpper = "schedular" Then

                                        Application.DoEvents()

                                        Dim KB_ID As String = frm_nodes.o_node_list(47, row_num).Value.ToString.ToUpper


                                        Dim device_group As String = frm_nodes.o_node_list(47, row_num).Value.ToString.ToUpper

                                        ' Only the TP_LINK_SMARTPLUG case sets
                                        ' current_switch_status; for any other group the value
                                        ' left by an earlier row is used in the matching below.
                                        Select Case device_group
                                            Case "TP_LINK_SMARTPLUG"

                                                scanned_list.Items.Add(frm_nodes.o_node_list(12, row_num).Value)

                                                Dim tplink_access_token As String
                                                Dim from_number As String = "TERMINAL_ID"
                                                Dim last_update_timestamp As String = frm_nodes.o_node_list(5, row_num).Value

                                                ' The token is fetched first because the status
                                                ' request needs it, together with the same column 28
                                                ' and 29 values.
                                                tplink_access_token = tplink_get_token(frm_nodes.o_node_list(28, row_num).Value, frm_nodes.o_node_list(29, row_num).Value, from_number)
                                                current_switch_status = tplink_get_device_status("", frm_nodes.o_node_list(28, row_num).Value, frm_nodes.o_node_list(29, row_num).Value, last_update_timestamp, from_number, tplink_access_token, smart_10, smart_26, smart_51, smart_32)

                                        End Select

                                        ' The time is stamped before matching, so the next
                                        ' interval is measured from now even if no entry matches.
                                        frm_nodes.o_node_list(15, row_num).Value = (Now)

                                        get_operand_and_commands(frm_nodes.o_node_list(47, row_num).Value, frm_nodes.o_node_list(48, row_num).Value, frm_nodes.o_node_list(3, row_num).Value, mIp, new_version, os_string, os_version)
                                        ' Each "~" entry is read as "name|status". With
                                        ' "Lamp|ON~Idle|OFF" and status "on", the first entry
                                        ' matches, so ON goes to column 7 and "Lamp" to column 8.
                                        ' An entry without "|" throws and ends the pass through
                                        ' the outer Catch.
                                        arr = os_string.Split("~"c)

                                        For i As Integer = 0 To arr.Length - 1
                                            iDEV_NAME = arr(i).Split("|"c)
                                            If iDEV_NAME(1).ToUpper = current_switch_status.ToUpper Then
                                                ' An unchanged status leaves the loop without
                                                ' saving, which avoids rewriting the XML on every
                                                ' pass.
                                                If current_switch_status.ToUpper = frm_nodes.o_node_list(7, row_num).Value Then
                                                    Exit For
                                                End If
                                                frm_nodes.o_node_list(7, row_num).Value = iDEV_NAME(1)
                                                frm_nodes.o_node_list(8, row_num).Value = iDEV_NAME(0)
                                                ' Persists the changed row under UPDATE_PATH, using
                                                ' column 4 as the key.
                                                save_console_node_status_xml(frm_nodes.o_node_list(4, row_num).Value, UPDATE_PATH, SCAN_GROUP)
                                                Exit For
                                            End If
                                        Next

                                    End If
                                Else

                                    ' Rows whose column 51 is not "schedular" get "no_recent" in
                                    ' both status columns.
                                    frm_nodes.o_node_list(7, row_num).Value = "no_recent"
                                    frm_nodes.o_node_list(8, row_num).Value = "no_recent"

                                End If

                            End If

                        End If

                    End If

                End If

            Next row_num

        Catch ex As Exception

            ' Only a fixed message is logged; the exception details are dropped.
            log(SCAN_GROUP, "SOLTAZO.update_scan_status.File.Error")

        End Try

        If LOG_LEVEL.ToUpper = "SCAN" Then
            log(SCAN_GROUP, "SOLTAZO.update_scan_status.complete")
        End If

    End Sub


    ''' <summary>
    ''' Checks WEBSITE rows by requesting a URL and writing the result into the same status columns
    ''' that update_scan_status uses.
    ''' </summary>
    Private Sub delete_completed_keyboarding()

        Dim status_list(99) As String


        Try

            For row_num As Integer = 0 To frm_nodes.o_node_list.Rows.Count - 1
                Application.DoEvents()

                If Not frm_nodes.o_node_list(50, row_num).Value.ToString.ToUpper = "schedular" Then

                    If Not frm_nodes.o_node_list(0, row_num).Value = "" Then

                        If frm_nodes.o_node_list(27, row_num).Value = "WEBSITE" Then

                            Dim status_code As Integer = 0
                            Try
                                ' The URL is the second "~"-separated field of column 4; a value
                                ' without "~" throws outside the WebException catch and ends the
                                ' whole pass.
                                Using web_response As HttpWebResponse = CType(WebRequest.Create(CStr(frm_nodes.o_node_list(4, row_num).Value).Split("~"c)(1)).GetResponse(), HttpWebResponse)
                                    status_code = CInt(web_response.StatusCode)
                                End Using
                            Catch web_error As WebException
                                ' A refused connection or an error status throws: the site is offline.
                            End Try
                            ' Only status 200 counts as online; other success codes such as 204
                            ' are recorded as offline with no_response.
                            If status_code = 200 Then
                                frm_nodes.o_node_list(7, row_num).Value = "online"
                                frm_nodes.o_node_list(8, row_num).Value = "online"
                            Else
                                frm_nodes.o_node_list(7, row_num).Value = "offline"
                                frm_nodes.o_node_list(8, row_num).Value = "no_response"
                            End If
                            ' The time of each check is stamped.
                            frm_nodes.o_node_list(15, row_num).Value = (Now)

                        End If

                    End If

                End If

            Next row_num

        Catch ex As Exception

        End Try


    End Sub

#End Region

End Class
