Imports System.IO
Imports NorvaDex

Public Class SoltazoLoggerTests
    <Fact>
    Public Sub LogAppendsTimeTypeMessageLine()
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
        Directory.CreateDirectory(Path.Combine(dir, "SOLTAZO"))
        soltazo_public_variables.LOG_FILE_PATH = dir
        soltazo_logger.log("INFO", "first")
        soltazo_logger.log("WARN", "second")
        soltazo_logger.log("ERROR", "third:${NL}detail")
        Dim lines As String() = File.ReadAllLines(Directory.GetFiles(Path.Combine(dir, "SOLTAZO"), "NorvaDex_*_log.log").Single())
        Assert.Equal(3, lines.Length)
        Assert.EndsWith("  INFO  first", lines(0))
        Assert.EndsWith("  WARN  second", lines(1))
        Assert.EndsWith("  ERROR  third", lines(2))
    End Sub
End Class
