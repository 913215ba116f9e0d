Imports System.Reflection
Imports Microsoft.VisualStudio.Shell

Namespace Commands
    ''' <summary>
    ''' Creates the package's command handlers and keeps them alive; each handler adds its own
    ''' OleMenuCommand to the package's menu command service when it is constructed.
    ''' </summary>
    Friend Class CommandSet

        Private ReadOnly mPackage As Package
        Private ReadOnly mCommands As New List(Of VsCommandHandlerBase)()

        Public Sub New(pkg As Package)
            mPackage = pkg
        End Sub

        ''' <summary>
        ''' The command classes have Protected Friend constructors, so they are created through
        ''' reflection with the package as the only argument.
        ''' </summary>
        Public Sub RegisterCommand(Of T As VsCommandHandlerBase)()
            Dim command As Object = Activator.CreateInstance(GetType(T), BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic,
                                                             Nothing, New Object() {mPackage}, Nothing)
            mCommands.Add(DirectCast(command, VsCommandHandlerBase))
        End Sub
    End Class
End Namespace
