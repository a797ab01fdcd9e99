' Finds an option's display text by matching a command row in a grid on six key columns, ignoring
' case, and moves category entries between a category.xml file and a category grid.
' read_category_xml parses each category_entry element, passes its name, subcategory and display
' text to the main form's category list updater, then calls save_category_xml to rewrite the file
' from the grid. Both file routines try up to five times and sleep 500 ms after any exception.
' Saving is skipped while the main form's first-scan box is checked.
Imports System.IO
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Management.ManagementObjectSearcher
Imports System.Management.ManagementObject
Imports System.Xml
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Security.Cryptography


Partial Public Class generic


    ''' <summary>
    ''' Scans o_node_commands for the first row whose columns 0 to 4 and 6 equal category,
    ''' subcategory, make, model, class and option command, ignoring case. It returns that row's
    ''' column 5, or an empty string if no row matches. For example, a row with column 6 "ON"
    ''' matches option_command "on".
    ''' </summary>
    Public Shared Function get_node_option_display_lookup(ByVal cat As Object, ByVal subcat As Object, ByVal make As Object, ByVal model As Object, ByVal command_class As Object, ByVal option_command As Object, ByVal postfix_display As Object) As Object

        Dim SQLcommand(99) As String
        Dim r As Integer
        Dim display As String

        display = ""
        Try
            For r = 0 To gds.o_node_commands.Rows.Count - 1
                ' Rows with an empty column 0 are skipped without being compared.
                If gds.o_node_commands(0, r).Value <> "" Then
                    ' An exception on one row, such as a Nothing cell or argument, is swallowed,
                    ' and the scan goes on to the next row.
                    Try

                        '''Case when category,sub category, make, model , class and command name equals
                        If gds.o_node_commands(0, r).Value.ToUpper = cat.ToString.ToUpper Then
                            If gds.o_node_commands(1, r).Value.ToUpper = subcat.ToString.ToUpper Then
                                If gds.o_node_commands(2, r).Value.ToUpper = make.ToString.ToUpper Then
                                    If gds.o_node_commands(3, r).Value.ToUpper = model.ToString.ToUpper Then
                                        If gds.o_node_commands(4, r).Value.ToUpper = command_class.ToString.ToUpper Then
                                            If gds.o_node_commands(6, r).Value.ToUpper = option_command.ToString.ToUpper Then
                                                display = gds.o_node_commands(5, r).Value
                                                ' The first match wins, so any later duplicate rows
                                                ' are ignored.
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    Catch ex As Exception

                    End Try
                End If
            Next
        Catch ex As Exception

        End Try
        Return display
    End Function
    
    
    Public Shared Sub read_category_xml()
        Dim this_xmldoc As XmlDocument
        Dim nodeList As XmlNodeList
        Dim XMLnode As XmlNode
        Dim node As XmlNode

        Dim category_name As String
        Dim subcategory_name As String
        Dim category_display As String
        Dim i As Integer
        Dim errcnt As Integer = 1

        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log("", "STARTING READ_CATEGORY_XML")
        End If

        Dim xmlfile As String
        xmlfile = soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\category.xml"

        ' Each failed attempt falls through to the catch, which sleeps and retries, so the file is
        ' read at most five times.
        For errcnt = 1 To 5
            Try
                this_xmldoc = New XmlDocument()        'Load the file.
                this_xmldoc.Load(xmlfile)

                nodeList = this_xmldoc.GetElementsByTagName("category_entry")

                For Each node In nodeList

                    If node.NodeType <> XmlNodeType.XmlDeclaration Then

                        ' These are reset for every entry, so a missing child element gives an
                        ' empty string instead of the previous entry's value.
                        category_name = ""
                        subcategory_name = ""
                        category_display = ""

                        ' Child elements are matched by name in any order, and if a name appears
                        ' twice, the last one wins.
                        For i = 0 To node.ChildNodes.Count - 1
                            If node.ChildNodes.Item(i).Name.ToString = "category_name" Then
                                category_name = node.ChildNodes.Item(i).InnerText
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "subcategory_name" Then
                                subcategory_name = node.ChildNodes.Item(i).InnerText
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "category_display" Then
                                category_display = node.ChildNodes.Item(i).InnerText
                            End If
                        Next

                        ' Every entry is passed on, even when some of its fields are empty.
                        frm_main.update_category_list(category_name, subcategory_name, category_display)
                    End If

                Next
                ' This call sits inside the retry block, so a save failure makes the whole file be
                ' re-read and every entry be passed to update_category_list again.
                save_category_xml()

            Catch ex As Exception
                soltazo_logger.log("", "Is category.xml being created by web services? Retrying 500ms.")
                'Pause for .5 sec if the XML is locked by web service
                Thread.Sleep(500)
                Continue For
            End Try
            ' This is reached only when the attempt succeeds. After five failures the loop ends
            ' without raising an error.
            Exit For
        Next errcnt
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log("", "FINISHED READ_CATEGORY_XML")
        End If
    End Sub
    
    
    Public Shared Sub save_category_xml()

        Dim errcnt As Integer = 1
        Dim acct_xmlfile As String

        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log("", "STARTING SAVE_CATEGORY_XML")
        End If

        ' While the first-scan box is checked, nothing is written, and only the debug log lines
        ' run.
        If Not frm_main.o_first_scan.Checked Then

            ' Joined with the path and a backslash, this gives path\.\category.xml, which resolves
            ' to the same file that read_category_xml loads.
            acct_xmlfile = ".\category.xml"

            For errcnt = 1 To 5
                Dim xmldoc As XmlTextWriter = Nothing
                Try
                    'Create a new xml file.
                    xmldoc = New XmlTextWriter(soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\" & acct_xmlfile, Nothing)

                    xmldoc.Indentation = 2
                    xmldoc.Formatting = System.Xml.Formatting.Indented

                    'Specify the XML document's version number.
                    xmldoc.WriteStartDocument()

                    xmldoc.WriteStartElement("category_data")
                    xmldoc.WriteStartAttribute("XML_Version")
                    xmldoc.WriteString(soltazo_public_variables.XML_VERSION)
                    xmldoc.WriteEndAttribute()

                    Dim i As Integer

                    ' The entries are written in grid row order, and rows with an empty column 0
                    ' are left out.
                    For i = 0 To gds.o_category_list.Rows.Count - 1
                        Dim t As String
                        t = gds.o_category_list(0, i).Value & "-" & gds.o_category_list(2, i).Value
                        If gds.o_category_list(0, i).Value <> "" Then
                            xmldoc.WriteStartElement("category_entry")

                            xmldoc.WriteElementString("category_name", gds.o_category_list(0, i).Value)
                            '''sub category entry
                            Try
                                xmldoc.WriteElementString("subcategory_name", gds.o_category_list(1, i).Value)
                            Catch ex As Exception
                                xmldoc.WriteElementString("subcategory_name", "")
                            End Try

                            xmldoc.WriteElementString("category_display", gds.o_category_list(2, i).Value)

                            xmldoc.WriteEndElement()
                        End If
                    Next

                    'End the start of the children.
                    xmldoc.WriteEndElement()

                    'Write the end tag for the root element.
                    xmldoc.WriteEndDocument()

                    'Close the XmlTextWriter.
                    xmldoc.Close()

                Catch ex As Exception
                    ' The writer is closed here to release the file before the next attempt, which
                    ' opens the same path again. Any error from closing is ignored.
                    If xmldoc IsNot Nothing Then
                        Try
                            xmldoc.Close()
                        Catch
                        End Try
                    End If
                    soltazo_logger.log("", "Is category.xml being created by web services? Retrying 500ms.")
                    'Pause for .5 sec if the XML is locked by web service
                    Thread.Sleep(500)
                    ' The retry starts the whole file over from the beginning, because the
                    ' constructor recreates it.
                    Continue For
                End Try
                Exit For
            Next
        End If
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log("", "FINISHED SAVE_CATEGORY_XML")
        End If
    End Sub

    
End Class
