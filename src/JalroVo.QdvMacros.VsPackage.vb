' Finds the QDV macro project, which is the first top-level solution project that has a
' "QdvMacroId" property, and watches Visual Studio's running document table and solution events
' for it. RunningDocumentTableHandler raises BeforeDirtyFileInMacroSaved when a dirty document of
' that project is about to be saved. It can also report whether any such dirty document is open by
' enumerating the table. SolutionEvents steps in when the macro project is about to close: if the
' connector client reports unsaved macro changes, it asks the user and then vetoes the close or
' runs the package's save-to-QDV command. Each class receives callbacks only between its Start and
' Stop calls, which register and release a cookie with the shell.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop
Imports JalroVo.QdvMacros.VsPackage.Commands
Imports JalroVo.QdvMacros.VsPackage.Gui
Imports MsVsShell = Microsoft.VisualStudio.Shell
Imports MsVsShellInterop = Microsoft.VisualStudio.Shell.Interop


''' <summary>
''' Handles the Running Document Table (RDT) events of Visual Studio.
''' </summary>
Public Class RunningDocumentTableHandler
    Implements IVsRunningDocTableEvents3
    ''' <summary>
    ''' Obtained once in the constructor and shared by the advise calls, the document lookups and
    ''' the table enumeration.
    ''' </summary>
    Private rdt As IVsRunningDocumentTable
    ''' <summary>
    ''' Cookie returned by AdviseRunningDocTableEvents; the same value must be handed back to
    ''' UnadviseRunningDocTableEvents to stop callbacks.
    ''' </summary>
    Private rdtEventsCookie As UInteger
    ''' <summary>
    ''' Lets StopListeningRdtEvents unadvise only after a Start and only once, so calling Stop
    ''' again, or without a Start, does nothing.
    ''' </summary>
    Private rdtEventsCookieSet As Boolean = False

    ''' <summary>
    ''' Raised from OnBeforeSave with an empty EventArgs and no document cookie, so subscribers must
    ''' work out for themselves what is being saved.
    ''' </summary>
    Public Event BeforeDirtyFileInMacroSaved As EventHandler

    Public Sub New()
        rdt = CType(Package.GetGlobalService(GetType(SVsRunningDocumentTable)), IVsRunningDocumentTable)
    End Sub

    ''' <summary>
    ''' Must run before OnBeforeSave can be delivered to this instance; pair it with
    ''' StopListeningRdtEvents when shutting down.
    ''' </summary>
    Public Sub StartListeningRdtEvents()
        rdt.AdviseRunningDocTableEvents(Me, rdtEventsCookie)
        rdtEventsCookieSet = True
    End Sub

    Public Sub StopListeningRdtEvents()
        If rdtEventsCookieSet Then
            rdt.UnadviseRunningDocTableEvents(rdtEventsCookie)
            rdtEventsCookieSet = False
        End If
    End Sub

    ''' <summary>
    ''' Walks only the top-level Solution.Projects collection and returns the first project whose
    ''' QdvMacroId property is not Nothing. For example, with projects A (no property) and B
    ''' (property set), B is returned; if several have it, the earliest in enumeration order wins.
    ''' Returns Nothing when DTE is unavailable or no project matches. Shared so SolutionEvents can
    ''' use it too.
    ''' </summary>
    Public Shared Function GetQdvMacroProject() As EnvDTE.Project
        Dim dte As EnvDTE80.DTE2 = TryCast(Package.GetGlobalService(GetType(MsVsShellInterop.SDTE)), EnvDTE80.DTE2)
        If dte Is Nothing Then
            Return Nothing
        End If
        Dim qdvMacroProject As EnvDTE.Project = Nothing
        For Each p As EnvDTE.Project In dte.Solution.Projects
            If QdvCommandBase.GetProjectProperty(p, "QdvMacroId") IsNot Nothing Then
                qdvMacroProject = p
                Exit For
            End If
        Next
        Return qdvMacroProject
    End Function

    ''' <summary>
    ''' Checks whether the document with the specified cookie belongs to the specified project and is dirty.
    ''' </summary>
    ''' <param name="docCookie">Document cookie for the RDT.</param>
    ''' <param name="projectHier">The project hierarchy of the project of interest.</param>
    ''' <returns>True if the document belongs to the project and is dirty, false if not.</returns>
    Private Function DocumentBelongsToProjectAndIsDirty(docCookie As UInteger, projectHier As IVsHierarchy) As Boolean
        Try
            Dim pfFlags As UInteger
            Dim pdwReadLocks As UInteger
            Dim pdwEditLocks As UInteger
            Dim pbstrMkDocument As String = Nothing
            Dim pphier As IVsHierarchy = Nothing
            Dim pitemid As UInteger
            Dim ppunkDocData As IntPtr
            ' A successful GetDocumentInfo hands back a referenced doc data pointer. The inner
            ' Finally releases it on every exit path, including the early False return for a
            ' foreign document.
            If rdt.GetDocumentInfo(docCookie, pfFlags, pdwReadLocks, pdwEditLocks, pbstrMkDocument, pphier, pitemid, ppunkDocData) = VSConstants.S_OK Then
                Try
                    ' Membership is tested before dirtiness so that documents of other projects
                    ' are never probed for their persistence state.
                    If Not FileBelongsToProject(pphier, projectHier) Then
                        Return False
                    End If
                    Return IsDocumentDirty(ppunkDocData, pphier, pitemid)
                Finally
                    If ppunkDocData <> IntPtr.Zero Then
                        Marshal.Release(ppunkDocData)
                    End If
                End Try
            End If
        Catch ex As Exception
            ' Ignore exceptions - because we do not want to break the flow of Visual Studio.
        End Try
        ' Reached when the document info lookup does not return S_OK, or when anything above
        ' throws.
        Return False
    End Function

    ''' <summary>
    ''' Asks up to three sources in a fixed order, and the first one that answers successfully
    ''' decides the result. A probe that is missing, fails or throws falls through to the next. If
    ''' no source answers, the document counts as dirty.
    ''' </summary>
    Private Shared Function IsDocumentDirty(ppunkDocData As IntPtr, hierarchy As IVsHierarchy, itemId As UInteger) As Boolean
        ' A document is dirty if any of the following conditions is true:
        ' - The IVsPersistDocData.IsDocDataDirty method indicates the document is dirty.
        ' - The document does NOT support a PersistDocData object, but supports an IPersistFileFormat object and indicates the
        '   document is dirty. The casting to the IPersistFileFormat object works for a text document since the implementation for the
        '   .NET Editor package derives from StandardEditorFactory. It is necessary to check this indirectly because a PersistDocData may
        '   be associated with the document, even though it does not support the IVsPersistDocData interface (see the Implementation Notes in
        '   the Help topic Persistence for Untyped Files).
        '   IVsPersistDocData supports this for templates and other persistence files.
        ' - The document is a project file stored in a IVsPersistHierarchyItem object, but is not supported on the IVsPersistDocData
        '   object and the .NET Editor package does not implement IPersistFileFormat object.
        If ppunkDocData = IntPtr.Zero Then
            ' With no doc data there is nothing to probe, so the document is conservatively
            ' reported as dirty.
            Return True
        End If
        ' Wraps the raw pointer in a managed object for the interface casts below; releasing the
        ' raw pointer is still left to the caller's Finally.
        Dim objDocData As Object = Marshal.GetObjectForIUnknown(ppunkDocData)
        Dim pPersistDocData As IVsPersistDocData = TryCast(objDocData, IVsPersistDocData)
        ' Output value shared by all three probes; any non-zero value means dirty.
        Dim isDirty As Integer
        If pPersistDocData IsNot Nothing Then
            Try
                If ErrorHandler.Succeeded(pPersistDocData.IsDocDataDirty(isDirty)) Then
                    Return isDirty <> 0
                End If
            Catch
            End Try
        End If
        Dim pPersistFileFormat As IPersistFileFormat = TryCast(objDocData, IPersistFileFormat)
        If pPersistFileFormat IsNot Nothing Then
            Try
                If ErrorHandler.Succeeded(pPersistFileFormat.IsDirty(isDirty)) Then
                    Return isDirty <> 0
                End If
            Catch
            End Try
        End If
        If hierarchy IsNot Nothing Then
            Dim pPersistHierItem As IVsPersistHierarchyItem = TryCast(hierarchy, IVsPersistHierarchyItem)
            If pPersistHierItem IsNot Nothing Then
                Try
                    ' The hierarchy probe takes the item id and the original raw doc data pointer
                    ' rather than the managed wrapper.
                    If ErrorHandler.Succeeded(pPersistHierItem.IsItemDirty(itemId, ppunkDocData, isDirty)) Then
                        Return isDirty <> 0
                    End If
                Catch
                End Try
            End If
        End If
        ' Every probe was unavailable or failed, so the document is assumed dirty rather than risk
        ' missing unsaved changes.
        Return True
    End Function

    ''' <summary>
    ''' Returns False when no macro project exists. A Nothing hierarchy also gives False, because
    ''' GetAllDirtyFilesOfProject then returns an empty list.
    ''' </summary>
    Public Function IsAnyFileDirtyInMacroProject() As Boolean
        Dim macroProject = GetQdvMacroProject()
        If macroProject Is Nothing Then
            Return False
        End If
        Dim projectHier = QdvCommandBase.GetProjectHierarchy(macroProject)
        Return Me.GetAllDirtyFilesOfProject(projectHier).Count > 0
    End Function

    ''' <summary>
    ''' Collects the cookies of every table document that belongs to the project and is dirty. It
    ''' reads the enumerator in batches, so 300 open documents come back as 256, then 44, then 0,
    ''' and the zero ends the loop.
    ''' </summary>
    Private Function GetAllDirtyFilesOfProject(projectHier As IVsHierarchy) As List(Of UInteger)
        Dim dirtyFiles As New List(Of UInteger)()
        If projectHier Is Nothing Then
            Return dirtyFiles
        End If
        Try
            Dim ppenum As IEnumRunningDocuments = Nothing
            If Not ErrorHandler.Succeeded(rdt.GetRunningDocumentsEnum(ppenum)) Then
                Return dirtyFiles
            End If
            ' Buffer of 256 cookies, because VB array bounds are inclusive (0 to 255).
            Dim rgelt As UInteger() = New UInteger(255) {}
            Dim pceltFetched As UInteger
            ' Succeeded also accepts S_FALSE, which the enumerator returns when it fetches fewer
            ' items than requested. The fetched count of zero is therefore what actually ends the
            ' loop.
            While ErrorHandler.Succeeded(ppenum.Next(CType(rgelt.Length, UInteger), rgelt, pceltFetched))
                If pceltFetched = 0 Then
                    Exit While
                End If
                For i As Integer = 0 To CInt(pceltFetched) - 1
                    Dim docCookie As UInteger = rgelt(i)
                    If DocumentBelongsToProjectAndIsDirty(docCookie, projectHier) Then
                        dirtyFiles.Add(docCookie)
                    End If
                Next
            End While
        Catch ex As Exception
            ' Ignore exceptions - because we do not want to break the flow of Visual Studio.
        End Try
        Return dirtyFiles
    End Function

    ''' <summary>
    ''' A file belongs to the project only if the hierarchy recorded for it in the table is the same
    ''' object as the project's hierarchy. A Nothing on either side means False.
    ''' </summary>
    Private Shared Function FileBelongsToProject(fileHier As IVsHierarchy, projectHier As IVsHierarchy) As Boolean
        If fileHier Is Nothing OrElse projectHier Is Nothing Then
            Return False
        End If
        Return fileHier Is projectHier
    End Function

    ''' <summary>
    ''' Resolves the macro project again on every save, so it follows whichever solution is
    ''' currently open. It always returns S_OK, so this handler never blocks a save.
    ''' </summary>
    Public Function OnBeforeSave(docCookie As UInteger) As Integer Implements IVsRunningDocTableEvents3.OnBeforeSave
        Try
            Dim macroProject = GetQdvMacroProject()
            If macroProject Is Nothing Then
                Return VSConstants.S_OK
            End If
            Dim projectHier = QdvCommandBase.GetProjectHierarchy(macroProject)
            If projectHier IsNot Nothing Then
                ' A document that is saved while not dirty does not raise the event.
                If Me.DocumentBelongsToProjectAndIsDirty(docCookie, projectHier) Then
                    RaiseEvent BeforeDirtyFileInMacroSaved(Me, New EventArgs())
                End If
            End If
        Catch ex As Exception
            ' Ignore exceptions - because we do not want to break the flow of Visual Studio.
        End Try
        Return VSConstants.S_OK
    End Function

