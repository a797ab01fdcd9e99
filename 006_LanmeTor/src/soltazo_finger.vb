' Stores per-account licence limits in the SOLTAZO_FINGER table and loads them into the first row
' of frm_Data.o_finger. It then turns dates read from that grid into days-remaining values held in
' shared globals. create_finger_record writes an account's row once. get_finger_data must fill the
' grid before validate_license runs, because validate_license reads grid cells rather than the
' database.
Imports System.Data.SqlClient

''' <summary>
''' Keeps one licence record per account in SOLTAZO_FINGER and fills the main form's licence grid from
''' it. Also turns the stored dates into days remaining.
''' </summary>
Public Class soltazo_finger

    ''' <summary>
    ''' The insert runs only when the account has no row, so calling again with new values leaves
    ''' the stored row unchanged. VALUES is positional, so the parameter order must match the
    ''' table's column order. Null arguments are stored as empty strings.
    ''' </summary>
    Public Shared Sub create_finger_record(ByVal account_id As String, ByVal support_expiration_date As String, ByVal license As String, ByVal network_access As String, ByVal license_type As String, ByVal force_software_update As String, ByVal license_expiration_date As String, ByVal max_daily_alerts As String, ByVal max_daily_free_email_count As String, ByVal max_user_count As String, ByVal max_camera_count As String, ByVal max_diy_count As String, ByVal max_light_count As String, ByVal max_plug_count As String, ByVal max_sensor_count As String, ByVal max_www_count As String)

        Dim strSQLCon As New SqlConnection(SOLTAZO_ADMIN_CONNECTIONSTRING)
        strSQLCon.Open()
        Dim strSQL As String

        strSQL = "IF NOT EXISTS (SELECT * FROM SOLTAZO_FINGER WHERE ACCOUNT_ID = @account_id)"
        strSQL = strSQL & " INSERT INTO SOLTAZO_FINGER VALUES ("
        strSQL = strSQL & "@account_id,"
        strSQL = strSQL & "@support_expiration_date,"
        strSQL = strSQL & "@license,"
        strSQL = strSQL & "@network_access,"
        strSQL = strSQL & "@license_type,"
        strSQL = strSQL & "@force_software_update,"
        strSQL = strSQL & "@license_expiration_date,"
        strSQL = strSQL & "@max_daily_alerts,"
        strSQL = strSQL & "@max_daily_free_email_count,"
        strSQL = strSQL & "@max_user_count,"
        strSQL = strSQL & "@max_camera_count,"
        strSQL = strSQL & "@max_diy_count,"
        strSQL = strSQL & "@max_light_count,"
        strSQL = strSQL & "@max_plug_count,"
        strSQL = strSQL & "@max_sensor_count,"
        strSQL = strSQL & "@max_www_count)"

        Dim CMD As New SqlCommand(strSQL, strSQLCon)
        CMD.Parameters.AddWithValue("@account_id", If(account_id, ""))
        CMD.Parameters.AddWithValue("@support_expiration_date", If(support_expiration_date, ""))
        CMD.Parameters.AddWithValue("@license", If(license, ""))
        CMD.Parameters.AddWithValue("@network_access", If(network_access, ""))
        CMD.Parameters.AddWithValue("@license_type", If(license_type, ""))
        CMD.Parameters.AddWithValue("@force_software_update", If(force_software_update, ""))
        CMD.Parameters.AddWithValue("@license_expiration_date", If(license_expiration_date, ""))
        CMD.Parameters.AddWithValue("@max_daily_alerts", If(max_daily_alerts, ""))
        CMD.Parameters.AddWithValue("@max_daily_free_email_count", If(max_daily_free_email_count, ""))
        CMD.Parameters.AddWithValue("@max_user_count", If(max_user_count, ""))
        CMD.Parameters.AddWithValue("@max_camera_count", If(max_camera_count, ""))
        CMD.Parameters.AddWithValue("@max_diy_count", If(max_diy_count, ""))
        CMD.Parameters.AddWithValue("@max_light_count", If(max_light_count, ""))
        CMD.Parameters.AddWithValue("@max_plug_count", If(max_plug_count, ""))
        CMD.Parameters.AddWithValue("@max_sensor_count", If(max_sensor_count, ""))
        CMD.Parameters.AddWithValue("@max_www_count", If(max_www_count, ""))

        Dim rows_affected As Integer = 0
        rows_affected = CMD.ExecuteNonQuery()
        strSQLCon.Close()

    End Sub

    Public Shared Sub get_finger_data(account_id As String)

        If LOG_LEVEL = "DEBUG" Then
            log(LOG_TYPE, "get_finger_data: for account_id: ")
        End If

        Try

            ' The database is queried only when check_cloud_status leaves CLOUD_STATUS at -1;
            ' otherwise the grid keeps what it held.
            check_cloud_status()
            If CLOUD_STATUS = -1 Then

                Dim strSQLCon1 As New SqlConnection(SOLTAZO_ADMIN_CONNECTIONSTRING)
                strSQLCon1.Open()
                Dim strSQL1 As String

                strSQL1 = "SELECT * FROM SOLTAZO_FINGER"
                strSQL1 = strSQL1 & " WHERE ACCOUNT_ID = @account_id"

                Dim CMD1 As SqlCommand = New SqlCommand(strSQL1, strSQLCon1)
                CMD1.Parameters.AddWithValue("@account_id", If(account_id, ""))
                Dim SQLREADER1 As SqlDataReader = CMD1.ExecuteReader()

                ' The grid is cleared only when a record exists, and only the first matching row
                ' is read. With no record, earlier grid contents stay.
                If SQLREADER1.HasRows Then
                    frm_Data.o_finger.Rows.Clear()

                    Dim Record1 As Boolean = SQLREADER1.Read()

                    log(LOG_TYPE, "get_finger_data: (GET_SOLTAZO_FINGER) found finger record for account_id: " & SQLREADER1("FINGER"))

                    ' Each column is cast straight to String. A NULL column throws, and the Catch
                    ' logs it, leaving the grid already cleared.
                    Dim license As String = SQLREADER1("FINGER")
                    Dim support_expiration_date As String = SQLREADER1("SUPPORT_EXPIRATION_DATE")
                    Dim license_type As String = SQLREADER1("LICENSE_TYPE")
                    Dim license_expiration_date As String = SQLREADER1("LICENSE_EXPIRATION_DATE")
                    Dim max_user_count As String = SQLREADER1("MAX_USER_COUNT")
                    Dim max_camera_count As String = SQLREADER1("MAX_CAMERA_COUNT")
                    Dim max_camera_count2 As String = SQLREADER1("MAX_CAMERA_COUNT")
                    Dim max_diy_count As String = SQLREADER1("MAX_DIY_COUNT")
                    Dim max_light_count As String = SQLREADER1("MAX_LIGHT_COUNT")
                    Dim max_plug_count As String = SQLREADER1("MAX_PLUG_COUNT")
                    Dim max_sensor_count As String = SQLREADER1("MAX_SENSOR_COUNT")
                    Dim max_www_count As String = SQLREADER1("MAX_WWW_COUNT")

                    ' The 21 cells line up with the grid's columns. Licence goes in 0, support
                    ' expiration in 1, licence type in 2, licence expiration in 4 and the user
                    ' limit in 6. The camera limit goes in both 12 and 13, then the DIY, light,
                    ' plug, sensor and WWW limits in 14 to 18; the rest stay empty.
                    Dim my_row As String() = New String() {license, support_expiration_date, license_type, "", license_expiration_date, "", max_user_count, "", "", "", "", "", max_camera_count, max_camera_count2, max_diy_count, max_light_count, max_plug_count, max_sensor_count, max_www_count, "", ""}

                    Dim i As Integer = frm_Data.o_finger.Rows.Add(my_row)
                End If
                SQLREADER1.Close()

                ' The grid indexer takes the column first, so this checks cell 1 of row 0. If the
                ' grid has no rows, this throws and the failure is logged.
                If frm_Data.o_finger(1, 0).Value = "" Then
                    frm_Data.o_finger(1, 0).Value = "NONE SET"
                End If

                strSQLCon1.Close()
            End If

        Catch ex As Exception
            soltazo_logger.log(LOG_TYPE, "get_finger_data: failed to get finger record: ")
        End Try

        If LOG_LEVEL = "DEBUG" Then
            log(LOG_TYPE, "get_finger_data: exited")
        End If

    End Sub

    ''' <summary>
    ''' Reads columns 5, 6 and 0 of the grid's first row into the shared licence globals, then
    ''' derives the days-remaining values from the two dates.
    ''' </summary>
    Public Shared Sub validate_license()
        Try
            LICENSE_TYPE = frm_Data.o_finger(5, 0).Value
            LICENSE_EXPIRATION_DATE = frm_Data.o_finger(6, 0).Value
            SUPPORT_EXPIRATION_DATE = frm_Data.o_finger(0, 0).Value
            Dim DateTmp As DateTime

            ' DateDiff by Day counts day boundaries from now to the date, so a date 30 days ahead
            ' gives 30 and one 2 days past gives -2. A value CDate cannot parse, such as "NONE
            ' SET", throws. The empty Catch then leaves the globals not yet assigned at their
            ' previous values.
            DateTmp = FormatDateTime(CDate(SUPPORT_EXPIRATION_DATE))
            SUPPORT_DAYS_REMAINING = DateDiff(DateInterval.Day, Now(), DateTmp)

            DateTmp = FormatDateTime(CDate(LICENSE_EXPIRATION_DATE))
            LICENSE_DAYS_REMAINING = DateDiff(DateInterval.Day, Now(), DateTmp)
        Catch ex As Exception

        End Try

    End Sub
End Class
