''' <summary>
''' Node-command lookups that soltazo_general1 does not hold, and the controller file save that some
''' callers name under this class.
''' </summary>
Public Class soltazo_general2
    ''' <summary>
    ''' The text put before and after a value in alert messages for a device: columns 7 and 8 of
    ''' the o_node_commands row whose make (2), model (3) and class (4) match. Both stay as given
    ''' when no row matches.
    ''' </summary>
    Public Shared Sub get_node_command_prefix_postfix_strings(ByVal mfg_name As String, ByVal mfg_model As String, ByVal device_class As String, ByRef prefix As String, ByRef postfix As String)
        If mfg_name = "" Or mfg_model = "" Or device_class = "" Then Exit Sub
        For i = 0 To frm_Data.o_node_commands.Rows.Count - 1
            Try
                If frm_Data.o_node_commands(2, i).Value.ToString.ToUpper.Trim = mfg_name.ToUpper.Trim AndAlso
                   frm_Data.o_node_commands(3, i).Value.ToString.ToUpper.Trim = mfg_model.ToUpper.Trim AndAlso
                   frm_Data.o_node_commands(4, i).Value.ToString.ToUpper.Trim = device_class.ToUpper.Trim Then
                    prefix = "" & frm_Data.o_node_commands(7, i).Value
                    postfix = "" & frm_Data.o_node_commands(8, i).Value
                    Exit For
                End If
            Catch ex As Exception
            End Try
        Next
    End Sub

    Public Shared Sub save_controller_xml()
        soltazo_general1.save_controller_xml()
    End Sub
End Class

''' <summary>Reads a value out of page text.</summary>
Public Class soltazo_www
    ''' <summary>
    ''' The text between "[data_key]" and "[/data_key]" in page; "" when the markers are absent.
    ''' </summary>
    Public Shared Function get_page_value(ByVal page As String, ByVal start_marker As String, ByVal end_marker As String, ByVal mode As Integer, ByVal field_name As String) As String
        If start_marker = "" Then start_marker = "[data_key]"
        If end_marker = "" Then end_marker = "[/data_key]"
        Dim s As Integer = page.IndexOf(start_marker)
        If s < 0 Then Return ""
        s += start_marker.Length
        Dim e As Integer = page.IndexOf(end_marker, s)
        If e < 0 Then Return ""
        Return page.Substring(s, e - s)
    End Function
End Class
