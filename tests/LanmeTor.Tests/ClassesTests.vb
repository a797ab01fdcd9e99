Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Mono.Data.Sqlite
Imports LanmeTor

' The classes keep their state in Shared fields, environment settings and frm_Data: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestFramework("TestSupport.XServerHold", "LanmeTor.Tests")>

Public Class ClassesTests
    Implements IDisposable
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "lanmetor_tests_" & Guid.NewGuid().ToString("N"))
    Private listener As HttpListener

    Public Sub New()
        Directory.CreateDirectory(folder)
        Environment.SetEnvironmentVariable("SQL_DATABASE_FILE", Path.Combine(folder, "soltazo.db"))
        soltazo_public_variables.APPLICATION_XML_FILE_PATH = folder
        soltazo_public_variables.UPDATE_PATH = folder
        soltazo_public_variables.ALERTS_ENABLED = 0
        soltazo_public_variables.LICENSE_DAYS_REMAINING = 0
        soltazo_public_variables.SUPPORT_DAYS_REMAINING = 0
        finger.Rows.Clear()
        LanmeTor.My.MyProject.Forms.frm_Data.o_unusable_volumes.Items.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If listener IsNot Nothing Then listener.Close()
        Try
            Directory.Delete(folder, True)
        Catch ex As Exception
        End Try
    End Sub

    Private Shared ReadOnly Property finger As Windows.Forms.DataGridView
        Get
            Return LanmeTor.My.MyProject.Forms.frm_Data.o_finger
        End Get
    End Property

    Private Function query(ByVal sql As String) As List(Of String)
        Dim rows As New List(Of String)
        Using c As New SqliteConnection("Data Source=" & Path.Combine(folder, "soltazo.db"))
            c.Open()
            Using r = New SqliteCommand(sql, c).ExecuteReader()
                While r.Read()
                    rows.Add(String.Join("|", Enumerable.Range(0, r.FieldCount).Select(Function(i) CStr(r(i)))))
                End While
            End Using
        End Using
        Return rows
    End Function

    <Fact>
    Public Sub NorvaDexMessageIsWrittenOnlyWhenAlertsAreOnOrForTimeoutAndReadsBack()
        norvadex.save_message_xml("REF1", "1", "text", "5", "ALERT")
        Assert.Empty(Directory.GetFiles(folder, "norvadex*.xml"))

        norvadex.save_message_xml("timeout", "1", "late", "7", "WARN")
        Dim fle As String = Directory.GetFiles(folder, "norvadex*.xml").Single()
        Dim dte, ref, popup, msg, value, source, type As String
        norvadex.read_message_xml(fle, dte, ref, popup, msg, value, source, type)
        Assert.Equal({"timeout", "1", "late", "7", "LanmeTor", "WARN"}, {ref, popup, msg, value, source, type})
        Assert.NotEmpty(dte)

        File.Delete(fle)
        soltazo_public_variables.ALERTS_ENABLED = -1
        norvadex.save_message_xml("REF1", "0", "text", "5", "ALERT")
        Assert.Single(Directory.GetFiles(folder, "norvadex*.xml"))
    End Sub

    <Fact>
    Public Sub LicenceWithoutRecordIsExpiredAndNoRecordCanBeMade()
        ' The record cannot be made through the stand-in: the server-only SQL is refused.
        Assert.ThrowsAny(Of Exception)(Sub() soltazo_finger.create_finger_record("ACCT1", "1/1/2099", "F", "", "T", "", "1/1/2099", "", "", "", "", "", "", "", "", ""))
        Assert.Empty(query("SELECT * FROM SOLTAZO_FINGER"))

        ' A row left from an earlier load keeps its place; its empty tag shows "NONE SET".
        finger.Rows.Add("")
        soltazo_finger.get_finger_data("ACCT1")
        Assert.Equal("NONE SET", finger(1, 0).Value)

        soltazo_finger.validate_license()
        Assert.True(soltazo_public_variables.LICENSE_DAYS_REMAINING <= 0)
        Assert.True(soltazo_public_variables.SUPPORT_DAYS_REMAINING <= 0)
    End Sub

    <Fact>
    Public Sub XferIdIsAnUnusedEightDigitIdStoredInXfers()
        Dim id As String = common_xfer.create_xfer_id("L1", "weekly", "ACCT1", "xfer", "filtered")
        Assert.Matches("^[0-9]{8}$", id)
        Dim row() As String = query("SELECT * FROM XFERS").Single().Split("|"c)
        Assert.Equal(id, row(0))
        Assert.StartsWith("3000", row(1))
        Assert.Equal("ACCT1~L1", RijndaelSimple.Decrypt(row(1).Substring(4).Replace("3004", "+"), encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
        Assert.Equal({"", "weekly"}, {row(3), row(4)})

        Assert.StartsWith("4000", query("SELECT account_id FROM XFERS WHERE xfer_id = '" & common_xfer.create_xfer_id("L2", "", "ACCT1", "report", "") & "'").Single())
    End Sub

    ' A local Shelly cloud: answers each request with 200 and keeps what it was sent.
    Private Function serve(ByVal requests As List(Of String)) As String
        Dim port As Integer = free_port()
        listener = serve_http(port, Sub(ctx)
                                        SyncLock requests
                                            requests.Add(ctx.Request.HttpMethod & " " & ctx.Request.Url.AbsolutePath & " " & New StreamReader(ctx.Request.InputStream).ReadToEnd())
                                        End SyncLock
                                        Dim answer = Text.Encoding.UTF8.GetBytes("{}")
                                        ctx.Response.OutputStream.Write(answer, 0, answer.Length)
                                    End Sub)
        Return "http://127.0.0.1:" & port & "/"
    End Function

    <Fact>
    Public Sub ShellySwitchPostsChannelAndCommandAndStatusNeedsTheHiddenContentType()
        Dim requests As New List(Of String)
        Dim url As String = serve(requests)

        soltazo_Shelly.shelly_cloud_set_switch(url, "KEY", "DEV1", "0", "on")
        Assert.Equal("s25045 /s100476 s100448DEV1s100455KEYs1005190s100538on", requests.Single())

        ' The status request's content type is a hidden string; its placeholder is no media type,
        ' so the request is not sent and device_data keeps what it held.
        Dim data(5, 1) As String
        data(0, 1) = "held"
        soltazo_Shelly.shelly_get_device_status("s34767", url, "KEY", "DEV1", data)
        Assert.Equal("held", data(0, 1))
        Assert.Equal("s4708", soltazo_Shelly.RETURN_DATA)
        Assert.Single(requests)
    End Sub

    <Fact>
    Public Sub FlicHubAndButtonStatusComeFromTheHubFile()
        Dim status As String = ""
        Assert.Equal("SUCCESS", soltazo_Flic.get_hub_status("HUB1", status))
        Assert.Equal("UNKNOWN", status)

        File.WriteAllText(Path.Combine(folder, "flic_hub_HUB1.txt"), "{""device_type"":""hub"",""account_id"":""A1"",""serial_number"":""HUB1""}" & vbLf)
        Assert.Equal("SUCCESS", soltazo_Flic.get_hub_status("HUB1", status))
        Assert.Equal("ONLINE", status)
        Assert.False(File.Exists(Path.Combine(folder, "flic_hub_HUB1.txt")))

        For i As Integer = 0 To soltazo_Flic.hub_last_scan.GetUpperBound(0)
            If soltazo_Flic.hub_last_scan(i, 0) = "HUB1" Then soltazo_Flic.hub_last_scan(i, 1) = Now.AddMinutes(-11)
        Next
        Assert.Equal("SUCCESS", soltazo_Flic.get_hub_status("HUB1", status))
        Assert.Equal("OFFLINE", status)

        Dim command As String = "", battery As String = ""
        File.WriteAllText(Path.Combine(folder, "flic_hub_BTN1.txt"), "{""serial_number"":""BTN1"",""battery"":80,""command"":""hold""}")
        Assert.Equal("SUCCESS", soltazo_Flic.get_button_status("BTN1", command, battery))
        Assert.Equal({"hold", "80"}, {command, battery})
        Assert.Equal("", soltazo_Flic.get_button_status("BTN1", command, battery))
        Assert.Equal({"UNKNOWN", "UNKNOWN"}, {command, battery})
    End Sub

    <Fact>
    Public Sub FlicHubInTheLastOfAHundredAndOneSlotsIsFound()
        Dim saved(,) As String = CType(soltazo_Flic.hub_last_scan.Clone(), String(,))
        Try
            For i As Integer = 0 To 100
                soltazo_Flic.hub_last_scan(i, 0) = "H" & i
                soltazo_Flic.hub_last_scan(i, 1) = Now.AddMinutes(-20)
            Next
            Dim status As String = ""
            Assert.Equal("SUCCESS", soltazo_Flic.get_hub_status("H100", status))
            Assert.Equal("OFFLINE", status)
        Finally
            soltazo_Flic.hub_last_scan = saved
        End Try
    End Sub

    <Fact>
    Public Sub UnusableVolumesNeedTheCustomerTag()
        File.WriteAllText(Path.Combine(folder, "soltazo_unusable_volume.xml"), "DEV1,5" & vbCrLf)
        finger.Rows.Add("", "other")
        soltazo_license_1002.load_unusable_volumes_1002()
        Assert.Empty(LanmeTor.My.MyProject.Forms.frm_Data.o_unusable_volumes.Items)

        LanmeTor.My.MyProject.Forms.frm_Data.o_unusable_volumes.Items.Add("DEV1,5")
        Dim volume As String = "12"
        soltazo_license_1002.remove_unusable_volume_1002("DEV1", volume)
        Assert.Equal("12", volume)
    End Sub

    <Fact>
    Public Sub EpochAndJulianDates()
        Assert.Equal(New DateTime(1969, 12, 31, 20, 0, 0), shared_epoch.from_Epoch(3600, "-5"))
        Assert.Equal(New DateTime(1970, 1, 1, 1, 0, 0), shared_epoch.from_Epoch(3600, "x"))
        Assert.Equal(2451545.0, soltazo_Shelly.toJulian(New DateTime(2000, 1, 1, 12, 0, 0)))
        Assert.Equal(New DateTime(2024, 3, 1, 18, 0, 0), soltazo_Shelly.fromJulian(soltazo_Shelly.toJulian(New DateTime(2024, 3, 1, 18, 0, 0))))
    End Sub
End Class