#Region "IVsRunningDocTableEvents Members"

    ''' <summary>
    ''' IVsRunningDocTableEvents3 requires every member of IVsRunningDocTableEvents and
    ''' IVsRunningDocTableEvents2 as well. All of these callbacks do nothing and return S_OK. The
    ''' suffixed names (1, 2) give each implementation a distinct method name for the identically
    ''' named interface members.
    ''' </summary>
    Public Function OnAfterAttributeChange(docCookie As UInteger, grfAttribs As UInteger) As Integer Implements IVsRunningDocTableEvents.OnAfterAttributeChange
        Return VSConstants.S_OK
    End Function

    Public Function OnAfterDocumentWindowHide(docCookie As UInteger, pFrame As IVsWindowFrame) As Integer Implements IVsRunningDocTableEvents.OnAfterDocumentWindowHide
        Return VSConstants.S_OK
    End Function

    Public Function OnAfterFirstDocumentLock(docCookie As UInteger, dwRDTLockType As UInteger, dwReadLocksRemaining As UInteger, dwEditLocksRemaining As UInteger) As Integer Implements IVsRunningDocTableEvents.OnAfterFirstDocumentLock
        Return VSConstants.S_OK
    End Function

    Public Function OnAfterSave(docCookie As UInteger) As Integer Implements IVsRunningDocTableEvents.OnAfterSave
        ' Do nothing
        Return VSConstants.S_OK
    End Function

    Public Function OnBeforeDocumentWindowShow(docCookie As UInteger, fFirstShow As Integer, pFrame As IVsWindowFrame) As Integer Implements IVsRunningDocTableEvents.OnBeforeDocumentWindowShow
        Return VSConstants.S_OK
    End Function

    Public Function OnBeforeLastDocumentUnlock(docCookie As UInteger, dwRDTLockType As UInteger, dwReadLocksRemaining As UInteger, dwEditLocksRemaining As UInteger) As Integer Implements IVsRunningDocTableEvents.OnBeforeLastDocumentUnlock
        Return VSConstants.S_OK
    End Function

