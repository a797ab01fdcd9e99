Imports System.IO

Partial Public Class generic

    ''' <summary>
    ''' The text of one update file, which is then deleted so it is applied once; "" when it cannot
    ''' be read (a file still being written is read on a later pass).
    ''' </summary>
    Public Shared Function read_update_files(ByVal file_name As String) As String
        Try
            Dim content As String = File.ReadAllText(file_name)
            File.Delete(file_name)
            Return content
        Catch ex As Exception
            soltazo_logger.log("", "read_update_files: cannot read " & file_name)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Writes the update (token) file UPDATE_PATH &amp; name: content, "~" and the token itself, so
    ''' a pass that reads the file back sees the token and does not write it again.
    ''' </summary>
    Public Shared Sub save_update_file(ByVal content As Object, ByVal name As String)
        Try
            File.WriteAllText(soltazo_public_variables.UPDATE_PATH & name, content & "~" & name)
        Catch ex As Exception
            soltazo_logger.log("", "save_update_file failed: " & name)
        End Try
    End Sub

    ''' <summary>
    ''' Triggers the events of one group: every o_event_list row whose package (column 12) is the
    ''' group gets Triggered (8) and Group_Processing (9) set to -1.
    ''' </summary>
    Public Shared Sub execute_group_events(ByVal group_name As String)
        For r As Integer = 0 To frm_Data.o_event_list.Rows.Count - 1
            If ("" & frm_Data.o_event_list(12, r).Value).ToUpper = ("" & group_name).ToUpper AndAlso "" & frm_Data.o_event_list(0, r).Value <> "" Then
                frm_Data.o_event_list(8, r).Value = "-1"
                frm_Data.o_event_list(9, r).Value = "-1"
            End If
        Next
    End Sub

    ''' <summary>Clears Triggered (8) and Group_Processing (9) on every event before a group runs.</summary>
    Public Shared Sub PrepareGroupEvents()
        For r As Integer = 0 To frm_Data.o_event_list.Rows.Count - 1
            If "" & frm_Data.o_event_list(0, r).Value <> "" Then
                frm_Data.o_event_list(8, r).Value = "0"
                frm_Data.o_event_list(9, r).Value = "0"
            End If
        Next
    End Sub

    Public Shared ReadOnly Property node_commands_file As String
        Get
            Return soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\node_commands.xml"
        End Get
    End Property

    ''' <summary>Loads node_commands.xml (one &lt;command&gt; per row, &lt;c0&gt;.. per column) into o_node_commands; 005 and 006 start with it.</summary>
    Public Shared Sub read_node_commands_xml()
        Try
            If Not File.Exists(node_commands_file) Then Exit Sub
            Dim doc As New Xml.XmlDocument
            doc.Load(node_commands_file)
            frm_Data.o_node_commands.Rows.Clear()
            For Each node As Xml.XmlNode In doc.GetElementsByTagName("command")
                Dim values(frm_Data.o_node_commands.Columns.Count - 1) As Object
                For c As Integer = 0 To values.Length - 1
                    Dim cell As Xml.XmlNode = node.SelectSingleNode("c" & c)
                    values(c) = If(cell Is Nothing, "", cell.InnerText)
                Next
                frm_Data.o_node_commands.Rows.Add(values)
            Next
        Catch ex As Exception
            soltazo_logger.log("", "read_node_commands_xml failed: " & ex.Message)
        End Try
    End Sub

End Class
