' Menu command that opens a compiled help file stored in the same folder as the executable of the
' connected process. Before the menu is shown, the command is made available only when the active
' project is a macro project and a connector client exists. If either check throws, the command is
' hidden. On execution, the process id held by the connector client is resolved to an executable
' path through a WMI query on Win32_Process. The help file name is joined to that folder and
' opened through the shell. A missing file shows an error box, and any other exception is written
' to the General output pane.
Imports System.Windows.Forms
Imports EnvDTE
Imports EnvDTE80
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop
Imports System.ComponentModel.Design
Imports System.Linq
Imports JalroVo.QdvMacros.VsPackage.Gui

Namespace Commands
    Friend Class ShowQdvApiCommand
        Inherits QdvCommandBase

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ShowQdvApiCommand"/> class.
        ''' Adds our command handlers for menu (commands must exist in the command table file)
        ''' </summary>
        ''' <param name="pkg">The pkg.</param>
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
                Return PkgCmdID.CMDID_SHOW_QDV_API
            End Get
        End Property

        Protected Overrides Sub OnBeforeQueryStatus(command As OleMenuCommand, inValue As Object, ByRef outValue As Object)
            Dim isCommandSupported As Boolean = False
            Try
                Dim connectorClient As QdvConnectorClient = QdvConnectorClient.GetConnectorClient()
                ' Both conditions must hold, and the flag stays False if either GetConnectorClient
                ' or IsActiveProjectQdvMacro throws.
                isCommandSupported = IsActiveProjectQdvMacro() AndAlso connectorClient IsNot Nothing

            Catch ex As Exception
            End Try

            ' All three flags take one value, so the command is either fully usable or hidden and
            ' unsupported, never visible but greyed out.
            command.Enabled = isCommandSupported
            command.Visible = isCommandSupported
            command.Supported = isCommandSupported
        End Sub

        Protected Overrides Sub OnExecute(command As OleMenuCommand, inValue As Object, ByRef outValue As Object)
            Dim dte As DTE2 = TryCast(Package.GetGlobalService(GetType(SDTE)), DTE2)
            If dte Is Nothing Then Return
            Try
                ' GetConnectorClient can return Nothing, in which case reading QdvProcessId throws
                ' and the outer Catch logs it. For example, an executable at C:\App\run.exe yields
                ' the folder C:\App, and the help file is looked up as C:\App\ followed by the
                ' file name.
                Dim qdvPath As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(GetProcessPath(QdvConnectorClient.GetConnectorClient().QdvProcessId)), "Quick Devis .NET.chm")
                If System.IO.File.Exists(qdvPath) Then
                    ' Passing a document path makes the shell open it with the viewer associated
                    ' with the .chm extension.
                    System.Diagnostics.Process.Start(qdvPath)
                Else
                    Dialogs.ShowMessageBox("Missing chm file. Please reinstall QDV!", "Cannot show QDV API", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Catch ex As Exception
                Try
                    Gui.OutputWindow.WriteToGeneralOutputPane("Error showing the QDV API: " + ex.ToString())
                Catch
                    ' ignored
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' Gets the full path to the executable corresponding to the input process id.
        ''' </summary>
        ''' <param name="processId">The process id.</param>
        ''' <returns>The ExecutablePath string.</returns>
        ''' <remarks>See http://stackoverflow.com/questions/9501771/how-to-avoid-pinvoke-when-searching-hidden-windows </remarks>
        Private Shared Function GetProcessPath(processId As Integer) As String
            Dim processPath As String = ""
            Try
                ' processId is an Integer, so the concatenation can only put a numeric literal
                ' into the WQL filter.
                Dim query = "SELECT ExecutablePath FROM Win32_Process WHERE ProcessId = " & processId
                Using searcher = New Management.ManagementObjectSearcher(query)
                    Using results = searcher.[Get]()
                        ' First throws when no process has that id, for example after the process
                        ' exits, and the exception reaches OnExecute's handler.
                        processPath = results.Cast(Of Management.ManagementObject)().[Select](Function(mo) mo("ExecutablePath")).First().ToString()
                    End Using
                End Using
            Catch ex As Exception
                Throw
            End Try
            Return processPath
        End Function

    End Class
End Namespace
