Imports System.IO
Imports System.Threading.Thread
Imports System.Threading
Imports System.ServiceProcess
Imports System.Management
Imports System.Net
Imports System.Drawing.Image
Imports System.Drawing.Imaging.ImageFormat
Imports System.IO.Path
Imports System.Runtime.InteropServices
Imports System.Configuration.Install
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Net.Sockets
Imports System.Data
Imports System.Text
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports XnaFan.ImageComparison

Imports System.Diagnostics
Imports System.Math
Imports System.Drawing
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Menu

Imports System.Security.AccessControl
Imports System.Security.Principal


Imports System.Data.SqlClient

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    Public CAMERA_ID As String

    Public mfg_name, model As String

    Public pantilt, motion, get_image_url As String
    Public move_up_start, move_up_stop As String
    Public move_down_start, move_down_stop As String
    Public move_left_start, move_left_stop As String
    Public move_right_start, move_right_stop As String

    Public motion_check, motion_set_value, motion_clear_value As String

    Public preset_count As String

    Public preset_go_1, preset_set_1 As String
    Public preset_go_2, preset_set_2 As String
    Public preset_go_3, preset_set_3 As String
    Public preset_go_4, preset_set_4 As String
    Public preset_go_5, preset_set_5 As String
    Public preset_go_6, preset_set_6 As String

    ' The form's level and the shared LOG_LEVEL that frm_main_Load sets are one value.
    Public Property log_level As String
        Get
            Return soltazo_public_variables.LOG_LEVEL
        End Get
        Set(value As String)
            soltazo_public_variables.LOG_LEVEL = value
        End Set
    End Property

    Public AUTH_METHOD As String


