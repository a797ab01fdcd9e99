Imports System.IO
Imports System.Net

Public Class StartupTests
    Private Function run(ByVal folder As String, ByVal state_folder As String) As Process
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(folder, "TalriVo.exe") & """")
        info.UseShellExecute = False
        info.EnvironmentVariables("SERVICE_STATE_PATH") = state_folder
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(info)
    End Function

    ' The program runs only while the service runs.
    <Fact>
    Public Sub Program_starts_serves_and_ends_with_the_service()
        Dim folder As String = temp_folder()
        For Each f As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            If f.EndsWith(".dll") OrElse Path.GetFileName(f).StartsWith("TalriVo.exe") Then File.Copy(f, Path.Combine(folder, Path.GetFileName(f)))
        Next
        Dim port As Integer = free_port()
        File.WriteAllText(Path.Combine(folder, "application.xml"), "<application><system><root_folder>www</root_folder><ip_address>127.0.0.1</ip_address><port>" & port & "</port><log_level>DEBUG</log_level></system></application>")
        Directory.CreateDirectory(Path.Combine(folder, "www"))
        File.WriteAllText(Path.Combine(folder, "www", "index.html"), "<p>up</p>")
        Dim state_folder As String = Path.Combine(folder, "services")
        Directory.CreateDirectory(state_folder)
        Dim state_file As String = Path.Combine(state_folder, "SOLTAZOSERVICE.state")

        File.WriteAllText(state_file, "Stopped")
        Dim p As Process = run(folder, state_folder)
        Assert.True(p.WaitForExit(30000), "the program should end at once while the service is stopped")
        Assert.Equal(0, p.ExitCode)

        File.WriteAllText(state_file, "Running")
        p = run(folder, state_folder)
        Try
            Dim body As Object = Nothing
            For i As Integer = 1 To 60
                Try
                    body = New WebClient().DownloadString("http://127.0.0.1:" & port & "/")
                    Exit For
                Catch ex As WebException
                    Threading.Thread.Sleep(500)
                End Try
            Next
            Assert.Equal("<p>up</p>", body)
            Assert.False(p.HasExited)
            ' t_scanner checks the service once a minute.
            File.WriteAllText(state_file, "Stopped")
            Assert.True(p.WaitForExit(90000), "the program should end once the service stops")
            Assert.Contains("No longer running", File.ReadAllText(Path.Combine(folder, "logs", "TalriVo.log")))
        Finally
            If Not p.HasExited Then p.Kill()
        End Try
    End Sub
End Class
