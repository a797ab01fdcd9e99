Imports System.IO

''' <summary>
''' Encrypt and Decrypt both take these values. Changing any of them makes previously saved
''' encrypted paths unreadable.
''' </summary>
Public Class encryption_variables
    Public Shared passPhrase = "PASS_PHRASE_PLACEHOLDER"
    Public Shared saltValue = "SALT_VALUE_PLACEHOLDER"
    Public Shared hashAlgorithm = "HASH_ALGORITHM_PLACEHOLDER"
    Public Shared passwordIterations = 5
    Public Shared initVector = "INIT_VECTOR_PLACEHOLDER"
    Public Shared keySize = 256
End Class


Public Class soltazo_public_variables
    Public Shared RND As Random = New Random
    Public Shared ACCOUNT_ID As String 'the customers account for SOLTAZO
    Public Shared ADMIN_CELL_PHONE As String
    Public Shared ADMIN_EMAIL_ADDRESS As String

    Public Shared SUPPORT_DAYS_REMAINING As Integer 'the number of days left on the support
    Public Shared LICENSE_DAYS_REMAINING As Integer 'the number of days left on the license
    Public Shared LICENSE_TYPE As String
    Public Shared LICENSE_EXPIRATION_DATE As String
    Public Shared SUPPORT_EXPIRATION_DATE As String

    Public Shared SYSTEM_ENABLED As Integer 'current state of the system, enabled or disabled this involves stopping polling.
    Public Shared ALERTS_ENABLED As Integer 'current state of the system, enabled or disabled
    Public Shared CAMERAS_ENABLED As Integer 'current state of the system, enabled or disabled
    Public Shared EVENTS_ENABLED As Integer 'current state of the system, enabled or disabled
    Public Shared APPLICATION_XML_FILE_PATH As String 'path to the application xml files
    Public Shared UPDATE_PATH As String 'path to xml file for database
    Public Shared ENCRYPTED_UPDATE_PATH As String 'path to xml file for database
    Public Shared DEBUG_CONSOLE_PATH As String = "c:\data_exchange\web_sites\soltazo_http\upload"

    Public Shared MESSAGE_FILE_PATH As String 'path for json messages to send to the output servers
    Public Shared CLOUD_STATUS As Integer ' status of loading and/or sending to cloud
    Public Shared LOG_FILE_PATH As String 'path to the log files
    Public Shared FTP_INBOUND_PATH As String 'path to the inbound FTP folders
    Public Shared LOG_LEVEL As String
    Public Shared TIME_ZONE_OFFSET As Integer
    Public Shared TIME_ZONE_NAME As String

    Public Shared ADD_DEVICE_IS_BATCH As Integer 'set when adding a device to check if batch load is intended
    Public Shared LOG_TYPE As String 'various points of log development
    Public Shared MSGWHEEL_ACCOUNT_ID As String  'used for MSG wheel mobile phone messaging
    Public Shared MSGWHEEL_USERID As String      'used for MSG wheel mobile phone messaging
    Public Shared MSGWHEEL_PASSWORD As String    'used for MSG wheel mobile phone messaging
    Public Shared CRITICAL_ERROR_COUNT As Integer             'used to check for critcal errors on an oject when sending to DB or other CRITICAL pieces
    Public Shared ERROR_COUNT As Integer
    Public Shared ERROR_TIME As Date
    Public Shared WEBHOOK_DEVICE As String
    Public Shared WEBHOOK_NODE As String

    Public Shared XML_VERSION As String
    Public Shared LAST_USERID As String 'reset to blank when system is clean
    Public Shared LAST_PASSWORD As String 'reset to blank when system is clean

    Public Shared CONNECTION_COUNT As Integer
    Public Shared M_BCANCEL As Boolean = False                           'used to cancel doing somehting

    ''' <summary>
    ''' An empty pth means this program works out and encrypts its own path. Otherwise pth is
    ''' taken as already encrypted text and is decrypted.
    ''' </summary>
    Public Shared Sub set_path(ByVal pth As String)
        If System.Net.Dns.GetHostName().ToUpper = "SOLTAZO-BACKEND" Then 'the application XML file path contains all the xml files used by the apps
            APPLICATION_XML_FILE_PATH = DEBUG_CONSOLE_PATH
            If My.Application.Info.AssemblyName.ToUpper = "DEBUG_CONSOLE" Or My.Application.Info.AssemblyName.ToUpper = "SETUP" Then
                UPDATE_PATH = APPLICATION_XML_FILE_PATH & "\debug_console.xml"
                UPDATE_PATH = Application.CommonAppDataPath & "\debug_console.xml"
                ' The executing assembly's file name is swapped for "debug_console" inside the
                ' shared data path. Every program then lands on the same folder; for a program
                ' file "poller.exe", any "poller" segment becomes "debug_console".
                UPDATE_PATH = UPDATE_PATH.Replace(Path.GetFileNameWithoutExtension(Reflection.Assembly.GetExecutingAssembly.Location), "debug_console")
                ENCRYPTED_UPDATE_PATH = RijndaelSimple.Encrypt(UPDATE_PATH, encryption_variables.passPhrase, encryption_variables.saltValue,
                    encryption_variables.hashAlgorithm, encryption_variables.passwordIterations,
                    encryption_variables.initVector, encryption_variables.keySize)
            Else
                ' Other programs on this host take the encrypted path saved by debug_console
                ' or setup, so this file name must match the one written further down.
                ENCRYPTED_UPDATE_PATH = read_file_contents(APPLICATION_XML_FILE_PATH & "\application_name.info")
                If String.IsNullOrEmpty(ENCRYPTED_UPDATE_PATH) Then
                    ' No saved path yet, so work it out the same way debug_console does.
                    UPDATE_PATH = Application.CommonAppDataPath & "\debug_console.xml"
                    UPDATE_PATH = UPDATE_PATH.Replace(Path.GetFileNameWithoutExtension(Reflection.Assembly.GetExecutingAssembly.Location), "debug_console")
                    ENCRYPTED_UPDATE_PATH = RijndaelSimple.Encrypt(UPDATE_PATH, encryption_variables.passPhrase, encryption_variables.saltValue,
                        encryption_variables.hashAlgorithm, encryption_variables.passwordIterations,
                        encryption_variables.initVector, encryption_variables.keySize)
                Else
                    UPDATE_PATH = RijndaelSimple.Decrypt(ENCRYPTED_UPDATE_PATH, encryption_variables.passPhrase, encryption_variables.saltValue,
                        encryption_variables.hashAlgorithm, encryption_variables.passwordIterations,
                        encryption_variables.initVector, encryption_variables.keySize)
                    ENCRYPTED_UPDATE_PATH = ENCRYPTED_UPDATE_PATH.Replace(vbCr, "")
                End If
            End If
        Else
            APPLICATION_XML_FILE_PATH = Application.StartupPath
            If pth = "" Then
                UPDATE_PATH = Application.CommonAppDataPath & "\debug_console.xml"
                UPDATE_PATH = UPDATE_PATH.Replace(Path.GetFileNameWithoutExtension(Reflection.Assembly.GetExecutingAssembly.Location), "debug_console")

                ENCRYPTED_UPDATE_PATH = RijndaelSimple.Encrypt(UPDATE_PATH, encryption_variables.passPhrase, encryption_variables.saltValue,
                    encryption_variables.hashAlgorithm, encryption_variables.passwordIterations,
                    encryption_variables.initVector, encryption_variables.keySize)
            Else
                'if set_path is called with parameter during the initial login process then decode it 
                'it should have the same convention as here  .\debug_console.xml
                ENCRYPTED_UPDATE_PATH = pth
                UPDATE_PATH = RijndaelSimple.Decrypt(pth, encryption_variables.passPhrase, encryption_variables.saltValue,
                    encryption_variables.hashAlgorithm, encryption_variables.passwordIterations,
                    encryption_variables.initVector, encryption_variables.keySize)
            End If
        End If
        Try
            ' This is only filled when still empty, so a value set before set_path is called
            ' wins.
            If MESSAGE_FILE_PATH = "" Then MESSAGE_FILE_PATH = AppDomain.CurrentDomain.BaseDirectory & "\upbound_output"
            If Dir(MESSAGE_FILE_PATH, FileAttribute.Directory) = "" Then
                MkDir(MESSAGE_FILE_PATH)
            End If
        Catch ex As Exception
        End Try
        Try
            If FTP_INBOUND_PATH = "" Then FTP_INBOUND_PATH = APPLICATION_XML_FILE_PATH & "\FTP_INBOUND\"
            If Dir(FTP_INBOUND_PATH, FileAttribute.Directory) = "" Then
                MkDir(FTP_INBOUND_PATH)
            End If
        Catch ex As Exception
        End Try

        Try
            ' Unlike the message and inbound paths, the log path is always replaced.
            LOG_FILE_PATH = APPLICATION_XML_FILE_PATH & "\logs\"
            If Dir(LOG_FILE_PATH, FileAttribute.Directory) = "" Then
                MkDir(LOG_FILE_PATH)
            End If
        Catch ex As Exception
        End Try

        ' Only debug_console and setup write the encrypted path back. A failed save is
        ' ignored.
        If My.Application.Info.AssemblyName.ToUpper = "DEBUG_CONSOLE" Or My.Application.Info.AssemblyName.ToUpper = "SETUP" Then
            'save the ENCRYPTED_UPDATE_PATH back to the APPLICATION_XML_FILE_PATH & "\application_name.info" file so it upates via an FTP
            Try
                common_file.save_generic_file(ENCRYPTED_UPDATE_PATH, "application_name.info", APPLICATION_XML_FILE_PATH, "FTP")
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Returns the text of a short file with carriage returns removed and lines joined by vbLf.
    ''' </summary>
    Public Shared Function read_file_contents(ByVal file_name)
        Dim file_contents As String = ""
        Dim line_count As Integer = 0
        Dim retried As Boolean = False
        Try
            ' When the file does not exist, no Return is reached and the caller gets Nothing,
            ' not "".
            If Dir(file_name, FileAttribute.Normal) <> "" Then
Retry:
                Try
                    Dim line As String
                    Dim sr As StreamReader = New StreamReader(CType(file_name, String))
                    Try
                        While True
                            line = sr.ReadLine()
                            ' Reading stops at the first empty line as well as at end of file,
                            ' because a Nothing from ReadLine also equals "". Any text after a
                            ' blank line is dropped.
                            If line = "" Then Exit While
                            line_count += 1
                            file_contents &= line & vbLf
                        End While
                    Catch ex As Exception
                    Finally
                        ' The reader is disposed even when a read fails, and the lines read
                        ' before the failure are kept.
                        If Not sr Is Nothing Then sr.Dispose()
                    End Try
                Catch ex As Exception
                    If Not retried Then
                        retried = True
                        GoTo Retry
                    End If
                End Try

                file_contents = file_contents.Replace(vbCr, "")
                ' A one-line file comes back with no line break. With more lines, each line
                ' keeps a trailing vbLf, so "a" and "b" give "a" & vbLf & "b" & vbLf.
                If line_count = 1 Then file_contents = file_contents.Replace(vbLf, "")
                Return file_contents
            End If
        Catch ex As Exception
        End Try
    End Function
End Class
