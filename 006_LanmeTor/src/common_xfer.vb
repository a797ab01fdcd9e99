Imports System.Data.SqlClient

''' <summary>
''' Generates an unused eight-digit transfer id, stores it in the XFERS table with an encrypted and
''' prefixed form of the account and list pair, and returns the id. A loop draws random candidates
''' and queries the table until one has no matching row. The same open connection then runs the
''' insert. The account and list values are joined with a tilde and encrypted through
''' RijndaelSimple.Encrypt with the shared encryption_variables settings, then tagged by id type and
''' delivery method. Failures are logged and rethrown, and the Finally block closes the connection
''' on every path.
''' </summary>
Public Class common_xfer
    Public Shared Function create_xfer_id(ByRef list_id, ByRef description, ByRef account_id, ByRef id_type, ByRef delivery_method)
        Dim SQL_Str As String
        Dim XFER_DBConnection As SqlConnection = Nothing
        Dim xfer_id As String
        Try
            XFER_DBConnection = New SqlConnection(common_database.XFER_CONNECTIONSTRING)
            XFER_DBConnection.Open()

            'Get a random and not used yet xfer_id from the XFERS database
            Dim is_used_in_DB = True
            While is_used_in_DB
                ' Next excludes its upper bound, so each half falls between 1111 and 9998 and the
                ' id always has eight digits; for example, 1234 and 5678 give "12345678".
                xfer_id = CStr(common_osl.RND.Next(1111, 9999)) & CStr(common_osl.RND.Next(1111, 9999))
                SQL_Str = "SELECT COUNT(xfer_id) AS id_count FROM XFERS WHERE xfer_id = @xfer_id"
                Dim SQL_Cmd As New SqlCommand(SQL_Str, XFER_DBConnection)
                SQL_Cmd.Parameters.AddWithValue("@xfer_id", xfer_id)
                Dim dbReader As SqlDataReader = SQL_Cmd.ExecuteReader()
                dbReader.Read()
                Dim id_count As String = CStr(dbReader("id_count"))
                dbReader.Close()
                ' The loop ends only when the count is zero, and there is no limit on attempts.
                is_used_in_DB = IIf(CInt(id_count) = 0, False, True)
            End While

            Dim some_text As String
            some_text = account_id & "~" & list_id
            some_text = RijndaelSimple.Encrypt(some_text, CStr(encryption_variables.passPhrase), CStr(encryption_variables.saltValue), CStr(encryption_variables.hashAlgorithm), CInt(encryption_variables.passwordIterations), CStr(encryption_variables.initVector), CInt(encryption_variables.keySize))
            ' Base64 output can contain "+", and each one becomes the text 3004.
            some_text = some_text.Replace("+", "3004")

            ' Any other id_type leaves the ciphertext without a prefix. For example, "xfer" with
            ' "filtered" yields "3000" followed by the ciphertext.
            Select Case id_type
                Case "xfer"
                    If delivery_method = "filtered" Then
                        some_text = "3000" & some_text
                    Else
                        some_text = "3001" & some_text
                    End If

                Case "report"
                    some_text = "4000" & some_text
            End Select

            SQL_Str = "INSERT INTO XFERS (xfer_id, account_id, last_action_time, list_id, description)"
            SQL_Str &= " VALUES ("
            SQL_Str = SQL_Str & "@xfer_id" & ", "
            SQL_Str = SQL_Str & "@account_id" & ", "
            SQL_Str = SQL_Str & "@last_action_time" & ", "
            ' The list_id column gets an empty literal, and the encrypted pair is stored in
            ' account_id.
            SQL_Str &= "'', "
            SQL_Str = SQL_Str & "@description" & ")"

            Dim SQL_Cmd2 As New SqlCommand(SQL_Str, XFER_DBConnection)
            SQL_Cmd2.Parameters.AddWithValue("@xfer_id", xfer_id)
            SQL_Cmd2.Parameters.AddWithValue("@account_id", some_text)
            SQL_Cmd2.Parameters.AddWithValue("@last_action_time", CStr(Now()))
            ' If() substitutes "" when the description converts to Nothing.
            SQL_Cmd2.Parameters.AddWithValue("@description", If(CStr(description), ""))
            SQL_Cmd2.ExecuteNonQuery()
            XFER_DBConnection.Close()
        Catch ex As Exception
            soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "Error occured while creating an XFER_ID.")
            Throw
        Finally
            If XFER_DBConnection IsNot Nothing Then
                XFER_DBConnection.Close()
            End If
        End Try
        Return xfer_id
    End Function
End Class
