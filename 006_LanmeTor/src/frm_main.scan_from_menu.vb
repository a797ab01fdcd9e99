' Re-checks each monitored node in the console grid whose check interval has passed, and records
' any change in its status. For each due, enabled row of frm_console.o_node_list, the node class
' column picks a ping, HTTP or page probe. Ping and HTTP results are mapped through the "~"/"|"
' entry list read from payload_seperator after get_operand_and_commands, while the TCP/IP result
' is used directly. A changed status is written into columns 7 and 8 and saved by
' save_console_node_status_xml under UPDATE_PATH, and column 15 is stamped with the current time
' so the interval restarts from this scan.
Imports System.IO
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Security.Cryptography
Imports System.Management
Imports System.ServiceProcess
Imports System.Net.Mail

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Makes one pass over every grid row, using the grid columns as the state it shares with the
    ''' console. An exception outside a row's date check ends the whole pass and is only logged, so
    ''' the rows after the failing one wait for the next scan.
    ''' </summary>
    Private Sub scan_from_mnu_Click()
        Dim files As System.IO.FileInfo()
        Dim dir As New System.IO.DirectoryInfo(UPDATE_PATH)
        files = dir.GetFiles
        Dim BB(99) As String
        Dim invalidargs(99) As String
        Dim valid(9) As String
        Dim errs(99) As String
        Dim status As String
        Dim itemsleft As Integer
        Dim dte As DateTime
        Dim prefix As String
        Dim operand As String
        Dim command As String
        Dim payload_seperator As String
        Dim sufix As String
        Dim payload(9) As String
        Dim status_id As String
        Dim result_text As String

        ' The trace is written only at DEBUG, and the level is compared without regard to case.
        If LOG_LEVEL.ToUpper = "DEBUG" Then
            log(SCAN_GROUP, "scan_from_mnu_Click")
        End If
        Try
            '-- re-scan nodes
            For index As Integer = 0 To frm_console.o_node_list.Rows.Count - 1
                ' Lets the form process pending messages before each row, which keeps the window
                ' responsive while slow probes run.
                Application.DoEvents()
                If frm_console.o_node_list(0, index).Value <> "" Then
                    If frm_console.o_node_list(0, index).Value <> "" Then
                        Try
                            ' itemsleft is used as a due flag: 0 means the row's interval has not
                            ' passed, and -1 means the row must be probed.
                            itemsleft = 0
                            dte = FormatDateTime(frm_console.o_node_list(15, index).Value, DateFormat.GeneralDate)
                            ' Column 15 holds the last scan time and column 54 the interval in
                            ' seconds. For example, a last scan at 10:00:00, now 10:05:00 and an
                            ' interval of 120 give 300 > 120, so the row is due. At 10:01:00 the
                            ' 60 seconds do not exceed 120, so the row is skipped.
                            If CInt(DateDiff(DateInterval.Second, dte, Now)) > Int(frm_console.o_node_list(54, index).Value) Then
                                itemsleft = -1
                            End If
                        Catch ex As Exception
                            ' A missing or unparsable last-scan time or interval counts as due, so
                            ' such rows are probed on every pass rather than never.
                            itemsleft = -1
                        End Try

                        If itemsleft = -1 Then
                            ' Only rows enabled in column 27 are touched at all; disabled rows
                            ' keep their status and timestamp.
                            If frm_console.o_node_list(27, index).Value = ENABLED Then
                                If (frm_console.o_node_list(51, index).Value = TARGET_TYPE_CHILKAT_XML) Then
                                    ' The row is probed only when column 51 names the Chilkat XML
                                    ' target type and column 50 does not. When column 50 also
                                    ' names it, nothing changes and the timestamp is not renewed.
                                    If frm_console.o_node_list(50, index).Value.ToString.ToUpper <> TARGET_TYPE_CHILKAT_XML Then
                                        Application.DoEvents()
                                        status = ""
                                        result_text = frm_console.o_node_list(7, index).Value & sDB_TZ & frm_console.o_node_list(15, index).Value
                                        ' Column 47 gates the probe itself. When it is not
                                        ' ENABLED, no probe runs, but the timestamp at the end is
                                        ' still refreshed.
                                        Select Case frm_console.o_node_list(47, index).Value.ToString.ToUpper()
                                            Case ENABLED
                                                Select Case frm_console.o_node_list(13, index).Value
                                                    Case NODE_CLASS_PING
                                                        status = get_ping(frm_console.o_node_list(5, index).Value)
                                                        ' The ping result is not stored directly; it is
                                                        ' translated through the entry list that the lookup
                                                        ' builds from columns 47, 48 and 3.
                                                        Call get_operand_and_commands(frm_console.o_node_list(47, index).Value, frm_console.o_node_list(48, index).Value, frm_console.o_node_list(3, index).Value, operand, command, payload_seperator, status_id)
                                                        ' Entries are separated by "~", each as
                                                        ' "display|status": BB(0) is the display text and
                                                        ' BB(1) the status to match. An entry without "|"
                                                        ' is skipped.
                                                        payload = payload_seperator.Split("~")
                                                        For index2 = 0 To payload.Length - 1
                                                            BB = payload(index2).Split("|")
                                                            ' The status match ignores case, but the change test
                                                            ' below compares BB(1) with column 7 exactly, so
                                                            ' only a real change rewrites and saves the row. The
                                                            ' first matching entry ends the search whether or
                                                            ' not anything changed, and a status with no
                                                            ' matching entry leaves the row as it was.
                                                            If BB.Length > 1 AndAlso BB(1).ToUpper = status.ToUpper() Then
                                                                If BB(1) <> frm_console.o_node_list(7, index).Value Then
                                                                    frm_console.o_node_list(7, index).Value = BB(1)
                                                                    ' An empty ping result shows the bare display text;
                                                                    ' any other result shows it between prefix and
                                                                    ' sufix.
                                                                    If status = NULL_STRING Then
                                                                        frm_console.o_node_list(8, index).Value = BB(0)
                                                                    Else
                                                                        frm_console.o_node_list(8, index).Value = prefix & BB(0) & sufix
                                                                    End If
                                                                    ' Saves the node keyed by column 4 only after a
                                                                    ' change, so the file is not written on every pass.
                                                                    save_console_node_status_xml(frm_console.o_node_list(4, index).Value, UPDATE_PATH, SCAN_GROUP)
                                                                End If
                                                                Exit For
                                                            End If
                                                        Next
                                                    Case NODE_CLASS_HTTP
                                                        ' The HTTP status goes through the same entry lookup
                                                        ' as the ping result.
                                                        status = get_http_status(frm_console.o_node_list(5, index).Value)
                                                        Call get_operand_and_commands(frm_console.o_node_list(47, index).Value, frm_console.o_node_list(48, index).Value, frm_console.o_node_list(3, index).Value, operand, command, payload_seperator, status_id)
                                                        payload = payload_seperator.Split("~")
                                                        For index2 = 0 To payload.Length - 1
                                                            BB = payload(index2).Split("|")
                                                            If BB.Length > 1 AndAlso BB(1).ToUpper = status.ToUpper() Then
                                                                If BB(1) <> frm_console.o_node_list(7, index).Value Then
                                                                    frm_console.o_node_list(7, index).Value = BB(1)
                                                                    ' Here the bare display text is used for
                                                                    ' TCP_TEST_FAILED rather than for an empty status.
                                                                    If status = TCP_TEST_FAILED Then
                                                                        frm_console.o_node_list(8, index).Value = BB(0)
                                                                    Else
                                                                        frm_console.o_node_list(8, index).Value = prefix & BB(0) & sufix
                                                                    End If
                                                                    save_console_node_status_xml(frm_console.o_node_list(4, index).Value, UPDATE_PATH, SCAN_GROUP)
                                                                End If
                                                                Exit For
                                                            End If
                                                        Next
                                                    Case NODE_CLASS_PROTOCOL_TCP_IP
                                                        ' Adds column 12 to scanned_list before probing, so
                                                        ' the list shows every TCP/IP node tried in this
                                                        ' pass.
                                                        scanned_list.Items.Add(frm_console.o_node_list(12, index).Value)
                                                        ' The page value read using columns 32 and 55 to 57
                                                        ' becomes the status itself, with no entry lookup; a
                                                        ' failed test is shown bare in column 8.
                                                        status = get_page_value2(frm_console.o_node_list(32, index).Value, frm_console.o_node_list(55, index).Value, frm_console.o_node_list(56, index).Value, frm_console.o_node_list(57, index).Value)
                                                        If status <> frm_console.o_node_list(7, index).Value Then
                                                            frm_console.o_node_list(7, index).Value = status
                                                            If status = TCP_TEST_FAILED Then
                                                                frm_console.o_node_list(8, index).Value = status
                                                            Else
                                                                frm_console.o_node_list(8, index).Value = prefix & status & sufix
                                                            End If
                                                            save_console_node_status_xml(frm_console.o_node_list(4, index).Value, UPDATE_PATH, SCAN_GROUP)
                                                        End If
                                                End Select
                                        End Select
                                        result_text = frm_console.o_node_list(15, index).Value
                                        ' Stamping the current time restarts the row's interval,
                                        ' so the next pass skips the row until the column 54
                                        ' seconds have passed again.
                                        frm_console.o_node_list(15, index).Value = Now
                                    End If
                                Else
                                    '--update information
                                    frm_console.o_node_list(7, index).Value = NULL_STRING
                                    ' Enabled rows whose column 51 is not the Chilkat XML target
                                    ' type have their status and display cleared on each due pass.
                                    ' Their timestamp is not renewed, so they stay due.
                                    frm_console.o_node_list(8, index).Value = NULL_STRING
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' Only a fixed message is logged; the exception detail is dropped.
            log(SCAN_GROUP, "caught error on scan from the scan menu sub")
        End Try
    End Sub
End Class
