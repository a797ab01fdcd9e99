' Holds shared helpers for start-up and housekeeping: probing and posting to HTTP endpoints,
' setting the cloud status flag, creating the XML configuration folder tree, converting scan
' delays between a stored number and readable text, and clearing event fields that point at no
' known node. check_cloud_status builds its probe on get_http_status. Both it and create_folders
' read shared settings on soltazo_public_variables, and check_cloud_status writes CLOUD_STATUS
' there. The event cleanup reads and changes the node and event tables on ProjectInfo.Database in
' place.
Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Math
Imports App.Support

Partial Public Class soltazo_general1

    ''' <summary>
    ''' Returns the response status as a numeric string such as "200", or "0" when the url is empty
    ''' or the request fails in any way, so callers only need to test for "0".
    ''' </summary>
    Public Shared Function get_http_status(ByVal url)
        Dim result As String
        Dim data(99) As String

        If url <> "" Then

            ' Line breaks, tabs and spaces are stripped so that a value pasted with surrounding
            ' whitespace still forms one request url.
            url = url.Replace(vbCr, "").Replace(vbLf, "")
            url = url.Replace(vbTab, "").Replace(" ", "")

            data = url.Split(vbLf)
            If data.Length > 2 Then url = data(0) & vbLf & data(2)

            Try
                url = url & vbLf & data(3)
            Catch ex As Exception

            End Try

            Try
                ' GetResponse throws WebException for error statuses such as 404 or 500 as well as
                ' for unreachable hosts, so all of those end as "0" below rather than as their own
                ' code.
                Dim req As HttpWebRequest = WebRequest.Create(url)
                Dim resp As HttpWebResponse = req.GetResponse()
                ' CStr on the HttpStatusCode enum yields its number, e.g. OK becomes "200".
                result = CStr(resp.StatusCode)
                resp.Close()
            Catch ex As WebException

                result = "0"
            Catch ex As Exception

                result = "0"
            End Try

        Else
            result = "0"
        End If

        get_http_status = result
    End Function

    ''' <summary>
    ''' Sets CLOUD_STATUS to 0 when the status page on CLOUD_STATUS_HOST answers and to -1
    ''' otherwise. On a machine named DEVBOX-01, compared case-insensitively, no probe is made and
    ''' the status is always -1.
    ''' </summary>
    Public Shared Sub check_cloud_status()
        ' Check Cloud Status
        If Dns.GetHostName().ToUpper <> "DEVBOX-01" Then

            Dim status_url As String = "http://" & soltazo_public_variables.CLOUD_STATUS_HOST & "/status"
            get_http_status(status_url)

            If get_http_status(status_url) = "0" Then
                soltazo_public_variables.CLOUD_STATUS = -1
            Else
                soltazo_public_variables.CLOUD_STATUS = 0
            End If

        Else
            soltazo_public_variables.CLOUD_STATUS = -1
        End If

    End Sub

    ''' <summary>
    ''' Each Dir(..., vbDirectory) test returns an empty string for a missing folder, so MkDir runs
    ''' only for folders not yet present and a repeat call leaves existing ones untouched.
    ''' </summary>
    Public Shared Sub create_folders()
        ' Create folders if don't exist
        Dim folder_name As String

        folder_name = soltazo_public_variables.LOG_FILE_PATH
        If Dir(folder_name, vbDirectory) = "" Then
            MkDir(folder_name)
        End If

        folder_name = soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\0000_manual"
        If Dir(folder_name, vbDirectory) = "" Then
            MkDir(folder_name)
        End If

        folder_name = soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\0001_configurations"
        If Dir(folder_name, vbDirectory) = "" Then
            MkDir(folder_name)
        End If

        folder_name = soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\0100_node_configuration"
        If Dir(folder_name, vbDirectory) = "" Then
            MkDir(folder_name)
        End If

        folder_name = soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\0101_card_configuration"
        If Dir(folder_name, vbDirectory) = "" Then
            MkDir(folder_name)
        End If

        folder_name = soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\0200_node_identity"
        If Dir(folder_name, vbDirectory) = "" Then
            MkDir(folder_name)
        End If

        folder_name = soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\0201_SSL_certificate"
        If Dir(folder_name, vbDirectory) = "" Then
            MkDir(folder_name)
        End If

        folder_name = soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\0300_loadpoint_configuration"
        If Dir(folder_name, vbDirectory) = "" Then
            MkDir(folder_name)
        End If

        folder_name = soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\0400_sensor_configuration"
        If Dir(folder_name, vbDirectory) = "" Then
            MkDir(folder_name)
        End If

        folder_name = soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\0401_sensor_template"
        If Dir(folder_name, vbDirectory) = "" Then
            MkDir(folder_name)
        End If

        folder_name = soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\0500_aggregate_function"
        If Dir(folder_name, vbDirectory) = "" Then
            MkDir(folder_name)
        End If

        folder_name = soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\0600_web_service_configuration"
        If Dir(folder_name, vbDirectory) = "" Then
            MkDir(folder_name)
        End If

        folder_name = soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\0700_drivers"
        If Dir(folder_name, vbDirectory) = "" Then
            MkDir(folder_name)
        End If

        ' The schema copy comes last because its target folder 0000_manual is created above; it is
        ' skipped when the source file is absent.
        If Dir(soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\0111_events_schema.xml") <> "" Then
            FileCopy(soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\0111_events_schema.xml", soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\0000_manual\0111_events_schema.xml")
        End If
    End Sub

    ''' <summary>
    ''' With direction "database", turns text such as "5 minutes" into a count in the unit named by
    ''' interval; with "system", turns a count of seconds into readable text. Any other direction
    ''' returns Nothing.
    ''' </summary>
    Public Shared Function convert_scan_delay(ByVal direction As String, ByVal interval As String, ByVal value As String)

        Dim c As Integer
        Dim result As String
        Dim data(9) As String

        Select Case direction
            Case "database" ' from system to database

                ' The number before the first space is scaled to seconds by the unit word found in
                ' the text, e.g. "2 hours" gives 7200. With no recognised unit word, c stays 0.
                If interval <> "" And value <> "" Then
                    data = value.Split(" ")
                    If value.ToUpper.IndexOf("SECONDS") > -1 Then
                        c = Int(data(0))
                    End If

                    If value.ToUpper.IndexOf("MINUTES") > -1 Then
                        c = Int(data(0)) * 60
                    End If

                    If value.ToUpper.IndexOf("HOURS") > -1 Then
                        c = Int(data(0)) * 60 * 60
                    End If

                    If value.ToUpper.IndexOf("DAYS") > -1 Then
                        c = Int(data(0)) * 60 * 60 * 24
                    End If

                    ' The seconds are then divided down to the requested unit. Because c is an
                    ' Integer, the quotient is rounded, e.g. "90 seconds" with interval MINUTES
                    ' gives 1.5, stored as 2. An unknown interval leaves the value in seconds.
                    Select Case interval
                        Case "SECONDS"
                        Case "MINUTES"
                            c = c / 60
                        Case "HOURS"
                            c = c / (60 * 60)
                        Case "DAYS"
                            c = c / (60 * 60 * 24)
                    End Select
                Else
                    c = 0
                End If
                result = c.ToString

            Case "system"
                ' Here value is a count of seconds, and the wording is picked by range: under 60
                ' stays in seconds, under 3600 gives minutes (90 gives "1.5 minutes"), under 86400
                ' gives hours with 3600 as "one hour", and larger counts give days with 86400 as
                ' "one day".
                c = Int(value)
                If c < 60 Then
                    result = value & " seconds"
                Else
                    If c < 3600 Then
                        If c / (60 * 60) = 1 Then
                            result = "an hour"
                        Else
                            result = (c / 60).ToString & " minutes"
                        End If
                    Else
                        If c < 86400 Then
                            If c / (60 * 60) = 1 Then
                                result = "one hour"
                            Else
                                result = (c / (60 * 60)).ToString & " hours"
                            End If
                        Else
                            If c / (60 * 60 * 24) = 1 Then
                                result = "one day"
                            Else
                                result = (c / (60 * 60 * 24)).ToString & " days"
                            End If
                        End If
                    End If
                End If
        End Select
        convert_scan_delay = result
    End Function

    ''' <summary>
    ''' Sends post_content as a UTF-8 body and returns the whole response text. If creating, sending
    ''' or reading fails, the exception is swallowed and the function returns Nothing.
    ''' </summary>
    Public Shared Function get_http_post_content(ByVal url As String, ByVal post_content As String)
        Try
            Dim request As WebRequest = WebRequest.Create(url)
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(post_content)
            request.Method = "POST"
            ' ContentLength comes from the encoded byte count, not the character count, and it
            ' must be set before the request stream is opened.
            request.ContentLength = bytes.Length
            Dim stream As Stream = request.GetRequestStream()
            stream.Write(bytes, 0, bytes.Length)
            stream.Close()

            stream = request.GetResponse().GetResponseStream
            ' Now read the response (the string)
            Dim Answer As StreamReader = New StreamReader(stream)
            Dim responseText As String = Answer.ReadToEnd()
            Answer.Close()
            stream.Close()

            get_http_post_content = responseText

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' For each event with a non-empty first cell, looks for a node whose cell 4, up to the first
    ''' "/", equals the event's cell 16 or cell 26. Events with no such node keep their row but have
    ''' one field cleared, chosen by the kind in cell 16. Cells are addressed column first, then
    ''' row.
    ''' </summary>
    Public Shared Sub remove_events_without_devices()
        Dim key_parameter As Integer
        Dim data(5) As String

        For index As Integer = ProjectInfo.Database.NodeTables.o_event_list.Rows.Count - 1 To 0 Step -1
            If ProjectInfo.Database.NodeTables.o_event_list(0, index).Value <> "" Then

                key_parameter = 0
                For r As Integer = 0 To ProjectInfo.Database.NodeTables.o_node_list.Rows.Count - 1
                    If ProjectInfo.Database.NodeTables.o_node_list(4, r).Value <> "" Then

                        data = ProjectInfo.Database.NodeTables.o_node_list(4, r).Value.Split("/")

                        Dim es As String = (ProjectInfo.Database.NodeTables.o_event_list(16, index).Value & "/" _
                            & data(0) & "/" & ProjectInfo.Database.NodeTables.o_event_list(26, index).Value & "/" _
                            & data(0))

                        If ProjectInfo.Database.NodeTables.o_event_list(16, index).Value = data(0) Then

                            ' A single match is enough: -1 marks the event as tied to a node and
                            ' ends the node scan.
                            key_parameter = -1
                            Exit For
                        End If

                        If ProjectInfo.Database.NodeTables.o_event_list(26, index).Value = data(0) Then

                            key_parameter = -1
                            Exit For
                        End If

                    End If

                Next

                If key_parameter = 0 Then

                    ' ALARM and COUNTER events lose cell 18 and FLAG events lose cell 28; other
                    ' kinds are left unchanged.
                    Select Case ProjectInfo.Database.NodeTables.o_event_list(16, index).Value

                        Case "ALARM"
                            ProjectInfo.Database.NodeTables.o_event_list(18, index).Value = ""

                        Case "FLAG"
                            ProjectInfo.Database.NodeTables.o_event_list(28, index).Value = ""

                        Case "COUNTER"
                            ProjectInfo.Database.NodeTables.o_event_list(18, index).Value = ""

                    End Select

                End If

            End If

        Next


    End Sub

End Class
