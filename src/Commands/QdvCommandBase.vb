Imports EnvDTE80
Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop

Namespace Commands
    ''' <summary>
    ''' Base of the QDV commands: they are available only while the active project is the QDV
    ''' macro project and a connector client exists.
    ''' </summary>
    Friend MustInherit Class QdvCommandBase
        Inherits VsCommandHandlerBase

        Protected Friend Sub New(pkg As Package)
            MyBase.New(pkg)
        End Sub

        Protected Overrides Sub OnBeforeQueryStatus(command As OleMenuCommand, inValue As Object, ByRef outValue As Object)
            Dim isCommandSupported As Boolean = False
            Try
                Dim connectorClient As QdvConnectorClient = QdvConnectorClient.GetConnectorClient()
                isCommandSupported = IsActiveProjectQdvMacro() AndAlso connectorClient IsNot Nothing
            Catch ex As Exception
            End Try

            command.Enabled = isCommandSupported
            command.Visible = isCommandSupported
            command.Supported = isCommandSupported
        End Sub

        ''' <summary>
        ''' True when the first of the active solution projects has the QdvMacroId property.
        ''' </summary>
        Protected Function IsActiveProjectQdvMacro() As Boolean
            Dim dte As DTE2 = TryCast(Package.GetGlobalService(GetType(SDTE)), DTE2)
            If dte Is Nothing Then Return False
            Dim activeProjects As Array = TryCast(dte.ActiveSolutionProjects, Array)
            If activeProjects Is Nothing OrElse activeProjects.Length = 0 Then Return False
            Return GetProjectProperty(TryCast(activeProjects.GetValue(0), EnvDTE.Project), "QdvMacroId") IsNot Nothing
        End Function

        ''' <summary>
        ''' The hierarchy that the solution holds for the project, or Nothing when there is none.
        ''' </summary>
        Public Shared Function GetProjectHierarchy(project As EnvDTE.Project) As IVsHierarchy
            Dim solution As IVsSolution = TryCast(Package.GetGlobalService(GetType(SVsSolution)), IVsSolution)
            If solution Is Nothing OrElse project Is Nothing Then Return Nothing
            Dim hierarchy As IVsHierarchy = Nothing
            If ErrorHandler.Failed(solution.GetProjectOfUniqueName(project.UniqueName, hierarchy)) Then Return Nothing
            Return hierarchy
        End Function

        ''' <summary>
        ''' The value of an MSBuild property of the project file, or Nothing when the project has
        ''' no hierarchy or the property is missing or empty.
        ''' </summary>
        Public Shared Function GetProjectProperty(project As EnvDTE.Project, propertyName As String) As Object
            Dim storage As IVsBuildPropertyStorage = TryCast(GetProjectHierarchy(project), IVsBuildPropertyStorage)
            If storage Is Nothing Then Return Nothing
            Dim value As String = Nothing
            If ErrorHandler.Failed(storage.GetPropertyValue(propertyName, String.Empty, CUInt(_PersistStorageType.PST_PROJECT_FILE), value)) OrElse
                String.IsNullOrEmpty(value) Then
                Return Nothing
            End If
            Return value
        End Function
    End Class
End Namespace
