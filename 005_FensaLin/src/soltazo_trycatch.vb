' Reports errors that were caught elsewhere in the application, and throttles them so repeated
' failures do not flood the message queue. Its state lives in the caller's ByRef variables.
' critical_error_count gates the work, while error_count and error_time form a 60-second window
' that counts errors. When cloud_status is True, each of the first three errors in a window posts
' a detailed report through XferQueue.SubmitXfer, with any existing settings XML files attached.
' The next error sends a single notice to reply_to, and later ones are only logged in encrypted
' form. Failures inside the handler are logged and swallowed, so the caller never sees them.
Option Strict Off
Option Explicit On

Imports Messaging

Public Class soltazo_trycatch

    ''' <summary>
    ''' Parameters without As clauses are Object, so with Option Strict Off the arithmetic,
    ''' comparisons and string joins below are late-bound. The caller must keep
    ''' critical_error_count, error_count and error_time alive between calls, because they are both
    ''' read and written here.
    ''' </summary>
    Public Shared Sub try_catch_error(ByVal account_id, ByVal reply_to, ByVal cloud_status, ByRef critical_error_count, ByRef error_count, ByRef error_time, ByVal custom_msg, ByVal errno, ByVal errdesc, ByVal src, ByVal err)

        If LOG_LEVEL.ToUpper = "DEBUG" Then Call log("", "try_catch_error: enter")

        Dim subject As String
        Dim result As Integer
        Dim uploaded_files As String

        Try

            ' With a debugger attached nothing is reported and none of the ByRef counters change,
            ' so errors raised while debugging leave the throttle state untouched.
            If Not System.Diagnostics.Debugger.IsAttached Then
                critical_error_count = critical_error_count + 1

                ' The report path runs only on the call that takes critical_error_count from 0 to
                ' 1. This method never lowers it, so every later call only increments it until the
                ' caller resets it.
                If critical_error_count = 1 Then

                    Try ' want to continue processing

                        If LOG_LEVEL.ToUpper = "DEBUG" Then Call log("", "try_catch_error: try 1")

                        ' Increment Error Count
                        Dim diff As String = DateDiff(DateInterval.Second, error_time, Now)
                        ' error_time marks the start of the current window, not the last error.
                        ' Example: the window opens at 10:00:00, and errors at 10:00:20 and
                        ' 10:00:50 raise error_count to 1 and 2. An error at 10:01:05 is 65
                        ' seconds out, so error_count returns to 0 and the window restarts at that
                        ' moment.
                        If DateDiff(DateInterval.Second, error_time, Now) < 60 Then
                            error_count = error_count + 1
                        Else
                            error_count = 0
                            error_time = Now
                        End If

                        If LOG_LEVEL.ToUpper = "DEBUG" Then Call log("", "try_catch_error: date diff")

                        ' When cloud_status is not True, only the window counters are updated and
                        ' nothing is sent.
                        If cloud_status = True Then

                            ' Don't spam the user. Only want 3 error posts per minute
                            If error_count < 3 Then

                                Dim file_path As String
                                Dim message As String

                                ' The report separates its fields with blank lines. The error
                                ' object and the custom message are joined into the text as they
                                ' are, and the custom message is included only when it differs
                                ' from "".
                                message = ""
                                message += "Application Error Report"
                                message += vbNewLine
                                message += "An error was caught and handled by the application."
                                message += vbNewLine
                                message += vbNewLine
                                message = message & "From: " & account_id
                                message += vbNewLine
                                message += vbNewLine
                                message = message & "Time: " & Now
                                message += vbNewLine
                                message += vbNewLine
                                message = message & "Product: " & My.Application.Info.AssemblyName
                                message += vbNewLine
                                message += vbNewLine
                                message = message & "Source: " & src
                                message += vbNewLine
                                message += vbNewLine
                                message = message & "Error: " & err
                                message += vbNewLine
                                message += vbNewLine
                                message = message & "Error #: " & errno
                                message += vbNewLine
                                message += vbNewLine
                                message = message & "Description: " & errdesc
                                message += vbNewLine
                                If custom_msg <> "" Then
                                    message += vbNewLine
                                    message = message & "Custom Error Message: " & custom_msg
                                    message += vbNewLine
                                End If
                                message += "Aditional information: "

                                If LOG_LEVEL.ToUpper = "DEBUG" Then Call log("", "try_catch_error: After message build")

                                ' Include the current files that are being used
                                uploaded_files = ""

                                ' Application settings
                                file_path = APPLICATION_XML_FILE_PATH + "app.xml"
                                ' Dir returns an empty string for a missing file, so only existing
                                ' files are attached. Each path gets a trailing "|"; for example,
                                ' if app.xml and latest.xml exist the list is
                                ' "<path>app.xml|<path>latest.xml|".
                                If Dir(file_path, vbNormal) <> "" Then
                                    uploaded_files += file_path + "|"
                                End If

                                ' Current Settings
                                If LOG_LEVEL.ToUpper = "DEBUG" Then Call log("", "try_catch_error: before current.xml")
                                file_path = APPLICATION_XML_FILE_PATH + "current.xml"
                                If Dir(file_path, vbNormal) <> "" Then
                                    uploaded_files += file_path + "|"
                                End If

                                ' New Settings
                                If LOG_LEVEL.ToUpper = "DEBUG" Then Call log("", "try_catch_error: before latest.xml")
                                file_path = APPLICATION_XML_FILE_PATH + "latest.xml"
                                If Dir(file_path, vbNormal) <> "" Then
                                    uploaded_files += file_path + "|"
                                End If

                                If LOG_LEVEL.ToUpper = "DEBUG" Then Call log("", "try_catch_error: before send")

                                subject = "Application error"
                                ' The sender identities and reply_to are written to the log only
                                ' in encrypted form, using the shared RijndaelSimple settings.
                                Call log("", "try_catch_error: sending as " + RijndaelSimple.Encrypt(MSGWHEEL_ACCOUNT_ID, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                Call log("", "try_catch_error: sending as " + RijndaelSimple.Encrypt(MSGWHEEL_USERID, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                Call log("", "try_catch_error: sending as " + RijndaelSimple.Encrypt(reply_to, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                ' Because error_count starts at 0 for a new window, this post
                                ' happens for counts 0, 1 and 2, which gives three reports per
                                ' window. result is read back after the call.
                                XferQueue.SubmitXfer(MSGWHEEL_ACCOUNT_ID, MSGWHEEL_USERID, MSGWHEEL_PASSWORD, "general", message, subject, uploaded_files, result)

                                If LOG_LEVEL.ToUpper = "DEBUG" Then Call log("", "try_catch_error: after send")

                                ' A result of -1 from the submit triggers set_config6; any other
                                ' value needs no further action.
                                If result = -1 Then set_config6()

                            Else
                                ' Reached once error_count is 3 or more inside the window. Each
                                ' such error's details go to the log, encrypted; only the first
                                ' sends this notice, to reply_to rather than "general".
                                Call log("", "try_catch_error: " + RijndaelSimple.Encrypt(err, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                If error_count = 3 Then
                                    Call log("", "try_catch_error: error limit reached, notifying " + RijndaelSimple.Encrypt(MSGWHEEL_ACCOUNT_ID, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                    Call log("", "try_catch_error: error limit reached, notifying " + RijndaelSimple.Encrypt(MSGWHEEL_USERID, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                    Call log("", "try_catch_error: error limit reached, notifying " + RijndaelSimple.Encrypt(reply_to, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                    ' This notice goes to reply_to rather than "general". The file
                                    ' list is built only in the report branch, so nothing is
                                    ' assigned to uploaded_files here.
                                    XferQueue.SubmitXfer(MSGWHEEL_ACCOUNT_ID, MSGWHEEL_USERID, MSGWHEEL_PASSWORD, reply_to, "The application has reported several errors within a short time. The details have been written to the log file.", "Repeated application errors", uploaded_files, result)
                                    If result = -1 Then set_config6()
                                End If
                            End If
                        End If

                    Catch ex As Exception
                        ' An exception in the report path is logged with its full text encrypted
                        ' and then dropped here, so it does not reach the caller.
                        Call log("", "try_catch_error: " + RijndaelSimple.Encrypt(ex.ToString, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                        ' Dont want a runaway error on the error handler. Just exit
                    End Try

                End If

            End If
        Catch ex As Exception

            ' This outer guard catches anything thrown outside the inner block, including the
            ' late-bound counter increment and the logging in the inner Catch. It records only a
            ' fixed message.
            Call log("", "try_catch_error: Exception in try/catch")

        End Try

        If LOG_LEVEL.ToUpper = "DEBUG" Then Call log("", "try_catch_error: exit")

    End Sub


End Class
