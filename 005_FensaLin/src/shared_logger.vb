''' <summary>
''' Appends one timestamped line per call to a text log, and swallows any error so that logging
''' never raises an exception to the caller. Both methods keep only the first line of a multi-line
''' message, and both create the file if it is missing. log builds the file name from a shared
''' folder that it fills on first use, while exact_log writes to a path given in full.
''' </summary>
Public Class shared_logger
    Public Shared Sub log(ByVal log_type As String, ByVal msg As String)
        Try
            If InStr(msg, System.Environment.NewLine) > 0 Then
                Dim returnValue As String = msg
                ' InStr is 1-based, so subtracting 1 gives the length of the text before the
                ' break. For "abc" & NewLine & "def", InStr returns 4 and Substring(0, 3) keeps
                ' "abc".
                msg = returnValue.Substring(0, InStr(returnValue, System.Environment.NewLine) - 1)
            End If

            ' On first use, falls back to the path in soltazo_public_variables.
            If shared_public_variables.LOG_FILE_PATH = "" Then
                shared_public_variables.LOG_FILE_PATH = FensaLin.soltazo_public_variables.LOG_FILE_PATH
            End If

            ' Each assembly gets its own log file in that folder, named after the assembly.
            Dim _dir As String = shared_public_variables.LOG_FILE_PATH & "\" & My.Application.Info.AssemblyName & "_log.txt"
            Dim _sw As System.IO.StreamWriter

            If Dir(_dir) <> "" Then
                ' file exists, so append
                _sw = System.IO.File.AppendText(_dir)
            Else
                ' file doesn't exist yet
                _sw = System.IO.File.CreateText(_dir)
            End If

            _sw.WriteLine(Now() & " " & log_type & " " & msg)
            _sw.Close()
        Catch ex As Exception

        End Try

    End Sub

    Public Shared Sub exact_log(ByVal log_type As String, ByVal msg As String, ByVal pth As String)
        Try
            If InStr(msg, System.Environment.NewLine) > 0 Then
                Dim returnValue As String = msg
                msg = returnValue.Substring(0, InStr(returnValue, System.Environment.NewLine) - 1)
            End If

            Dim _dir As String = pth
            Dim _sw As System.IO.StreamWriter

            If Dir(_dir) <> "" Then
                ' file exists, so append
                _sw = System.IO.File.AppendText(_dir)
            Else
                ' file doesn't exist yet
                _sw = System.IO.File.CreateText(_dir)
            End If

            _sw.WriteLine(Now() & " " & log_type & " " & msg)
            _sw.Close()
        Catch ex As Exception

        End Try

    End Sub

End Class
