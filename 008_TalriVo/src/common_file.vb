' Provides two text-file helpers. get_text_file_value reads a whole file and then, depending on
' cmd, opens it in Notepad or cuts a value out between two search strings. save_generic_file
' writes or appends one line to a file in a given folder. Both swallow errors: the first returns a
' fallback string and the second logs through soltazo_logger.
Imports System.IO

Public Class common_file
    ''' <summary>
    ''' Returns the whole file text for "open" or any unmatched cmd, and an empty string if reading
    ''' fails. For the extraction command it returns the text after the skip-th presearch and before
    ''' the next postsearch, or the markers NOT FOUND or NO DATA LOADED.
    ''' </summary>
    Public Shared Function get_text_file_value(ByVal fle As String, ByVal presearch As String, ByVal postsearch As String, ByVal skip As Integer, ByVal cmd As String)
        Dim i As Integer
        Dim j As Integer
        Dim text_value As String = ""
        Try
            text_value = My.Computer.FileSystem.ReadAllText(fle)
            Select Case cmd
                Case "open"
                    Try
                        Dim startProc As New ProcessStartInfo("Notepad")
                        startProc.Arguments = fle
                        startProc.UseShellExecute = True
                        Process.Start(startProc)
                    Catch ex As Exception

                    End Try
                Case App.Support.StringDecoder.DecodeString(4174)
                    Try
                        If presearch <> "" Then
                            j = presearch.Length
                            ' Each pass cuts the text just past the next presearch. With text
                            ' "a=1;a=2;", presearch "a=", postsearch ";" and skip 2, the second
                            ' cut leaves "2;" and the result is "2". With skip 0 the loop never
                            ' runs, i stays 0, and the result is the text before the first
                            ' postsearch.
                            For counter As Integer = 1 To Int(skip)
                                i = text_value.IndexOf(presearch)
                                If i = -1 Then
                                    Exit For
                                End If
                                'increments search value to locate subsequent values
                                text_value = text_value.Substring(i + j)
                            Next
                            If i <> -1 Then
                                ' If postsearch is absent after the last cut, IndexOf gives -1,
                                ' Substring throws, and the Catch returns NO DATA LOADED.
                                text_value = text_value.Substring(0, text_value.IndexOf(postsearch))
                            Else
                                text_value = "NOT FOUND"
                            End If
                            If text_value = "" Then
                                text_value = "NO DATA LOADED"
                            End If
                        Else
                            text_value = My.Computer.FileSystem.ReadAllText(fle)
                        End If
                    Catch
                        text_value = "NO DATA LOADED"
                    End Try
            End Select
        Catch ex As Exception

        End Try
        get_text_file_value = text_value
    End Function
    ''' <summary>
    ''' Joins fle_pth and file_name with a backslash. "write" and any other cmd replace the file's
    ''' contents, while "append" adds to the end. value is written followed by a line break.
    ''' </summary>
    Public Shared Sub save_generic_file(ByVal value As String, ByVal file_name As String, ByVal fle_pth As String, Optional ByVal cmd As String = "")
        Dim objStreamWriter As StreamWriter
        Try
            Try
                Select Case cmd
                    Case "write"
                        objStreamWriter = File.CreateText(fle_pth & "\" & file_name)
                    Case "append"
                        objStreamWriter = File.AppendText(fle_pth & "\" & file_name)
                    Case Else
                        objStreamWriter = File.CreateText(fle_pth & "\" & file_name)
                End Select
                'out is the term that will be written to file
                objStreamWriter.WriteLine(value)
            Catch ex As Exception
                soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "issue writing " & file_name)
                soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "possibly due to a lack of authority to the directory")
            End Try
            'Close the Streamwriter object.
            objStreamWriter.Close()
        Catch ex As Exception
            soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "failure at save_generic_file")
        End Try
    End Sub
End Class
