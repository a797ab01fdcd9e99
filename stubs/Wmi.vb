' Stand-in for WMI (GetObject("winmgmts:...") and SWbemServices.ExecQuery), which Mono lacks: the
' queries the code makes, answered from /proc and /sys. Linked into a part, its GetObject is found
' before Microsoft.VisualBasic's; other paths are handed on to that one.
' Query answered: SELECT * FROM Win32_PerfRawData_Tcpip_NetworkInterface (Name, BytesReceivedPerSec,
' BytesSentPerSec, PacketsReceivedPerSec, PacketsSentPerSec); like the Windows class, it has no Type.
Imports System.IO

Public Module wmi_stand_in
    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        If PathName IsNot Nothing AndAlso PathName.ToLowerInvariant().StartsWith("winmgmts:") Then Return New SWbemServices()
        Return Microsoft.VisualBasic.Interaction.GetObject(PathName, [Class])
    End Function
End Module

Public Class SWbemServices
    Public Function ExecQuery(ByVal query As String) As Object
        Dim result As New List(Of Object)
        If query.ToUpperInvariant().Replace(" ", "") <> "SELECT*FROMWIN32_PERFRAWDATA_TCPIP_NETWORKINTERFACE" Then
            Throw New NotSupportedException("WMI stand-in: query not answered: " & query)
        End If
        ' /proc/net/dev: "name: rx_bytes rx_packets 6 more  tx_bytes tx_packets ..."
        For Each line As String In File.ReadAllLines("/proc/net/dev")
            Dim colon As Integer = line.IndexOf(":"c)
            If colon < 0 Then Continue For
            Dim f() As String = line.Substring(colon + 1).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim card As New Win32_PerfRawData_Tcpip_NetworkInterface()
            card.Name = line.Substring(0, colon).Trim()
            card.BytesReceivedPerSec = CDbl(f(0))
            card.PacketsReceivedPerSec = CDbl(f(1))
            card.BytesSentPerSec = CDbl(f(8))
            card.PacketsSentPerSec = CDbl(f(9))
            result.Add(card)
        Next
        Return result
    End Function
End Class

Public Class Win32_PerfRawData_Tcpip_NetworkInterface
    Public Name As String
    Public BytesReceivedPerSec As Double
    Public BytesSentPerSec As Double
    Public PacketsReceivedPerSec As Double
    Public PacketsSentPerSec As Double
End Class
