Imports System.IO
Imports System.Net
Imports System.Xml

' The members frm_main calls that no file holds, written from their callers.
Partial Public Class frm_main

    ' The three XML files frm_main_Load names, and the per-device image folder it makes.
    Public devices_xml, camera_xml, config_xml As String
    Public image_temp_folder As String

    ''' <summary>
    ''' Loads the node grid from devices_xml: one row per CONFIG element, its child elements in
    ''' column order (column 12 the camera id, 47/48 make and model, 15 the last scan, 54 the
    ''' interval in seconds).
    ''' </summary>
    Friend Sub read_device_xml()
        read_grid_xml(devices_xml, "CONFIG", frm_Data.o_node_list)
    End Sub

    ''' <summary>
    ''' Loads the camera layouts from camera_xml: one row per o_device_specification element, its
    ''' child elements in the column order get_camera_info reads (make, model, pan/tilt, ...).
    ''' </summary>
    Friend Sub read_device_specification_xml()
        read_grid_xml(camera_xml, "o_device_specification", frm_Data.o_device_specification)
    End Sub

    Private Sub read_grid_xml(ByVal xml_file As String, ByVal tag As String, ByVal grid As DataGridView)
        grid.Rows.Clear()
        Try
            Dim xml_document As New XmlDocument
            xml_document.Load(xml_file)
            For Each node As XmlNode In xml_document.GetElementsByTagName(tag)
                Dim fields As XmlNodeList = node.SelectNodes("*")
                Dim values(grid.Columns.Count - 1) As Object
                For i As Integer = 0 To Math.Min(fields.Count, values.Length) - 1
                    values(i) = fields.Item(i).InnerText
                Next
                grid.Rows.Add(values)
            Next
        Catch ex As Exception
            log("", "reading " & xml_file & " failed: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the log level (the form's and the shared LOG_LEVEL) from the LOG_LEVEL element of
    ''' config_xml. Without the file the level stays as it was.
    ''' </summary>
    Friend Sub read_configuration_xml()
        Try
            Dim xml_document As New XmlDocument
            xml_document.Load(config_xml)
            For Each node As XmlNode In xml_document.GetElementsByTagName("LOG_LEVEL")
                log_level = node.InnerText
            Next
        Catch ex As Exception
            log("", "reading " & config_xml & " failed: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' HTTP GET of the snapshot at url into folder (under file_name, or the url's own file name).
    ''' Returns the saved file's path; when the download fails, the same path with no file there
    ''' (a partial one is removed), so the caller's Dir test fails. User and password in the url
    ''' answer a Basic or Digest challenge.
    ''' </summary>
    Friend Function download_image(ByVal url As String, ByVal folder As String, ByVal file_name As String) As String
        Dim destination As String = Path.Combine(folder, If(file_name = "", "snapshot.jpg", file_name))
        Try
            Dim address As New Uri(url)
            If file_name = "" AndAlso Path.GetFileName(address.AbsolutePath) <> "" Then destination = Path.Combine(folder, Path.GetFileName(address.AbsolutePath))
            Dim req = CType(WebRequest.Create(address), HttpWebRequest)
            req.Timeout = 4000
            If address.UserInfo <> "" Then
                Dim user_password() As String = Uri.UnescapeDataString(address.UserInfo).Split(":"c)
                req.Credentials = New NetworkCredential(user_password(0), If(user_password.Length > 1, user_password(1), ""))
            End If
            Using resp = req.GetResponse(), body = resp.GetResponseStream(), saved = File.Create(destination)
                body.CopyTo(saved)
            End Using
            Return destination
        Catch ex As Exception
            log("", "download_image " & url & " failed: " & ex.Message)
            If File.Exists(destination) Then File.Delete(destination)
            Return destination
        End Try
    End Function

    ''' <summary>
    ''' True when the two images match: below the first remove_line pixel rows (the camera's text
    ''' line), each image is scaled to 16 x 16 grey cells, and no cell of one differs from the same
    ''' cell of the other by more than threshold grey levels.
    ''' </summary>
    Friend Function compare_images(ByVal image_1 As String, ByVal image_2 As String, ByVal threshold As Integer, ByVal remove_line As Object) As Boolean
        Dim cells_1() As Integer = grey_cells(image_1, CInt(Val(remove_line)))
        Dim cells_2() As Integer = grey_cells(image_2, CInt(Val(remove_line)))
        For i As Integer = 0 To cells_1.Length - 1
            If Math.Abs(cells_1(i) - cells_2(i)) > threshold Then Return False
        Next
        Return True
    End Function

    Private Shared Function grey_cells(ByVal image_file As String, ByVal remove_line As Integer) As Integer()
        Dim cells(255) As Integer
        Using source As New Bitmap(image_file), small As New Bitmap(16, 16)
            Dim top As Integer = Math.Min(Math.Max(remove_line, 0), source.Height - 1)
            Using g As Graphics = Graphics.FromImage(small)
                g.DrawImage(source, New Rectangle(0, 0, 16, 16), New Rectangle(0, top, source.Width, source.Height - top), GraphicsUnit.Pixel)
            End Using
            For y As Integer = 0 To 15
                For x As Integer = 0 To 15
                    Dim c As Color = small.GetPixel(x, y)
                    cells(y * 16 + x) = CInt(c.R * 0.3 + c.G * 0.59 + c.B * 0.11)
                Next
            Next
        End Using
        Return cells
    End Function

    ' Sets the scan timer going; each tick runs scan_camera.
    Private Sub start_main_scan()
        t_scan_camera.Enabled = True
    End Sub

    ''' <summary>
    ''' Creates the marker file holding the time as text. The file's existence is the flag and its
    ''' write time its age.
    ''' </summary>
    Friend Sub save_update_file(ByVal time_stamp As Date, ByVal file_path As String)
        File.WriteAllText(file_path, time_stamp.ToString())
    End Sub

    ' Writes the connection string the programs are to use into the update folder, so each start
    ' resets it.
    Private Sub save_connectionstring_file(ByVal connection_string As String)
        common_file.save_generic_file(connection_string, "connectionstring.txt", UPDATE_PATH, "write")
    End Sub

    ' Ends a running update: removes the update files and ends the process (temp_file_cleanup).
    Private Sub stop_update_in_progress(ByVal temp_file_to_delete As String)
        temp_file_cleanup(temp_file_to_delete)
    End Sub

    ' Asks for an update by writing the update command file that temp_file_cleanup removes.
    Private Sub run_update(ByVal update_command As String)
        save_update_file(Now, UPDATE_PATH & "UPDATE_COMMAND.txt")
    End Sub

End Class
