Imports System.Windows.Forms
Imports EnvDTE
Imports EnvDTE80
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop
Imports System.ComponentModel.Design
Imports JalroVo.QdvMacros.VsPackage.Gui

Namespace Commands
    ''' <summary>
    ''' Menu command that opens the spreadsheet library's online reference.
    ''' </summary>
    Friend Class ShowSpreadSheetGearApiCommand
        Inherits QdvCommandBase

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ShowSpreadSheetGearApiCommand"/> class.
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
                ' This id sits next to the help command's in the same command set; the two ids must
                ' not collide.
                Return PkgCmdID.CMDID_SHOW_SPREADSHEETGEAR_API
            End Get
        End Property

        ''' <summary>
        ''' Uses the same availability rule as the help command, although opening the page does not
        ''' use the connector.
        ''' </summary>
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

        Protected Overrides Sub OnExecute(command As OleMenuCommand, inValue As Object, ByRef outValue As Object)
            Dim dte As DTE2 = TryCast(Package.GetGlobalService(GetType(SDTE)), DTE2)
            If dte Is Nothing Then Return
            Try
                ' Process.Start hands the URL to the shell's default handler; failures, such as no
                ' associated browser, go to the output pane.
                System.Diagnostics.Process.Start("https://www.spreadsheetgear.com/support/help/spreadsheetgear.net.8.0/")
            Catch ex As Exception
                Try
                    Gui.OutputWindow.WriteToGeneralOutputPane("Error showing the SpreadSheet Gear API: " + ex.ToString())
                Catch
                    ' ignored
                End Try
            End Try
        End Sub

    End Class
End Namespace
