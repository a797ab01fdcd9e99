' The name of a process from Process.GetProcesses, as the scans of the process list read it.
Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A listed process's name; "" for one that ended after Process.GetProcesses listed it. Windows
    ''' answers ProcessName from the listing; Mono reads it live and throws for an ended process,
    ''' which would end the whole scan of the process list.
    ''' </summary>
    Friend Shared Function listed_process_name(ByVal listed As Process) As String
        Try
            Return listed.ProcessName
        Catch ex As InvalidOperationException
            Return ""
        End Try
    End Function
End Class
