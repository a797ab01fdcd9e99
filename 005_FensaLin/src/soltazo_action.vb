' Loads the encrypted event workflow stored in action.xml into the shared grid o_event_list,
' removes rows whose action or trigger ids no longer match an entry in o_node_list, and writes the
' grid back to disk. read_action_xml turns each event element into one event row plus one row per
' action and per date_time_trigger, all carrying the event's id in column 0. It then clears column
' 0 on rows whose id cannot be found and removes those rows. save_action_xml regroups rows by
' column 0, encrypts the same fields that reading decrypts, writes a temporary file and swaps it
' in for action.xml. remove_invalid_actions uses is_invalid_row to drop unmatched rows at once and
' saves when anything went. All methods share the grid and the RijndaelSimple key parameters, so
' element names and column numbers must stay in step between reading and saving.
Imports Messaging.Forms2.AlertGridHolder.NodeGrid

''' <summary>
''' Holds only shared procedures; the state they work on lives outside the class in o_event_list,
''' o_node_list, event_save_list and the key and path settings they reference.
''' </summary>
Public Class soltazo_action
    ''' <summary>
    ''' Rebuilds o_event_list from action.xml, then validates and prunes the rows. Errors while
    ''' loading are logged instead of raised, and a save back to disk happens only when a row was
    ''' altered or removed and IsProcessRunning reports "osc.exe".
    ''' </summary>
    Public Shared Sub read_action_xml()
        ' Set to -1 whenever a row is changed or removed; that value, not a count, is what gates
        ' the save at the end.
        Dim updated As Integer
        ' Holds 0 while a search runs and True, which is -1 as an Integer, once a match is found;
        ' it is tested against False, which is 0.
        Dim row_found As Integer

        Try
            'Read and process action.xml steps

            'Declare variables
            Dim Nodes As Xml.XmlNodeList
            Dim Node As Xml.XmlNode
            Dim xml_file_name As String

            ' Each fieldN ends up in grid column N of the row it builds, so field44 becomes column
            ' 44; columns 0 to 14 describe the event, 15 to 22 an action and 25 to 57 a
            ' date_time_trigger.
            Dim field0 As String
            Dim field1 As String
            Dim field2 As String
            Dim field3 As String
            Dim field4 As String
            Dim field5 As String
            Dim field6 As String
            Dim field7 As String
            Dim field8 As String
            Dim field9 As String
            Dim field10 As String
            Dim field11 As String
            Dim field12 As String
            Dim field13 As String
            Dim field14 As String
            Dim field15 As String
            Dim field16 As String
            Dim field17 As String
            Dim field18 As String
            Dim field19 As String
            Dim field20 As String
            Dim field21 As String
            Dim field22 As String
            Dim field25 As String
            Dim field26 As String
            Dim field27 As String
            Dim field28 As String
            Dim field29 As String
            Dim field30 As String
            Dim field31 As String
            Dim field32 As String
            Dim field33 As String
            Dim field34 As String
            Dim field35 As String
            Dim field36 As String
            Dim field37 As String
            Dim field38 As String
            Dim field39 As String
            Dim field40 As String
            Dim field41 As String
            Dim field42 As String
            Dim field43 As String
            Dim field44 As String
            Dim field45 As String
            Dim field46 As String
            Dim field47 As String
            Dim field48 As String
            Dim field49 As String
            Dim field50 As String
            Dim field51 As String
            Dim field52 As String
            Dim field53 As String
            Dim field54 As String
            Dim field55 As String
            Dim field56 As String
            Dim field57 As String


            ' Stays -1 until the current event's own row has been added to the grid, so that row
            ' is added once per event, at its first action or trigger.
            Dim trigger_row As Integer

            updated = 0
            ' Joined directly to APPLICATION_XML_FILE_PATH, so that path has to end with a
            ' directory separator.
            xml_file_name = "action.xml"
            ' The grid is cleared here and again at the start of each attempt.
            o_event_list.Rows.Clear()

            'Read the xml file
            For retry = 1 To 5
                If LOG_LEVEL = "debug" Then
                    log("", "process: reading action.xml, attempt " & retry & ".")
                End If
                ' Each of up to five attempts loads and parses the whole file; a failure anywhere
                ' inside, including a Decrypt failure, moves to the next attempt after a 500 ms
                ' pause, while success leaves the loop through Exit For.
                Try
                    ' Clearing per attempt keeps a failed attempt's partial rows from being
                    ' duplicated by the next one.
                    o_event_list.Rows.Clear()

                    Dim Xml_Doc As New Xml.XmlDocument
                    ' Loads the whole file into memory; a missing or malformed file throws here
                    ' and counts as a failed attempt.
                    Xml_Doc.Load(APPLICATION_XML_FILE_PATH & "" & xml_file_name)

                    ' The root element name must match the one save_action_xml writes, or no
                    ' events are found and the grid stays empty without any error.
                    Nodes = Xml_Doc.GetElementsByTagName("c13a46ac1d2b8c5")
                    For Each Node In Nodes

                        ' Loop through all event elements
                        If Not Node.NodeType = Xml.XmlNodeType.XmlDeclaration Then


                            ' Each child of the root is one event element; i selects it, and
                            ' everything below indexes through Node.ChildNodes.Item(i).
                            For i = 0 To Node.ChildNodes.Count - 1

                                ' Event fields 0 to 14 are blanked for each child, so an event
                                ' that lacks an element gets "" rather than the previous event's
                                ' value.
                                field0 = ""
                                field1 = ""
                                field2 = ""
                                field3 = ""
                                field4 = ""
                                field5 = ""
                                field6 = ""
                                field7 = ""
                                field8 = ""
                                field9 = ""
                                field10 = ""
                                field11 = ""
                                field12 = ""
                                field13 = ""
                                field14 = ""
                                field15 = ""
                                field16 = ""
                                field18 = ""
                                field19 = ""
                                field22 = ""
                                field20 = ""
                                field21 = ""
                                field25 = ""
                                field26 = ""
                                field28 = ""
                                field29 = ""
                                field30 = ""
                                field31 = ""
                                field32 = ""
                                field33 = ""
                                field34 = ""
                                field35 = ""
                                field36 = ""
                                field37 = ""
                                field38 = ""
                                field39 = ""
                                field40 = ""
                                field41 = ""
                                field42 = ""
                                field43 = ""
                                field44 = ""
                                field45 = ""
                                field46 = ""
                                field47 = ""
                                field48 = ""
                                field49 = ""
                                field50 = ""
                                field51 = ""
                                field52 = ""
                                field53 = ""


                                ' Reset per event so its first action or trigger adds a fresh
                                ' event row.
                                trigger_row = -1
                                ' Walks the event's child elements in document order. Plain event
                                ' elements fill fields as they are met, and action or trigger
                                ' elements emit rows using whatever has been read so far, so the
                                ' event's own elements must come before its first action or
                                ' trigger, which is the order save_action_xml writes them in.
                                For X = 0 To Node.ChildNodes.Item(i).ChildNodes.Count - 1
                                    ' Event-level elements are only taken from children named
                                    ' "event"; other root children fall through this Select
                                    ' without filling any field.
                                    Select Case Node.ChildNodes.Item(i).Name.ToString
                                        Case "event"

                                            Select Case Node.ChildNodes.Item(i).ChildNodes.Item(X).Name.ToString
                                                Case "Temp_ID"
                                                    ' Temp_ID is the event id that ties every row of the
                                                    ' event together in column 0. Like the other
                                                    ' encrypted elements it is decrypted with the shared
                                                    ' key parameters, which must equal those
                                                    ' save_action_xml passes to Encrypt.
                                                    field0 = RijndaelSimple.Decrypt(Node.ChildNodes.Item(i).ChildNodes.Item(X).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                Case "field1"
                                                    field1 = RijndaelSimple.Decrypt(Node.ChildNodes.Item(i).ChildNodes.Item(X).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                Case "field2"
                                                    field2 = RijndaelSimple.Decrypt(Node.ChildNodes.Item(i).ChildNodes.Item(X).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                Case "last_run_time"
                                                    ' Read as plain text; save_action_xml writes this
                                                    ' element blank, so any value here does not survive
                                                    ' the next save.
                                                    field3 = Node.ChildNodes.Item(i).ChildNodes.Item(X).InnerText
                                                Case "started"
                                                    field4 = Node.ChildNodes.Item(i).ChildNodes.Item(X).InnerText
                                                Case "ended"
                                                    field5 = Node.ChildNodes.Item(i).ChildNodes.Item(X).InnerText
                                                Case "Nodes_Executed"
                                                    field6 = Node.ChildNodes.Item(i).ChildNodes.Item(X).InnerText
                                                Case "Completed"
                                                    field7 = Node.ChildNodes.Item(i).ChildNodes.Item(X).InnerText
                                                Case "Triggered"
                                                    field8 = Node.ChildNodes.Item(i).ChildNodes.Item(X).InnerText
                                                Case "Group_Processing"
                                                    field9 = Node.ChildNodes.Item(i).ChildNodes.Item(X).InnerText
                                                Case "loop_id"
                                                    field10 = Node.ChildNodes.Item(i).ChildNodes.Item(X).InnerText
                                                Case "require_internet"
                                                    field11 = Node.ChildNodes.Item(i).ChildNodes.Item(X).InnerText
                                                Case "package"
                                                    ' The decrypted package value is copied into column
                                                    ' 12 of every action and trigger row as well as the
                                                    ' event row.
                                                    field12 = RijndaelSimple.Decrypt(Node.ChildNodes.Item(i).ChildNodes.Item(X).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                Case "randomize"
                                                    field13 = Node.ChildNodes.Item(i).ChildNodes.Item(X).InnerText
                                                Case "remote_pc"
                                                    ' Plain text; an empty value is replaced with "-"
                                                    ' when the event row is built in the action branch
                                                    ' below.
                                                    field14 = Node.ChildNodes.Item(i).ChildNodes.Item(X).InnerText
                                            End Select
                                    End Select

                                    ' Runs for every child element regardless of the first Select,
                                    ' picking out nested action and date_time_trigger elements,
                                    ' each of which becomes its own grid row.
                                    Select Case Node.ChildNodes.Item(i).ChildNodes.Item(X).Name.ToString
                                        Case "action"
                                            Dim Action_Field_Values As String()
                                            ' The first action or trigger of an event adds the
                                            ' event row before its own row, so the grid holds the
                                            ' event row first, then the children in file order.
                                            ' Example: an event with one action then two triggers
                                            ' gives four rows, all with the same column 0.
                                            If trigger_row = -1 Then
                                                If field14 = "" Then
                                                    ' Keeps the event row's remote_pc cell non-empty
                                                    ' when the file has no value.
                                                    field14 = "-"
                                                End If
                                                Dim Temp_Field_Values As String() = {field0, field1, field2, field3, field4, field5, field6, field7, field8, field9, field10, field11, field12, field13, field14,
                                                    "", "", "", "", "", "", "", "", "", "",
                                                    "", "", "", "", "", "", "", "", "", "",
                                                    "", "", "", "", "", "", "", "", "", "",
                                                    "", "", "", "", "", "", "", "", "", "",
                                                    "", "", ""}
                                                ' The array has 58 entries, one per grid column 0 to
                                                ' 57; a change to the column count must be matched
                                                ' in all the row arrays here and in the trigger
                                                ' branch.
                                                o_event_list.Rows.Add(Temp_Field_Values)
                                                trigger_row = 0
                                            End If

                                            ' Action fields are reset for each action element, so
                                            ' one action's values do not carry into the next.
                                            field15 = ""
                                            field16 = ""
                                            field17 = ""
                                            field18 = ""
                                            field19 = ""
                                            field22 = ""
                                            field20 = ""
                                            field21 = ""


                                            ' Reads the action's children by name; unknown names
                                            ' are ignored, and a repeated name keeps its last
                                            ' value.
                                            For m = 0 To Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Count - 1
                                                Select Case Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).Name.ToString
                                                    Case "Temp_ID"
                                                        ' The action's Temp_ID goes to column 15;
                                                        ' save_action_xml writes it back from that column,
                                                        ' encrypted.
                                                        field15 = RijndaelSimple.Decrypt(Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                    Case "action_id"
                                                        ' action_id lands in column 16, the value that the
                                                        ' validation below and is_invalid_row look up in
                                                        ' column 4 of o_node_list; a non-empty column 16 is
                                                        ' also what marks a row as an action when saving.
                                                        field16 = RijndaelSimple.Decrypt(Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                    Case "next_action_id"
                                                        field17 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "alt_action_id"
                                                        field18 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "timer_id"
                                                        field19 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "return_value"
                                                        field20 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "alert_id"
                                                        field21 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                End Select
                                            Next

                                            ' Action row layout: columns 0, 1, 2 and 12 repeat the
                                            ' event's id, field1, field2 and package so the row
                                            ' stays grouped with its event, columns 15 to 22 hold
                                            ' the action, and the rest are blank.
                                            Action_Field_Values = {field0, field1, field2, "", "", "", "", "", "", "", "", "", field12, "", "",
                                                field15, field16, field17, field18, field19, field20, field21, field22,
                                                "", "", "", "", "", "", "", "", "", "",
                                                "", "", "", "", "", "", "", "", "", "",
                                                "", "", "", "", "", "", "", "", "", "",
                                                "", "", "", "", ""}
                                            o_event_list.Rows.Add(Action_Field_Values)
                                        Case "date_time_trigger"
                                            Dim Trigger_Field_Values As String()
                                            If trigger_row = -1 Then
                                                ' When a trigger comes before any action, the event
                                                ' row holds fields 0 to 14.
                                                Dim Temp_Field_Values As String() = {field0, field1, field2, field3, field4, field5, field6, field7, field8, field9, field10, field11, field12, field13, field14,
                                                    "", "", "", "", "", "", "", "", "", "",
                                                    "", "", "", "", "", "", "", "", "", "",
                                                    "", "", "", "", "", "", "", "", "", "",
                                                    "", "", "", "", "", "", "", "", "", "",
                                                    "", "", ""}
                                                o_event_list.Rows.Add(Temp_Field_Values)
                                                trigger_row = 0
                                            End If
                                            ' Trigger fields are reset for every date_time_trigger
                                            ' element.
                                            field25 = ""
                                            field26 = ""
                                            field27 = ""
                                            field28 = ""
                                            field29 = ""
                                            field30 = ""
                                            field31 = ""
                                            field32 = ""
                                            field33 = ""
                                            field34 = ""
                                            field35 = ""
                                            field36 = ""
                                            field37 = ""
                                            field38 = ""
                                            field39 = ""
                                            field40 = ""
                                            field41 = ""
                                            field42 = ""
                                            field43 = ""
                                            field44 = ""
                                            field45 = ""
                                            field46 = ""
                                            field47 = ""
                                            field48 = ""
                                            field49 = ""
                                            field50 = ""
                                            field51 = ""
                                            field52 = ""
                                            field53 = ""
                                            field54 = ""
                                            field55 = ""
                                            field56 = ""
                                            field57 = ""


                                            For m = 0 To Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Count - 1
                                                Select Case Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).Name.ToString
                                                    Case "Temp_ID"
                                                        ' The trigger's Temp_ID goes to column 25;
                                                        ' save_action_xml writes a trigger only when that
                                                        ' column is non-empty.
                                                        field25 = RijndaelSimple.Decrypt(Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                    Case "date_time_trigger_id"
                                                        field26 = RijndaelSimple.Decrypt(Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                    Case "Alert"
                                                        field27 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "Suspend"
                                                        field28 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "varA"
                                                        ' varA, varD and varE are decrypted while varB and
                                                        ' varC are plain text; save_action_xml applies the
                                                        ' same split.
                                                        field29 = RijndaelSimple.Decrypt(Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                    Case "varB"
                                                        field30 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "varC"
                                                        field31 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "varD"
                                                        field32 = RijndaelSimple.Decrypt(Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                    Case "varE"
                                                        field33 = RijndaelSimple.Decrypt(Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                    Case "loop_sleep"
                                                        field34 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "date_time_trigger_run"
                                                        field35 = RijndaelSimple.Decrypt(Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                    Case "day_of_month"
                                                        field36 = RijndaelSimple.Decrypt(Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                    Case "time_start"
                                                        field37 = RijndaelSimple.Decrypt(Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                    Case "time_end"
                                                        field38 = RijndaelSimple.Decrypt(Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                    Case "interval_scale"
                                                        field39 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "interval"
                                                        field40 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "interval_calculation"
                                                        field41 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "specific_days_of_week"
                                                        field42 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "exclude_weekends"
                                                        field43 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "run_once"
                                                        field44 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                        ' An empty run_once is stored as 0, which the
                                                        ' implicit conversion turns into the text "0"; any
                                                        ' other text is kept as it is.
                                                        If Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText = "" Then
                                                            field44 = 0
                                                        Else
                                                            field44 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                        End If
                                                    Case "randomize_start"
                                                        field45 = RijndaelSimple.Decrypt(Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                    Case "Randomize_time"
                                                        field46 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "willrepeat"
                                                        field47 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "repeatN"
                                                        ' repeatN and repeatTimes follow the same rule as
                                                        ' run_once: empty becomes "0", anything else is
                                                        ' copied unchanged.
                                                        If Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText = "" Then
                                                            field48 = 0
                                                        Else
                                                            field48 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                        End If
                                                    Case "repeatTimes"
                                                        If Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText = "" Then
                                                            field49 = 0
                                                        Else
                                                            field49 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                        End If
                                                    Case "start_in_day"
                                                        field50 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "date_value"
                                                        field51 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "time_value"
                                                        ' time_value and Repeat_Details are decrypted, while
                                                        ' date_value beside them is plain text.
                                                        field52 = RijndaelSimple.Decrypt(Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                    Case "Repeat_Details"
                                                        field53 = RijndaelSimple.Decrypt(Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                    Case "recurring_trigger_id"
                                                        field54 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "No_End_DateTime"
                                                        field55 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "infinite_Recurring_start_in_day"
                                                        field56 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                    Case "using_triggered_interval"
                                                        field57 = Node.ChildNodes.Item(i).ChildNodes.Item(X).ChildNodes.Item(m).InnerText
                                                End Select
                                            Next

                                            ' Trigger row layout: columns 0, 1, 2 and 12 come from
                                            ' the event, 25 to 57 hold the trigger, and the action
                                            ' columns 15 to 22 stay blank, which is how later code
                                            ' tells the two kinds apart.
                                            Trigger_Field_Values = {field0, field1, field2, "", "", "", "", "", "", "", "", "", field12,
                                                "", "", "", "", "", "", "", "", "", "", "", "",
                                                field25, field26, field27, field28, field29, field30, field31, field32, field33, field34, field35,
                                                field36, field37, field38, field39, field40, field41, field42, field43, field44, field45, field46, field47, field48, field49, field50, field51,
                                                field52, field53, field54, field55, field56, field57}
                                            o_event_list.Rows.Add(Trigger_Field_Values)
                                    End Select
                                Next

                            Next
                        End If
                    Next

                    ' Reached only when the whole file parsed without an exception, so no further
                    ' attempt is made.
                    Exit For
                Catch ex As Exception
                    ' After a failure the loop waits 500 ms and tries again; after five failures
                    ' it ends with whatever rows the last attempt added before failing, and the
                    ' validation below still runs on them.
                    log("", "process: selected_variable failed " & retry & ".")
                    Threading.Thread.Sleep(500)
                End Try
                ' Runs after failed attempts only, since a successful one has already left the
                ' loop.
                If LOG_LEVEL = "debug" Then log("", "process: selected variable retried " & retry & ".")
            Next

        Catch ex As Exception
            ' Catches anything outside the per-attempt handler; the method carries on to
            ' validation with the grid as it stands.
            log("", "error while reading action.xml")
        End Try

        'Clear references to actions and functions that no longer exist
        updated = 0
        ' This pass only clears columns 0 and 4 and never removes rows, so the index range fixed
        ' at the start stays valid; removal is left to the bottom-up pass below.
        For i As Integer = 0 To o_event_list.Rows.Count - 1
            If o_event_list.Item(0, i).Value <> "" Then
                ' Event rows have both columns 16 and 26 blank and are skipped, so only action and
                ' trigger rows are checked.
                If o_event_list.Item(16, i).Value <> "" Or o_event_list.Item(26, i).Value <> "" Then
                    'Check to see if the calling action is valid and exist
                    row_found = 0
                    If o_event_list.Item(16, i).Value <> "" Then
                        ' Linear search of o_node_list column 4 for the action id; a node row with
                        ' a blank column 4 is never a match.
                        For j As Integer = 0 To o_node_list.Rows.Count - 1
                            If o_node_list.Item(4, j).Value <> "" Then
                                Dim check_func As String = (o_node_list.Item(4, j).Value & "." & o_event_list.Item(16, i).Value)
                                If o_node_list.Item(4, j).Value = o_event_list.Item(16, i).Value Then
                                    ' True stored in an Integer becomes -1.
                                    row_found = True
                                    Exit For
                                End If
                            End If
                        Next
                        ' No node carries this action id, so the action is dropped from its event.
                        If row_found = False Then
                            'Set the called action to nothing

                            For k As Integer = o_event_list.Rows.Count - 1 To 0 Step -1
                                ' When an action id is missing from o_node_list, column 4 is
                                ' cleared on every row that shares this event id. Column 4 is
                                ' saved as "started". The action row itself is then marked for removal.
                                If o_event_list.Item(0, i).Value = o_event_list.Item(0, k).Value Then
                                    o_event_list.Item(4, k).Value = ""
                                    updated = -1
                                End If
                            Next
                            ' Clearing column 0 marks the row for the removal pass; it comes after
                            ' the k loop because that loop compares against this row's column 0.
                            o_event_list.Item(0, i).Value = ""
                            updated = -1
                        End If
                    End If

                    'Check function

                    If o_event_list.Item(26, i).Value <> "" Then
                        row_found = 0
                        If o_event_list.Item(26, i).Value.ToString().ToUpper.IndexOf("HTTPS://") = -1 Then
                            ' Otherwise the trigger id must equal column 4 of some o_node_list
                            ' row, the same list the action ids are checked against.
                            For j As Integer = 0 To o_node_list.Rows.Count - 1
                                If o_node_list.Item(4, j).Value <> "" Then
                                    Dim check_func As String = (o_node_list.Item(4, j).Value & "." & o_event_list.Item(26, i).Value)
                                    If o_event_list.Item(26, i).Value <> "" Then
                                        If Not o_event_list.Item(26, i).Value.ToString().ToUpper.IndexOf("HTTPS://") <> -1 Then
                                            If o_node_list.Item(4, j).Value = o_event_list.Item(26, i).Value Then
                                                row_found = True
                                                Exit For
                                            End If
                                        Else
                                            Continue For
                                        End If
                                    Else
                                        row_found = True
                                        Exit For
                                    End If
                                End If
                            Next
                        Else
                            row_found = True
                        End If
                        ' An unmatched trigger only has its own column 0 cleared; unlike an
                        ' unmatched action, the event's started value in column 4 is left alone.
                        If row_found = False Then
                            'Set the called action to nothing
                            o_event_list.Item(0, i).Value = ""
                            updated = -1
                        End If
                    End If
                End If
            End If
        Next


        'Try to delete rows without an id
        row_found = 0
        ' Runs bottom-up so RemoveAt does not shift rows not yet visited. A row goes only when
        ' column 1 is non-empty and column 0 is empty, so rows whose event has a blank field1 stay
        ' even when column 0 was cleared.
        For x As Integer = o_event_list.Rows.Count - 1 To 0 Step -1
            If o_event_list.Item(1, x).Value <> "" Then
                If o_event_list.Item(0, x).Value = "" Then
                    o_event_list.Rows.RemoveAt(x)
                    updated = -1
                End If
            End If
        Next

        'If changes were made then save to file/close the file
        If IsProcessRunning("osc.exe") AndAlso updated = -1 Then
            ' Otherwise the pruned grid stays in memory only and action.xml keeps the removed rows
            ' until a later save.
            save_action_xml()
        End If
    End Sub

    ''' <summary>
    ''' Writes o_event_list to action.xml through a temporary file: events are regrouped by column
    ''' 0, each with its action and trigger rows nested beneath, and the same fields read_action_xml
    ''' decrypts are encrypted here. Any error ends in the empty outer Catch, so the caller is not
    ''' told whether the save happened.
    ''' </summary>
    Public Shared Sub save_action_xml()

        'Write workflow to the action.Xml file
        Dim tempArray(9) As String

        If LOG_LEVEL = "debug" Then log("", "saving the action.xml file")

        Try
            ' Path of the temporary file; action.xml is replaced only after this file has been
            ' fully written and closed.
            Dim New_action_file As String

            'If the save file exists then delete it
            If Dir(APPLICATION_XML_FILE_PATH & "action_save.xml", FileAttribute.Normal) <> "" Then
                Try
                    Kill(APPLICATION_XML_FILE_PATH & "action_save.xml")

                Catch ex As Exception
                    ' A failed delete is only logged, and the save goes on.
                    log("", "xml file is not sendable to recycle bin")
                End Try
            End If

            'Set the temp file  name
            New_action_file = APPLICATION_XML_FILE_PATH & "action_temp.xml"

            ' Builds the list of distinct event ids in order of first appearance: for column 0
            ' values "E1", "E1", "E2", "E1" it ends as E1, E2. Rows with a blank column 0 are left
            ' out and so are not written.
            event_save_list.Items.Clear()
            For i As Integer = 0 To o_event_list.Rows.Count - 1
                Dim i_reset As Integer = 0
                Dim temp_string As String = o_event_list.Item(0, i).Value
                If o_event_list.Item(0, i).Value <> "" Then
                    For j As Integer = 0 To event_save_list.Items.Count - 1
                        If event_save_list.Items.Item(j) = o_event_list.Item(0, i).Value Then
                            temp_string = o_event_list.Item(0, i).Value
                            i_reset = -1
                            Exit For
                        End If
                    Next
                    If i_reset = 0 Then
                        event_save_list.Items.Add(o_event_list.Item(0, i).Value)
                    End If
                End If
            Next


            'Create and open a new Xml document for writing
            Dim xmlwriter As New Xml.XmlTextWriter(New_action_file, Nothing)

            'Define Formatting
            With xmlwriter
                .Indentation = 2
                .Formatting = Xml.Formatting.Indented

                'Create a new Xml document
                .WriteStartDocument()

                'Create Main Element
                .WriteStartElement("c13a46ac1d2b8c5")


                'Add the version to the file tag
                .WriteStartAttribute("_1b21ec327e5fc1fa1")
                ' The version is written as an attribute of the root element. read_action_xml does
                ' not read it. An XML name cannot begin with a digit (the file would not load), so
                ' the attribute's name starts with "_".
                .WriteString(XML_VERSION)
                .WriteEndAttribute()


                'Write the Xml file
                For i As Integer = 0 To event_save_list.Items.Count - 1

                    ' Each event id is written inside its own handler, and a failure aborts the
                    ' whole save rather than skipping that event.
                    Try

                        'Start writing field values to file
                        For X As Integer = 0 To o_event_list.Rows.Count - 1
                            ' The first row with this id supplies the event-level elements; after
                            ' read_action_xml that is the event row, since it is added before its
                            ' actions and triggers.
                            If o_event_list.Item(0, X).Value <> "" Then
                                If o_event_list.Item(0, X).Value = event_save_list.Items.Item(i) Then

                                    'Start writing field values to file
                                    .WriteStartElement("event")

                                    ' Temp_ID, field1, field2 and package are encrypted; the set
                                    ' of encrypted elements here must match the set
                                    ' read_action_xml decrypts, or a plain value would be fed to
                                    ' Decrypt and fail the load.
                                    .WriteElementString("Temp_ID", RijndaelSimple.Encrypt(o_event_list.Item(0, X).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                    .WriteElementString("field1", RijndaelSimple.Encrypt(o_event_list.Item(1, X).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                    .WriteElementString("field2", RijndaelSimple.Encrypt(o_event_list.Item(2, X).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))

                                    ' last_run_time is written blank whatever column 3 holds.
                                    .WriteElementString("last_run_time", "")
                                    ' started comes from column 4, which the validation in
                                    ' read_action_xml clears on every row of an event that lost an
                                    ' action.
                                    .WriteElementString("started", CStr(o_event_list.Item(4, X).Value))
                                    .WriteElementString("ended", CStr(o_event_list.Item(5, X).Value))
                                    .WriteElementString("Nodes_Executed", CStr(o_event_list.Item(6, X).Value))
                                    .WriteElementString("Completed", CStr(o_event_list.Item(7, X).Value))
                                    .WriteElementString("Triggered", CStr(o_event_list.Item(8, X).Value))
                                    .WriteElementString("Group_Processing", CStr(o_event_list.Item(9, X).Value))
                                    .WriteElementString("loop_id", CStr(o_event_list.Item(10, X).Value))
                                    .WriteElementString("require_internet", CStr(o_event_list.Item(11, X).Value))
                                    .WriteElementString("package", RijndaelSimple.Encrypt(o_event_list.Item(12, X).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                    .WriteElementString("randomize", CStr(o_event_list.Item(13, X).Value))


                                    .WriteElementString("remote_pc", CStr(o_event_list.Item(14, X).Value))

                                    ' Second scan of the whole grid: every row with this event id
                                    ' and a non-empty column 16 becomes an action element, in grid
                                    ' order.
                                    For I2 As Integer = 0 To o_event_list.Rows.Count - 1
                                        If o_event_list.Item(0, I2).Value <> "" Then
                                            If o_event_list.Item(0, I2).Value = event_save_list.Items.Item(i) Then

                                                'Start writing Child feild values to file
                                                If o_event_list.Item(16, I2).Value <> "" Then
                                                    .WriteStartElement("action")
                                                    ' Columns 15 and 16 are encrypted, while
                                                    ' next_action_id through alert_id are written as
                                                    ' plain text, matching how they are read.
                                                    .WriteElementString("Temp_ID", RijndaelSimple.Encrypt(CStr(o_event_list.Item(15, I2).Value), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                                    .WriteElementString("action_id", RijndaelSimple.Encrypt(CStr(o_event_list.Item(16, I2).Value), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                                    .WriteElementString("next_action_id", CStr(o_event_list.Item(17, I2).Value))
                                                    .WriteElementString("alt_action_id", CStr(o_event_list.Item(18, I2).Value))
                                                    .WriteElementString("timer_id", CStr(o_event_list.Item(19, I2).Value))
                                                    .WriteElementString("return_value", CStr(o_event_list.Item(20, I2).Value))
                                                    .WriteElementString("alert_id", CStr(o_event_list.Item(21, I2).Value))
                                                    .WriteEndElement()
                                                End If
                                            End If
                                        End If
                                    Next

                                    ' Third scan: this event's trigger rows are written after all
                                    ' its actions, so the file holds event fields, then actions,
                                    ' then triggers, whatever the grid order.
                                    For I2 As Integer = 0 To o_event_list.Rows.Count - 1
                                        Dim Temp_Event_ID2 As String = o_event_list.Item(0, I2).Value

                                        If o_event_list.Item(0, I2).Value <> "" Then

                                            If o_event_list.Item(0, I2).Value = event_save_list.Items.Item(i) Then
                                                ' Triggers are picked by column 25, their Temp_ID,
                                                ' while validation looks at column 26; a trigger row
                                                ' is written only when column 25 is non-empty.
                                                If o_event_list.Item(25, I2).Value <> "" Then
                                                    .WriteStartElement("date_time_trigger")

                                                    'Start writing Child feild values to file
                                                    .WriteElementString("Temp_ID", RijndaelSimple.Encrypt(CStr(o_event_list.Item(25, I2).Value), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                                    .WriteElementString("date_time_trigger_id", RijndaelSimple.Encrypt(CStr(o_event_list.Item(26, I2).Value), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                                    .WriteElementString("Alert", CStr(o_event_list.Item(27, I2).Value))
                                                    .WriteElementString("Suspend", CStr(o_event_list.Item(28, I2).Value))
                                                    .WriteElementString("varA", RijndaelSimple.Encrypt(CStr(o_event_list.Item(29, I2).Value), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                                    .WriteElementString("varB", CStr(o_event_list.Item(30, I2).Value))
                                                    .WriteElementString("varC", CStr(o_event_list.Item(31, I2).Value))
                                                    .WriteElementString("varD", RijndaelSimple.Encrypt(CStr(o_event_list.Item(32, I2).Value), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                                    .WriteElementString("varE", RijndaelSimple.Encrypt(CStr(o_event_list.Item(33, I2).Value), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                                    .WriteElementString("loop_sleep", CStr(o_event_list.Item(34, I2).Value))
                                                    .WriteElementString("date_time_trigger_run", RijndaelSimple.Encrypt(CStr(o_event_list.Item(35, I2).Value), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))

                                                    'Start writing Child feild values to file - day_of_month
                                                    .WriteElementString("day_of_month", RijndaelSimple.Encrypt(CStr(o_event_list.Item(36, I2).Value), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                                    .WriteElementString("time_start", RijndaelSimple.Encrypt(CStr(o_event_list.Item(37, I2).Value), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                                    .WriteElementString("time_end", RijndaelSimple.Encrypt(CStr(o_event_list.Item(38, I2).Value), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                                    .WriteElementString("interval_scale", CStr(o_event_list.Item(39, I2).Value))
                                                    .WriteElementString("interval", CStr(o_event_list.Item(40, I2).Value))
                                                    .WriteElementString("interval_calculation", CStr(o_event_list.Item(41, I2).Value))
                                                    .WriteElementString("specific_days_of_week", CStr(o_event_list.Item(42, I2).Value))
                                                    .WriteElementString("exclude_weekends", CStr(o_event_list.Item(43, I2).Value))
                                                    ' run_once, repeatN and repeatTimes go out as
                                                    ' stored; read_action_xml turns a blank one into "0"
                                                    ' when it loads them back.
                                                    .WriteElementString("run_once", CStr(o_event_list.Item(44, I2).Value))
                                                    .WriteElementString("randomize_start", RijndaelSimple.Encrypt(CStr(o_event_list.Item(45, I2).Value), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                                    .WriteElementString("Randomize_time", CStr(o_event_list.Item(46, I2).Value))
                                                    .WriteElementString("willrepeat", CStr(o_event_list.Item(47, I2).Value))
                                                    .WriteElementString("repeatN", CStr(o_event_list.Item(48, I2).Value))
                                                    .WriteElementString("repeatTimes", CStr(o_event_list.Item(49, I2).Value))
                                                    .WriteElementString("start_in_day", CStr(o_event_list.Item(50, I2).Value))
                                                    .WriteElementString("date_value", CStr(o_event_list.Item(51, I2).Value))
                                                    .WriteElementString("time_value", RijndaelSimple.Encrypt(CStr(o_event_list.Item(52, I2).Value), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                                    .WriteElementString("Repeat_Details", RijndaelSimple.Encrypt(CStr(o_event_list.Item(53, I2).Value), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                                    .WriteElementString("recurring_trigger_id", CStr(o_event_list.Item(54, I2).Value))
                                                    .WriteElementString("No_End_DateTime", CStr(o_event_list.Item(55, I2).Value))
                                                    .WriteElementString("infinite_Recurring_start_in_day", CStr(o_event_list.Item(56, I2).Value))
                                                    .WriteElementString("using_triggered_interval", CStr(o_event_list.Item(57, I2).Value))
                                                    .WriteEndElement()

                                                End If
                                            End If
                                        End If
                                    Next

                                    ' Closes the event element; Exit For stops the search so each
                                    ' event id is written once, from its first row.
                                    .WriteEndElement()
                                    Exit For

                                End If
                            End If
                        Next

                    Catch ex As Exception
                        ' A failure while writing one event is logged, followed by a 1 s pause,
                        ' then the writer is closed and the save is abandoned, so action.xml is
                        ' left as it was.
                        log("", "error while writing action to xml")
                        Threading.Thread.Sleep(1000)
                        .Close()
                        ' Rethrown to the outer handler, which swallows it, so the rename steps
                        ' below are skipped.
                        Throw
                    End Try
                Next

                ' Closing the writer flushes and releases action_temp.xml before it is renamed.
                .WriteEndDocument()
                .Close()
            End With


            'Try renaming files
            Try
                ' Swap sequence: the current file becomes action_save.xml, the new file takes its
                ' name, then the backup is deleted; if any step throws, the Catch puts the backup
                ' back under the old name.
                If Dir(APPLICATION_XML_FILE_PATH & "action.xml", FileAttribute.Normal) <> "" Then
                    Rename(APPLICATION_XML_FILE_PATH & "action.xml", APPLICATION_XML_FILE_PATH & "action_save.xml")
                End If
                Rename(New_action_file, APPLICATION_XML_FILE_PATH & "action.xml")
                If Dir(APPLICATION_XML_FILE_PATH & "action_save.xml", FileAttribute.Normal) <> "" Then
                    Kill(APPLICATION_XML_FILE_PATH & "action_save.xml")
                End If
            Catch ex As Exception
                ' If this restore throws as well, the error reaches the empty outer Catch and
                ' nothing is reported.
                Rename(APPLICATION_XML_FILE_PATH & "action_save.xml", APPLICATION_XML_FILE_PATH & "action.xml")
            End Try
        Catch ex As Exception

        End Try

        ' Logged even when the save failed, since the outer Catch does not leave the method.
        If LOG_LEVEL = "debug" Then log("", "finished saving the action.xml file")
    End Sub
    ''' <summary>
    ''' Removes every action or trigger row that is_invalid_row rejects, leaving event rows in
    ''' place, and saves when anything was removed. Unlike read_action_xml it does not check for
    ''' "osc.exe" before saving, and any exception is swallowed.
    ''' </summary>
    Public Shared Sub remove_invalid_actions()

        Try

            Dim updated As Integer = 0
            ' The search runs from the bottom so that RemoveAt does not shift the rows still to be
            ' checked. Every row whose own action or trigger id matches no node is removed, and the
            ' event's other rows remain.
            For j As Integer = o_event_list.Rows.Count - 1 To 0 Step -1
                If is_invalid_row(j) Then
                    o_event_list.Rows.RemoveAt(j)
                    updated = -1
                End If
            Next

            ' -1 means at least one row was removed.
            If updated = -1 Then
                save_action_xml()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Tells whether grid row r is an action or trigger row whose id matches no node. Only
    ''' o_node_list rows with a non-empty column 0 count, and the row's columns 16 and 26 are each
    ''' compared with that node's column 4.
    ''' </summary>
    Private Shared Function is_invalid_row(ByVal r As Integer) As Boolean
        For j As Integer = 0 To o_node_list.Rows.Count - 1
            If o_node_list.Item(0, j).Value <> "" Then
                ' Compared even when column 16 is blank, so a blank action id matches a counted
                ' node whose column 4 is blank.
                If o_event_list.Item(16, r).Value = o_node_list.Item(4, j).Value Then Return False
                If o_event_list.Item(26, r).Value <> "" AndAlso o_event_list.Item(26, r).Value = o_node_list.Item(4, j).Value Then Return False
            End If
        Next
        ' Reached when no node matched: True for an action or trigger row, False for an event row
        ' with both ids blank. Example: column 16 "A9", column 26 "" and nodes whose column 4
        ' holds "A1" and "A2" give True, so the row is removed.
        Return o_event_list.Item(16, r).Value <> "" Or o_event_list.Item(26, r).Value <> ""
    End Function
End Class
