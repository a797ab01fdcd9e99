Imports System.IO
Imports System.Xml

''' <summary>
''' The scanner's generic members: the scanned-data file, the node grid as the scanner last saw it
''' (UPDATE_PATH\scanned_data.xml, one node element per row with its cells c0 to c62).
''' </summary>
Partial Public Class generic

    Public Shared ReadOnly Property scanned_data_file As String
        Get
            Return UPDATE_PATH & "scanned_data.xml"
        End Get
    End Property

    ''' <summary>
    ''' Writes every node row to the scanned-data file. refid names the node that changed ("" after
    ''' a whole pass); it is kept as the file's changed attribute.
    ''' </summary>
    Public Shared Sub save_scanned_data_xml(ByVal refid As Object)
        Dim grid As DataGridView = frm_Data.o_node_list
        For attempt As Integer = 1 To 3
            Try
                Dim temp_file As String = scanned_data_file & ".tmp"
                Using writer As New XmlTextWriter(temp_file, Nothing)
                    writer.Formatting = Formatting.Indented
                    writer.WriteStartDocument()
                    writer.WriteStartElement("scanned_data")
                    writer.WriteAttributeString("changed", CStr(refid & ""))
                    writer.WriteAttributeString("time", CStr(Now))
                    For row As Integer = 0 To grid.Rows.Count - 1
                        If grid.Rows(row).IsNewRow OrElse grid(0, row).Value & "" = "" Then Continue For
                        writer.WriteStartElement("node")
                        For col As Integer = 0 To grid.Columns.Count - 1
                            writer.WriteElementString("c" & col, CStr(grid(col, row).Value & ""))
                        Next
                        writer.WriteEndElement()
                    Next
                    writer.WriteEndElement()
                    writer.WriteEndDocument()
                End Using
                If File.Exists(scanned_data_file) Then File.Delete(scanned_data_file)
                File.Move(temp_file, scanned_data_file)
                Exit For
            Catch ex As Exception
                log("", "save_scanned_data_xml(" & attempt & ") => " & ex.Message)
                Threading.Thread.Sleep(500)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Adds the rows of the scanned-data file to the node grid.
    ''' </summary>
    Public Shared Sub read_scanned_data_xml()
        Try
            If Not File.Exists(scanned_data_file) Then Exit Sub
            Dim grid As DataGridView = frm_Data.o_node_list
            Dim doc As New XmlDocument()
            doc.Load(scanned_data_file)
            For Each node As XmlNode In doc.GetElementsByTagName("node")
                Dim values(grid.Columns.Count - 1) As Object
                For Each cell As XmlNode In node.ChildNodes
                    Dim col As Integer = CInt(cell.Name.Substring(1))
                    If col < values.Length Then values(col) = cell.InnerText
                Next
                grid.Rows.Add(values)
            Next
        Catch ex As Exception
            log("", "read_scanned_data_xml() => " & ex.Message)
        End Try
    End Sub

End Class
