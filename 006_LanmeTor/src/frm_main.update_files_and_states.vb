' Keeps the node grid in frm_console.o_node_list in step with outside state in two ways.
' read_update_file reads encrypted, '#'-separated records from files in UPDATE_PATH, matches each
' record's first field against column 4, copies the next two fields into columns 7 and 8, and
' stamps column 15. It deletes a file only once some row has matched it. scan_states walks the
' same grid and polls rows whose column 15 timestamp is older than the seconds held in column 54,
' saving status XML when a polled value changes. Both methods stamp column 15 with Now, and the
' interval test in scan_states measures from that stamp.
Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each processed update file overwrites this field, so after read_update_file it holds the
    ''' fields of the last file decrypted, with index 0 being the key matched against column 4.
    ''' </summary>
    Public data() As String
    ''' <summary>
    ''' scan_states adds column 12 of each row taking the sr(78864) branch; this code only adds
    ''' items, so a row can appear once per pass.
    ''' </summary>
    Friend WithEvents scanned_list As System.Windows.Forms.ListBox

    Private Sub read_update_file()

        If LOG_LEVEL.ToUpper = sr(16432) Then

            soltazo_logger.log(SCAN_GROUP, sr(78531))

        End If

        Try

            ' A file whose name lacks the sr(23540) marker is left untouched.
            For Each FI As String In IO.Directory.GetFiles(UPDATE_PATH)

                If FI.ToUpper.IndexOf(sr(23540)) > -1 Then

                    ' A read, decrypt or field error in one file is logged here, and the loop
                    ' moves on to the next file, leaving the failed file in place.
                    Try

                    If LOG_LEVEL.ToUpper = sr(16432) Then

                        soltazo_logger.log(SCAN_GROUP, sr(78578))

                    End If

                    Dim line As String = generic.read_update_files(FI)

                    line = line.Replace(sr(4370), "")

                    line = RijndaelSimple.Decrypt(line, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)

                    ' Split always yields at least one element, so data(0) exists. A record with
                    ' fewer than three fields throws at data(1) only when a row matches, and the
                    ' per-file Catch absorbs that error.
                    data = line.Split("#"c)

                    Dim FILE_FOUND As Integer = 0

                    ' Every row whose column 4 equals data(0) is updated, so duplicate keys in the
                    ' grid all receive the same fields.
                    For x As Integer = 0 To frm_console.o_node_list.Rows.Count - 1

                        ' Lets the form process pending messages between rows so the window keeps
                        ' responding during long grids.
                        Application.DoEvents()

                        Dim xx As String = frm_console.o_node_list(4, x).Value & sr(20987) & data(0)

                        If frm_console.o_node_list(4, x).Value = data(0) Then

                            FILE_FOUND = -1

                            If LOG_LEVEL.ToUpper = sr(16432) Then

                                soltazo_logger.log(SCAN_GROUP, sr(78653) & RijndaelSimple.Decrypt(sr(78716) & x & sr(14725) & data(0) & sr(14725) & data(1) & sr(14725) & data(2), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))

                            End If

                            frm_console.o_node_list(7, x).Value = data(1)
                            frm_console.o_node_list(8, x).Value = data(2)
                            frm_console.o_node_list(15, x).Value = Now()
                            frm_console.o_node_list(36, x).Value = sr(68400)

                        End If

                    Next

                    ' Only a matched file is saved and deleted; an unmatched file stays in
                    ' UPDATE_PATH and is read again on the next call.
                    If FILE_FOUND = -1 Then

                        generic.save_scanned_data_xml(data(0))
                        Kill(FI)

                    End If

                    Catch ex As Exception

                        soltazo_logger.log(SCAN_GROUP, sr(78731) & ex.Message)

                    End Try

                End If

            Next

        Catch ex As Exception

            soltazo_logger.log(SCAN_GROUP, sr(78731) & ex.Message)

        End Try


        If LOG_LEVEL.ToUpper = sr(16432) Then

            soltazo_logger.log(SCAN_GROUP, sr(78784))

        End If


    End Sub

    ''' <summary>
    ''' Polls only rows with a non-empty column 0 whose interval has elapsed, and only when the
    ''' column 27, 51 and 50 checks pass. The controller grid supplies the connection values for
    ''' each poll.
    ''' </summary>
    Private Sub scan_states()

        Dim DI As New System.IO.DirectoryInfo(UPDATE_PATH)
        Dim aryFi As System.IO.FileInfo() = DI.GetFiles()

        Dim fileList(99) As String
        Dim filedatemodified(99) As String
        Dim num_found(9) As String
        Dim filename_found(99) As String

        ' Do lookups here

        If LOG_LEVEL.ToUpper = sr(16432) Then

            soltazo_logger.log(SCAN_GROUP, sr(78827))

        End If

        Dim include_state As Integer


        Dim dealer_code As String
        Dim data_file_buffer As String
        Dim data3 As String
        Dim data4 As String
        Dim data5 As String
        Dim data6 As String
        Dim data7 As String
        Dim data8 As String
        Dim data9 As String


        Try

            For x As Integer = 0 To frm_console.o_node_list.Rows.Count - 1

                Application.DoEvents()

                If frm_console.o_node_list(0, x).Value <> "" Then

                    If frm_console.o_node_list(0, x).Value <> "" Then

                        ' This handler covers only the timestamp and interval parsing, not the
                        ' polling below.
                        Try

                            dealer_code = frm_console.o_node_list(15, x).Value & sr(14679) & frm_console.o_node_list(54, x).Value

                            include_state = 0
                            Dim date1 As Date = FormatDateTime(CDate(frm_console.o_node_list(15, x).Value), DateFormat.GeneralDate)
                            Dim date2 As Date = Now
                            Dim dif As Integer = DateDiff(DateInterval.Second, date1, date2)

                            ' Example: with column 15 stamped 90 seconds ago and column 54 holding
                            ' 60, dif is 90, which exceeds 60, so the row is polled; at 30 seconds
                            ' it is skipped. Int truncates, so 60.9 acts as 60.
                            If dif > Int(frm_console.o_node_list(54, x).Value) Then

                                include_state = -1

                            End If

                        Catch ex As Exception

                            ' A blank or unparseable timestamp or interval makes the row due
                            ' rather than skipped.
                            include_state = -1

                        End Try

                        If include_state = -1 Then

                            If frm_console.o_node_list(27, x).Value = sr(72952) Then

                                If frm_console.o_node_list(51, x).Value = sr(12872) Then

                                    If frm_console.o_node_list(50, x).Value.ToString.ToUpper <> sr(12872) Then

                                        Application.DoEvents()

                                        data3 = frm_console.o_node_list(7, x).Value

                                        Select Case frm_console.o_node_list(48, x).Value.ToString.ToUpper

                                            Case sr(78864)

                                                scanned_list.Items.Add(frm_console.o_node_list(12, x).Value)

                                                ' Stops at the first controller whose column 0
                                                ' equals the node's column 33. If none matches,
                                                ' data3 keeps the grid value and nothing below
                                                ' changes.
                                                For tx As Integer = 0 To frm_console.o_controller_list.Rows.Count - 1


                                                    If frm_console.o_controller_list(0, tx).Value <> "" Then

                                                        Dim xx As String = frm_console.o_controller_list(0, tx).Value & sr(14679) & frm_console.o_node_list(33, x).Value

                                                        If frm_console.o_controller_list(0, tx).Value = frm_console.o_node_list(33, x).Value Then


                                                            data3 = soltazo_philips.get_philips_hue_bulb_status(frm_console.o_node_list(13, x).Value, frm_console.o_controller_list(6, tx).Value, frm_console.o_controller_list(2, tx).Value, frm_console.o_node_list(5, x).Value, data_file_buffer, data6, data7, data8, data9)
                                                            Exit For

                                                        End If

                                                    End If

                                                Next

                                        End Select

                                        ' Column 8 and the status XML are written only when the
                                        ' polled value differs from column 7. The timestamp is
                                        ' refreshed either way, which restarts the interval.
                                        If data3 <> frm_console.o_node_list(7, x).Value Then

                                            frm_console.o_node_list(7, x).Value = data3

                                            If data3 = sr(4669) Then

                                                frm_console.o_node_list(8, x).Value = data3

                                            Else

                                                frm_console.o_node_list(8, x).Value = data4 & data3 & data5

                                            End If

                                            soltazo_general1.save_console_node_status_xml(frm_console.o_node_list(4, x).Value, UPDATE_PATH, SCAN_GROUP)

                                        End If

                                        frm_console.o_node_list(15, x).Value = Now


                                    End If

                                Else

                                    ' This branch does not refresh column 15, so such rows stay
                                    ' due and are reset on every pass.
                                    frm_console.o_node_list(7, x).Value = sr(14118)
                                    frm_console.o_node_list(8, x).Value = sr(14118)

                                End If

                            End If

                        End If

                    End If

                End If

            Next

        Catch ex As Exception

            ' Any exception outside the per-row date handler ends the whole pass, and later rows
            ' wait for the next call.
            soltazo_logger.log(SCAN_GROUP, sr(78925))

        End Try

    End Sub


End Class
