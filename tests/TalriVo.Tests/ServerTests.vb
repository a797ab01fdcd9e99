Imports System.IO
Imports System.Net

Public Class ServerTests
    ' Files under the root folder with their content types, 404 for a missing file, and a
    ' busy port gives False.
    <Fact>
    Public Sub Server_serves_the_root_folder()
        Dim root As String = temp_folder()
        File.WriteAllText(Path.Combine(root, "a.html"), "<b>a</b>")
        Directory.CreateDirectory(Path.Combine(root, "img"))
        Dim png As Byte() = {137, 80, 78, 71, 0, 1, 2}
        File.WriteAllBytes(Path.Combine(root, "img", "b.png"), png)
        Dim port As Integer = free_port()

        Assert.True(New Server().start(IPAddress.Parse("127.0.0.1"), port, 100, root))
        Dim type As String = ""
        Assert.Equal(Text.Encoding.ASCII.GetBytes("<b>a</b>"), http_get("http://127.0.0.1:" & port & "/a.html", type))
        Assert.Equal("text/html", type)
        Assert.Equal(png, http_get("http://127.0.0.1:" & port & "/img/b.png", type))
        Assert.Equal("image/png", type)
        Assert.Equal(404, http_get("http://127.0.0.1:" & port & "/missing.txt", type))

        Assert.False(New Server().start(IPAddress.Parse("127.0.0.1"), port, 100, root))
    End Sub
End Class
