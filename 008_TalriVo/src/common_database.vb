' Loads the ten shared connection strings and decrypts them in place. get_connectionstrings picks
' the encrypted source by host name: on one matching host each value is the first line of a text
' file read through read_file_first_line, and on any other host it is a literal in the code. Every
' value then has its tabs stripped and goes through RijndaelSimple.Decrypt with the shared
' settings in encryption_variables. get_connectionstrings must run before any field is read, since
' the fields stay Nothing until then.
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.IO
Imports System.Net

Public Class common_database
    Public Shared OSL_CONNECTIONSTRING As String
    Public Shared WCR_CONNECTIONSTRING As String
    Public Shared MP_CONNECTIONSTRING As String
    Public Shared MSGW_CONNECTIONSTRING As String
    Public Shared TPO_CONNECTIONSTRING As String
    Public Shared XFER_CONNECTIONSTRING As String
    Public Shared WYA_CONNECTIONSTRING As String
    Public Shared SOLTAZO_ADMIN_CONNECTIONSTRING As String
    Public Shared SOLTAZO_USER_CONNECTIONSTRING As String
    Public Shared PUBLIC_CONNECTIONSTRING As String
    ''' <summary>
    ''' Fills every field in three passes over all ten: choose the encrypted text, remove tabs,
    ''' decrypt. One Try covers all passes, so an exception stops the method at that point and
    ''' leaves the later fields as they were. For example, if decrypting
    ''' SOLTAZO_ADMIN_CONNECTIONSTRING throws, OSL_CONNECTIONSTRING is already plain text, while
    ''' SOLTAZO_ADMIN and every field after it still hold tab-stripped encrypted text. Nothing is
    ''' logged or rethrown.
    ''' </summary>
    Public Shared Sub get_connectionstrings()
        'added distinction between dev and housten - 10/1/2013
        Try
            ' Only the host name is upper-cased, so the machine name's case doesn't matter, but
            ' the literal must itself be upper case to match.
            If Dns.GetHostName.ToUpper = "DEVSERVER.EXAMPLE" Then
                ' A missing file or an empty first line leaves the field Nothing. Replace below
                ' keeps Nothing, and Decrypt turns it into "", so the other fields are still read.
                OSL_CONNECTIONSTRING = read_file_first_line("c:\soltazo_connect\OSL_CONNECTIONSTRING.txt")
                WCR_CONNECTIONSTRING = read_file_first_line("c:\soltazo_connect\WCR_CONNECTIONSTRING.txt")
                MP_CONNECTIONSTRING = read_file_first_line("c:\soltazo_connect\MP_CONNECTIONSTRING.txt")
                MSGW_CONNECTIONSTRING = read_file_first_line("c:\soltazo_connect\MSGW_CONNECTIONSTRING.txt")
                SOLTAZO_ADMIN_CONNECTIONSTRING = read_file_first_line("c:\soltazo_connect\SOLTAZO_ADMIN_CONNECTIONSTRING.txt")
                SOLTAZO_USER_CONNECTIONSTRING = read_file_first_line("c:\soltazo_connect\SOLTAZO_USER_CONNECTIONSTRING.txt")
                PUBLIC_CONNECTIONSTRING = read_file_first_line("c:\soltazo_connect\PUBLIC_CONNECTIONSTRING.txt")
                TPO_CONNECTIONSTRING = read_file_first_line("c:\soltazo_connect\TPO_CONNECTIONSTRING.txt")
                WYA_CONNECTIONSTRING = read_file_first_line("c:\soltazo_connect\WYA_CONNECTIONSTRING.txt")
                XFER_CONNECTIONSTRING = read_file_first_line("c:\soltazo_connect\XFER_CONNECTIONSTRING.txt")
            Else
                ' Several fields get the same encrypted literal, so after decryption they hold
                ' identical connection strings.
                OSL_CONNECTIONSTRING = "<ENCRYPTED_CONNECTION_STRING_1>"
                WCR_CONNECTIONSTRING = "<ENCRYPTED_CONNECTION_STRING_1>"
                MP_CONNECTIONSTRING = "<ENCRYPTED_CONNECTION_STRING_1>"
                MSGW_CONNECTIONSTRING = "<ENCRYPTED_CONNECTION_STRING_2>"
                SOLTAZO_ADMIN_CONNECTIONSTRING = "<ENCRYPTED_CONNECTION_STRING_2>"
                SOLTAZO_USER_CONNECTIONSTRING = "<ENCRYPTED_CONNECTION_STRING_2>"
                PUBLIC_CONNECTIONSTRING = "<ENCRYPTED_CONNECTION_STRING_2>"
                TPO_CONNECTIONSTRING = "<ENCRYPTED_CONNECTION_STRING_1>"
                WYA_CONNECTIONSTRING = "<ENCRYPTED_CONNECTION_STRING_3>"
                XFER_CONNECTIONSTRING = "<ENCRYPTED_CONNECTION_STRING_4>"
            End If
            ' Tabs are removed in both branches before decryption, so Decrypt never sees a tab;
            ' for file-read values this repeats the stripping already done in
            ' read_file_first_line.
            OSL_CONNECTIONSTRING = Replace(OSL_CONNECTIONSTRING, vbTab, "")
            SOLTAZO_ADMIN_CONNECTIONSTRING = Replace(SOLTAZO_ADMIN_CONNECTIONSTRING, vbTab, "")
            SOLTAZO_USER_CONNECTIONSTRING = Replace(SOLTAZO_USER_CONNECTIONSTRING, vbTab, "")
            MSGW_CONNECTIONSTRING = Replace(MSGW_CONNECTIONSTRING, vbTab, "")
            MP_CONNECTIONSTRING = Replace(MP_CONNECTIONSTRING, vbTab, "")
            TPO_CONNECTIONSTRING = Replace(TPO_CONNECTIONSTRING, vbTab, "")
            WYA_CONNECTIONSTRING = Replace(WYA_CONNECTIONSTRING, vbTab, "")
            WCR_CONNECTIONSTRING = Replace(WCR_CONNECTIONSTRING, vbTab, "")
            XFER_CONNECTIONSTRING = Replace(XFER_CONNECTIONSTRING, vbTab, "")
            PUBLIC_CONNECTIONSTRING = Replace(PUBLIC_CONNECTIONSTRING, vbTab, "")
            ' All ten fields use the same pass phrase, salt, hash algorithm, iteration count,
            ' initialization vector and key size, so every encrypted value must have been produced
            ' with these same settings.
            OSL_CONNECTIONSTRING = RijndaelSimple.Decrypt(OSL_CONNECTIONSTRING, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
            SOLTAZO_ADMIN_CONNECTIONSTRING = RijndaelSimple.Decrypt(SOLTAZO_ADMIN_CONNECTIONSTRING, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
            SOLTAZO_USER_CONNECTIONSTRING = RijndaelSimple.Decrypt(SOLTAZO_USER_CONNECTIONSTRING, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
            MSGW_CONNECTIONSTRING = RijndaelSimple.Decrypt(MSGW_CONNECTIONSTRING, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
            MP_CONNECTIONSTRING = RijndaelSimple.Decrypt(MP_CONNECTIONSTRING, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
            WCR_CONNECTIONSTRING = RijndaelSimple.Decrypt(WCR_CONNECTIONSTRING, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
            WYA_CONNECTIONSTRING = RijndaelSimple.Decrypt(WYA_CONNECTIONSTRING, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
            TPO_CONNECTIONSTRING = RijndaelSimple.Decrypt(TPO_CONNECTIONSTRING, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
            XFER_CONNECTIONSTRING = RijndaelSimple.Decrypt(XFER_CONNECTIONSTRING, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
            PUBLIC_CONNECTIONSTRING = RijndaelSimple.Decrypt(PUBLIC_CONNECTIONSTRING, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns the file's first line with tab and null characters removed, or Nothing when the file
    ''' is absent, unreadable or empty, or its first line is empty. There is no declared return
    ''' type, so the result is an Object. A line made only of tabs or null characters passes the
    ''' check and comes back as an empty string.
    ''' </summary>
    Public Shared Function read_file_first_line(ByVal file_name As String)
        Try
            Dim var_value As String = ""
            Dim var_filename As String
            ' Dir returns an empty string when nothing matches the path, so a missing file skips
            ' reading and leaves var_value empty.
            If Dir(file_name) <> "" Then
                ' If opening the file throws, the error is caught inside the loop and the loop ends
                ' with no value read.
                Do
                    Try
                        var_filename = file_name
                        Using reader_db As StreamReader = New StreamReader(var_filename)
                            Try
                                ' ReadLine returns Nothing for an empty file, and the <> "" test
                                ' below treats Nothing like an empty string, so that case also
                                ' returns Nothing.
                                var_value = reader_db.ReadLine()
                            Catch ex As Exception
                            End Try
                        End Using
                        ' Both paths exit after one pass, so the loop body runs once and never
                        ' retries.
                        Exit Do
                    Catch ex As Exception
                        'path error
                        Exit Do
                    End Try
                Loop
            End If
            If var_value <> "" Then
                ' For example, a first line of "Data" followed by a tab and a null character comes
                ' back as "Data".
                var_value = var_value.Replace(vbTab, "")
                var_value = var_value.Replace(vbNullChar, "")
                read_file_first_line = var_value
            End If
        Catch ex As Exception

        End Try
    End Function
End Class