#End Region

#Region "IVsRunningDocTableEvents2 Members"

    Public Function OnAfterAttributeChange1(docCookie As UInteger, grfAttribs As UInteger) As Integer Implements IVsRunningDocTableEvents2.OnAfterAttributeChange
        Return VSConstants.S_OK
    End Function

    Public Function OnAfterAttributeChangeEx(docCookie As UInteger, grfAttribs As UInteger, pHierOld As IVsHierarchy, itemidOld As UInteger, pszMkDocumentOld As String, pHierNew As IVsHierarchy, itemidNew As UInteger,
        pszMkDocumentNew As String) As Integer Implements IVsRunningDocTableEvents2.OnAfterAttributeChangeEx
        Return VSConstants.S_OK
    End Function

    Public Function OnAfterDocumentWindowHide1(docCookie As UInteger, pFrame As IVsWindowFrame) As Integer Implements IVsRunningDocTableEvents2.OnAfterDocumentWindowHide
        Return VSConstants.S_OK
    End Function

    Public Function OnAfterFirstDocumentLock1(docCookie As UInteger, dwRDTLockType As UInteger, dwReadLocksRemaining As UInteger, dwEditLocksRemaining As UInteger) As Integer Implements IVsRunningDocTableEvents2.OnAfterFirstDocumentLock
        Return VSConstants.S_OK
    End Function

    Public Function OnAfterSave1(docCookie As UInteger) As Integer Implements IVsRunningDocTableEvents2.OnAfterSave
        Return VSConstants.S_OK
    End Function

    Public Function OnBeforeDocumentWindowShow1(docCookie As UInteger, fFirstShow As Integer, pFrame As IVsWindowFrame) As Integer Implements IVsRunningDocTableEvents2.OnBeforeDocumentWindowShow
        Return VSConstants.S_OK
    End Function

    Public Function OnBeforeLastDocumentUnlock1(docCookie As UInteger, dwRDTLockType As UInteger, dwReadLocksRemaining As UInteger, dwEditLocksRemaining As UInteger) As Integer Implements IVsRunningDocTableEvents2.OnBeforeLastDocumentUnlock
        Return VSConstants.S_OK
    End Function

