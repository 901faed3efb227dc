' Holds the import data for one BACnet IO module: besides its number, it carries the module type
' id and name both as configured and as discovered. The paired reflection reader fills them from
' JSON.
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json

Namespace Configuration.Import.IP2
  <ObjectJsonReader(GetType(IP2BacnetIOModuleImportInfoJsonReader))>
  Public Class IP2BacnetIOModuleImportInfo
    Inherits NumberBasedResourceImportInfo
    Implements IReadableObject

#Region "Properties"

    ''' <summary>
    ''' SetModuleId in the module import handler prefers this id and falls back to
    ''' DiscoveredModuleTypeId only when this one is null or empty.
    ''' </summary>
    Public Property ConfiguredModuleTypeId As String

    Public Property ConfiguredModuleTypeName As String

    Public Property DiscoveredModuleTypeId As String

    Public Property DiscoveredModuleTypeName As String
#End Region

#Region "Constructor"
    Public Sub New(ByVal number As Integer)
      MyBase.New(number)

    End Sub

#End Region

  End Class

  Public Class IP2BacnetIOModuleImportInfoJsonReader
    Inherits GenericJsonReflectionReader(Of IP2BacnetIOModuleImportInfo)

#Region "Fields"

    ''' <summary>
    ''' Name and Description use the keys "name" and "description", as for hardware outputs, while
    ''' the module type fields use hyphenated keys.
    ''' </summary>
    Private _PropertyReflectionReadInfos As New List(Of IJsonProperyReflectionReadInfo) From
            {
                New JsonProperyReflectionReadInfo(Of String)("Name", "name"),
                New JsonProperyReflectionReadInfo(Of String)("Description", "description"),
                New JsonProperyReflectionReadInfo(Of String)("ConfiguredModuleTypeId", "configured-module-type-id"),
                New JsonProperyReflectionReadInfo(Of String)("ConfiguredModuleTypeName", "configured-module-type-name"),
                New JsonProperyReflectionReadInfo(Of String)("DiscoveredModuleTypeId", "discovered-module-type-id"),
                New JsonProperyReflectionReadInfo(Of String)("DiscoveredModuleTypeName", "discovered-module-type-name")
            }

#End Region

#Region "Properties"

    Protected Overrides ReadOnly Property PropertyReflectionReadInfos As List(Of IJsonProperyReflectionReadInfo)
      Get
        Return _PropertyReflectionReadInfos
      End Get
    End Property

#End Region

  End Class
End Namespace
