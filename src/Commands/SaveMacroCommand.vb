Imports Microsoft.VisualStudio.Shell

Namespace Commands
    ''' <summary>
    ''' Menu command that saves the macro project's changed files and saves the macro to QDV
    ''' without compiling it; SolutionEvents invokes it by its id when the macro project closes.
    ''' </summary>
    Friend Class SaveMacroCommand
        Inherits CompileAndSaveMacroCommand

        Protected Friend Sub New(pkg As Package)
            MyBase.New(pkg)
        End Sub

        Public Overrides ReadOnly Property Id As Integer
            Get
                Return PkgCmdID.CMDID_SAVE_MACRO_TO_QDV
            End Get
        End Property

        Protected Overrides Sub SendToQdv(connectorClient As QdvConnectorClient, projectFile As String)
            connectorClient.SaveMacroInQdv(projectFile)
        End Sub
    End Class
End Namespace
