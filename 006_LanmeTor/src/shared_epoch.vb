' Turns Unix epoch seconds into a Date, then shifts it by an hour offset given as text when one is
' supplied.
Imports System.Data.SqlClient
Public Class shared_epoch
    Public Shared Function from_Epoch(epoch As Integer, tz_offset As String)

        Dim dt As New Date
        dt = Date.Parse("1/1/1970")
        Dim excel_formated_time As Date = dt.AddSeconds(epoch).ToString
        Dim tz_int As Integer

        Try
            If tz_offset <> "" Then
                Select Case tz_offset
                    Case Else
                        ' A non-numeric offset throws here and the catch returns the unshifted
                        ' time; epoch 3600 with offset "-5" gives 20:00 on the day before the
                        ' epoch start.
                        tz_int = tz_offset
                End Select
                excel_formated_time = DateAdd(DateInterval.Hour, tz_int, excel_formated_time)

            End If
        Catch ex As Exception

        End Try

        Return excel_formated_time

    End Function

End Class
