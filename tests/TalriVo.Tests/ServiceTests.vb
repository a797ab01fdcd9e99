Imports System.IO

Public Class ServiceTests
    ' A service installs, starts, stops and uninstalls on the service manager.
    <Fact>
    Public Sub Services_install_and_uninstall()
        Dim state As String = temp_folder()
        Environment.SetEnvironmentVariable("SERVICE_STATE_PATH", state)
        Dim program As String = Path.Combine(Application.StartupPath, "osmftpserver.exe")
        Try
            File.WriteAllText(program, "")
            soltazo_windows_service.install_service("OSMFTPSERVER")
            Assert.Equal("STOPPED", soltazo_windows_service.get_service_status("osmftpserver"))
            Assert.True(File.Exists(ServiceController.StatePath("osmftpserver")))
            soltazo_windows_service.start_service("osmftpserver")
            Assert.Equal("RUNNING", soltazo_windows_service.get_service_status("osmftpserver"))
            soltazo_windows_service.stop_service("osmftpserver")
            Assert.Equal("STOPPED", soltazo_windows_service.get_service_status("osmftpserver"))
            soltazo_windows_service.uninstall_service("OSMFTPSERVER")
            Assert.False(File.Exists(ServiceController.StatePath("osmftpserver")))
        Finally
            Environment.SetEnvironmentVariable("SERVICE_STATE_PATH", Nothing)
            File.Delete(program)
        End Try
    End Sub
End Class
