Imports System.IO
Imports SOLTAZO_Service

Public Class SharedLoggerTests
    <Fact>
    Public Sub LogFallsBackToSoltazoLogPathAndAppends()
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
        shared_public_variables.LOG_FILE_PATH = Nothing
        soltazo_public_variables.LOG_FILE_PATH = dir
        shared_logger.log("INFO", "first")
        shared_logger.log("WARN", "second")
        shared_logger.log("ERROR", "third. InnerException: detail")
        Assert.Equal(dir, shared_public_variables.LOG_FILE_PATH)
        Dim lines As String() = File.ReadAllLines(Directory.GetFiles(dir, "*.soltazo.log").Single())
        Assert.Equal(3, lines.Length)
        Assert.EndsWith(" | INFO | first", lines(0))
        Assert.EndsWith(" | WARN | second", lines(1))
        Assert.EndsWith(" | ERROR | third", lines(2))
    End Sub

    <Fact>
    Public Sub ExactLogAppendsToTheGivenFile()
        Dim file_name As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".log")
        shared_logger.exact_log("INFO", "first", file_name)
        shared_logger.exact_log("ERROR", "second", file_name)
        Dim lines As String() = File.ReadAllLines(file_name)
        Assert.Equal(2, lines.Length)
        Assert.EndsWith(" | INFO | first", lines(0))
        Assert.EndsWith(" | ERROR | second", lines(1))
    End Sub
End Class
