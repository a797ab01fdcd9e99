' Fetches device data from a remote JSON endpoint with a bearer token and reports one device's
' reachability and a status value back to the caller. get_hue_data reads the whole response body
' and deserializes it as a dictionary of device objects. data_type, and for sensors device_type,
' choose the object shape and which field becomes the status. The function matches the device by
' unique id, fills the two ByRef outputs and returns "OK", or returns "FAIL" on any exception.
Imports System.Threading
Imports System.Net
Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.IO.Ports
Imports Newtonsoft.Json
Imports System.Windows.Forms.Keys
Imports RestSharp
Imports System.Management
Imports EASendMail
Imports System.Threading.Thread
Imports System.Net.Security
Imports System.Web.UI
Imports System.Xml
Imports System.Dynamic

Imports LanmeTor.common
Imports LanmeTor.common.developer
Imports LanmeTor.common.objects
Imports LanmeTor.common.structures
Imports LanmeTor.common.patch.json

Partial Public Class frm_main

#Region "Get Hue Data"

    ''' <summary>
    ''' A successful request returns "OK" even when no device matches; hue_status and hue_reachable
    ''' then stay as empty strings. Any exception returns "FAIL", including a timeout, an error
    ''' status, invalid JSON or a null field on a device object.
    ''' </summary>
    Private Function get_hue_data(ByVal data_type As Object, ByVal hue_token As Object, ByVal hue_url As Object, ByVal unique_id As Object, ByVal device_type As Object, ByRef hue_status As Object, ByRef hue_reachable As Object) As Object
        Dim received_light_data As String()
        ReDim received_light_data(99)
        Try


            Dim client


            client = WebRequest.Create(hue_url)


            Dim req As HttpWebRequest = DirectCast(client, HttpWebRequest)
            req.Method = "GET"
            req.Headers("Authorization") = "Bearer " & hue_token
            ' The timeout is 2000 ms. GetResponse throws a WebException on timeout or on a
            ' non-success status, and the Catch below turns that into "FAIL".
            req.Timeout = 2000

            Dim res As String
            ' The nested Using blocks close the reader and the response even if reading throws.
            Using response As HttpWebResponse = DirectCast(req.GetResponse(), HttpWebResponse)
                Using reader As New StreamReader(response.GetResponseStream())
                    res = reader.ReadToEnd
                End Using
            End Using

            ' The outputs are cleared only after the body has been read. A failed request leaves
            ' the caller's values untouched, while a successful one with no match yields empty
            ' strings.
            hue_status = ""
            hue_reachable = ""

            ' Every comparison upper-cases both sides, so matching ignores case. A data_type
            ' outside the listed cases skips all parsing and still returns "OK" with empty
            ' outputs.
            Select Case data_type.ToString.ToUpper
                Case "LIGHT"

                    ' The top-level JSON object is expected to map ids to device objects. The keys
                    ' are discarded and only the values are searched.
                    Dim tags As List(Of philips_hue_light_data) = JsonConvert.DeserializeObject(Of Dictionary(Of String, philips_hue_light_data)) _
                        (res).Values.ToList()

                    For Each tg In tags
                        ' DoEvents pumps UI messages on each item, so other form events can run
                        ' while this call is still in progress.
                        Application.DoEvents()

                        ' The first device whose uniqueid matches wins, and Exit For stops the
                        ' search.
                        If tg.uniqueid.ToUpper = unique_id.ToString.ToUpper Then
                            If tg.state.reachable.ToUpper = "TRUE" Then
                                hue_reachable = "TRUE"
                            Else
                                hue_reachable = "FALSE"
                            End If

                            ' When state.on holds the literal "LOW BATTERY", that text is passed
                            ' through. Otherwise the brightness field is the status, e.g. bri
                            ' "254" gives hue_status "254".
                            If tg.state.on = "LOW BATTERY" Then
                                hue_status = tg.state.on
                            Else
                                hue_status = tg.state.bri
                            End If
                            Exit For
                        End If
                    Next

                ' Both data types share this branch, and device_type alone decides the object
                ' shape and which field is reported.
                Case "TEMPERATURE", "LIGHTLEVEL"

                    Select Case device_type.ToString.ToUpper
                        ' This branch does not compare tg.type with device_type. Any non-scene
                        ' entry with a matching id reports its config.battery value.
                        Case "BATTERY"
                            Dim tags As List(Of philips_hue_motion_data) = JsonConvert.DeserializeObject(Of Dictionary(Of String, philips_hue_motion_data)) _
                            (res).Values.ToList()

                            For Each tg In tags
                                Application.DoEvents()
                                ' Entries of type "SCENE" are skipped before the id is compared.
                                If tg.type.ToUpper <> "SCENE" Then
                                    If tg.uniqueid.ToUpper = unique_id.ToString.ToUpper Then
                                        If tg.config.reachable.ToUpper = "TRUE" Then
                                            hue_reachable = "TRUE"
                                        Else
                                            hue_reachable = "FALSE"
                                        End If
                                        hue_status = tg.config.battery
                                        Exit For
                                    End If
                                End If
                            Next

                        Case "OCCUPANCY"
                            Dim tags As List(Of philips_hue_motion_data) = JsonConvert.DeserializeObject(Of Dictionary(Of String, philips_hue_motion_data)) _
                             (res).Values.ToList()

                            For Each tg In tags
                                Application.DoEvents()
                                If tg.type.ToUpper <> "SCENE" Then
                                    If tg.uniqueid.ToUpper = unique_id.ToString.ToUpper Then
                                        ' The entry's type must equal device_type ignoring case,
                                        ' so a device_type of "Occupancy" matches only an entry
                                        ' whose type upper-cases to "OCCUPANCY".
                                        If tg.type.ToUpper = device_type.ToString.ToUpper Then
                                            If tg.config.reachable.ToUpper = "TRUE" Then
                                                hue_reachable = "TRUE"
                                            Else
                                                hue_reachable = "FALSE"
                                            End If
                                            ' For this case the status is the presence field from
                                            ' the entry's state.
                                            hue_status = tg.state.presence
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next

                        ' This case uses the temperature shape and reports state.temperature
                        ' exactly as deserialized, with no conversion.
                        Case "ZLLTEMPERATURE"
                            Dim tags As List(Of philips_hue_motion_temperature_data) = JsonConvert.DeserializeObject(Of Dictionary(Of String, philips_hue_motion_temperature_data)) _
                              (res).Values.ToList()

                            For Each tg In tags
                                Application.DoEvents()
                                If tg.type.ToUpper <> "SCENE" Then
                                    If tg.uniqueid.ToUpper = unique_id.ToString.ToUpper Then
                                        If tg.type.ToUpper = device_type.ToString.ToUpper Then
                                            If tg.config.reachable.ToUpper = "TRUE" Then
                                                hue_reachable = "TRUE"
                                            Else
                                                hue_reachable = "FALSE"
                                            End If
                                            hue_status = tg.state.temperature
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next

                        ' This case uses the light-level shape and reports state.lightlevel
                        ' unchanged.
                        Case "ZLLLIGHTLEVEL"
                            Dim tags As List(Of philips_hue_motion_lightlevel_data) = JsonConvert.DeserializeObject(Of Dictionary(Of String, philips_hue_motion_lightlevel_data)) _
                             (res).Values.ToList()

                            For Each tg In tags
                                Application.DoEvents()
                                If tg.type.ToUpper <> "SCENE" Then
                                    If tg.uniqueid.ToUpper = unique_id.ToString.ToUpper Then
                                        If tg.type.ToUpper = device_type.ToString.ToUpper Then
                                            If tg.config.reachable.ToUpper = "TRUE" Then
                                                hue_reachable = "TRUE"
                                            Else
                                                hue_reachable = "FALSE"
                                            End If
                                            hue_status = tg.state.lightlevel
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                    End Select
            End Select
            ' "OK" means the request and parsing finished, not that a device was found.
            get_hue_data = "OK"
        Catch ex As Exception
            ' "FAIL" covers every exception. If the failure came before the reset above, the ByRef
            ' outputs keep the values the caller passed in.
            get_hue_data = "FAIL"
        End Try
    End Function

#End Region
End Class