#End Region

#Region "IVsRunningDocTableEvents3 Members"

    Public Function OnAfterAttributeChange2(docCookie As UInteger, grfAttribs As UInteger) As Integer Implements IVsRunningDocTableEvents3.OnAfterAttributeChange
        Return VSConstants.S_OK
    End Function

    Public Function OnAfterAttributeChangeEx1(docCookie As UInteger, grfAttribs As UInteger, pHierOld As IVsHierarchy, itemidOld As UInteger, pszMkDocumentOld As String, pHierNew As IVsHierarchy, itemidNew As UInteger,
        pszMkDocumentNew As String) As Integer Implements IVsRunningDocTableEvents3.OnAfterAttributeChangeEx
        Return VSConstants.S_OK
    End Function

    Public Function OnAfterDocumentWindowHide2(docCookie As UInteger, pFrame As IVsWindowFrame) As Integer Implements IVsRunningDocTableEvents3.OnAfterDocumentWindowHide
        Return VSConstants.S_OK
    End Function

    Public Function OnAfterFirstDocumentLock2(docCookie As UInteger, dwRDTLockType As UInteger, dwReadLocksRemaining As UInteger, dwEditLocksRemaining As UInteger) As Integer Implements IVsRunningDocTableEvents3.OnAfterFirstDocumentLock
        Return VSConstants.S_OK
    End Function

    Public Function OnAfterSave2(docCookie As UInteger) As Integer Implements IVsRunningDocTableEvents3.OnAfterSave
        Return VSConstants.S_OK
    End Function

    Public Function OnBeforeDocumentWindowShow2(docCookie As UInteger, fFirstShow As Integer, pFrame As IVsWindowFrame) As Integer Implements IVsRunningDocTableEvents3.OnBeforeDocumentWindowShow
        Return VSConstants.S_OK
    End Function

    Public Function OnBeforeLastDocumentUnlock2(docCookie As UInteger, dwRDTLockType As UInteger, dwReadLocksRemaining As UInteger, dwEditLocksRemaining As UInteger) As Integer Implements IVsRunningDocTableEvents3.OnBeforeLastDocumentUnlock
        Return VSConstants.S_OK
    End Function

