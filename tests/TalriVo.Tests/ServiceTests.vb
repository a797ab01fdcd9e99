Imports System.IO

Public Class ServiceTests
    ' Job 5: both services install, start, stop and uninstall on the service manager.
    <Fact>
    Public Sub Services_install_and_uninstall()
        Dim state As String = temp_folder()
        Environment.SetEnvironmentVariable("SERVICE_STATE_PATH", state)
        Dim programs As String() = {"osmftpserver.exe", "MQTTNet.Server.exe"}
        Try
            For Each program As String In programs
                File.WriteAllText(Path.Combine(Application.StartupPath, program), "")
            Next
            For Each service As String In {"OSMFTPSERVER", "OSMMQTTSERVER"}
                Dim name As String = If(service = "OSMFTPSERVER", "osmftpserver", "MQTTNet.Server")
                soltazo_windows_service.install_service(service)
                Assert.Equal("STOPPED", soltazo_windows_service.get_service_status(name))
                Assert.True(File.Exists(ServiceController.StatePath(name)))
                soltazo_windows_service.start_service(name)
                Assert.Equal("RUNNING", soltazo_windows_service.get_service_status(name))
                soltazo_windows_service.stop_service(name)
                Assert.Equal("STOPPED", soltazo_windows_service.get_service_status(name))
                soltazo_windows_service.uninstall_service(service)
                Assert.False(File.Exists(ServiceController.StatePath(name)))
            Next
        Finally
            Environment.SetEnvironmentVariable("SERVICE_STATE_PATH", Nothing)
            For Each program As String In programs
                File.Delete(Path.Combine(Application.StartupPath, program))
            Next
        End Try
    End Sub
End Class
