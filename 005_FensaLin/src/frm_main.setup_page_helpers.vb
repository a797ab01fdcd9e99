' Helpers on the main form clean up text, drive a web page, fill a setup menu and pause without
' freezing the window. ScanPageElements reads the reference ID and setpoint from two text boxes.
' It then searches the page in WebBrowser1 for the matching checkbox group, writes the setpoint
' into its hidden input and clicks checked children. populate_other_setup_options builds the
' o_setup_other list from the support-expiration text and the rows of NodeGrid.o_node_list. wait
' and set_case call Application.DoEvents while they loop, so the form keeps handling messages
' during long work.
Imports System.IO
Imports System.Threading
Imports System.Data.OleDb
Imports System.Web

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    ''' <summary>
    ''' ScanPageElements reads the reference ID from o_selected_reference_id and the setpoint from
    ''' o_selected_setpoint.
    ''' </summary>
    Friend WithEvents o_selected_setpoint As System.Windows.Forms.TextBox
    Friend WithEvents o_selected_reference_id As System.Windows.Forms.TextBox
    Friend WithEvents o_setup_support_expiration As System.Windows.Forms.TextBox
    Friend WithEvents o_timer_scanner As System.Windows.Forms.CheckBox
    Friend WithEvents o_setup_other As System.Windows.Forms.ComboBox

    ''' <summary>
    ''' Title-cases each space-separated word and joins the words with single spaces, so "  jOHN
    ''' smith" becomes "John Smith". nme is late-bound, and if Split fails the outer Catch returns
    ''' the value unchanged.
    ''' </summary>
    Public Shared Function set_case(ByVal nme)
        Dim first As String
        Dim rest As String
        Dim arrString(99) As String
        Try
            arrString = nme.Split(" ")
            nme = ""
            ' Indexing past the end of the split array throws, and the Catch exits the loop, which
            ' is how the loop stops at the last word. Only the first 99 words are kept.
            For i As Integer = 0 To 98
                Application.DoEvents()
                Try
                    Dim word As String = arrString(i)
                    ' Runs of spaces produce empty words, which are skipped so they add no extra
                    ' spaces.
                    If word.Trim = "" Then
                        'do nothing
                    Else
                        'do code
                        Try
                            word = word.ToString.ToLower
                            first = word.ToString.Substring(0, 1).ToUpper
                            ' A one-letter word gives an empty rest here, so "a" becomes "A".
                            rest = word.ToString.Substring(1)
                            nme = nme & first & rest & " "
                        Catch : End Try
                    End If
                    'exit for loop
                Catch ex As Exception
                    Exit For
                End Try
            Next
            nme = nme.Trim
        Catch ex As Exception
        End Try
        Return nme
    End Function
    ''' <summary>
    ''' Stops scanning after the first appcheckbox span whose last input value equals the selected
    ''' reference ID.
    ''' </summary>
    Private Sub ScanPageElements()
        Dim arrItemDetails(3) As String
        Dim strID As String
        Dim strTempId As String
        Dim strSelectedReferenceID As String
        Dim strSelectedSetpoint As String
        Dim htmlElements As HtmlElementCollection
        Dim htmlElement As HtmlElement

        'select the element with the reference id 
        Try
            strSelectedReferenceID = o_selected_reference_id.Text
            strSelectedSetpoint = o_selected_setpoint.Text
            htmlElements = WebBrowser1.Document.GetElementsByTagName("span")
            For Each htmlElement In htmlElements
                Application.DoEvents()
                strID = htmlElement.GetAttribute("id").ToString
                If strID.ToLower.IndexOf("appcheckbox") > -1 Then
                    'do code
                    strTempId = ""
                    ' The span is fetched again by its id so that its Children can be walked.
                    htmlElement = WebBrowser1.Document.GetElementById(strID)
                    For Each subElement As Object In htmlElement.Children
                        Application.DoEvents()
                        Dim tagName As String = subElement.GetAttribute("tagName").ToString
                        Dim attribute As String = subElement.GetAttribute("id").ToString
                        Dim attribute2 As String = subElement.GetAttribute("value").ToString
                        If tagName = "input" Then
                            ' strTempId always holds the value of the most recent input child, so
                            ' the checks below only apply once an input carrying the reference ID
                            ' has been reached.
                            strTempId = attribute2
                        End If
                        If strTempId = strSelectedReferenceID Then
                            'do code
                            If tagName.ToLower = "input" AndAlso subElement.GetAttribute("type").ToString.ToLower = "hidden" AndAlso attribute2 = strTempId Then
                                subElement.SetAttribute("value", strSelectedSetpoint)
                            End If
                            ' Any child of the matched group whose markup contains "checked" is
                            ' clicked.
                            If subElement.OuterHtml.Contains("checked") Then
                                subElement.InvokeMember("Click")
                            End If
                        End If
                    Next
                    If strTempId = strSelectedReferenceID Then
                        'exit for loop because I have found my id and the element has been clicked
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
            ' Failures are passed to try_catch_error along with the account, admin email, cloud
            ' status and error counters.
            Call try_catch_error(ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, CRITICAL_ERROR_COUNT, ERROR_COUNT, ERROR_TIME, "", Err.Number, Err.Description, "click_appropriate_setpoint_element", ex.ToString)
        End Try
    End Sub
    Private Sub OnDocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs)
        Dim html As String
        Try
            html = WebBrowser1.DocumentText
        Catch ex As Exception
            Call try_catch_error(ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, CRITICAL_ERROR_COUNT, ERROR_COUNT, ERROR_TIME, "", Err.Number, Err.Description, "WebBrowser1_DocumentCompleted", ex.ToString)
        End Try
    End Sub
    Public Sub populate_other_setup_options()
        Dim intNodeNumber As Integer
        Dim ledger_exists As Boolean

        ' A blank entry is always added first.
        o_setup_other.Items.Clear()
        intNodeNumber = o_setup_other.Items.Add("")

        ' The comparison ignores case, so "modify" or "Critical" also add the four Modify entries.
        If o_setup_support_expiration.Text.ToUpper = "CRITICAL" Or o_setup_support_expiration.Text.ToUpper = "MODIFY" Or o_setup_support_expiration.Text.ToUpper = "INCLUDE" Then
            intNodeNumber = o_setup_other.Items.Add("Modify Activity Type IDs")
            intNodeNumber = o_setup_other.Items.Add("Modify ToDo Type IDs")
            intNodeNumber = o_setup_other.Items.Add("Modify Setpoint IDs")
            intNodeNumber = o_setup_other.Items.Add("Modify Reference IDs")
        End If

        intNodeNumber = o_setup_other.Items.Add("Setup Chronicle Bulk Posts")
        intNodeNumber = o_setup_other.Items.Add("Setup Fishstocking Bulk Posts")
        intNodeNumber = o_setup_other.Items.Add("Setup Watercontrol Bulk Posts")
        intNodeNumber = o_setup_other.Items.Add("Setup Precipitation Bulk Posts")
        intNodeNumber = o_setup_other.Items.Add("Setup Water Quality Bulk Posts")
        intNodeNumber = o_setup_other.Items.Add("Setup Stream Flow Bulk Posts")

        ' "Pull Ledger IDs" is added at most once, and only if at least one row has
        ' "modify_device" in column 27 and "WEATHER STATION" or "RAIN GAUGE" in column 13.
        For i As Integer = 0 To NodeGrid.o_node_list.Rows.Count - 1
            Application.DoEvents()
            If NodeGrid.o_node_list.Item(27, i).Value = "modify_device" Then
                'modify device
                Select Case NodeGrid.o_node_list.Item(13, i).Value
                    Case "WEATHER STATION"
                        ledger_exists = True
                    Case "RAIN GAUGE"
                        ledger_exists = True
                End Select
            End If
        Next
        If ledger_exists = True Then
            intNodeNumber = o_setup_other.Items.Add("Pull Ledger IDs")
        End If
    End Sub
    Public Sub wait(ByVal seconds)
        Try
            ' Each second is 10 passes of four 25 ms sleeps, which makes 1000 ms of sleep with
            ' message pumping between slices. A value of 0 or less returns at once, and a value
            ' that cannot be counted is swallowed by the Catch.
            For i As Object = 1 To seconds
                Application.DoEvents()
                For ii As Integer = 1 To 10
                    Thread.Sleep(25)
                    Application.DoEvents()
                    Thread.Sleep(25)
                    Application.DoEvents()
                    Thread.Sleep(25)
                    Application.DoEvents()
                    Thread.Sleep(25)
                    Application.DoEvents()
                Next
            Next
        Catch ex As Exception
        End Try
    End Sub
    Public Sub display_message_box(ByVal msg, ByVal btn, ByVal title)
        ' The scanner is switched off while the modal box is open. Its earlier state is
        ' restored afterwards.
        Dim scannerWasChecked As Boolean = o_timer_scanner.Checked
        o_timer_scanner.Checked = False
        MsgBox(msg, btn, title)
        o_timer_scanner.Checked = scannerWasChecked
    End Sub
End Class
