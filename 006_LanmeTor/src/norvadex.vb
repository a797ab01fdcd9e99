' Exchanges single messages through small XML files. save_message_xml writes one message_entry to
' a timestamp-named file in the application XML folder. read_message_xml loads a given file and
' hands its fields back through ByRef arguments. The element names the saver writes are the ones
' the reader matches, so both methods must change together. Errors in either method are logged,
' followed by a half-second pause, and are never raised to the caller.
Imports System.Xml

Public Class norvadex

    REM ******************************************************************************************************
    REM ** Read the message from the xml file(calling applcation still must check msgbox value).
    REM ******************************************************************************************************
    Public Shared Sub read_message_xml(fle As String, ByRef dte As String, ByRef reference_id As String, ByRef popup As String, ByRef msg As String, ByRef value As String, ByRef source As String, ByRef type As String)
        Dim xmlnode As XmlNodeList
        Dim node As XmlNode

        ' Dir returns an empty string when no normal file matches, so a missing file leaves every
        ' ByRef argument untouched and logs nothing.
        If Dir(fle, FileAttribute.Normal) <> "" Then

            Try

                REM ** Create new xml document
                Dim doc As New XmlDocument
                doc.Load(fle)

                REM ** Read the document
                xmlnode = doc.GetElementsByTagName("message_entry")
                ' When a file holds several message_entry elements, each one overwrites the
                ' outputs, so the last entry's values are returned.
                For Each node In xmlnode
                    If node.NodeType <> XmlNodeType.XmlDeclaration Then

                        REM ** Clear variables
                        dte = ""
                        msg = ""

                        REM ** Loop through recordset fields
                        For i As Integer = 0 To node.ChildNodes.Count - 1

                            REM** Get the values from the xml file
                            If node.ChildNodes.Item(i).Name.ToString = "DTE" Then : dte = node.ChildNodes.Item(i).InnerText : End If
                            ' Names are compared case-sensitively, so a differently spelled
                            ' element is ignored and its output keeps its prior value.
                            If node.ChildNodes.Item(i).Name.ToString = "reference_id" Then : reference_id = node.ChildNodes.Item(i).InnerText : End If
                            If node.ChildNodes.Item(i).Name.ToString = "popup" Then : popup = node.ChildNodes.Item(i).InnerText : End If
                            If node.ChildNodes.Item(i).Name.ToString = "msg" Then : msg = node.ChildNodes.Item(i).InnerText : End If
                            If node.ChildNodes.Item(i).Name.ToString = "value" Then : value = node.ChildNodes.Item(i).InnerText : End If
                            If node.ChildNodes.Item(i).Name.ToString = "source" Then : source = node.ChildNodes.Item(i).InnerText : End If
                            If node.ChildNodes.Item(i).Name.ToString = "type" Then : type = node.ChildNodes.Item(i).InnerText : End If

                        Next
                    End If
                Next

            Catch ex As Exception
                soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "read_message_xml()> Error on read_message_xml")
                ' The exception details are discarded and the method returns normally after 500
                ' ms, so outputs may be partly filled and the caller cannot tell a failed read
                ' from an empty file.
                Threading.Thread.Sleep(500)
            End Try

        End If

    End Sub

    REM ******************************************************************************************************
    REM ** Save the message to the xml file(calling application must already has check if message is enabled)
    REM ******************************************************************************************************
    Public Shared Sub save_message_xml(reference_id As String, popup As String, message As String, value As String, type As String)

        ' A message is written only when alerts are enabled or when reference_id equals TIMEOUT in
        ' any letter case.
        Dim fle As String

        REM ** Make sure the alerts are enabled before writing the message; or it is the reference_id "timeout" special message
        If soltazo_public_variables.ALERTS_ENABLED = True Or reference_id.ToUpper = "TIMEOUT" Then

            REM ** Set xml file
            fle = soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\norvadex" & Now.Year & Now.Month & Now.Day & Now.Hour & Now.Minute & Now.Second & Now.Millisecond & ".xml"

            REM ** Write xml file
            Try
                ' Passing Nothing as the encoding makes XmlTextWriter write UTF-8 and leave the
                ' encoding attribute out of the declaration.
                Dim writer As XmlTextWriter = New XmlTextWriter(fle, Nothing)
                writer.Indentation = 2
                writer.Formatting = Formatting.Indented

                writer.WriteStartDocument()
                writer.WriteStartElement("msg")
                writer.WriteStartAttribute("Version")
                writer.WriteString("1.00")
                writer.WriteEndAttribute()

                writer.WriteStartElement("message_entry")
                ' Now is turned into text implicitly using the current culture, so the DTE format
                ' depends on machine settings, and read_message_xml returns it as a plain string.
                writer.WriteElementString("DTE", Now)
                writer.WriteElementString("reference_id", reference_id)
                writer.WriteElementString("popup", popup)
                writer.WriteElementString("msg", message)
                writer.WriteElementString("value", value)
                ' source is always this program's assembly name rather than a parameter, which
                ' lets a reader see which application wrote the message.
                writer.WriteElementString("source", My.Application.Info.AssemblyName)
                writer.WriteElementString("type", type)

                REM ** Close
                writer.WriteEndElement()
                writer.WriteEndElement()
                writer.WriteEndDocument()
                writer.Close()

            Catch ex As Exception
                ' After logging, the message is dropped, with no retry and no exception reaching
                ' the caller.
                soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "save_message_xml()> Error writing message to xml file")
                Threading.Thread.Sleep(500)
            End Try

        End If

    End Sub



End Class
