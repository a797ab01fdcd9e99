Imports System.IO

Public Class CommonTests
    ' Connection strings, first line of a file, write/append, and the update path round trip.
    <Fact>
    Public Sub Database_file_and_path_helpers_work()
        common_database.get_connectionstrings()

        Dim folder As String = temp_folder()
        File.WriteAllText(Path.Combine(folder, "c.json"), "{""a"":" & vbTab & "1}" & vbNullChar & vbLf & "second")
        Assert.Equal("{""a"":1}", common_database.read_file_first_line(Path.Combine(folder, "c.json")))
        Assert.Null(common_database.read_file_first_line(Path.Combine(folder, "none.json")))

        common_file.save_generic_file("one", "g.txt", folder, "write")
        common_file.save_generic_file("two", "g.txt", folder, "append")
        Assert.Equal({"one", "two"}, File.ReadAllLines(Path.Combine(folder, "g.txt")))
        common_file.save_generic_file("three", "g.txt", folder)
        Assert.Equal({"three"}, File.ReadAllLines(Path.Combine(folder, "g.txt")))

        soltazo_public_variables.set_path("")
        Dim update_path As String = soltazo_public_variables.UPDATE_PATH
        Assert.EndsWith("bin\", update_path)
        soltazo_public_variables.UPDATE_PATH = ""
        soltazo_public_variables.set_path(soltazo_public_variables.ENCRYPTED_UPDATE_PATH)
        Assert.Equal(update_path, soltazo_public_variables.UPDATE_PATH)
    End Sub
End Class
