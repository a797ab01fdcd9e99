Imports System.Diagnostics
Imports System.ServiceProcess
Imports System.Configuration.Install

Public Class soltazo_windows_service
    ''' <summary>
    ''' Maps an upper-cased service name to an assembly path and registers that assembly through
    ''' ManagedInstallerClass. On a host whose upper-cased name equals string10, a fixed resource
    ''' path is used. Elsewhere the path is under the application's startup folder. Exceptions are
    ''' rethrown to the caller.
    ''' </summary>
    Public Shared Sub install_service(ByVal service_name As String)
        Dim service_path As String
        Try
            Select Case service_name.ToUpper
                Case Global.SOLTAZO_Restart.My.Resources.resources.string09
                    If System.Net.Dns.GetHostName().ToUpper = Global.SOLTAZO_Restart.My.Resources.resources.string10 Then
                        service_path = Global.SOLTAZO_Restart.My.Resources.resources.string11
                    Else
                        service_path = System.Windows.Forms.Application.StartupPath + Global.SOLTAZO_Restart.My.Resources.resources.string12
                    End If
                Case Global.SOLTAZO_Restart.My.Resources.resources.string13
                    If System.Net.Dns.GetHostName().ToUpper = Global.SOLTAZO_Restart.My.Resources.resources.string10 Then
                        service_path = Global.SOLTAZO_Restart.My.Resources.resources.string14
                    Else
                        service_path = System.Windows.Forms.Application.StartupPath + Global.SOLTAZO_Restart.My.Resources.resources.string15
                    End If
            End Select
            ' InstallHelper runs the installer classes in the assembly at service_path, as
            ' installutil does.
            ManagedInstallerClass.InstallHelper(New String() {service_path})
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the path the same way install_service does, then passes resource string16 to
    ''' InstallHelper as an extra leading argument. Unlike install_service, it silently ignores
    ''' every failure.
    ''' </summary>
    Public Shared Sub uninstall_service(ByVal service_name As String)
        Dim service_path As String
        Try
            Select Case service_name.ToUpper
                Case Global.SOLTAZO_Restart.My.Resources.resources.string09
                    If System.Net.Dns.GetHostName().ToUpper = Global.SOLTAZO_Restart.My.Resources.resources.string10 Then
                        service_path = Global.SOLTAZO_Restart.My.Resources.resources.string11
                    Else
                        service_path = System.Windows.Forms.Application.StartupPath + Global.SOLTAZO_Restart.My.Resources.resources.string12
                    End If
                Case Global.SOLTAZO_Restart.My.Resources.resources.string13
                    If System.Net.Dns.GetHostName().ToUpper = Global.SOLTAZO_Restart.My.Resources.resources.string10 Then
                        service_path = Global.SOLTAZO_Restart.My.Resources.resources.string14
                    Else
                        service_path = System.Windows.Forms.Application.StartupPath + Global.SOLTAZO_Restart.My.Resources.resources.string15
                    End If
            End Select
            ManagedInstallerClass.InstallHelper(New String() {Global.SOLTAZO_Restart.My.Resources.resources.string16, service_path})
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub start_service(ByVal service_name As String)
        ' While a debugger is attached, the service is never started.
        If Debugger.IsAttached Then
            Exit Sub
        End If
        Try
            Using service As New ServiceController(service_name)
                ' Only a Stopped or StopPending service is started; Running or StartPending
                ' services are left alone. For StopPending, WaitForStatus has no timeout, so a
                ' service stuck while stopping blocks this call.
                If service.Status.Equals(ServiceControllerStatus.Stopped) Or
                    service.Status.Equals(ServiceControllerStatus.StopPending) Then
                    service.WaitForStatus(ServiceControllerStatus.Stopped)
                    service.Start()

                End If
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Shared Sub stop_service(ByVal service_name As String)
        Try
            Using service As New ServiceController(service_name)
                ' Stop is sent only to a Running service, and the call does not wait for Stopped.
                ' A start_service call right after it may therefore find StopPending and wait
                ' there.
                If service.Status.Equals(ServiceControllerStatus.Running) Then
                    Select Case 1
                        Case 1
                            service.[Stop]()
                    End Select
                End If
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Shared Function get_service_status(ByVal service_name As String)
        Try
            Using service_status_object As New ServiceController(service_name)
                ' Returns the status name upper-cased, so ServiceControllerStatus.Running becomes
                ' "RUNNING". If the service cannot be queried, for example because it is not
                ' installed, resource string17 is returned instead.
                Return service_status_object.Status.ToString.ToUpper()
            End Using
        Catch ex As Exception
            Return Global.SOLTAZO_Restart.My.Resources.resources.string17
        End Try
    End Function
End Class
