' Installs, uninstalls, starts, stops and queries Windows services by name. Install and uninstall
' map one of two recognized names, ignoring case, to an executable path. The path is a fixed
' folder on one development host or the application's startup folder elsewhere. That path goes to
' ManagedInstallerClass.InstallHelper, which runs the installers in that executable. Each method
' swallows its exceptions, so callers see no failure, and get_service_status reports a failure as
' STOPPED.
Imports System.Configuration.Install
Imports System.ServiceProcess
Imports System.Diagnostics
Imports System.Net
Public Class soltazo_windows_service

    Public Shared Sub install_service(ByVal service_name As String)
        Dim service_path As String
        Try


            Select Case service_name.ToUpper
                Case "OSMFTPSERVER"


                    If (Dns.GetHostName.ToUpper = "SOLTAZO0000") Then
                        service_path = "C:\projects\soltazo\webserver\talrivo_v2\talrivo\bin\osmftpserver.exe"
                    Else
                        service_path = Application.StartupPath & "\osmftpserver.exe"
                    End If


                Case "OSMMQTTSERVER"


                    If (Dns.GetHostName.ToUpper = "SOLTAZO0000") Then
                        service_path = "C:\projects\soltazo\webserver\talrivo_v2\talrivo\bin\MQTTNet.Server.exe"
                    Else
                        service_path = Application.StartupPath & "\MQTTNet.Server.exe"
                    End If

            End Select

            ' InstallHelper takes installutil-style arguments. Installing a service needs
            ' administrator rights, and if they are missing the resulting exception is ignored
            ' here.
            ManagedInstallerClass.InstallHelper(New String() {service_path})
        Catch ex As Exception

        End Try
    End Sub

    Public Shared Sub uninstall_service(ByVal service_name As String)
        Dim service_path As String
        Try

            Select Case service_name.ToUpper
                Case "OSMFTPSERVER"
                    If (Dns.GetHostName.ToUpper = "SOLTAZO0000") Then
                        service_path = "C:\projects\soltazo\webserver\talrivo_v2\talrivo\bin\osmftpserver.exe"
                    Else
                        service_path = Application.StartupPath & "\osmftpserver.exe"
                    End If

                Case "OSMMQTTSERVER"
                    If (Dns.GetHostName.ToUpper = "SOLTAZO0000") Then
                        service_path = "C:\projects\soltazo\webserver\talrivo_v2\talrivo\bin\MQTTNet.Server.exe"
                    Else
                        service_path = Application.StartupPath & "\MQTTNet.Server.exe"
                    End If


            End Select

            ' The /u switch placed before the path runs the same installers in uninstall mode.
            ManagedInstallerClass.InstallHelper(New String() {"/u", service_path})
        Catch ex As Exception

        End Try
    End Sub

    Public Shared Sub start_service(ByVal service_name As String)
        ' Nothing is started while a debugger is attached.
        If (Debugger.IsAttached = False) Then
            Try
                Using my_service As New ServiceController(service_name)


                ' A service that is stopping is waited on until it reaches Stopped, with no
                ' timeout, before Start is called. Running, paused and start-pending services are
                ' left alone.
                If ((my_service.Status.Equals(ServiceControllerStatus.Stopped)) Or (my_service.Status.Equals(ServiceControllerStatus.StopPending))) Then
                    If (my_service.Status.Equals(ServiceControllerStatus.StopPending)) Then
                        my_service.WaitForStatus(ServiceControllerStatus.Stopped)
                    End If
                    my_service.Start()
                End If
                End Using
            Catch ex As Exception

            End Try
        End If
    End Sub

    Public Shared Sub stop_service(ByVal service_name As String)

        Try
            Using my_service As New ServiceController(service_name)


            ' A stop is requested only for a Running service, and the method returns without
            ' waiting for the service to stop.
            If (my_service.Status.Equals(ServiceControllerStatus.Running)) Then
                my_service.Stop()
            End If
            End Using
        Catch ex As Exception

        End Try
    End Sub

    Public Shared Function get_service_status(ByVal service_name As String)
        Try
            Using my_service As New ServiceController(service_name)

            ' Returns the name of the status value in upper case; for example, StartPending gives
            ' "STARTPENDING". A service name that does not exist throws when Status is read and
            ' yields "STOPPED".
            Return my_service.Status.ToString.ToUpper
            End Using
        Catch ex As Exception
            Return "STOPPED"
        End Try
    End Function

End Class
