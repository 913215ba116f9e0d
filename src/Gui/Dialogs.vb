Imports System.Windows.Forms
Imports EnvDTE80
Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop

Namespace Gui
    Friend Class Dialogs

        ''' <summary>
        ''' A Windows Forms message box owned by the Visual Studio main window, or unowned when
        ''' DTE is not available.
        ''' </summary>
        Public Shared Function ShowMessageBox(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            Dim dte As DTE2 = TryCast(Package.GetGlobalService(GetType(SDTE)), DTE2)
            If dte Is Nothing Then
                Return MessageBox.Show(text, caption, buttons, icon)
            End If
            Return MessageBox.Show(New WinWrapper(dte), text, caption, buttons, icon)
        End Function

        ''' <summary>
        ''' The shell's own message box; returns the button pressed.
        ''' </summary>
        Public Shared Function ShowVsMessageBox(title As String, message As String, helpFile As String, button As OLEMSGBUTTON, defaultButton As OLEMSGDEFBUTTON, icon As OLEMSGICON) As Integer
            Dim uiShell As IVsUIShell = CType(Package.GetGlobalService(GetType(SVsUIShell)), IVsUIShell)
            Dim clsid As Guid = Guid.Empty
            Dim result As Integer
            ErrorHandler.ThrowOnFailure(uiShell.ShowMessageBox(0, clsid, title, message, helpFile, 0, button, defaultButton, icon, 0, result))
            Return result
        End Function
    End Class
End Namespace