#End Region
End Class


    ''' <summary>
    ''' Solution-event sink that keeps the owning package so it can reach the package's menu command
    ''' service when saving to QDV.
    ''' </summary>
    Friend Class SolutionEvents
    Implements IVsSolutionEvents

    ''' <summary>
    ''' Used only as a service provider to look up IMenuCommandService in OnQueryCloseProject.
    ''' </summary>
    Private ownerPackage As Package
    Private solution As IVsSolution
    ''' <summary>
    ''' Cookie from AdviseSolutionEvents; it must be returned to UnadviseSolutionEvents.
    ''' </summary>
    Private solutionEventsCookie As UInteger
    ''' <summary>
    ''' Makes StopListeningSolutionEvents a no-op before a Start or after an earlier Stop.
    ''' </summary>
    Private solutionEventsCookieSet As Boolean = False

    Public Sub New(pkg As Package)
        ownerPackage = pkg
        solution = CType(Package.GetGlobalService(GetType(SVsSolution)), IVsSolution)
    End Sub

    Public Sub StartListeningSolutionEvents()
        solution.AdviseSolutionEvents(Me, solutionEventsCookie)
        solutionEventsCookieSet = True
    End Sub

    Public Sub StopListeningSolutionEvents()
        If solutionEventsCookieSet Then
            solution.UnadviseSolutionEvents(solutionEventsCookie)
            solutionEventsCookieSet = False
        End If
    End Sub

    ''' <summary>
    ''' Reacts only when the hierarchy being closed is the macro project's own hierarchy. Cancel
    ''' sets pfCancel to veto the close. Yes invokes the save command and then lets the close
    ''' continue. No lets the close continue without saving.
    ''' </summary>
    Public Function OnQueryCloseProject(pHierarchy As IVsHierarchy, fRemoving As Integer, ByRef pfCancel As Integer) As Integer Implements IVsSolutionEvents.OnQueryCloseProject
        Dim macroProject = RunningDocumentTableHandler.GetQdvMacroProject()
        If macroProject Is Nothing Then
            Return VSConstants.S_OK
        End If
        If QdvCommandBase.GetProjectHierarchy(macroProject) Is pHierarchy Then
            Dim connectorClient = QdvConnectorClient.GetConnectorClient()
            ' Unsaved state comes from the connector client, not from the running document table,
            ' so the prompt covers macro changes even when every file has been saved to disk.
            If connectorClient.IsMacroDirty Then
                ' The message embeds the project name and a blank line between its two sentences,
                ' made by repeating vbCrLf through the {1} placeholder.
                Dim answer As DialogResult = Dialogs.ShowMessageBox(String.Format("The {0} project was modified and it was not saved in QDV.{1}{1}Do you want to save it to QDV?", macroProject.Name, vbCrLf), "Save macro to QDV?", MessageBoxButtons.YesNoCancel,
                          MessageBoxIcon.Question)
                If answer = DialogResult.Cancel Then
                    ' Any non-zero value vetoes the close; returning S_OK still reports that the
                    ' query itself succeeded.
                    pfCancel = 1
                    Return VSConstants.S_OK
                End If
                If answer = DialogResult.Yes Then
                    Try
                        ' Invokes the save-macro command of the package command set. Answering No skips
                        ' this and the close proceeds without it.
                        Dim commandId As New System.ComponentModel.Design.CommandID(Guids.guidQDV_MacrosVsPackageCmdSet, PkgCmdID.CMDID_SAVE_MACRO_TO_QDV)
                        ' If the service is not an OleMenuCommandService, the TryCast yields
                        ' Nothing and the next call throws inside the Try. That exception is
                        ' ignored and the close goes ahead unsaved.
                        Dim menuCommandService = TryCast(CType(ownerPackage, IServiceProvider).GetService(GetType(System.ComponentModel.Design.IMenuCommandService)), MsVsShell.OleMenuCommandService)
                        menuCommandService.GlobalInvoke(commandId)
                    Catch ex As Exception
                        ' Ignore exceptions - because we do not want to break the flow of Visual Studio.
                    End Try
                End If
            End If
        End If
        Return VSConstants.S_OK
    End Function

    ''' <summary>
    ''' The remaining solution callbacks do nothing and return S_OK. OnQueryCloseSolution and
    ''' OnQueryUnloadProject leave pfCancel untouched, so they never veto.
    ''' </summary>
    Public Function OnBeforeCloseProject(pHierarchy As IVsHierarchy, fRemoved As Integer) As Integer Implements IVsSolutionEvents.OnBeforeCloseProject
        Return VSConstants.S_OK
    End Function

    Public Function OnAfterCloseSolution(pUnkReserved As Object) As Integer Implements IVsSolutionEvents.OnAfterCloseSolution
        Return VSConstants.S_OK
    End Function

    Public Function OnAfterLoadProject(pStubHierarchy As IVsHierarchy, pRealHierarchy As IVsHierarchy) As Integer Implements IVsSolutionEvents.OnAfterLoadProject
        Return VSConstants.S_OK
    End Function

    Public Function OnAfterOpenProject(pHierarchy As IVsHierarchy, fAdded As Integer) As Integer Implements IVsSolutionEvents.OnAfterOpenProject
        Return VSConstants.S_OK
    End Function

    Public Function OnAfterOpenSolution(pUnkReserved As Object, fNewSolution As Integer) As Integer Implements IVsSolutionEvents.OnAfterOpenSolution
        Return VSConstants.S_OK
    End Function

    Public Function OnBeforeCloseSolution(pUnkReserved As Object) As Integer Implements IVsSolutionEvents.OnBeforeCloseSolution
        Return VSConstants.S_OK
    End Function

    Public Function OnBeforeUnloadProject(pRealHierarchy As IVsHierarchy, pStubHierarchy As IVsHierarchy) As Integer Implements IVsSolutionEvents.OnBeforeUnloadProject
        Return VSConstants.S_OK
    End Function

    Public Function OnQueryCloseSolution(pUnkReserved As Object, ByRef pfCancel As Integer) As Integer Implements IVsSolutionEvents.OnQueryCloseSolution
        Return VSConstants.S_OK
    End Function

    Public Function OnQueryUnloadProject(pRealHierarchy As IVsHierarchy, ByRef pfCancel As Integer) As Integer Implements IVsSolutionEvents.OnQueryUnloadProject
        Return VSConstants.S_OK
    End Function
End Class
