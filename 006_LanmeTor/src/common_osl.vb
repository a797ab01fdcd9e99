Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Shared helpers that 001, 005 and 006 call as common_osl: one random source, this machine's
''' address, the clean-up of text put into SQL, and a wait that keeps the form responsive.
''' </summary>
Public Class common_osl

    Public Shared RND As New Random()

    ''' <summary>
    ''' The first IPv4 address of this machine that is not the loopback one; the loopback address
    ''' when there is no other.
    ''' </summary>
    Public Shared Function get_my_ip_address() As String
        Try
            For Each address As IPAddress In Dns.GetHostAddresses(Dns.GetHostName())
                If address.AddressFamily = AddressFamily.InterNetwork AndAlso Not IPAddress.IsLoopback(address) Then
                    Return address.ToString()
                End If
            Next
        Catch ex As Exception
        End Try
        Return IPAddress.Loopback.ToString()
    End Function

    ''' <summary>
    ''' mode 1: removes the quotes, semicolons and comment dashes that would let text end a SQL
    ''' string and start another statement. Other modes leave the text as it is.
    ''' </summary>
    Public Shared Sub sanitize_data(ByRef data As String, ByVal mode As Integer)
        If mode = 1 AndAlso data <> "" Then
            data = data.Replace("'", "").Replace("""", "").Replace(";", "").Replace("--", "")
        End If
    End Sub

    ''' <summary>
    ''' Sleeps the given number of seconds in 25 ms steps, letting the form handle its messages
    ''' between steps.
    ''' </summary>
    Public Shared Sub wait(ByVal seconds)
        Try
            For b As Integer = 1 To seconds * 40
                Application.DoEvents()
                Thread.Sleep(25)
            Next
        Catch ex As Exception
        End Try
    End Sub

End Class
