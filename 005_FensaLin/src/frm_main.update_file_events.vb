' When a marker file exists under UPDATE_PATH, this code reads pending updates from the database,
' applies each one to the form's node and event grids, and writes the new value back.
' ProcessUpdateFile uses two connections built from the same connection string. One streams the
' reader rows and the other runs the write commands. EscapeSqlValue doubles the quotes in every
' reader value that is spliced into command text. Both connections are closed before
' save_action_xml runs, and the marker is deleted only after that.
Imports System.Data.SqlClient
Imports System.IO
Imports Messaging
Imports Messaging.Forms2

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    Private Sub AllocateBuffer()

        Dim buffer(9) As String

    End Sub


    ''' <summary>
    ''' Runs only while the marker file exists. Each reader row is matched to node rows, then to
    ''' their event rows, and the new value goes to both the grid and the database. Action settings
    ''' are saved after every pass. The marker is deleted only after the rows were read to the end,
    ''' so a pass where reading failed is run again.
    ''' </summary>
    Private Sub ProcessUpdateFile()

        ' row indexes node grid rows, and column, despite its name, indexes event grid rows.
        Dim row As Integer

        Dim column As Integer

        Dim insert_comm As SqlClient.SqlCommand

        Dim sel_string As String

        ' Only the outer Catch sets this flag, and the flag alone decides whether the marker file
        ' is deleted at the end.
        Dim read_failed As Boolean = False

        If System.IO.File.Exists(UPDATE_PATH + StringTable.GetString(121544)) Then

            ' conX carries the reader for the whole pass and is never used for writes.
            Dim conX As New SqlClient.SqlConnection(SOLTAZO_ADMIN_CONNECTIONSTRING)
            conX.Open()

            Dim rdrs As SqlClient.SqlDataReader

            ' A connection with an open SqlDataReader cannot run other commands by default, so the
            ' writes need this second connection.
            Dim conX4 As New SqlClient.SqlConnection(SOLTAZO_ADMIN_CONNECTIONSTRING)
            Try
                conX4.Open()
            Catch
                ' If the second open fails, the first connection is closed and the exception
                ' propagates out of the method. save_action_xml is then skipped and the marker
                ' stays in place.
                conX.Close()
                Throw
            End Try

            Try

                sel_string = StringTable.GetString(121591)

                Dim selcommgt As New SqlClient.SqlCommand(sel_string, conX)
                rdrs = selcommgt.ExecuteReader

                ' Each reader row scans every node row and, for each match, every event row. The
                ' cost is readers × nodes × events comparisons.
                While rdrs.Read

                    For row = 0 To AlertGridHolder.NodeGrid.o_node_list.Rows.Count - 1
                        ' Node rows with an empty first cell are skipped before the key
                        ' comparison.
                        If AlertGridHolder.NodeGrid.o_node_list(0, row).Value <> "" Then
                            ' A node row matches when its column 5 equals the reader's key field.
                            ' That same field is later escaped into the first write.
                            If (AlertGridHolder.NodeGrid.o_node_list(5, row).Value = rdrs(StringTable.GetString(116851))) Then

                                For column = 0 To AlertGridHolder.NodeGrid.o_event_list.Rows.Count - 1
                                    ' An event row belongs to the node when event column 16 equals
                                    ' node column 4.
                                    If AlertGridHolder.NodeGrid.o_event_list(16, column).Value = AlertGridHolder.NodeGrid.o_node_list(4, row).Value Then

                                        ' The reader's field selects one of two branches. Each
                                        ' branch acts only when the node's column 3, upper-cased
                                        ' so its case is ignored, equals a branch-specific value.
                                        Select Case rdrs(StringTable.GetString(61170))
                                            Case StringTable.GetString(121735)
                                                Dim node_type As String = AlertGridHolder.NodeGrid.o_node_list(3, row).Value.ToString.ToUpper

                                                If AlertGridHolder.NodeGrid.o_node_list(3, row).Value.ToString.ToUpper = StringTable.GetString(74832) Then

                                                    Dim event_type As String = AlertGridHolder.NodeGrid.o_event_list(19, column).Value

                                                    ' Only event rows whose column 19 holds this one
                                                    ' value are changed. Any other value leaves the row
                                                    ' alone, and the scan continues.
                                                    Select Case AlertGridHolder.NodeGrid.o_event_list(19, column).Value

                                                        Case StringTable.GetString(121762)
                                                            Dim event_str As String
                                                            Try
                                                                ' The old cell value is kept so the Catch can put it
                                                                ' back.
                                                                event_str = AlertGridHolder.NodeGrid.o_event_list(20, column).Value

                                                                ' The grid cell is set before either write and is
                                                                ' restored to event_str if a write fails.
                                                                AlertGridHolder.NodeGrid.o_event_list(20, column).Value = rdrs(StringTable.GetString(121781))

                                                                ' This builds the first statement from table
                                                                ' fragments with four reader fields. Each field goes
                                                                ' through EscapeSqlValue and is followed by a
                                                                ' closing fragment.
                                                                sel_string = StringTable.GetString(121800)
                                                                sel_string = sel_string + StringTable.GetString(121869)
                                                                sel_string = sel_string + StringTable.GetString(121878) & EscapeSqlValue(rdrs(StringTable.GetString(121781))) & StringTable.GetString(10366)
                                                                sel_string = sel_string + StringTable.GetString(13181) & EscapeSqlValue(rdrs(StringTable.GetString(13244))) & StringTable.GetString(10366)
                                                                sel_string = sel_string + StringTable.GetString(24291) & EscapeSqlValue(rdrs(StringTable.GetString(61036))) & StringTable.GetString(10366)
                                                                sel_string = sel_string + StringTable.GetString(24346) & EscapeSqlValue(rdrs(StringTable.GetString(116851))) & StringTable.GetString(4828)

                                                                insert_comm = New SqlClient.SqlCommand(sel_string, conX4)
                                                                ' The affected-row count is kept but not checked, so
                                                                ' a command that matches zero rows still counts as
                                                                ' success.
                                                                Dim UTI_record As Integer = insert_comm.ExecuteNonQuery

                                                                ' The second statement appends a single escaped
                                                                ' reader field at its end, with no fragment after
                                                                ' it.
                                                                sel_string = StringTable.GetString(121913)
                                                                sel_string = sel_string + StringTable.GetString(121869)
                                                                sel_string = sel_string + StringTable.GetString(121960)
                                                                sel_string = sel_string + StringTable.GetString(122001) & EscapeSqlValue(rdrs(StringTable.GetString(106745)))

                                                                insert_comm = New SqlClient.SqlCommand(sel_string, conX4)
                                                                Dim UTI_record2 As Integer = insert_comm.ExecuteNonQuery

                                                                ' Leaving the event loop here means at most one
                                                                ' event row per matching node row is updated for
                                                                ' each reader row. The node loop keeps going.
                                                                Exit For
                                                            Catch ex As Exception

                                                                ' On any failure in either write, the cell gets back
                                                                ' its old value, the exception is swallowed, and the
                                                                ' scan moves to the next node row.
                                                                AlertGridHolder.NodeGrid.o_event_list(20, column).Value = event_str
                                                                Exit For
                                                            End Try

                                                    End Select

                                                End If

                                            ' This branch mirrors the one above. Only the required
                                            ' node type and the fragment before the first escaped
                                            ' value differ.
                                            Case StringTable.GetString(122032)
                                                If AlertGridHolder.NodeGrid.o_node_list(3, row).Value.ToString.ToUpper = StringTable.GetString(104424) Then

                                                    Dim event_type As String = AlertGridHolder.NodeGrid.o_event_list(19, column).Value

                                                    Select Case AlertGridHolder.NodeGrid.o_event_list(19, column).Value

                                                        Case StringTable.GetString(121762)
                                                            Dim event_str As String
                                                            Try
                                                                event_str = AlertGridHolder.NodeGrid.o_event_list(20, column).Value

                                                                AlertGridHolder.NodeGrid.o_event_list(20, column).Value = rdrs(StringTable.GetString(121781))

                                                                sel_string = StringTable.GetString(121800)
                                                                sel_string = sel_string + StringTable.GetString(121869)
                                                                sel_string = sel_string + StringTable.GetString(122065) & EscapeSqlValue(rdrs(StringTable.GetString(121781))) & StringTable.GetString(10366)
                                                                sel_string = sel_string + StringTable.GetString(13181) & EscapeSqlValue(rdrs(StringTable.GetString(13244))) & StringTable.GetString(10366)
                                                                sel_string = sel_string + StringTable.GetString(24291) & EscapeSqlValue(rdrs(StringTable.GetString(61036))) & StringTable.GetString(10366)
                                                                sel_string = sel_string + StringTable.GetString(24346) & EscapeSqlValue(rdrs(StringTable.GetString(116851))) & StringTable.GetString(4828)

                                                                insert_comm = New SqlClient.SqlCommand(sel_string, conX4)
                                                                Dim UTI_record As Integer = insert_comm.ExecuteNonQuery

                                                                sel_string = StringTable.GetString(121913)
                                                                sel_string = sel_string + StringTable.GetString(121869)
                                                                sel_string = sel_string + StringTable.GetString(121960)
                                                                sel_string = sel_string + StringTable.GetString(122001) & EscapeSqlValue(rdrs(StringTable.GetString(106745)))

                                                                insert_comm = New SqlClient.SqlCommand(sel_string, conX4)
                                                                Dim UTI_record2 As Integer = insert_comm.ExecuteNonQuery

                                                                Exit For
                                                            Catch ex As Exception

                                                                AlertGridHolder.NodeGrid.o_event_list(20, column).Value = event_str
                                                                Exit For
                                                            End Try

                                                    End Select

                                                End If

                                        End Select

                                    End If
                                Next

                            End If
                        End If
                    Next

                End While
                rdrs.Close()

            Catch ex As Exception
                ' Errors from reading, from grid access or from the outer matching land here and
                ' mark the pass as failed. Errors inside the per-event Try never reach this point.
                read_failed = True
            End Try

            ' These closes sit after the Try, so they run whether the pass succeeded or failed.
            conX.Close()
            conX4.Close()

            ' Action settings are saved even when read_failed is True.
            save_action_xml()

            Try
                ' A failed read or delete keeps the marker, and the next call processes it
                ' again.
                If Not read_failed Then kill_file(UPDATE_PATH + StringTable.GetString(121544))
            Catch ex As Exception

            End Try

        End If

    End Sub


    ''' <summary>
    ''' This turns a reader value into text for embedding between single quotes in SQL. Nothing and
    ''' DBNull both give an empty string.
    ''' </summary>
    Private Shared Function EscapeSqlValue(value As Object) As String

        If value Is Nothing OrElse IsDBNull(value) Then
            Return ""
        End If

        ' Each single quote becomes two, so O'Brien becomes O''Brien. Other characters pass
        ' through unchanged after CStr.
        Return CStr(value).Replace("'", "''")

    End Function

End Class
