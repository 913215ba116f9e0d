' Wraps a late-bound connector object, read from the DTE global variable "QdvVsConnector", in one
' lazily created shared client. The constructor registers this instance for two named completion
' callbacks and keeps the returned handler GUIDs, which Dispose hands back to unregister them. Run
' and save requests call the connector on new background threads. Failures are posted to the
' dispatcher captured at construction and written to the General output pane. A dirty flag, set by
' the running document table handler's event and cleared when a save is sent, feeds IsMacroDirty.
' The debugger is attached to the QDV process on request and detached when a run completes or on
' dispose.
Imports EnvDTE80
Imports EnvDTE
Imports System.Runtime.InteropServices

''' <summary>
''' Exposes the class to COM; Me is handed to connector.AddHandler with names that match the Public
''' methods RunCompiledMacroCompleted and SaveMacroFromVisualStudioCompleted.
''' </summary>
<ComVisible(True)>
Public Class QdvConnectorClient
    Implements IDisposable

    ''' <summary>
    ''' Captures the dispatcher of the thread that constructs the client; background threads and
    ''' connector callbacks marshal work back to it through BeginInvoke.
    ''' </summary>
    Private ReadOnly dispatcher As System.Windows.Threading.Dispatcher =
        System.Windows.Threading.Dispatcher.CurrentDispatcher

    ''' <summary>
    ''' These hold the GUIDs returned by connector.AddHandler; Dispose passes each one to
    ''' RemoveHandler and then sets it to Nothing, so the removal is not repeated.
    ''' </summary>
    Private RunCompiledMacroCompletedHandlerGuid As String = Nothing
    Private SaveMacroFromVisualStudioCompletedHandlerGuid As String = Nothing

    ''' <summary>
    ''' Stays true after a dirty macro file is saved in Visual Studio until the next save request is
    ''' sent to QDV, so IsMacroDirty still reports changes that QDV has not received yet.
    ''' </summary>
    Private anySavedMacroFileIsDirtyForQdv As Boolean = False

    Private _RdtHandler As RunningDocumentTableHandler

    Private ReadOnly _Connector As Object = Nothing

    Private disposedValue As Boolean ' To detect redundant calls

    ''' <summary>
    ''' Stays Nothing until GetConnectorClient finds a connector; after that the same instance is
    ''' returned each time.
    ''' </summary>
    Private Shared client As QdvConnectorClient = Nothing

    Friend ReadOnly Property IsMacroDirty As Boolean
        Get
            If anySavedMacroFileIsDirtyForQdv Then
                Return True
            Else
                ' With no handler attached, the macro is reported dirty rather than clean.
                If RdtHandler IsNot Nothing Then
                    Return RdtHandler.IsAnyFileDirtyInMacroProject()
                Else
                    Return True
                End If
            End If
        End Get
    End Property

    Friend Property RdtHandler As RunningDocumentTableHandler
        Get
            Return _RdtHandler
        End Get
        Set(value As RunningDocumentTableHandler)
            ' The handler is unhooked from the old instance before the new one is hooked, so an
            ' event is never delivered twice; assigning Nothing, as Dispose does, only unhooks.
            If _RdtHandler IsNot Nothing Then
                RemoveHandler _RdtHandler.BeforeDirtyFileInMacroSaved, AddressOf BeforeDirtyFileInMacroSaved
            End If
            If value IsNot Nothing Then
                AddHandler value.BeforeDirtyFileInMacroSaved, AddressOf BeforeDirtyFileInMacroSaved
            End If
            _RdtHandler = value
        End Set
    End Property

    Friend ReadOnly Property Connector As Object
        Get
            Return _Connector
        End Get
    End Property

    Friend ReadOnly Property QdvProcessId As Integer
        Get
            ' This is a late-bound call, resolved at run time on the connector object.
            Return Connector.ProcessId
        End Get
    End Property

    ''' <summary>
    ''' The constructor is private, so instances come only from GetConnectorClient, which never
    ''' passes Nothing.
    ''' </summary>
    Private Sub New(ByVal connector As Object)
        If connector Is Nothing Then Throw New ArgumentNullException(NameOf(connector))
        Me._Connector = connector
        Me.RunCompiledMacroCompletedHandlerGuid = connector.AddHandler("RunCompiledMacroCompleted", Me)
        Me.SaveMacroFromVisualStudioCompletedHandlerGuid =
            connector.AddHandler("SaveMacroFromVisualStudioCompleted", Me)
    End Sub

    Friend Shared Function GetConnectorClient() As QdvConnectorClient
        ' If no connector is found, client stays Nothing, and the lookup is tried again on the
        ' next call.
        If client Is Nothing Then
            Dim connector As Object = GetQdvVsConnector()
            If connector IsNot Nothing Then
                client = New QdvConnectorClient(connector)
            End If
        End If
        Return client
    End Function

    Friend Sub AttachDebuggerToQdv()
        Dim dte As DTE2 = TryCast(Microsoft.VisualStudio.Shell.Package.GetGlobalService(
            GetType(Microsoft.VisualStudio.Shell.Interop.SDTE)), DTE2)
        If dte Is Nothing Then Return
        Dim qdvProcessId As Integer = Me.QdvProcessId
        Dim objProcess As Process2 = Nothing
        ' Takes the first local process whose ID equals the connector's ProcessId.
        For Each p As Process In dte.Debugger.LocalProcesses
            If p.ProcessID = qdvProcessId Then
                objProcess = DirectCast(p, Process2)
                Exit For
            End If
        Next
        If objProcess Is Nothing Then
            Gui.Dialogs.ShowMessageBox(
                "The compiled macro couldn't be executed: It seems like the QDV application that opened the current instance of Visual " &
                "Studio has been closed.", "Error running the QDV macro",
                System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Return
        End If
        ' Attach debugger to QDV process:
        Try
            ' ReSharper disable once EmptyGeneralCatchClause
            If Not objProcess.IsBeingDebugged Then
                objProcess.Attach()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Friend Sub DetachDebuggerFromQdv()
        Dim dte As DTE2 = TryCast(Microsoft.VisualStudio.Shell.Package.GetGlobalService(
            GetType(Microsoft.VisualStudio.Shell.Interop.SDTE)), DTE2)
        If dte Is Nothing Then Return
        Dim qdvProcessId As Integer = Me.QdvProcessId
        Dim objProcess As Process2 = Nothing
        For Each p As Process In dte.Debugger.LocalProcesses
            If p.ProcessID = qdvProcessId Then
                objProcess = DirectCast(p, Process2)
                Exit For
            End If
        Next
        ' Unlike attaching, a missing process is silently ignored here, because this also runs
        ' from Dispose and from the completion callback.
        If objProcess Is Nothing Then Return
        ' Detach debugger from QDV process:
        Try
            objProcess.Detach(True)
        Catch ex As Exception
        End Try
    End Sub

    Friend Sub RunMacroInQdv(ByVal compiledAssemblyPath As String)
        ' The connector call runs on its own thread so a long call into QDV does not block the
        ' caller; completion arrives through RunCompiledMacroCompleted. A failed call, as when QDV
        ' has been closed, is reported through ReportOnDispatcher.
        Dim thread As New Threading.Thread(Sub()
                                               Try
                                                   If Me.Connector IsNot Nothing Then
                                                       Me.Connector.RunCompiledMacro(compiledAssemblyPath)
                                                   End If
                                               Catch ex As Exception
                                                   ReportOnDispatcher("Error running the QDV macro: " + ex.ToString())
                                               End Try
                                           End Sub)
        thread.Start()
    End Sub

    Friend Sub SaveAndCompileMacroInQdv(projectFile As String)
        Dim thread As New Threading.Thread(Sub()
                                               Try
                                                   If Me.Connector IsNot Nothing Then
                                                       Me.Connector.SaveAndCompileMacroFromVisualStudio(projectFile)
                                                   End If
                                               Catch ex As Exception
                                                   ReportOnDispatcher("Error saving the macro to QDV: " + ex.ToString())
                                               End Try
                                           End Sub)
        thread.Start()
        ' The flag is cleared as soon as the thread starts, not when the connector call finishes,
        ' so a save that later fails does not set it back.
        anySavedMacroFileIsDirtyForQdv = False
    End Sub

    Friend Sub SaveMacroInQdv(projectFile As String)
        Dim thread As New Threading.Thread(Sub()
                                               Try
                                                   If Me.Connector IsNot Nothing Then
                                                       Me.Connector.SaveMacroFromVisualStudio(projectFile)
                                                   End If
                                               Catch ex As Exception
                                                   ReportOnDispatcher("Error saving the macro to QDV: " + ex.ToString())
                                               End Try
                                           End Sub)
        thread.Start()
        anySavedMacroFileIsDirtyForQdv = False
    End Sub

    ''' <summary>
    ''' Writes a failed connector call to the General output pane on the captured dispatcher.
    ''' </summary>
    Private Sub ReportOnDispatcher(message As String)
        ' BeginInvoke queues the write without waiting, so the background thread can end without
        ' blocking on the dispatcher thread.
        dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal,
                               New Action(Of String)(AddressOf Gui.OutputWindow.WriteToGeneralOutputPane), message)
    End Sub

    Private Shared Function GetQdvVsConnector() As Object
        Dim dte As DTE2 = TryCast(Microsoft.VisualStudio.Shell.Package.GetGlobalService(
            GetType(Microsoft.VisualStudio.Shell.Interop.SDTE)), DTE2)
        ' Returns Nothing when the DTE service is unavailable or the global variable is not
        ' defined.
        If dte Is Nothing Then
            Return Nothing
        End If
        Dim result As Object = Nothing
        If dte.Globals.VariableExists("QdvVsConnector") Then
            result = dte.Globals.Item("QdvVsConnector")
        End If
        Return result
    End Function

    ''' <summary>
    ''' This callback may arrive on a thread other than the dispatcher's, so the detach is queued to
    ''' the captured dispatcher instead of running here.
    ''' </summary>
    Public Sub RunCompiledMacroCompleted()
        dispatcher.BeginInvoke(Sub()
                                   DetachDebuggerFromQdv()
                               End Sub)
    End Sub

    ''' <summary>
    ''' Registered with the connector but intentionally empty.
    ''' </summary>
    Public Sub SaveMacroFromVisualStudioCompleted()
    End Sub

    ''' <summary>
    ''' Raised by the RDT handler before a dirty macro file is saved; this sets the flag that
    ''' IsMacroDirty checks first.
    ''' </summary>
    Private Sub BeforeDirtyFileInMacroSaved(sender As Object, args As EventArgs)
        anySavedMacroFileIsDirtyForQdv = True
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            ' All cleanup steps share one Try, so an exception skips the remaining steps.
            Try
                If Me.RunCompiledMacroCompletedHandlerGuid IsNot Nothing Then
                    Me.Connector.RemoveHandler("RunCompiledMacroCompleted", Me.RunCompiledMacroCompletedHandlerGuid)
                    Me.RunCompiledMacroCompletedHandlerGuid = Nothing
                End If
                If Me.SaveMacroFromVisualStudioCompletedHandlerGuid IsNot Nothing Then
                    Me.Connector.RemoveHandler(
                        "SaveMacroFromVisualStudioCompleted", Me.SaveMacroFromVisualStudioCompletedHandlerGuid)
                    Me.SaveMacroFromVisualStudioCompletedHandlerGuid = Nothing
                End If
                Me.RdtHandler = Nothing
                DetachDebuggerFromQdv()
            Catch ex As Exception
            End Try
        End If
        ' Set even when cleanup threw, so a second Dispose call does nothing.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
