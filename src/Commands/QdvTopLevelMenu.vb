Imports Microsoft.VisualStudio.Shell

Namespace Commands
    ''' <summary>
    ''' The QDV top-level menu: registered as a command only so that the availability rule of
    ''' QdvCommandBase shows it for the macro project alone.
    ''' </summary>
    Friend Class QdvTopLevelMenu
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
                Return PkgCmdID.ID_QdvTopLevelMenu
            End Get
        End Property

        Protected Overrides Sub OnExecute(command As OleMenuCommand, inValue As Object, ByRef outValue As Object)
        End Sub
    End Class
End Namespace
