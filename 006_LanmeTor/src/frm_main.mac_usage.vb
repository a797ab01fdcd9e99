' Refreshes network-usage cells in the node grid on frm_Data from Windows performance counters
' read through WMI. For each grid row flagged in columns 51 and 27 and not flagged in column 50,
' it queries Win32_PerfRawData_Tcpip_NetworkInterface and formats each adapter's byte and packet
' counters in billions. A second pass over the grid writes the matching figure into every row
' whose column 4 names that adapter and metric, stamps the time, and raises a delta flag when the
' value differs from the baseline in column 16. Errors are caught at each level, so a bad adapter
' or row is skipped, while a fault in the outer loop ends the scan quietly.
Imports System.Data.SqlClient
Imports System.Management
Imports System.Web.Script.Serialization

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    Private d As System.Random

    Private Sub get_mac_usage_data()
        Dim o_wmi_return As Object
        Dim o_wmi_element As Object
        Dim s_type As String
        Dim d_bytes_in As Double
        Dim s_bytes_in As String
        Dim s_bytes_out As String
        Dim s_packets_in As String
        Dim s_packets_out As String
        ' The preallocated array is replaced by each Split result, so its size sets no limit on
        ' how many fields are read.
        Dim data() As String = New String(99) {}
        Dim s_real_mac_address As String

        ' The start and end messages bracket the whole scan; the end message is still written when
        ' the scan aborts, because the outer Catch swallows the error.
        If LOG_LEVEL.ToUpper = soltazo_constants.LOG_LEVEL_DEBUG Then
            Call soltazo_logger.log(SCAN_GROUP, "Starting ""get_mac_usage_data"" task.")
        End If

        Try
            ' The upper bound is evaluated once when the loop starts, so rows removed during
            ' DoEvents make a later Item access throw, which ends the scan through the outer
            ' Catch.
            For i As Integer = 0 To frm_Data.o_node_list.Rows.Count - 1
                System.Windows.Forms.Application.DoEvents()

                If frm_Data.o_node_list.Item(0, i).Value <> "" Then

                    If frm_Data.o_node_list.Item(51, i).Value = STRING_TRUE Then

                        If frm_Data.o_node_list.Item(27, i).Value = STRING_TRUE Then

                            ' Only column 50 is upper-cased before the check; if that cell holds
                            ' Nothing, ToString throws and the whole scan stops.
                            If frm_Data.o_node_list.Item(50, i).Value.ToString.ToUpper <> STRING_TRUE Then

                                ' The query runs again for each qualifying row i, and each run
                                ' updates every matching row j, not only row i.
                                o_wmi_return = GetWMIService().ExecQuery("SELECT * FROM Win32_PerfRawData_Tcpip_NetworkInterface")

                                For Each o_wmi_element In o_wmi_return
                                    System.Windows.Forms.Application.DoEvents()

                                    Try
                                        With o_wmi_element

                                            Try
                                                ' Only the received-bytes counter has its own
                                                ' fallback: an unconvertible value becomes 0 and
                                                ' shows as "0.00 GB" instead of the not-available
                                                ' text.
                                                d_bytes_in = CDbl(.BytesReceivedPerSec)
                                            Catch ex As Exception
                                                d_bytes_in = 0
                                            End Try

                                            Try

                                                ' Example: 2,500,000,000 bytes divides to 2.5 and
                                                ' formats as "2.50 GB"; the letters in the pattern
                                                ' are copied literally.
                                                s_bytes_in = Format((d_bytes_in / 1000000000), "0.00 GB")
                                                s_bytes_out = Format((.BytesSentPerSec / 1000000000), "0.00 GB")

                                                ' Packets received, also in billions, e.g. 500,000,000
                                                ' formats as "0.50 GBP".
                                                s_packets_in = Format((.PacketsReceivedPerSec / 1000000000), "0.00 GBP")
                                                s_packets_out = Format((.PacketsSentPerSec / 1000000000), "0.00 GBP")

                                            Catch ex As Exception

                                                ' All four are reset together so a failed adapter
                                                ' never shows the previous adapter's values.
                                                s_bytes_in = MSG_NOT_AVAILABLE
                                                s_bytes_out = MSG_NOT_AVAILABLE
                                                s_packets_in = MSG_NOT_AVAILABLE
                                                s_packets_out = MSG_NOT_AVAILABLE

                                            End Try

                                            ' Set mac type correctly
                                            ' The performance class has no Type, so this read throws;
                                            ' it is caught here so the rows below are still written.
                                            Try
                                                ' Values outside 0 to 6 leave s_type unchanged, and
                                                ' since it is declared outside the loops it keeps
                                                ' whatever the previous adapter set.
                                                Select Case .Type
                                                    Case 0
                                                        s_type = MSG_UNKNOWN
                                                    Case 1
                                                        s_type = MSG_OTHER
                                                    Case 2
                                                        s_type = MSG_ETHERNET
                                                    Case 3
                                                        s_type = MSG_TOKEN_RING
                                                    Case 4
                                                        s_type = MSG_FDDI
                                                    Case 5
                                                        s_type = MSG_RAW
                                                    Case 6
                                                        s_type = MSG_LOOPBACK
                                                End Select
                                            Catch ex As Exception

                                            End Try

                                            ' A Token Ring adapter ends with an empty address,
                                            ' while FDDI matches both checks and ends with "FE80"
                                            ' because the second assignment comes last.
                                            If s_type = MSG_TOKEN_RING Or s_type = MSG_FDDI Then
                                                s_real_mac_address = ""
                                            End If

                                            If s_type = MSG_FDDI Then
                                                s_real_mac_address = "FE80"
                                            End If

                                            ' This pass checks only columns 0 and 27, so rows
                                            ' excluded from the outer loop by columns 51 or 50 can
                                            ' still be updated here.
                                            For j As Integer = 0 To frm_Data.o_node_list.Rows.Count - 1
                                                System.Windows.Forms.Application.DoEvents()

                                                If frm_Data.o_node_list.Item(0, j).Value <> "" Then

                                                    If frm_Data.o_node_list.Item(27, j).Value = STRING_TRUE Then
                                                        System.Windows.Forms.Application.DoEvents()

                                                        ' Column 4 is read as comma-separated fields: field
                                                        ' 2 must equal the WMI adapter Name and field 3
                                                        ' picks the metric; a value with fewer than four
                                                        ' fields throws on indexing and the row is skipped.
                                                        data = frm_Data.o_node_list.Item(4, j).Value.Split(",")
                                                        Try
                                                            If data(2) = .Name Then

                                                                ' If field 3 matches none of the four metric texts,
                                                                ' columns 7, 8 and 15 keep their old values, but the
                                                                ' baseline and delta steps below still run.
                                                                If data(3) = MSG_BYTES_IN Then
                                                                    ' Columns 7 and 8 get the same text.
                                                                    frm_Data.o_node_list.Item(7, j).Value = s_bytes_in
                                                                    frm_Data.o_node_list.Item(8, j).Value = s_bytes_in
                                                                    ' Column 15 records when this row last received a
                                                                    ' reading.
                                                                    frm_Data.o_node_list.Item(15, j).Value = Now()
                                                                End If

                                                                If data(3) = MSG_BYTES_OUT Then
                                                                    frm_Data.o_node_list.Item(7, j).Value = s_bytes_out
                                                                    frm_Data.o_node_list.Item(8, j).Value = s_bytes_out
                                                                    frm_Data.o_node_list.Item(15, j).Value = Now()
                                                                End If

                                                                If data(3) = MSG_PACKETS_IN Then
                                                                    frm_Data.o_node_list.Item(7, j).Value = s_packets_in
                                                                    frm_Data.o_node_list.Item(8, j).Value = s_packets_in
                                                                    frm_Data.o_node_list.Item(15, j).Value = Now()
                                                                End If

                                                                If data(3) = MSG_PACKETS_OUT Then
                                                                    frm_Data.o_node_list.Item(7, j).Value = s_packets_out
                                                                    frm_Data.o_node_list.Item(8, j).Value = s_packets_out
                                                                    frm_Data.o_node_list.Item(15, j).Value = Now()
                                                                End If

                                                                ' On a first scan the current value is copied into
                                                                ' column 16 as the baseline, so the comparison below
                                                                ' finds them equal and raises no delta on that pass.
                                                                If o_first_scan.Checked = True Then
                                                                    frm_Data.o_node_list.Item(16, j).Value = frm_Data.o_node_list.Item(7, j).Value
                                                                End If

                                                                Try
                                                                    ' Once set, the delta text in column 36 and the flag
                                                                    ' in column 38 are never cleared by this method,
                                                                    ' even when the value later returns to the baseline.
                                                                    If frm_Data.o_node_list.Item(7, j).Value <> frm_Data.o_node_list.Item(16, j).Value Then
                                                                        frm_Data.o_node_list.Item(36, j).Value = MSG_USAGE_DELTA
                                                                        frm_Data.o_node_list.Item(38, j).Value = STRING_TRUE
                                                                    End If
                                                                Catch ex As Exception

                                                                End Try

                                                            End If

                                                        Catch ex As Exception

                                                        End Try
                                                    End If
                                                End If
                                            Next
                                        End With
                                    Catch ex As Exception

                                    End Try
                                Next
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

        ' Reached whether the scan finished or stopped early, since every exception above is
        ' caught.
        If LOG_LEVEL.ToUpper = soltazo_constants.LOG_LEVEL_DEBUG Then
            Call soltazo_logger.log(SCAN_GROUP, "End ""get_mac_usage_data"" task.")
        End If

    End Sub

End Class
