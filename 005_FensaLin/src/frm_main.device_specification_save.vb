' Saves the rows of the shared device specification grid to an XML file, running the save as up to
' three attempts. Each attempt opens an XmlTextWriter on a path built from the application XML
' path and the device specification file name, writes a root element stamped with the XML version,
' then writes one record element per row whose first cell is filled. Most cells go through
' RijndaelSimple.Encrypt with the settings in encryption_variables before they are written. A
' failed attempt is logged, its writer is closed and the thread sleeps before the next try, and
' success leaves the loop at once.
Imports System.Data.SqlClient
Imports System.Xml
Imports System.IO
Imports System.IO.Ports
Imports System.Threading
Imports Newtonsoft.Json
Imports System.Drawing.Printing
Imports System.Data.Odbc
Imports System.Drawing.Text
Imports System.ServiceProcess
Imports EASendMail
Imports Chilkat
Imports System.Web.Script.Serialization
Imports Twilio
Imports Twilio.Rest.Api.V2010.Account
Imports Twilio.Types
Imports System.Configuration.Install
Imports AppRoot.Forms2.AlertGridHolder

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared, so it works on NodeGrid.o_device_specification and the shared settings rather than
    ''' on a form instance. It returns nothing and throws nothing: after three failed attempts it
    ''' simply returns, and only the log shows that the file was not written.
    ''' </summary>
    Public Shared Sub save_device_specification_xml()
        'declaration
        Dim parent_tag As String = language.language_constant_300
        Dim x As Integer

        ' Three attempts at most. Each failure adds a 500 ms sleep, so three failures block the
        ' caller for about 1500 ms before it returns.
        For x = 1 To 3
            ' Attempt logging happens only when the upper-cased LOG_LEVEL matches the verbose
            ' constant, so at other levels only failures are logged.
            If soltazo_public_variables.LOG_LEVEL.ToUpper = language.language_constant_9 Then soltazo_logger.log("", language.language_constant_170 + CType(x, String) + language.language_constant_57)
            ' Declared inside the loop and set to Nothing so the catch block can tell whether the
            ' constructor got far enough to need closing.
            Dim writer As XmlTextWriter = Nothing
            Try
                'build xml cde


                writer = New XmlTextWriter(soltazo_public_variables.APPLICATION_XML_FILE_PATH + language.language_constant_58 + parent_tag, Nothing)
                ' Indentation only takes effect together with Formatting.Indented on the next
                ' line, giving two spaces per nesting level.
                writer.Indentation = 2
                writer.Formatting = System.Xml.Formatting.Indented
                writer.WriteStartDocument()
                ' Everything written after this goes inside the root element, which stays open
                ' until the row loop ends.
                writer.WriteStartElement(language.language_constant_182) 'root
                ' The version attribute must be written before any child element, because
                ' XmlTextWriter accepts attributes only while the start tag is still open.
                writer.WriteStartAttribute(language.language_constant_34) ' write attributes
                writer.WriteString(CType(soltazo_public_variables.XML_VERSION, String))
                writer.WriteEndAttribute()
                ' The loop walks every grid row by index, so the records appear in the same order
                ' as the grid rows.
                For rows As Integer = 0 To NodeGrid.o_device_specification.Rows.Count - 1
                    ' A row whose key cell (column 0) is empty is skipped entirely and produces no
                    ' record element.
                    If NodeGrid.o_device_specification(0, rows).Value <> "" Then
                        Try


                            ' Opens one record element per row. The child elements below are
                            ' written in a fixed order and each one maps to one grid column, so
                            ' changing a column index or a constant changes the layout of the
                            ' saved file.
                            writer.WriteStartElement(language.language_constant_112) 'next record
                            'grab data table here
                            writer.WriteElementString(language.language_constant_67, CType(NodeGrid.o_device_specification(0, rows).Value, String)) 'key 
                            writer.WriteElementString(language.language_constant_4, CType(NodeGrid.o_device_specification(1, rows).Value, String)) 'value
                            writer.WriteElementString(language.language_constant_77, CType(NodeGrid.o_device_specification(2, rows).Value, String)) 'value
                            writer.WriteElementString(language.language_constant_78, CType(NodeGrid.o_device_specification(3, rows).Value, String)) 'value
                            ' Columns 4 to 13 pass through RijndaelSimple.Encrypt with the same
                            ' pass phrase, salt, hash algorithm, iteration count, init vector and
                            ' key size, so all of these fields share one set of settings and the
                            ' file holds the returned text, not the grid value.
                            writer.WriteElementString(language.language_constant_98, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(4, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString(language.language_constant_99, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(5, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString(language.language_constant_100, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(6, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString(language.language_constant_101, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(7, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString(language.language_constant_102, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(8, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString(language.language_constant_103, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(9, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString(language.language_constant_104, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(10, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString(language.language_constant_105, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(11, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString(language.language_constant_106, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(12, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString(language.language_constant_107, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(13, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            ' Columns 14 and 15 go into the file unencrypted, in between the
                            ' encrypted columns on either side.
                            writer.WriteElementString(language.language_constant_108, CType(NodeGrid.o_device_specification(14, rows).Value, String)) 'value
                            writer.WriteElementString(language.language_constant_109, CType(NodeGrid.o_device_specification(15, rows).Value, String)) 'value
                            ' Columns 16 to 28 are encrypted again with the same settings.
                            writer.WriteElementString(language.language_constant_110, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(16, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString(language.language_constant_111, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(17, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString(language.language_constant_133, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(18, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString(language.language_constant_134, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(19, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString(language.language_constant_135, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(20, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString(language.language_constant_147, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(21, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            ' Some element names here are literal strings instead of language
                            ' constants, so they stay the same whatever the language table holds.
                            writer.WriteElementString("Profile", RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(22, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString(language.language_constant_148, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(23, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString(language.language_constant_149, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(24, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString(language.language_constant_150, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(25, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString(language.language_constant_151, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(26, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString("Property_Location", RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(27, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString("Property_Title", RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(28, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            ' Column 29 is written as plain text, while columns 30 and 31 on
                            ' either side of the next lines are encrypted.
                            writer.WriteElementString("Camera_Mount", CType(NodeGrid.o_device_specification(29, rows).Value, String)) 'value
                            writer.WriteElementString("Additional_Information", RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(30, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            writer.WriteElementString(language.language_constant_152, RijndaelSimple.Encrypt(CType(NodeGrid.o_device_specification(31, rows).Value, String), CType(encryption_variables.passPhrase, String), CType(encryption_variables.saltValue, String), CType(encryption_variables.hashAlgorithm, String), CType(encryption_variables.passwordIterations, Integer), CType(encryption_variables.initVector, String), CType(encryption_variables.keySize, Integer))) 'value
                            ' The last three elements are plain text taken from columns 32, 34 and
                            ' 35, in that order.
                            writer.WriteElementString(language.language_constant_153, CType(NodeGrid.o_device_specification(32, rows).Value, String)) 'value
                            writer.WriteElementString(language.language_constant_154, CType(NodeGrid.o_device_specification(34, rows).Value, String)) 'value
                            writer.WriteElementString(language.language_constant_189, CType(NodeGrid.o_device_specification(35, rows).Value, String)) 'value
                            ' Closes the record element so the next row's record becomes a sibling
                            ' under the root.
                            writer.WriteEndElement() ' end device on own line
                        Catch
                            ' If any cell conversion or write for this row throws, the open
                            ' element is closed and the loop moves on to the next row, so one bad
                            ' row does not abandon the whole file.
                            writer.WriteEndElement()
                        End Try
                    End If
                Next
                ' Closes the root element once every row has been visited.
                writer.WriteEndElement()
                ' WriteEndDocument closes any elements still left open, so the output is always
                ' well-formed at this point.
                writer.WriteEndDocument()
                ' Close flushes the buffered output and releases the file handle. It has to run
                ' before Exit For, or the file could stay locked and incomplete.
                writer.Close()
                ' Exit For skips the rest of the loop body as well, so the end-of-attempt log line
                ' after the Try runs only after a failed attempt.
                Exit For 'exit our for loop 3 times to write our file.
            Catch ex As Exception
                ' Every failure is logged whatever LOG_LEVEL is set to, but the exception details
                ' are not included in the message.
                soltazo_logger.log("", language.language_constant_190)
                ' Nothing here means the constructor itself threw (for example, the file could not
                ' be opened), so there is no writer to close.
                If writer IsNot Nothing Then
                    Try
                        ' Closing releases the file handle so the next attempt can recreate the
                        ' file, and errors from Close are swallowed so they cannot escape the
                        ' retry loop.
                        writer.Close()
                    Catch
                    End Try
                End If
                ' A half-second pause before the next attempt gives a briefly locked file time to
                ' free up. Example: attempt 1 fails, the thread sleeps 500 ms, attempt 2 succeeds
                ' and exits the loop.
                System.Threading.Thread.Sleep(500)
            End Try

            ' Written only on the verbose log level and only after a failed attempt. It records
            ' the attempt number, so a run that fails twice and then succeeds shows entries for
            ' attempts 1 and 2 only.
            If soltazo_public_variables.LOG_LEVEL.ToUpper = language.language_constant_9 Then soltazo_logger.log("", language.language_constant_201 + CType(x, String) + language.language_constant_57)
        Next
    End Sub

End Class
