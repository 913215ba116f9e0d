Imports EnvDTE
Imports EnvDTE80
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop

Namespace Commands
    ''' <summary>
    ''' Menu command that builds the macro project and runs the compiled macro in QDV with the
    ''' debugger attached.
    ''' </summary>
    Friend Class RunMacroCommand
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
                Return PkgCmdID.CMDID_RUN_QDV_MACRO
            End Get
        End Property

        ''' <summary>
        ''' Finds the macro project itself instead of trusting the active project, builds it,
        ''' derives the path of its compiled assembly and asks QDV to run it. Any exception along
        ''' the way lands in the Catch and is written to the general output pane.
        ''' </summary>
        Protected Overrides Sub OnExecute(command As OleMenuCommand, inValue As Object, ByRef outValue As Object)
            Dim dte As DTE2 = TryCast(Package.GetGlobalService(GetType(SDTE)), DTE2)
            If dte Is Nothing Then Return
            Try
                Dim macroProject As Project = RunningDocumentTableHandler.GetQdvMacroProject()
                If macroProject Is Nothing Then Return
                ' Builds and waits; LastBuildInfo counts the projects that failed to build.
                Dim solutionBuild As SolutionBuild = dte.Solution.SolutionBuild
                ' The third argument waits for the build to finish, so LastBuildInfo on the next
                ' line describes this build and not an earlier one.
                solutionBuild.BuildProject(solutionBuild.ActiveConfiguration.Name, macroProject.UniqueName, True)
                If solutionBuild.LastBuildInfo <> 0 Then Return

                ' OutputPath comes from the active configuration and is joined to the project
                ' folder. For C:\M\Macro.vbproj, bin\Debug\ and Macro.dll, the result is
                ' C:\M\bin\Debug\Macro.dll. An absolute OutputPath makes Path.Combine drop the
                ' project folder.
                Dim outputPath As String = macroProject.ConfigurationManager.ActiveConfiguration.Properties.Item("OutputPath").Value.ToString()
                Dim outputFileName As String = macroProject.Properties.Item("OutputFileName").Value.ToString()
                Dim compiledAssemblyPath As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(macroProject.FullName), outputPath, outputFileName)

                ' The debugger is detached again when QDV calls RunCompiledMacroCompleted back.
                Dim connectorClient As QdvConnectorClient = QdvConnectorClient.GetConnectorClient()
                ' Attaching comes first so that the debugger is in place before QDV starts the
                ' macro's code.
                connectorClient.AttachDebuggerToQdv()
                connectorClient.RunMacroInQdv(compiledAssemblyPath)
            Catch ex As Exception
                Try
                    Gui.OutputWindow.WriteToGeneralOutputPane("Error running the QDV macro: " + ex.ToString())
                Catch
                    ' ignored
                End Try
            End Try
        End Sub

    End Class
End Namespace
