Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.Shell.Interop

Public Class DteInitializerTests

    ''' <summary>
    ''' It is kept as Integer so that it matches the propid parameter of Raise and
    ''' OnShellPropertyChange.
    ''' </summary>
    Private Const VSSPROPID_Zombie As Integer = __VSSPROPID.VSSPROPID_Zombie

    ''' <summary>
    ''' The test's own shell: it hands out a cookie and notifies its sink until it is unadvised.
    ''' </summary>
    Private Class TestShell
        Implements IVsShell

        ''' <summary>
        ''' A fixed cookie lets the test check that the initializer unadvises with the very cookie
        ''' it was given.
        ''' </summary>
        Public Const AdviseCookie As UInteger = 42
        Public Sink As IVsShellPropertyEvents
        ''' <summary>
        ''' It stays Nothing until UnadviseShellPropertyChanges is called, then holds the cookie
        ''' that call received.
        ''' </summary>
        Public UnadvisedCookie As UInteger?

        ''' <summary>
        ''' Forwards to whichever sink is advised now; once the initializer has unadvised, raising
        ''' does nothing.
        ''' </summary>
        Public Sub Raise(propid As Integer, value As Object)
            If Sink IsNot Nothing Then Sink.OnShellPropertyChange(propid, value)
        End Sub

        Public Function AdviseShellPropertyChanges(pSink As IVsShellPropertyEvents, ByRef pdwCookie As UInteger) As Integer Implements IVsShell.AdviseShellPropertyChanges
            Sink = pSink
            pdwCookie = AdviseCookie
            Return VSConstants.S_OK
        End Function

        Public Function UnadviseShellPropertyChanges(dwCookie As UInteger) As Integer Implements IVsShell.UnadviseShellPropertyChanges
            UnadvisedCookie = dwCookie
            ' Only the cookie handed out clears the sink. Any other cookie is still recorded but
            ' leaves notifications flowing.
            If dwCookie = AdviseCookie Then Sink = Nothing
            Return VSConstants.S_OK
        End Function

        ''' <summary>
        ''' This and the members below only throw NotImplementedException, so the test fails if the
        ''' initializer calls any of them.
        ''' </summary>
        Public Function GetProperty(propid As Integer, ByRef pvar As Object) As Integer Implements IVsShell.GetProperty
            Throw New NotImplementedException()
        End Function

        Public Function SetProperty(propid As Integer, var As Object) As Integer Implements IVsShell.SetProperty
            Throw New NotImplementedException()
        End Function

        Public Function AdviseBroadcastMessages(pSink As IVsBroadcastMessageEvents, ByRef pdwCookie As UInteger) As Integer Implements IVsShell.AdviseBroadcastMessages
            Throw New NotImplementedException()
        End Function

        Public Function UnadviseBroadcastMessages(dwCookie As UInteger) As Integer Implements IVsShell.UnadviseBroadcastMessages
            Throw New NotImplementedException()
        End Function

        Public Function GetPackageEnum(ByRef ppenum As IEnumPackages) As Integer Implements IVsShell.GetPackageEnum
            Throw New NotImplementedException()
        End Function

        Public Function LoadPackage(ByRef guidPackage As Guid, ByRef ppPackage As IVsPackage) As Integer Implements IVsShell.LoadPackage
            Throw New NotImplementedException()
        End Function

        Public Function LoadPackageString(ByRef guidPackage As Guid, resid As UInteger, ByRef pbstrOut As String) As Integer Implements IVsShell.LoadPackageString
            Throw New NotImplementedException()
        End Function

        Public Function LoadUILibrary(ByRef guidPackage As Guid, dwExFlags As UInteger, ByRef phinstOut As IntPtr) As Integer Implements IVsShell.LoadUILibrary
            Throw New NotImplementedException()
        End Function

        Public Function IsPackageInstalled(ByRef guidPackage As Guid, ByRef pfInstalled As Integer) As Integer Implements IVsShell.IsPackageInstalled
            Throw New NotImplementedException()
        End Function

        Public Function IsPackageLoaded(ByRef guidPackage As Guid, ByRef ppPackage As IVsPackage) As Integer Implements IVsShell.IsPackageLoaded
            Throw New NotImplementedException()
        End Function
    End Class

    <Fact>
    Public Sub CallbackRunsOnceAfterUnadviseWhenZombieTurnsFalse()
        Dim shell As New TestShell()
        Dim cookieAtCallback As New List(Of UInteger?)()
        ' The callback records UnadvisedCookie at the moment it runs, so the list shows both how
        ' often it ran and whether unadvising had already happened.
        Dim initializer As New DteInitializer(shell, Sub() cookieAtCallback.Add(shell.UnadvisedCookie))

        ' A different property, and Zombie turning True, must trigger neither the callback nor an
        ' unadvise.
        shell.Raise(VSSPROPID_Zombie + 1, False)
        shell.Raise(VSSPROPID_Zombie, True)
        Assert.Empty(cookieAtCallback)
        Assert.Null(shell.UnadvisedCookie)

        ' The first False unadvises with cookie 42 and then runs the callback. That clears the
        ' sink, so the second False reaches nobody and the list holds exactly one entry, 42.
        shell.Raise(VSSPROPID_Zombie, False)
        shell.Raise(VSSPROPID_Zombie, False)
        Assert.Equal(New UInteger?() {TestShell.AdviseCookie}, cookieAtCallback)
    End Sub
End Class
