Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports FensaLin
Imports Mono.Data.Sqlite

' SubmitXfer and XferSender, error reports, the e-mail queue, the event rules and
' create_xfer_id. Mail goes to a small SMTP listener on 127.0.0.1; the MSGW account check is hidden
' SQL, so SubmitXfer is refused on the SQL Server stand-in.
Public Class MessagingTests
    Implements IDisposable
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "fensalin_i10_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
    Private ReadOnly sink As New SmtpSink

    ' A tiny SMTP server: HELO/EHLO, MAIL, RCPT, DATA, QUIT; keeps the text of each DATA.
    Private Class SmtpSink
        Implements IDisposable
        Private ReadOnly listener As New TcpListener(IPAddress.Loopback, 0)
        Public ReadOnly Messages As New List(Of String)
        Public ReadOnly Port As Integer

        Public Sub New()
            listener.Start()
            Port = CType(listener.LocalEndpoint, IPEndPoint).Port
            listener.BeginAcceptTcpClient(AddressOf Serve, Nothing)
        End Sub

        ' Answers one client at a time in accept callbacks: no thread stays blocked once Stop is called.
        Private Sub Serve(ByVal accepted As IAsyncResult)
            Try
                Using client As TcpClient = listener.EndAcceptTcpClient(accepted)
                    Dim r As New StreamReader(client.GetStream())
                    Dim w As New StreamWriter(client.GetStream())
                    w.AutoFlush = True
                    w.Write("220 localhost" & vbCrLf)
                    Dim line As String = r.ReadLine()
                    While line IsNot Nothing AndAlso Not line.ToUpper.StartsWith("QUIT")
                        If line.ToUpper.StartsWith("DATA") Then
                            w.Write("354 go on" & vbCrLf)
                            Dim data As New Text.StringBuilder
                            line = r.ReadLine()
                            While line IsNot Nothing AndAlso line <> "."
                                data.AppendLine(line)
                                line = r.ReadLine()
                            End While
                            SyncLock Messages
                                Messages.Add(data.ToString())
                            End SyncLock
                        End If
                        w.Write("250 ok" & vbCrLf)
                        line = r.ReadLine()
                    End While
                    w.Write("221 bye" & vbCrLf)
                End Using
                listener.BeginAcceptTcpClient(AddressOf Serve, Nothing)
            Catch ex As Exception
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            listener.Stop()
        End Sub
    End Class

    Public Sub New()
        Directory.CreateDirectory(folder & "SOLTAZO")
        Environment.SetEnvironmentVariable("SMTP_SERVER", "127.0.0.1:" & sink.Port)
        soltazo_public_variables.APPLICATION_XML_FILE_PATH = folder
        soltazo_public_variables.UPDATE_PATH = folder
        soltazo_public_variables.LOG_FILE_PATH = folder
        soltazo_public_variables.LOG_LEVEL = ""
        soltazo_public_variables.ALERTS_ENABLED = True
        soltazo_public_variables.ADMIN_EMAIL_ADDRESS = "" ' a settings test may leave one that is no address
        soltazo_public_variables.MSGWHEEL_ACCOUNT_ID = "1001"
        soltazo_public_variables.MSGWHEEL_USERID = "user"
        soltazo_public_variables.MSGWHEEL_PASSWORD = "pwd"
        common_database.MSGW_CONNECTIONSTRING = "Data Source=" & folder & "msgw.db"
        common_database.XFER_CONNECTIONSTRING = "Data Source=" & folder & "xfer.db"
        clear_grids()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        clear_grids()
        sink.Dispose()
        Environment.SetEnvironmentVariable("SMTP_SERVER", Nothing)
        Try
            Directory.Delete(folder, True)
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Sub clear_grids()
        FensaLin.My.MyProject.Forms.frm_Data.o_event_list.Rows.Clear()
        FensaLin.My.MyProject.Forms.frm_Data.o_node_list.Rows.Clear()
        FensaLin.My.MyProject.Forms.frm_Data.o_email_list.Rows.Clear()
    End Sub

    Private Function log_text() As String
        Dim text As String = ""
        For Each f As String In Directory.GetFiles(folder, "*.log", SearchOption.AllDirectories)
            text &= File.ReadAllText(f)
        Next
        Return text
    End Function

    Private Shared Function count(ByVal text As String, ByVal part As String) As Integer
        Return (text.Length - text.Replace(part, "").Length) \ part.Length
    End Function

    ' Adds a grid row with every cell "" and the given cells set.
    Private Shared Function add_row(ByVal grid As DataGridView, ByVal ParamArray cells() As Object) As Integer
        Dim r As Integer = grid.Rows.Add()
        For c As Integer = 0 To grid.Columns.Count - 1
            grid(c, r).Value = ""
        Next
        For i As Integer = 0 To cells.Length - 1 Step 2
            grid(CInt(cells(i)), r).Value = cells(i + 1)
        Next
        Return r
    End Function

    ' The account check cannot pass, so SubmitXfer sends nothing and returns not-sent;
    ' XferSender.Send, called as SubmitXfer calls it, delivers subject, body and two attachments.
    <Fact>
    Public Sub SubmitXferIsRefusedAndXferSenderDeliversTheMail()
        File.WriteAllText(folder & "a.txt", "first attachment")
        File.WriteAllText(folder & "b.txt", "second attachment")
        Dim payload As String = folder & "a.txt|" & folder & "b.txt|"
        Dim result As Integer = 99
        Messaging.XferQueue.SubmitXfer("1001", "user", "pwd", "admin@example.com", "the body", "the subject", payload, result)
        Assert.Equal(0, result)
        Assert.Empty(sink.Messages)
        Assert.Contains("s12829", log_text())

        Messaging.XferSender.Send("the subject", "the body", payload, "admin@example.com", "", result)
        Assert.Equal(-1, result)
        Dim mail As String = Assert.Single(sink.Messages)
        Assert.Contains("To: admin@example.com", mail)
        Assert.Contains("Subject: the subject", mail)
        Assert.Contains("the body", mail)
        Assert.Contains("filename=a.txt", mail)
        Assert.Contains(Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("first attachment")), mail)
        Assert.Contains("filename=b.txt", mail)
        Assert.Contains(Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("second attachment")), mail)
    End Sub

    ' Five errors inside 60 s, each in a pass after which the monitor loop resets the
    ' critical count, give three error reports and then the limit notice once; each goes to
    ' SubmitXfer (refused here). The errors past the limit are logged, encrypted. Once the window
    ' is over a report goes out again; without the reset, none.
    <Fact>
    Public Sub TryCatchErrorReportsAtMostThreeInSixtySeconds()
        File.WriteAllText(folder & "app.xml", "<app/>")
        Dim critical As Integer = 0, errors As Integer = 0, error_time As Date
        For i As Integer = 1 To 5
            soltazo_trycatch.try_catch_error("1001", "reply@example.com", True, critical, errors, error_time, "custom", 5, "desc", "src", "err" & i)
            critical = 0
        Next
        Dim text As String = log_text()
        Assert.Equal(3 * 3, count(text, "try_catch_error: sending as"))
        Assert.Equal(1 * 3, count(text, "error limit reached"))
        Assert.Equal(4, count(text, "s12829"))
        Assert.Equal(4, errors)
        For i As Integer = 4 To 5
            Assert.Contains("try_catch_error: " & RijndaelSimple.Encrypt("err" & i, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize), text)
        Next

        error_time = Now.AddSeconds(-61)
        soltazo_trycatch.try_catch_error("1001", "reply@example.com", True, critical, errors, error_time, "custom", 5, "desc", "src", "err")
        Assert.Equal(0, errors)
        Assert.Equal(4 * 3, count(log_text(), "try_catch_error: sending as"))
        soltazo_trycatch.try_catch_error("1001", "reply@example.com", True, critical, errors, error_time, "custom", 5, "desc", "src", "err")
        Assert.Equal(4 * 3, count(log_text(), "try_catch_error: sending as"))
        Assert.Empty(sink.Messages)
    End Sub

    ' The e-mail timer runs ProcessEmailAlertRows; with the support field unset it sends
    ' nothing and keeps the due row as it was.
    <Fact>
    Public Sub EmailQueueIsKeptWhileSupportIsUnset()
        soltazo_public_variables.LOG_LEVEL = "FULL"
        Dim mails As DataGridView = FensaLin.My.MyProject.Forms.frm_Data.o_email_list
        Dim due As Date = Now.AddMinutes(-5)
        Dim row As Integer = add_row(mails, 0, Messaging.StringTable.GetString(92198), 1, "cam~front", 6, "admin@example.com", 7, due)
        Dim rows As Integer = mails.Rows.Count
        Dim form As frm_main = FensaLin.My.MyProject.Forms.frm_main
        Assert.Equal("", form.o_setup_support_expiration.Text)
        form.start_tmr_soltazo_email()
        form.tmr_soltazo_email.Interval = 50
        Dim limit As Date = Now.AddSeconds(20)
        While count(log_text(), "s97290") < 2 AndAlso Now < limit
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        form.tmr_soltazo_email.Enabled = False
        Assert.True(count(log_text(), "s97290") >= 2, "the e-mail timer did not run ProcessEmailAlertRows")
        Assert.Equal(rows, mails.Rows.Count)
        Assert.Equal(due, mails(7, row).Value)
        Assert.Empty(sink.Messages)
    End Sub

    ' Update_alerts runs ProcessScheduledEvents on the events as action.xml loads them: an
    ' event row, then its action rows with the same type (column 2) and the node (column 16). A
    ' PROCESS_EVENT inside its time window (columns 5 and 6) stops its IDLE node and marks its
    ' status (column 10) STOPPED, keeping its schedule type (column 7); outside it a STOPPED node
    ' goes back to IDLE; the reset loops read PROCESS_EVENT rows only, so a PROCESS_COMMAND event
    ' changes no node. The hour and clock-time schedules of events E4 and E5 are read too; all of
    ' it holds under a day-first culture on any day of the month.
    <Theory>
    <InlineData("")>
    <InlineData("en-GB")>
    Public Sub UpdateAlertsSetsStoppedAndIdleByWindow(ByVal culture As String)
        Dim events As DataGridView = FensaLin.My.MyProject.Forms.frm_Data.o_event_list
        Dim nodes As DataGridView = FensaLin.My.MyProject.Forms.frm_Data.o_node_list
        Dim h As Integer = Now.Hour
        Dim inside_start As String = h & ":00", inside_end As String = ((h + 1) Mod 24) & ":00"
        Dim outside_start As String = ((h + 1) Mod 24) & ":00", outside_end As String = ((h + 2) Mod 24) & ":00"
        Dim n1 As Integer = add_row(nodes, 0, "node 1", 1, "x", 4, "N1", 30, "IDLE")
        Dim n2 As Integer = add_row(nodes, 0, "node 2", 1, "x", 4, "N2", 30, "STOPPED")
        Dim n3 As Integer = add_row(nodes, 0, "node 3", 1, "x", 4, "N3", 30, "IDLE")
        Dim n4 As Integer = add_row(nodes, 0, "node 4", 1, "x", 4, "N4", 30, "IDLE")
        Dim n5 As Integer = add_row(nodes, 0, "node 5", 1, "x", 4, "N5", 30, "IDLE")
        For Each e As String() In {New String() {"E1", "PROCESS_EVENT", inside_start, inside_end, "N1"}, New String() {"E2", "PROCESS_EVENT", outside_start, outside_end, "N2"}, New String() {"E3", "PROCESS_COMMAND", inside_start, inside_end, "N3"},
                                   New String() {"E4", "PROCESS_EVENT", inside_start, inside_end, "N4"}, New String() {"E5", "PROCESS_EVENT", inside_start, inside_end, "N5"}}
            add_row(events, 0, e(0), 2, e(1), 5, e(2), 6, e(3))
            add_row(events, 0, e(0), 2, e(1), 16, e(4))
        Next
        events(7, 0).Value = "NONE"
        For Each r As Integer In {6, 8}
            events(7, r).Value = If(r = 6, "HOUR", "WEEKLY")
            events(8, r).Value = If(r = 6, "15", "9:30 PM")
            events(9, r).Value = "SU,MO,TU,WE,TH,FR,SA"
        Next
        File.WriteAllText(folder & "action.xml", "<c13a46ac1d2b8c5/>")
        soltazo_action.save_action_xml()
        soltazo_action.read_action_xml()

        Dim saved As Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
        If culture <> "" Then Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(culture)
        Try
            FensaLin.My.MyProject.Forms.frm_main.update_alerts()
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try

        Assert.Equal("STOPPED", nodes(30, n1).Value)
        Assert.Equal("NONE", events(7, 0).Value)
        Assert.Equal("STOPPED", events(10, 0).Value)
        Assert.Equal("IDLE", nodes(30, n2).Value)
        Assert.Equal("STOPPED", nodes(38, n2).Value)
        Assert.Equal("IDLE", nodes(30, n3).Value)
        Assert.Equal("STOPPED", nodes(30, n4).Value)
        Assert.Equal("STOPPED", nodes(30, n5).Value)
    End Sub

    ' Create_xfer_id as SendXfer calls it keeps a new 8-digit id in XFERS with the
    ' encrypted account~list and the description.
    <Fact>
    Public Sub CreateXferIdKeepsNewIdsInXfers()
        Dim working As Integer = 101
        Dim master As String = common_xfer.create_xfer_id(working, Messaging.StringTable.Lookup(6954), "1001", Messaging.StringTable.Lookup(6983), Messaging.StringTable.Lookup(6990))
        Dim workstation As String = common_xfer.create_xfer_id(working, Messaging.StringTable.Lookup(6999), "1001", Messaging.StringTable.Lookup(7032), Messaging.StringTable.Lookup(6990))
        Assert.Matches("^[0-9]{8}$", master)
        Assert.NotEqual(master, workstation)
        Using c As New SqliteConnection("Data Source=" & folder & "xfer.db;Version=3")
            c.Open()
            Using cmd As New SqliteCommand("SELECT xfer_id, account_id, list_id, description FROM XFERS ORDER BY description", c)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    For Each expected As String() In {New String() {master, "s6954"}, New String() {workstation, "s6999"}}
                        Assert.True(r.Read())
                        Assert.Equal(expected(0), r.GetString(0))
                        Assert.Equal("1001~101", RijndaelSimple.Decrypt(r.GetString(1).Replace("3004", "+"), encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                        Assert.Equal("", r.GetString(2))
                        Assert.Equal(expected(1), r.GetString(3))
                    Next
                    Assert.False(r.Read())
                End Using
            End Using
        End Using
    End Sub
End Class
