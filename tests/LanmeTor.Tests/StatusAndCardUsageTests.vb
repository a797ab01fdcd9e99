Imports System.IO
Imports System.Net
Imports System.Reflection
Imports LanmeTor

' Scanner jobs: the corrected status record and the network-card usage.
Public Class StatusAndCardUsageTests
    Implements IDisposable
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "lanmetor_jobs_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly started As New List(Of Process)

    Public Sub New()
        Directory.CreateDirectory(folder)
        Environment.SetEnvironmentVariable("SQL_DATABASE_FILE", Path.Combine(folder, "soltazo.db"))
        soltazo_public_variables.UPDATE_PATH = folder & Path.DirectorySeparatorChar
        soltazo_public_variables.APPLICATION_XML_FILE_PATH = folder
        soltazo_public_variables.LOG_LEVEL = ""
        data.o_node_list.Rows.Clear()
        data.o_finger.Rows.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In started
            Try
                p.Kill()
            Catch ex As Exception
            End Try
        Next
        data.o_finger.Rows.Clear()
        Try
            Directory.Delete(folder, True)
        Catch ex As Exception
        End Try
    End Sub

    ' A placeholder process of the given name (a copy of sleep).
    Private Sub process_running(ByVal name As String)
        Dim exe As String = Path.Combine(folder, name)
        File.Copy("/bin/sleep", exe)
        started.Add(Process.Start(exe, "60"))
    End Sub

    ' The status is mapped and recorded; the ied_data history SQL sits behind the licence
    ' grid's field 1 (support expiration), which stays in force: with a date there no SQL runs.
    <Fact>
    Public Sub CorrectStatusIsMappedAndRecordedAndHistorySqlStaysBehindTheFingerField()
        process_running(soltazo_constants.c_ss6OVFZiILqRWRaotfPgkI) ' node status XML is written only while it runs
        soltazo_public_variables.ACCOUNT_ID = "3"
        soltazo_public_variables.ALERTS_ENABLED = True
        data.o_node_list.Rows.Add(node("N1", 1, "9", 2, "Hall", 4, "R1", 5, "5", 7, "0", 11, "7", 59, "CB.TXT", 60, "STATUS.TXT"))
        data.o_finger.Rows.Add()
        data.o_finger(1, 0).Value = "2027-01-01"
        Dim form As New frm_main()
        form.connMisc = Activator.CreateInstance(GetType(frm_main).GetField("connMisc").FieldType, "")
        form.connMisc.Open()

        run(form, "fun_correct_status", 0, "1", "", "", "On|1~Off|0", "1", "120", "5000", "7", "900")
        Assert.Equal({"1", "On", "1"}, {data.o_node_list(7, 0).Value, data.o_node_list(8, 0).Value, data.o_node_list(14, 0).Value})
        Assert.Single(Directory.GetFiles(folder, "norvadex*.xml"))
        Assert.StartsWith("R1~1~On~1~", File.ReadAllText(Path.Combine(folder, "cmd_R1.txt")))
        Assert.Single(Directory.GetFiles(folder, soltazo_constants.c_dqfzJHe7SGAzJEU1iHNP & "*"))
        Assert.Single(Directory.GetFiles(folder, "nva_*.xml"))
        Assert.Null(form.sql_timestamp(0, 4)) ' refused: no history read

        form.connMisc.Close()
    End Sub

    ' The network-card counters come through the WMI stand-in (from /proc/net/dev) into the
    ' rows whose column 4 names the card and the counter; the first scan sets the baseline, a later
    ' difference flags the row.
    <Fact>
    Public Sub CardUsageComesFromWmiAndChangesAreFlagged()
        Dim watched() As Object = {27, frm_main.STRING_TRUE, 51, frm_main.STRING_TRUE}
        data.o_node_list.Rows.Add(node("LO", watched.Concat({4, "a,b,lo," & frm_main.MSG_PACKETS_IN}).ToArray()))
        data.o_node_list.Rows.Add(node("IFB", watched.Concat({4, "a,b,ifb0," & frm_main.MSG_BYTES_IN}).ToArray()))
        data.o_node_list.Rows.Add(node("NONE", watched.Concat({4, "a,b,none," & frm_main.MSG_BYTES_IN}).ToArray()))
        data.o_node_list.Rows.Add(node("OUT", watched.Concat({4, "a,b,ifb0," & frm_main.MSG_PACKETS_OUT}).ToArray()))
        Dim form As New frm_main()
        form.o_first_scan.Checked = True
        run(form, "get_mac_usage_data")
        Assert.Equal({"0.00 GBP", "0.00 GBP", "0.00 GBP"}, {data.o_node_list(7, 0).Value, data.o_node_list(8, 0).Value, data.o_node_list(16, 0).Value}) ' loopback: packets received, in billions
        Assert.Equal({"0.00 GB", ""}, {data.o_node_list(7, 1).Value, data.o_node_list(36, 1).Value})
        Assert.IsType(Of Date)(data.o_node_list(15, 1).Value)
        Assert.Equal("", data.o_node_list(7, 2).Value)
        Assert.Equal({"0.00 GBP", "0.00 GBP"}, {data.o_node_list(7, 3).Value, data.o_node_list(8, 3).Value}) ' packets sent

        form.o_first_scan.Checked = False
        data.o_node_list(16, 1).Value = "9.99 GB"
        run(form, "get_mac_usage_data")
        Assert.Equal({frm_main.MSG_USAGE_DELTA, frm_main.STRING_TRUE}, {data.o_node_list(36, 1).Value, data.o_node_list(38, 1).Value})
        Assert.Equal("", data.o_node_list(36, 0).Value)
    End Sub

End Class
