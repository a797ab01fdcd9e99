Imports FensaLin
Namespace Global.Messaging
    Partial Module XferQueue
        Public Sub UpdateXferStatus(ByVal p_user_id As String, ByVal p_user_name As String, ByVal p_password As String, ByVal p_item_id As String, ByVal p_command_text As String, ByVal p_user_command As String, ByVal p_retention As String, ByRef p_result As Integer)

            Dim l_string_text_sql As String
            Dim l_sqlconnection As SqlClient.SqlConnection
            Dim l_sqldatareader As SqlClient.SqlDataReader

            Dim l_business_name As String
            Dim l_business_user As String
            Dim l_status As String
            Dim l_item_xfer_id As String
            Dim l_count As Integer
            Dim l_limit_1 As Integer
            Dim l_limit_2 As Integer
            Dim l_limit_3 As Integer
            Dim l_limit_4 As Integer

            Try
                Dim l_error_out As Integer
                FetchXferInfo(p_user_id, p_user_name, p_password, l_limit_1, l_limit_2, l_limit_3, l_limit_4)

                p_command_text = p_command_text.Replace(StringTable.Lookup(4828), StringTable.Lookup(8948))

                l_sqlconnection = New SqlClient.SqlConnection(MSGW_CONNECTIONSTRING)
                l_sqlconnection.Open()
                l_string_text_sql = StringTable.Lookup(8953) & p_user_id & StringTable.Lookup(9215) & p_item_id & StringTable.Lookup(9254)
                Dim l_sqlcommand_action As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                l_sqldatareader = l_sqlcommand_action.ExecuteReader
                l_sqldatareader.Read()
                Try
                    If l_sqldatareader.Item(StringTable.Lookup(4831)) = 1 Then
                        l_status = l_sqldatareader.Item(StringTable.Lookup(9394))
                        l_business_name = l_sqldatareader.Item(StringTable.Lookup(9425))
                        l_business_user = l_sqldatareader.Item(StringTable.Lookup(9460))
                        l_item_xfer_id = l_sqldatareader.Item(StringTable.Lookup(5029))
                    Else
                        l_status = ""
                        l_business_name = ""
                        l_business_user = ""
                    End If
                Catch ex As Exception
                    l_status = ""
                    l_business_name = ""
                    l_business_user = ""
                End Try
                l_sqldatareader.Close()
                If l_business_name = "" And l_business_user = "" Then
                    If l_status = StringTable.Lookup(8304) Then
                        l_string_text_sql = StringTable.Lookup(9489) & p_user_id & StringTable.Lookup(9215) & p_item_id & StringTable.Lookup(9643)
                        l_sqlcommand_action = New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                        l_sqldatareader = l_sqlcommand_action.ExecuteReader
                        l_sqldatareader.Read()
                        l_count = l_sqldatareader.Item(StringTable.Lookup(4831))
                        l_sqldatareader.Close()
                        If l_limit_4 > l_count Then
                            l_string_text_sql = StringTable.Lookup(9728)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(10026) & p_command_text & StringTable.Lookup(10139) & p_user_command & StringTable.Lookup(10148) & p_user_id & StringTable.Lookup(10320) & l_item_xfer_id & StringTable.Lookup(10355) & p_retention & StringTable.Lookup(10366)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(10371) & p_user_id & StringTable.Lookup(10320) & l_item_xfer_id & StringTable.Lookup(9643)
                        End If

                    Else
                        l_string_text_sql = StringTable.Lookup(9489) & p_user_id & StringTable.Lookup(9215) & p_item_id & StringTable.Lookup(10460)
                        l_sqlcommand_action = New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                        l_sqldatareader = l_sqlcommand_action.ExecuteReader
                        l_sqldatareader.Read()
                        l_count = l_sqldatareader.Item(StringTable.Lookup(4831))
                        l_sqldatareader.Close()
                        l_error_out = 0
                        If l_status = StringTable.Lookup(6990) Then
                            If l_limit_1 > l_count Then
                                l_error_out = -1
                            End If
                        End If
                        If l_status = StringTable.Lookup(8064) Then
                            If l_limit_4 > l_count Then
                                l_error_out = -1
                            End If
                        End If
                        If l_error_out = -1 Then
                            l_string_text_sql = StringTable.Lookup(9728)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(10026) & p_command_text & StringTable.Lookup(10139) & p_user_command & StringTable.Lookup(10148) & p_user_id & StringTable.Lookup(10320) & l_item_xfer_id & StringTable.Lookup(10355) & p_retention & StringTable.Lookup(10366)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(10371) & p_user_id & StringTable.Lookup(10320) & l_item_xfer_id & StringTable.Lookup(10460)
                        End If
                    End If
                ElseIf l_status = StringTable.Lookup(8304) Then
                    l_string_text_sql = StringTable.Lookup(10539) & p_user_id & StringTable.Lookup(9215) & l_item_xfer_id & StringTable.Lookup(9643)
                    Dim l_sqlcommand_task As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                    l_sqldatareader = l_sqlcommand_task.ExecuteReader
                    l_sqldatareader.Read()
                    l_count = l_sqldatareader.Item(StringTable.Lookup(4831))
                    l_sqldatareader.Close()
                    If l_limit_4 > l_count Then
                        l_string_text_sql = StringTable.Lookup(9728)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(10026) & p_command_text & StringTable.Lookup(10139) & p_user_command & StringTable.Lookup(10687)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(10702) & p_user_id & StringTable.Lookup(10320) & l_item_xfer_id & StringTable.Lookup(10355) & p_retention & StringTable.Lookup(10366)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(10860) & l_business_name & StringTable.Lookup(10985) & l_business_user & StringTable.Lookup(9643)
                    End If
                Else
                    l_string_text_sql = StringTable.Lookup(11034) & l_business_name & StringTable.Lookup(10985) & l_business_user & StringTable.Lookup(10460)
                    Dim l_sqlcommand_task As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                    l_sqldatareader = l_sqlcommand_task.ExecuteReader
                    l_sqldatareader.Read()
                    l_count = l_sqldatareader.Item(StringTable.Lookup(4831))
                    l_sqldatareader.Close()
                    l_error_out = 0
                    If l_status = StringTable.Lookup(6990) Then
                        If l_limit_1 > l_count Then
                            l_error_out = -1
                        End If
                    End If
                    If l_status = StringTable.Lookup(8064) Then
                        If l_limit_4 > l_count Then
                            l_error_out = -1
                        End If
                    End If
                    If l_error_out = -1 Then
                        l_string_text_sql = StringTable.Lookup(9728)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(10026) & p_command_text & StringTable.Lookup(10139) & p_user_command & StringTable.Lookup(10687)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(10702) & p_user_id & StringTable.Lookup(9215) & l_item_xfer_id & StringTable.Lookup(11196) & p_retention & StringTable.Lookup(11205)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(10860) & l_business_name & StringTable.Lookup(10985) & l_business_user & StringTable.Lookup(10460)
                    End If
                End If
                Dim l_sqlcommand_inact1 As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                l_sqlcommand_inact1.ExecuteNonQuery()
                p_result = -1
                l_sqlconnection.Close()
            Catch ex As Exception
                p_result = 0
            End Try
        End Sub
        Public Sub SubmitXfer(ByVal p_user_id As String, ByVal p_user_name As String, ByVal p_password As String, ByVal p_description As String, ByVal p_command As String, ByVal p_target As String, ByVal p_payload As String, ByRef p_result As Integer)

            Dim l_sqlconnection As SqlClient.SqlConnection = Nothing
            Dim l_required_status As Integer
            Dim l_current_status As Integer
            p_result = -1

            p_user_name = RijndaelSimple.Encrypt(p_user_name.ToString.ToUpper, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)

            p_password = RijndaelSimple.Encrypt(p_password, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)

            Dim l_string_text_sql As String
            Dim l_sqldatareader As SqlClient.SqlDataReader
            Dim l_error_code As Integer
            Dim l_execute_proceed As Integer

            Try
                l_error_code = -1
                l_sqlconnection = New SqlClient.SqlConnection(MSGW_CONNECTIONSTRING)
                l_sqlconnection.Open()
            Catch ex As Exception
                l_error_code = 0
                p_result = 0
            End Try
            Try
                If l_error_code = -1 Then
                    l_execute_proceed = -1
                    l_string_text_sql = StringTable.Lookup(11208)
                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(11510)
                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(11786)
                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(11821) & p_user_id & StringTable.Lookup(11864) & p_user_name & StringTable.Lookup(11903) & p_password & StringTable.Lookup(11944)
                    Dim l_sqlcommand_status As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                    l_sqldatareader = l_sqlcommand_status.ExecuteReader
                    If l_sqldatareader.HasRows Then
                        l_sqldatareader.Read()
                        l_current_status = l_sqldatareader.Item(StringTable.Lookup(11987))
                    End If
                    l_sqldatareader.Close()
                    If p_command <> "" Then
                        l_required_status = 1
                    End If
                    If l_current_status > l_required_status Then
                        Try
                            XferSender.Send(p_target, p_command, p_payload, p_description, "", p_result)
                            If p_result = -1 Then
                                If l_execute_proceed = -1 Then
                                    l_string_text_sql = StringTable.Lookup(12022) & l_required_status & StringTable.Lookup(12149) & p_user_id & StringTable.Lookup(4828)
                                    Dim l_sqlcommand_update_user_command As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                                    l_sqlcommand_update_user_command.ExecuteNonQuery()
                                End If
                                Try
                                    l_string_text_sql = StringTable.Lookup(12192)
                                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(6535)
                                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & p_user_id & StringTable.Lookup(12476)
                                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(StringTable.Lookup(12481), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(12476)
                                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(12518)
                                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & Forms2.AppInfo.Info.AssemblyName & StringTable.Lookup(12476)
                                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt("", passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(12476)
                                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(p_description, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(12476)
                                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(12545)
                                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & Now() & StringTable.Lookup(4828)
                                    Dim l_sqlcommand_insert_extended_attributes As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                                    l_sqlcommand_insert_extended_attributes.ExecuteNonQuery()
                                Catch ex As Exception
                                End Try
                            Else
                                Try
                                    l_string_text_sql = StringTable.Lookup(12192)
                                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(6535)
                                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & p_user_id & StringTable.Lookup(12476)
                                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(StringTable.Lookup(12554), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(12476)
                                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(12601)
                                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & Forms2.AppInfo.Info.AssemblyName & StringTable.Lookup(12476)
                                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt("", passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(12476)
                                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(p_description, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(12476)
                                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(12545)
                                    l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & Now() & StringTable.Lookup(4828)
                                    Dim l_sqlcommand_insert_failed_attributes As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                                    l_sqlcommand_insert_failed_attributes.ExecuteNonQuery()
                                Catch ex As Exception
                                End Try
                            End If
                        Catch ex As Exception
                            p_result = 0
                            soltazo_logger.log(LOG_TYPE, StringTable.Lookup(12638))
                        End Try
                    Else
                        p_result = 0
                        norvadex.save_message_xml(StringTable.Lookup(12697), StringTable.Lookup(12712), StringTable.Lookup(12715), "", StringTable.Lookup(12816))
                    End If
                End If
                l_sqlconnection.Close()
            Catch ex As Exception
                p_result = 0
                soltazo_logger.log(LOG_TYPE, StringTable.Lookup(12829))
            End Try
        End Sub
        Public Sub Acknowledge(ByVal p_user_id As String, ByVal p_status As String)
        End Sub
        Public Sub LoadDistributionLists(ByVal p_user_id As String, ByVal p_user_name As String, ByVal p_password As String, ByRef p_lists() As String)
            sanitize_data(p_user_id, 1)
            Dim l_string_text_sql As String
            Dim l_sqlconnection As SqlClient.SqlConnection
            Dim l_sqldatareader As SqlClient.SqlDataReader

            Dim l_n As Integer
            Dim l_error_out As Integer = 0
            Try
                l_sqlconnection = New SqlClient.SqlConnection(MSGW_CONNECTIONSTRING)
                l_sqlconnection.Open()
                If Forms2.AlertGridHolder.NodeGrid.o_finger(1, 0).Value = StringTable.Lookup(12888) Then
                    l_error_out = -1
                ElseIf p_user_id <> "" And p_user_name <> "" And p_password <> "" Then
                    p_user_name = RijndaelSimple.Encrypt(p_user_name.ToString.ToUpper, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                    p_password = RijndaelSimple.Encrypt(p_password, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                    l_n = -1
                    Dim l_client_test As Integer = 0
                    Dim l_finger_id As String = Forms2.AlertGridHolder.NodeGrid.o_finger(2, 0).Value
                    soltazo_general1.check_cloud_status()
                    If CLOUD_STATUS = -1 Then
                        l_client_test = -1
                    End If
                    If l_client_test = -1 Then
                        l_sqlconnection = New SqlClient.SqlConnection(MSGW_CONNECTIONSTRING)
                        l_sqlconnection.Open()
                        l_string_text_sql = StringTable.Lookup(4707) & p_user_id & StringTable.Lookup(12897) & p_user_name & StringTable.Lookup(12932) & p_password & StringTable.Lookup(4828)
                        Dim l_sqlcommand_check As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                        l_sqldatareader = l_sqlcommand_check.ExecuteReader
                        l_sqldatareader.Read()
                        If l_sqldatareader.Item(StringTable.Lookup(4831)) > 0 Then
                            l_error_out = -1
                        End If
                        l_sqldatareader.Close()
                    End If
                End If
                If l_error_out = -1 Then
                    l_string_text_sql = StringTable.Lookup(12971)
                    If Not (Forms2.AlertGridHolder.NodeGrid.o_finger(1, 0).Value = StringTable.Lookup(12888)) Then
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(13181) & p_user_id & StringTable.Lookup(4828)
                    End If
                    Dim l_sqlcommand As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                    l_sqldatareader = l_sqlcommand.ExecuteReader
                    Forms2.AlertGridHolder.NodeGrid.msgwheel_distribution_lists.Items.Clear()
                    Do While l_sqldatareader.Read
                        Forms2.AlertGridHolder.NodeGrid.msgwheel_distribution_lists.Items.Add(l_sqldatareader.Item(StringTable.Lookup(5029)) & StringTable.Lookup(13222) & l_sqldatareader.Item(StringTable.Lookup(13225)) & StringTable.Lookup(13222) & l_sqldatareader.Item(StringTable.Lookup(9394)) & StringTable.Lookup(13222) & l_sqldatareader.Item(StringTable.Lookup(4831)) & StringTable.Lookup(13222) & l_sqldatareader.Item(StringTable.Lookup(13244)))
                        l_n = l_n + 1
                        p_lists(l_n) = l_sqldatareader.Item(StringTable.Lookup(5029)) & StringTable.Lookup(13222) & l_sqldatareader.Item(StringTable.Lookup(13225)) & StringTable.Lookup(13222) & l_sqldatareader.Item(StringTable.Lookup(9394)) & StringTable.Lookup(13222) & l_sqldatareader.Item(StringTable.Lookup(4831))
                    Loop
                    l_sqldatareader.Close()
                End If
                l_sqlconnection.Close()
            Catch ex As Exception
            End Try


        End Sub
        Public Function GetXferStatus(ByVal p_user_id)
            Dim l_string_text_sql As String
            Dim l_sqlconnection As SqlClient.SqlConnection
            Dim l_error_code As Integer
            Dim l_use_queue As Integer = 0
            Try
                l_use_queue = 0
                soltazo_general1.check_cloud_status()

                If CLOUD_STATUS = -1 Then
                    l_use_queue = -1
                End If
                If System.Diagnostics.Debugger.IsAttached = True Then
                    l_use_queue = -1
                End If
                If l_use_queue = -1 Then
                    Dim l_text As String
                    l_text = p_user_id
                    sanitize_data(l_text, 1)
                    p_user_id = l_text
                    l_sqlconnection = New SqlClient.SqlConnection(MSGW_CONNECTIONSTRING)
                    l_sqlconnection.Open()
                    l_string_text_sql = StringTable.Lookup(4707) & p_user_id & StringTable.Lookup(4828)
                    Dim l_sqlcommand As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                    Dim l_sqldatareader As SqlClient.SqlDataReader = l_sqlcommand.ExecuteReader
                    l_sqldatareader.Read()
                    If l_sqldatareader.Item(StringTable.Lookup(4831)) = 0 Then
                        l_error_code = 0
                    Else
                        l_error_code = -1
                    End If
                    l_sqldatareader.Close()
                    l_sqlconnection.Close()
                Else
                    l_error_code = 0
                End If
            Catch ex As Exception
            End Try
            Return l_error_code
        End Function
        Public Function GetStatusCode(ByVal p_user_id, ByVal p_user_name, ByVal p_password)

            p_user_name = RijndaelSimple.Encrypt(p_user_name.ToString.ToUpper, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
            p_password = RijndaelSimple.Encrypt(p_password, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)

            Dim l_string_text_sql As String
            Dim l_sqlconnection As New SqlClient.SqlConnection(MSGW_CONNECTIONSTRING)
            l_sqlconnection.Open()
            l_string_text_sql = StringTable.Lookup(4707) & p_user_id & StringTable.Lookup(12897) & p_user_name & StringTable.Lookup(13265) & p_password & StringTable.Lookup(4828)
            Dim l_sqlcommand As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
            Dim l_sqldatareader As SqlClient.SqlDataReader
            l_sqldatareader = l_sqlcommand.ExecuteReader
            l_sqldatareader.Read()
            Dim l_error_code As Integer
            If l_sqldatareader.Item(StringTable.Lookup(4831)) = 0 Then
                l_error_code = 0
            Else
                l_error_code = -1
            End If
            l_sqldatareader.Close()
            l_sqlconnection.Close()
            Return l_error_code
        End Function
        Public Sub FetchXferInfo(ByVal p_user_id, ByVal p_user_name, ByVal p_password, ByRef p_limit_1, ByRef p_limit_2, ByRef p_limit_3, ByRef p_status)

            Dim l_string_text_sql As String
            Dim l_sqlconnection As SqlClient.SqlConnection
            Dim l_sqldatareader As SqlClient.SqlDataReader
            Dim l_error_code As Integer = 0

            Dim l_text As String
            l_text = p_user_id
            sanitize_data(l_text, 1)
            p_user_id = l_text

            soltazo_general1.check_cloud_status()

            If CLOUD_STATUS = -1 Then
                l_error_code = -1
            End If
            If System.Diagnostics.Debugger.IsAttached = True Then
                l_error_code = -1
            End If
            If l_error_code = -1 Then
                Try
                    p_user_name = RijndaelSimple.Encrypt(p_user_name.ToString.ToUpper, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                    p_password = RijndaelSimple.Encrypt(p_password, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                    l_sqlconnection = New SqlClient.SqlConnection(MSGW_CONNECTIONSTRING)
                    l_sqlconnection.Open()
                    l_string_text_sql = StringTable.Lookup(13302) & p_user_id & StringTable.Lookup(12897) & p_user_name & StringTable.Lookup(12932) & p_password & StringTable.Lookup(4828)
                    Dim l_sqlcommand As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                    l_sqldatareader = l_sqlcommand.ExecuteReader
                    p_limit_1 = 0
                    p_limit_2 = 0
                    p_limit_3 = 0
                    p_status = 0
                    Do While l_sqldatareader.Read()
                        p_limit_1 = l_sqldatareader.Item(StringTable.Lookup(13558))
                        p_limit_2 = l_sqldatareader.Item(StringTable.Lookup(13589))
                        p_limit_3 = l_sqldatareader.Item(StringTable.Lookup(13620))
                        p_status = l_sqldatareader.Item(StringTable.Lookup(11987))
                    Loop
                    l_sqldatareader.Close()
                    l_sqlconnection.Close()
                Catch ex As Exception
                    soltazo_logger.log(LOG_TYPE, StringTable.Lookup(13655))
                End Try
            Else
                p_limit_1 = 0
                p_limit_2 = 0
                p_limit_3 = 0
                p_status = 0
            End If
        End Sub

    End Module
End Namespace
