' Runs a callback once, when the shell leaves its zombie state, which means the environment has
' finished initializing. The constructor subscribes this object to shell property changes and
' keeps the cookie. The first change that sets the zombie property to False unsubscribes before
' invoking the callback.
Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.ErrorHandler
Imports Microsoft.VisualStudio.Shell.Interop

''' <summary>
''' Schedules callback when VS environment has been initialized
''' </summary>
Friend Class DteInitializer
    Implements IVsShellPropertyEvents

    Const VSSPROPID_Zombie As Integer = __VSSPROPID.VSSPROPID_Zombie

    Private ReadOnly shellService As IVsShell
    Private cookie As UInteger
    Private ReadOnly callback As System.Action

    Friend Sub New(shellService As IVsShell, callback As Action)
        Me.shellService = shellService
        Me.callback = callback
        ThrowOnFailure(Me.shellService.AdviseShellPropertyChanges(Me, cookie))
    End Sub

    Private Function OnShellPropertyChange(propid As Integer, var As Object) As Integer Implements IVsShellPropertyEvents.OnShellPropertyChange
        If propid = VSSPROPID_Zombie AndAlso Not CBool(var) Then
            ThrowOnFailure(shellService.UnadviseShellPropertyChanges(cookie))
            ' Zeroing the cookie marks that no subscription is held any more.
            cookie = 0
            callback.Invoke()
        End If

        Return VSConstants.S_OK
    End Function
End Class
