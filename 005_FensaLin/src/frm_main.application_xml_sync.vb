' Promotes staged "_new" copies of a fixed list of XML configuration files over their live
' counterparts, inside a FensaLin.xml folder under APPLICATION_XML_FILE_PATH.
' SyncApplicationXmlFiles first makes sure that folder exists. It then visits each config name in
' a fixed order. A missing live file is seeded from its _new file. An existing live file is
' overwritten only when the _new file's last-write time is later. Errors are swallowed by empty
' Catch blocks, so the only log output is the debug-level entry and exit markers.
Partial Public Class frm_main
    Inherits Form

    ''' <summary>
    ''' Takes no input and returns nothing; its whole effect is on disk. Every path is built by
    ''' appending directly to APPLICATION_XML_FILE_PATH, so that value must end with a path
    ''' separator. For example, "C:\data\" yields "C:\data\FensaLin.xml\admin_config.xml", while
    ''' "C:\data" would yield "C:\dataFensaLin.xml\admin_config.xml".
    ''' </summary>
    Private Sub SyncApplicationXmlFiles()
        ' Only LOG_LEVEL is upper-cased before the comparison, so this matches only if
        ' GarvaVo_DEBUG_LEVEL is itself upper-case. The same test gates the exit marker at the
        ' end.
        If (LOG_LEVEL.ToUpper = GarvaVo_DEBUG_LEVEL) Then log("", "sub: mod_file_maint")

        Try
            ' The folder step has its own Try, so a failed MkDir does not stop the file checks.
            ' Without the folder, Dir finds neither live nor _new files, and nothing is copied.
            Try
                ' Despite the ".xml" ending, FensaLin.xml is a folder, and every path below
                ' uses it as the parent directory. Dir with FileAttribute.Directory also matches
                ' plain files. If a file of that name exists, the folder is not created.
                If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml", FileAttribute.Directory) = "" Then
                    ' MkDir raises an error if the path cannot be created; the empty Catch below
                    ' absorbs it.
                    MkDir(APPLICATION_XML_FILE_PATH & "FensaLin.xml")
                End If

            Catch ex As Exception

            End Try

            ' All file blocks share this one Try. An exception in any block, such as a target
            ' locked by another process, jumps to the empty Catch and skips every block after it.
            ' A file therefore gets promoted only if every block before it completed without
            ' error.
            Try
                'check for admin.xml
                If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_config.xml", FileAttribute.Normal) = "" Then

                    'new file?
                    If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_config_new.xml", FileAttribute.Normal) <> "" Then

                        ' Only admin_config has this extra comparison in its missing-file branch.
                        ' The live file is known to be absent here, and GetLastWriteTime on a
                        ' missing path returns a fixed early placeholder date instead of throwing.
                        ' So the inequality holds for any _new file carrying a normal timestamp,
                        ' and the copy runs.
                        If (IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_config_new.xml") <> IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_config.xml")) Then
                            ' The _new file is copied, not moved. It stays in place, so later
                            ' calls reach the Else branch and compare the two timestamps.
                            FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_config.xml")
                        End If

                    End If

                Else

                    'check for new version of file
                    If DateDiff(DateInterval.Second, IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_config.xml"), IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_config_new.xml")) > 0 Then

                        ' Reached when the live file exists and DateDiff, counted in seconds from
                        ' the live stamp to the _new stamp, is positive. Example: live at 09:00:00
                        ' and _new at 09:00:07 gives 7, so the copy runs. A _new stamp of 09:00:00
                        ' or earlier gives 0 or less, and the live file is kept, even if it was
                        ' edited after staging. If _new is absent, its placeholder early date
                        ' makes the difference negative, so no copy is attempted.
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_config.xml")

                    End If

                End If


                ' Every remaining config name repeats the admin_config pattern, with one
                ' difference: the missing-live branch copies without comparing timestamps. To add
                ' another config, add a block inside this same Try. Its position in the list
                ' decides which earlier failures can skip it.
                If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_cooper_config.xml", FileAttribute.Normal) = "" Then

                    'new file?
                    If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_cooper_config_new.xml", FileAttribute.Normal) <> "" Then
                        ' Seeding step: when the live file is missing and a _new file exists, the
                        ' _new file is copied regardless of its timestamp. Deleting a live file
                        ' therefore forces a fresh copy from _new on the next call.
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_cooper_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_cooper_config.xml")
                    End If

                Else

                    'check for new version of file
                    If DateDiff(DateInterval.Second, IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_cooper_config.xml"), IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_cooper_config_new.xml")) > 0 Then

                        ' Same newer-only rule as admin_config. A live admin_cooper_config.xml
                        ' that is newer than its _new file is left untouched.
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_cooper_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_cooper_config.xml")

                    End If

                End If



                ' Runs only if the admin_config and admin_cooper_config blocks raised nothing,
                ' because all blocks share the surrounding Try.
                If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_zalravan_config.xml", FileAttribute.Normal) = "" Then

                    'new file?
                    If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_zalravan_config_new.xml", FileAttribute.Normal) <> "" Then
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_zalravan_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_zalravan_config.xml")
                    End If

                Else

                    'check for new version of file
                    If DateDiff(DateInterval.Second, IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_zalravan_config.xml"), IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_zalravan_config_new.xml")) > 0 Then

                        ' FileCopy overwrites the existing live file in place. If another process
                        ' holds admin_zalravan_config.xml open, the copy fails, and every block
                        ' from here to the end is skipped for this call.
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_zalravan_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_zalravan_config.xml")

                    End If

                End If

                ' If a _new file is later removed, the live file is kept as it is. Nothing in
                ' these blocks ever deletes a live file.
                If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_privitix_config.xml", FileAttribute.Normal) = "" Then

                    'new file?
                    If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_privitix_config_new.xml", FileAttribute.Normal) <> "" Then
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_privitix_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_privitix_config.xml")
                    End If

                Else

                    'check for new version of file
                    If DateDiff(DateInterval.Second, IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_privitix_config.xml"), IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_privitix_config_new.xml")) > 0 Then

                        ' Both timestamps come from GetLastWriteTime, so both are local times on
                        ' the same machine, and the seconds difference is consistent between them.
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_privitix_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_privitix_config.xml")

                    End If

                End If

                If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_velvidex_config.xml", FileAttribute.Normal) = "" Then

                    'new file?
                    If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_velvidex_config_new.xml", FileAttribute.Normal) <> "" Then
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_velvidex_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_velvidex_config.xml")
                    End If

                Else

                    'check for new version of file
                    If DateDiff(DateInterval.Second, IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_velvidex_config.xml"), IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_velvidex_config_new.xml")) > 0 Then

                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_velvidex_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_velvidex_config.xml")

                    End If

                End If

                ' A missing _new file is harmless in both branches. The missing-live branch tests
                ' for it with Dir, and the Else branch sees its placeholder date as older.
                If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_elrotra_config.xml", FileAttribute.Normal) = "" Then

                    'new file?
                    If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_elrotra_config_new.xml", FileAttribute.Normal) <> "" Then
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_elrotra_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_elrotra_config.xml")
                    End If

                Else

                    'check for new version of file
                    If DateDiff(DateInterval.Second, IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_elrotra_config.xml"), IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_elrotra_config_new.xml")) > 0 Then

                        ' Touching the _new file so that it becomes newer than the live file is
                        ' enough to replace admin_elrotra_config.xml on the next call, even if the
                        ' file contents did not change.
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_elrotra_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_elrotra_config.xml")

                    End If

                End If

                If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_calnezo_config.xml", FileAttribute.Normal) = "" Then

                    'new file?
                    If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_calnezo_config_new.xml", FileAttribute.Normal) <> "" Then
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_calnezo_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_calnezo_config.xml")
                    End If

                Else

                    'check for new version of file
                    If DateDiff(DateInterval.Second, IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_calnezo_config.xml"), IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_calnezo_config_new.xml")) > 0 Then

                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_calnezo_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_calnezo_config.xml")

                    End If

                End If

                ' A live file and its _new partner are paired only by the "_new" suffix before
                ' ".xml". A typo in either literal leaves that config never promoted, with no
                ' error raised.
                If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_uta_config.xml", FileAttribute.Normal) = "" Then

                    'new file?
                    If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_uta_config_new.xml", FileAttribute.Normal) <> "" Then
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_uta_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_uta_config.xml")
                    End If

                Else

                    'check for new version of file
                    If DateDiff(DateInterval.Second, IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_uta_config.xml"), IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_uta_config_new.xml")) > 0 Then

                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_uta_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_uta_config.xml")

                    End If

                End If

                ' Each file's paths appear four times in its block: twice in Dir calls, and twice
                ' in the FileCopy and GetLastWriteTime calls. Renaming a config means changing all
                ' of them together.
                If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_ui_config.xml", FileAttribute.Normal) = "" Then

                    'new file?
                    If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_ui_config_new.xml", FileAttribute.Normal) <> "" Then
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_ui_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_ui_config.xml")
                    End If

                Else

                    'check for new version of file
                    If DateDiff(DateInterval.Second, IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_ui_config.xml"), IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_ui_config_new.xml")) > 0 Then

                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_ui_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_ui_config.xml")

                    End If

                End If

                ' A live file whose stamp is later than its _new file's, for example after local
                ' editing, is never replaced until _new is saved again with a later time.
                If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_obtanor_config.xml", FileAttribute.Normal) = "" Then

                    'new file?
                    If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_obtanor_config_new.xml", FileAttribute.Normal) <> "" Then
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_obtanor_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_obtanor_config.xml")
                    End If

                Else

                    'check for new version of file
                    If DateDiff(DateInterval.Second, IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_obtanor_config.xml"), IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_obtanor_config_new.xml")) > 0 Then

                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_obtanor_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_obtanor_config.xml")

                    End If

                End If

                If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_lanverex_config.xml", FileAttribute.Normal) = "" Then

                    'new file?
                    If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_lanverex_config_new.xml", FileAttribute.Normal) <> "" Then
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_lanverex_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_lanverex_config.xml")
                    End If

                Else

                    'check for new version of file
                    If DateDiff(DateInterval.Second, IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_lanverex_config.xml"), IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_lanverex_config_new.xml")) > 0 Then

                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_lanverex_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_lanverex_config.xml")

                    End If

                End If

                ' Names are not checked for duplicates. A repeated block would simply run the same
                ' test again and find the live file already current.
                If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_raltavan_config.xml", FileAttribute.Normal) = "" Then

                    'new file?
                    If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_raltavan_config_new.xml", FileAttribute.Normal) <> "" Then
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_raltavan_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_raltavan_config.xml")
                    End If

                Else

                    'check for new version of file
                    If DateDiff(DateInterval.Second, IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_raltavan_config.xml"), IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_raltavan_config_new.xml")) > 0 Then

                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_raltavan_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_raltavan_config.xml")

                    End If

                End If

                If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_zallanex_config.xml", FileAttribute.Normal) = "" Then

                    'new file?
                    If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_zallanex_config_new.xml", FileAttribute.Normal) <> "" Then
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_zallanex_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_zallanex_config.xml")
                    End If

                Else

                    'check for new version of file
                    If DateDiff(DateInterval.Second, IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_zallanex_config.xml"), IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_zallanex_config_new.xml")) > 0 Then

                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_zallanex_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_zallanex_config.xml")

                    End If

                End If

                ' Order matters only for failures. A block near the end, like this one, is the
                ' most likely to be skipped when an earlier copy throws.
                If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_lanvelio_config.xml", FileAttribute.Normal) = "" Then

                    'new file?
                    If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_lanvelio_config_new.xml", FileAttribute.Normal) <> "" Then
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_lanvelio_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_lanvelio_config.xml")
                    End If

                Else

                    'check for new version of file
                    If DateDiff(DateInterval.Second, IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_lanvelio_config.xml"), IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_lanvelio_config_new.xml")) > 0 Then

                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_lanvelio_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_lanvelio_config.xml")

                    End If

                End If

                If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_caltevex_config.xml", FileAttribute.Normal) = "" Then

                    'new file?
                    If Dir(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_caltevex_config_new.xml", FileAttribute.Normal) <> "" Then
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_caltevex_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_caltevex_config.xml")
                    End If

                Else

                    'check for new version of file
                    If DateDiff(DateInterval.Second, IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_caltevex_config.xml"), IO.File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_caltevex_config_new.xml")) > 0 Then

                        ' Last block in the list. When it finishes, control leaves the inner Try
                        ' normally and reaches the exit marker.
                        FileCopy(APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_caltevex_config_new.xml", APPLICATION_XML_FILE_PATH & "FensaLin.xml\admin_caltevex_config.xml")

                    End If

                End If

            Catch ex As Exception

            End Try
        Catch ex As Exception
            log("", "Error in mod_file_maint...")
        End Try


        ' Errors inside the inner Try blocks are swallowed without logging. So reaching this exit
        ' marker does not mean every file was checked or promoted.
        If (LOG_LEVEL.ToUpper = GarvaVo_DEBUG_LEVEL) Then log("", "sub: mod_file_maint - end")
    End Sub

End Class
