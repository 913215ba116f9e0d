Imports System.Runtime.InteropServices
Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop
Imports JalroVo.QdvMacros.VsPackage.Commands
Imports EnvDTE80

''' <summary>
'''   This is the class that implements the package exposed by this assembly.
''' </summary>
''' <remarks>
'''   <para>
'''     The minimum requirement for a class to be considered a valid package for Visual Studio
'''     is to implement the IVsPackage interface and register itself with the shell.
'''     This package uses the helper classes defined inside the Managed Package Framework (MPF)
'''     to do it: it derives from the Package class that provides the implementation of the 
'''     IVsPackage interface and uses the registration attributes defined in the framework to 
'''     register itself and its components with the shell. These attributes tell the pkgdef creation
'''     utility what data to put into .pkgdef file.
'''   </para>
'''   <para>
'''     To get loaded into VS, the package must be referred by &lt;Asset Type="Microsoft.VisualStudio.VsPackage" ...&gt; in .vsixmanifest file.
'''   </para>
''' </remarks>
<PackageRegistration(UseManagedResourcesOnly:=True)>
<InstalledProductRegistration("#110", "#112", "1.3", IconResourceID:=400)>
<ProvideMenuResource("Menus.ctmenu", 1)>
<ProvideAutoLoad("{10534154-102D-46E2-ABA8-A6BFA25BA0BE}")>
<Guid("c2bf383f-cb8c-4ca7-865d-e1500ee868a7")>
Public NotInheritable Class QdvMacrosPackage
    Inherits Package

    Private dteInitializer As DteInitializer
    Private commands As CommandSet
    Private rdtEvents As RunningDocumentTableHandler
    Private solutionEvents As SolutionEvents

    Private mDte As DTE2 = Nothing
    Public ReadOnly Property Dte As DTE2
        Get
            Return mDte
        End Get
    End Property

    ''' <summary>
    '''   Initialization of the package; this method is called right after the package is sited, so this is the place
    '''   where you can put all the initialization code that rely on services provided by VisualStudio.
    ''' </summary>
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        ' Called before commands are registered; it may defer the event wiring until DTE
        ' becomes available.
        InitializeDte()

        ' Add our command handlers for menu (commands must exist in the .vsct file)
        commands = New CommandSet(Me)

        commands.RegisterCommand(Of RunMacroCommand)()
        commands.RegisterCommand(Of CompileAndSaveMacroCommand)()
        commands.RegisterCommand(Of SaveMacroCommand)()
        commands.RegisterCommand(Of ShowQdvApiCommand)()
        commands.RegisterCommand(Of ShowSpreadSheetGearApiCommand)()
        commands.RegisterCommand(Of QdvTopLevelMenu)()
    End Sub

    ''' <summary>
    ''' When DTE is not yet available, a DteInitializer holding the shell and a callback to this
    ''' method is kept in a field, so initialization can run again later.
    ''' </summary>
    Private Sub InitializeDte()
        Dim shell As IVsShell = Nothing

        mDte = TryCast(GetService(GetType(SDTE)), DTE2)

        If Dte Is Nothing Then
            shell = TryCast(GetService(GetType(SVsShell)), IVsShell)
            dteInitializer = New DteInitializer(shell, AddressOf InitializeDte)
        Else
            ' Once DTE is obtained the initializer is no longer needed and its reference is
            ' dropped.
            dteInitializer = Nothing
            OnDteInitialized()
        End If
    End Sub

    Protected Sub OnDteInitialized()
        ' RDT and solution events are hooked only when a QDV connector exists; otherwise the
        ' package only provides its commands.
        If QdvConnectorClient.GetConnectorClient() IsNot Nothing Then
            rdtEvents = New RunningDocumentTableHandler()
            rdtEvents.StartListeningRdtEvents()

            ' Assigning the handler subscribes the client to BeforeDirtyFileInMacroSaved,
            ' which feeds IsMacroDirty.
            QdvConnectorClient.GetConnectorClient().RdtHandler = rdtEvents

            solutionEvents = New SolutionEvents(Me)
            solutionEvents.StartListeningSolutionEvents()
        End If
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            ' The client is disposed before RDT listening stops, so its RDT subscription is
            ' removed and the debugger detached first. GetConnectorClient may create a client
            ' here if none existed yet.
            If QdvConnectorClient.GetConnectorClient() IsNot Nothing Then
                QdvConnectorClient.GetConnectorClient().Dispose()
            End If
            ' Disconnect RDT events.
            If rdtEvents IsNot Nothing Then
                rdtEvents.StopListeningRdtEvents()
            End If
            If solutionEvents IsNot Nothing Then
                solutionEvents.StopListeningSolutionEvents()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
