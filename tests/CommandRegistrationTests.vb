Imports System.ComponentModel.Design
Imports Microsoft.VisualStudio.Shell
Imports JalroVo.QdvMacros.VsPackage.Commands

Public Class CommandRegistrationTests

    ''' <summary>
    ''' The command Ids of the classes that QdvMacrosPackage.Initialize registers, in its order.
    ''' </summary>
    Friend Shared ReadOnly RegisteredIds As UInteger() = {
        PkgCmdID.CMDID_RUN_QDV_MACRO, PkgCmdID.CMDID_SAVE_COMPILE_MACRO_TO_QDV, PkgCmdID.CMDID_SAVE_MACRO_TO_QDV,
        PkgCmdID.CMDID_SHOW_QDV_API, PkgCmdID.CMDID_SHOW_SPREADSHEETGEAR_API, PkgCmdID.ID_QdvTopLevelMenu}

    <Fact>
    Public Sub EveryCommandIsRegisteredUnderItsIdAndHiddenWithoutConnector()
        ' The package is created directly, outside a running shell, and serves as the service
        ' provider that the handlers register with.
        Dim pkg As New QdvMacrosPackage()
        Dim commands As New CommandSet(pkg)
        ' These are the same classes, in the same order, as RegisteredIds. Each constructor adds
        ' its command to the package's menu command service.
        commands.RegisterCommand(Of RunMacroCommand)()
        commands.RegisterCommand(Of CompileAndSaveMacroCommand)()
        commands.RegisterCommand(Of SaveMacroCommand)()
        commands.RegisterCommand(Of ShowQdvApiCommand)()
        commands.RegisterCommand(Of ShowSpreadSheetGearApiCommand)()
        commands.RegisterCommand(Of QdvTopLevelMenu)()

        Dim service = DirectCast(DirectCast(pkg, IServiceProvider).GetService(GetType(IMenuCommandService)), OleMenuCommandService)
        For Each id In RegisteredIds
            ' CommandID takes an Integer, so each UInteger Id is converted. A missing registration
            ' leaves command as Nothing and fails the next assertion.
            Dim command = TryCast(service.FindCommand(New CommandID(Guids.guidQDV_MacrosVsPackageCmdSet, CInt(id))), OleMenuCommand)
            Assert.NotNull(command)
            ' Querying the status runs the QDV availability rule: no connector, so hidden.
            Dim status = command.OleStatus
            ' Or over the three flags fails the test if any one of them is True.
            Assert.False(command.Visible Or command.Enabled Or command.Supported)
        Next
    End Sub
End Class
