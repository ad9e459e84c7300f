' Library metadata that Grasshopper reads to name, describe and identify this assembly of script
' components, including its icon, which is taken from the project resources.
Imports System
Imports System.Drawing

Imports Grasshopper.Kernel

Public Class ScriptLegacyComponentsInfo
  Inherits GH_AssemblyInfo

  Public Overrides ReadOnly Property Name() As String
    Get
      Return "Legacy Script Components"
    End Get
  End Property

  Public Overrides ReadOnly Property Icon() As Bitmap
    Get
      Return My.Resources.Resources.LibraryIcon
    End Get
  End Property

  Public Overrides ReadOnly Property Description() As String
    Get
      Return "Provides legacy VB/C# script components for Rhino_DotNET"
    End Get
  End Property

  Public Overrides ReadOnly Property License() As Grasshopper.Kernel.GH_LibraryLicense
    Get
      Return CType(3, GH_LibraryLicense)
    End Get
  End Property

  Public Overrides ReadOnly Property Version() As String
    Get
      Return "1.0.0.0"
    End Get
  End Property

  Public Overrides ReadOnly Property Id() As System.Guid
    Get
      ' The same constant is returned on every read, so Grasshopper can recognise this assembly by
      ' its Id rather than by its display Name.
      Return New System.Guid("{D2901E7F-B360-45ba-8567-7CDA76586B3A}")
    End Get
  End Property

  Public Overrides ReadOnly Property AuthorName() As String
    Get
      Return "Robert TelteRa & Associates"
    End Get
  End Property

  Public Overrides ReadOnly Property AuthorContact() As String
    Get
      Return "http://www.grasshopper3d.com"
    End Get
  End Property
End Class
