''' <summary>
''' Only acts when o_finger(1, 0) holds "soltazo_rtu"; otherwise both methods return without doing
''' anything.
''' </summary>
Public Class soltazo_license_1002

    REM ******************************************************************************************************
    REM ** Create table for storing unusable volume counts
    REM ******************************************************************************************************
    Public Shared Sub load_unusable_volumes_1002()
        Dim xmlfle As String
        Dim arr() As String = New String(5000) {}
        Dim arr2() As String = New String(2) {}

        Try

            If form1.o_finger(1, 0).Value = "soltazo_rtu" Then

                REM ** On start, load stored value
                xmlfle = APPLICATION_XML_FILE_PATH & "\soltazo_unusable_volume.xml"
                If System.IO.File.Exists(xmlfle) Then

                    arr = My.Computer.FileSystem.ReadAllText(xmlfle).Split(ControlChars.Lf)

                    ' Each non-empty line is added to o_unusable_volumes after any existing items.
                    ' A failure on one line is swallowed and the remaining lines still load.
                    For x = 0 To arr.Length - 1
                        Try
                            If arr(x) <> "" Then
                                Dim holder As String = arr(x)
                                arr(x) = arr(x).Replace(vbCr, "")
                                Dim itm As Integer = form1.o_unusable_volumes.Items.Add(arr(x))
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                End If

            End If

        Catch ex As Exception

        End Try

    End Sub

    REM ******************************************************************************************************
    REM ** Get unusable volume counts and remove the first amount for corresponding devices
    REM ******************************************************************************************************
    Public Shared Sub remove_unusable_volume_1002(device_id As String, ByRef volume As String)
        Dim id() As String = New String(2) {}

        Try

            If form1.o_finger(1, 0).Value = "soltazo_rtu" Then

                For x As Integer = 0 To form1.o_unusable_volumes.Items.Count - 1

                    id = form1.o_unusable_volumes.Items(x).split(",") 'split into the first-half of the listbox string
                    ' Only the first entry whose id matches is applied. Later entries for the same
                    ' device are ignored.
                    If device_id = id(0) Then

                        REM **Subtract the unusable volume from the device's reported volume. 
                        REM **Note: We assume the first unusable volume entries belong to this device even though we cannot absolutely verify this.
                        volume = Int(volume) - Int(id(1))
                        Exit For

                    End If

                Next x

            End If

        Catch ex As Exception

        End Try

    End Sub

End Class
