' Stand-in for the Windows service manager's System.ServiceProcess.ServiceController, which Mono
' does not implement. It keeps the state of each service name while the program runs, starting
' Stopped; no real service is started or stopped. A type in the project's own sources wins over
' the framework's of the same name, so this one is compiled into ElneVan.
Namespace Global.System.ServiceProcess
    Public Class ServiceController
        Private Shared ReadOnly States As New Collections.Generic.Dictionary(Of String, ServiceControllerStatus)(StringComparer.OrdinalIgnoreCase)

        Public Property ServiceName As String = ""

        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                SyncLock States
                    If States.ContainsKey(ServiceName) Then Return States(ServiceName)
                    Return ServiceControllerStatus.Stopped
                End SyncLock
            End Get
        End Property

        Private Sub SetStatus(value As ServiceControllerStatus)
            SyncLock States
                States(ServiceName) = value
            End SyncLock
        End Sub

        Public Sub Refresh()
        End Sub

        Public Sub Start()
            SetStatus(ServiceControllerStatus.Running)
        End Sub

        Public Sub [Continue]()
            SetStatus(ServiceControllerStatus.Running)
        End Sub

        Public Sub [Stop]()
            SetStatus(ServiceControllerStatus.Stopped)
        End Sub

        ' The state changes at once, so there is nothing to wait for: a service not in the wanted
        ' state stays so, and that is the timeout.
        Public Sub WaitForStatus(desiredStatus As ServiceControllerStatus, timeout As TimeSpan)
            If Status <> desiredStatus Then Throw New TimeoutException("Time out has expired and the operation has not been completed.")
        End Sub
    End Class
End Namespace
