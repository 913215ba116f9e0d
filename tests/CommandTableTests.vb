Imports System.Globalization
Imports System.IO
Imports System.Xml.Linq

Public Class CommandTableTests

    Private Shared ReadOnly Ns As XNamespace = "http://schemas.microsoft.com/VisualStudio/2005-10-18/CommandTable"

    <Fact>
    Public Sub MenuAndButtonsAreTheRegisteredCommandsUnderTheCommandSetGuid()
        ' The command table is read from the test output folder, so it has to be copied there with
        ' the build.
        Dim table = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QdvMacrosPackage.vsct"))
        ' Single throws unless exactly one GuidSymbol carries the command set GUID.
        Dim commandSet = table.Descendants(Ns + "GuidSymbol").Single(
            Function(s) Guid.Parse(s.Attribute("value").Value) = Guids.guidQDV_MacrosVsPackageCmdSet)
        Dim ids = commandSet.Elements(Ns + "IDSymbol").ToDictionary(
            Function(s) s.Attribute("name").Value,
            Function(s) UInteger.Parse(s.Attribute("value").Value.Substring(2), NumberStyles.HexNumber))

        Dim items = table.Descendants(Ns + "Menu").Concat(table.Descendants(Ns + "Button")).ToList()
        Assert.All(items, Sub(item) Assert.Equal(commandSet.Attribute("name").Value, item.Attribute("guid").Value))
        Dim itemIds = items.Select(Function(item) ids(item.Attribute("id").Value)).OrderBy(Function(id) id)
        ' Comparing both sorted sequences means every menu and button maps to a registered Id, and
        ' no registered Id lacks one.
        Assert.Equal(CommandRegistrationTests.RegisteredIds.OrderBy(Function(id) id), itemIds)
    End Sub
End Class
