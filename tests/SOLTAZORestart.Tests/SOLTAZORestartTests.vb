Imports System.IO
Imports SOLTAZO_Restart

Public Class SOLTAZORestartTests
    <Fact>
    Public Sub LogAppendsTimeTypeMessageLine()
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
        soltazo_public_variables.LOG_FILE_PATH = dir & Path.DirectorySeparatorChar
        soltazo_logger.log("INFO", "first")
        soltazo_logger.log("WARN", "second")
        ' The path parts and separator are hidden resources: their placeholders are their names.
        Dim lines As String() = File.ReadAllLines(Directory.GetFiles(dir, "string45*string46").Single())
        Assert.Equal(2, lines.Length)
        Assert.EndsWith("string47INFOstring47first", lines(0))
        Assert.EndsWith("string47WARNstring47second", lines(1))
    End Sub

    <Fact>
    Public Sub EncryptDecryptRoundTripAndBadCipher()
        Dim cipher As String = RijndaelSimple.Encrypt("c:\data\debug_console.xml", "pass phrase", "salt value", "SHA1", 5, "0123456789abcdef", 256)
        Assert.NotEqual("c:\data\debug_console.xml", cipher)
        Assert.Equal("c:\data\debug_console.xml", RijndaelSimple.Decrypt(cipher, "pass phrase", "salt value", "SHA1", 5, "0123456789abcdef", 256))
        Assert.Null(RijndaelSimple.Decrypt("not a cipher", "pass phrase", "salt value", "SHA1", 5, "0123456789abcdef", 256))
    End Sub

    <Fact>
    Public Sub WindowsServiceStartStopAndStatus()
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
        Environment.SetEnvironmentVariable("SERVICE_STATE_PATH", dir)
        File.WriteAllText(Path.Combine(dir, "SOLTAZOSERVICE.state"), "Stopped")
        soltazo_windows_service.start_service("SOLTAZOService")
        Assert.Equal("RUNNING", soltazo_windows_service.get_service_status("SOLTAZOService"))
        soltazo_windows_service.stop_service("SOLTAZOService")
        Assert.Equal("STOPPED", soltazo_windows_service.get_service_status("SOLTAZOService"))
        ' Hidden resource string17 (the Catch's value) has its name as placeholder.
        Assert.Equal("string17", soltazo_windows_service.get_service_status("NoSuchService"))
    End Sub
End Class
