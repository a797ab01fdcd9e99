' Holds process-wide shared settings (account, license, feature switches, paths, counters and
' credentials) that other code reads and writes directly. set_path works out the application
' folder and the update path, which it either builds and encrypts or decrypts from its argument or
' from soltazo.connection. The choice depends on the host, the assembly name and the argument. It
' then makes sure the message, FTP inbound and log folders exist. read_file_contents supplies the
' stored encrypted path. set_path should run before code that uses these paths, since they start
' out as Nothing.
Imports System.Net
Imports System.Reflection
Imports System.IO


Public Class soltazo_public_variables


    Public Shared ACCOUNT_ID As String
    Public Shared ADMIN_CELL_PHONE As String
    Public Shared ADMIN_EMAIL_ADDRESS As String

    Public Shared SUPPORT_DAYS_REMAINING As Integer
    Public Shared LICENSE_DAYS_REMAINING As Integer


    Public Shared LICENSE_TYPE As String
    Public Shared LICENSE_EXPIRATION_DATE As String
    Public Shared SUPPORT_EXPIRATION_DATE As String

    Public Shared SYSTEM_ENABLED As Integer
    Public Shared ALERTS_ENABLED As Integer
    Public Shared CAMERAS_ENABLED As Integer
    Public Shared EVENTS_ENABLED As Integer


    Public Shared APPLICATION_XML_FILE_PATH As String

    Public Shared UPDATE_PATH As String
    Public Shared ENCRYPTED_UPDATE_PATH As String

    Public Shared MESSAGE_FILE_PATH As String
    Public Shared CLOUD_STATUS As Integer
    Public Shared LOG_FILE_PATH As String
    Public Shared FTP_INBOUND_PATH As String
    Public Shared LOG_LEVEL As String

    Public Shared TIME_ZONE_OFFSET As Integer
    Public Shared TIME_ZONE_NAME As String

    Public Shared ADD_DEVICE_IS_BATCH As Integer

    Public Shared LOG_TYPE As String

    Public Shared DEBUG_CONSOLE_PATH As String = "C:\projects\soltazo\webserver\talrivo_v2"

    Public Shared MSGWHEEL_ACCOUNT_ID As String
    Public Shared MSGWHEEL_USERID As String
    Public Shared MSGWHEEL_PASSWORD As String

    Public Shared M_BCANCEL As Boolean = False

    ''' <summary>
    ''' One shared generator, so callers draw from a single sequence instead of creating instances
    ''' that may share a time-based seed.
    ''' </summary>
    Public Shared RND As Random = New Random()

    Public Shared CRITICAL_ERROR_COUNT As Integer
    Public Shared ERROR_COUNT As Integer
    Public Shared ERROR_TIME As Date

    Public Shared WEBHOOK_DEVICE As String
    Public Shared WEBHOOK_NODE As String

    Public Shared XML_VERSION As String

    Public Shared LAST_USERID As String
    Public Shared LAST_PASSWORD As String
    Public Shared CONNECTION_COUNT As Integer

    ' Settings (host[:port]) that point fixed addresses elsewhere, each read here with its one
    ' default: the cloud host of 005's ping and of check_cloud_status, and the local HTTP endpoint
    ' (the Hue /api/ lists, soltazo_private_variables.json).
    Public Shared ReadOnly Property CLOUD_STATUS_HOST As String
        Get
            ' If(..., default) falls back only when the variable is unset. A variable set to an
            ' empty string is returned as empty.
            Return If(Environment.GetEnvironmentVariable("CLOUD_STATUS_HOST"), "127.0.0.1:8080")
        End Get
    End Property

    Public Shared ReadOnly Property LOCAL_HTTP_HOST As String
        Get
            Return If(Environment.GetEnvironmentVariable("LOCAL_HTTP_HOST"), "localhost")
        End Get
    End Property

    ''' <summary>
    ''' There are three outcomes. On the development host, the import tool builds and encrypts the
    ''' update path, while other assemblies decrypt the stored copy. Elsewhere, an empty pth builds
    ''' and encrypts the path, and a non-empty pth is decrypted. In every case UPDATE_PATH ends up
    ''' as plain text and ENCRYPTED_UPDATE_PATH as the encrypted form.
    ''' </summary>
    Public Shared Sub set_path(ByVal pth As String)

        If (Dns.GetHostName.ToUpper = "SOLTAZO0000") Then
            APPLICATION_XML_FILE_PATH = DEBUG_CONSOLE_PATH

            If (My.Application.Info.AssemblyName.ToUpper = "SOLTAZO_WSIMPORT_TOOL") Or (My.Application.Info.AssemblyName.ToUpper = "WSIMPORTTOOL") Then
                UPDATE_PATH = APPLICATION_XML_FILE_PATH & "\bin\"
                UPDATE_PATH = Application.CommonAppDataPath & "\bin\"

                ' Where the executing assembly's file name appears in the path, it is replaced
                ' with soltazo_global. If the name is absent, the path is left unchanged.
                UPDATE_PATH = UPDATE_PATH.Replace(IO.Path.GetFileNameWithoutExtension(System.Reflection.Assembly.GetExecutingAssembly.Location), "soltazo_global")

                ' Encrypt here and Decrypt below use the same encryption_variables settings, so a
                ' path encrypted in one run decrypts in another.
                ENCRYPTED_UPDATE_PATH = RijndaelSimple.Encrypt(UPDATE_PATH, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)


            Else

                ' The encrypted path is read from soltazo.connection in the application folder. When
                ' the file is missing, read_file_contents returns Nothing.
                ENCRYPTED_UPDATE_PATH = read_file_contents(APPLICATION_XML_FILE_PATH & "\soltazo.connection")
                UPDATE_PATH = RijndaelSimple.Decrypt(ENCRYPTED_UPDATE_PATH, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                ' Line breaks are stripped from the stored ciphertext so it is kept as a single
                ' line.
                ENCRYPTED_UPDATE_PATH = ENCRYPTED_UPDATE_PATH.Replace(ControlChars.CrLf, "")
            End If
        Else
            APPLICATION_XML_FILE_PATH = Application.StartupPath

            ' In VB, Nothing compares equal to "", so a missing argument also takes this branch.
            ' For example, with pth = "" the path is CommonAppDataPath plus "\bin\", with the
            ' executing assembly's file name replaced by soltazo_global wherever it occurs.
            If (pth = "") Then
                UPDATE_PATH = Application.CommonAppDataPath & "\bin\"

                Dim n As String = IO.Path.GetFileNameWithoutExtension(System.Reflection.Assembly.GetExecutingAssembly.Location)
                UPDATE_PATH = UPDATE_PATH.Replace(IO.Path.GetFileNameWithoutExtension(System.Reflection.Assembly.GetExecutingAssembly.Location), "soltazo_global")

                ENCRYPTED_UPDATE_PATH = RijndaelSimple.Encrypt(UPDATE_PATH, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
            Else
                ' A non-empty pth is kept as the encrypted form exactly as given and is decrypted
                ' to get the plain path.
                ENCRYPTED_UPDATE_PATH = pth
                UPDATE_PATH = RijndaelSimple.Decrypt(pth, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)

            End If
        End If

        ' Each folder has its own Try, so a failure creating one does not stop the others from
        ' being set up.
        Try

            ' A value that is already set is kept. Only an empty one gets the default under the
            ' application base directory.
            If (MESSAGE_FILE_PATH = "") Then
                MESSAGE_FILE_PATH = AppDomain.CurrentDomain.BaseDirectory & "\Messages"
            End If

            ' Dir with the Directory attribute returns "" when the folder is absent, and only then
            ' is MkDir called.
            If (Dir(MESSAGE_FILE_PATH, FileAttribute.Directory) = "") Then
                MkDir(MESSAGE_FILE_PATH)
            End If
        Catch ex As Exception

        End Try

        Try

            If (FTP_INBOUND_PATH = "") Then
                FTP_INBOUND_PATH = APPLICATION_XML_FILE_PATH & "\ftp\inbound"
            End If

            If (Dir(FTP_INBOUND_PATH, FileAttribute.Directory) = "") Then
                MkDir(FTP_INBOUND_PATH)
            End If
        Catch ex As Exception

        End Try

        Try
            ' Unlike the two folders above, the log path is recomputed from the application folder
            ' on every call.
            LOG_FILE_PATH = APPLICATION_XML_FILE_PATH & "\logs"
            If (Dir(LOG_FILE_PATH, FileAttribute.Directory) = "") Then
                MkDir(LOG_FILE_PATH)
            End If

        Catch ex As Exception
        End Try


        ' Only the import tool writes the encrypted path to CloudService.path in the application
        ' folder, and a failed save is ignored.
        If (My.Application.Info.AssemblyName.ToUpper = "SOLTAZO_WSIMPORT_TOOL") Or (My.Application.Info.AssemblyName.ToUpper = "WSIMPORTTOOL") Then
            Try
                common_file.save_generic_file(ENCRYPTED_UPDATE_PATH, "CloudService.path", APPLICATION_XML_FILE_PATH, "")
            Catch ex As Exception

            End Try
        End If


    End Sub

    ''' <summary>
    ''' Returns the file's lines up to the first empty line or the end of the file, joined with line
    ''' breaks removed. For example, the lines "abc", "def", "", "xyz" give "abcdef". A missing
    ''' file, a failure to open it or any other exception gives Nothing.
    ''' </summary>
    Public Shared Function read_file_contents(ByVal file_name) As Object
        Dim n As String = ""
        Dim fName As String
        Dim line As String
        Dim i_line_count As Integer = 0
        Try

            If (Dir(file_name, FileAttribute.Normal) <> "") Then
                ' If opening the file throws, Nothing is returned, as for a missing file.
                Do
                    Try
                        fName = file_name
                        Using reader As StreamReader = New StreamReader(fName)
                            Try
                                Do
                                    line = reader.ReadLine()
                                    ' ReadLine returns Nothing at the end of the file, and VB
                                    ' treats that as equal to "", so this exit covers both a blank
                                    ' line and the end.
                                    If line = "" Then
                                        Exit Do
                                    End If
                                    i_line_count = i_line_count + 1
                                    n = n & line & vbCrLf
                                Loop
                            Catch ex As Exception

                            End Try
                        End Using
                        Exit Do
                    Catch ex As Exception
                        Return Nothing

                    End Try
                Loop
                n = n.Replace(ControlChars.CrLf, "")
                If i_line_count = 1 Then
                    n = n.Replace(vbCrLf, "")
                End If
                Return n
            End If

        Catch ex As Exception

        End Try


    End Function

End Class
