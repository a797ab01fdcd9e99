' Loads routine definitions from an XML file into the frm_Data.o_routine_data grid, and writes
' that grid back to the same file. Both methods build the path from
' soltazo_public_variables.APPLICATION_XML_FILE_PATH and ROUTINE_XML_FILE_NAME, and both use
' _ROUTINE_XML_SESSION_NODE as the element for one routine. Reading joins each routine to the
' first o_node_list row whose column 4 holds the same session, so o_node_list must be filled
' before read_routine_xml runs. The grid columns are: 0 session, 1 and 2 copied from o_node_list,
' 3 to 11 routine fields, 12 and 13 blank, 14 root folder and 15 process.
Imports System.Xml
Imports System.IO
Imports System.Data.SqlClient
Public Class soltazo_routine
    ''' <summary>
    ''' ROUTINE XML FILE
    ''' </summary>
    Public Shared Sub read_routine_xml()
        Dim xml_node_list As XmlNodeList
        Dim xml_node As XmlNode
        Dim _ROUTINE_XML_FILE_NAME = ROUTINE_XML_FILE_NAME
        ' The grid is cleared once the file has loaded, so a missing, unreadable or malformed file
        ' leaves the grid's routines as they were; a failure part way through leaves only the
        ' routines read so far. Errors are caught below and logged.
        Try
            Dim xml_doc As XmlDocument = New XmlDocument
            xml_doc.Load(soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\" & _ROUTINE_XML_FILE_NAME)
            frm_Data.o_routine_data.Rows.Clear()
            ' GetElementsByTagName finds matching elements at any depth in the document, in
            ' document order.
            xml_node_list = xml_doc.GetElementsByTagName(_ROUTINE_XML_SESSION_NODE)

            For Each xml_node In xml_node_list
                If xml_node.NodeType <> XmlNodeType.XmlDeclaration Then

                    ' Every field starts empty, so a child element missing from the file leaves a
                    ' blank cell.
                    Dim ROUTINE_SESSION As String = ""
                    Dim ROUTINE_SESSION_NAME As String = ""
                    Dim ROUTINE_TABLE_NODE As String = ""
                    Dim ROUTINE_COMPONENT_EXE_NAME As String = ""
                    Dim ROUTINE_COMPONENT_PARAMETERS As String = ""
                    Dim ROUTINE_ADDIN_COMPONENT_EXE_NAME As String = ""
                    Dim ROUTINE_ADDIN_COMPONENT_PARAMETERS As String = ""
                    Dim ROUTINE_FSO_COMPONENT_EXE_NAME As String = ""
                    Dim ROUTINE_FSO_COMPONENT_PARAMETERS As String = ""
                    Dim ROUTINE_SHEDULE As String = ""
                    Dim ROUTINE_SESSION_ROOT_FOLDER_NAME As String = ""
                    Dim ROUTINE_PROCESS As String = ""

                    ' Child names are matched exactly and case-sensitively. Unknown children, such
                    ' as ROUTINE_SHEDULE_TIME written by save_routine_xml, are ignored, and if a
                    ' name repeats, the last one wins.
                    For i = 0 To xml_node.ChildNodes.Count - 1
                        If xml_node.ChildNodes.Item(i).Name.ToString = "ROUTINE_SESSION" Then
                            ROUTINE_SESSION = xml_node.ChildNodes.Item(i).InnerText
                        End If
                        If xml_node.ChildNodes.Item(i).Name.ToString = "ROUTINE_SESSION_NAME" Then
                            ROUTINE_SESSION_NAME = xml_node.ChildNodes.Item(i).InnerText
                        End If
                        If xml_node.ChildNodes.Item(i).Name.ToString = "ROUTINE_TABLE_NODE" Then
                            ROUTINE_TABLE_NODE = xml_node.ChildNodes.Item(i).InnerText
                        End If
                        If xml_node.ChildNodes.Item(i).Name.ToString = "ROUTINE_COMPONENT_EXE_NAME" Then
                            ROUTINE_COMPONENT_EXE_NAME = xml_node.ChildNodes.Item(i).InnerText
                        End If
                        If xml_node.ChildNodes.Item(i).Name.ToString = "ROUTINE_COMPONENT_PARAMETERS" Then
                            ROUTINE_COMPONENT_PARAMETERS = xml_node.ChildNodes.Item(i).InnerText
                        End If
                        If xml_node.ChildNodes.Item(i).Name.ToString = "ROUTINE_ADDIN_COMPONENT_EXE_NAME" Then
                            ROUTINE_ADDIN_COMPONENT_EXE_NAME = xml_node.ChildNodes.Item(i).InnerText
                        End If
                        If xml_node.ChildNodes.Item(i).Name.ToString = "ROUTINE_ADDIN_COMPONENT_PARAMETERS" Then
                            ROUTINE_ADDIN_COMPONENT_PARAMETERS = xml_node.ChildNodes.Item(i).InnerText
                        End If
                        If xml_node.ChildNodes.Item(i).Name.ToString = "ROUTINE_FSO_COMPONENT_EXE_NAME" Then
                            ROUTINE_FSO_COMPONENT_EXE_NAME = xml_node.ChildNodes.Item(i).InnerText
                        End If
                        If xml_node.ChildNodes.Item(i).Name.ToString = "ROUTINE_FSO_COMPONENT_PARAMETERS" Then
                            ROUTINE_FSO_COMPONENT_PARAMETERS = xml_node.ChildNodes.Item(i).InnerText
                        End If
                        If xml_node.ChildNodes.Item(i).Name.ToString = "ROUTINE_SHEDULE" Then
                            ROUTINE_SHEDULE = xml_node.ChildNodes.Item(i).InnerText
                        End If
                        If xml_node.ChildNodes.Item(i).Name.ToString = "ROUTINE_SESSION_ROOT_FOLDER_NAME" Then
                            ROUTINE_SESSION_ROOT_FOLDER_NAME = xml_node.ChildNodes.Item(i).InnerText
                        End If
                        If xml_node.ChildNodes.Item(i).Name.ToString = "ROUTINE_PROCESS" Then
                            ROUTINE_PROCESS = xml_node.ChildNodes.Item(i).InnerText
                        End If

                    Next
                    ' A routine whose session matches no o_node_list row is never added, so it
                    ' drops out of the grid and out of the next save.
                    For i = 0 To frm_Data.o_node_list.Rows.Count - 1
                        If frm_Data.o_node_list(4, i).Value = ROUTINE_SESSION Then
                            ' Columns 12 and 13 are filled with empty strings to keep the column
                            ' positions that save_routine_xml reads by index.
                            Dim new_row() As String = {ROUTINE_SESSION, frm_Data.o_node_list(0, i).Value, frm_Data.o_node_list(1, i).Value, ROUTINE_SESSION_NAME, ROUTINE_TABLE_NODE, ROUTINE_COMPONENT_EXE_NAME, ROUTINE_COMPONENT_PARAMETERS, ROUTINE_ADDIN_COMPONENT_EXE_NAME, ROUTINE_ADDIN_COMPONENT_PARAMETERS, ROUTINE_FSO_COMPONENT_EXE_NAME, ROUTINE_FSO_COMPONENT_PARAMETERS, ROUTINE_SHEDULE, "", "", ROUTINE_SESSION_ROOT_FOLDER_NAME, ROUTINE_PROCESS}
                            frm_Data.o_routine_data.Rows.Add(new_row)
                            Exit For
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            ' The message carries only ex.Message, without the stack trace, and the log type is
            ' empty.
            log("", "error while reading routine.xml: " & ex.Message)
        End Try

    End Sub

    Public Shared Sub save_routine_xml()
        Dim _ROUTINE_XML_FILE_NAME = ROUTINE_XML_FILE_NAME
        ' XmlTextWriter with no encoding writes UTF-8 and replaces any existing file, so every
        ' routine not in the grid is lost from the file.
        Dim writer As New XmlTextWriter(soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\" & _ROUTINE_XML_FILE_NAME, Nothing)

        writer.Indentation = 2
        ' Indentation only takes effect when Formatting is Indented.
        writer.Formatting = Formatting.Indented

        ' New XML Declaration
        writer.WriteStartDocument()

        ' Root element; each saved row becomes one child element named by
        ' _ROUTINE_XML_SESSION_NODE.
        writer.WriteStartElement("ROUTINETRANSFER")
        For i = 0 To frm_Data.o_routine_data.Rows.Count - 1
            ' An error in one row is caught so that the remaining rows are still written.
            Try
                ' Rows with an empty session column are skipped.
                If frm_Data.o_routine_data(0, i).Value <> "" Then
                    writer.WriteStartElement(_ROUTINE_XML_SESSION_NODE)

                    writer.WriteElementString("ROUTINE_SESSION", frm_Data.o_routine_data(0, i).Value)
                    writer.WriteElementString("ROUTINE_SESSION_NAME", frm_Data.o_routine_data(3, i).Value)
                    writer.WriteElementString("ROUTINE_TABLE_NODE", frm_Data.o_routine_data(4, i).Value)
                    writer.WriteElementString("ROUTINE_COMPONENT_EXE_NAME", frm_Data.o_routine_data(5, i).Value)
                    writer.WriteElementString("ROUTINE_COMPONENT_PARAMETERS", frm_Data.o_routine_data(6, i).Value)
                    writer.WriteElementString("ROUTINE_ADDIN_COMPONENT_EXE_NAME", frm_Data.o_routine_data(7, i).Value)
                    writer.WriteElementString("ROUTINE_ADDIN_COMPONENT_PARAMETERS", frm_Data.o_routine_data(8, i).Value)
                    writer.WriteElementString("ROUTINE_FSO_COMPONENT_EXE_NAME", frm_Data.o_routine_data(9, i).Value)
                    writer.WriteElementString("ROUTINE_FSO_COMPONENT_PARAMETERS", frm_Data.o_routine_data(10, i).Value)
                    writer.WriteElementString("ROUTINE_SHEDULE", frm_Data.o_routine_data(11, i).Value)
                    ' These two elements are always written empty, and read_routine_xml does not
                    ' read them back.
                    writer.WriteElementString("ROUTINE_SHEDULE_TIME", "")
                    writer.WriteElementString("ROUTINE_SCHEDULE_WEEKDAY_LIST", "")
                    ' Columns 1, 2, 12 and 13 are not saved; on reading, columns 1 and 2 come
                    ' again from o_node_list.
                    writer.WriteElementString("ROUTINE_SESSION_ROOT_FOLDER_NAME", frm_Data.o_routine_data(14, i).Value)
                    writer.WriteElementString("ROUTINE_PROCESS", frm_Data.o_routine_data(15, i).Value)

                    writer.WriteEndElement()

                End If
            Catch ex As Exception
            End Try
        Next
        writer.WriteEndElement()
        writer.WriteEndDocument()
        ' Closing writes out the buffered XML and releases the file for the next read.
        writer.Close()
    End Sub

End Class
