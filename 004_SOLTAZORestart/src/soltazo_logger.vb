Imports System.IO

Public Class soltazo_logger
    ''' <summary>
    ''' Appends one line per call to a log file named after the assembly under LOG_FILE_PATH. Every
    ''' error is swallowed, so logging never throws to callers.
    ''' </summary>
    Public Shared Sub log(ByVal log_type As Object, ByVal msg As Object)
        Try
            ' If msg contains the string44 marker, only the text before its first occurrence is
            ' kept. InStr is 1-based, so a marker at position 6 keeps Substring(0, 5), the first
            ' five characters.
            If InStr(CStr(msg), Global.SOLTAZO_Restart.My.Resources.resources.string44) > 0 Then
                Select Case 1
                    Case 1
                        Dim msg_string = CStr(msg)
                        msg = msg_string.Substring(0, InStr(msg_string, Global.SOLTAZO_Restart.My.Resources.resources.string44) - 1)
                End Select
            End If
            Dim log_file_path = soltazo_public_variables.LOG_FILE_PATH & Global.SOLTAZO_Restart.My.Resources.resources.string45 & My.Application.Info.AssemblyName & Global.SOLTAZO_Restart.My.Resources.resources.string46
            Dim sw As StreamWriter
            ' Dir returns "" for a missing file, so the file is created on first use and appended
            ' to afterwards.
            If Dir(log_file_path) <> "" Then
                sw = File.AppendText(log_file_path)
            Else
                sw = File.CreateText(log_file_path)
            End If
            ' Each line holds the timestamp, log_type and msg, joined by the string47 separator.
            sw.WriteLine(Now & Global.SOLTAZO_Restart.My.Resources.resources.string47 & log_type & Global.SOLTAZO_Restart.My.Resources.resources.string47 & msg)
            sw.Close()
        Catch ex As Exception
            ' nothing can be done in here ..
        End Try
    End Sub
End Class
