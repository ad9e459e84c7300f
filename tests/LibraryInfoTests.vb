Imports Xunit

Public Class LibraryInfoTests
  <Fact>
  Public Sub HostReadsTheLibraryInfoWithItsIcon()
    ' Typed as the host's base class, so every check goes through the overrides the host reads.
    Dim info As Grasshopper.Kernel.GH_AssemblyInfo = New LegacyScriptComponents.ScriptLegacyComponentsInfo()
    Assert.Equal("Legacy Script Components", info.Name)
    Assert.Equal("Provides legacy VB/C# script components for Rhino_DotNET", info.Description)
    ' License is compared by its underlying integer value, 3.
    Assert.Equal(3, CInt(info.License))
    Assert.Equal("1.0.0.0", info.Version)
    Assert.Equal(New Guid("{D2901E7F-B360-45ba-8567-7CDA76586B3A}"), info.Id)
    Assert.Equal("Robert TelteRa & Associates", info.AuthorName)
    Assert.Equal("http://www.grasshopper3d.com", info.AuthorContact)
    Assert.NotNull(info.Icon)
    ' Only the icon's presence and width are checked, not its height or pixels.
    Assert.Equal(24, info.Icon.Width)
  End Sub
End Class