#Region "modular functions"

    ''' <summary>
    ''' Finds the first row of the device table whose manufacturer and model match, ignoring case.
    ''' It copies columns 2 to 28 into the ByRef outputs. If nothing matches, the outputs keep their
    ''' incoming values. An exception is logged and swallowed, and may leave the outputs partly
    ''' filled.
    ''' </summary>
    Public Sub get_camera_info(camera, mfg_name, model, ByRef pantilt, ByRef motion, ByRef get_image_url, ByRef move_up_start, ByRef move_up_stop, ByRef move_down_start, ByRef move_down_stop, ByRef move_left_start, ByRef move_left_stop, ByRef move_right_start, ByRef move_right_stop, ByRef motion_check, ByRef motion_set_value, ByRef motion_clear_value, ByRef preset_count, _
                           ByRef preset_go_1, ByRef preset_set_1, ByRef preset_go_2, ByRef preset_set_2, ByRef preset_go_3, ByRef preset_set_3, ByRef preset_go_4, ByRef preset_set_4, ByRef preset_go_5, ByRef preset_set_5, ByRef preset_go_6, ByRef preset_set_6)

        If log_level.ToString.ToUpper = "DEBUG" Then
            log("", "get_camera_info Begin")
        End If

        Try

            ' Rows are scanned in grid order, so for duplicate manufacturer and model rows only
            ' the first is used.
            For device_index As Integer = 0 To frm_settings.o_device_specification.Rows.Count - 1
                ' Rows with an empty manufacturer cell are skipped.
                If frm_settings.o_device_specification.Item(0, device_index).Value <> "" Then
                    Dim search_term_mfg As String = mfg_name.ToString.ToUpper & soltazo_public_variables.FIELD_DELIMITER & frm_settings.o_device_specification.Item(0, device_index).Value.ToString.ToUpper
                    If mfg_name.ToString.ToUpper = frm_settings.o_device_specification.Item(0, device_index).Value.ToString.ToUpper Then
                        Dim search_term_model As String = model.ToString.ToUpper & soltazo_public_variables.FIELD_DELIMITER & frm_settings.o_device_specification.Item(1, device_index).Value.ToString.ToUpper
                        If model.ToString.ToUpper = frm_settings.o_device_specification.Item(1, device_index).Value.ToString.ToUpper Then
                            ' Column positions are fixed: 0 manufacturer, 1 model, 2 pan/tilt, 3
                            ' motion, 4 image URL, 5 to 12 move start/stop pairs, 13 to 15 motion
                            ' commands, 16 preset count, 17 to 28 preset go/set pairs.
                            pantilt = frm_settings.o_device_specification.Item(2, device_index).Value
                            motion = frm_settings.o_device_specification.Item(3, device_index).Value
                            get_image_url = frm_settings.o_device_specification.Item(4, device_index).Value

                            move_up_start = frm_settings.o_device_specification.Item(5, device_index).Value
                            move_up_stop = frm_settings.o_device_specification.Item(6, device_index).Value
                            move_down_start = frm_settings.o_device_specification.Item(7, device_index).Value
                            move_down_stop = frm_settings.o_device_specification.Item(8, device_index).Value
                            move_left_start = frm_settings.o_device_specification.Item(9, device_index).Value
                            move_left_stop = frm_settings.o_device_specification.Item(10, device_index).Value
                            move_right_start = frm_settings.o_device_specification.Item(11, device_index).Value
                            move_right_stop = frm_settings.o_device_specification.Item(12, device_index).Value

                            motion_check = frm_settings.o_device_specification.Item(13, device_index).Value
                            motion_set_value = frm_settings.o_device_specification.Item(14, device_index).Value
                            motion_clear_value = frm_settings.o_device_specification.Item(15, device_index).Value

                            ' All six preset pairs are read whatever this count says.
                            preset_count = frm_settings.o_device_specification.Item(16, device_index).Value

                            preset_go_1 = frm_settings.o_device_specification.Item(17, device_index).Value
                            preset_set_1 = frm_settings.o_device_specification.Item(18, device_index).Value

                            preset_go_2 = frm_settings.o_device_specification.Item(19, device_index).Value
                            preset_set_2 = frm_settings.o_device_specification.Item(20, device_index).Value

                            preset_go_3 = frm_settings.o_device_specification.Item(21, device_index).Value
                            preset_set_3 = frm_settings.o_device_specification.Item(22, device_index).Value

                            preset_go_4 = frm_settings.o_device_specification.Item(23, device_index).Value
                            preset_set_4 = frm_settings.o_device_specification.Item(24, device_index).Value

                            preset_go_5 = frm_settings.o_device_specification.Item(25, device_index).Value
                            preset_set_5 = frm_settings.o_device_specification.Item(26, device_index).Value

                            preset_go_6 = frm_settings.o_device_specification.Item(27, device_index).Value
                            preset_set_6 = frm_settings.o_device_specification.Item(28, device_index).Value

                            Exit For
                        End If
                    End If
                End If
            Next

        Catch exp As Exception

            log("", "get_camera_info Error (")

        End Try

        If log_level.ToString.ToUpper = "DEBUG" Then
            log("", "get_camera_info End")
        End If

    End Sub


    ''' <summary>
    ''' Returns the response body as text, or "ERROR" if setup fails. When every attempt fails, the
    ''' result is Nothing, not "ERROR".
    ''' </summary>
    Public Function get_url_content(url As Object)

        Dim u_parts(9) As String

        Try
            Dim respHTML As String
            Dim username_password As String = ""

            If url.ToString.ToUpper.IndexOf("@") > -1 Then
                username_password = CType(url, String)
                ' "http://user:password@host/path" gives "user:password" and "http://host/path".
                username_password = username_password.Substring(username_password.ToString.ToUpper.IndexOf("://") + 3)
                username_password = username_password.Substring(0, username_password.ToString.ToUpper.IndexOf("@"))
                username_password = username_password.Replace("://", "")
                url = "http://" & url.Substring(url.ToString.ToUpper.IndexOf("@") + 1)
            End If

            ' Attempt 1 uses Basic and attempt 2 uses Digest. The first attempt that gets a
            ' response ends the loop.
            For i As Integer = 1 To 2

                ' Any failure is dropped here so the next scheme is tried. With a 4000 ms timeout,
                ' two failed attempts can take about eight seconds.
                Try

                    Dim req = CType(WebRequest.Create(url), HttpWebRequest)
                    req.Method = "GET"
                    req.Timeout = 4000


                    Dim auth_string As String

                    If i = 1 Then auth_string = "Basic"
                    If i = 2 Then auth_string = "Digest"


                    ' Once a scheme has worked, AUTH_METHOD overrides both attempts, so later
                    ' calls retry only that scheme.
                    If AUTH_METHOD <> "" Then
                        auth_string = AUTH_METHOD
                    End If

                    If Not username_password = "" Then
                        If auth_string = "Basic" Then

                            ' The Basic header value is Base64 of the UTF-8 bytes of "user:pass".
                            Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(username_password)
                            Dim temp As String = "Authorization: Basic " & Convert.ToBase64String(bytes) & vbCrLf
                            req.Headers.Add(temp)

                        ElseIf auth_string = "Digest" Then

                            ' u_parts(0) is the user name and u_parts(1) the password. If there is
                            ' no colon, the index throws and the inner catch moves on to the next
                            ' attempt.
                            u_parts = username_password.Split(":")

                            Dim myUri As New Uri(url)
                            Dim myWebRequest As HttpWebRequest = WebRequest.Create(myUri)
                            Dim myNetworkCredential As New NetworkCredential(u_parts(0), u_parts(1))
                            Dim myCredentialCache As New CredentialCache()
                            myCredentialCache.Add(myUri, "Digest", myNetworkCredential)
                            ' Credentials come from the cache keyed by this URI with the "Digest"
                            ' scheme.
                            req.PreAuthenticate = True
                            req.Credentials = myCredentialCache

                        End If
                    End If


                    Dim resp = CType(req.GetResponse(), HttpWebResponse)
                    ' Handles pending window messages before the body is read.
                    Application.DoEvents()

                    respHTML = New StreamReader(resp.GetResponseStream).ReadToEnd
                    resp.Close()
                    ' Remembers the scheme that got a response so later calls to any camera start
                    ' with it.
                    AUTH_METHOD = auth_string

                    Exit For

                Catch ee As Exception

                End Try


            Next
            Return respHTML

        Catch exp As Exception

            log("", "get_url_content Error (")
            Return "ERROR"

        End Try

    End Function

    ''' <summary>
    ''' Deletes update files, then the End statement after the branches terminates the whole
    ''' process.
    ''' </summary>
    Private Sub temp_file_cleanup(ByVal temp_file_to_delete)

        If log_level.ToString.ToUpper = "DEBUG" Then
            log("", "temp_file_cleanup Begin")
        End If

        Try

            ' Waits one second before any file is checked or deleted.
            Thread.Sleep(1000)

            ' With no argument, both fixed update files are removed.
            If temp_file_to_delete = "" Then
                ' delete temp database file if exists
                If Dir$(UPDATE_PATH & "UPDATE_COMMAND.txt") <> "" Then
                    ' Each deletion has its own Try, so a failed Kill is logged and the next file
                    ' is still attempted.
                    Try
                        Kill(UPDATE_PATH & "UPDATE_COMMAND.txt")
                    Catch exp As Exception
                        log("", "temp_file_cleanup sql file(")
                    End Try
                End If

                ' The file name uses the upper-cased camera ID with spaces turned into
                ' underscores. For example, "Cam 1" gives "temp_update_database_CAM_1.e.txt".
                If Dir$(UPDATE_PATH & "temp_update_database_" & CAMERA_ID.ToUpper.Replace(" ", "_") & ".e.txt") <> "" Then
                    Try
                        Kill(UPDATE_PATH & "temp_update_database_" & CAMERA_ID.ToUpper.Replace(" ", "_") & ".e.txt")
                    Catch exp As Exception
                        log("", "temp_file_cleanup zip file(")
                    End Try
                End If
            Else

                If temp_file_to_delete.ToUpper = "System.String[]" Then

                    Try
                        If Dir$(UPDATE_PATH & "UPDATE_COMMAND.txt") <> "" Then
                            Try
                                Kill(UPDATE_PATH & "UPDATE_COMMAND.txt")
                            Catch exp As Exception
                                log("", "temp_file_cleanup types(StrConv(UPDATE_PATH & temp_file_to_delete(1), vbUnicode))(")
                            End Try
                        End If
                    Catch exp As Exception
                        log("", "")
                    End Try

                    If Dir$(temp_file_to_delete) <> "" Then
                    End If

                End If

                ' A path ending in this camera's ".e.txt" suffix removes the camera's update file
                ' and then the given path itself.
                If temp_file_to_delete.ToUpper.IndexOf("" & CAMERA_ID.ToUpper.Replace(" ", "_") & ".e.txt") > -1 Then

                    Try
                        If Dir$(UPDATE_PATH & "temp_update_database_" & CAMERA_ID.ToUpper.Replace(" ", "_") & ".e.txt") <> "" Then
                            Try
                                Kill(UPDATE_PATH & "temp_update_database_" & CAMERA_ID.ToUpper.Replace(" ", "_") & ".e.txt")
                            Catch exp As Exception
                                log("", "temp_file_cleanup types(UPDATE_PATH & temp_file_to_delete(1))(")
                            End Try
                        End If
                    Catch exp As Exception
                        log("", "")
                    End Try

                    ' Deletes the exact path that was passed in, after the update folder copy.
                    If Dir$(temp_file_to_delete) <> "" Then
                        Try
                            Kill(temp_file_to_delete)
                        Catch exp As Exception
                            log("", "temp_file_cleanup unzip file(")
                        End Try
                    End If

                End If

            End If

            End

        Catch exp As Exception

            log("", "temp_file_cleanup Error (")

        End Try

        If log_level.ToString.ToUpper = "DEBUG" Then
            log("", "temp_file_cleanup End")
        End If

    End Sub

#End Region

End Class
