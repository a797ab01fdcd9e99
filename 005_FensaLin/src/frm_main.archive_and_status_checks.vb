' Archives a processed order file into a folder for that order and day, checks whether a cloud
' host answers, and works out whether a given bridge is running. CopyFileToArchive stores the
' split order line in the shared data array. It passes the o_cloud_status checkbox state, which
' CheckCloudStatus sets, to try_catch_error, so the latest cloud check feeds error reporting.
' check_bridge_status finds the bridge's rows in NodeGrid's controller list. Depending on column 4
' of a row, it either polls the bridge's own address or reads a local JSON file.
Imports System.IO
Imports Messaging.Forms2.AlertGridHolder
Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the comma-separated fields of the last order line archived; field 1 names the order's
    ''' subfolder.
    ''' </summary>
    Public data() As String
    Friend WithEvents o_setup_admin_email_address As System.Windows.Forms.TextBox
    Friend WithEvents o_cloud_status As System.Windows.Forms.CheckBox

    Private Function CopyFileToArchive(source_file, order_line)
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then Call log("", "Start function     sync_soltazo_file")

        Dim file_name, destination_path, destination_file As String
        Dim n As Date
        Dim disp_month, disp_day As String
        Dim where_i_am As String = ""
        Try
            file_name = Path.GetFileName(source_file)
            destination_path = APPLICATION_XML_FILE_PATH & "\_works_orders"
            Try
                ' A failure to create the folder is ignored here; the check just below tries MkDir
                ' once more.
                If Dir(destination_path, FileAttribute.Directory) = "" Then MkDir(destination_path)
            Catch ex As Exception
            End Try

            ' where_i_am records progress so the error report shows how far the archive got.
            where_i_am = "2155"

            If Dir(destination_path, FileAttribute.Directory) = "" Then
                destination_path = APPLICATION_XML_FILE_PATH & "\_works_orders"
                Try
                    MkDir(destination_path)
                Catch ex As Exception

                End Try
            End If

            Try
                ' For the order line "7,AB'C,x" the subfolder is "AB_C". If the line has no field
                ' 1, the exception is caught and the file goes straight under _works_orders.
                data = order_line.Split(",")
                Dim order_path As String = destination_path & "\" & data(1).Replace("'", "_")
                ' A field such as "..\..\x" would resolve outside _works_orders, so in that case
                ' the base folder is kept.
                If IsInsideFolder(destination_path, order_path) Then destination_path = order_path
                If Dir(destination_path, FileAttribute.Directory) = "" Then MkDir(destination_path)
            Catch ex As Exception

            End Try
            where_i_am = "2184"

            ' Month and day are zero-padded, so month 3 and day 5 become "03" and "05" in the
            ' folder name.
            n = Now()
            If n.Month.ToString.Length = 1 Then
                disp_month = "0" & n.Month
            Else
                disp_month = n.Month
            End If

            If n.Day.ToString.Length = 1 Then
                disp_day = "0" & n.Day
            Else
                disp_day = n.Day
            End If
            where_i_am = "2209"
            destination_path = destination_path & "\" & n.Year & "-" & disp_month & "-" & disp_day
            Try
                ' MkDir raises an error if the day folder already exists; that error is ignored,
                ' so later archives on the same day reuse the folder.
                MkDir(destination_path)
            Catch ex As Exception

            End Try
            where_i_am = "2216"
            destination_file = destination_path & "\" & file_name
            If Dir(source_file, FileAttribute.Normal) <> "" Then
                where_i_am = "2219"
                FileCopy(source_file, destination_file)
                where_i_am = "2221"
                ' The source is checked again before it is deleted, so kill_file only runs on a
                ' file that still exists.
                If Dir(source_file, FileAttribute.Normal) <> "" Then
                    where_i_am = "2223"
                    Call kill_file(source_file) 'found most of the time that there is a breif overlap between process finishing and file being deleted
                    where_i_am = "2225"
                    System.Windows.Forms.Application.DoEvents()
                End If
            End If
        Catch ex As Exception
            Call try_catch_error(ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, CRITICAL_ERROR_COUNT, ERROR_COUNT, ERROR_TIME, where_i_am, Err.Number, Err.Description, "2225", ex.ToString)
        End Try
        Return destination_file
    End Function
    ''' <summary>
    ''' Both paths are resolved to full form and end with exactly one separator. This stops
    ''' "C:\a\works2" from matching the base "C:\a\works", and the base folder itself counts as
    ''' inside. The comparison ignores case.
    ''' </summary>
    Private Shared Function IsInsideFolder(ByVal base_folder As String, ByVal candidate As String) As Boolean
        Dim base_full As String = Path.GetFullPath(base_folder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim candidate_full As String = Path.GetFullPath(candidate).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Return candidate_full.StartsWith(base_full, StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' Unless the host is named BLANK, pings CLOUD_STATUS_HOST up to three times. A reply
    ''' containing "IT WORKED" in any case ticks the box and stops the loop, and three misses clear
    ''' it. On a host named BLANK the box is always ticked. An exception is only logged and leaves
    ''' the box as it was.
    ''' </summary>
    Private Sub CheckCloudStatus()
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then Call log("", "start check cloud status callback")
        Dim url_response As String

        Try
            If System.Net.Dns.GetHostName.ToUpper <> "BLANK" Then
                For instance_number = 1 To 3
                    url_response = get_url_content(CLOUD_STATUS_HOST & "/ping", "True", "", "0")

                    If url_response.ToUpper.IndexOf("IT WORKED") > -1 Then
                        o_cloud_status.Checked = 1
                        Exit For
                    Else
                        If instance_number = 3 Then
                            o_cloud_status.Checked = 0
                        End If
                    End If

                    ' Success exits the loop before this line, so the one-second pause follows
                    ' each failed attempt, including the third.
                    System.Threading.Thread.Sleep(1000)
                Next
            Else
                o_cloud_status.Checked = 1
            End If
        Catch
            Call log("", "Error checking cloud status")
        End Try
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then Call log("", "End check cloud status callback")
    End Sub
    ''' <summary>
    ''' Checks every grid row whose column 0 equals bridge_id and whose column 2 (the address) is
    ''' not empty. The function returns "RUNNING" if any such row reports running, otherwise
    ''' "UNKNOWN". An error on one row is logged and the scan moves on.
    ''' </summary>
    Public Function check_bridge_status(ByVal bridge_id)
        Dim status_table_rows(99) As String
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then Call log("", Nothing & "Start CheckBridgeStatus")

        Dim url, result As String
        Dim running_status As String = "UNKNOWN"
        Dim POST As System.Net.HttpWebRequest
        Dim POSTresponse As System.Net.HttpWebResponse
        For i = 0 To NodeGrid.o_controller_list.Rows.Count - 1
            Try
                If NodeGrid.o_controller_list.Item(2, i).Value <> "" Then
                    If NodeGrid.o_controller_list.Item(0, i).Value = bridge_id Then
                        Select Case NodeGrid.o_controller_list.Item(4, i).Value.ToString.ToUpper.Trim
                            Case "ON"
                                System.Windows.Forms.Application.DoEvents()

                                ' While updating.html exists under UPDATE_PATH, the row is skipped
                                ' and its status stays unchanged.
                                If Dir(UPDATE_PATH & "/updating.html", FileAttribute.Normal) = "" Then
                                    url = "http://" & NodeGrid.o_controller_list.Item(2, i).Value & "/soltazo_pump_log.json"
                                    result = get_url_content(url, "ON", NodeGrid.o_controller_list.Item(2, i).Value, "1")
                                    ' Any response other than "UNKNOWN", "ALERT" or empty counts
                                    ' as running; the response is logged either way.
                                    If result <> "UNKNOWN" And result <> "ALERT" And result <> "" Then
                                        running_status = "RUNNING"
                                    End If
                                    Call log_sync_event(result, NodeGrid.o_controller_list.Item(2, i).Value)
                                End If
                            Case "FALSE"
                                ' Rows marked "FALSE" do not contact the bridge. They read a JSON
                                ' file from LOCAL_HTTP_HOST with a two-second timeout and send the
                                ' version in column 6 as a header.
                                POST = System.Net.WebRequest.Create("http://" & LOCAL_HTTP_HOST & "/soltazo_private_variables.json")
                                POST.Method = "GET"
                                POST.Headers("requester_id") = "SOLTAZO Monitor v" & NodeGrid.o_controller_list.Item(6, i).Value
                                POST.Timeout = 2000
                                POSTresponse = POST.GetResponse()
                                Using POSTresponse
                                    Using reader As New System.IO.StreamReader(POSTresponse.GetResponseStream())
                                        result = reader.ReadToEnd()
                                    End Using
                                End Using
                                Dim js As New System.Web.Script.Serialization.JavaScriptSerializer()
                                ' The response must be a JSON array of objects. If any object has
                                ' a key "RUNNING" in any case, the bridge counts as running,
                                ' whatever that key's value. A response that is not an array fails
                                ' here and is caught below.
                                Dim output() As Object = js.DeserializeObject(result)
                                For Each item In output
                                    Dim obj As Dictionary(Of String, Object) = CType(item, Dictionary(Of String, Object))
                                    For Each row In obj
                                        If row.Key.ToUpper = "RUNNING" Then
                                            running_status = "RUNNING"
                                            Exit For
                                        End If
                                    Next
                                Next
                        End Select
                    End If
                End If
            Catch ex As Exception
                Call log("", "Unable to check running status for " & bridge_id & "")
            End Try
        Next
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then Call log("", Nothing & "End CheckBridgeStatus")
        Return running_status
    End Function
End Class
