' Scans the update folder for files whose path contains "$SOLTAZO-", parses each as XML, applies
' every Update element it finds to the matching rows of the node grid, and then deletes the file.
' Matching files go into a fixed 100-slot array, which is sorted, and the files are handled one at
' a time. Each Update's ENCRYPTED_VALUE is decrypted and compared with grid column 4 to find the
' node it belongs to. When the grid shows a different original file name, or the node is marked
' "NO UPDATES", the grid's version columns are overwritten and an ADMIN message is queued through
' save_message_xml. While SYSTEM_ENABLED is False, matching files and any path containing "JSON"
' are deleted without being processed.
Imports System.IO
Imports System.Xml

Partial Public Class frm_main
    Inherits Form

    ''' <summary>
    ''' Takes no parameters and returns nothing. It works on form-level state (UPDATE_PATH,
    ''' SYSTEM_ENABLED, LOG_LEVEL, the decryption settings and NodeGrid.o_node_list), so its only
    ''' effects are grid edits, queued messages, log lines and deleted files.
    ''' </summary>
    Private Sub ProcessUpdateFiles()
        '******************************************
        ' CHECK TO SEE IF THERE IS ANY UPDATES

        Dim startTime As Date = Date.Now
        ' An upper bound of 99 gives 100 slots (0 to 99). Unused slots stay Nothing, which VB
        ' compares equal to "", so the later checks skip them.
        Dim FILE_NAME(99) As String
        If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "look_for_updates - 1")
        ' Records the last step reached. Every log line and the critical error report include it,
        ' so keep its values unique when adding steps.
        Dim dbug As String = ""
        Try

            ' A value of -1 means no file has matched yet. It is incremented before each store, so
            ' the first match lands in slot 0.
            Dim filecounter As Integer = -1

            dbug = "1"

            ' The "$SOLTAZO-" test runs on the full path and ignores case.
            For Each foundFile As String In Directory.GetFiles(UPDATE_PATH)
                ' While the system is disabled nothing is collected, so filecounter stays -1 and
                ' the processing below is skipped. Instead, matching update files and any path
                ' containing "JSON" are deleted, and deletion errors are ignored.
                If SYSTEM_ENABLED = True Then
                    If foundFile.ToUpper.IndexOf("$SOLTAZO-") > -1 Then
                        If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "look_for_updates - 2 - ")
                        filecounter = filecounter + 1
                        FILE_NAME(filecounter) = foundFile
                        If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "look_for_updates - 2 - ")
                    End If
                    dbug = "2"
                    ' The scan stops once slot 99 is filled, so one pass handles at most 100
                    ' files. The remaining files stay in the folder for a later call.
                    If filecounter = 99 Then
                        If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "look_for_updates - 2.2")
                        Exit For
                    End If
                Else
                    Try
                        If foundFile.ToUpper.IndexOf("$SOLTAZO-") > -1 Then
                            Kill(foundFile)
                        End If
                        If foundFile.ToUpper.IndexOf("JSON") > -1 Then
                            Kill(foundFile)
                        End If
                    Catch ex As Exception
                    End Try
                End If

            Next
            dbug = "3"
            If filecounter > -1 Then

                Dim col As Integer = 0
                If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "look_for_updates - 3")
                ' Array.Sort uses the default string comparer, so the Nothing slots sort to the
                ' front and the collected paths follow in ascending order. For example, a path
                ' ending "-001" is applied before one ending "-002".
                Array.Sort(FILE_NAME)

                dbug = "3.1"
                ' Length is always 100 here, so this logs 99 no matter how many files were found.
                If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "look_for_updates - 3.1 - " & FILE_NAME.Length - 1)
                For col = 0 To FILE_NAME.Length - 1
                    dbug = "3.2"
                    If FILE_NAME(col) <> "" Then
                        dbug = "3.3"
                        ' Dir returns "" when the file no longer exists, for example when it was
                        ' removed between the listing and this point. Such entries are only
                        ' logged.
                        If Dir(FILE_NAME(col)) <> "" Then
                            dbug = "3.4"
                            If LOG_LEVEL.ToUpper = "DEBUG" Then log(dbug, "look_for_updates - ")
                            dbug = "3.5"
                            Try
                                If LOG_LEVEL.ToUpper = "DEBUG" Then log(dbug, "look_for_updates - ")
                                dbug = "3.6"
                                If FILE_NAME(col) <> "" Then
                                    dbug = "3.7"
                                    ' Each file gets up to two attempts. Any exception while
                                    ' loading, matching or deleting is logged, and after a
                                    ' one-second pause the whole file is parsed and applied again.
                                    ' Success leaves this loop through the Exit For at the end of
                                    ' the Try.
                                    For xx = 1 To 2
                                        dbug = "3.8"
                                        Try
                                            If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "look_for_updates - 2 - ")

                                            dbug = "4"
                                            Dim doc As New Xml.XmlDocument
                                            doc.Load(FILE_NAME(col))
                                            dbug = "5"
                                            ' get all nodes in the node_list
                                            Dim xml_nodes As XmlNodeList = doc.GetElementsByTagName("Update")
                                            Dim entry As XmlNode
                                            dbug = "6"
                                            For Each entry In xml_nodes
                                                ' cycle through nodes
                                                If entry.NodeType <> XmlNodeType.XmlDeclaration Then

                                                    Dim ENCRYPTED_VALUE_string As String = ""
                                                    Dim orig_file_name_string As String = ""
                                                    Dim update_file_name_string As String = ""
                                                    Dim VERSION As String = ""
                                                    Dim DESCRIPTION As String = ""


                                                    dbug = "7"

                                                    ' Child names are compared case-sensitively. A field
                                                    ' that is absent stays "", and a repeated field
                                                    ' keeps its last value.
                                                    For i = 0 To entry.ChildNodes.Count - 1
                                                        If entry.ChildNodes.Item(i).Name.ToString = "ENCRYPTED_VALUE" Then
                                                            ' The decrypted value is the key that ties this
                                                            ' Update to a grid row through column 4. Decryption
                                                            ' uses the form-level passphrase, salt, hash
                                                            ' algorithm, iteration count, IV and key size.
                                                            ENCRYPTED_VALUE_string = RijndaelSimple.Decrypt(entry.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                        End If
                                                        If entry.ChildNodes.Item(i).Name.ToString = "orig_file_name" Then
                                                            orig_file_name_string = entry.ChildNodes.Item(i).InnerText
                                                        End If
                                                        If entry.ChildNodes.Item(i).Name.ToString = "update_file_name" Then
                                                            update_file_name_string = entry.ChildNodes.Item(i).InnerText
                                                        End If
                                                        If entry.ChildNodes.Item(i).Name.ToString = "VERSION" Then
                                                            VERSION = entry.ChildNodes.Item(i).InnerText
                                                        End If
                                                        If entry.ChildNodes.Item(i).Name.ToString = "DESCRIPTION" Then
                                                            DESCRIPTION = entry.ChildNodes.Item(i).InnerText
                                                        End If

                                                    Next
                                                    dbug = "7.1"

                                                    ' Grid matching only happens when CUR_VER.TXT exists
                                                    ' under UPDATE_PATH\MSI. Without that file the
                                                    ' Update entries are ignored, but the file is still
                                                    ' refreshed and deleted below, so its contents are
                                                    ' not applied.
                                                    If Dir(UPDATE_PATH & "\MSI\CUR_VER.TXT") <> "" Then
                                                        ' Every path through a row whose column 4 matches
                                                        ' ends in Exit For. So for a given Update element
                                                        ' only the first such row is touched, and later rows
                                                        ' with the same value are left alone.
                                                        For iy = 0 To NodeGrid.o_node_list.Rows.Count - 1
                                                            If NodeGrid.o_node_list(0, iy).Value <> "" Then
                                                                If NodeGrid.o_node_list(4, iy).Value = ENCRYPTED_VALUE_string Then
                                                                    If NodeGrid.o_node_list(27, iy).Value = "PROCESS-UPDATE" Then
                                                                        Select Case NodeGrid.o_node_list(13, iy).Value
                                                                            Case "DISCONTINUED", "WINDOW", "MAINTENANCE"
                                                                                Select Case CAMERAS_ENABLED
                                                                                    Case True
                                                                                End Select
                                                                        End Select
                                                                    End If
                                                                    If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "Node found - " & NodeGrid.o_node_list(0, iy).Value)
                                                                    If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "Update for - " & NodeGrid.o_node_list(12, iy).Value)
                                                                    If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "Found update")
                                                                    If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "Current Version - " & NodeGrid.o_node_list(7, iy).Value & " - " & orig_file_name_string)
                                                                    ' Logs the whole seconds elapsed since the method
                                                                    ' started, which helps time the scan in debug logs.
                                                                    If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "New Version - " & NodeGrid.o_node_list(14, iy).Value & " - " & DateDiff(DateInterval.Second, startTime, Date.Now))

                                                                    Dim balarm As Integer = 0

                                                                    ' A balarm of -1 marks a change to announce. For
                                                                    ' example, if grid column 7 holds "A" and the file
                                                                    ' names "B", balarm becomes -1, column 7 is set to
                                                                    ' "B" and a message is queued. A later file that
                                                                    ' again names "B" leaves balarm at 0, so only the
                                                                    ' description is refreshed.
                                                                    If orig_file_name_string <> NodeGrid.o_node_list(7, iy).Value Then
                                                                        balarm = -1
                                                                    End If
                                                                    ' A node marked "NO UPDATES" in column 48 (compared
                                                                    ' in any case) is overwritten and announced every
                                                                    ' time, even when its file name already matches.
                                                                    If NodeGrid.o_node_list(48, iy).Value.ToString.ToUpper = "NO UPDATES" Then
                                                                        balarm = -1
                                                                    End If
                                                                    ' The description is written for every matched row,
                                                                    ' whether or not the update is announced.
                                                                    NodeGrid.o_node_list(15, iy).Value = DESCRIPTION
                                                                    Select Case balarm
                                                                        Case -1
                                                                            NodeGrid.o_node_list(7, iy).Value = orig_file_name_string
                                                                            NodeGrid.o_node_list(8, iy).Value = update_file_name_string
                                                                            NodeGrid.o_node_list(14, iy).Value = VERSION
                                                                            NodeGrid.o_node_list(36, iy).Value = "send_status_updates"

                                                                            ' When column 2 has a value, the message gets " - "
                                                                            ' and that value appended; otherwise the shorter
                                                                            ' message below is queued. Column 8, passed as the
                                                                            ' fourth argument, already holds the new update file
                                                                            ' name set just above.
                                                                            If NodeGrid.o_node_list(2, iy).Value <> "" Then
                                                                                save_message_xml("frm_main",
                                                                                            "ADMIN",
                                                                                            "A cloud services update is available. Go to - " & update_file_name_string & " in the updates folder to apply update." & NodeGrid.o_node_list(0, iy).Value & " (" & NodeGrid.o_node_list(1, iy).Value & ")" & " - " & NodeGrid.o_node_list(2, iy).Value,
                                                                                            NodeGrid.o_node_list(8, iy).Value,
                                                                                            "send to soltazo")

                                                                                Exit For
                                                                            End If

                                                                            save_message_xml("frm_main",
                                                                                    "ADMIN",
                                                                                    "A cloud services update is available. Go to - " & update_file_name_string & " in the updates folder to apply update." & NodeGrid.o_node_list(0, iy).Value & " (" & NodeGrid.o_node_list(1, iy).Value & ")",
                                                                                    NodeGrid.o_node_list(8, iy).Value,
                                                                                    "send to soltazo")
                                                                            Exit For
                                                                        Case Else
                                                                            Exit For
                                                                    End Select
                                                                End If

                                                            End If

                                                        Next
                                                        dbug = "15"
                                                    End If
                                                End If
                                                ' next record

                                            Next

                                            dbug = "8"
                                            If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "look_for_updates - 7")
                                            dbug = "9"
                                            ' Calling DoEvents before and after
                                            ' refresh_node_status lets the form process pending
                                            ' messages, so the grid edits above are repainted
                                            ' while this method is still running.
                                            Application.DoEvents()
                                            refresh_node_status()
                                            Application.DoEvents()
                                            dbug = "10"
                                            If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "look_for_updates - 7.0")
                                            dbug = "11"
                                            If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "look_for_updates - 7.1 - Try to KILL file - ")
                                            dbug = "12"
                                            ' Deleting the file is what marks it processed. If
                                            ' Kill throws, the catch below leads to a retry of the
                                            ' whole file. Because column 7 was already overwritten
                                            ' on the first attempt, the retry only re-announces
                                            ' nodes marked "NO UPDATES".
                                            Kill(FILE_NAME(col))
                                            dbug = "13"
                                            If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "look_for_updates - 7.2")
                                            dbug = "14"
                                            Exit For

                                        Catch ex As Exception
                                            ' After two failed attempts the file is left in the
                                            ' folder, so a later call will pick it up and apply it
                                            ' again.
                                            log(dbug, "look_for_updates - 8 - COULD NOT KILL FILE - " & ex.ToString)
                                            dbug = "14.1"
                                        End Try
                                        dbug = "14.2"
                                        System.Threading.Thread.Sleep(1000)
                                    Next
                                    dbug = "14.3"
                                End If
                            Catch ex As Exception
                                log(dbug, "look_for_updates - 8.1")
                            End Try
                        Else
                            If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "look_for_updates - 8.2")
                        End If
                    End If
                    dbug = "16"
                Next
                dbug = "16.1"
                If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "look_for_updates - 9")
            End If
            dbug = "17"

        Catch ex As Exception
            log(dbug, "CRITICAL ERROR - look_for_updates - 11 - ")
            ' Failures outside the per-file attempts end up here, such as Directory.GetFiles
            ' throwing when UPDATE_PATH does not exist. They are reported with the dbug step, the
            ' VB Err details and the form's error counters.
            try_catch_error(ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, CRITICAL_ERROR_COUNT, ERROR_COUNT, ERROR_TIME, dbug, Err.Number, Err.Description, "look_for_updates - CRITICAL ERROR - 1", ex.ToString)
        End Try
        If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "look_for_updates - 12")
    End Sub

End Class
