Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports FensaLin

' The program's start and its file watchers share Shared paths and frm_Data: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestFramework("TestSupport.XServerHold", "FensaLin.Tests")>

Public Class StartTests
    Implements IDisposable
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "fensalin_tests_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(folder, True)
        Catch ex As Exception
        End Try
    End Sub

    ' The program started as a user starts it passes the service, cloud and administrator
    ' gates, finds no licence record, stops its services and ends at the licence check.
    <Fact>
    Public Sub StartWithoutLicenceStopsTheServicesAndEnds()
        Dim services As String = Path.Combine(folder, "services")
        Directory.CreateDirectory(services)
        File.WriteAllText(Path.Combine(services, "SOLTAZOSERVICE.state"), "Stopped")
        File.WriteAllText(Path.Combine(services, "FENSALIN.state"), "Running")

        Dim port As Integer = free_port()
        Dim pings As Integer = 0
        Dim listener As HttpListener = serve_http(port, Sub(ctx)
                                                            If ctx.Request.Url.AbsolutePath = "/ping" Then Interlocked.Increment(pings)
                                                            Dim body = Text.Encoding.ASCII.GetBytes("IT WORKED")
                                                            ctx.Response.OutputStream.Write(body, 0, body.Length)
                                                        End Sub)

        Dim start As New ProcessStartInfo("mono", """" & GetType(frm_main).Assembly.Location & """")
        start.UseShellExecute = False
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        start.EnvironmentVariables("SERVICE_STATE_PATH") = services
        start.EnvironmentVariables("CLOUD_STATUS_HOST") = "127.0.0.1:" & port
        start.EnvironmentVariables("SQL_DATABASE_FILE") = Path.Combine(folder, "soltazo.db")
        Try
            Using p As Process = Process.Start(start)
                Dim ended As Boolean = p.WaitForExit(90000)
                If Not ended Then p.Kill()
                Assert.True(ended, "the program did not end at the licence check")
            End Using
        Finally
            listener.Close()
        End Try
        Assert.Equal(1, pings)
        Assert.Equal("Stopped", File.ReadAllText(Path.Combine(services, "FENSALIN.state")).Trim())
    End Sub

    Private Shared Sub pump_until(ByVal done As Func(Of Boolean))
        Dim limit As DateTime = Now.AddSeconds(20)
        While Not done() AndAlso Now < limit
            Application.DoEvents()
            Thread.Sleep(50)
        End While
    End Sub

    ' With the watchers started, a file created in UPDATE_PATH runs the update-file pass
    ' on the form's thread, and a newer *_new.xml in the FensaLin.xml folder is copied over its
    ' target.
    <Fact>
    Public Sub WatchersRunTheUpdatePassAndCopyNewerPartnerXml()
        Dim update_path As String = Path.Combine(folder, "bin") & Path.DirectorySeparatorChar
        Dim xml_path As String = Path.Combine(folder, "app") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(update_path)
        Directory.CreateDirectory(Path.Combine(xml_path, "FensaLin.xml"))
        soltazo_public_variables.UPDATE_PATH = update_path
        soltazo_public_variables.APPLICATION_XML_FILE_PATH = xml_path
        soltazo_public_variables.LOG_LEVEL = ""
        soltazo_public_variables.LOG_FILE_PATH = folder

        Dim nodes As DataGridView = FensaLin.My.MyProject.Forms.frm_Data.o_node_list
        nodes.Rows.Clear()
        Dim row As Integer = nodes.Rows.Add()
        nodes(0, row).Value = "Garage door"
        nodes(23, row).Value = "Garage"

        Dim form As frm_main = FensaLin.My.MyProject.Forms.frm_main
        Dim handle As IntPtr = form.Handle
        form.o_first_scan.Checked = False
        form.start_file_watchers()

        Dim update_file As String = update_path & "UPDATE_FILE_CATEGORY_1.txt"
        File.WriteAllText(update_file, "Garage~ALARM_ACTIVE")
        pump_until(Function() "" & nodes(50, row).Value <> "")
        Assert.Equal(frm_main.ARMED_STATUS_ALARMED, nodes(50, row).Value)
        Assert.False(File.Exists(update_file))

        Dim target As String = Path.Combine(xml_path, "FensaLin.xml", "admin_config.xml")
        File.WriteAllText(target, "<old/>")
        File.SetLastWriteTime(target, Now.AddHours(-1))
        File.WriteAllText(Path.Combine(xml_path, "FensaLin.xml", "admin_config_new.xml"), "<new/>")
        pump_until(Function() File.ReadAllText(target) = "<new/>")
        Assert.Equal("<new/>", File.ReadAllText(target))
    End Sub
End Class
