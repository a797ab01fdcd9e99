' Appends one timestamped line per call to a per-assembly log file under LOG_FILE_PATH, creating
' the file when absent; any exception is swallowed, so logging never throws to the caller.
Imports System.IO

Public Class soltazo_logger
    Public Shared Sub log(ByVal log_type, ByVal msg)
        Try
            Dim log_path As String
            If InStr(msg, ":${NL}") > 0 Then
                Dim s As String
                s = CStr(msg)
                ' InStr counts from 1, so "abc:${NL}x" gives 4 and Substring(0, 3) keeps "abc",
                ' everything before the marker.
                msg = s.Substring(0, InStr(s, ":${NL}") - 1)
            End If
            log_path = LOG_FILE_PATH & "/SOLTAZO\\NorvaDex_" & My.Application.Info.AssemblyName & "_log.log"
            Dim FILE_NAME As String = log_path
            Dim sw As StreamWriter
                ' Dir returns an empty string for a missing file, so the first call creates it and
                ' later calls append.
                If Dir(FILE_NAME) <> "" Then
                    sw = File.AppendText(FILE_NAME)
                Else
                    sw = File.CreateText(FILE_NAME)
                End If
            sw.WriteLine(CStr(Now()) & "  " & log_type & "  " & msg)
            ' Closing flushes the line before the next call reopens the file.
            sw.Close()
        Catch ex As Exception

        End Try
    End Sub
End Class
