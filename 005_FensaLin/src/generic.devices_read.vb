' Rebuilds the device list from an XML file by clearing the node grid and the alert-state table,
' then loading the file with up to five attempts half a second apart. Each CONFIG element becomes
' one device. Its child elements are matched by name against string-table entries, and some are
' decrypted with the shared key settings while others are taken as plain text. The collected
' values go to add_node_list_record in one fixed positional order. Only devices with a non-blank
' alert key are added, and each of them also gets a row in AlertState.LAST_EMAIL_ALERT. An error
' in one child or one device is swallowed so the rest still load, while a failure to load the file
' itself triggers a retry.
Imports System.Xml
Imports System.Threading
Imports Messaging

Partial Public Class generic

    ''' <summary>
    ''' Reads shared state (LOG_LEVEL, APPLICATION_XML_FILE_PATH and the key settings passed to
    ''' RijndaelSimple.Decrypt) and writes to the form's grid and to AlertState. It touches a
    ''' Windows Forms control and pumps messages, so it belongs on the thread that owns the form. It
    ''' returns nothing; the grid rows and the alert table are its output.
    ''' </summary>
    Public Shared Sub read_device_xml()
        ' Unlike the per-device variables further down, this and field_09 are declared outside the
        ' node loop. Both are reset for every CONFIG element, so a missing child leaves the field
        ' empty, and field_17 picks that empty value up too.
        Dim field_08 As String
        Dim field_09 As String
        Dim dummy As String
        Dim nodeList As XmlNodeList
        Dim node As XmlNode
        Dim xmlfile As String
        ' The name is joined to APPLICATION_XML_FILE_PATH with a backslash at load time, so the
        ' file must sit directly in that folder.
        xmlfile = "devices.xml"

        ' Cleared once, before any attempt, so after a successful read the grid holds only the
        ' devices from this read. If all five attempts fail, the grid stays empty.
        Forms2.AlertGridHolder.NodeGrid.o_node_list.Rows.Clear()
        ' Passing the full Length clears every element of the two-dimensional table, resetting
        ' both the key and the time column of every row to default values before new rows are
        ' written.
        Array.Clear(AlertState.LAST_EMAIL_ALERT, 0, AlertState.LAST_EMAIL_ALERT.Length)

        Dim Current_XML As Integer
        ' Starts one below the first row index because the counter is incremented before each
        ' write, so the first accepted device lands in row 0.
        Current_XML = -1

        'attempt to read the configuration xml file
        Dim iterator As Integer
        ' Up to five load attempts. A successful pass leaves through Exit For, and a failed one
        ' waits 500 ms and tries again, so the worst case spends about two and a half seconds
        ' sleeping before giving up silently.
        For iterator = 1 To 5
            ' Written only when LOG_LEVEL equals FULL, ignoring case, so "full" and "Full" also
            ' enable these progress lines.
            If LOG_LEVEL.ToUpper = "FULL" Then soltazo_logger.log("", "READING DEVICES XML FILE: " & iterator & StringTable.GetString(14559))
            Try

                Dim xmldoc As New XmlDocument
                ' Load reads and parses the whole file at once. A missing, locked or malformed
                ' file throws here and sends control to the outer Catch, which triggers the retry,
                ' before any device has been added.
                xmldoc.Load(APPLICATION_XML_FILE_PATH & "\" & xmlfile)
                ' GetElementsByTagName returns every CONFIG element at any depth, in document
                ' order. That order becomes the order of the grid rows and of the LAST_EMAIL_ALERT
                ' rows.
                nodeList = xmldoc.GetElementsByTagName("CONFIG")

                For Each node In nodeList
                    If node.NodeType <> XmlNodeType.XmlDeclaration Then
                        Try
                            ' These locals are declared with initializers inside the loop, so
                            ' every CONFIG element starts from empty strings. A child missing from
                            ' one device can never inherit the value of the previous device.
                            Dim device_name As String = ""
                            Dim field_02 As String = ""
                            Dim field_03 As String = ""
                            Dim field_04 As String = ""
                            Dim alert_key As String = ""
                            Dim field_06 As String = ""
                            Dim field_07 As String = ""
                            Dim field_10 As String = ""
                            Dim field_11 As String = ""
                            Dim field_12 As String = ""
                            Dim field_13 As String = ""
                            Dim field_14 As String = ""
                            Dim field_15 As String = ""
                            Dim destination_device_folder As String = ""
                            Dim field_17 As String = ""
                            Dim field_18 As String = ""
                            Dim field_19 As String = ""
                            Dim field_20 As String = ""
                            Dim field_21 As String = ""
                            Dim field_22 As String = ""
                            Dim field_23 As String = ""
                            Dim field_24 As String = ""
                            Dim field_25 As String = ""
                            Dim field_26 As String = ""
                            Dim field_27 As String = ""
                            Dim field_28 As String = ""
                            Dim field_29 As String = ""
                            Dim field_30 As String = ""
                            Dim field_31 As String = ""
                            Dim field_32 As String = ""
                            Dim field_33 As String = ""
                            Dim field_39 As String = ""
                            Dim field_36 As String = ""
                            Dim field_37 As String = ""
                            Dim field_38 As String = ""
                            Dim field_40 As String = ""
                            Dim field_41 As String = ""
                            Dim field_42 As String = ""
                            Dim field_43 As String = ""
                            Dim field_44 As String = ""
                            Dim field_45 As String = ""
                            Dim field_46 As String = ""
                            Dim field_47 As String = ""
                            Dim password_destination_device As String = ""
                            Dim password As String = ""
                            Dim field_50 As String = ""
                            Dim field_51 As String = ""
                            Dim field_52 As String = ""
                            Dim email_alert_address As String = ""
                            Dim field_55 As String = ""
                            field_33 = ""
                            field_08 = ""
                            field_09 = ""
                            Dim field_56 As String = ""
                            Dim field_57 As String = ""
                            Dim field_58 As String = ""
                            Dim field_34 As String = ""
                            Dim field_54 As String = ""
                            Dim field_59 As String = ""
                            Dim field_60 As String = ""
                            Dim field_61 As String = ""
                            Dim field_62 As String = ""
                            Dim field_63 As String = ""

                            ' Every child is tested against every name in turn, so the order of
                            ' children in the file does not matter. A child whose name matches
                            ' nothing is ignored. If a name appears twice, the later child
                            ' overwrites the earlier value.
                            For i = 0 To node.ChildNodes.Count - 1
                                ' The Try wraps a single child. If a decrypt or read throws, only
                                ' the rest of that child's tests are skipped, the field keeps its
                                ' empty or earlier value, and the next child is still processed.
                                Try
                                    ' Lets the form handle pending messages once per child
                                    ' element, keeping the window responsive while a file with
                                    ' many devices loads.
                                    System.Windows.Forms.Application.DoEvents()
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(134830) Then
                                        ' Encrypted children are decrypted with the shared
                                        ' passPhrase, saltValue, hashAlgorithm,
                                        ' passwordIterations, initVector and keySize. The same
                                        ' parameters must have been used when the file was
                                        ' written, or Decrypt will throw and the field is left
                                        ' empty.
                                        device_name = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(22546) Then
                                        field_02 = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(44717) Then
                                        field_03 = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(22194) Then
                                        field_04 = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(20567) Then
                                        alert_key = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(135955) Then
                                        field_06 = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(135970) Then
                                        ' Plain-text children such as this one are copied from
                                        ' InnerText unchanged, with no trimming, so surrounding
                                        ' whitespace in the file reaches the record as is.
                                        field_07 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(30919) Then
                                        field_08 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(135993) Then
                                        field_09 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136006) Then
                                        field_10 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136025) Then
                                        field_11 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(16086) Then
                                        field_12 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(45105) Then
                                        field_13 = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(121294) Then
                                        field_14 = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(99056) Then
                                        field_15 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(99089) Then
                                        destination_device_folder = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(22370) Then
                                        field_18 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(22397) Then
                                        field_19 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136056) Then
                                        field_20 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136091) Then
                                        field_21 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136122) Then
                                        field_22 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136173) Then
                                        field_23 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(134853) Then
                                        field_24 = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(134888) Then
                                        field_25 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(134929) Then
                                        field_26 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(134972) Then
                                        field_27 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(121263) Then
                                        field_28 = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                    End If
                                    ' Decryption is attempted only for non-empty text here and in
                                    ' the next block, so an empty element leaves field_29 and
                                    ' field_30 as "" without calling Decrypt. The other encrypted
                                    ' fields are decrypted whatever their text.
                                    If node.ChildNodes.Item(i).InnerText <> "" Then
                                        If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(135019) Then
                                            field_29 = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                        End If
                                    End If
                                    If node.ChildNodes.Item(i).InnerText <> "" Then
                                        If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(135038) Then
                                            field_30 = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                        End If
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136220) Then
                                        field_31 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136269) Then
                                        field_32 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136306) Then
                                        field_33 = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(21581) Then
                                        field_34 = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136321) Then
                                        field_36 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(135061) Then
                                        field_37 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136346) Then
                                        field_38 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136371) Then
                                        field_39 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136396) Then
                                        field_40 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(135096) Then
                                        field_41 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(135123) Then
                                        field_42 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(135170) Then
                                        field_43 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(135217) Then
                                        field_44 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(135264) Then
                                        field_45 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(135311) Then
                                        field_46 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(21704) Then
                                        field_47 = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(22146) Then
                                        password_destination_device = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(22169) Then
                                        password = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(135358) Then
                                        field_50 = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(135377) Then
                                        field_51 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(135410) Then
                                        field_52 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(135439) Then
                                        email_alert_address = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136427) Then
                                        field_54 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(135511) Then
                                        field_55 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136450) Then
                                        field_56 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136483) Then
                                        ' When the element's text equals one particular
                                        ' string-table entry, field_57 receives a different table
                                        ' entry instead of the raw text; any other text is stored
                                        ' as read.
                                        If node.ChildNodes.Item(i).InnerText = StringTable.GetString(136518) Then
                                            field_57 = StringTable.GetString(11205)
                                        Else
                                            field_57 = node.ChildNodes.Item(i).InnerText
                                        End If
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136529) Then
                                        field_58 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136554) Then
                                        field_59 = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136577) Then
                                        field_60 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136614) Then
                                        field_61 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136649) Then
                                        field_62 = node.ChildNodes.Item(i).InnerText
                                    End If
                                    If node.ChildNodes.Item(i).Name.ToString = StringTable.GetString(136680) Then
                                        field_63 = node.ChildNodes.Item(i).InnerText
                                    End If
                                Catch ex As Exception

                                End Try

                            Next
                            ' Appends the name of every CONFIG element that got this far, whether
                            ' or not the device is later accepted by the alert-key check.
                            dummy = dummy & device_name
                            Try
                                ' ToUpper makes the test case-insensitive. Only when both values
                                ' read "no" in any casing is the destination folder blanked. If
                                ' either is missing, its empty string fails the test and the
                                ' folder from the file is kept.
                                If password_destination_device.ToUpper = "NO" And password.ToUpper = "NO" Then
                                    destination_device_folder = ""
                                End If
                            Catch ex As Exception

                            End Try

                            ' Only an exactly empty address is replaced with the fixed fallback
                            ' address. An address made only of spaces is passed on unchanged.
                            If email_alert_address = "" Then
                                email_alert_address = "alerts@mail.example"
                            End If
                            ' The key is trimmed only for this test, and the untrimmed value is
                            ' what gets stored. A device whose key is missing or blank is dropped
                            ' entirely: no grid record and no alert row.
                            If alert_key.Trim <> "" Then
                                ' field_17 never comes from the file. It always mirrors field_08
                                ' as read for this device.
                                field_17 = field_08
                                ' Arguments are positional, so their order must match the
                                ' parameter list of add_node_list_record exactly. The 35th
                                ' argument is always an empty string. Each field goes to the slot
                                ' its number names, regardless of the order the locals were
                                ' declared in, so, for example, field_39 goes in slot 39.
                                soltazo_general1.add_node_list_record(device_name, field_02, field_03, field_04, alert_key, field_06, field_07, field_08, field_09, field_10, field_11, field_12, field_13, field_14, field_15,
                                                     destination_device_folder, field_17, field_18, field_19, field_20, field_21, field_22, field_23, field_24,
                                                     field_25, field_26, field_27, field_28, field_29, field_30, field_31, field_32, field_33, field_34, "",
                                                     field_36, field_37, field_38, field_39, field_40, field_41, field_42, field_43, field_44, field_45, field_46, field_47,
                                                     password_destination_device, password, field_50, field_51, field_52, email_alert_address,
                                                     field_54, field_55, field_56, field_57, field_58, field_59, field_60, field_61, field_62, field_63)

                                ' Counts only accepted devices. If the first and third CONFIG
                                ' elements have keys but the second does not, they take rows 0 and
                                ' 1.
                                Current_XML += 1
                                ' LAST_EMAIL_ALERT needs at least one row per accepted device,
                                ' with column 0 holding the key as read.
                                AlertState.LAST_EMAIL_ALERT(Current_XML, 0) = alert_key
                                ' Column 1 is set to one minute after the moment of loading, so a
                                ' device loaded at 10:00:00 gets 10:01:00.
                                AlertState.LAST_EMAIL_ALERT(Current_XML, 1) = DateAdd(DateInterval.Minute, 1, Now())
                            End If
                        Catch ex As Exception

                        End Try

                    End If
                Next
                ' Reached once every CONFIG element has been visited. Per-device errors are
                ' swallowed above, so a bad device does not cause another attempt or duplicate
                ' grid rows.
                Exit For
            Catch
                ' Logged whatever LOG_LEVEL is set to, unlike the progress lines, so failed
                ' attempts always leave a trace in the log.
                soltazo_logger.log("", "ERROR PARSING " & iterator & StringTable.GetString(14559))
                Thread.Sleep(500)

            End Try
            ' Runs only after a failed attempt, because a successful pass leaves the loop at Exit
            ' For first. Like the line at the start of the loop, it appears only when LOG_LEVEL is
            ' FULL.
            If LOG_LEVEL.ToUpper = "FULL" Then soltazo_logger.log("", StringTable.GetString(136767) & iterator & StringTable.GetString(14559))
        Next

    End Sub

End Class
