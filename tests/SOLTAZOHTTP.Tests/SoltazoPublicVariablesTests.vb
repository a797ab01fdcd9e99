Imports System.IO
Imports SOLTAZO_HTTP

Public Class SoltazoPublicVariablesTests
    <Fact>
    Public Sub SetPathFillsPathsAndCreatesFolders()
        soltazo_public_variables.set_path("")
        Assert.Equal(Application.StartupPath, soltazo_public_variables.APPLICATION_XML_FILE_PATH)
        Assert.EndsWith("debug_console.xml", soltazo_public_variables.UPDATE_PATH)
        Assert.True(Directory.Exists(soltazo_public_variables.MESSAGE_FILE_PATH))
        Assert.True(Directory.Exists(soltazo_public_variables.FTP_INBOUND_PATH))
        Assert.True(Directory.Exists(soltazo_public_variables.LOG_FILE_PATH))
    End Sub

    <Fact>
    Public Sub ReadFileContentsStopsAtFirstBlankLine()
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
        File.WriteAllText(Path.Combine(dir, "two.txt"), "a" & vbCrLf & "b" & vbCrLf & vbCrLf & "c" & vbCrLf)
        File.WriteAllText(Path.Combine(dir, "one.txt"), "x" & vbCrLf)
        Assert.Equal("a" & vbLf & "b" & vbLf, soltazo_public_variables.read_file_contents(Path.Combine(dir, "two.txt")))
        Assert.Equal("x", soltazo_public_variables.read_file_contents(Path.Combine(dir, "one.txt")))
        Assert.Null(soltazo_public_variables.read_file_contents(Path.Combine(dir, "missing.txt")))
    End Sub
End Class
