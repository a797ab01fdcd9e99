' Appends timestamped, pipe-separated lines to a text log, cutting each message at its first ".
' InnerException:" marker. log builds the file name from a shared folder setting and the assembly
' name, while exact_log writes to a path the caller passes.
Imports System.IO

Public Class shared_logger

    Public Shared Sub log(log_type As String, msg As String)
        ' Any failure is caught and ignored, so the caller never sees an exception and that line
        ' is simply lost.
        Try
            ' InStr is 1-based: a marker at position 10 keeps the first 9 characters.
            If InStr(msg, ". InnerException:") > 0 Then
                msg = msg.Substring(0, InStr(msg, ". InnerException:") - 1)
            End If

            ' An empty or Nothing folder is filled once from soltazo_public_variables, and later
            ' calls reuse it.
            If shared_public_variables.LOG_FILE_PATH = "" Then
                shared_public_variables.LOG_FILE_PATH = soltazo_public_variables.LOG_FILE_PATH
            End If

            ' A folder C:\logs and assembly name App give C:\logs\App.soltazo.log.
            Dim filename As String = shared_public_variables.LOG_FILE_PATH & "\" & My.Application.Info.AssemblyName & ".soltazo.log"
            Dim oWrite As StreamWriter

            ' Dir returns an empty string when no file matches, so a new file is created.
            If Dir(filename) <> "" Then
                oWrite = File.AppendText(filename)
            Else
                oWrite = File.CreateText(filename)
            End If

            oWrite.WriteLine(Now & " | " & log_type & " | " & msg)
            oWrite.Close()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same as log, but pth is the full file path.
    ''' </summary>
    Public Shared Sub exact_log(log_type As String, msg As String, pth As String)
        Try
            If InStr(msg, ". InnerException:") > 0 Then
                msg = msg.Substring(0, InStr(msg, ". InnerException:") - 1)
            End If

            Dim filename As String = pth
            Dim oWrite As StreamWriter

            If Dir(filename) <> "" Then
                oWrite = File.AppendText(filename)
            Else
                oWrite = File.CreateText(filename)
            End If

            oWrite.WriteLine(Now & " | " & log_type & " | " & msg)
            oWrite.Close()

        Catch ex As Exception

        End Try
    End Sub

End Class
