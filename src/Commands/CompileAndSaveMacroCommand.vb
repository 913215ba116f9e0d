Imports EnvDTE
Imports EnvDTE80
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop

Namespace Commands
    ''' <summary>
    ''' Menu command that saves the macro project's changed files and has QDV compile and save
    ''' the macro.
    ''' </summary>
    Friend Class CompileAndSaveMacroCommand
        Inherits QdvCommandBase

        Protected Friend Sub New(pkg As Package)
            MyBase.New(pkg)
        End Sub

        Public Overrides ReadOnly Property Guid As Guid
            Get
                Return Guids.guidQDV_MacrosVsPackageCmdSet
            End Get
        End Property

        Public Overrides ReadOnly Property Id As Integer
            Get
                Return PkgCmdID.CMDID_SAVE_COMPILE_MACRO_TO_QDV
            End Get
        End Property

        ''' <summary>
        ''' The connector call that hands the saved project file to QDV.
        ''' </summary>
        Protected Overridable Sub SendToQdv(connectorClient As QdvConnectorClient, projectFile As String)
            connectorClient.SaveAndCompileMacroInQdv(projectFile)
        End Sub

        ''' <summary>
        ''' Acts on the macro project, not on the active one, since SolutionEvents invokes the save
        ''' while the macro project closes.
        ''' </summary>
        Protected Overrides Sub OnExecute(command As OleMenuCommand, inValue As Object, ByRef outValue As Object)
            Dim dte As DTE2 = TryCast(Package.GetGlobalService(GetType(SDTE)), DTE2)
            If dte Is Nothing Then Return
            Try
                Dim macroProject As Project = RunningDocumentTableHandler.GetQdvMacroProject()
                If macroProject Is Nothing Then Return
                ' QDV reads the files from disk, so they are saved first; saving a dirty macro file
                ' raises BeforeDirtyFileInMacroSaved, whose flag SendToQdv then clears.
                For Each document As Document In dte.Documents
                    If Not document.Saved AndAlso document.ProjectItem IsNot Nothing AndAlso
                        document.ProjectItem.ContainingProject.UniqueName = macroProject.UniqueName Then
                        document.Save()
                    End If
                Next
                If Not macroProject.Saved Then macroProject.Save()

                SendToQdv(QdvConnectorClient.GetConnectorClient(), macroProject.FullName)
            Catch ex As Exception
                Try
                    Gui.OutputWindow.WriteToGeneralOutputPane("Error saving the macro to QDV: " + ex.ToString())
                Catch
                    ' ignored
                End Try
            End Try
        End Sub

    End Class
End Namespace
