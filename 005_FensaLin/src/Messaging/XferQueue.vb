Imports FensaLin
Namespace Global.Messaging
    Partial Module XferQueue
        Public Sub SendXfer(ByVal p_user_id, ByVal p_master_xfer_id, ByVal p_summary_status, ByVal p_resource_type, ByVal p_resource_id, ByVal p_user_name, ByVal p_password, ByVal p_log_nature, ByVal p_requestor_type, ByVal p_reserved)
            ''LOG
            Try
                Dim l_string_text_sql As String
                Dim l_sqlconnection As SqlClient.SqlConnection
                Dim l_sqldatareader As SqlClient.SqlDataReader
                Dim l_error_out As Integer
                Dim l_xfer_id_working As Integer
                Dim l_master_xfer_id As String
                Dim l_workstation_xfer_id As String
                Dim l_workstation_error_out As Integer

                Dim l_ani_field1 As String = ""
                Dim l_ani_field2 As String = ""
                Dim l_ani_field3 As String = ""
                Dim l_dnis_field1 As String = ""
                Dim l_dnis_field2 As String = ""
                Dim l_dnis_field3 As String = ""
                Dim l_ani_field4 As String = ""
                Dim l_dnis_field4 As String = ""

                Dim l_use_queue As Integer = 0
                soltazo_general1.check_cloud_status()
                If CLOUD_STATUS = -1 Then
                    l_use_queue = -1
                End If
                If System.Diagnostics.Debugger.IsAttached = True Then
                    l_use_queue = -1
                End If
                If l_use_queue = -1 Then
                    l_sqlconnection = New SqlClient.SqlConnection(MSGW_CONNECTIONSTRING)
                    Try
                    l_sqlconnection.Open()
                    l_string_text_sql = StringTable.Lookup(4707) & Replace(CStr(p_master_xfer_id), "'", "''") & StringTable.Lookup(4828)
                    Dim l_sqlcommand As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                    l_sqldatareader = l_sqlcommand.ExecuteReader
                    l_sqldatareader.Read()
                    If l_sqldatareader.Item(StringTable.Lookup(4831)) = 0 Then
                        l_error_out = 0
                    Else
                        l_error_out = -1
                    End If
                    l_sqldatareader.Close()
                    l_string_text_sql = StringTable.Lookup(4838) & Replace(CStr(p_master_xfer_id), "'", "''") & StringTable.Lookup(4982)
                    Dim l_sqlcommand444 As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                    l_sqldatareader = l_sqlcommand444.ExecuteReader
                    If l_sqldatareader.HasRows Then
                        l_sqldatareader.Read()
                        l_xfer_id_working = l_sqldatareader.Item(StringTable.Lookup(5029)) + 1
                    Else
                        l_xfer_id_working = 101
                    End If
                    l_sqldatareader.Close()
                    'master log
                    If l_error_out = 0 Then
                        l_string_text_sql = StringTable.Lookup(5044)
                        Dim l_sqlcommand222 As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                        l_sqldatareader = l_sqlcommand222.ExecuteReader
                        Do While l_sqldatareader.Read
                            Select Case l_sqldatareader.Item(StringTable.Lookup(5147))
                                Case StringTable.Lookup(5166)
                                    l_ani_field1 = l_sqldatareader.Item(StringTable.Lookup(5181))
                                    l_ani_field2 = l_sqldatareader.Item(StringTable.Lookup(5208))
                                    l_ani_field3 = l_sqldatareader.Item(StringTable.Lookup(5229))
                                    l_ani_field4 = l_sqldatareader.Item(StringTable.Lookup(5254))
                                Case StringTable.Lookup(5297)
                                    l_dnis_field1 = l_sqldatareader.Item(StringTable.Lookup(5181))
                                    l_dnis_field2 = l_sqldatareader.Item(StringTable.Lookup(5208))
                                    l_dnis_field3 = l_sqldatareader.Item(StringTable.Lookup(5229))
                                    l_dnis_field4 = l_sqldatareader.Item(StringTable.Lookup(5254))
                            End Select
                        Loop
                        l_sqldatareader.Close()
                        l_string_text_sql = StringTable.Lookup(5314)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(5365)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(5635)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(5865)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(6247)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(6393)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(6535)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & Replace(CStr(p_master_xfer_id), "'", "''") & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(p_user_name, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(p_password, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(p_summary_status, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(p_resource_type, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(p_resource_id, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt("", passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt("", passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt("", passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt("", passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt("", passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt("", passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt("", passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(6557)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & Replace(CStr(p_log_nature), "'", "''") & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(6568)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & l_ani_field1 & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & l_ani_field2 & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & l_ani_field3 & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & l_dnis_field1 & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & l_dnis_field2 & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & l_dnis_field3 & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & l_ani_field4 & StringTable.Lookup(6550)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & l_dnis_field4 & StringTable.Lookup(6550)
                        If p_requestor_type = StringTable.Lookup(6587) Then
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(6590)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(6590)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(6590)
                        Else
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(6603)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(6603)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(6603)
                        End If
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(6614)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(6629)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(6652)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(6652)
                        l_string_text_sql = l_string_text_sql & StringTable.Lookup(6663)
                        Dim l_sqlcommand333 As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                        l_sqlcommand333.ExecuteNonQuery()
                    End If
                    'workstation log
                    l_string_text_sql = StringTable.Lookup(6672) & Replace(CStr(p_master_xfer_id), "'", "''") & StringTable.Lookup(6816)
                    Dim l_sqlcommand222444 As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                    l_sqldatareader = l_sqlcommand222444.ExecuteReader
                    l_sqldatareader.Read()
                    If l_sqldatareader.Item(StringTable.Lookup(4831)) = 0 Then
                        l_workstation_error_out = 0
                    Else
                        l_workstation_error_out = -1
                    End If
                    l_sqldatareader.Close()
                    If l_workstation_error_out = 0 Then
                        Try
                            l_string_text_sql = StringTable.Lookup(4838) & Replace(CStr(p_master_xfer_id), "'", "''") & StringTable.Lookup(4982)
                            Dim l_sqlcommand_max As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                            l_sqldatareader = l_sqlcommand_max.ExecuteReader
                            If l_sqldatareader.HasRows Then
                                l_sqldatareader.Read()
                                l_xfer_id_working = l_sqldatareader.Item(StringTable.Lookup(5029)) + 1
                            Else
                                l_xfer_id_working = 101
                            End If
                            l_sqldatareader.Close()
                        Catch ex As Exception
                            soltazo_logger.log(LOG_TYPE, StringTable.Lookup(6891))
                        End Try
                        Try
                            l_master_xfer_id = create_xfer_id(l_xfer_id_working, StringTable.Lookup(6954), p_user_id, StringTable.Lookup(6983), StringTable.Lookup(6990))
                            l_workstation_xfer_id = create_xfer_id(l_xfer_id_working, StringTable.Lookup(6999), p_user_id, StringTable.Lookup(7032), StringTable.Lookup(6990))
                            soltazo_logger.log(LOG_TYPE, StringTable.Lookup(7043))
                            l_string_text_sql = StringTable.Lookup(7100)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(6535)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & Replace(CStr(p_master_xfer_id), "'", "''") & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & l_xfer_id_working & StringTable.Lookup(7432)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & System.Net.WebUtility.HtmlEncode(StringTable.Lookup(7441)) & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & System.Net.WebUtility.HtmlEncode(StringTable.Lookup(7476)) & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(7569)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(7586) & l_master_xfer_id & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(7586) & l_workstation_xfer_id & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(7619)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(7652)
                            Dim l_sqlcommand3333 As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                            l_sqlcommand3333.ExecuteNonQuery()
                            soltazo_logger.log(LOG_TYPE, StringTable.Lookup(7659))
                            l_string_text_sql = StringTable.Lookup(7716)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(6535)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & Replace(CStr(p_master_xfer_id), "'", "''") & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & l_xfer_id_working & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(p_master_xfer_id, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(p_resource_type, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(p_resource_id, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(p_summary_status, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(6663)
                            Dim l_sqlcommand4444 As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                            l_sqlcommand4444.ExecuteNonQuery()
                            soltazo_logger.log(LOG_TYPE, StringTable.Lookup(7940))
                        Catch ex As Exception
                            soltazo_logger.log(LOG_TYPE, StringTable.Lookup(7997) & ex.ToString())
                        End Try
                        Try
                            If l_error_out = 0 Then
                                l_xfer_id_working = 102
                            Else
                                l_xfer_id_working = l_xfer_id_working + 1
                            End If
                            l_master_xfer_id = create_xfer_id(l_xfer_id_working, StringTable.Lookup(6954), p_user_id, StringTable.Lookup(6983), StringTable.Lookup(8064))
                            l_workstation_xfer_id = create_xfer_id(l_xfer_id_working, StringTable.Lookup(6999), p_user_id, StringTable.Lookup(7032), StringTable.Lookup(8064))
                            l_string_text_sql = StringTable.Lookup(7100)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(6535)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & Replace(CStr(p_master_xfer_id), "'", "''") & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & l_xfer_id_working & StringTable.Lookup(7432)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & System.Net.WebUtility.HtmlEncode(StringTable.Lookup(8075)) & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & System.Net.WebUtility.HtmlEncode(StringTable.Lookup(8114)) & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(8211)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(7586) & l_master_xfer_id & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(7586) & l_workstation_xfer_id & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(7619)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(8230)
                            Dim l_sqlcommand5555 As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                            l_sqlcommand5555.ExecuteNonQuery()
                            l_string_text_sql = StringTable.Lookup(7716)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(6535)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & Replace(CStr(p_master_xfer_id), "'", "''") & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & l_xfer_id_working & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(p_master_xfer_id, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(p_resource_type, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(p_resource_id, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(p_summary_status, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(6663)
                            Dim l_sqlcommand6666 As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                            l_sqlcommand6666.ExecuteNonQuery()
                        Catch ex As Exception
                            soltazo_logger.log(LOG_TYPE, StringTable.Lookup(8237) & ex.ToString())
                        End Try
                        Try
                            If l_error_out = 0 Then
                                l_xfer_id_working = 103
                            Else
                                l_xfer_id_working = l_xfer_id_working + 1
                            End If
                            l_master_xfer_id = create_xfer_id(l_xfer_id_working, StringTable.Lookup(6954), p_user_id, StringTable.Lookup(6983), StringTable.Lookup(8304))
                            l_workstation_xfer_id = create_xfer_id(l_xfer_id_working, StringTable.Lookup(6999), p_user_id, StringTable.Lookup(7032), StringTable.Lookup(8304))
                            l_string_text_sql = StringTable.Lookup(8315)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(6535)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & Replace(CStr(p_master_xfer_id), "'", "''") & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & l_xfer_id_working & StringTable.Lookup(7432)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & System.Net.WebUtility.HtmlEncode(StringTable.Lookup(8677)) & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & System.Net.WebUtility.HtmlEncode(StringTable.Lookup(8716)) & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(8813)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(8832)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(7586) & l_master_xfer_id & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(7586) & l_workstation_xfer_id & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(7619)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(8230)
                            Dim l_sqlcommand7777 As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                            l_sqlcommand7777.ExecuteNonQuery()
                            l_string_text_sql = StringTable.Lookup(7716)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(6535)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & Replace(CStr(p_master_xfer_id), "'", "''") & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & l_xfer_id_working & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(p_master_xfer_id, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(p_resource_type, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(p_resource_id, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(4828) & RijndaelSimple.Encrypt(p_summary_status, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.Lookup(6550)
                            l_string_text_sql = l_string_text_sql & StringTable.Lookup(6663)
                            Dim l_sqlcommand8888 As New SqlClient.SqlCommand(l_string_text_sql, l_sqlconnection)
                            l_sqlcommand8888.ExecuteNonQuery()
                        Catch ex As Exception
                            soltazo_logger.log(LOG_TYPE, StringTable.Lookup(8881) & ex.ToString())
                        End Try
                    End If
                    Finally
                        l_sqlconnection.Close()
                    End Try
                End If
            Catch ex As Exception

            End Try

        End Sub
    End Module
End Namespace
