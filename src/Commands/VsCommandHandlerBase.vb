Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop

Namespace Commands
    ''' <summary>
    ''' Base class for all VS Command Handlers. Remove the code you don't need.
    ''' </summary>
    Friend MustInherit Class VsCommandHandlerBase

        Private ReadOnly mPackage As Package

        ''' <summary>
        ''' Guid and Id are read by the base constructor before derived fields are initialized, so
        ''' overrides must return constants.
        ''' </summary>
        Public MustOverride ReadOnly Property Guid As Guid
        Public MustOverride ReadOnly Property Id As Integer

        Public ReadOnly Property Package As Package
            Get
                Return mPackage
            End Get
        End Property

        ''' <summary>
        ''' Also read during construction, so an override must not depend on derived fields.
        ''' </summary>
        Public Overridable ReadOnly Property ParametersDescription As String
            Get
                Return String.Empty
            End Get
        End Property

        Protected Friend Sub New(pkg As Package)
            mPackage = pkg
            ' If the package offers no OleMenuCommandService, the command is silently not
            ' registered.
            Dim mcs As OleMenuCommandService = TryCast(DirectCast(pkg, IServiceProvider).GetService(GetType(System.ComponentModel.Design.IMenuCommandService)), OleMenuCommandService)
            If mcs IsNot Nothing Then
                ' This Guid and Id pair must match an entry in the command table, or the menu item
                ' never shows.
                Dim menuCommandId As New CommandID(Guid, Id)
                Dim menuItem As New OleMenuCommand(AddressOf ExecuteCommandCallback, menuCommandId)
                ' The status handler runs each time the menu is displayed, so visibility is
                ' re-evaluated every time.
                AddHandler menuItem.BeforeQueryStatus, AddressOf BeforeQueryStatusCallback
                menuItem.ParametersDescription = ParametersDescription
                mcs.AddCommand(menuItem)
            End If
        End Sub

        ''' <summary>
        ''' This function is the callback used to execute a command when the a menu item is clicked.
        ''' This function sets up the inputs and calls the commands OnExecute function
        ''' </summary>
        Private Sub ExecuteCommandCallback(sender As Object, e As EventArgs)
            Dim Command As OleMenuCommand = TryCast(sender, OleMenuCommand)
            If Command IsNot Nothing Then
                'Create vars to handle the in and out values based on the system call
                Dim inVal As Object = Nothing
                Dim outVal As Object = Nothing
                ' outValNative is a sentinel: outVal starts as this object only when the caller
                ' supplied an out buffer, so a handler that leaves it untouched writes nothing
                ' back.
                Dim outValNative As Object = New Object
                Dim cmdEventArgs As OleMenuCmdEventArgs = Nothing
                cmdEventArgs = TryCast(e, OleMenuCmdEventArgs)
                If (cmdEventArgs IsNot Nothing) Then
                    'Call the methods required to fill the inVal and outVal vars
                    inVal = cmdEventArgs.InValue
                    ' A zero OutValue means the caller expects no result, and outVal stays
                    ' Nothing.
                    If (cmdEventArgs.OutValue <> IntPtr.Zero) Then
                        outVal = outValNative
                    End If
                End If
                'Since execution happens in the sub class, pass in values based on the event args passed in
                OnExecute(Command, inVal, outVal)
                'Set the return value when the event args are passed in
                If (cmdEventArgs IsNot Nothing) Then
                    ' A variant is written only when a buffer exists and the handler replaced the
                    ' sentinel with a non-null value.
                    If (cmdEventArgs.OutValue <> IntPtr.Zero) AndAlso (outVal IsNot Nothing) AndAlso (Not Object.ReferenceEquals(outVal, outValNative)) Then
                        ' Writes the managed value into the native VARIANT that OutValue points
                        ' to.
                        Marshal.GetNativeVariantForObject(outVal, cmdEventArgs.OutValue)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' The function that needs to be overridden in the derived class
        ''' </summary>
        ''' <param name="command">Represents the command</param>
        ''' <param name="inValue">Represents the In value <remarks>This is only valid and filled out when called by a user in the IDE</remarks></param>
        ''' <param name="outValue">Represents the Out value <remarks>This is only valid and filled out when called by a user in the IDE</remarks></param>
        Protected Overridable Sub OnExecute(command As OleMenuCommand, inValue As Object, ByRef outValue As Object)
            ' Without an override, executing shows a diagnostic message box describing the
            ' command.
            DefaultOnExecute(command, inValue, outValue)
        End Sub

        ''' <summary>
        ''' This function is the callback used to query the state of a command
        ''' This function performs the vs specific code to handle the state and sets up the inputs
        ''' for calling of the commands OnBeforeQueryStatus function
        ''' </summary>
        ''' <param name="sender">The callback"sender"</param>
        ''' <param name="e">The event args</param>
        Private Sub BeforeQueryStatusCallback(sender As Object, e As EventArgs)
            Dim Command As OleMenuCommand = TryCast(sender, OleMenuCommand)
            If Command IsNot Nothing Then
                'Create vars to handle the in and out values based on the system call
                Dim inVal As Object = Nothing
                Dim outVal As Object = Nothing
                ' Same sentinel handling as in ExecuteCommandCallback: the value is written back
                ' only if the handler replaced it.
                Dim outValNative As Object = New Object
                Dim cmdEventArgs As OleMenuCmdEventArgs = Nothing
                cmdEventArgs = TryCast(e, OleMenuCmdEventArgs)
                If (cmdEventArgs IsNot Nothing) Then
                    'Call the methods required to fill the inVal and outVal vars
                    inVal = cmdEventArgs.InValue
                    If (cmdEventArgs.OutValue <> IntPtr.Zero) Then
                        outVal = outValNative
                    End If
                End If
                'Since query status happens in the sub class, pass in values based on the event args passed in
                OnBeforeQueryStatus(Command, inVal, outVal)
                'Set the return value when the event args are passed in
                If (cmdEventArgs IsNot Nothing) Then
                    If (cmdEventArgs.OutValue <> IntPtr.Zero) AndAlso (outVal IsNot Nothing) AndAlso (Not Object.ReferenceEquals(outVal, outValNative)) Then
                        Marshal.GetNativeVariantForObject(outVal, cmdEventArgs.OutValue)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' The function that needs to be overridden in the derived class
        ''' </summary>
        ''' <param name="command">Represents the command</param>
        ''' <param name="inValue">Represents the In value <remarks>This is only valid and filled out when called by a user in the IDE</remarks></param>
        ''' <param name="outValue">Represents the Out value <remarks>This is only valid and filled out when called by a user in the IDE</remarks></param>
        Protected Overridable Sub OnBeforeQueryStatus(command As OleMenuCommand, inValue As Object, ByRef outValue As Object)
            'Default behavior is to make the command always enabled and supported 
            command.Enabled = True
            ' Without an override, the command is always shown and enabled.
            command.Visible = True
            command.Supported = True
        End Sub

        Protected Sub DefaultOnExecute(command As OleMenuCommand, inValue As Object, ByRef outValue As Object)
            ' Falls back to the numeric id when the DTE has no matching command.
            Dim commandName As String = GetCommandName(command.CommandID.Guid, command.CommandID.ID)

            Dim message As String = ""
            message += "Command name: " & commandName & Environment.NewLine
            message += "GUID: " & command.CommandID.Guid.ToString() & Environment.NewLine
            'Convert to string to avoid NRE (non vs code)
            message += "ID: " & Convert.ToString(command.CommandID.ID) & Environment.NewLine
            message += "Params description: " & Convert.ToString(command.ParametersDescription) & Environment.NewLine
            If inValue Is Nothing Then
                message += "Input params: N/A" & Environment.NewLine
            Else
                message += "Input params: " & inValue.ToString() & Environment.NewLine
            End If

            ' The dialog caption is the package's type name.
            Gui.Dialogs.ShowVsMessageBox(Package.[GetType]().Name, message, "", OLEMSGBUTTON.OLEMSGBUTTON_OK, OLEMSGDEFBUTTON.OLEMSGDEFBUTTON_FIRST, OLEMSGICON.OLEMSGICON_INFO)
        End Sub

        Public Function GetCommandName() As String
            Return GetCommandName(Guid, Id)
        End Function

        Private Shared Function GetCommandName(commandGuid As Guid, id As Integer) As String
            ' For example, id 259 yields "259" when no DTE command matches.
            Dim commandName As String = id.ToString()
            Dim command As EnvDTE.Command = GetCommandById(commandGuid, id)
            If command IsNot Nothing Then
                commandName = command.LocalizedName
            End If
            Return commandName
        End Function

        Public Shared Function GetCommandById(guid As Guid, id As Integer) As EnvDTE.Command
            Dim applicationObject As EnvDTE80.DTE2 = TryCast(Package.GetGlobalService(GetType(SDTE)), EnvDTE80.DTE2)
            If applicationObject Is Nothing Then Return Nothing
            ' The "B" format gives the braced form, e.g. {d0bd45f6-774b-49d7-be2d-25a197584bd9};
            ' both sides are lowercased so case never affects the match.
            Dim strGuid As String = guid.ToString("B").ToLower()
            ' Linear scan over every command in the IDE, repeated on each lookup.
            For Each cmd As EnvDTE.Command In applicationObject.Commands
                If cmd.Guid.ToLower() = strGuid AndAlso cmd.ID = id Then
                    Return cmd
                End If
            Next

            ' Returns Nothing both when the DTE is unavailable and when no command matches.
            Return Nothing
        End Function

    End Class

End Namespace
