' Runs an endless polling loop over the rows of frm_nodes.o_node_list. For each node whose update
' interval has passed, it gets a current image (downloaded, or one of five test images) and
' compares it with the previous one through compare_images. From that result it writes or deletes
' the node's _lock, _changed and _unchanged text files in UPDATE_PATH. Column 15 of each row holds
' the last run time that decides whether the node is due, and it is written back after a fetch.
' The loop pauses while STOP.txt exists, and the program ends whenever the service status check
' does not return "development"; file_name is overwritten at each step as a progress label and
' passed to log when an exception is caught.
Imports System.Data.SqlClient
Imports System.ServiceProcess
Imports System.Net
Imports System.Net.Mail
Imports System.Xml
Imports System.Configuration

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The While loop has no exit test, so the method leaves only through the End statements, which
    ''' stop the program, or through an exception that reaches the outermost catch, after which the
    ''' closing debug log runs. Failures for a single node are caught inside the loop and do not
    ''' stop it.
    ''' </summary>
    Private Sub monitor_ftp_folder()

        ' Holds the path of the image obtained for a node. It is declared at method level and not
        ' reset per node, so it carries its last assigned value into later rows and passes.
        Dim source_image As String
        Dim run_mode As String
        ' Holds a short label, not a file name. It is overwritten before each step, and the catch
        ' blocks pass it as the first argument to log so an error shows the last step reached.
        Dim file_name As String
        ' Declared at method level and starts at 0. It is reset to 0 for each compared row and
        ' changes only for SNAP/SUN and SNAP/FFT rows.
        Dim leway As Integer

        ' Every debug trace in this method is guarded this way, comparing log_level as upper-case
        ' text with "DEBUG". At other levels only the unguarded log calls produce output.
        If log_level.ToString.ToUpper = "DEBUG" Then log(, "START monitor_ftp_folder")
        Try

            ' Each pass either sweeps every node row once or, while STOP.txt exists, just sleeps
            ' for one second.
            While 1 = 1

                ' Creating STOP.txt in UPDATE_PATH pauses monitoring without ending the program.
                ' Deleting it resumes the node checks on the next pass.
                If System.IO.File.Exists(UPDATE_PATH & "STOP.txt") = False Then

                    ' Lets pending window messages be handled between passes. The many DoEvents
                    ' calls below serve the same purpose inside this long-running loop.
                    Application.DoEvents()

                    ' Anything thrown in this pass that the inner handlers do not catch is logged
                    ' with the tag "y", and the While loop continues with the next pass.
                    Try
                        ' Set to 0 at the start of each sweep and tested after it to decide
                        ' whether stop_update_in_progress is called.
                        Dim run_finished As Integer
                        Dim temp_filename As String
                        Dim final_file As String
                        Dim update_folder As String
                        ' -1 when compare_images returned True for the node, 0 on every other
                        ' path. It chooses which flag files are written once the lock check allows
                        ' it, and each path that reaches the flag logic assigns it first.
                        Dim new_extract_filename As Integer
                        ' Reused for two decisions per node: first whether a snap file is present
                        ' in UPDATE_PATH, later whether the node's lock file permits flag changes.
                        ' -1 means yes and 0 means no.
                        Dim current_run As Integer
                        Dim node_file As String
                        Dim node_file_root As String
                        Dim dt_val As Date
                        ' Seconds since the node's recorded run time in column 15, or 9999 when
                        ' that cell is empty.
                        Dim update_file_age As Integer
                        Dim threshold As String
                        Dim server_name As String

                        ' With a debugger attached the status query is skipped and the development
                        ' path is forced. Otherwise the status string returned for ALERT_SERVICE
                        ' must equal "development" for monitoring to go on.
                        If Debugger.IsAttached = True Then
                            server_name = "development"
                        Else
                            server_name = get_service_status(ALERT_SERVICE)
                        End If
                        If log_level.ToString.ToUpper = "DEBUG" Then log(, "server_name: " & server_name)
                        ' Any other status ends the process through the End in the Else branch
                        ' after logging "END PROGRAM 1", so this comparison decides whether the
                        ' application keeps running at all.
                        If server_name = "development" Then
                            'monitor gui only
                            Application.DoEvents()
                            If log_level.ToString.ToUpper = "DEBUG" Then log(, "get files from database")
                            ' Seeds the progress label before the first step so the catch below
                            ' always has a value to log.
                            file_name = "ABCD"
                            ' A failure that escapes the per-node handler is logged with the
                            ' prefix "x" and abandons the rest of this sweep. The next pass starts
                            ' again from the first row.
                            Try
                                If log_level.ToString.ToUpper = "DEBUG" Then log(, "get files from database: " & frm_nodes.o_node_list.Rows.Count)
                                Application.DoEvents()

                                Dim rnd_value As Integer

                                '╔══════════════════════╗
                                '║      file check      ║
                                '╚══════════════════════╝
                                run_finished = 0
                                ' Cells are read as (column, row). Columns 0 and 49 must be
                                ' non-empty for a row to be handled, 12 gives the node id, 15 the
                                ' last run time, 54 the interval in seconds, 61 the image source
                                ' mode, 27 and 13 the leeway category, and 52 a value passed to
                                ' compare_images.
                                For i As Integer = 0 To frm_nodes.o_node_list.Rows.Count - 1
                                    file_name = "looping through node list"
                                    Application.DoEvents()
                                    If frm_nodes.o_node_list(0, i).Value <> "" Then
                                        file_name = "check 2"
                                        If log_level.ToString.ToUpper = "DEBUG" Then log(, "using node")
                                        If frm_nodes.o_node_list(49, i).Value <> "" Then
                                            file_name = "calculating file age 1"
                                            If log_level.ToString.ToUpper = "DEBUG" Then log(, "calculating file age")
                                            file_name = "setting local run time"
                                            Dim dt_file As String = frm_nodes.o_node_list(15, i).Value
                                            file_name = "setting local run time 1"

                                            ' An empty column 15 gives an age of 9999 seconds,
                                            ' which exceeds any interval below 9999 and makes the
                                            ' row due at once.
                                            If dt_file <> "" Then
                                                file_name = "setting local run time 2"
                                                If log_level.ToString.ToUpper = "DEBUG" Then log(, "local timestamp: " & frm_nodes.o_node_list(15, i).Value)
                                                ' The cell text is parsed to a Date, formatted as a
                                                ' general date and parsed again, so dt_val is a Date
                                                ' that DateDiff can measure against Now.
                                                dt_val = CDate(FormatDateTime(CDate(frm_nodes.o_node_list(15, i).Value), DateFormat.GeneralDate))
                                                file_name = "setting local run time 3"
                                                ' DateDiff counts whole seconds from dt_val to Now.
                                                ' For example, a run time of 10:00:00 checked at
                                                ' 10:02:05 gives 125.
                                                update_file_age = DateDiff(DateInterval.Second, dt_val, Now())
                                            Else
                                                file_name = "setting run time 0"
                                                update_file_age = 9999
                                            End If

                                            file_name = "check file ages"
                                            threshold = frm_nodes.o_node_list(54, i).Value
                                            If log_level.ToString.ToUpper = "DEBUG" Then log(, "node update interval: " & threshold)

                                            ' The interval cell is converted implicitly for this
                                            ' comparison. An age of 125 with an interval of 60
                                            ' makes the row due, while an age of 45 with the same
                                            ' interval skips it until a later pass. A cell that
                                            ' cannot convert to a number throws, and the sweep
                                            ' handler catches it.
                                            If update_file_age > frm_nodes.o_node_list(54, i).Value Then
                                                If log_level.ToString.ToUpper = "DEBUG" Then log(, "node update interval exceeded")
                                                ' File names come from the column 12 id. With id
                                                ' "node3", UPDATE_PATH is checked for snap_node3.jpg
                                                ' and snap_node3_root.jpg, and image_temp_folder
                                                ' holds current_image_node3.jpg and
                                                ' previous_image_node3.jpg.
                                                node_file = "snap_" & frm_nodes.o_node_list(12, i).Value & ".jpg"
                                                node_file_root = "snap_" & frm_nodes.o_node_list(12, i).Value & "_root.jpg"
                                                temp_filename = image_temp_folder & "\current_image_" & frm_nodes.o_node_list(12, i).Value & ".jpg"
                                                final_file = image_temp_folder & "\previous_image_" & frm_nodes.o_node_list(12, i).Value & ".jpg"
                                                Application.DoEvents()

                                                ' current_run becomes -1 if either snap file exists.
                                                ' When neither exists, the ElseIf at the end of this
                                                ' block only refreshes the current image from the
                                                ' config file.
                                                current_run = 0
                                                If Dir(UPDATE_PATH & "\" & node_file, FileAttribute.Normal) <> "" Or Dir(UPDATE_PATH & "\" & node_file_root, FileAttribute.Normal) <> "" Then current_run = -1

                                                ' On a host whose DNS name equals this literal, the
                                                ' snap-file test is overridden and every due row
                                                ' takes the processing path.
                                                If Dns.GetHostName.ToUpper = "WORKSTATION01.EXAMPLE" Then
                                                    current_run = -1
                                                End If

                                                If current_run = -1 Then
                                                    If log_level.ToString.ToUpper = "DEBUG" Then log(, "MONITOR: check node: " & i.ToString)

                                                    ' The fetch-and-compare runs only when snap_<id>.jpg
                                                    ' is absent, which here means only the root file
                                                    ' exists or the host override applied. When
                                                    ' snap_<id>.jpg is present, the Else branch below
                                                    ' instead replaces the current image with
                                                    ' no_image.jpg.
                                                    If Dir(UPDATE_PATH & "\" & node_file, FileAttribute.Normal) = "" Then

                                                        If log_level.ToString.ToUpper = "DEBUG" Then log(, "skip - image not recevied from node: " & frm_nodes.o_node_list(49, i).Value)

                                                        ' The status is checked again for each node. A
                                                        ' status change during a sweep therefore stops the
                                                        ' program at the End in the Else branch before this
                                                        ' node is processed.
                                                        If System.Diagnostics.Debugger.IsAttached = True Then
                                                            server_name = "development"
                                                        Else
                                                            server_name = get_service_status(ALERT_SERVICE)
                                                        End If

                                                        Application.DoEvents()
                                                        If log_level.ToString.ToUpper = "DEBUG" Then log(, "server_status: " & server_name)

                                                        If server_name = "development" Then
                                                            If log_level.ToString.ToUpper = "DEBUG" Then log(, "SERVER_STATUS is 'up'")
                                                            ' Errors for this node are logged with the last
                                                            ' progress label and the "NODE:" text, and the sweep
                                                            ' then moves on to the next row.
                                                            Try
                                                                file_name = "work out whether to run or not 4"
                                                                If log_level.ToString.ToUpper = "DEBUG" Then log(, "file_name: " & file_name)

                                                                If log_level.ToString.ToUpper = "DEBUG" Then log(, "work out whether to run or not " & frm_nodes.o_node_list(0, i).Value & " " & frm_nodes.o_node_list(11, i).Value)

                                                                ' Repeats the column 0 test already made when the
                                                                ' row was entered.
                                                                If frm_nodes.o_node_list(0, i).Value <> "" Then
                                                                    ' Before a new image is obtained, the existing
                                                                    ' current image is copied over the previous one.
                                                                    ' After the fetch, previous_image holds the last
                                                                    ' pass's image and current_image holds the new one.
                                                                    If Dir(temp_filename, FileAttribute.Normal) <> "" Then
                                                                        FileCopy(temp_filename, final_file)
                                                                        If log_level.ToString.ToUpper = "DEBUG" Then log(, "current image copied to previous image")
                                                                    End If

                                                                    file_name = "file and form check"
                                                                    If log_level.ToString.ToUpper = "DEBUG" Then log(, "file and form check: " & file_name)

                                                                    If log_level.ToString.ToUpper = "DEBUG" Then log(, "get image for node: " & frm_nodes.o_node_list(0, i).Value & " started")

                                                                    ' When column 61 equals "LIVE", the image is
                                                                    ' downloaded from get_image_url into
                                                                    ' image_temp_folder and the returned path is used.
                                                                    ' Any other value picks one of five test images from
                                                                    ' APPLICATION_XML_FILE_PATH.
                                                                    If frm_nodes.o_node_list(61, i).Value = "LIVE" Then
                                                                        source_image = download_image(get_image_url, image_temp_folder, "")
                                                                    Else
                                                                        ' The value is mapped into five bands of 20. For
                                                                        ' example, 1 to 20 selects test_image_1, 21 to 40
                                                                        ' selects test_image_2, and 47 selects test_image_3.
                                                                        rnd_value = common_osl.RND.Next(1, 100)
                                                                        If rnd_value > 0 And rnd_value < 21 Then
                                                                            source_image = APPLICATION_XML_FILE_PATH & "test_image_1.jpg"
                                                                        End If
                                                                        If rnd_value > 20 And rnd_value < 41 Then
                                                                            source_image = APPLICATION_XML_FILE_PATH & "test_image_2.jpg"
                                                                        End If
                                                                        If rnd_value > 40 And rnd_value < 61 Then
                                                                            source_image = APPLICATION_XML_FILE_PATH & "test_image_3.jpg"
                                                                        End If
                                                                        If rnd_value > 60 And rnd_value < 81 Then
                                                                            source_image = APPLICATION_XML_FILE_PATH & "test_image_4.jpg"
                                                                        End If
                                                                        If rnd_value > 80 And rnd_value < 101 Then
                                                                            source_image = APPLICATION_XML_FILE_PATH & "test_image_5.jpg"
                                                                        End If
                                                                    End If

                                                                    Application.DoEvents()
                                                                    ' Everything up to the write-back of column 15 runs
                                                                    ' only when the source image exists. Otherwise the
                                                                    ' Else branch removes the current image and marks
                                                                    ' the node unchanged.
                                                                    If Dir(source_image, FileAttribute.Normal) <> "" Then
                                                                        file_name = "end of file stuff"
                                                                        If source_image <> "" Then
                                                                            If log_level.ToString.ToUpper = "DEBUG" Then log(, "copy image: " & System.IO.Path.GetFileName(source_image))
                                                                            Try
                                                                                ' A failed copy is passed on to the node's catch
                                                                                ' block, so the checks below do not run on whatever
                                                                                ' the node's current image already holds.
                                                                                FileCopy(source_image, temp_filename)
                                                                            Catch ex As Exception
                                                                                If log_level.ToString.ToUpper = "DEBUG" Then log(, "image copy failed")
                                                                                Throw
                                                                            End Try
                                                                        End If
                                                                        Application.DoEvents()

                                                                        file_name = "no file found"
                                                                        If log_level.ToString.ToUpper = "DEBUG" Then log(, "file_name: " & file_name)

                                                                        ' The comparison needs both images. If either is
                                                                        ' missing, new_extract_filename is 0 and the node
                                                                        ' reaches the flag logic as not matched.
                                                                        If Dir(temp_filename, FileAttribute.Normal) <> "" And Dir(final_file, FileAttribute.Normal) <> "" Then
                                                                            file_name = "work out whether to run or not 5"
                                                                            If log_level.ToString.ToUpper = "DEBUG" Then log(, "file_name: " & file_name)
                                                                            ' A current image whose write time equals the config
                                                                            ' file's is treated as the placeholder copied from
                                                                            ' the config file. It is not compared, and the
                                                                            ' result is 0.
                                                                            If System.DateTime.Compare(System.IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & CONFIG_FILE_NAME), System.IO.File.GetLastWriteTime(temp_filename)) <> 0 Then

                                                                                file_name = "end of file stuff 2"
                                                                                If log_level.ToString.ToUpper = "DEBUG" Then log(, "file_name: " & file_name)

                                                                                threshold = System.IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & CONFIG_FILE_NAME) & "...................." & System.IO.File.GetLastWriteTime(final_file)

                                                                                ' Applies the same placeholder test to the previous
                                                                                ' image. If the previous image is the placeholder,
                                                                                ' no comparison is made.
                                                                                If System.DateTime.Compare(System.IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & CONFIG_FILE_NAME), System.IO.File.GetLastWriteTime(final_file)) <> 0 Then
                                                                                    file_name = "file time"
                                                                                    If log_level.ToString.ToUpper = "DEBUG" Then log(, "file time: " & file_name)
                                                                                    Dim this_file_time_diff As Integer
                                                                                    ' DateDiff(Second, a, b) is b minus a, so this is
                                                                                    ' the previous image's write time minus the current
                                                                                    ' image's. It is negative when the current image was
                                                                                    ' written later.
                                                                                    this_file_time_diff = DateDiff(DateInterval.Second, System.IO.File.GetLastWriteTime(temp_filename), System.IO.File.GetLastWriteTime(final_file))
                                                                                    Application.DoEvents()
                                                                                    threshold = frm_nodes.o_node_list(27, i).Value.ToString.ToUpper & "      -      " & frm_nodes.o_node_list(13, i).Value.ToString.ToUpper
                                                                                    leway = 0
                                                                                    ' Suppose the current image was written 10 s after
                                                                                    ' the previous one, giving -10. With leeway 0 this
                                                                                    ' fails the test below and compare_images is
                                                                                    ' skipped. A SNAP/SUN row's leeway of -15 lets it
                                                                                    ' pass, but a 20 s gap (-20) still fails.
                                                                                    If frm_nodes.o_node_list(27, i).Value.ToString.ToUpper = "SNAP" And frm_nodes.o_node_list(13, i).Value.ToString.ToUpper = "SUN" Then leway = -15
                                                                                    ' For SNAP/FFT the leeway of -9999 admits any gap
                                                                                    ' shorter than 9999 seconds, so these rows are
                                                                                    ' compared in nearly every case.
                                                                                    If frm_nodes.o_node_list(27, i).Value.ToString.ToUpper = "SNAP" And frm_nodes.o_node_list(13, i).Value.ToString.ToUpper = "FFT" Then leway = -9999
                                                                                    Application.DoEvents()

                                                                                    ' Only a difference strictly above the leeway leads
                                                                                    ' to compare_images. An equal value fails, so with
                                                                                    ' leeway 0 two images written in the same second are
                                                                                    ' not compared.
                                                                                    If this_file_time_diff > leway Then
                                                                                        file_name = "file time: A"
                                                                                        If log_level.ToString.ToUpper = "DEBUG" Then log(, "file time: A: " & file_name & " remove line: " & frm_nodes.o_node_list(52, i).Value)
                                                                                        Application.DoEvents()
                                                                                        ' compare_images receives both paths, the value 5
                                                                                        ' and the column 52 value. Its Boolean result
                                                                                        ' becomes -1 or 0 in new_extract_filename.
                                                                                        If compare_images(temp_filename, final_file, 5, frm_nodes.o_node_list(52, i).Value) = True Then
                                                                                            new_extract_filename = -1
                                                                                            If log_level.ToString.ToUpper = "DEBUG" Then log(, "file returned true")
                                                                                        Else
                                                                                            new_extract_filename = 0
                                                                                            If log_level.ToString.ToUpper = "DEBUG" Then log(, "file returned false")
                                                                                        End If
                                                                                        Application.DoEvents()
                                                                                        file_name = "file time: B"
                                                                                        If log_level.ToString.ToUpper = "DEBUG" Then log(, "file time: B: " & file_name)
                                                                                    Else
                                                                                        new_extract_filename = 0
                                                                                        If log_level.ToString.ToUpper = "DEBUG" Then log(, "Set flag to false to keep running: appended node is older than root node")
                                                                                    End If
                                                                                    file_name = "file time: X"
                                                                                    If log_level.ToString.ToUpper = "DEBUG" Then log(, "file time: X: " & file_name)
                                                                                Else
                                                                                    new_extract_filename = 0
                                                                                    If log_level.ToString.ToUpper = "DEBUG" Then log(, "file time is same")
                                                                                End If
                                                                            Else
                                                                                new_extract_filename = 0
                                                                                file_name = "File has already been copied before"
                                                                                If log_level.ToString.ToUpper = "DEBUG" Then log(, "file_name: " & file_name)
                                                                            End If
                                                                            Application.DoEvents()
                                                                        Else
                                                                            new_extract_filename = 0
                                                                            file_name = "FILE NOT FOUND"
                                                                            If log_level.ToString.ToUpper = "DEBUG" Then log(, "file_name: " & file_name)
                                                                        End If
                                                                        file_name = "XXX"
                                                                        If log_level.ToString.ToUpper = "DEBUG" Then log(, "file_name: " & file_name)

                                                                        Application.DoEvents()
                                                                        update_folder = UPDATE_PATH & "\" & frm_nodes.o_node_list(12, i).Value.Replace("node", "0.0.0.0") & "_lock.txt"

                                                                        ' current_run is reused here. It is -1 when no lock
                                                                        ' file exists and is also set to -1 below when a
                                                                        ' stale lock is removed. It stays 0 when a recent
                                                                        ' lock exists.
                                                                        current_run = 0
                                                                        If Dir(update_folder, FileAttribute.Normal) = "" Then
                                                                            current_run = -1
                                                                            If log_level.ToString.ToUpper = "DEBUG" Then log(, "Update file not found")
                                                                        End If

                                                                        If Dir(update_folder, FileAttribute.Normal) <> "" Then
                                                                            If log_level.ToString.ToUpper = "DEBUG" Then log(, "lock file found")
                                                                            'remove lock file if too old
                                                                            ' DateDiff from Now to a past write time is
                                                                            ' negative. A lock written 45 s ago gives -45 and is
                                                                            ' removed. One written 20 s ago gives -20 and is
                                                                            ' kept, and it then blocks the flag updates below
                                                                            ' for this pass.
                                                                            If DateDiff(DateInterval.Second, Now, System.IO.File.GetLastWriteTime(update_folder)) < -30 Then
                                                                                Kill(update_folder)
                                                                                If log_level.ToString.ToUpper = "DEBUG" Then log(, "lock file too old and removed")
                                                                                ' Setting -1 after removing a stale lock lets this
                                                                                ' pass update the flags as if no lock had existed.
                                                                                current_run = -1
                                                                            Else
                                                                                If log_level.ToString.ToUpper = "DEBUG" Then log(, "lock file in date range")
                                                                            End If
                                                                        End If

                                                                        Application.DoEvents()
                                                                        If log_level.ToString.ToUpper = "DEBUG" Then log(, "current_run checked")

                                                                        ' When a recent lock is present neither branch runs,
                                                                        ' so the flag files keep their state for this pass.
                                                                        ' Column 15 is still updated below.
                                                                        If current_run = -1 Then
                                                                            If log_level.ToString.ToUpper = "DEBUG" Then log(, "current_run is 'running' ")
                                                                            ' A True comparison leaves the node locked with both
                                                                            ' change markers cleared: the lock file is written
                                                                            ' if absent, then _changed and _unchanged are
                                                                            ' deleted.
                                                                            If new_extract_filename = -1 Then
                                                                                If log_level.ToString.ToUpper = "DEBUG" Then log(, "new_extract_filename is 'running' ")
                                                                                file_name = "checking file 3"
                                                                                If log_level.ToString.ToUpper = "DEBUG" Then log(, "file_name: " & file_name)
                                                                                update_folder = UPDATE_PATH & "\" & frm_nodes.o_node_list(12, i).Value.Replace("node", "0.0.0.0") & "_lock.txt"
                                                                                If Dir(update_folder, FileAttribute.Normal) = "" Then
                                                                                    ' save_update_file receives the current time and the
                                                                                    ' lock path. The new lock counts as recent for 30
                                                                                    ' seconds, and during that time later passes leave
                                                                                    ' this node's flags as they are.
                                                                                    Call save_update_file(Now, update_folder)
                                                                                End If
                                                                                Application.DoEvents()
                                                                                file_name = "delete lock file"
                                                                                ' Once the lock is written, both change markers are
                                                                                ' removed, so a locked node has neither _changed nor
                                                                                ' _unchanged.
                                                                                update_folder = UPDATE_PATH & "\" & frm_nodes.o_node_list(12, i).Value.Replace("node", "0.0.0.0") & "_changed.txt"
                                                                                If Dir(update_folder, FileAttribute.Normal) <> "" Then
                                                                                    Kill(update_folder)
                                                                                End If
                                                                                file_name = "lock file deleted"
                                                                                update_folder = UPDATE_PATH & "\" & frm_nodes.o_node_list(12, i).Value.Replace("node", "0.0.0.0") & "_unchanged.txt"
                                                                                If Dir(update_folder, FileAttribute.Normal) <> "" Then
                                                                                    Kill(update_folder)
                                                                                End If
                                                                                file_name = "lock file 2 deleted"
                                                                            Else
                                                                                ' A False result, or a comparison that was skipped,
                                                                                ' removes the lock first and then sets exactly one
                                                                                ' of _changed and _unchanged.
                                                                                file_name = "MONITOR:  new_extract_filename = 0"
                                                                                Application.DoEvents()
                                                                                update_folder = UPDATE_PATH & "\" & frm_nodes.o_node_list(12, i).Value.Replace("node", "0.0.0.0") & "_lock.txt"
                                                                                file_name = "checking file 4"
                                                                                If Dir(update_folder, FileAttribute.Normal) <> "" Then
                                                                                    Kill(update_folder)
                                                                                End If
                                                                                file_name = "checking file 5"
                                                                                ' When run_mode is not "OFF", the flag that gets
                                                                                ' written depends on source_image. When it is "OFF",
                                                                                ' the lock and _changed are removed and _unchanged
                                                                                ' is written.
                                                                                If run_mode <> "OFF" Then
                                                                                    file_name = "checking file 6"
                                                                                    ' A failure while setting these flags is logged
                                                                                    ' without the exception and does not reach the node
                                                                                    ' handler, so the column 15 update below still
                                                                                    ' happens.
                                                                                    Try
                                                                                        file_name = "set flags"
                                                                                        ' A non-empty source_image writes _changed and
                                                                                        ' removes _unchanged. An empty one removes _changed
                                                                                        ' and writes _unchanged.
                                                                                        If source_image <> "" Then
                                                                                            file_name = "set flags 1"
                                                                                            update_folder = UPDATE_PATH & "\" & frm_nodes.o_node_list(12, i).Value.Replace("node", "0.0.0.0") & "_changed.txt"
                                                                                            If Dir(update_folder, FileAttribute.Normal) = "" Then
                                                                                                Call save_update_file(Now, update_folder)
                                                                                            End If
                                                                                            file_name = "set flags 2"
                                                                                            update_folder = UPDATE_PATH & "\" & frm_nodes.o_node_list(12, i).Value.Replace("node", "0.0.0.0") & "_unchanged.txt"
                                                                                            If Dir(update_folder, FileAttribute.Normal) <> "" Then
                                                                                                Kill(update_folder)
                                                                                            End If
                                                                                            file_name = "set flags 3"
                                                                                            Application.DoEvents()
                                                                                        Else
                                                                                            file_name = "set flags 4"
                                                                                            update_folder = UPDATE_PATH & "\" & frm_nodes.o_node_list(12, i).Value.Replace("node", "0.0.0.0") & "_changed.txt"
                                                                                            file_name = "set flags 5"
                                                                                            If Dir(update_folder, FileAttribute.Normal) <> "" Then
                                                                                                Kill(update_folder)
                                                                                            End If
                                                                                            file_name = "set flags 6"
                                                                                            update_folder = UPDATE_PATH & "\" & frm_nodes.o_node_list(12, i).Value.Replace("node", "0.0.0.0") & "_unchanged.txt"
                                                                                            file_name = "set flags 7"
                                                                                            If Dir(update_folder, FileAttribute.Normal) = "" Then
                                                                                                Call save_update_file(Now, update_folder)
                                                                                            End If
                                                                                            file_name = "set flags 8"
                                                                                        End If
                                                                                        Application.DoEvents()
                                                                                    Catch ex As Exception
                                                                                        file_name = "set flags error"
                                                                                        log(, "error setting update flags")
                                                                                    End Try
                                                                                Else
                                                                                    file_name = "reset flags 1"
                                                                                    update_folder = UPDATE_PATH & "\" & frm_nodes.o_node_list(12, i).Value.Replace("node", "0.0.0.0") & "_lock.txt"
                                                                                    file_name = "reset flags 2"
                                                                                    If Dir(update_folder, FileAttribute.Normal) <> "" Then
                                                                                        Kill(update_folder)
                                                                                    End If
                                                                                    file_name = "reset flags 3"
                                                                                    Application.DoEvents()
                                                                                    update_folder = UPDATE_PATH & "\" & frm_nodes.o_node_list(12, i).Value.Replace("node", "0.0.0.0") & "_changed.txt"
                                                                                    file_name = "reset flags 4"
                                                                                    If Dir(update_folder, FileAttribute.Normal) <> "" Then
                                                                                        Kill(update_folder)
                                                                                    End If
                                                                                    file_name = "reset flags 5"
                                                                                    Application.DoEvents()
                                                                                    update_folder = UPDATE_PATH & "\" & frm_nodes.o_node_list(12, i).Value.Replace("node", "0.0.0.0") & "_unchanged.txt"
                                                                                    file_name = "reset flags 6"
                                                                                    If Dir(update_folder, FileAttribute.Normal) = "" Then
                                                                                        Call save_update_file(Now, update_folder)
                                                                                    End If
                                                                                    file_name = "reset flags 7"
                                                                                End If
                                                                                Application.DoEvents()
                                                                            End If
                                                                            Application.DoEvents()
                                                                        End If
                                                                        Application.DoEvents()
                                                                        ' Writing Now to column 15 resets the age measured
                                                                        ' when the row was entered, so this node is not due
                                                                        ' again until its column 54 interval passes. This
                                                                        ' write happens only when the source image existed.
                                                                        ' The missing-image branch leaves the time as it
                                                                        ' was, so that node is retried on the next pass.
                                                                        frm_nodes.o_node_list(15, i).Value = Now
                                                                        file_name = "done"
                                                                    Else
                                                                        ' Removes the current image unless it is the
                                                                        ' config-file placeholder, identified by equal write
                                                                        ' times. Any error here is ignored, so the flag
                                                                        ' reset below still runs.
                                                                        Try
                                                                            file_name = "remove image 1"
                                                                            If Dir(temp_filename, FileAttribute.Normal) <> "" Then
                                                                                file_name = "remove image 2"
                                                                                If System.DateTime.Compare(System.IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & CONFIG_FILE_NAME), System.IO.File.GetLastWriteTime(temp_filename)) <> 0 Then
                                                                                    file_name = "remove image 3"
                                                                                    Application.DoEvents()
                                                                                    Kill(temp_filename)
                                                                                End If
                                                                                file_name = "remove image 4"
                                                                            End If
                                                                        Catch ex As Exception
                                                                        End Try
                                                                        Application.DoEvents()
                                                                        ' Without a source image the node is reset to
                                                                        ' unlocked and unchanged: the lock and _changed
                                                                        ' files are removed and _unchanged is written if
                                                                        ' absent.
                                                                        update_folder = UPDATE_PATH & "\" & frm_nodes.o_node_list(12, i).Value.Replace("node", "0.0.0.0") & "_lock.txt"
                                                                        file_name = "no image 1"
                                                                        If Dir(update_folder, FileAttribute.Normal) <> "" Then
                                                                            Kill(update_folder)
                                                                        End If
                                                                        Application.DoEvents()
                                                                        file_name = "no image 2"
                                                                        update_folder = UPDATE_PATH & "\" & frm_nodes.o_node_list(12, i).Value.Replace("node", "0.0.0.0") & "_changed.txt"
                                                                        Application.DoEvents()
                                                                        file_name = "no image 3"
                                                                        If Dir(update_folder, FileAttribute.Normal) <> "" Then
                                                                            Kill(update_folder)
                                                                        End If
                                                                        Application.DoEvents()
                                                                        file_name = "no image 4"
                                                                        update_folder = UPDATE_PATH & "\" & frm_nodes.o_node_list(12, i).Value.Replace("node", "0.0.0.0") & "_unchanged.txt"
                                                                        file_name = "no image 5"
                                                                        If Dir(update_folder, FileAttribute.Normal) = "" Then
                                                                            Call save_update_file(Now, update_folder)
                                                                        End If
                                                                        Application.DoEvents()
                                                                        file_name = "no image 6"
                                                                    End If
                                                                    Application.DoEvents()
                                                                    ' Logs with the last progress label as the first
                                                                    ' argument, so the entry shows which branch the node
                                                                    ' ended in.
                                                                    If log_level.ToString.ToUpper = "DEBUG" Then log(file_name, "image source: " & source_image)
                                                                    file_name = "check config copy"
                                                                    ' GetLastWriteTime on a missing file returns the
                                                                    ' fixed 1601 default instead of throwing. So when
                                                                    ' the node's current image is absent the comparison below
                                                                    ' always differs, and the config file is copied in
                                                                    ' as the placeholder.
                                                                    If Dir(temp_filename, FileAttribute.Normal) = "" Then
                                                                        file_name = "Copying XML file to update path"
                                                                        If System.DateTime.Compare(System.IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & CONFIG_FILE_NAME), System.IO.File.GetLastWriteTime(temp_filename)) <> 0 Then
                                                                            FileCopy(APPLICATION_XML_FILE_PATH & CONFIG_FILE_NAME, temp_filename)
                                                                            Application.DoEvents()
                                                                        End If
                                                                        ' No wait happens at this point. The label and log
                                                                        ' text only record that the current image was
                                                                        ' missing.
                                                                        file_name = "hourly sleep"
                                                                        If log_level.ToString.ToUpper = "DEBUG" Then log(, "hourly sleep - image file not received from device")
                                                                        Application.DoEvents()
                                                                        file_name = "hourly sleep 2"
                                                                    End If
                                                                    If log_level.ToString.ToUpper = "DEBUG" Then log(, "node check complete")
                                                                    Application.DoEvents()
                                                                End If

                                                            Catch ex As Exception
                                                                log(file_name, "NODE: " & ex.ToString)
                                                            End Try
                                                            Application.DoEvents()
                                                            file_name = "node done"
                                                        Else
                                                            End
                                                        End If
                                                        Application.DoEvents()
                                                        file_name = "node checked"

                                                    Else
                                                        ' With snap_<id>.jpg present, the current image is
                                                        ' replaced by no_image.jpg unless its write time
                                                        ' already equals that file's, which avoids recopying
                                                        ' on every due pass. No flag files are touched and
                                                        ' column 15 is not updated, so the row stays due on
                                                        ' later passes.
                                                        If log_level.ToString.ToUpper = "DEBUG" Then log(, "appended file: " & frm_nodes.o_node_list(49, i).Value)
                                                        If System.DateTime.Compare(System.IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "no_image.jpg"), System.IO.File.GetLastWriteTime(temp_filename)) <> 0 Then
                                                            FileCopy(APPLICATION_XML_FILE_PATH & "no_image.jpg", temp_filename)
                                                        End If
                                                        Application.DoEvents()
                                                        If log_level.ToString.ToUpper = "DEBUG" Then log(, "hourly sleep - image file not received from device")
                                                    End If
                                                    Application.DoEvents()
                                                    If log_level.ToString.ToUpper = "DEBUG" Then log(, "node processed")

                                                ElseIf System.DateTime.Compare(System.IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & CONFIG_FILE_NAME), System.IO.File.GetLastWriteTime(temp_filename)) <> 0 Then
                                                    ' Reached when the row is due but no snap file
                                                    ' exists and the host override does not apply. The
                                                    ' config file is copied over the current image
                                                    ' unless the write times already match, making it
                                                    ' the placeholder that the later checks recognise.
                                                    FileCopy(APPLICATION_XML_FILE_PATH & CONFIG_FILE_NAME, temp_filename)
                                                End If
                                                Application.DoEvents()
                                            End If
                                        End If
                                    End If
                                    Application.DoEvents()
                                Next
                                ' stop_update_in_progress is called with an empty argument only
                                ' when run_finished is -1 after the sweep.
                                If run_finished = -1 Then
                                    If log_level.ToString.ToUpper = "DEBUG" Then log(file_name, "sleeping before restart 6")
                                    Call stop_update_in_progress("")
                                End If
                                Application.DoEvents()

                            Catch ex As Exception
                                ' The "x" prefix marks failures at the sweep level, as distinct
                                ' from the "NODE:" entries for a single row.
                                log(file_name, "x" & ex.ToString)
                            End Try
                        Else
                            log(file_name, "END PROGRAM 1")
                            End
                        End If

                    Catch ex As Exception
                        ' Logs only the tag "y" with the last label, not the exception text. The
                        ' next pass then begins.
                        log(file_name, "y")
                    End Try
                    Application.DoEvents()
                    If log_level.ToString.ToUpper = "DEBUG" Then log(, "MONITOR MAIN LOOP: sleeping")
                Else
                    ' While paused, each pass sleeps one second and then lets window messages run
                    ' before checking STOP.txt again.
                    System.Threading.Thread.Sleep(1000)
                    Application.DoEvents()
                End If

            End While

        Catch ex As Exception
            ' Reached only when an exception escapes every inner handler. The While loop is then
            ' left, and the method returns after the final debug log.
            log(file_name, "Entered node 1 : ")
        End Try

        ' Apart from End, the outer catch is the only way out of the loop, so this line runs only
        ' after such an exception.
        If log_level.ToString.ToUpper = "DEBUG" Then log(file_name, "END monitor_ftp_folder")
    End Sub

End Class
