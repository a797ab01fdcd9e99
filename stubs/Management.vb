' Stand-in for WMI (System.Management): the one query the parts make,
' "SELECT * FROM Win32_Process WHERE ProcessID = <n>", answered from Linux's /proc/<n>.
' A Win32_Process object gives CommandLine (the /proc/<n>/cmdline arguments joined with spaces,
' as Windows shows a command line), Name and ProcessId. Linked into each part that queries WMI,
' in place of the System.Management assembly (Mono's throws NotImplementedException).
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Global.System.Management

    Public Class ManagementObjectSearcher
        Implements IDisposable

        Private ReadOnly query As String

        Public Sub New(ByVal queryString As String)
            query = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Dim found As New List(Of ManagementObject)
            Dim m As Match = Regex.Match(query, "^\s*SELECT\s+\*\s+FROM\s+Win32_Process\s+WHERE\s+ProcessID\s*=\s*(\d+)\s*$", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New ManagementException("Invalid query: " & query)
            Dim folder As String = "/proc/" & m.Groups(1).Value
            If Directory.Exists(folder) Then
                Try
                    Dim args() As String = File.ReadAllText(folder & "/cmdline").TrimEnd(ChrW(0)).Split(ChrW(0))
                    Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    values("CommandLine") = String.Join(" ", args)
                    values("Name") = File.ReadAllText(folder & "/comm").Trim()
                    values("ProcessId") = CUInt(m.Groups(1).Value)
                    found.Add(New ManagementObject(values))
                Catch ex As IOException
                    ' The process ended while it was read: no object, as WMI gives none.
                End Try
            End If
            Return New ManagementObjectCollection(found)
        End Function

        ' Holds no handle: each Get reads /proc afresh.
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable, IDisposable

        Private ReadOnly items As List(Of ManagementObject)

        Friend Sub New(ByVal found As List(Of ManagementObject))
            items = found
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObject
        Private ReadOnly values As Dictionary(Of String, Object)

        Friend Sub New(ByVal properties As Dictionary(Of String, Object))
            values = properties
        End Sub

        ''' <summary>The property's value; an unknown property throws, as WMI does ("Not found").</summary>
        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                If Not values.ContainsKey(propertyName) Then Throw New ManagementException("Not found")
                Return values(propertyName)
            End Get
        End Property
    End Class

    Public Class ManagementException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
