' Stand-in for the Windows service manager (System.ServiceProcess.ServiceController and
' System.Configuration.Install.ManagedInstallerClass), which Mono does not provide.
' Each service's state is one file, <name>.state holding "Running" or "Stopped", in the folder
' named by the environment setting SERVICE_STATE_PATH (default: <temp>/soltazo_services).
' Linked into each part that controls services, so it takes that part's root namespace.
Imports System.IO

Public Enum ServiceControllerStatus
    Stopped = 1
    StartPending = 2
    StopPending = 3
    Running = 4
    ContinuePending = 5
    PausePending = 6
    Paused = 7
End Enum

Public Class ServiceController
    Implements IDisposable

    Public ReadOnly ServiceName As String

    Public Sub New(ByVal name As String)
        ServiceName = name
    End Sub

    Public Shared Function StatePath(ByVal name As String) As String
        Dim folder As String = Environment.GetEnvironmentVariable("SERVICE_STATE_PATH")
        If String.IsNullOrEmpty(folder) Then folder = Path.Combine(Path.GetTempPath(), "soltazo_services")
        Directory.CreateDirectory(folder)
        Return Path.Combine(folder, name.ToUpperInvariant() & ".state")
    End Function

    ' A service that is not installed throws, as the real controller does.
    Public ReadOnly Property Status As ServiceControllerStatus
        Get
            Dim file_name As String = StatePath(ServiceName)
            If Not File.Exists(file_name) Then Throw New InvalidOperationException("Service " & ServiceName & " was not found.")
            Return [Enum].Parse(GetType(ServiceControllerStatus), File.ReadAllText(file_name).Trim(), True)
        End Get
    End Property

    Public Sub Start()
        SetState(ServiceControllerStatus.Running)
    End Sub

    Public Sub [Stop]()
        SetState(ServiceControllerStatus.Stopped)
    End Sub

    ' Checks the state file every 100 ms until the service reaches the status.
    Public Sub WaitForStatus(ByVal desired As ServiceControllerStatus)
        While Status <> desired
            Threading.Thread.Sleep(100)
        End While
    End Sub

    ' Holds no handle: the state lives in its file.
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

    Private Sub SetState(ByVal state As ServiceControllerStatus)
        Dim installed As ServiceControllerStatus = Status ' throws for a service that is not installed
        File.WriteAllText(StatePath(ServiceName), state.ToString())
    End Sub
End Class

Public Class ManagedInstallerClass
    ' args: { exe path } installs the service named after the file; { "/u", exe path } removes it.
    Public Shared Sub InstallHelper(ByVal args As String())
        Dim service_path As String = args(args.Length - 1)
        Dim name As String = Path.GetFileNameWithoutExtension(service_path.Replace("\", "/"))
        If Not File.Exists(service_path) Then Throw New InvalidOperationException("File " & service_path & " was not found.")
        If args.Length > 1 AndAlso args(0).ToLowerInvariant() = "/u" Then
            File.Delete(ServiceController.StatePath(name))
        Else
            File.WriteAllText(ServiceController.StatePath(name), ServiceControllerStatus.Stopped.ToString())
        End If
    End Sub
End Class
