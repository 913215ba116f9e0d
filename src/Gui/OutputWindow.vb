' Writes one line of text to the General pane of the output window and activates that pane,
' creating the pane first when it cannot be found. If the output window service is unavailable, or
' the pane still cannot be obtained after creation, the message is dropped without an error.
Imports System.Windows.Forms
Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop

Namespace Gui
    Friend Class OutputWindow

        ''' <summary>
        ''' Writes to VS output window, General pane.
        ''' </summary>
        ''' <param name="message">The message to write.</param>
        Public Shared Sub WriteToGeneralOutputPane(message As String)
            Dim outputWindowService As IVsOutputWindow = TryCast(Package.GetGlobalService(GetType(SVsOutputWindow)), IVsOutputWindow)
            If outputWindowService IsNot Nothing Then
                Dim paneGuid As Guid = VSConstants.GUID_OutWindowGeneralPane
                Dim pane As IVsOutputWindowPane = Nothing

                If ErrorHandler.Failed(outputWindowService.GetPane(paneGuid, pane)) OrElse pane Is Nothing Then
                    ' The arguments 1 and 0 create the pane visible, and mean it is not cleared
                    ' when a solution closes.
                    outputWindowService.CreatePane(paneGuid, "General", 1, 0)
                    If ErrorHandler.Failed(outputWindowService.GetPane(paneGuid, pane)) OrElse pane Is Nothing Then
                        Return
                    End If
                End If

                ' Adding a newline keeps successive messages on separate lines.
                message += Environment.NewLine
                pane.Activate()
                ErrorHandler.Failed(pane.OutputString(message))
            End If
        End Sub
    End Class
End Namespace
