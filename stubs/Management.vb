' Stand-in for the members of System.Management that frmBLE calls. WMI's device events are
' Windows'; here a watcher on /dev raises EventArrived when a serial device node (tty*,
' rfcomm*) appears or leaves, on a thread of its own as WMI does. The query is kept, not parsed.
Namespace Global.System.Management

    Public Class WqlEventQuery
        Public ReadOnly Property QueryString As String

        Public Sub New(ByVal queryString As String)
            Me.QueryString = queryString
        End Sub
    End Class

    Public Class EventArrivedEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub EventArrivedEventHandler(ByVal sender As Object, ByVal e As EventArrivedEventArgs)

    Public Class ManagementEventWatcher
        Inherits ComponentModel.Component

        Public Property Query As WqlEventQuery
        Public Event EventArrived As EventArrivedEventHandler
        Private devices As IO.FileSystemWatcher

        Public Sub Start()
            devices = New IO.FileSystemWatcher("/dev")
            AddHandler devices.Created, AddressOf DeviceChanged
            AddHandler devices.Deleted, AddressOf DeviceChanged
            devices.EnableRaisingEvents = True
        End Sub

        Public Sub [Stop]()
            devices.Dispose()
        End Sub

        Private Sub DeviceChanged(ByVal sender As Object, ByVal e As IO.FileSystemEventArgs)
            If e.Name.StartsWith("tty") Or e.Name.StartsWith("rfcomm") Then RaiseEvent EventArrived(Me, New EventArrivedEventArgs())
        End Sub
    End Class
End Namespace
