Imports System.Diagnostics

Public Module soltazo_process
    ''' <summary>
    ''' True when a process of that name runs. The name may be given with or without ".exe".
    ''' </summary>
    Public Function IsProcessRunning(ByVal name As String) As Boolean
        If name.ToLower.EndsWith(".exe") Then name = name.Substring(0, name.Length - 4)
        Return Process.GetProcessesByName(name).Length > 0
    End Function
End Module
